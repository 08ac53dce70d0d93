Imports System.Data.SqlClient
Partial Public Class Informes
    ''' <summary>
    ''' Builds the detailed stock report per branch. One query joins active products with family,
    ''' line, rubro, currency and branch stock, sorted according to the grouping flags. Each result
    ''' becomes a Detalle row, and one Cabecera row holds the filter descriptions. cortefamilia,
    ''' cortelinea and corterubro are 1 to group by that level and 0 otherwise; tipo 1 sorts by
    ''' zero-padded keys.
    ''' </summary>
    Public Function infRangoExistenciaDetallado(ByVal desdesucursal As String, ByVal hastasucursal As String, ByVal desdeproducto As String, ByVal hastaproducto As String, ByVal familia As String, ByVal desdefamilia As String, ByVal hastafamilia As String, ByVal linea As String, ByVal desdelinea As String, ByVal hastalinea As String, ByVal rubro As String, ByVal desderubro As String, ByVal hastarubro As String, ByVal desdefechaingreso As String, ByVal hastafechaingreso As String, ByVal titulo As Byte, ByVal condiciones As String, ByVal orden As String, ByVal tipo As Byte, ByVal cortefamilia As Byte, ByVal cortelinea As Byte, ByVal corterubro As Byte) As DataSet
        ' Clears rows from the previous report kept in the shared ds before the layout is read
        ' again.
        ds.Clear()
        sql = ""
        ' The ORDEN columns left-pad codes with zeros, 25 characters for the barcode and 5 for the
        ' others, so text sorts like numbers: branches 2 and 10 sort as 00002 then 00010, whereas
        ' the raw text puts 10 before 2. The left joins to TPY, equipment and SIM stock add one
        ' row per matching serial item. The ESTADO tests keep rows with no match and serial items
        ' with state 0. condiciones follows the company filter, so it must be empty or start with
        ' AND.
        sql = " SELECT REPLICATE('0',25-LEN(RTRIM(P.CODIGOBARRA)))+LTRIM(RTRIM(P.CODIGOBARRA)) AS ORDENCODIGO, " _
            & " REPLICATE('0',5-LEN(RTRIM(F.NUMFAMILIA)))+LTRIM(RTRIM(F.NUMFAMILIA)) AS ORDENFAMILIA, " _
            & " REPLICATE('0',5-LEN(RTRIM(L.NUMLINEA)))+LTRIM(RTRIM(L.NUMLINEA)) AS ORDENLINEA, " _
            & " REPLICATE('0',5-LEN(RTRIM(R.NUMRUBRO)))+LTRIM(RTRIM(R.NUMRUBRO)) AS ORDENRUBRO, " _
            & " REPLICATE('0',5-LEN(RTRIM(S.NUMSUCURSAL)))+LTRIM(RTRIM(S.NUMSUCURSAL)) AS ORDENSUCURSAL, " _
            & " CONVERT(DATETIME, P.FECHAINGRESO) AS ORDENFECHAINGRESO, " _
            & " RTRIM(P.CODIGOBARRA) AS CODIGO, RTRIM(P.DESPRODUCTO) AS DESCRIPCION, " _
            & " RTRIM(F.NUMFAMILIA) AS NUMFAMILIA, ISNULL(RTRIM(F.DESFAMILIA), '') AS DESFAMILIA, " _
            & " RTRIM(L.NUMLINEA) AS NUMLINEA, ISNULL(RTRIM(L.DESLINEA), '') AS DESLINEA, " _
            & " RTRIM(R.NUMRUBRO) AS NUMRUBRO, ISNULL(RTRIM(R.DESRUBRO),'') AS DESRUBRO, " _
            & " CONVERT(VARCHAR(10), P.FECHAINGRESO, 103) AS FECHAINGRESO, " _
            & " RTRIM(P.CODIGOORIGINAL) AS ORIGINAL, " _
            & " RTRIM(E.NUMESTADOPRODUCTO) AS NUMESTADO, " _
            & " RTRIM(E.DESESTADOPRODUCTO) AS DESESTADO, " _
            & " RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS SUCURSAL, " _
            & " PS.CANTIDAD AS CANTIDAD, P.CODMONEDA AS CODMONEDA, RTRIM(M.NUMMONEDA) AS NUMMONEDA, " _
            & " RTRIM(M.DESMONEDA) AS MONEDA, P.ULTIMOCOSTO AS ULTIMOCOSTO, " _
            & " (P.ULTIMOCOSTO * PS.CANTIDAD) AS TOTALULTIMOCOSTO, " _
            & " P.ULTIMOCOSTO * (SELECT ISNULL(FACTORVENTA,0) FROM COTIZACION WHERE CODMONEDA = " _
            & "  P.CODMONEDA   AND FECHAMOVIMIENTO = (SELECT MAX(FECHAMOVIMIENTO) " _
            & "FROM COTIZACION WHERE CODMONEDA = " _
            & "  P.CODMONEDA  )) AS ULTIMOCOSTOINFORME, " _
            & " (P.ULTIMOCOSTO * PS.CANTIDAD) * (SELECT ISNULL(FACTORVENTA,0) FROM COTIZACION WHERE CODMONEDA =   " _
            & "P.CODMONEDA " _
            & " AND FECHAMOVIMIENTO = (SELECT MAX(FECHAMOVIMIENTO) FROM COTIZACION WHERE CODMONEDA = " _
            & "P.CODMONEDA )) AS TOTALULTIMOCOSTOINFORME, " _
            & " P.COSTOPP AS COSTOPROMEDIO, " _
            & " (ISNULL(P.COSTOPP,0) * PS.CANTIDAD) AS TOTALCOSTOPROMEDIO, " _
            & " ISNULL(P.COSTOPP,0) * (SELECT ISNULL(FACTORVENTA,0) FROM COTIZACION WHERE CODMONEDA =  " _
            & "P.CODMONEDA " _
            & " AND FECHAMOVIMIENTO = (SELECT MAX(FECHAMOVIMIENTO) FROM COTIZACION WHERE CODMONEDA =  " _
            & "P.CODMONEDA )) AS COSTOPROMEDIOINFORME, " _
            & " (ISNULL(P.COSTOPP,0) * PS.CANTIDAD) * (SELECT ISNULL(FACTORVENTA,0) FROM COTIZACION WHERE CODMONEDA =   " _
            & "P.CODMONEDA " _
            & " AND FECHAMOVIMIENTO = (SELECT MAX(FECHAMOVIMIENTO) FROM COTIZACION WHERE CODMONEDA =  " _
            & "P.CODMONEDA )) AS TOTALCOSTOPROMEDIOINFORME, " _
            & " ISNULL(RTRIM(T.NUMPTY), '') AS NUMTPY, " _
            & " ISNULL(RTRIM(Q.ESN), '') AS ESN, " _
            & " ISNULL(SI.NUMSINCARD, '') AS NUMSIMCARD " _
            & " FROM PRODUCTOS P " _
            & " INNER JOIN FAMILIA F ON P.CODFAMILIA = F.CODFAMILIA " _
            & " INNER JOIN LINEA L ON P.CODLINEA = L.CODLINEA " _
            & " INNER JOIN RUBRO R ON P.CODRUBRO = R.CODRUBRO " _
            & " INNER JOIN MONEDA M ON P.CODMONEDA = M.CODMONEDA " _
            & " INNER JOIN PRODUCTOSUCURSAL PS ON P.CODPRODUCTO = PS.CODPRODUCTO " _
            & " INNER JOIN SUCURSAL S ON PS.CODSUCURSAL = S.CODSUCURSAL " _
            & " LEFT OUTER JOIN ESTADOPRODUCTO E ON P.CODESTADOPRODUCTO = E.CODESTADOPRODUCTO " _
            & " LEFT OUTER JOIN TPYSTOCK T ON P.CODPRODUCTO = T.CODPRODUCTO AND S.CODSUCURSAL = T.CODSUCURSAL " _
            & " LEFT OUTER JOIN EQUIPOSSTOCK Q ON P.CODPRODUCTO = Q.CODPRODUCTO AND S.CODSUCURSAL = Q.CODSUCURSAL " _
            & " LEFT OUTER JOIN SIMCCARDSTOCK SI ON P.CODPRODUCTO = SI.CODPRODUCTO AND S.CODSUCURSAL = SI.CODSUCURSAL " _
            & " WHERE P.PRODUCTOACTIVO = 1 AND P.CODEMPRESA = " & empCodigo & " " & condiciones _
            & "  AND ISNULL(T.ESTADO, 0) = 0 " _
            & " AND ISNULL(Q.ESTADO, 0) = 0 " _
            & " AND ISNULL(SI.ESTADO, 0) = 0 " _
            & " ORDER BY "
        ' Each flag combination appends the branch key, then the chosen family, line and rubro
        ' keys, then orden verbatim. Example: cortefamilia 1, cortelinea 0, corterubro 1 with tipo
        ' 1 gives ORDER BY ORDENSUCURSAL, ORDENFAMILIA, ORDENRUBRO. If any flag is neither 0 nor
        ' 1, no branch matches, the statement ends in ORDER BY, and executing it fails into the
        ' catch below.
        If cortefamilia = 1 And cortelinea = 1 And corterubro = 1 Then
            If tipo = 1 Then
                sql &= " ORDENSUCURSAL, ORDENFAMILIA, ORDENLINEA, ORDENRUBRO " & orden & " "
            Else
                sql &= " NUMSUCURSAL,  NUMFAMILIA, NUMLINEA, NUMRUBRO " & orden & " "
            End If
        ElseIf cortefamilia = 1 And cortelinea = 1 And corterubro = 0 Then
            If tipo = 1 Then
                sql &= " ORDENSUCURSAL, ORDENFAMILIA, ORDENLINEA " & orden & " "
            Else
                sql &= " NUMSUCURSAL, NUMFAMILIA, NUMLINEA " & orden & " "
            End If
        ElseIf cortefamilia = 1 And cortelinea = 0 And corterubro = 0 Then
            If tipo = 1 Then
                sql &= " ORDENSUCURSAL, ORDENFAMILIA  " & orden & " "
            Else
                sql &= " NUMSUCURSAL, NUMFAMILIA " & orden & " "
            End If
        ElseIf cortefamilia = 1 And cortelinea = 0 And corterubro = 1 Then
            If tipo = 1 Then
                sql &= " ORDENSUCURSAL, ORDENFAMILIA, ORDENRUBRO   " & orden & " "
            Else
                sql &= " NUMSUCURSAL, NUMFAMILIA, NUMRUBRO " & orden & " "
            End If
        ElseIf cortefamilia = 0 And cortelinea = 1 And corterubro = 1 Then
            If tipo = 1 Then
                sql &= " ORDENSUCURSAL, ORDENLINEA, ORDENRUBRO " & orden & " "
            Else
                sql &= " NUMSUCURSAL, NUMLINEA, NUMRUBRO " & orden & " "
            End If
        ElseIf cortefamilia = 0 And cortelinea = 1 And corterubro = 0 Then
            If tipo = 1 Then
                sql &= " ORDENSUCURSAL, ORDENLINEA " & orden & " "
            Else
                sql &= " NUMSUCURSAL, NUMLINEA " & orden & " "
            End If
        ElseIf cortefamilia = 0 And cortelinea = 0 And corterubro = 1 Then
            If tipo = 1 Then
                sql &= " ORDENSUCURSAL, ORDENRUBRO " & orden & " "
            Else
                sql &= " NUMSUCURSAL, NUMRUBRO " & orden & " "
            End If
        ElseIf cortefamilia = 0 And cortelinea = 0 And corterubro = 0 Then
            If tipo = 1 Then
                sql &= " ORDENSUCURSAL " & orden & " "
            Else
                sql &= " NUMSUCURSAL " & orden & " "
            End If
        End If

        Try
            ' The layout read from direccion must supply the Detalle and Cabecera tables used
            ' below.
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            ' One Detalle row is produced per result row, so a product with several serial items
            ' in a branch appears once per item.
            While dr.Read
                row = ds.Tables("Detalle").NewRow

                row("Campo1") = dr.Item("CODIGO")
                row("Campo2") = dr.Item("DESCRIPCION")

                ' The same flag combinations decide which group columns are filled; levels that
                ' are not grouped get empty strings in Campo3 to Campo8.
                If cortefamilia = 1 And cortelinea = 1 And corterubro = 1 Then
                    row("Campo3") = dr.Item("NUMFAMILIA")
                    row("Campo4") = dr.Item("DESFAMILIA")
                    row("Campo5") = dr.Item("NUMLINEA")
                    row("Campo6") = dr.Item("DESLINEA")
                    row("Campo7") = dr.Item("NUMRUBRO")
                    row("Campo8") = dr.Item("DESRUBRO")
                ElseIf cortefamilia = 1 And cortelinea = 1 And corterubro = 0 Then
                    row("Campo3") = dr.Item("NUMFAMILIA")
                    row("Campo4") = dr.Item("DESFAMILIA")
                    row("Campo5") = dr.Item("NUMLINEA")
                    row("Campo6") = dr.Item("DESLINEA")
                    row("Campo7") = ""
                    row("Campo8") = ""

                ElseIf cortefamilia = 1 And cortelinea = 0 And corterubro = 0 Then
                    row("Campo3") = dr.Item("NUMFAMILIA")
                    row("Campo4") = dr.Item("DESFAMILIA")
                    row("Campo5") = ""
                    row("Campo6") = ""
                    row("Campo7") = ""
                    row("Campo8") = ""
                ElseIf cortefamilia = 1 And cortelinea = 0 And corterubro = 1 Then
                    row("Campo3") = dr.Item("NUMFAMILIA")
                    row("Campo4") = dr.Item("DESFAMILIA")
                    row("Campo5") = ""
                    row("Campo6") = ""
                    row("Campo7") = dr.Item("NUMRUBRO")
                    row("Campo8") = dr.Item("DESRUBRO")
                ElseIf cortefamilia = 0 And cortelinea = 1 And corterubro = 1 Then
                    row("Campo3") = ""
                    row("Campo4") = ""
                    row("Campo5") = dr.Item("NUMLINEA")
                    row("Campo6") = dr.Item("DESLINEA")
                    row("Campo7") = dr.Item("NUMRUBRO")
                    row("Campo8") = dr.Item("DESRUBRO")
                ElseIf cortefamilia = 0 And cortelinea = 1 And corterubro = 0 Then
                    row("Campo3") = ""
                    row("Campo4") = ""
                    row("Campo5") = dr.Item("NUMLINEA")
                    row("Campo6") = dr.Item("DESLINEA")
                    row("Campo7") = ""
                    row("Campo8") = ""
                ElseIf cortefamilia = 0 And cortelinea = 0 And corterubro = 1 Then
                    row("Campo3") = ""
                    row("Campo4") = ""
                    row("Campo5") = ""
                    row("Campo6") = ""
                    row("Campo7") = dr.Item("NUMRUBRO")
                    row("Campo8") = dr.Item("DESRUBRO")
                ElseIf cortefamilia = 0 And cortelinea = 0 And corterubro = 0 Then
                    row("Campo3") = ""
                    row("Campo4") = ""
                    row("Campo5") = ""
                    row("Campo6") = ""
                    row("Campo7") = ""
                    row("Campo8") = ""
                End If
                ' Branch number and name are always filled, since every ordering starts with the
                ' branch key.
                row("Campo9") = dr.Item("NUMSUCURSAL")
                row("Campo10") = dr.Item("SUCURSAL")
                row("Campo11") = dr.Item("FECHAINGRESO")
                row("Campo12") = dr.Item("NUMMONEDA")
                ' Numero1 is the branch quantity from PRODUCTOSUCURSAL, and each serial row of the
                ' same product and branch repeats it.
                row("Numero1") = dr.Item("CANTIDAD")

                ' Campo13 takes the first non-empty serial among TPY number, ESN and SIM number;
                ' the query turns missing ones into empty strings, so a product without serial
                ' stock gets "".
                If dr.Item("NUMTPY") <> "" Then
                    row("Campo13") = dr.Item("NUMTPY")
                ElseIf dr.Item("ESN") <> "" Then
                    row("Campo13") = dr.Item("ESN")
                ElseIf dr.Item("NUMSIMCARD") <> "" Then
                    row("Campo13") = dr.Item("NUMSIMCARD")
                Else
                    row("Campo13") = ""
                End If
                ds.Tables("Detalle").Rows.Add(row)
            End While
            ' The header repeats the grouping flags in Numero2 to Numero4 next to the title and
            ' the range descriptions.
            row = ds.Tables("Cabecera").NewRow
            row("Numero1") = titulo
            row("Numero2") = cortefamilia
            row("Numero3") = cortelinea
            row("Numero4") = corterubro
            row("Campo1") = empDescripcion
            row("Campo2") = familia
            row("Campo3") = linea
            row("Campo4") = rubro
            row("Campo5") = desdeproducto
            row("Campo6") = hastaproducto
            row("Campo7") = desdefamilia
            row("Campo8") = hastafamilia
            row("Campo9") = desdelinea
            row("Campo10") = hastalinea
            row("Campo11") = desderubro
            row("Campo12") = hastarubro
            row("Campo25") = desdefechaingreso
            row("Campo26") = hastafechaingreso
            row("Campo27") = desdesucursal
            row("Campo28") = hastasucursal

            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            ' Any error, including a failed query, is shown and the connection closed; ds may then
            ' hold some Detalle rows and no Cabecera row.
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function
    ''' <summary>
    ''' Builds the purchase-order load-control report. Each order detail line of the company becomes
    ''' a Detalle row with quantity, authorized quantity, cost and total. Each row also gets a total
    ''' in the report currency, and one Cabecera row holds the filter descriptions.
    ''' </summary>
    Public Function infControlCargaOrden(ByVal moneda_informe As Long, ByVal moneda_descripcion As String, ByVal cotizacion As Decimal, ByVal candecimales As Integer, ByVal sucursal_desde As String, ByVal suc_descripcion_desde As String, ByVal sucursal_hasta As String, ByVal suc_descripcion_hasta As String, ByVal codigo_desde As String, ByVal cod_descripcion_desde As String, ByVal codigo_hasta As String, ByVal cod_descripcion_hasta As String, ByVal comprobante_desde As String, ByVal comprobante_descripcion_desde As String, ByVal comprobante_hasta As String, ByVal comprobante_descripcion_hasta As String, ByVal moneda_desde As String, ByVal moneda_descripcion_desde As String, ByVal moneda_hasta As String, ByVal moneda_descripcion_hasta As String, ByVal fecha_desde As String, ByVal fecha_hasta As String, ByVal condiciones As String, ByVal TARJETA As Long, ByVal ESN As Long, ByVal SIMCARD As Long, ByVal mostrardetalle As Boolean, ByVal titulo As Byte) As DataSet
        ' Clears rows of any earlier report from the shared ds before the layout is read again.
        ds.Clear()
        Dim condicion As String = ""
        Dim produccion As String = ""
        Dim conexion As New SqlConnection
        Dim cmd2 As New SqlCommand
        Dim consulta As String = ""

        sql = ""
        ' TOTAL is quantity times cost in the order's currency, and TOTALINFORME multiplies it by
        ' the order's COTIZACION1; a null authorized quantity reads as 0. condiciones follows the
        ' company filter, so it must be empty or start with AND. Rows come out grouped by branch,
        ' voucher type and order number.
        sql = " SELECT RTRIM(OC.NUMORDENCOMPRA) AS NUMORDENCOMPRA, OC.PLAZOENTREGA, " _
            & " CONVERT(VARCHAR(10),OC.FECHAORDEN,103) AS FECHAORDEN, " _
            & " RTRIM(P.CODIGOBARRA) AS CODIGO, RTRIM(P.DESPRODUCTO) AS DESCRIPCION, " _
            & " OCD.CANTIDAD AS CANTIDAD, OCD.COSTO AS COSTO, ISNULL(OCD.CANTIDADAUTORI,0) AS CANTAUTORIZADO, " _
            & " OC.COTIZACION1 AS COTIZACION1, OC.COTIZACION2 AS COTIZACION2, " _
            & " OCD.CANTIDAD*OCD.COSTO AS TOTAL, P.CODLINEA AS CODLINEA, " _
            & " (OCD.CANTIDAD*OCD.COSTO) * OC.COTIZACION1 AS TOTALINFORME, " _
            & " OC.CODMONEDA AS CODMONEDA,RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS DESMONEDA, " _
            & " RTRIM(PRO.NUMPROVEEDOR) AS NUMPROVEEDOR, RTRIM(PRO.APELLIDO)+' '+RTRIM(PRO.NOMBRE) AS DESPROVEEDOR, " _
            & " RTRIM(TC.NUMTIPOCOMPRO) AS TIPOCOMPROBANTE,RTRIM(TC.DESCOMPROBANTE) AS DESCOMPROBANTE, " _
            & " RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS SUCURSAL " _
            & " FROM ORDENCOMPRA OC " _
            & " INNER JOIN ORDENCOMPRADETALLE OCD ON OC.CODORDENCOMPRA = OCD.CODORDENCOMPRA " _
            & " INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = OCD.CODPRODUCTO " _
            & " INNER JOIN MONEDA M ON M.CODMONEDA = OC.CODMONEDA " _
            & " INNER JOIN PROVEEDOR PRO ON PRO.CODPROVEEDOR = OC.CODPROVEEDOR " _
            & " INNER JOIN TIPOCOMPROBANTE TC ON OC.CODCOMPROBANTE = TC.CODCOMPROBANTE " _
            & " INNER JOIN SUCURSAL S ON OC.CODSUCURSAL = S.CODSUCURSAL " _
            & " WHERE OC.CODEMPRESA = " & empCodigo & " " & condiciones _
            & "  ORDER BY NUMSUCURSAL, TIPOCOMPROBANTE, NUMORDENCOMPRA "

        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            ' Both sqlc and conexion are opened before the main command runs; the outer Finally
            ' closes both.
            ser.Abrir(conexion)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            cmd2.Connection = conexion
            dr = cmd.ExecuteReader
            Try
                While dr.Read
                    row = ds.Tables("Detalle").NewRow

                    ' Every row carries the mostrardetalle flag in Campo11 and the fixed text "0"
                    ' in Campo9.
                    row("Campo11") = mostrardetalle
                    row("Campo1") = dr.Item("SUCURSAL")
                    row("Campo3") = dr.Item("DESCOMPROBANTE")
                    row("Campo4") = dr.Item("NUMORDENCOMPRA")
                    row("Campo7") = dr.Item("CODIGO")
                    row("Campo9") = "0"
                    row("Campo2") = dr.Item("FECHAORDEN")

                    row("Campo5") = dr.Item("DESPROVEEDOR")
                    row("Campo6") = dr.Item("DESMONEDA")
                    row("Numero4") = dr.Item("COTIZACION1")
                    row("Campo8") = dr.Item("DESCRIPCION")
                    row("Numero5") = dr.Item("CANTIDAD")
                    row("Numero8") = dr.Item("CANTAUTORIZADO")
                    row("Numero6") = dr.Item("COSTO")
                    row("Numero7") = dr.Item("TOTAL")
                    ' Orders already in the report currency keep TOTAL; others are converted.
                    ' Example: quantity 10 at cost 2.5 with COTIZACION1 7000 gives TOTALINFORME
                    ' 175000, and with cotizacion 7000 Numero10 is 25.
                    If dr.Item("CODMONEDA") = moneda_informe Then
                        row("Numero10") = dr.Item("TOTAL")
                    Else
                        row("Numero10") = Math.Round(dr.Item("TOTALINFORME") / cotizacion, candecimales)
                    End If
                    ds.Tables("Detalle").Rows.Add(row)
                End While
                ' The header is written only after all rows have been read, so an error in the
                ' loop leaves it out.
                row = ds.Tables("Cabecera").NewRow
                row("Numero1") = titulo
                row("Campo1") = empDescripcion
                row("Campo16") = suc_descripcion_desde
                row("Campo17") = suc_descripcion_hasta
                row("Campo18") = cod_descripcion_desde
                row("Campo19") = cod_descripcion_hasta
                row("Campo24") = comprobante_descripcion_desde
                row("Campo25") = comprobante_descripcion_hasta
                row("Campo26") = moneda_descripcion_desde
                row("Campo27") = moneda_descripcion_hasta
                row("Campo14") = fecha_desde
                row("Campo15") = fecha_hasta
                row("Campo28") = moneda_descripcion
                row("Campo29") = cotizacion
                ds.Tables("Cabecera").Rows.Add(row)
            Catch ex As SqlException
                ' A SqlException during reading is shown and not rethrown, and the partly filled
                ' ds is still returned.
                MsgBox(ex.ToString)
            Finally
                ser.Cerrar(sqlc)
            End Try
        Catch ex As Exception
            ' Errors outside the loop, such as a failed ReadXml or a connection that cannot be
            ' opened, are shown in a message box.
            MsgBox(ex.ToString)
        Finally
            ' conexion is closed only here, so it stays open until the outer block ends.
            ser.Cerrar(sqlc)
            ser.Cerrar(conexion)
        End Try
        ' The shared ds is returned in every case, so callers must inspect its tables for rows
        ' instead of relying on an exception.
        Return ds
    End Function
End Class
