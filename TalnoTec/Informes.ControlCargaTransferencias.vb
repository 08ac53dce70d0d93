Imports System.Data.SqlClient
Imports System.Math

Partial Public Class Informes


#Region "CONTROL CARGA TRANSFERENCIAS"

    ''' <summary>
    ''' Builds the transfers load-control report. One main query lists every transfer detail line of
    ''' the company. For each line the method may run a second query that lists the card ranges,
    ''' ESNs or SIM numbers moved, and stores that list as text in Campo12. tipoCosto 0 values lines
    ''' at average cost; any other value uses the last cost recorded on the detail line.
    ''' </summary>
    Public Function infControlCargaTransferencias(ByVal codMoneda As Long, ByVal moneda As String, ByVal cotizacion As String, ByVal candecimales As Integer, ByVal sucursalOrigenDesde As String, ByVal sucursalOrigenDescripcionDesde As String, ByVal sucursalOrigenHasta As String, ByVal sucursalOrigenDescripcionHasta As String, ByVal sucursalDestinoDesde As String, ByVal sucursalDestinoDescripcionDesde As String, ByVal sucursalDestinoHasta As String, ByVal sucursalDestinoDescripcionHasta As String, ByVal comprobanteDesde As String, ByVal comprobanteDescripcionDesde As String, ByVal comprobanteHasta As String, ByVal comprobanteDescripcionHasta As String, ByVal numeroDesde As String, ByVal numeroHasta As String, ByVal monedaDesde As String, ByVal monedaDescripciondesde As String, ByVal monedaHasta As String, ByVal monedaDescripcionHasta As String, ByVal fechaDesde As String, ByVal fechaHasta As String, ByVal condiciones As String, ByVal TARJETA As Long, ByVal ESN As Long, ByVal SIMCARD As Long, ByVal mostrarDetalle As Boolean, ByVal titulo As Byte, ByVal tipoCosto As Byte) As DataSet

        ds.Clear()

        ' desCodigo and numTransferencia hold the product code and transfer number of the last
        ' line whose serial detail was built, so the sub-query runs only when one of them changes.
        Dim desCodigo As String = ""
        Dim numTransferencia As String = ""
        ' A second connection is needed because the main reader keeps sqlc busy for the whole
        ' loop, and an ADO.NET connection cannot run another command while a reader is open on it
        ' unless multiple active result sets are enabled.
        Dim sqlc2 As New SqlConnection 'ABRE EL SQLCONECTION
        Dim cmd2 As New SqlCommand 'HACE EL SQLCOMMAND
        Dim dr2 As SqlDataReader 'LLAMA EL DATAREADER
        Dim des7 As String = ""
        sql = "" 'LIMPIA

        ' ULTIMACOTIZACION is the FACTORVENTA of the product's currency on the latest quote date
        ' not after the transfer date, or 0 when no such quote exists. TOTAL is rounded in SQL to
        ' candecimales places, while TOTALINFORME converts with the transfer's own COTIZACION1.
        ' condiciones sits right before ORDER BY, so it must be empty or start with AND and end
        ' with a space.
        sql = "SELECT RTRIM(SO.NUMSUCURSAL) AS NUMSUCURSALORIGEN, RTRIM(SO.DESSUCURSAL) AS DESSUCURSALORIGEN, " _
            & "RTRIM(SD.NUMSUCURSAL) AS NUMSUCURSALDESTINO, RTRIM(SD.DESSUCURSAL) AS DESSUCURSALDESTINO, " _
            & "CONVERT(VARCHAR(10),TRA.FECHATRANSFERENCIA,103) AS FECHATRANSFERENCIA, RTRIM(T.NUMTIPOCOMPRO) AS NUMCOMPROBANTE, " _
            & "RTRIM(T.DESCOMPROBANTE) AS TIPOCOMPROBANTE, TRA.CODTRANSFERENCIA, RTRIM(TRA.NUMTRANSFERENCIA)AS NUMERO, " _
            & "M.CODMONEDA, RTRIM(M.DESMONEDA) AS MONEDA, TRA.COTIZACION1 AS COTIZACION, P.CODPRODUCTO, RTRIM(P.CODIGOBARRA) AS CODIGO, " _
            & "RTRIM(P.DESPRODUCTO) AS DESCRIPCION, P.CODLINEA AS CODLINEA, TRAD.CANTIDADTRANFERENCIA AS CANTIDAD, " _
            & "TRAD.COSTOULTIMO AS COSTOULTIMO, " _
            & "TRAD.COSTOULTIMO * TRA.COTIZACION1 AS COSTOULTIMOINFORME, " _
            & "ROUND(TRAD.CANTIDADTRANFERENCIA * TRAD.COSTOULTIMO, " & CStr(candecimales) & ") AS TOTAL, " _
            & "TRAD.CANTIDADTRANFERENCIA * TRAD.COSTOULTIMO * TRA.COTIZACION1 AS TOTALINFORME, " _
            & "ISNULL(TRAD.COSTOPROMEDIO,0) AS COSTOPPRECALCULADO, " _
            & "ISNULL((SELECT FACTORVENTA FROM COTIZACION WHERE FECHAMOVIMIENTO = " _
            & "(SELECT  MAX(FECHAMOVIMIENTO) AS MAXIMO FROM COTIZACION WHERE CODEMPRESA = " & empCodigo _
            & " AND CODMONEDA = P.CODMONEDA AND FECHAMOVIMIENTO <= TRA.FECHATRANSFERENCIA)AND CODEMPRESA = " _
            & empCodigo & " AND CODMONEDA = P.CODMONEDA), 0) AS ULTIMACOTIZACION " _
            & "FROM TRANFERENCIA TRA INNER JOIN SUCURSAL SO ON TRA.CODSUCURSAL = SO.CODSUCURSAL " _
            & "INNER JOIN SUCURSAL SD ON TRA.SUCURSALDESTINO = SD.CODSUCURSAL INNER JOIN TIPOCOMPROBANTE T ON TRA.CODCOMPROBANTE = T.CODCOMPROBANTE " _
            & "INNER JOIN MONEDA M ON TRA.CODMONEDA = M.CODMONEDA INNER JOIN TRANSFERENCIASDETALLE TRAD " _
            & "ON TRA.CODTRANSFERENCIA = TRAD.CODTRANSFERENCIA INNER JOIN PRODUCTOS P ON TRAD.CODPRODUCTO = P.CODPRODUCTO " _
            & "WHERE TRA.CODEMPRESA = " & empCodigo & " " & condiciones & "ORDER BY NUMSUCURSALORIGEN, NUMSUCURSALDESTINO, NUMTIPOCOMPRO, TRA.FECHATRANSFERENCIA, NUMERO "

        Try

            ' The layout read from direccion must define the Detalle and Cabecera tables used
            ' below.
            ds.ReadXml(direccion)

            Try
                ' Both connections are opened inside the inner Try, so its Finally closes them
                ' even when reading fails.
                ser.Abrir(sqlc) 'CERRAR ABRIR CONFIGURACION 
                ser.Abrir(sqlc2) 'CERRAR ABRIR CONFIGURACION 

                cmd.Connection = sqlc
                cmd.CommandText = sql

                cmd2.Connection = sqlc2

                dr = cmd.ExecuteReader
                While dr.Read

                    row = ds.Tables("Detalle").NewRow

                    row.Item("Campo1") = dr("NUMSUCURSALORIGEN")
                    row.Item("Campo2") = dr("FECHATRANSFERENCIA")
                    row.Item("Campo3") = dr("NUMCOMPROBANTE")
                    row.Item("Campo4") = dr("NUMERO")
                    row.Item("Campo5") = dr("NUMSUCURSALDESTINO")
                    row.Item("Campo6") = dr("MONEDA")
                    row.Item("Campo7") = dr("CODIGO")
                    row.Item("Campo8") = dr("DESCRIPCION")
                    row.Item("Campo9") = dr("DESSUCURSALORIGEN")
                    row.Item("Campo10") = dr("DESSUCURSALDESTINO")
                    row.Item("Campo11") = dr("TIPOCOMPROBANTE")

                    row.Item("Numero4") = dr("COTIZACION")
                    row.Item("Numero5") = dr("CANTIDAD")
                    ' Average cost comes from the detail's COSTOPROMEDIO, read as 0 when null, and
                    ' its total is computed and rounded here; last cost uses the query's
                    ' pre-rounded TOTAL.
                    If tipoCosto = 0 Then
                        row.Item("Numero6") = dr("COSTOPPRECALCULADO")
                        row.Item("Numero7") = Math.Round(dr("COSTOPPRECALCULADO") * dr("CANTIDAD"), candecimales)
                    Else
                        row.Item("Numero6") = dr("COSTOULTIMO")
                        row.Item("Numero7") = dr("TOTAL")
                    End If

                    ' Numero8 is the line total in the report currency. For another currency with
                    ' average cost, cost 4, ULTIMACOTIZACION 7000, cotizacion 7000 and quantity 3
                    ' give 12; with last cost, TOTALINFORME is divided by cotizacion.
                    If codMoneda = dr("CODMONEDA") Then
                        If tipoCosto = 0 Then
                            row.Item("Numero8") = Math.Round(dr("COSTOPPRECALCULADO") * dr("CANTIDAD"), candecimales)
                        Else
                            row.Item("Numero8") = dr("TOTAL")
                        End If
                    Else
                        If tipoCosto = 0 Then
                            row.Item("Numero8") = Math.Round(((dr("COSTOPPRECALCULADO") * dr("ULTIMACOTIZACION")) / cotizacion) * dr("CANTIDAD"), candecimales) ' moneda diferente
                        Else
                            row.Item("Numero8") = Math.Round(dr("TOTALINFORME") / cotizacion, candecimales) ' moneda diferente
                        End If
                    End If
                    ' si mostrar detalle es true se muestran los productos
                    If mostrarDetalle And (desCodigo <> dr("CODIGO") Or numTransferencia <> dr("NUMERO")) Then


                        'SELECT PARA MOSTRAR LOS TRANSFERENCIASDETALLERANGOS
                        If dr("CODLINEA") = TARJETA Then

                            ' The serial block runs only when mostrarDetalle is true and the code
                            ' or transfer number differs from the last handled line; rows
                            ' repeating both keep Campo12 unset. This branch serves products whose
                            ' line code equals TARJETA and reads their ranges from
                            ' TRANSFERENCIASDETALLERANGOS.
                            Dim sql2 As String = ""
                            sql2 = "SELECT RANGO1 AS RANGO1, RANGO2 AS RANGO2, CANTIDAD FROM TRANSFERENCIASDETALLERANGOS " _
                            & "WHERE CODTRANSFERENCIA = @CODTRANSFERENCIA AND CODPRODUCTO = @CODPRODUCTO "

                            Dim cadena As String = ""
                            Try

                                cmd2.CommandText = sql2
                                ' cmd2 is reused for every sub-query, so old parameters are
                                ' removed before the two keys of the current line are added.
                                cmd2.Parameters.Clear()
                                cmd2.Parameters.AddWithValue("@CODTRANSFERENCIA", dr("CODTRANSFERENCIA"))
                                cmd2.Parameters.AddWithValue("@CODPRODUCTO", dr("CODPRODUCTO"))
                                dr2 = cmd2.ExecuteReader

                                ' When ranges exist, Campo12 gets a framed header followed by one
                                ' CRLF-terminated line per range; with none it gets "0".
                                If dr2.HasRows Then
                                    cadena = "-----------------------------------------------------------------------------------------" & Chr(13) + Chr(10)
                                    cadena = cadena & "                          RANGOS DE TPY`S GENERADOS.." & Chr(13) + Chr(10)
                                    cadena = cadena & "-----------------------------------------------------------------------------------------" & Chr(13) + Chr(10) & Chr(13) + Chr(10)
                                    cadena = cadena & "DESDE          -          HASTA          -          CANTIDAD " & Chr(13) + Chr(10)
                                    cadena = cadena & "-----------------------------------------------------------------------------------------" & Chr(13) + Chr(10) & Chr(13) + Chr(10)
                                    While dr2.Read
                                        ' The quantity is rounded to candecimales and ".00" is
                                        ' appended after it, so a quantity of 5 with candecimales
                                        ' 0 prints as (5.00).
                                        cadena = cadena & " " & CStr(dr2("RANGO1")) & "    -    " & CStr(dr2("RANGO2")) & "        -          (" & CStr(Math.Round(dr2("CANTIDAD"), candecimales)) & ".00) " & Chr(13) + Chr(10)
                                    End While
                                    cadena = cadena & Chr(13) + Chr(10)
                                    cadena = cadena & "         " & Chr(13) + Chr(10)
                                    row.Item("Campo12") = cadena
                                Else
                                    row.Item("Campo12") = "0"
                                End If

                            Catch ex As Exception
                                MsgBox(ex.ToString)
                            Finally
                                ' Closing the reader in Finally frees sqlc2 for the next line's
                                ' sub-query; the Nothing check covers the case where no reader has
                                ' been assigned yet.
                                If dr2 IsNot Nothing Then dr2.Close()
                            End Try

                            'SELECT PARA MOSTRAR LOS TRANSFERENCIASUBDETALLEequiposstock
                        ElseIf dr("CODLINEA") = ESN Then

                            ' Products of the ESN line list the equipment serial numbers linked to
                            ' this transfer and product through EQUIPOSSTOCK.
                            Dim sql2 As String = ""
                            sql2 = "SELECT ESN FROM TRANSFERENCIASUBDETALLE TSD " _
                            & "INNER JOIN EQUIPOSSTOCK E ON TSD.CODEQUIPO = E.CODEQUIPO " _
                            & " WHERE TSD.CODTRANSFERENCIA = @CODTRANSFERENCIA AND TSD.CODPRODUCTO = @CODPRODUCTO "

                            Dim cadena As String = ""
                            Try

                                cmd2.CommandText = sql2
                                cmd2.Parameters.Clear()
                                cmd2.Parameters.AddWithValue("@CODTRANSFERENCIA", dr("CODTRANSFERENCIA"))
                                cmd2.Parameters.AddWithValue("@CODPRODUCTO", dr("CODPRODUCTO"))
                                dr2 = cmd2.ExecuteReader

                                If dr2.HasRows Then
                                    cadena = "---------------------------------------------------------------------" & Chr(13) & Chr(10)
                                    cadena = cadena & "                 ESN DE LOS EQUIPOS CARGADOS " & Chr(13) & Chr(10)
                                    cadena = cadena & "--------------------------------------------------------------------" & Chr(13) + Chr(10) & Chr(13) + Chr(10)
                                    des7 = ""
                                    ' Every ESN is written on the same text line as an asterisk,
                                    ' the number and " /// ", for example *123 /// *456 /// .
                                    While dr2.Read
                                        des7 = "*" & CStr(dr2("ESN"))
                                        cadena = cadena & des7 & " /// "
                                        TAB()
                                    End While
                                    cadena = cadena & Chr(13) + Chr(10)
                                    cadena = cadena & "         " & Chr(13) + Chr(10)
                                    row.Item("Campo12") = cadena
                                Else
                                    row.Item("Campo12") = "0"
                                End If

                            Catch ex As Exception
                                MsgBox(ex.ToString)
                            Finally
                                If dr2 IsNot Nothing Then dr2.Close()
                            End Try

                            'SELECT PARA MOSTRAR LOS TRANSFERENCIASUBDETALLESIMCCARDSTOCK
                        ElseIf dr("CODLINEA") = SIMCARD Then

                            ' Products of the SIMCARD line list SIM numbers through SIMCCARDSTOCK,
                            ' each wrapped in asterisks and followed by " /// ".
                            Dim sql2 As String = ""
                            sql2 = "SELECT NUMSINCARD FROM TRANSFERENCIASUBDETALLE TSD" _
                            & " INNER JOIN SIMCCARDSTOCK E ON TSD.CODSIMCARD = E.CODSIMCARD " _
                            & " WHERE TSD.CODTRANSFERENCIA = @CODTRANSFERENCIA AND TSD.CODPRODUCTO = @CODPRODUCTO "

                            Dim cadena As String = ""
                            Try

                                cmd2.CommandText = sql2
                                cmd2.Parameters.Clear()
                                cmd2.Parameters.AddWithValue("@CODTRANSFERENCIA", dr("CODTRANSFERENCIA"))
                                cmd2.Parameters.AddWithValue("@CODPRODUCTO", dr("CODPRODUCTO"))
                                dr2 = cmd2.ExecuteReader

                                If dr2.HasRows Then
                                    cadena = "---------------------------------------------------------------------" & Chr(13) & Chr(10)
                                    cadena = cadena & "                 NÚMEROS DE SIMCARD´S " & Chr(13) & Chr(10)
                                    cadena = cadena & "--------------------------------------------------------------------" & Chr(13) + Chr(10) & Chr(13) + Chr(10)
                                    While dr2.Read
                                        cadena = cadena & "*" & CStr(dr2("NUMSINCARD")) & "* /// "
                                        TAB()
                                    End While
                                    cadena = cadena & Chr(13) + Chr(10)
                                    cadena = cadena & "         " & Chr(13) + Chr(10)
                                    row.Item("Campo12") = cadena
                                Else
                                    ' When no SIM rows exist Campo12 receives the still empty
                                    ' cadena, whereas the range and ESN branches store "0".
                                    row.Item("Campo12") = cadena
                                End If

                            Catch ex As Exception
                                MsgBox(ex.ToString)
                            Finally
                                If dr2 IsNot Nothing Then dr2.Close()
                            End Try
                        Else
                            ' Lines of any other product line get "0" as their detail text.
                            row.Item("Campo12") = "0"
                        End If

                        ' These are recorded only after a detail attempt, so the next line with
                        ' the same code and transfer number skips its sub-query.
                        desCodigo = CStr(dr("CODIGO"))
                        numTransferencia = CStr(dr("NUMERO"))

                    End If

                    ' Campo13 carries the mostrarDetalle flag on each row, whether or not detail
                    ' text was built.
                    row.Item("Campo13") = mostrarDetalle
                    ds.Tables("Detalle").Rows.Add(row)
                End While

                row = ds.Tables("Cabecera").NewRow

                row.Item("Numero1") = titulo
                row.Item("Campo1") = empDescripcion
                row.Item("Campo16") = sucursalOrigenDescripcionDesde
                row.Item("Campo17") = sucursalOrigenDescripcionHasta
                row.Item("Campo22") = sucursalDestinoDescripcionDesde
                ' DataRow lookup by name falls back to a case-insensitive match, so "campo24"
                ' reaches Campo24 when no other column differs from it only by case.
                row.Item("campo24") = sucursalDestinoDescripcionHasta
                row.Item("Campo18") = comprobanteDescripcionDesde
                row.Item("Campo19") = comprobanteDescripcionHasta
                row.Item("Campo6") = numeroDesde
                row.Item("Campo7") = numeroHasta
                row.Item("Campo14") = fechaDesde
                row.Item("Campo15") = fechaHasta

                row.Item("Campo28") = moneda
                row.Item("Campo29") = cotizacion
                ' The header labels the cost basis: "Promedio" for tipoCosto 0, "Unitario"
                ' otherwise.
                If tipoCosto = 0 Then
                    row.Item("Campo30") = "Promedio"
                Else
                    row.Item("Campo30") = "Unitario"
                End If

                ds.Tables("Cabecera").Rows.Add(row)


            Catch ex As SqlException
                ' SqlExceptions inside the loop are shown and swallowed; rows already added stay
                ' in ds, and no Cabecera row is added.
                MsgBox(ex.ToString)
            Finally
                ' Both connections are closed here whatever happened in the inner block.
                ser.Cerrar(sqlc) ' cerra conexion
                ser.Cerrar(sqlc2)
            End Try

        Catch ex As Exception
            ' Failures outside the inner block, such as reading the layout file, are only shown in
            ' a message box before ds is returned.
            MsgBox(ex.ToString)
        End Try

        Return ds

    End Function


#End Region

#Region "RESPONSABLES DE RECEPCION"

    ''' <summary>
    ''' Lists the company's reception managers: one Detalle row per manager with code and
    ''' description, plus one Cabecera row with the company name.
    ''' </summary>
    Public Function infResponsableRecepcion() As DataSet

        ds.Clear()
        sql = ""
        ' NUMERO left-pads the code with zeros to five characters so ORDER BY NUMERO sorts
        ' numerically: 7 becomes 00007 and sorts before 00012. A code longer than five characters
        ' gives REPLICATE a negative count, which yields NULL, so those rows sort first.
        sql = " SELECT REPLICATE('0',5-LEN(RTRIM(NUMRESPONSABLERECEPCION)))+LTRIM(RTRIM(NUMRESPONSABLERECEPCION)) AS NUMERO, " _
            & " RTRIM(NUMRESPONSABLERECEPCION) AS CODIGO, " _
            & " RTRIM(DESRESPONSABLERECEPCION) AS DESCRIPCION " _
            & " FROM RESPONSABLERECEPCION WHERE CODEMPRESA = " & empCodigo & " " _
            & " ORDER BY NUMERO "


        Try

            ds.ReadXml(direccion)
            ser.Abrir(sqlc)

            cmd.Connection = sqlc
            cmd.CommandText = sql

            dr = cmd.ExecuteReader


            While dr.Read

                row = ds.Tables("Detalle").NewRow

                ' Only the trimmed code and description are copied; NUMERO serves only the
                ' ordering.
                row.Item("Campo1") = dr("CODIGO")

                row.Item("Campo2") = dr("DESCRIPCION")

                ds.Tables("Detalle").Rows.Add(row)
            End While

            row = ds.Tables("Cabecera").NewRow
            row.Item("Campo1") = empDescripcion

            ds.Tables("Cabecera").Rows.Add(row)


        Catch ex As Exception
            ' Any error is shown in a message box, Finally still closes the connection, and ds is
            ' returned with whatever rows were added.
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc) ' cerra conexion
        End Try

        Return ds

    End Function

#End Region

End Class
