Imports System.Data.SqlClient

Partial Public Class Exportar

#Region "SENTENCIAS PARA EXPORTAR TRANSACCIONES DEVOLUCION"

    ''' <summary>
    ''' Copies returns (DEVOLUCION) of one source company into the target DEVOLUCION and
    ''' DETALLEDEVOLUCION tables, and also makes sure a COTIZACION row exists. It does one pass per
    ''' dtCodigos row. Grouped rows are read through sqlc1 and written through sqlc2, with an
    ''' existence check before each insert. Per-row failures go to error files, and False is
    ''' returned only for errors outside the per-row handler.
    ''' </summary>
    Public Function Exportar_TransaccionDevolucion(ByVal codEmpresa As Long, _
                                                   ByVal dtCodigos As DataTable, _
                                                   ByVal condicionFecha As String, _
                                                   ByVal condicionSucursal As String) As Boolean

        ' dtCodigos must carry CODEMPRESA and CODSUCURSAL columns. An empty table stops the export
        ' with a message and False, before any connection work.
        If dtCodigos.Rows.Count = 0 Then
            MsgBox("No existe código de Sucursal - Empresa")
            Return False
        End If

        ' Called before the Try, so the Finally that closes sqlc1 and sqlc2 only protects the work
        ' that follows.
        AbrirConexiones()

        If condicionFecha.Trim.Length > 0 Then
            ' Gives the caller's date condition the FECHADEVOLUCION column, producing " and
            ' D.FECHADEVOLUCION <condition>". A blank condition adds no date filter.
            condicionFecha = " and D.FECHADEVOLUCION " & condicionFecha
        End If

        Try
            Dim codEmpresa_AJ As Long
            Dim codSucursal_SS As Long

            For k As Integer = 0 To dtCodigos.Rows.Count - 1

                ' dtDetalle is shared class state. Clearing its rows keeps the columns and stops
                ' results from the previous dtCodigos row from being exported again.
                dtDetalle.Rows.Clear()
                codEmpresa_AJ = dtCodigos.Rows(k)("CODEMPRESA")
                ' The query keeps only returns made at this branch or at a branch whose
                ' CODSUCURSALPERTENECE points to it.
                codSucursal_SS = dtCodigos.Rows(k)("CODSUCURSAL")

                'SECCION TRANSACCIONES DEVOLUCION
                sql1 = ""
                ' Returns one row per return and product (group by D.CODDEVOLUCION,
                ' DD.CODPRODUCTO). Quantities and amounts are summed; header values are max() and
                ' repeat on each product row. NUMAGENCIA and NUMDEPOSITO both come from SS, the
                ' branch that the return's branch belongs to. The VD derived table collapses
                ' VENTASDETALLE to one row per sale and product, so the join does not multiply the
                ' summed returned quantities. The supplier filter and the scale-'1' client filter
                ' are the same as in Exportar_TransaccionAnulacion.
                sql1 = " select D.CODDEVOLUCION, " & vbCrLf & _
                       " cast(max(D.NUMDEVOLUCION) as numeric(18,0)) as NUMDEVOLUCION, " & vbCrLf & _
                       " isnull(cast(max(V.NUMVENTA) as numeric(18,0)), 0) as NUMVENTA, " & vbCrLf & _
                       " max(D.CODCLIENTE) as CODCLIENTE, " & vbCrLf & _
                       " rtrim(max(CL.NUMCLIENTE)) as NUMCLIENTE, " & vbCrLf & _
                       " case when len(max(CL.CONDICIONVENTA)) > 0 then max(CL.CONDICIONVENTA) " & vbCrLf & _
                       " else max(CL.NUMCLIENTE) end as NUMCUENTA, " & vbCrLf & _
                       " cast(max(DI.NUMDIVISION) as integer) as NUMDIVISION, " & vbCrLf & _
                       " isnull(max(D.CODVENDEDOR), 0) as CODVENDEDOR, " & vbCrLf & _
                       " cast(max(VE.NUMVENDEDOR) as integer) as NUMVENDEDOR, ISNULL(CAST(RTRIM(max(VE.PUNTOEXPEDISION)) AS INTEGER),0) AS CODIGOAJ, " & vbCrLf & _
                       " max(D.CODSUCURSAL) as CODAGENCIA, " & vbCrLf & _
                       " cast(max(SS.NUMSUCURSAL) as integer) as NUMAGENCIA, " & vbCrLf & _
                       " isnull(max(VD.CODSUCURSAL), 0) as CODDEPOSITO, " & vbCrLf & _
                       " isnull(cast(max(SS.NUMSUCURSAL) as integer), 0) as NUMDEPOSITO, " & vbCrLf & _
                       " max(D.CODMONEDA) as CODMONEDA, " & vbCrLf & _
                       " max(D.FECHADEVOLUCION) as FECHADEVOLUCION, " & vbCrLf & _
                       " cast(max(D.TOTALEXENTA + D.TOTALGRAVADA + D.TOTALIVA) as numeric(18,5)) as TOTALDEVOLUCION, " & vbCrLf & _
                       " cast(max(D.TOTALIVA) as numeric(18,5)) as TOTALIVA, " & vbCrLf & _
                       " cast(max(D.TOTALEXENTA + D.TOTALGRAVADA) as numeric(18,5)) as TOTALNETO, " & vbCrLf & _
                       " DD.CODPRODUCTO, rtrim(max(P.CODIGOBARRA)) as CODIGOBARRA, " & vbCrLf & _
                       " rtrim(max(P.CODIGOORIGINAL)) as CODIGOORIGINAL, " & vbCrLf & _
                       " cast(max(DD.PRECIOBRUTO) as numeric(18,5)) as PRECIOBRUTO, " & vbCrLf & _
                       " max(P.CODIVA) as CODIVA, " & vbCrLf & _
                       " cast(max(I.NUMIVA) as integer) as NUMIVA, " & vbCrLf & _
                       " cast(max(DD.IVA) as numeric(18,5)) as IVA, " & vbCrLf & _
                       " cast(sum(DD.CANTIDADDEVUELTA) as numeric(18,5)) as CANTIDADDEVUELTA, " & vbCrLf & _
                       " cast(sum(DD.CANTIDADDEVUELTA * DD.PRECIOBRUTO) as numeric(18,5)) as MONTOTOTAL, " & vbCrLf & _
                       " cast(sum(DD.CANTIDADDEVUELTA * (DD.PRECIOBRUTO - (DD.PRECIOBRUTO / I.COHEFICIENTE))) as numeric(18,5)) as MONTOIVA, " & vbCrLf & _
                       " cast(sum((DD.CANTIDADDEVUELTA * DD.PRECIOBRUTO) / I.COHEFICIENTE) as numeric(18,5)) as MONTONETOIVA " & vbCrLf & _
                       " from DEVOLUCION D " & vbCrLf & _
                       " inner join DEVOLUCIONDETALLE DD on D.CODDEVOLUCION = DD.CODDEVOLUCION " & vbCrLf & _
                       " inner join VENTAS V on D.CODVENTA = V.CODVENTA " & vbCrLf & _
                       " inner join (select CODVENTA, CODPRODUCTO, max(CODSUCURSAL) as CODSUCURSAL from VENTASDETALLE group by CODVENTA, CODPRODUCTO) VD on V.CODVENTA = VD.CODVENTA and DD.CODPRODUCTO = VD.CODPRODUCTO " & vbCrLf & _
                       " inner join PEDIDO PE on V.CODPEDIDO = PE.CODPEDIDO " & vbCrLf & _
                       " inner join PRODUCTOS P on DD.CODPRODUCTO = P.CODPRODUCTO " & vbCrLf & _
                       " inner join IVA I on P.CODIVA = I.CODIVA " & vbCrLf & _
                       " inner join CLIENTES CL on D.CODCLIENTE = CL.CODCLIENTE " & vbCrLf & _
                       " inner join DIVISION DI on CL.CODDIVISION = DI.CODDIVISION " & vbCrLf & _
                       " inner join SUCURSAL S on D.CODSUCURSAL = S.CODSUCURSAL" & vbCrLf & _
                       " inner join VENDEDOR VE on PE.CODVENDEDOR = VE.CODVENDEDOR " & vbCrLf & _
                       " inner join SUCURSAL SS on S.CODSUCURSALPERTENECE = SS.CODSUCURSAL " & vbCrLf & _
                       " where D.CODEMPRESA = " & codEmpresa & condicionFecha & condicionSucursal & vbCrLf & _
                        " and D.CODDEVOLUCION in(select DD1.CODDEVOLUCION from DEVOLUCIONDETALLE DD1 inner join PRODUCTOS P1 " & vbCrLf & _
                        "               on DD1.CODPRODUCTO = P1.CODPRODUCTO where P1.CODPROVEEDOR " & vbCrLf & _
                        "               in(select CODPROVEEDOR from PROVEEDOR where NUMPROVEEDOR = '80009641-0')) " & vbCrLf & _
                        " /*and CL.OBSERVACION like 'NUMCUENTA= %'*/ /*and len(CL.CONDICIONVENTA) > 0*/ " & vbCrLf & _
                        " and CL.CODCLIENTE in(select V1.CODCLIENTE from VENTAS V1 inner join PEDIDO P1 on " & vbCrLf & _
                        " V1.CODPEDIDO = P1.CODPEDIDO where P1.CODVENDEDOR in(select VE2.CODVENDEDOR " & vbCrLf & _
                        " from VENDEDOR VE2 where VE2.CODESCALA in(select ET3.CODESCALA from ESCALATARJETAS ET3 " & vbCrLf & _
                        " where ET3.NUMESCALA = '1'))) " & vbCrLf & _
                        " and (S.CODSUCURSAL = " & codSucursal_SS & " or S.CODSUCURSAL in(select CODSUCURSAL from SUCURSAL where CODSUCURSALPERTENECE = " & codSucursal_SS & ")) " & vbCrLf & _
                        " AND  P.CODPROVEEDOR in (select CODPROVEEDOR from PROVEEDOR where NUMPROVEEDOR = '80009641-0')  " & vbCrLf & _
                        " group by D.CODDEVOLUCION, DD.CODPRODUCTO " & vbCrLf

                cmd1.Connection = sqlc1
                cmd1.CommandText = sql1
                ' CommandTimeout is in seconds, so 300000 gives the grouped query days to finish.
                cmd1.CommandTimeout = 300000
                da1 = New SqlDataAdapter(cmd1)
                da1.Fill(dtDetalle)

                If dtDetalle.Rows.Count > 0 Then

                    ' Start empty so the error log has something to print for fields not yet read
                    ' when a failure happens.
                    Dim numComprobante As String = ""
                    Dim numCuenta As String = ""
                    Dim numDivision As String = ""
                    Dim numVendedor As String = ""
                    Dim codAgencia As String = ""
                    Dim codDeposito As String = ""
                    Dim codMoneda As String = ""
                    Dim fechaCompra As String = ""
                    Dim totalDevolucion As String = ""
                    Dim totalIva As String = ""
                    Dim totalNeto As String = ""
                    Dim numFactura As String = ""
                    Dim nroArticulo As String = ""
                    Dim precioBruto As String = ""
                    Dim codRegimen As String = ""
                    Dim porcentajeIva As String = ""
                    Dim cantidadDevuelta As String = ""
                    Dim montoTotal As String = ""
                    Dim montoIva As String = ""
                    Dim montoNetoIva As String = ""

                    For i As Integer = 0 To dtDetalle.Rows.Count - 1

                        ' NUMDEVOLUCION is the voucher number that keys both the DEVOLUCION header
                        ' and its detail lines.
                        numComprobante = dtDetalle.Rows(i)("NUMDEVOLUCION")

                        ' The account is CONDICIONVENTA when it is non-empty, otherwise
                        ' NUMCLIENTE. Hyphens are stripped, and a blank result becomes the "NULL"
                        ' sentinel that is turned into DBNull when the header is written.
                        numCuenta = dtDetalle.Rows(i)("NUMCUENTA")
                        numCuenta = numCuenta.Replace("-", "")
                        If numCuenta.Trim.Length = 0 Then
                            numCuenta = "NULL"
                        End If

                        numDivision = dtDetalle.Rows(i)("NUMDIVISION")
                        ' A positive CODIGOAJ (the seller's PUNTOEXPEDISION) replaces NUMVENDEDOR
                        ' as the exported seller code.
                        If dtDetalle.Rows(i)("CODIGOAJ") > 0 Then
                            numVendedor = dtDetalle.Rows(i)("CODIGOAJ")
                        Else
                            numVendedor = dtDetalle.Rows(i)("NUMVENDEDOR")
                        End If
                        ' This text is concatenated straight into the header VALUES list, where
                        ' "NULL" becomes the SQL keyword and stores a null seller.
                        If numVendedor.Trim = "0" Then
                            numVendedor = "NULL"
                        End If

                        codAgencia = dtDetalle.Rows(i)("NUMAGENCIA")
                        ' The depot is the agency number, except for agency 148 (10, depot 5).
                        codDeposito = codAgencia
                        Select Case codAgencia
                            Case "148"
                                codAgencia = "10"
                                codDeposito = "5"
                        End Select

                        codMoneda = dtDetalle.Rows(i)("CODMONEDA")
                        ' Converted with the current culture and quoted into the batches, where
                        ' the Spanish session language lets the server read it day-first.
                        fechaCompra = dtDetalle.Rows(i)("FECHADEVOLUCION")
                        totalDevolucion = dtDetalle.Rows(i)("TOTALDEVOLUCION")
                        ' These amounts are concatenated into the SQL as numeric literals, so the
                        ' decimal point has to be a dot. A comma left in place would add an extra
                        ' item to the VALUES list. Example: "12.345,00000" becomes "12345.00000".
                        totalDevolucion = totalDevolucion.Replace(".", "").Replace(",", ".")
                        totalIva = dtDetalle.Rows(i)("TOTALIVA")
                        totalIva = totalIva.Replace(".", "").Replace(",", ".")
                        totalNeto = dtDetalle.Rows(i)("TOTALNETO")
                        totalNeto = totalNeto.Replace(".", "").Replace(",", ".")

                        ' The original sale number becomes NROFACTURA and is part of the detail
                        ' key. Without a matching sale the row would not reach this point, because
                        ' VENTAS is inner-joined.
                        numFactura = dtDetalle.Rows(i)("NUMVENTA")
                        ' Sent as the @ARTICULO parameter and assigned to an int variable in the
                        ' detail batch, so a non-numeric code fails that insert and is logged.
                        nroArticulo = dtDetalle.Rows(i)("CODIGOORIGINAL")

                        precioBruto = dtDetalle.Rows(i)("PRECIOBRUTO")
                        precioBruto = precioBruto.Replace(".", "").Replace(",", ".")
                        codRegimen = dtDetalle.Rows(i)("NUMIVA")
                        porcentajeIva = dtDetalle.Rows(i)("IVA")
                        porcentajeIva = porcentajeIva.Replace(".", "").Replace(",", ".")
                        cantidadDevuelta = dtDetalle.Rows(i)("CANTIDADDEVUELTA")
                        cantidadDevuelta = cantidadDevuelta.Replace(".", "").Replace(",", ".")
                        montoTotal = dtDetalle.Rows(i)("MONTOTOTAL")
                        montoTotal = montoTotal.Replace(".", "").Replace(",", ".")
                        montoIva = dtDetalle.Rows(i)("MONTOIVA")
                        montoIva = montoIva.Replace(".", "").Replace(",", ".")
                        montoNetoIva = dtDetalle.Rows(i)("MONTONETOIVA")
                        montoNetoIva = montoNetoIva.Replace(".", "").Replace(",", ".")

                        Try

                            ' Target rows are written only when the company code from dtCodigos is
                            ' 6.
                            If codEmpresa_AJ = 6 Then

                                'COTIZACION
                                sql2 = ""
                                ' Makes sure a rate row exists for this company, currency and
                                ' return date, inserting MONTOCAMBIO 1 when missing. @CODIGO is a
                                ' smallint here, so the currency code text must fit a small
                                ' integer. The date text is cast to date, which drops any time
                                ' part.
                                sql2 = " set language 'spanish' " & vbCrLf & _
                                       " declare @CODEMPRESA as smallint, @CODIGO as smallint " & vbCrLf & _
                                       " declare @CODEXISTE as numeric(18,0) " & vbCrLf & _
                                       " declare @FECHACAMBIO as date " & vbCrLf & _
                                       " set @CODEMPRESA = " & codEmpresa_AJ & " " & vbCrLf & _
                                       " set @CODIGO = " & codMoneda & " " & vbCrLf & _
                                       " set @FECHACAMBIO = '" & fechaCompra & "' " & vbCrLf & _
                                       " /* COTIZACIÓN */ " & vbCrLf & _
                                       " select @CODEXISTE = isnull((select max(CODEMPRESA) from COTIZACION " & vbCrLf & _
                                       " where CODEMPRESA = @CODEMPRESA and CODMONEDA = @CODIGO and FECHACAMBIO = @FECHACAMBIO), 0) " & vbCrLf & _
                                       " if @CODEXISTE = 0 " & vbCrLf & _
                                       "	begin " & vbCrLf & _
                                       "		insert into COTIZACION (CODEMPRESA, CODMONEDA, FECHACAMBIO, MONTOCAMBIO) " & vbCrLf & _
                                       " 		values(@CODEMPRESA, @CODIGO, @FECHACAMBIO, 1) " & vbCrLf & _
                                       "   end " & vbCrLf & _
                                       " set language 'english' " & vbCrLf
                                cmd2.Connection = sqlc2
                                cmd2.CommandText = sql2
                                cmd2.CommandTimeout = 300000
                                cmd2.ExecuteNonQuery()

                                'SECCION TRANSACCIONES DEVOLUCION
                                sql2 = ""
                                ' Inserts the header only when none exists for this company and
                                ' voucher number, so later product rows of the same return skip
                                ' it. Seller, division, agency, depot, currency, date and totals
                                ' are written into the batch text. Only the account goes in as a
                                ' parameter.
                                sql2 = " set language 'spanish' " & vbCrLf & _
                                       " declare @CODEMPRESA as smallint, @CODIGO as bigint " & vbCrLf & _
                                       " declare @CODEXISTE as numeric(18,0) " & vbCrLf & _
                                       " set @CODEMPRESA = " & codEmpresa_AJ & " " & vbCrLf & _
                                       " set @CODIGO = " & numComprobante & " " & vbCrLf & _
                                       " select @CODEXISTE = isnull((select max(CODEMPRESA) from DEVOLUCION " & vbCrLf & _
                                       " where CODEMPRESA = @CODEMPRESA and NROCOMPROBANTE = @CODIGO), 0) " & vbCrLf & _
                                       " if @CODEXISTE = 0 " & vbCrLf & _
                                       "	begin " & vbCrLf & _
                                       "		insert into DEVOLUCION (CODEMPRESA, NROCOMPROBANTE, NROCUENTA, " & vbCrLf & _
                                       "       CODVENDEDOR, CODDIVISION, CODAGENCIA, CODDEPOSITO, CODMONEDA, " & vbCrLf & _
                                       "       FECHAOPERACION, MIGRADO, MONTOTOTAL, MONTOIVA, MONTONETOIVA) " & vbCrLf & _
                                       " 		values(@CODEMPRESA, @CODIGO, @NROCUENTA, " & vbCrLf & _
                                       "       " & numVendedor & ", " & numDivision & ", " & codAgencia & ", " & codDeposito & ", " & codMoneda & ", " & vbCrLf & _
                                       "       '" & fechaCompra & "', 'S', " & totalDevolucion & ", " & totalIva & ", " & totalNeto & ") " & vbCrLf & _
                                       "   end " & vbCrLf & _
                                       " set language 'english' " & vbCrLf
                                cmd2.Connection = sqlc2
                                cmd2.CommandText = sql2
                                cmd2.CommandTimeout = 300000
                                cmd2.Parameters.Clear()
                                ' The "NULL" sentinel becomes DBNull.Value. Any other account is
                                ' sent as text.
                                If numCuenta = "NULL" Then
                                    cmd2.Parameters.AddWithValue("@NROCUENTA", DBNull.Value)
                                Else
                                    cmd2.Parameters.AddWithValue("@NROCUENTA", numCuenta)
                                End If
                                cmd2.ExecuteNonQuery()
                                ' Emptied right after use so the next batch on the shared cmd2
                                ' starts without leftover parameters.
                                cmd2.Parameters.Clear()

                                'SECCION DETALLE TRANSACCIONES DEVOLUCION
                                sql2 = ""
                                ' Inserts one DETALLEDEVOLUCION line keyed by company, voucher,
                                ' invoice, agency, depot and article. It is skipped when that key
                                ' already exists, so re-running the export does not duplicate
                                ' lines. Price, regime, VAT and amounts are written into the text
                                ' as dot-decimal literals.
                                sql2 = " declare @CODEMPRESA as smallint, @NROCOMPROBANTE as bigint, @NROFACTURA as bigint " & vbCrLf & _
                                       " declare @CODAGENCIA as smallint, @CODDEPOSITO as smallint " & vbCrLf & _
                                       " declare @NROARTICULO as int, @CODEXISTE as numeric(18,0) " & vbCrLf & _
                                       " set @CODEMPRESA = " & codEmpresa_AJ & " " & vbCrLf & _
                                       " set @NROCOMPROBANTE = " & numComprobante & " " & vbCrLf & _
                                       " set @NROFACTURA = " & numFactura & " " & vbCrLf & _
                                       " set @CODAGENCIA = " & codAgencia & " " & vbCrLf & _
                                       " set @CODDEPOSITO = " & codDeposito & " " & vbCrLf & _
                                       " set @NROARTICULO = @ARTICULO " & vbCrLf & _
                                       " select @CODEXISTE = isnull((select max(CODEMPRESA) from DETALLEDEVOLUCION " & vbCrLf & _
                                       " where CODEMPRESA = @CODEMPRESA and NROCOMPROBANTE = @NROCOMPROBANTE and NROFACTURA = @NROFACTURA " & vbCrLf & _
                                       " and CODAGENCIA = @CODAGENCIA and CODDEPOSITO = @CODDEPOSITO and NROARTICULO = @NROARTICULO), 0) " & vbCrLf & _
                                       " if @CODEXISTE = 0 " & vbCrLf & _
                                       "	begin " & vbCrLf & _
                                       "		insert into DETALLEDEVOLUCION (CODEMPRESA, NROCOMPROBANTE, NROFACTURA, " & vbCrLf & _
                                       "       CODAGENCIA, CODDEPOSITO, NROARTICULO, PRECIO, " & vbCrLf & _
                                       "       CODREGIMEN, PORCENTAJEIVA, CANTIDADDEVUELTA, " & vbCrLf & _
                                       "       MONTOTOTAL, MONTOIVA, MONTONETOIVA) " & vbCrLf & _
                                       " 		values(@CODEMPRESA, @NROCOMPROBANTE, @NROFACTURA, " & vbCrLf & _
                                       "       @CODAGENCIA, @CODDEPOSITO, @NROARTICULO, " & precioBruto & ", " & vbCrLf & _
                                       "       " & codRegimen & ", " & porcentajeIva & ", " & cantidadDevuelta & ", " & vbCrLf & _
                                       "       " & montoTotal & ", " & montoIva & ", " & montoNetoIva & ") " & vbCrLf & _
                                       "   end " & vbCrLf
                                cmd2.Connection = sqlc2
                                cmd2.CommandText = sql2
                                cmd2.CommandTimeout = 300000
                                cmd2.Parameters.Clear()
                                ' The only parameter in this batch. It carries the article code,
                                ' which SQL Server converts when assigning it to @NROARTICULO.
                                cmd2.Parameters.AddWithValue("@ARTICULO", nroArticulo)
                                cmd2.ExecuteNonQuery()
                                cmd2.Parameters.Clear()

                                'Actualizacion MONTOS TOTALES - via Tabla
                                sql2 = ""
                                ' Replaces the header totals with the sums over all stored detail
                                ' lines of this voucher. Example: lines of 200 and 50 leave
                                ' MONTOTOTAL at 250 after the second product row. The totals
                                ' inserted from TOTALDEVOLUCION are replaced.
                                sql2 = " set language 'spanish' " & vbCrLf & _
                                       " declare @CODEMPRESA as smallint, @CODIGO as bigint " & vbCrLf & _
                                       " set @CODEMPRESA = " & codEmpresa_AJ & " " & vbCrLf & _
                                       " set @CODIGO = " & numComprobante & " " & vbCrLf & _
                                       "		UPDATE DEVOLUCION SET MONTOTOTAL = ISNULL((SELECT SUM(MONTOTOTAL) FROM DETALLEDEVOLUCION WHERE NROCOMPROBANTE = @CODIGO AND CODEMPRESA = @CODEMPRESA),0),  " & vbCrLf & _
                                       "       MONTOIVA =  ISNULL((SELECT SUM(MONTOIVA) FROM DETALLEDEVOLUCION WHERE NROCOMPROBANTE = @CODIGO AND CODEMPRESA = @CODEMPRESA),0) ," & vbCrLf & _
                                       "       MONTONETOIVA = ISNULL((SELECT SUM(MONTONETOIVA) FROM DETALLEDEVOLUCION WHERE NROCOMPROBANTE = @CODIGO AND CODEMPRESA = @CODEMPRESA),0) " & vbCrLf & _
                                       " 		WHERE NROCOMPROBANTE = @CODIGO AND CODEMPRESA = @CODEMPRESA " & vbCrLf & _
                                       " set language 'english' " & vbCrLf
                                cmd2.Connection = sqlc2
                                cmd2.CommandText = sql2
                                cmd2.CommandTimeout = 300000
                                cmd2.ExecuteNonQuery()

                            End If

                            If codEmpresa_AJ = 7 Then

                            End If

                        Catch ex As Exception

                            ' Logs the failed row to a text file instead of stopping the loop. The
                            ' next product row is still exported.
                            Dim Sis As New Funcion.Sistema
                            Dim path As String = Sis.AppPath(False)
                            Dim carpeta As String
                            ' Here there is no inner Try, so a path shorter than three characters
                            ' throws to the outer Catch. A path ending in "bin" loses "\bin" so
                            ' the log goes under the parent folder.
                            carpeta = path.Substring(path.Length - 3, 3)
                            If carpeta = "bin" Then
                                path = path.Substring(0, path.Length - 4)
                            End If
                            ' Named with the time to the minute plus the dtCodigos index k and the
                            ' detail index i. Reg_Error must exist, and File.Create replaces an
                            ' existing file with the same name.
                            path = path & "\Reg_Error\ErrorInsercionTransaccionDevolucion_" & Now.ToString("yyyyMMdd_HHmm") & "_" & k.ToString & "_" & i.ToString & ".txt"

                            Dim fs As IO.FileStream = IO.File.Create(path)
                            ' Records the voucher keys, the exception message and sql2. sql2 holds
                            ' the last batch text assigned, which is the failing one whenever the
                            ' failure happened while executing.
                            Dim info As Byte() = New System.Text.UTF8Encoding(True).GetBytes("DEVOLUCION;" & vbCrLf & "codEmpresaAJ: " & codEmpresa_AJ.ToString & ";" & vbCrLf & "Comprobante: " & numComprobante.ToString & ";" & vbCrLf & "Agencia: " & codAgencia.ToString & ";" & vbCrLf & "Deposito: " & codDeposito.ToString & ";" & vbCrLf & "Articulo: " & nroArticulo.ToString & ";" & vbCrLf & "Error: " & ex.Message & ";" & vbCrLf & "Sentencia: " & sql2.ToString)
                            fs.Write(info, 0, info.Length)

                            fs.Close()

                        End Try

                    Next

                End If

            Next

        Catch ex As Exception
            ' Reached for failures outside the per-row handler, such as the source query or
            ' writing an error file. Shows the full exception and returns False; target rows
            ' already written stay.
            MsgBox(ex.ToString)
            Return False
        Finally
            ser1.Cerrar(sqlc1)
            ser2.Cerrar(sqlc2)
        End Try

        ' Also returned when some rows failed inside the per-row handler; those failures appear
        ' only in the Reg_Error files.
        Return True

    End Function

#End Region

End Class
