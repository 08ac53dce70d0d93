Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb


Partial Public Class Informes


#Region "ExistenciaPorRangoProductoPorSucursal"
    ''' <summary>
    ''' Builds and runs a stock-per-branch query for active products of the company in empCodigo,
    ''' then fills the Detalle and Cabecera tables of the shared ds and returns it. The product,
    ''' family, line, rubro, date and branch range arguments are only copied into the header row.
    ''' Rows are filtered only by the caller's condiciones text. tipo, tipocosto and the three corte
    ''' flags choose the sort order, which group columns are filled and which cost is shown.
    ''' </summary>
    Public Function infRangoProductoPorSucursal(ByVal desdesucursal As String, ByVal hastasucursal As String, ByVal desdeproducto As String, _
                                                 ByVal hastaproducto As String, ByVal familia As String, ByVal desdefamilia As String, _
                                                 ByVal hastafamilia As String, ByVal linea As String, ByVal desdelinea As String, _
                                                 ByVal hastalinea As String, ByVal rubro As String, ByVal desderubro As String, _
                                                 ByVal hastarubro As String, ByVal desdefechaingreso As String, ByVal hastafechaingreso As String, _
                                                 ByVal monedainforme As Long, ByVal monedadescripcion As String, ByVal cotizacion As String, _
                                                 ByVal canDecimales As Integer, ByVal tipocosto As Byte, ByVal titulo As Byte, _
                                                 ByVal condiciones As String, ByVal orden As String, ByVal tipo As Byte, _
                                                 ByVal cortefamilia As Byte, ByVal cortelinea As Byte, ByVal corterubro As Byte) As DataSet

        ' ds is a class member that CARGAR_ImportStock also fills, so rows from an earlier report
        ' are cleared before this one is loaded.
        ds.Clear()
        sql = ""

            ' ORDEN columns pad codes with zeros to a fixed width so that text sorts in number
            ' order: family 7 becomes 00007 and comes before 00012, while plain 7 sorts after 12.
            ' REPLICATE gives NULL for a negative count, so a code longer than 5 (or 25)
            ' characters gets a NULL ORDEN value. Each INFORME cost is multiplied by FACTORVENTA
            ' from the latest COTIZACION row for the product's currency. If no such row exists the
            ' column is NULL, and a NULL factor gives 0. condiciones follows the company filter
            ' directly, so it must be empty or begin with a connective such as AND.
            sql = " SELECT REPLICATE('0',25-LEN(RTRIM(P.CODIGOBARRA)))+LTRIM(RTRIM(P.CODIGOBARRA)) AS ORDENCODIGO, " & _
                  " REPLICATE('0',5-LEN(RTRIM(F.NUMFAMILIA)))+LTRIM(RTRIM(F.NUMFAMILIA)) AS ORDENFAMILIA, " & _
                  " REPLICATE('0',5-LEN(RTRIM(L.NUMLINEA)))+LTRIM(RTRIM(L.NUMLINEA)) AS ORDENLINEA, " & _
                  " REPLICATE('0',5-LEN(RTRIM(R.NUMRUBRO)))+LTRIM(RTRIM(R.NUMRUBRO)) AS ORDENRUBRO, " & _
                  " REPLICATE('0',5-LEN(RTRIM(S.NUMSUCURSAL)))+LTRIM(RTRIM(S.NUMSUCURSAL)) AS ORDENSUCURSAL, " & _
                  " CONVERT(DATETIME, P.FECHAINGRESO) AS ORDENFECHAINGRESO, " & _
                  " RTRIM(P.CODIGOBARRA) AS CODIGO, RTRIM(P.DESPRODUCTO) AS DESCRIPCION, " & _
                  " RTRIM(F.NUMFAMILIA) AS NUMFAMILIA, ISNULL(RTRIM(F.DESFAMILIA), '') AS DESFAMILIA, " & _
                  " RTRIM(L.NUMLINEA) AS NUMLINEA, ISNULL(RTRIM(L.DESLINEA), '') AS DESLINEA, " & _
                  " RTRIM(R.NUMRUBRO) AS NUMRUBRO, ISNULL(RTRIM(R.DESRUBRO),'') AS DESRUBRO, " & _
                  " CONVERT(VARCHAR(10), P.FECHAINGRESO, 103) AS FECHAINGRESO, " & _
                  " RTRIM(P.CODIGOORIGINAL) AS ORIGINAL, " & _
                  " RTRIM(E.NUMESTADOPRODUCTO) AS NUMESTADO, " & _
                  " RTRIM(E.DESESTADOPRODUCTO) AS DESESTADO, " & _
                  " RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS SUCURSAL, " & _
                  " PS.CANTIDAD AS CANTIDAD, P.CODMONEDA AS CODMONEDA, RTRIM(M.NUMMONEDA) AS NUMMONEDA, " & _
                  " RTRIM(M.DESMONEDA) AS MONEDA, P.ULTIMOCOSTO AS ULTIMOCOSTO, " & _
                  " (P.ULTIMOCOSTO * PS.CANTIDAD) AS TOTALULTIMOCOSTO, " & _
                   " P.ULTIMOCOSTO * (SELECT ISNULL(FACTORVENTA,0)" & _
                   " FROM COTIZACION WHERE CODMONEDA = " & _
                     "  P.CODMONEDA  " & _
                   " AND FECHAMOVIMIENTO = (SELECT MAX(FECHAMOVIMIENTO)" & _
                                         " FROM COTIZACION WHERE CODMONEDA = " & _
                                                "  P.CODMONEDA " & _
                                         " )) AS ULTIMOCOSTOINFORME, " & _
                  " (P.ULTIMOCOSTO * PS.CANTIDAD) * (SELECT ISNULL(FACTORVENTA,0)" & _
                   " FROM COTIZACION WHERE CODMONEDA = " & _
                     "  P.CODMONEDA" & _
                   "  AND FECHAMOVIMIENTO = (SELECT MAX(FECHAMOVIMIENTO)" & _
                                         " FROM COTIZACION WHERE CODMONEDA =" & _
                                                " P.CODMONEDA" & _
                                         " )) AS TOTALULTIMOCOSTOINFORME, " & _
                  " P.COSTOPP AS COSTOPROMEDIO, " & _
                  " (ISNULL(P.COSTOPP,0) * PS.CANTIDAD) AS TOTALCOSTOPROMEDIO, " & _
                   " ISNULL(P.COSTOPP,0) * (SELECT ISNULL(FACTORVENTA,0)" & _
                   " FROM COTIZACION WHERE CODMONEDA =" & _
                     "  P.CODMONEDA " & _
                   " AND FECHAMOVIMIENTO = (SELECT MAX(FECHAMOVIMIENTO)" & _
                                         " FROM COTIZACION WHERE CODMONEDA =" & _
                                                "  P.CODMONEDA" & _
                                         " )) AS COSTOPROMEDIOINFORME, " & _
                  " (ISNULL(P.COSTOPP,0) * PS.CANTIDAD) * (SELECT ISNULL(FACTORVENTA,0)" & _
                   " FROM COTIZACION WHERE CODMONEDA = " & _
                     "  P.CODMONEDA " & _
                   " AND FECHAMOVIMIENTO = (SELECT MAX(FECHAMOVIMIENTO)" & _
                                         " FROM COTIZACION WHERE CODMONEDA =" & _
                                                "  P.CODMONEDA" & _
                                         " )) AS TOTALCOSTOPROMEDIOINFORME " & _
                  " FROM PRODUCTOS P " & _
                  " INNER JOIN FAMILIA F ON P.CODFAMILIA = F.CODFAMILIA " & _
                  " INNER JOIN LINEA L ON P.CODLINEA = L.CODLINEA " & _
                  " INNER JOIN RUBRO R ON P.CODRUBRO = R.CODRUBRO " & _
                  " INNER JOIN MONEDA M ON P.CODMONEDA = M.CODMONEDA " & _
                  " INNER JOIN PRODUCTOSUCURSAL PS ON P.CODPRODUCTO = PS.CODPRODUCTO " & _
                  " INNER JOIN SUCURSAL S ON PS.CODSUCURSAL = S.CODSUCURSAL " & _
                  " LEFT OUTER JOIN ESTADOPRODUCTO E ON P.CODESTADOPRODUCTO = E.CODESTADOPRODUCTO " & _
                  " WHERE P.PRODUCTOACTIVO = 1 AND P.CODEMPRESA = " & empCodigo & " " & condiciones & _
                  "  ORDER BY "

            ' Rows always sort by branch first, then by each enabled group level in the order
            ' family, line, rubro, then by orden. orden must be empty or start with a comma. A
            ' corte value other than 0 or 1 matches no branch and leaves ORDER BY with no columns,
            ' so the query fails and the error goes to the message box.
            If (cortefamilia = 1 And cortelinea = 1 And corterubro = 1) Then
                ' tipo 1 sorts on the zero-padded ORDEN columns, giving numeric order. Any other
                ' value sorts on the raw NUM text, where 12 comes before 7.
                If (tipo = 1) Then
                    sql = sql & " ORDENSUCURSAL, ORDENFAMILIA, ORDENLINEA, ORDENRUBRO " & orden & " "
                Else
                    sql = sql & " NUMSUCURSAL,  NUMFAMILIA, NUMLINEA, NUMRUBRO " & orden & " "
                End If

            ElseIf (cortefamilia = 1 And cortelinea = 1 And corterubro = 0) Then
                If (tipo = 1) Then
                    sql = sql & " ORDENSUCURSAL, ORDENFAMILIA, ORDENLINEA " & orden & " "
                Else
                    sql = sql & " NUMSUCURSAL, NUMFAMILIA, NUMLINEA " & orden & " "
                End If

            ElseIf (cortefamilia = 1 And cortelinea = 0 And corterubro = 0) Then
                If (tipo = 1) Then
                    sql = sql & " ORDENSUCURSAL, ORDENFAMILIA  " & orden & " "
                Else
                    sql = sql & " NUMSUCURSAL, NUMFAMILIA " & orden & " "
                End If

            ElseIf (cortefamilia = 1 And cortelinea = 0 And corterubro = 1) Then
                If (tipo = 1) Then
                    sql = sql & " ORDENSUCURSAL, ORDENFAMILIA, ORDENRUBRO   " & orden & " "
                Else
                    sql = sql & " NUMSUCURSAL, NUMFAMILIA, NUMRUBRO " & orden & " "
                End If

            ElseIf (cortefamilia = 0 And cortelinea = 1 And corterubro = 1) Then
                If (tipo = 1) Then
                    sql = sql & " ORDENSUCURSAL, ORDENLINEA, ORDENRUBRO " & orden & " "
                Else
                    sql = sql & " NUMSUCURSAL, NUMLINEA, NUMRUBRO " & orden & " "
                End If

            ElseIf (cortefamilia = 0 And cortelinea = 1 And corterubro = 0) Then
                If (tipo = 1) Then
                    sql = sql & " ORDENSUCURSAL, ORDENLINEA " & orden & " "
                Else
                    sql = sql & " NUMSUCURSAL, NUMLINEA " & orden & " "
                End If

            ElseIf (cortefamilia = 0 And cortelinea = 0 And corterubro = 1) Then
                If (tipo = 1) Then
                    sql = sql & " ORDENSUCURSAL, ORDENRUBRO " & orden & " "
                Else
                    sql = sql & " NUMSUCURSAL, NUMRUBRO " & orden & " "
                End If

            ElseIf (cortefamilia = 0 And cortelinea = 0 And corterubro = 0) Then
                If (tipo = 1) Then
                    sql = sql & " ORDENSUCURSAL " & orden & " "
                Else
                    sql = sql & " NUMSUCURSAL " & orden & " "
                End If
            End If

        Try
            ' The XML at direccion must define the Detalle and Cabecera tables before NewRow is
            ' called on them. It is read after the Clear, so its contents make up the starting
            ' state of ds.
            ds.ReadXml(direccion)

            ser.Abrir(sqlc)
            ' The command is bound to sqlc only after ser.Abrir has been called with that same
            ' connection.
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader


            Do While dr.Read()

                ' Each reader row produces exactly one Detalle row. Campo1 and Campo2 are always
                ' the product code and description.
                row = ds.Tables("Detalle").NewRow
                row.Item("Campo1") = dr.Item("CODIGO")
                row.Item("Campo2") = dr.Item("DESCRIPCION")
                ' Only the group levels switched on by the corte flags get their number and
                ' description. The rest are blanked, so the report groups on the same columns the
                ' ORDER BY sorted. For example, with family on, line off and rubro on, Campo3,
                ' Campo4, Campo7 and Campo8 are filled and Campo5 and Campo6 stay empty.
                If (cortefamilia = 1 And cortelinea = 1 And corterubro = 1) Then
                    row.Item("Campo3") = dr.Item("NUMFAMILIA")
                    row.Item("Campo4") = dr.Item("DESFAMILIA")
                    row.Item("Campo5") = dr.Item("NUMLINEA")
                    row.Item("Campo6") = dr.Item("DESLINEA")
                    row.Item("Campo7") = dr.Item("NUMRUBRO")
                    row.Item("Campo8") = dr.Item("DESRUBRO")
                ElseIf (cortefamilia = 1 And cortelinea = 1 And corterubro = 0) Then
                    row.Item("Campo3") = dr.Item("NUMFAMILIA")
                    row.Item("Campo4") = dr.Item("DESFAMILIA")
                    row.Item("Campo5") = dr.Item("NUMLINEA")
                    row.Item("Campo6") = dr.Item("DESLINEA")
                    row.Item("Campo7") = ""
                    row.Item("Campo8") = ""
                ElseIf (cortefamilia = 1 And cortelinea = 0 And corterubro = 0) Then
                    row.Item("Campo3") = dr.Item("NUMFAMILIA")
                    row.Item("Campo4") = dr.Item("DESFAMILIA")
                    row.Item("Campo5") = ""
                    row.Item("Campo6") = ""
                    row.Item("Campo7") = ""
                    row.Item("Campo8") = ""
                ElseIf (cortefamilia = 1 And cortelinea = 0 And corterubro = 1) Then
                    row.Item("Campo3") = dr.Item("NUMFAMILIA")
                    row.Item("Campo4") = dr.Item("DESFAMILIA")
                    row.Item("Campo5") = ""
                    row.Item("Campo6") = ""
                    row.Item("Campo7") = dr.Item("NUMRUBRO")
                    row.Item("Campo8") = dr.Item("DESRUBRO")
                ElseIf (cortefamilia = 0 And cortelinea = 1 And corterubro = 1) Then
                    row.Item("Campo3") = ""
                    row.Item("Campo4") = ""
                    row.Item("Campo5") = dr.Item("NUMLINEA")
                    row.Item("Campo6") = dr.Item("DESLINEA")
                    row.Item("Campo7") = dr.Item("NUMRUBRO")
                    row.Item("Campo8") = dr.Item("DESRUBRO")
                ElseIf (cortefamilia = 0 And cortelinea = 1 And corterubro = 0) Then
                    row.Item("Campo3") = ""
                    row.Item("Campo4") = ""
                    row.Item("Campo5") = dr.Item("NUMLINEA")
                    row.Item("Campo6") = dr.Item("DESLINEA")
                    row.Item("Campo7") = ""
                    row.Item("Campo8") = ""
                ElseIf (cortefamilia = 0 And cortelinea = 0 And corterubro = 1) Then
                    row.Item("Campo3") = ""
                    row.Item("Campo4") = ""
                    row.Item("Campo5") = ""
                    row.Item("Campo6") = ""
                    row.Item("Campo7") = dr.Item("NUMRUBRO")
                    row.Item("Campo8") = dr.Item("DESRUBRO")
                ElseIf (cortefamilia = 0 And cortelinea = 0 And corterubro = 0) Then
                    row.Item("Campo3") = ""
                    row.Item("Campo4") = ""
                    row.Item("Campo5") = ""
                    row.Item("Campo6") = ""
                    row.Item("Campo7") = ""
                    row.Item("Campo8") = ""
                End If
                ' Branch data is written for every row because branch is always the first sort
                ' key. Campo11 holds the entry date as dd/mm/yyyy text, from CONVERT style 103.
                row.Item("Campo9") = dr.Item("NUMSUCURSAL")
                row.Item("Campo10") = dr.Item("SUCURSAL")
                row.Item("Campo11") = dr.Item("FECHAINGRESO")
                row.Item("Campo12") = dr.Item("NUMMONEDA")
                row.Item("Numero1") = dr.Item("CANTIDAD")
                ' When the report currency matches the product's currency, the stored costs are
                ' copied without conversion or rounding. In that case a NULL COSTOPP reaches
                ' Numero2 as DBNull, while its total was already turned into 0 by ISNULL in the
                ' query.
                If (monedainforme = dr.Item("CODMONEDA")) Then
                    ' tipocosto 1 selects the average cost (COSTOPP). Any other value selects the
                    ' last cost.
                    If (tipocosto = 1) Then
                        row.Item("Numero2") = dr.Item("COSTOPROMEDIO")
                        row.Item("Numero3") = dr.Item("TOTALCOSTOPROMEDIO")
                    Else
                        row.Item("Numero2") = dr.Item("ULTIMOCOSTO")
                        row.Item("Numero3") = dr.Item("TOTALULTIMOCOSTO")
                    End If
                Else
                    If (tipocosto = 1) Then
                        ' In the other currency case the converted cost is divided by cotizacion
                        ' and rounded to canDecimales. For example, a cost of 10 with FACTORVENTA
                        ' 40 gives 400, and with cotizacion "20" that becomes 400 / 20 = 20. A
                        ' NULL cost from a missing rate row becomes 0. cotizacion is text and is
                        ' converted for the division, so non-numeric text raises an error that is
                        ' caught below.
                        row.Item("Numero2") = Math.Round(If(IsDBNull(dr.Item("COSTOPROMEDIOINFORME")), 0, dr.Item("COSTOPROMEDIOINFORME")) / cotizacion, canDecimales)
                        row.Item("Numero3") = Math.Round(If(IsDBNull(dr.Item("TOTALCOSTOPROMEDIOINFORME")), 0, dr.Item("TOTALCOSTOPROMEDIOINFORME")) / cotizacion, canDecimales)
                    Else
                        row.Item("Numero2") = Math.Round(If(IsDBNull(dr.Item("ULTIMOCOSTOINFORME")), 0, dr.Item("ULTIMOCOSTOINFORME")) / cotizacion, canDecimales)
                        row.Item("Numero3") = Math.Round(If(IsDBNull(dr.Item("TOTALULTIMOCOSTOINFORME")), 0, dr.Item("TOTALULTIMOCOSTOINFORME")) / cotizacion, canDecimales)
                    End If

                End If
                ' The row is added inside the loop, so if a later row fails, the rows before it
                ' stay in Detalle.
                ds.Tables("Detalle").Rows.Add(row)

            Loop

            ' A single header row carries the title flag and the three corte flags in Numero1 to
            ' Numero4, so the report layout can tell which group levels are active. The range
            ' filters are copied as text into Campo fields. Campo13 to Campo24 are not set here.
            row = ds.Tables("Cabecera").NewRow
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
            row.Item("Campo27") = desdesucursal
            row.Item("Campo28") = hastasucursal
            row.Item("Campo29") = monedadescripcion
            row.Item("Campo30") = cotizacion
            ' Only the unit-cost caption changes with tipocosto. The total caption is "Total"
            ' either way.
            If (tipocosto = 1) Then
                row.Item("Campo31") = "Costo Promedio"
                row.Item("Campo32") = "Total"
            Else
                row.Item("Campo31") = "Costo Unitario"
                row.Item("Campo32") = "Total"
            End If

            ds.Tables("Cabecera").Rows.Add(row)

        Catch ex As Exception
            ' Any failure, including a SQL error or a bad conversion, is shown in a message box
            ' with its full text. The method then still returns ds, which may hold some Detalle
            ' rows and no Cabecera row.
            MsgBox(ex.ToString)
        Finally
            ' Cerrar runs on sqlc whether or not the query succeeded. This includes the case where
            ' ReadXml fails before Abrir has been called.
            ser.Cerrar(sqlc)
        End Try

        ' The returned object is the shared ds itself, so the next report method that clears it
        ' also clears what this call returned.
        Return ds

    End Function
#End Region


End Class
