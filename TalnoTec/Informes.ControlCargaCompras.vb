Imports System.Data.SqlClient
Imports Funcion.DatosGrilla
Imports Funcion.CConexion

Partial Public Class Informes

    '-------------------------------------------------------------------------------------------------------------------------
    '                                   CONTROL DE CARGA DE LA COMPRA
    '--------------------------------------------------------------------------------------------------------------------------
    Public Function infControlCargaCompras(ByVal moneda_informe As Long, ByVal moneda_descripcion As String, ByVal cotizacion As Decimal, _
                                                ByVal candecimales As Integer, _
                                                ByVal sucursal_desde As String, ByVal suc_descripcion_desde As String, ByVal sucursal_hasta As String, ByVal suc_descripcion_hasta As String, _
                                                ByVal codigo_desde As String, ByVal cod_descripcion_desde As String, ByVal codigo_hasta As String, ByVal cod_descripcion_hasta As String, _
                                                ByVal comprobante_desde As String, ByVal comprobante_descripcion_desde As String, ByVal comprobante_hasta As String, ByVal comprobante_descripcion_hasta As String, _
                                                ByVal moneda_desde As String, ByVal moneda_descripcion_desde As String, ByVal moneda_hasta As String, ByVal moneda_descripcion_hasta As String, _
                                                 ByVal fecha_desde As String, ByVal fecha_hasta As String, ByVal condiciones As String, _
                                                 ByVal TARJETA As Long, ByVal ESN As Long, ByVal SIMCARD As Long, _
                                                 ByVal mostrardetalle As Boolean, ByVal titulo As Byte, ByVal tipoCosto As Byte) As DataSet
        ' Control listing of loaded purchases with one row per purchase detail line, costed by
        ' average or unit cost. For products whose line code matches TARJETA, ESN or SIMCARD,
        ' Campo10 gets a text block listing the serial ranges, equipment ESNs or SIM numbers
        ' recorded for that purchase and product. condiciones is appended raw after the company
        ' filter, so it must begin with a connector such as AND.
        ds.Clear()
        ' numero and comprobante remember the product code and voucher number of the last row that
        ' went through the Campo10 block, so the block is not rebuilt on every row.
        Dim sql_rangos, numero, comprobante, rangos As String
        numero = ""
        comprobante = ""
        ' A second connection is needed because dr keeps sqlc busy until it is closed. Without
        ' Multiple Active Result Sets, SqlClient allows one open reader per connection, so the
        ' serial lookups run on sqlc2 through cmd2.
        Dim sqlc2 As New SqlConnection
        Dim cmd2 As New SqlCommand
        rangos = ""
        Dim dr2 As SqlDataReader

        sql = ""
        sql = " SELECT RTRIM(S.DESSUCURSAL) AS SUCURSAL, " & _
                   " CONVERT(VARCHAR(10),C.FECHACOMPRA,103) AS FECHACOMPRA, " & _
                   " RTRIM(T.DESCOMPROBANTE) AS TIPOCOMPROBANTE, " & _
                   " RTRIM (C.NUMCOMPRA) AS NROCOMPROBANTE, " & _
                   " RTRIM(RTRIM(PRO.APELLIDO)+', '+RTRIM(PRO.NOMBRE)) AS PROVEEDOR, " & _
                   " C.TOTALEXENTA, C.TOTALGRAVADA, C.TOTALIVA, " & _
                   " RTRIM(M.DESMONEDA) AS MONEDA, " & _
                   " C.CODCOMPRA AS CODCOMPRA, " & _
                   " C.COTIZACION1 AS COTIZACION, " & _
                   " C.COTIZACION2 AS COTIZACION2, " & _
                   " REPLICATE('0',5-LEN(S.NUMSUCURSAL))+LTRIM(RTRIM(S.NUMSUCURSAL)) AS NUMSUCURSALORDEN, " & _
                   " REPLICATE('0',5-LEN(T.NUMTIPOCOMPRO))+LTRIM(RTRIM(T.NUMTIPOCOMPRO)) AS NUMTIPOCOMPROORDEN, " & _
                   " REPLICATE('0',10-LEN(C.NUMCOMPRA))+LTRIM(RTRIM(C.NUMCOMPRA)) AS NROCOMPROBANTEORDEN, " & _
                   " RTRIM(P.CODIGOBARRA) AS CODIGO, " & _
                   " RTRIM(P.DESPRODUCTO) AS DESCRIPCION, " & _
                   " CD.CANTIDADCOMPRA AS CANTIDAD, " & _
                   " CD.COSTOUNITARIO AS COSTOUNITARIO, " & _
                   " CD.CANTIDADCOMPRA*CD.COSTOUNITARIO AS TOTAL, " & _
                   " C.TOTALDESCUENTO AS TOTALDESCUENTO, " & _
                   " P.CODMONEDA AS CODMONEDAPRODUCTO, " & _
                   " P.CODPRODUCTO AS CODPRODUCTO, " & _
                   " P.CODLINEA AS CODLINEA, " & _
                   " ISNULL(CD.COSTOPROMEDIO,0) AS COSTOPPRECALCULADO, " & _
                   " ISNULL((SELECT FACTORVENTA FROM COTIZACION WHERE FECHAMOVIMIENTO = " & _
                   " (SELECT  MAX(FECHAMOVIMIENTO) AS MAXIMO FROM COTIZACION WHERE CODEMPRESA = " & empCodigo & " " & _
                   " AND CODMONEDA = P.CODMONEDA " & _
                   " AND FECHAMOVIMIENTO <= C.FECHACOMPRA)AND CODEMPRESA = " & empCodigo & " " & _
                   " AND CODMONEDA = P.CODMONEDA), 0) AS ULTIMACOTIZACION, " & _
                   " C.TOTALCOMPRA AS TOTALCOMPRA, " & _
                   " CONVERT(VARCHAR(10),C.FECGRA,103) AS FECHAINGRESO, M.CODMONEDA AS CODMONEDA " & _
                   " FROM COMPRAS C INNER JOIN COMPRASDETALLE CD ON C.CODCOMPRA = CD.CODCOMPRA " & _
                   " INNER JOIN MONEDA M ON C.CODMONEDA = M.CODMONEDA " & _
                   " INNER JOIN SUCURSAL S ON C.CODSUCURSAL = S.CODSUCURSAL " & _
                   " INNER JOIN TIPOCOMPROBANTE T ON C.CODCOMPROBANTE = T.CODCOMPROBANTE " & _
                   " INNER JOIN PROVEEDOR PRO ON C.CODPROVEEDOR = PRO.CODPROVEEDOR " & _
                   " INNER JOIN PRODUCTOS P ON CD.CODPRODUCTO = P.CODPRODUCTO " & _
                   " WHERE P.CODEMPRESA = " & empCodigo & " " & condiciones & _
                   " ORDER BY NUMSUCURSALORDEN, NUMTIPOCOMPROORDEN, NROCOMPROBANTEORDEN, P.CODIGOBARRA "

        ' The outer Catch shows any non-SQL error in a message box, and the inner Catch handles
        ' SqlException the same way. Either way ds is returned with the rows built so far.
        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            ser.Abrir(sqlc2)
            'Desencadenamos la conexión con el comando
            cmd.Connection = sqlc
            cmd.CommandText = sql

            cmd2.Connection = sqlc2

            dr = cmd.ExecuteReader
            Try
                While dr.Read
                    row = ds.Tables("Detalle").NewRow
                    row.Item("Campo11") = mostrardetalle

                    row.Item("Campo1") = dr.Item("SUCURSAL")
                    row.Item("Campo3") = dr.Item("TIPOCOMPROBANTE")
                    row.Item("Campo4") = dr.Item("NROCOMPROBANTE")
                    row.Item("Campo7") = dr.Item("CODIGO")
                    row.Item("Campo9") = "0"


                    row.Item("Campo2") = dr.Item("FECHACOMPRA")
                    row.Item("Campo5") = dr.Item("PROVEEDOR")
                    row.Item("Numero1") = dr.Item("TOTALEXENTA")
                    row.Item("Numero2") = dr.Item("TOTALGRAVADA")
                    row.Item("Numero3") = dr.Item("TOTALIVA")
                    row.Item("Campo6") = dr.Item("MONEDA")
                    row.Item("Numero4") = dr.Item("COTIZACION")
                    row.Item("Campo8") = dr.Item("DESCRIPCION")
                    row.Item("Numero5") = dr.Item("CANTIDAD")
                    row.Item("Numero8") = dr.Item("TOTALDESCUENTO")
                    row.Item("Numero9") = dr.Item("TOTALCOMPRA")
                    ' tipoCosto 0 picks the average cost saved on the line, which is 0 when it was
                    ' NULL; any other value picks the unit cost. Numero7 is that cost times
                    ' quantity, rounded to candecimales: 12.3456 × 3 = 37.0368 becomes 37.04 with
                    ' 2 decimals.
                    If tipoCosto = 0 Then
                        row.Item("Numero6") = dr.Item("COSTOPPRECALCULADO")
                        row.Item("Numero7") = Math.Round(dr.Item("COSTOPPRECALCULADO") * dr.Item("CANTIDAD"), candecimales)
                    Else
                        row.Item("Numero6") = dr.Item("COSTOUNITARIO")
                        row.Item("Numero7") = Math.Round(dr.Item("COSTOUNITARIO") * dr.Item("CANTIDAD"), candecimales)
                    End If


                    ' In the report currency the values are copied or only rounded. Otherwise
                    ' TOTALCOMPRA and the unit-cost total are converted with the purchase's
                    ' COTIZACION1. The average-cost total instead uses ULTIMACOTIZACION, the
                    ' product currency's rate on or before the purchase date. Example: average
                    ' cost 10, ULTIMACOTIZACION 7000, cotizacion 7000 and quantity 3 give 30. When
                    ' no rate exists, ULTIMACOTIZACION is 0 and Numero11 is 0. cotizacion must be
                    ' non-zero here.
                    If dr.Item("CODMONEDA") = moneda_informe Then
                        row.Item("Numero10") = dr.Item("TOTALCOMPRA")
                        If tipoCosto = 0 Then
                            row.Item("Numero11") = Math.Round(dr.Item("COSTOPPRECALCULADO") * dr.Item("CANTIDAD"), candecimales)
                        Else
                            row.Item("Numero11") = Math.Round(dr.Item("COSTOUNITARIO") * dr.Item("CANTIDAD"), candecimales)
                        End If
                    Else
                        row.Item("Numero10") = Math.Round(dr.Item("TOTALCOMPRA") * dr.Item("COTIZACION") / cotizacion, candecimales)
                        If tipoCosto = 0 Then
                            row.Item("Numero11") = Math.Round(dr.Item("COSTOPPRECALCULADO") * dr.Item("ULTIMACOTIZACION") / cotizacion * dr.Item("CANTIDAD"), candecimales)
                        Else
                            row.Item("Numero11") = Math.Round(dr.Item("COSTOUNITARIO") * dr.Item("COTIZACION") / cotizacion * dr.Item("CANTIDAD"), candecimales)
                        End If


                    End If
                    ' And binds tighter than Or, so the block runs when the voucher number
                    ' changes, or when mostrardetalle is True and the product code changes.
                    ' Example: voucher 001 has products A and B, then voucher 002 has A. With
                    ' mostrardetalle False, only the first row of each voucher gets Campo10; with
                    ' True, every product change does. Rows that skip the block leave Campo10
                    ' unset. Only the number is compared, so consecutive purchases with equal
                    ' numbers count as one voucher.
                    If (mostrardetalle = True And numero <> dr.Item("CODIGO")) Or comprobante <> dr.Item("NROCOMPROBANTE") Then
                        ' Line codes are checked in the order TARJETA, ESN, SIMCARD, so if two of
                        ' these parameters share a value only the first branch can run. Any other
                        ' line writes "0".
                        If dr.Item("CODLINEA") = TARJETA Then


                            sql_rangos = ""
                            sql_rangos = "SELECT RANGO1 AS RANGO1, RANGO2 AS RANGO2, CANTIDAD " & _
                                         "FROM COMPRASDETALLERANGOS " & _
                                         "WHERE CODCOMPRA = @CODCOMPRA AND CODPRODUCTO = @CODPRODUCTO "

                            rangos = ""
                            Try
                                cmd2.CommandText = sql_rangos
                                ' cmd2 is reused for every lookup, so its parameters are cleared
                                ' first; otherwise each row would add a second @CODCOMPRA and
                                ' @CODPRODUCTO to the command.
                                cmd2.Parameters.Clear()
                                cmd2.Parameters.AddWithValue("@CODCOMPRA", dr.Item("CODCOMPRA"))
                                cmd2.Parameters.AddWithValue("@CODPRODUCTO", dr.Item("CODPRODUCTO"))
                                dr2 = cmd2.ExecuteReader
                                ' The heading text is written only when ranges exist. "0" in
                                ' Campo10 marks a product with none.
                                If dr2.HasRows Then
                                    rangos = "-----------------------------------------------------------------------------------------" & vbNewLine
                                    rangos = rangos + "                          RANGOS DE TPY`S GENERADOS.." & vbNewLine
                                    rangos = rangos + "-----------------------------------------------------------------------------------------" & vbNewLine & vbNewLine
                                    rangos = rangos + "DESDE          -          HASTA          -          CANTIDAD " & vbNewLine
                                    rangos = rangos + "-----------------------------------------------------------------------------------------" & vbNewLine & vbNewLine

                                    While dr2.Read
                                        ' Writes one text line per range. The quantity is rounded
                                        ' and then the literal ".00" is appended, so quantity 50
                                        ' with candecimales 0 prints (50.00).
                                        rangos = rangos + " " & dr2("RANGO1") & "    -    " & dr2("RANGO2") & "        -          (" & Math.Round(dr2("CANTIDAD"), candecimales) & ".00) " & vbNewLine
                                    End While

                                    rangos = rangos & vbNewLine
                                    rangos = rangos & "         " & vbNewLine
                                    row.Item("Campo10") = rangos



                                Else
                                    row.Item("Campo10") = "0"
                                End If

                            Catch ex As Exception
                                MsgBox(ex.ToString)
                            Finally
                                ' Closing dr2 frees sqlc2 for the next lookup; a reader left open
                                ' would make the next ExecuteReader on cmd2 fail. Lookup errors
                                ' are only shown, and the row is still added.
                                If dr2 IsNot Nothing Then dr2.Close()
                            End Try

                        ElseIf dr.Item("CODLINEA") = ESN Then
                            sql_rangos = ""
                            sql_rangos = "SELECT ESN FROM EQUIPOS " & _
                                         "WHERE CODCOMPRA = @CODCOMPRA AND CODPRODUCTO = @CODPRODUCTO "

                            rangos = ""
                            Dim rangosESN As String
                            Try
                                cmd2.CommandText = sql_rangos
                                cmd2.Parameters.Clear()
                                cmd2.Parameters.AddWithValue("@CODCOMPRA", dr.Item("CODCOMPRA"))
                                cmd2.Parameters.AddWithValue("@CODPRODUCTO", dr.Item("CODPRODUCTO"))
                                dr2 = cmd2.ExecuteReader
                                If dr2.HasRows Then
                                    rangos = "---------------------------------------------------------------------" & vbNewLine
                                    rangos = rangos + "                 ESN DE LOS EQUIPOS CARGADOS " & vbNewLine
                                    rangos = rangos + "--------------------------------------------------------------------" & vbNewLine & vbNewLine
                                    rangosESN = ""
                                    While dr2.Read

                                        ' Each ESN gets a leading asterisk and a trailing " /// ",
                                        ' all on one line, so two equipment rows produce "*a ///
                                        ' *b /// ".
                                        rangosESN = "*" & dr2("ESN")
                                        rangos = rangos + rangosESN + " /// "
                                        TAB()
                                    End While

                                    rangos = rangos & vbNewLine
                                    rangos = rangos & "         " & vbNewLine
                                    row.Item("Campo10") = rangos

                                Else
                                    row.Item("Campo10") = "0"
                                End If

                            Catch ex As Exception
                                MsgBox(ex.ToString)
                            Finally
                                If dr2 IsNot Nothing Then dr2.Close()
                            End Try
                        ElseIf dr.Item("CODLINEA") = SIMCARD Then
                            sql_rangos = ""
                            sql_rangos = "SELECT NUMSIMCARD FROM SIMCARD " & _
                                         "WHERE CODCOMPRA = @CODCOMPRA AND CODPRODUCTO = @CODPRODUCTO "

                            rangos = ""

                            Try
                                cmd2.CommandText = sql_rangos
                                cmd2.Parameters.Clear()
                                cmd2.Parameters.AddWithValue("@CODCOMPRA", dr.Item("CODCOMPRA"))
                                cmd2.Parameters.AddWithValue("@CODPRODUCTO", dr.Item("CODPRODUCTO"))
                                dr2 = cmd2.ExecuteReader
                                If dr2.HasRows Then
                                    rangos = "---------------------------------------------------------------------" & vbNewLine
                                    rangos = rangos + "                 NÚMEROS DE SIMCARD´S " & vbNewLine
                                    rangos = rangos + "--------------------------------------------------------------------" & vbNewLine & vbNewLine

                                    While dr2.Read
                                        ' SIM numbers are wrapped in asterisks on both sides,
                                        ' unlike the ESNs.
                                        rangos = rangos + "*" & dr2("NUMSIMCARD") & "* /// "
                                        TAB()
                                    End While

                                    rangos = rangos & vbNewLine
                                    rangos = rangos & "         " & vbNewLine
                                    row.Item("Campo10") = rangos

                                Else
                                    row.Item("Campo10") = "0"
                                End If

                            Catch ex As Exception
                                MsgBox(ex.ToString)
                            Finally
                                If dr2 IsNot Nothing Then dr2.Close()
                            End Try
                        Else
                            row.Item("Campo10") = "0"
                        End If
                        ' The trackers move only when the block ran, so later rows are compared
                        ' with the last row that produced a block.
                        numero = dr.Item("CODIGO")
                        comprobante = dr.Item("NROCOMPROBANTE")
                    End If


                    ' Every detail row is added, whether or not its lookup succeeded.
                    ds.Tables("Detalle").Rows.Add(row)
                End While

                ' The heading row carries the title code, company, cost-basis label and the user's
                ' filter descriptions, plus the report currency and the rate used for conversions.
                row = ds.Tables("Cabecera").NewRow
                'TITULO 
                row.Item("Numero1") = titulo
                row.Item("Campo1") = empDescripcion

                If tipoCosto = 0 Then
                    row.Item("Campo2") = "Promedio"
                Else
                    row.Item("Campo2") = "Unitario"
                End If

                row.Item("Campo16") = suc_descripcion_desde
                row.Item("Campo17") = suc_descripcion_hasta
                row.Item("Campo18") = cod_descripcion_desde
                row.Item("Campo19") = cod_descripcion_hasta

                row.Item("Campo24") = comprobante_descripcion_desde
                row.Item("Campo25") = comprobante_descripcion_hasta

                row.Item("Campo26") = moneda_descripcion_desde
                row.Item("Campo27") = moneda_descripcion_hasta

                row.Item("Campo14") = fecha_desde
                row.Item("Campo15") = fecha_hasta

                'COTIZACION DE LA MONEDA EN LA FECHA DE EMISION DEL INFORMEE
                row.Item("Campo28") = moneda_descripcion
                row.Item("Campo29") = cotizacion
                ds.Tables("Cabecera").Rows.Add(row)

            Catch ex As SqlException
                MsgBox(ex.ToString)
            Finally
                ser.Cerrar(sqlc)
            End Try
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ' Both connections are closed here on every path; sqlc is also closed by the inner
            ' Finally.
            ser.Cerrar(sqlc)
            ser.Cerrar(sqlc2)
        End Try
        Return ds
    End Function

End Class
