Imports System.Math
Imports System.Data.SqlClient.SqlConnection
Imports System.Data.OleDb.OleDbConnection
Imports System.Data.SqlClient.SqlDataAdapter
Imports System.Data.SqlClient.SqlCommand

Partial Public Class Informes

#Region "DESCLARACION DE VARIABELS GENERALES"

#End Region

  ''' <summary>
  ''' Builds the restock report: one Detalle row per active product in each branch, holding its
  ''' current stock, its minimum and maximum, how much is short of or over the maximum, its last
  ''' cost in the report currency, and its last purchase date at that branch, followed by a single
  ''' Cabecera row of heading texts. Row filtering comes only from the condiciones text, which is
  ''' appended straight after the company filter, so it must be empty or begin with a connector such
  ''' as AND.
  ''' </summary>
  Public Function InfReposicionStock(ByVal HastaFecha As String, ByVal DesdeSucursal As String, ByVal HastaSucursal As String, _
                                    ByVal DesdeFamilia As String, ByVal HastaFamilia As String, ByVal DesdeLinea As String, _
                                    ByVal HastaLinea As String, ByVal DesdeRubro As String, ByVal HastaRubro As String, _
                                    ByVal DesdeProducto As String, ByVal HastaProducto As String, ByVal MonedaInforme As String, _
                                    ByVal CotizacionMonedaInf As String, ByVal codMoneda As Long, _
                                    ByVal canDecimales As Integer, ByVal DesSuc1 As String, ByVal DesSuc2 As String, ByVal DesFami1 As String, ByVal DesFami2 As String, ByVal DesLin1 As String, ByVal DesLin2 As String, _
                                    ByVal DesRub1 As String, ByVal DesRub2 As String, ByVal DesProd1 As String, _
                                    ByVal DesProd2 As String, ByVal PRODUCTO1 As String, ByVal PRODUCTO2 As String, _
                                     ByVal PRODUCTO3 As String, ByVal condiciones As String, _
                                    ByVal titulo As Byte, ByVal tipo As Byte) As System.Data.DataSet
    ' ds is shared by every report method and returned by reference, so clearing it also empties
    ' any DataSet a caller kept from an earlier call.
    ds.Clear()
    sql = ""
    ' The date arrives as text through @PHASTAFECHA and is cast on the server; a string SQL Server
    ' cannot read as a date makes the command fail, and that failure ends up in the Catch.
    sql = " DECLARE @HASTAFECHA AS DATETIME "
    sql = sql & " SET @HASTAFECHA = CAST(@PHASTAFECHA AS DATETIME) "

    ' Left-padding with zeros to width 5 makes the text keys sort in numeric order, for example
    ' '7' becomes '00007' and sorts before '00012'; a value longer than 5 gives REPLICATE a
    ' negative count, which in SQL Server yields NULL for the whole key.
    sql = sql & " SELECT REPLICATE('0',5-LEN(RTRIM(S.NUMSUCURSAL)))+LTRIM(RTRIM(S.NUMSUCURSAL)) AS SUCURSALORDEN, "
    sql = sql & " RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, "
    sql = sql & " REPLICATE('0',5-LEN(RTRIM(F.NUMFAMILIA)))+LTRIM(RTRIM(F.NUMFAMILIA)) AS FAMILIAORDEN, "
    sql = sql & " RTRIM(F.NUMFAMILIA) AS NUMFAMILIA, RTRIM(F.DESFAMILIA) AS DESFAMILIA, "
    sql = sql & " REPLICATE('0',5-LEN(RTRIM(L.NUMLINEA)))+LTRIM(RTRIM(L.NUMLINEA)) AS LINEAORDEN, "
    sql = sql & " RTRIM(L.NUMLINEA) AS NUMLINEA, RTRIM(L.DESLINEA) AS DESLINEA, "
    sql = sql & " REPLICATE('0',5-LEN(RTRIM(R.NUMRUBRO)))+LTRIM(RTRIM(R.NUMRUBRO)) AS RUBROORDEN, "
    sql = sql & " RTRIM(R.NUMRUBRO) AS NUMRUBRO, RTRIM(R.DESRUBRO) AS DESRUBRO, "
    ' Barcodes are padded the same way, but to a width of 25.
    sql = sql & " REPLICATE('0',25-LEN(RTRIM(P.CODIGOBARRA)))+LTRIM(RTRIM(P.CODIGOBARRA)) AS CODIGOBARRAORDEN, "
    sql = sql & " RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, "
    sql = sql & " PS.CANTIDAD AS ACTUAL, P.STOCKMINIMO AS MINIMO, P.STOCKMAXIMO AS MAXIMO, "
    sql = sql & " CASE "
    ' FALTA is how far stock is below the maximum and SOBRA is how far it is above; with a maximum
    ' of 50, stock 30 gives FALTA 20 and SOBRA 0, stock 60 gives FALTA 0 and SOBRA 10, and stock
    ' 50 gives 0 for both. STOCKMINIMO is only shown and plays no part in either value.
    sql = sql & " WHEN (P.STOCKMAXIMO - PS.CANTIDAD) > 0 THEN (P.STOCKMAXIMO - PS.CANTIDAD) "
    sql = sql & " ELSE 0 END AS FALTA, "
    sql = sql & " CASE "
    sql = sql & " WHEN (P.STOCKMAXIMO - PS.CANTIDAD) < 0 THEN (PS.CANTIDAD - P.STOCKMAXIMO) "
    sql = sql & " ELSE 0 END AS SOBRA, "
    sql = sql & " P.CODMONEDA, P.ULTIMOCOSTO, "
    sql = sql & " /*COTIZACION*/ "
    ' Takes the sale factor of the product's currency from its latest quote on or before
    ' @HASTAFECHA. The inner MAX looks at every quote of that currency, while the company filter
    ' applies only to the outer row, and ISNULL turns "no matching quote" into 0.
    sql = sql & " ISNULL((SELECT CT.FACTORVENTA FROM COTIZACION CT INNER JOIN MONEDA MO ON CT.CODMONEDA = MO.CODMONEDA "
    sql = sql & " WHERE CT.FECHAMOVIMIENTO = (SELECT MAX(COTI.FECHAMOVIMIENTO) AS MAXIMO "
    sql = sql & " FROM COTIZACION COTI INNER JOIN "
    sql = sql & " MONEDA MON ON COTI.CODMONEDA = MON.CODMONEDA "
    sql = sql & " WHERE MON.CODMONEDA = MO.CODMONEDA "
    sql = sql & " AND COTI.FECHAMOVIMIENTO <= @HASTAFECHA) "
    sql = sql & " AND MO.CODMONEDA = P.CODMONEDA "
    sql = sql & " AND CT.CODEMPRESA = " & empCodigo & "), 0) AS COTIZACION, "
    sql = sql & " /*COTIZACION*/ "
    ' Finds the latest purchase date of this product at this same branch, formatted with style 103
    ' as dd/mm/yyyy, or '' when there has been no purchase; it is not limited by @HASTAFECHA.
    sql = sql & " ISNULL((SELECT CONVERT(VARCHAR(10), MAX(C.FECHACOMPRA), 103) FROM COMPRAS C INNER JOIN COMPRASDETALLE CD ON C.CODCOMPRA = CD.CODCOMPRA "
    sql = sql & " WHERE C.CODSUCURSAL = S.CODSUCURSAL "
    sql = sql & " AND CD.CODPRODUCTO = P.CODPRODUCTO),'') AS COMPRA "

    ' Because these are inner joins, a product with no PRODUCTOSUCURSAL row, or with no family,
    ' line or rubro, does not appear in the report.
    sql = sql & " FROM PRODUCTOSUCURSAL PS INNER JOIN SUCURSAL S ON S.CODSUCURSAL = PS.CODSUCURSAL "
    sql = sql & " INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = PS.CODPRODUCTO "
    sql = sql & " INNER JOIN FAMILIA F ON F.CODFAMILIA = P.CODFAMILIA "
    sql = sql & " INNER JOIN LINEA L ON L.CODLINEA = P.CODLINEA "
    sql = sql & " INNER JOIN RUBRO R ON R.CODRUBRO = P.CODRUBRO "
    sql = sql & " WHERE P.PRODUCTOACTIVO = 1 AND P.CODEMPRESA = " & empCodigo & " " & condiciones
    ' With tipo 0 the sort uses the trimmed raw text, so '10' sorts before '9'; any other value
    ' uses the padded keys and therefore numeric order.
    If tipo = 0 Then
      sql = sql & " ORDER BY NUMSUCURSAL, NUMFAMILIA, NUMLINEA, NUMRUBRO, CODIGOBARRA "
    Else
      sql = sql & " ORDER BY SUCURSALORDEN, FAMILIAORDEN, LINEAORDEN, RUBROORDEN, CODIGOBARRAORDEN "
    End If

    Try
      ' Loads the report layout from direccion, which supplies the Detalle and Cabecera tables
      ' that NewRow needs below.
      ds.ReadXml(direccion)

      ' The command object is shared, so its parameters are cleared before @PHASTAFECHA is added,
      ' so that values left over from an earlier report don't collide.
      ser.Abrir(sqlc)
      cmd.Connection = sqlc
      cmd.CommandText = sql
      cmd.Parameters.Clear()
      ' If Nothing is passed as the date, an empty string is sent in its place.
      cmd.Parameters.AddWithValue("@PHASTAFECHA", If(HastaFecha, ""))
      dr = cmd.ExecuteReader()
      While dr.Read()
        row = ds.Tables("Detalle").NewRow()
        row.Item("Campo1") = dr.Item("NUMSUCURSAL")
        row.Item("Campo2") = dr.Item("DESSUCURSAL")
        row.Item("Campo3") = dr.Item("NUMFAMILIA")
        row.Item("Campo4") = dr.Item("DESFAMILIA")
        row.Item("Campo5") = dr.Item("NUMLINEA")
        row.Item("Campo6") = dr.Item("DESLINEA")
        row.Item("Campo7") = dr.Item("NUMRUBRO")
        row.Item("Campo8") = dr.Item("DESRUBRO")
        row.Item("Campo9") = dr.Item("CODIGOBARRA")
        row.Item("Campo10") = dr.Item("DESPRODUCTO")
        row.Item("Campo11") = dr.Item("COMPRA")
        row.Item("Numero1") = dr.Item("ACTUAL")
        row.Item("Numero2") = dr.Item("MINIMO")
        row.Item("Numero3") = dr.Item("MAXIMO")
        row.Item("Numero4") = dr.Item("FALTA")
        row.Item("Numero5") = dr.Item("SOBRA")
        ' When the product is priced in the report currency its cost is used unchanged and Numero6
        ' is left unrounded. Otherwise the cost is multiplied by the product currency's factor and
        ' divided by the report currency's quote: a cost of 10, COTIZACION 40 and
        ' CotizacionMonedaInf "20" give 10*40/20 = 20, and with FALTA 5 the value of the shortfall
        ' becomes 100.
        If codMoneda = dr.Item("CODMONEDA") Then
          row.Item("Numero6") = dr.Item("ULTIMOCOSTO")
          ' Numero7 is the cost of buying the missing quantity, FALTA × cost, rounded to
          ' canDecimales.
          row.Item("Numero7") = Math.Round(dr.Item("FALTA") * dr.Item("ULTIMOCOSTO"), canDecimales)
        Else
          ' The quote arrives as a string and is converted to a number by late-bound arithmetic. A
          ' product whose currency has no quote has COTIZACION 0, so both of its converted amounts
          ' come out as 0.
          row.Item("Numero6") = Math.Round((dr.Item("ULTIMOCOSTO") * dr.Item("COTIZACION")) / CotizacionMonedaInf, canDecimales)
          row.Item("Numero7") = Math.Round(((dr.Item("FALTA") * dr.Item("ULTIMOCOSTO")) * dr.Item("COTIZACION") / CotizacionMonedaInf), canDecimales)
        End If

        ds.Tables("Detalle").Rows.Add(row)
      End While

      ' A single header row carries the title selector, the company name, the range descriptions,
      ' the cut-off date, the currency name and the three product labels that the report prints.
      row = ds.Tables("Cabecera").NewRow()
      row.Item("Numero1") = titulo
      row.Item("Campo1") = empDescripcion
      row.Item("Campo2") = DesSuc1
      row.Item("Campo3") = DesSuc2
      row.Item("Campo4") = DesFami1
      row.Item("Campo5") = DesFami2
      row.Item("Campo6") = DesLin1
      row.Item("Campo7") = DesLin2
      row.Item("Campo8") = DesRub1
      row.Item("Campo9") = DesRub2
      row.Item("Campo10") = HastaFecha
      row.Item("Campo11") = DesProd1
      row.Item("Campo12") = DesProd2
      row.Item("Campo13") = MonedaInforme
      row.Item("Campo14") = PRODUCTO1
      row.Item("Campo15") = PRODUCTO2
      row.Item("Campo16") = PRODUCTO3

      ds.Tables("Cabecera").Rows.Add(row)
    Catch ex As Exception
      ' On any error the message is shown, and the rows added so far are still returned.
      MsgBox(ex.ToString)
    Finally
      ' The connection is closed on success and on failure alike, and the parameters are cleared
      ' so that the next method using cmd starts with none.
      ser.Cerrar(sqlc)
      If cmd IsNot Nothing Then cmd.Parameters.Clear()
    End Try
    Return ds
  End Function
  ''' <summary>
  ''' Lists the company's purchase-expense catalogue, with code and description in Detalle and the
  ''' company name in Cabecera. tipo 1 sorts by the zero-padded number, which gives numeric order;
  ''' any other value sorts by the raw code.
  ''' </summary>
  Public Function infGastoCompra(ByVal tipo As Byte) As DataSet
    ds.Clear()
    sql = ""
    ' No parameters are added here; the shared command runs with whatever is in its collection,
    ' which the restock method empties when it finishes.
    sql = "SELECT REPLICATE('0',5-LEN(RTRIM(NUMGASTO)))+LTRIM(RTRIM(NUMGASTO)) AS NUMERO, NUMGASTO AS CODIGO, DESGASTO AS DESCRIPCION FROM GASTOCOMPRA WHERE CODEMPRESA = " & empCodigo & " ORDER BY "

    If tipo = 1 Then
      sql += " NUMERO"
    Else
      sql += " CODIGO"
    End If

    Try
      ds.ReadXml(direccion)
      ser.Abrir(sqlc)
      cmd.Connection = sqlc
      cmd.CommandText = sql
      dr = cmd.ExecuteReader()
      While dr.Read()
        row = ds.Tables("Detalle").NewRow()
        row.Item("Campo1") = dr.Item("CODIGO")
        row.Item("Campo2") = dr.Item("DESCRIPCION")
        ds.Tables("Detalle").Rows.Add(row)
      End While

      'SE GUARDA EL TITULO
      row = ds.Tables("Cabecera").NewRow()
      row.Item("Campo1") = empDescripcion
      ds.Tables("Cabecera").Rows.Add(row)
    Catch ex As Exception
      MsgBox(ex.ToString)
    Finally
      ser.Cerrar(sqlc)
    End Try

    Return ds
  End Function
  ''' <summary>
  ''' Builds the inventory-count sheet for the company's active products. The cortefamilia,
  ''' cortelinea and corterubro flags, each 0 or 1, decide both which group columns lead the ORDER
  ''' BY and which group columns are copied into Detalle. The orden text is appended after the group
  ''' columns, so it must start with a comma whenever any flag is 1.
  ''' </summary>
  Public Function infTomaInventario(ByVal desdeproducto As String, ByVal hastaproducto As String, ByVal familia As String, ByVal desdefamilia As String, ByVal hastafamilia As String, ByVal linea As String, ByVal desdelinea As String, ByVal hastalinea As String, ByVal rubro As String, ByVal desderubro As String, ByVal hastarubro As String, ByVal desdefechaingreso As String, ByVal hastafechaingreso As String, ByVal titulo As Byte, ByVal condiciones As String, ByVal orden As String, ByVal tipo As Byte, ByVal cortefamilia As Byte, ByVal cortelinea As Byte, ByVal corterubro As Byte) As DataSet
    ds.Clear()
    sql = ""
    sql = " SELECT REPLICATE('0',25-LEN(RTRIM(P.CODIGOBARRA)))+LTRIM(RTRIM(P.CODIGOBARRA)) AS ORDENCODIGO, "
    sql += " REPLICATE('0',5-LEN(RTRIM(F.NUMFAMILIA)))+LTRIM(RTRIM(F.NUMFAMILIA)) AS ORDENFAMILIA, "
    sql += " REPLICATE('0',5-LEN(RTRIM(L.NUMLINEA)))+LTRIM(RTRIM(L.NUMLINEA)) AS ORDENLINEA, "
    sql += " REPLICATE('0',5-LEN(RTRIM(R.NUMRUBRO)))+LTRIM(RTRIM(R.NUMRUBRO)) AS ORDENRUBRO, "
    ' The entry date is converted to DATETIME so that orden can sort on it chronologically, while
    ' FECHAINGRESO keeps the dd/mm/yyyy text for display.
    sql += " CONVERT(DATETIME, P.FECHAINGRESO) AS ORDENFECHAINGRESO, "
    sql += " RTRIM(P.CODIGOBARRA) AS CODIGO, RTRIM(P.DESPRODUCTO) AS DESCRIPCION, "
    sql += " RTRIM(F.NUMFAMILIA) AS NUMFAMILIA, ISNULL(RTRIM(F.DESFAMILIA), '') AS DESFAMILIA, "
    sql += " RTRIM(L.NUMLINEA) AS NUMLINEA, ISNULL(RTRIM(L.DESLINEA), '') AS DESLINEA, "
    sql += " RTRIM(R.NUMRUBRO) AS NUMRUBRO, ISNULL(RTRIM(R.DESRUBRO),'') AS DESRUBRO, "
    sql += " CONVERT(VARCHAR(10), P.FECHAINGRESO, 103) AS FECHAINGRESO, "
    sql += " RTRIM(P.CODIGOORIGINAL) AS ORIGINAL, "
    sql += " RTRIM(E.NUMESTADOPRODUCTO) AS NUMESTADO, "
    sql += " RTRIM(E.DESESTADOPRODUCTO) AS DESESTADO "
    sql += " FROM PRODUCTOS P "
    sql += " INNER JOIN FAMILIA F ON P.CODFAMILIA = F.CODFAMILIA "
    sql += " INNER JOIN LINEA L ON P.CODLINEA = L.CODLINEA "
    sql += " INNER JOIN RUBRO R ON P.CODRUBRO = R.CODRUBRO "
    ' The state table is joined with a left join, so products without a state still appear, with
    ' NULL state columns.
    sql += " LEFT OUTER JOIN ESTADOPRODUCTO E ON P.CODESTADOPRODUCTO = E.CODESTADOPRODUCTO "
    sql += " WHERE P.PRODUCTOACTIVO = 1 AND P.CODEMPRESA = " & empCodigo & "  " & condiciones & " "
    sql += " ORDER BY  "

    If cortefamilia = 1 And cortelinea = 1 And corterubro = 1 Then
      If tipo = 1 Then
        sql += " ORDENFAMILIA, ORDENLINEA, ORDENRUBRO " & orden & " "
      Else
        sql += " NUMFAMILIA, NUMLINEA, NUMRUBRO " & orden & " "
      End If
    ElseIf cortefamilia = 1 And cortelinea = 1 And corterubro = 0 Then
      If tipo = 1 Then
        sql += " ORDENFAMILIA, ORDENLINEA " & orden & " "
      Else
        sql += " NUMFAMILIA, NUMLINEA " & orden & " "
      End If
    ElseIf cortefamilia = 1 And cortelinea = 0 And corterubro = 0 Then
      If tipo = 1 Then
        sql += " ORDENFAMILIA  " & orden & " "
      Else
        sql += " NUMFAMILIA " & orden & " "
      End If
    ElseIf cortefamilia = 1 And cortelinea = 0 And corterubro = 1 Then
      If tipo = 1 Then
        sql += " ORDENFAMILIA, ORDENRUBRO   " & orden & " "
      Else
        sql += " NUMFAMILIA, NUMRUBRO " & orden & " "
      End If
    ElseIf cortefamilia = 0 And cortelinea = 1 And corterubro = 1 Then
      If tipo = 1 Then
        sql += " ORDENLINEA, ORDENRUBRO " & orden & " "
      Else
        sql += "  NUMLINEA, NUMRUBRO " & orden & " "
      End If
    ElseIf cortefamilia = 0 And cortelinea = 1 And corterubro = 0 Then
      If tipo = 1 Then
        sql += " ORDENLINEA " & orden & " "
      Else
        sql += "  NUMLINEA " & orden & " "
      End If
    ElseIf cortefamilia = 0 And cortelinea = 0 And corterubro = 1 Then
      If tipo = 1 Then
        sql += " ORDENRUBRO " & orden & " "
      Else
        sql += "  NUMRUBRO " & orden & " "
      End If
    ElseIf cortefamilia = 0 And cortelinea = 0 And corterubro = 0 Then
      ' With no cut active, orden alone forms the whole sort list, so here it must not begin with
      ' a comma.
      sql += orden & " "
    End If

    Try
      ds.ReadXml(direccion)

      ser.Abrir(sqlc)
      cmd.Connection = sqlc
      cmd.CommandText = sql
      dr = cmd.ExecuteReader()
      While dr.Read()
        row = ds.Tables("Detalle").NewRow()
        row.Item("Campo1") = dr.Item("CODIGO")
        row.Item("Campo2") = dr.Item("DESCRIPCION")

        ' Only the groups that are cut are filled; the others are set to "" so the report shows no
        ' heading for them. This branching has to match the ORDER BY choice above, or the group
        ' headings would not line up with the row order.
        If cortefamilia = 1 And cortelinea = 1 And corterubro = 1 Then
          row.Item("Campo3") = dr.Item("NUMFAMILIA")
          row.Item("Campo4") = dr.Item("DESFAMILIA")
          row.Item("Campo5") = dr.Item("NUMLINEA")
          row.Item("Campo6") = dr.Item("DESLINEA")
          row.Item("Campo7") = dr.Item("NUMRUBRO")
          row.Item("Campo8") = dr.Item("DESRUBRO")
        ElseIf cortefamilia = 1 And cortelinea = 1 And corterubro = 0 Then
          row.Item("Campo3") = dr.Item("NUMFAMILIA")
          row.Item("Campo4") = dr.Item("DESFAMILIA")
          row.Item("Campo5") = dr.Item("NUMLINEA")
          row.Item("Campo6") = dr.Item("DESLINEA")
          row.Item("Campo7") = ""
          row.Item("Campo8") = ""
        ElseIf cortefamilia = 1 And cortelinea = 0 And corterubro = 0 Then
          row.Item("Campo3") = dr.Item("NUMFAMILIA")
          row.Item("Campo4") = dr.Item("DESFAMILIA")
          row.Item("Campo5") = ""
          row.Item("Campo6") = ""
          row.Item("Campo7") = ""
          row.Item("Campo8") = ""
        ElseIf cortefamilia = 1 And cortelinea = 0 And corterubro = 1 Then
          row.Item("Campo3") = dr.Item("NUMFAMILIA")
          row.Item("Campo4") = dr.Item("DESFAMILIA")
          row.Item("Campo5") = ""
          row.Item("Campo6") = ""
          row.Item("Campo7") = dr.Item("NUMRUBRO")
          row.Item("Campo8") = dr.Item("DESRUBRO")
        ElseIf cortefamilia = 0 And cortelinea = 1 And corterubro = 1 Then
          row.Item("Campo3") = ""
          row.Item("Campo4") = ""
          row.Item("Campo5") = dr.Item("NUMLINEA")
          row.Item("Campo6") = dr.Item("DESLINEA")
          row.Item("Campo7") = dr.Item("NUMRUBRO")
          row.Item("Campo8") = dr.Item("DESRUBRO")
        ElseIf cortefamilia = 0 And cortelinea = 1 And corterubro = 0 Then
          row.Item("Campo3") = ""
          row.Item("Campo4") = ""
          row.Item("Campo5") = dr.Item("NUMLINEA")
          row.Item("Campo6") = dr.Item("DESLINEA")
          row.Item("Campo7") = ""
          row.Item("Campo8") = ""
        ElseIf cortefamilia = 0 And cortelinea = 0 And corterubro = 1 Then
          row.Item("Campo3") = ""
          row.Item("Campo4") = ""
          row.Item("Campo5") = ""
          row.Item("Campo6") = ""
          row.Item("Campo7") = dr.Item("NUMRUBRO")
          row.Item("Campo8") = dr.Item("DESRUBRO")
        ElseIf cortefamilia = 0 And cortelinea = 0 And corterubro = 0 Then
          row.Item("Campo3") = ""
          row.Item("Campo4") = ""
          row.Item("Campo5") = ""
          row.Item("Campo6") = ""
          row.Item("Campo7") = ""
          row.Item("Campo8") = ""
        End If

        ' DESESTADO and the other state columns can be DBNull because of the left join, and they
        ' are stored as they are.
        row.Item("Campo9") = dr.Item("DESESTADO")
        row.Item("Campo10") = dr.Item("ORIGINAL")
        row.Item("Campo11") = dr.Item("FECHAINGRESO")


        ds.Tables("Detalle").Rows.Add(row)
      End While

      'SE GUARDA EL TITULO
      row = ds.Tables("Cabecera").NewRow()
      ' The header repeats the three cut flags in Numero2 to Numero4 alongside the filter texts,
      ' so the layout can tell which group columns hold data; the entry-date range goes in Campo25
      ' and Campo26.
      row.Item("Numero1") = titulo
      row.Item("Numero2") = cortefamilia
      row.Item("Numero3") = cortelinea
      row.Item("Numero4") = corterubro
      row.Item("Campo1") = empDescripcion
      row.Item("Campo2") = familia
      row.Item("Campo3") = linea
      row.Item("Campo4") = rubro
      row.Item("Campo5") = desdeproducto
      row.Item("Campo6") = hastaproducto
      row.Item("Campo7") = desdefamilia
      row.Item("Campo8") = hastafamilia
      row.Item("Campo9") = desdelinea
      row.Item("Campo10") = hastalinea
      row.Item("Campo11") = desderubro
      row.Item("Campo12") = hastarubro
      row.Item("Campo25") = desdefechaingreso
      row.Item("Campo26") = hastafechaingreso
      ds.Tables("Cabecera").Rows.Add(row)
    Catch ex As Exception
      MsgBox(ex.ToString)
    Finally
      ser.Cerrar(sqlc)
    End Try
    Return ds
  End Function
End Class
