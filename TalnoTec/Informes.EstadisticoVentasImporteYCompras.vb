Imports System.Data
Imports System.Data.SqlClient
Imports BD
Imports Funcion

Partial Public Class Informes

    ''' <summary>
    ''' Builds a monthly sales-amount report for each branch, family, line, category and product,
    ''' and a monthly purchase-quantity report for the same groups. Each function clears the shared
    ''' DataSet ds, builds a grouped SQL query in the shared sql string, loads the report structure
    ''' from the XML at direccion, and runs the query through cmd and dr on sqlc between ser.Abrir
    ''' and ser.Cerrar. Each reader row becomes a Detalle row with one month column filled, zeros in
    ''' the other months, plus an average column and a total column. A single Cabecera row then
    ''' records the title and the filters that were passed in. Errors are shown in a message box,
    ''' and ds is still returned.
    ''' </summary>
    Public Function infEstadisticoVentasImporte(ByVal desdesucursal As String, ByVal hastasucursal As String, _
    ByVal familia As String, ByVal desdefamilia As String, ByVal hastafamilia As String, _
    ByVal linea As String, ByVal desdelinea As String, ByVal hastalinea As String, _
    ByVal rubro As String, ByVal desderubro As String, ByVal hastarubro As String, _
    ByVal desdeproducto As String, ByVal hastaproducto As String, ByVal desdeFecha As String, ByVal hastaFecha As String, _
    ByVal moneda As String, ByVal cotizacion As String, ByVal canDecimales As Integer, ByVal condiciones As String, _
    ByVal titulo As Byte, ByVal tipo As Byte, ByVal tipoImporte As Byte) As DataSet
        
        ' Clearing first keeps rows from the previous report out of the shared DataSet before the
        ' XML is read into it again.
        ds.Clear()
        sql = ""

        ' Grouping is by the internal codes, so MAX only picks the single number or description
        ' for each group. The ORDEN columns left-pad with zeros to 5 characters, or 25 for the
        ' barcode, so text order matches numeric order. For example, '12' becomes '00012'. Amounts
        ' are quantity times price times the sale's COTIZACION1, summed per product and month.
        ' condiciones is inserted right after the ESTADO filter, so it must start with its own
        ' connector, such as AND.
        sql = " SELECT REPLICATE('0',5-LEN(MAX(RTRIM(S.NUMSUCURSAL))))+LTRIM(MAX(RTRIM(S.NUMSUCURSAL))) AS SUCURSALORDEN, " & _
        " MAX(RTRIM(S.NUMSUCURSAL)) AS NUMSUCURSAL, MAX(RTRIM(S.DESSUCURSAL)) AS DESSUCURSAL, " & _
        " REPLICATE('0',5-LEN(MAX(RTRIM(F.NUMFAMILIA))))+LTRIM(MAX(RTRIM(F.NUMFAMILIA))) AS FAMILIAORDEN, " & _
        " MAX(RTRIM(F.NUMFAMILIA)) AS NUMFAMILIA, MAX(RTRIM(F.DESFAMILIA)) AS DESFAMILIA, " & _
        " REPLICATE('0',5-LEN(MAX(RTRIM(L.NUMLINEA))))+LTRIM(MAX(RTRIM(L.NUMLINEA))) AS LINEAORDEN, " & _
        " MAX(RTRIM(L.NUMLINEA)) AS NUMLINEA, MAX(RTRIM(L.DESLINEA)) AS DESLINEA, " & _
        " REPLICATE('0',5-LEN(MAX(RTRIM(R.NUMRUBRO))))+LTRIM(MAX(RTRIM(R.NUMRUBRO))) AS RUBROORDEN, " & _
        " MAX(RTRIM(R.NUMRUBRO)) AS NUMRUBRO, MAX(RTRIM(R.DESRUBRO)) AS DESRUBRO, " & _
        " REPLICATE('0',25-LEN(MAX(RTRIM(P.CODIGOBARRA))))+LTRIM(MAX(RTRIM(P.CODIGOBARRA))) AS CODIGOBARRAORDEN, " & _
        " MAX(RTRIM(P.CODIGOBARRA)) AS CODIGOBARRA, MAX(RTRIM(P.DESPRODUCTO))AS DESCRIPCION, " & _
        " MAX(MONTH(V.FECHAVENTA)) AS MESFECHAVENTA, " & _
        " SUM(VD.CANTIDADVENTA * VD.PRECIOVENTANETO * V.COTIZACION1) AS IMPORTENETO, " & _
        " SUM(VD.CANTIDADVENTA * VD.PRECIOVENTABRUTO * V.COTIZACION1) AS IMPORTEBRUTO " & _
        " FROM VENTAS V INNER JOIN SUCURSAL S ON V.CODSUCURSAL = S.CODSUCURSAL " & _
        " INNER JOIN VENTASDETALLE VD ON V.CODVENTA = VD.CODVENTA " & _
        " INNER JOIN PRODUCTOS P ON VD.CODPRODUCTO = P.CODPRODUCTO " & _
        " INNER JOIN FAMILIA F ON P.CODFAMILIA = F.CODFAMILIA " & _
        " INNER JOIN LINEA L ON P.CODLINEA = L.CODLINEA " & _
        " INNER JOIN RUBRO R ON P.CODRUBRO = R.CODRUBRO " & _
        " WHERE V.ESTADO = 0 " & condiciones & _
        " GROUP BY V.CODSUCURSAL, P.CODFAMILIA, P.CODLINEA, P.CODRUBRO, P.CODPRODUCTO, MONTH(V.FECHAVENTA) "


        ' With tipo 0 the codes sort as plain text, so '10' comes before '9'. Any other value
        ' sorts by the zero-padded columns, so '00009' comes before '00010'.
        If tipo = 0 Then
            sql &= " ORDER BY NUMSUCURSAL, NUMFAMILIA, NUMLINEA, NUMRUBRO, CODIGOBARRA, MESFECHAVENTA "
        Else
            sql &= " ORDER BY SUCURSALORDEN, FAMILIAORDEN, LINEAORDEN, RUBROORDEN, CODIGOBARRAORDEN, MESFECHAVENTA "
        End If

        Try
            ' The XML must define the Detalle and Cabecera tables that the loops below fill. If it
            ' does not, the Catch block handles the failure.
            ds.ReadXml(direccion)

            ' The connection is opened only after the SQL is complete. The Finally block closes it
            ' on success and on error.
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader

            Dim importe, total As Decimal

            While dr.Read
                row = ds.Tables("Detalle").NewRow
                row.Item("Campo1") = dr.Item("NUMSUCURSAL")
                row.Item("Campo2") = dr.Item("DESSUCURSAL")
                row.Item("Campo3") = dr.Item("NUMFAMILIA")
                row.Item("Campo4") = dr.Item("DESFAMILIA")
                row.Item("Campo5") = dr.Item("NUMLINEA")
                row.Item("Campo6") = dr.Item("DESLINEA")
                row.Item("Campo7") = dr.Item("NUMRUBRO")
                row.Item("Campo8") = dr.Item("DESRUBRO")
                row.Item("Campo9") = dr.Item("CODIGOBARRA")
                row.Item("Campo10") = dr.Item("DESCRIPCION")
                ' total is reset for every reader row because each Detalle row holds exactly one
                ' month.
                total = 0
                importe = 0
                ' tipoImporte 0 selects the net amount, and any other value selects the gross
                ' amount. The Cabecera label in Campo19 follows the same rule.
                If tipoImporte = 0 Then
                    importe = CDec(dr.Item("IMPORTENETO"))
                Else
                    importe = CDec(dr.Item("IMPORTEBRUTO"))
                End If
                ' SQL MONTH returns 1 to 12, so mes runs from 0 to 11, and case n fills column
                ' Numero(n+1).
                Dim mes As Integer = CInt(dr.Item("MESFECHAVENTA")) - 1
                Select Case mes
                    Case 0
                        ' The amount is divided by the cotizacion argument and rounded to
                        ' canDecimales. For example, an importe of 1200 with cotizacion "2" and 2
                        ' decimals stores 600.00 in Numero1 for January and adds the same 600.00
                        ' to total.
                        row.Item("Numero1") = Math.Round(importe / cotizacion, canDecimales)
                        total += Math.Round(importe / cotizacion, canDecimales)
                    Case 1
                        row.Item("Numero2") = Math.Round(importe / cotizacion, canDecimales)
                        total += Math.Round(importe / cotizacion, canDecimales)
                    Case 2
                        row.Item("Numero3") = Math.Round(importe / cotizacion, canDecimales)
                        total += Math.Round(importe / cotizacion, canDecimales)
                    Case 3
                        row.Item("Numero4") = Math.Round(importe / cotizacion, canDecimales)
                        total += Math.Round(importe / cotizacion, canDecimales)
                    Case 4
                        row.Item("Numero5") = Math.Round(importe / cotizacion, canDecimales)
                        total += Math.Round(importe / cotizacion, canDecimales)
                    Case 5
                        row.Item("Numero6") = Math.Round(importe / cotizacion, canDecimales)
                        total += Math.Round(importe / cotizacion, canDecimales)
                    Case 6
                        row.Item("Numero7") = Math.Round(importe / cotizacion, canDecimales)
                        total += Math.Round(importe / cotizacion, canDecimales)
                    Case 7
                        row.Item("Numero8") = Math.Round(importe / cotizacion, canDecimales)
                        total += Math.Round(importe / cotizacion, canDecimales)
                    Case 8
                        row.Item("Numero9") = Math.Round(importe / cotizacion, canDecimales)
                        total += Math.Round(importe / cotizacion, canDecimales)
                    Case 9
                        row.Item("Numero10") = Math.Round(importe / cotizacion, canDecimales)
                        total += Math.Round(importe / cotizacion, canDecimales)
                    Case 10
                        row.Item("Numero11") = Math.Round(importe / cotizacion, canDecimales)
                        total += Math.Round(importe / cotizacion, canDecimales)
                    Case 11
                        row.Item("Numero12") = Math.Round(importe / cotizacion, canDecimales)
                        total += Math.Round(importe / cotizacion, canDecimales)
                End Select

                ' Month columns left unset by the Select stay non-numeric, so they are set to 0. A
                ' product sold in three months therefore produces three Detalle rows, each with
                ' eleven zeros.
                Dim i As Integer = 1
                For i = 1 To 12
                    If Not IsNumeric(row.Item("Numero" & i)) Then
                        row.Item("Numero" & i) = 0
                    End If
                Next
                ' The average always divides by 12, whatever the date range. Following the example
                ' above, Numero13 is 50 and Numero14 is 600.
                row.Item("Numero13") = Math.Round((total / 12), canDecimales)
                row.Item("Numero14") = total

                ds.Tables("Detalle").Rows.Add(row)
            End While

            ' Only one Cabecera row is added, after all detail rows, and it carries the filter
            ' values exactly as the caller passed them.
            row = ds.Tables("Cabecera").NewRow
            row.Item("Numero1") = titulo
            row.Item("Campo1") = empDescripcion
            row.Item("Campo2") = familia
            row.Item("Campo3") = linea
            row.Item("Campo4") = rubro
            row.Item("Campo5") = desdesucursal
            row.Item("Campo6") = hastasucursal
            row.Item("Campo7") = desdefamilia
            row.Item("Campo8") = hastafamilia
            row.Item("Campo9") = desdelinea
            row.Item("Campo10") = hastalinea
            row.Item("Campo11") = desderubro
            row.Item("Campo12") = hastarubro
            row.Item("Campo13") = desdeproducto
            row.Item("Campo14") = hastaproducto
            row.Item("Campo15") = desdeFecha
            row.Item("Campo16") = hastaFecha
            row.Item("Campo17") = moneda
            ' Campo18 receives the cotizacion string as passed in. The division above converts
            ' that same string to a number, so a non-numeric value fails at the first row and is
            ' caught below.
            row.Item("Campo18") = cotizacion
            If tipoImporte = 0 Then
                row.Item("Campo19") = " Neto"
            Else
                row.Item("Campo19") = " Bruto"
            End If
            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            ' The exception is shown to the user instead of being rethrown. Any rows added before
            ' the failure stay in ds and are returned.
            MsgBox(ex.ToString)
        Finally
            ' Closing here releases the connection whether the query succeeds or fails.
            ser.Cerrar(sqlc)
        End Try
        ' The same shared ds is returned every time, so the next report call clears this result.
        Return ds
    End Function

    ''' <summary>
    ''' Works the same way as the sales report, but reads purchases. It keeps only headers whose
    ''' ESTADO is null, stores summed quantities without currency conversion, and writes a Cabecera
    ''' row with no currency, rate or amount-type fields.
    ''' </summary>
    Public Function infEstadisticoComprasCantidad(ByVal desdesucursal As String, ByVal hastasucursal As String, _
    ByVal familia As String, ByVal desdefamilia As String, ByVal hastafamilia As String, _
    ByVal linea As String, ByVal desdelinea As String, ByVal hastalinea As String, _
    ByVal rubro As String, ByVal desderubro As String, ByVal hastarubro As String, _
    ByVal desdeproducto As String, ByVal hastaproducto As String, ByVal desdeFecha As String, ByVal hastaFecha As String, _
    ByVal canDecimales As Integer, ByVal condiciones As String, ByVal titulo As Byte, ByVal tipo As Byte) As DataSet

        ' The shared DataSet is emptied first so that this report does not mix with rows from an
        ' earlier one.
        ds.Clear()
        sql = ""

        ' This query has the same grouping, MAX picks and zero-padded ORDEN columns as the sales
        ' query. It sums CANTIDADCOMPRA per product and purchase month, and condiciones again
        ' follows the ESTADO filter.
        sql = " SELECT REPLICATE('0',5-LEN(MAX(RTRIM(S.NUMSUCURSAL))))+LTRIM(MAX(RTRIM(S.NUMSUCURSAL))) AS SUCURSALORDEN, " & _
        " MAX(RTRIM(S.NUMSUCURSAL)) AS NUMSUCURSAL, MAX(RTRIM(S.DESSUCURSAL)) AS DESSUCURSAL, " & _
        " REPLICATE('0',5-LEN(MAX(RTRIM(F.NUMFAMILIA))))+LTRIM(MAX(RTRIM(F.NUMFAMILIA))) AS FAMILIAORDEN, " & _
        " MAX(RTRIM(F.NUMFAMILIA)) AS NUMFAMILIA, MAX(RTRIM(F.DESFAMILIA)) AS DESFAMILIA, " & _
        " REPLICATE('0',5-LEN(MAX(RTRIM(L.NUMLINEA))))+LTRIM(MAX(RTRIM(L.NUMLINEA))) AS LINEAORDEN, " & _
        " MAX(RTRIM(L.NUMLINEA)) AS NUMLINEA, MAX(RTRIM(L.DESLINEA)) AS DESLINEA, " & _
        " REPLICATE('0',5-LEN(MAX(RTRIM(R.NUMRUBRO))))+LTRIM(MAX(RTRIM(R.NUMRUBRO))) AS RUBROORDEN, " & _
        " MAX(RTRIM(R.NUMRUBRO)) AS NUMRUBRO, MAX(RTRIM(R.DESRUBRO)) AS DESRUBRO, " & _
        " REPLICATE('0',25-LEN(MAX(RTRIM(P.CODIGOBARRA))))+LTRIM(MAX(RTRIM(P.CODIGOBARRA))) AS CODIGOBARRAORDEN, " & _
        " MAX(RTRIM(P.CODIGOBARRA)) AS CODIGOBARRA, MAX(RTRIM(P.DESPRODUCTO))AS DESCRIPCION, " & _
        " MAX(MONTH(C.FECHACOMPRA)) AS MESFECHACOMPRA, " & _
        " SUM(CD.CANTIDADCOMPRA) AS CANTIDAD " & _
        " FROM COMPRAS C INNER JOIN SUCURSAL S ON C.CODSUCURSAL = S.CODSUCURSAL " & _
        " INNER JOIN COMPRASDETALLE CD ON C.CODCOMPRA = CD.CODCOMPRA " & _
        " INNER JOIN PRODUCTOS P ON CD.CODPRODUCTO = P.CODPRODUCTO " & _
        " INNER JOIN FAMILIA F ON P.CODFAMILIA = F.CODFAMILIA " & _
        " INNER JOIN LINEA L ON P.CODLINEA = L.CODLINEA " & _
        " INNER JOIN RUBRO R ON P.CODRUBRO = R.CODRUBRO " & _
        " WHERE C.ESTADO IS NULL " & condiciones & _
        " GROUP BY C.CODSUCURSAL, P.CODFAMILIA, P.CODLINEA, P.CODRUBRO, P.CODPRODUCTO, MONTH(C.FECHACOMPRA) "


        ' tipo chooses between text order of the codes (0) and zero-padded order (any other
        ' value), as in the sales report.
        If tipo = 0 Then
            sql &= " ORDER BY NUMSUCURSAL, NUMFAMILIA, NUMLINEA, NUMRUBRO, CODIGOBARRA, MESFECHACOMPRA "
        Else
            sql &= " ORDER BY SUCURSALORDEN, FAMILIAORDEN, LINEAORDEN, RUBROORDEN, CODIGOBARRAORDEN, MESFECHACOMPRA "
        End If

        Try
            ' The XML supplies the Detalle and Cabecera table definitions that are filled below.
            ds.ReadXml(direccion)

            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader

            ' The total is Decimal, but each month cell receives the raw reader value, so only
            ' Numero13 is rounded.
            Dim total As Decimal

            While dr.Read
                row = ds.Tables("Detalle").NewRow
                row.Item("Campo1") = dr.Item("NUMSUCURSAL")
                row.Item("Campo2") = dr.Item("DESSUCURSAL")
                row.Item("Campo3") = dr.Item("NUMFAMILIA")
                row.Item("Campo4") = dr.Item("DESFAMILIA")
                row.Item("Campo5") = dr.Item("NUMLINEA")
                row.Item("Campo6") = dr.Item("DESLINEA")
                row.Item("Campo7") = dr.Item("NUMRUBRO")
                row.Item("Campo8") = dr.Item("DESRUBRO")
                row.Item("Campo9") = dr.Item("CODIGOBARRA")
                row.Item("Campo10") = dr.Item("DESCRIPCION")
                total = 0
                ' Purchase months 1 to 12 map to Numero1 to Numero12 through mes values 0 to 11.
                Dim mes As Integer = CInt(dr.Item("MESFECHACOMPRA")) - 1
                Select Case mes
                    Case 0
                        row.Item("Numero1") = dr.Item("CANTIDAD")
                        ' The summed quantity is added without rounding. For example, a quantity
                        ' of 30 in March sets Numero3 to 30 and total to 30.
                        total += dr.Item("CANTIDAD")
                    Case 1
                        row.Item("Numero2") = dr.Item("CANTIDAD")
                        total += dr.Item("CANTIDAD")
                    Case 2
                        row.Item("Numero3") = dr.Item("CANTIDAD")
                        total += dr.Item("CANTIDAD")
                    Case 3
                        row.Item("Numero4") = dr.Item("CANTIDAD")
                        total += dr.Item("CANTIDAD")
                    Case 4
                        row.Item("Numero5") = dr.Item("CANTIDAD")
                        total += dr.Item("CANTIDAD")
                    Case 5
                        row.Item("Numero6") = dr.Item("CANTIDAD")
                        total += dr.Item("CANTIDAD")
                    Case 6
                        row.Item("Numero7") = dr.Item("CANTIDAD")
                        total += dr.Item("CANTIDAD")
                    Case 7
                        row.Item("Numero8") = dr.Item("CANTIDAD")
                        total += dr.Item("CANTIDAD")
                    Case 8
                        row.Item("Numero9") = dr.Item("CANTIDAD")
                        total += dr.Item("CANTIDAD")
                    Case 9
                        row.Item("Numero10") = dr.Item("CANTIDAD")
                        total += dr.Item("CANTIDAD")
                    Case 10
                        row.Item("Numero11") = dr.Item("CANTIDAD")
                        total += dr.Item("CANTIDAD")
                    Case 11
                        row.Item("Numero12") = dr.Item("CANTIDAD")
                        total += dr.Item("CANTIDAD")
                End Select

                ' Every month except the one just filled is set to 0, so each Detalle row holds a
                ' single month's quantity.
                Dim i As Integer = 1
                For i = 1 To 12
                    If Not IsNumeric(row.Item("Numero" & i)) Then
                        row.Item("Numero" & i) = 0
                    End If
                Next
                ' The average is that single month's quantity divided by 12 and rounded. A March
                ' quantity of 30 gives 2.5 in Numero13 and 30 in Numero14.
                row.Item("Numero13") = Math.Round((total / 12), canDecimales)
                row.Item("Numero14") = total

                ds.Tables("Detalle").Rows.Add(row)
            End While

            ' This header stops at Campo16 because quantities need no currency or rate columns.
            row = ds.Tables("Cabecera").NewRow
            row.Item("Numero1") = titulo
            row.Item("Campo1") = empDescripcion
            row.Item("Campo2") = familia
            row.Item("Campo3") = linea
            row.Item("Campo4") = rubro
            row.Item("Campo5") = desdesucursal
            row.Item("Campo6") = hastasucursal
            row.Item("Campo7") = desdefamilia
            row.Item("Campo8") = hastafamilia
            row.Item("Campo9") = desdelinea
            row.Item("Campo10") = hastalinea
            row.Item("Campo11") = desderubro
            row.Item("Campo12") = hastarubro
            row.Item("Campo13") = desdeproducto
            row.Item("Campo14") = hastaproducto
            row.Item("Campo15") = desdeFecha
            row.Item("Campo16") = hastaFecha
            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            ' As in the sales report, a failure is only displayed, and the partly filled ds is
            ' still returned.
            MsgBox(ex.ToString)
        Finally
            ' The connection is closed whether the query succeeds or fails.
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function

End Class
