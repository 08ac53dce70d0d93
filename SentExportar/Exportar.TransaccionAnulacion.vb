Imports System.Data.SqlClient
Imports System.IO
Imports System.Text

Partial Public Class Exportar

    '#Region "Variables"
    '#End Region

    Private Sub AgregarParametro(ByVal cmd As SqlCommand, ByVal nombre As String, ByVal valor As String)
        ' Turns the export's string conventions into command parameters. The literal text "NULL"
        ' becomes DBNull.Value, so the target column is stored as SQL NULL. Nothing, empty or
        ' whitespace-only input is added with a Nothing value. Any other text is sent as a string,
        ' and SQL Server converts it to the type of the variable or column it is assigned to. The
        ' export loop sets "NULL" for a missing account or seller number.
        If valor = "NULL" Then
            cmd.Parameters.AddWithValue(nombre, DBNull.Value)
        ElseIf valor Is Nothing OrElse valor.Trim.Length = 0 Then
            ' For a SqlParameter, a Nothing value is not the same as DBNull.Value, so this case is
            ' kept separate from the "NULL" sentinel above.
            cmd.Parameters.AddWithValue(nombre, Nothing)
        Else
            ' Numeric values reach this point already rewritten with a dot as the decimal point by
            ' the Replace calls in the export loop, so the server reads them as plain numbers.
            cmd.Parameters.AddWithValue(nombre, valor)
        End If
    End Sub

    '#Region "Exportar_Transacciones"   ====================================================================================================>

    Public Function Exportar_TransaccionAnulacion(ByVal codEmpresa As Long, ByVal dtCodigos As DataTable, ByVal condicionFecha As String, ByVal condicionSucursal As String) As Boolean

        ' Each row of dtCodigos must supply CODEMPRESA and CODSUCURSAL. With no rows, nothing is
        ' exported: the user gets a message box and False is returned before any connection work.
        If dtCodigos.Rows.Count = 0 Then
            MsgBox("No existe código de Sucursal - Empresa")
            Return False
        End If

        ' AbrirConexiones is called before the Try, so the Finally that closes sqlc1 and sqlc2
        ' through ser1 and ser2 only covers what happens after this call.
        AbrirConexiones()

        ' condicionFecha holds only the operator-and-value part of a date predicate. Here it gets
        ' the column prefix, so the WHERE clause receives " and V.FECHAVENTA <condition>". A blank
        ' condition adds nothing and leaves all dates in. condicionSucursal is appended as given,
        ' so it must be empty or a complete fragment starting with "and".
        If condicionFecha.Trim.Length > 0 Then
            condicionFecha = " and V.FECHAVENTA " & condicionFecha
        End If

        Try

            ' Declared once and reused for every company row and every product row. Each field is
            ' reassigned from the current detail row before the inserts run.
            Dim idEmpresaAJ As Long
            Dim idSucursalAJ As Long

            Dim numFactura As String
            Dim numCuenta As String
            Dim numDivision As String
            Dim numVendedor As String                '(Distribuidor)
            Dim numAgencia As String
            Dim numDeposito As String
            Dim codMoneda As String
            Dim fechaEntrega As String

            Dim numArticulo As String
            Dim montoTotal As String
            Dim montoIVA As String
            Dim montoNetoIVA As String

            Dim numCantidad As String

            Dim precioBruto As String
            Dim precioNeto As String
            Dim codImpuesto As String
            Dim porcentajeIva As String
            Dim montoTotalArticulo As String
            Dim montoIVAArticulo As String
            Dim montoNetoIVAArticulo As String

            '--------------------------------------------------------------------------------------------------------------------
            For i As Integer = 0 To dtCodigos.Rows.Count - 1
                ' dtDetalle is class-level and shared. Clearing its rows keeps the columns, so
                ' Fill adds only this iteration's result set and does not append to rows from an
                ' earlier company row.
                dtDetalle.Rows.Clear()
                ' The company code read here decides, further down, whether any target insert is
                ' run for these rows.
                idEmpresaAJ = dtCodigos.Rows(i).Item("CODEMPRESA") : idSucursalAJ = dtCodigos.Rows(i).Item("CODSUCURSAL")
                sql1 = ""
                ' Returns one row per sale and product (group by V.CODVENTA, VD.CODPRODUCTO).
                ' Header columns are max() of per-sale values, so they repeat on every product row
                ' of the same sale. Quantities and amounts are summed over that product's detail
                ' lines. Only sales with ESTADO = 1 for codEmpresa are selected. The sale must
                ' contain a product of the fixed NUMPROVEEDOR, and only that supplier's product
                ' lines are kept. The client must have bought through a seller on scale NUMESCALA
                ' '1'. Inner joins drop any sale that lacks an order, seller, division, client,
                ' product or VAT row.
                sql1 = " select V.CODVENTA, " & vbCrLf & _
                       " cast(max(V.NUMVENTA) as numeric(18,0)) as NUMVENTA, " & vbCrLf & _
                       " isnull(cast(max(PE.NUMPEDIDO) as varchar(18)), '') as NUMPEDIDO, " & vbCrLf & _
                       " isnull(max(V.CODCLIENTE), 0) as CODCLIENTE, " & vbCrLf & _
                       " rtrim(max(CL.NUMCLIENTE)) as NUMCLIENTE, " & vbCrLf & _
                       " case when len(max(CL.CONDICIONVENTA)) > 0 then max(CL.CONDICIONVENTA) " & vbCrLf & _
                       " else max(CL.NUMCLIENTE) end as NUMCUENTA, " & vbCrLf & _
                       " cast(max(D.NUMDIVISION) as integer) as NUMDIVISION, " & vbCrLf & _
                       " isnull(max(V.CODVENDEDOR), 0) as CODVENDEDOR, " & vbCrLf & _
                       " cast(max(VE.NUMVENDEDOR) as integer) as NUMVENDEDOR, " & _
                       " ISNULL(CAST(RTRIM(max(VE.PUNTOEXPEDISION)) AS INTEGER),0) AS CODIGOAJ, " & vbCrLf & _
                       " max(V.CODSUCURSAL) as CODAGENCIA, " & vbCrLf & _
                       " cast(max(S.NUMSUCURSAL) as integer) as NUMAGENCIA," & vbCrLf & _
                       " isnull(max(VD.CODSUCURSAL), 0) as CODDEPOSITO, " & vbCrLf & _
                       " cast(max(SS.NUMSUCURSAL) as integer) as NUMDEPOSITO, " & vbCrLf & _
                       " max(V.CODMONEDA) as CODMONEDA, " & vbCrLf & _
                       " max(V.FECHAVENTA) as FECHAVENTA, " & vbCrLf & _
                       " isnull(cast(max(CP.PLAZO) as numeric(5,0)), 0) as PLAZO, " & vbCrLf & _
                       " isnull(cast(max(V.PORCENTAJEDESCUENTO) as numeric(18,5)), 0) as PORCENTAJEDESCUENTO, " & vbCrLf & _
                       " case isnull(max(V.TIPOPRECIO), 0) when 1 then 'E' else 'N' end as TIPOPRECIO, " & vbCrLf & _
                       " isnull(cast(max(V.TOTALEXENTA + V.TOTALGRAVADA + V.TOTALIVA) as numeric(18,5)), 0) as TOTALVENTA, " & vbCrLf & _
                       " isnull(cast(max(V.TOTALIVA) as numeric(18,5)), 0) as TOTALIVA, " & vbCrLf & _
                       " isnull(cast(max(V.TOTALEXENTA + V.TOTALGRAVADA) as numeric(18,5)), 0) as TOTALNETOVENTA, " & vbCrLf & _
                       " isnull(cast(max(V.TOTALDESCUENTO) as numeric(18,5)), 0) as TOTALDESCUENTO, " & vbCrLf & _
                       " VD.CODPRODUCTO, rtrim(max(P.CODIGOBARRA)) as CODIGOBARRA, " & vbCrLf & _
                       " rtrim(max(P.CODIGOORIGINAL)) as CODIGOORIGINAL, " & vbCrLf & _
                       " cast(max(VD.PRECIOVENTABRUTO) as numeric(18,5)) as PRECIOBRUTO, " & vbCrLf & _
                       " max(P.CODIVA) as CODIVA, " & vbCrLf & _
                       " cast(max(I.NUMIVA) as integer) as NUMIVA, " & vbCrLf & _
                       " cast(max(VD.IVA) as numeric(18,5)) as IVA, " & vbCrLf & _
                       " cast(sum(VD.CANTIDADVENTA) as numeric(18,5)) as CANTIDADVENTA, " & vbCrLf & _
                       " cast(sum(VD.PRECIOVENTABRUTO * ((100 - VD.[DESC]) / 100)) as numeric(18,5)) as PRECIONETO, " & vbCrLf & _
                       " cast(sum(VD.CANTIDADVENTA * VD.PRECIOVENTABRUTO) as numeric(18,5)) as MONTOTOTAL, " & vbCrLf & _
                       " cast(sum(VD.CANTIDADVENTA * (VD.PRECIOVENTABRUTO - (VD.PRECIOVENTABRUTO / I.COHEFICIENTE))) as numeric(18,5)) as MONTOIVA, " & vbCrLf & _
                       " cast(sum((VD.CANTIDADVENTA * VD.PRECIOVENTABRUTO) / I.COHEFICIENTE) as numeric(18,5)) as MONTONETOIVA, " & vbCrLf & _
                       " cast(min(VD.[DESC]) as numeric(18,5)) as DESCUENTO, " & vbCrLf & _
                       " cast(sum(VD.CANTIDADVENTA * VD.PRECIOVENTABRUTO * (VD.[DESC] / 100)) as numeric(18,5)) as MONTODESCUENTO, " & vbCrLf & _
                       " isnull(max(CL.CODLISTA), 0) as CODLISTA, " & vbCrLf & _
                       " isnull(rtrim(max(TL.NUMLISTA)), '0') as NUMLISTA " & vbCrLf & _
                       " from VENTAS V " & vbCrLf & _
                       " inner join SUCURSAL S on V.CODSUCURSAL = S.CODSUCURSAL " & vbCrLf & _
                       " inner join VENTASDETALLE VD on V.CODVENTA = VD.CODVENTA " & vbCrLf & _
                       " inner join SUCURSAL SS on VD.CODSUCURSAL = SS.CODSUCURSAL " & vbCrLf & _
                       " inner join PRODUCTOS P on VD.CODPRODUCTO = P.CODPRODUCTO " & vbCrLf & _
                       " inner join IVA I on P.CODIVA = I.CODIVA " & vbCrLf & _
                       " inner join CLIENTES CL on V.CODCLIENTE = CL.CODCLIENTE " & vbCrLf & _
                       " inner join DIVISION D on CL.CODDIVISION = D.CODDIVISION " & vbCrLf & _
                       " inner join PEDIDO PE on V.CODPEDIDO = PE.CODPEDIDO " & vbCrLf & _
                       " inner join VENDEDOR VE on PE.CODVENDEDOR = VE.CODVENDEDOR " & vbCrLf & _
                       " left outer join CONDICIONPAGO CP on V.MODALIDADPAGO = CP.CODCONDICION " & vbCrLf & _
                       " left outer join TIPOLISTA TL on CL.CODLISTA = TL.CODLISTA " & vbCrLf & _
                       " where V.ESTADO = 1 and V.CODEMPRESA = " & codEmpresa & condicionFecha & condicionSucursal & vbCrLf & _
                       " and V.CODVENTA in(select VD1.CODVENTA from VENTASDETALLE VD1 inner join PRODUCTOS P1 " & vbCrLf & _
                       "               on VD1.CODPRODUCTO = P1.CODPRODUCTO where P1.CODPROVEEDOR " & vbCrLf & _
                       "               in(select CODPROVEEDOR from PROVEEDOR where NUMPROVEEDOR = '80009641-0')) " & vbCrLf & _
                       " /*and CL.OBSERVACION like 'NUMCUENTA= %'*/ /*and len(CL.CONDICIONVENTA) > 0*/ " & vbCrLf & _
                       " and CL.CODCLIENTE in(select V1.CODCLIENTE from VENTAS V1 inner join PEDIDO P1 on " & vbCrLf & _
                       "                      V1.CODPEDIDO = P1.CODPEDIDO where P1.CODVENDEDOR in(select VE2.CODVENDEDOR " & vbCrLf & _
                       "                      from VENDEDOR VE2 where VE2.CODESCALA in(select ET3.CODESCALA from ESCALATARJETAS ET3 " & vbCrLf & _
                       "                      where ET3.NUMESCALA = '1'))) " & vbCrLf & _
                       " AND  P.CODPROVEEDOR in (select CODPROVEEDOR from PROVEEDOR where NUMPROVEEDOR = '80009641-0')  " & vbCrLf & _
                       " group by V.CODVENTA, VD.CODPRODUCTO " & vbCrLf
                cmd1.Connection = sqlc1
                cmd1.CommandText = sql1
                ' CommandTimeout is in seconds, so 300000 lets the grouped query run for days
                ' before timing out.
                cmd1.CommandTimeout = 300000
                da1 = New SqlDataAdapter(cmd1)
                da1.Fill(dtDetalle)
                '------------------------------------------------------------------------------------------------------------
                If dtDetalle.Rows.Count > 0 Then

                    ' Blanked once per company row, before that row's product loop starts.
                    numFactura = "" : numCuenta = "" : numDivision = "" : numVendedor = ""
                    numAgencia = "" : numDeposito = "" : codMoneda = "" : fechaEntrega = ""
                    montoTotal = "" : montoIVA = "" : montoNetoIVA = "" : precioNeto = ""
                    numArticulo = "" : precioBruto = "" : codImpuesto = "" : porcentajeIva = "" : numCantidad = "" : montoTotalArticulo = "" : montoIVAArticulo = "" : montoNetoIVAArticulo = ""


                    For j As Integer = 0 To dtDetalle.Rows.Count - 1
                        ' The sale number keys both the header and the detail inserts, so all
                        ' product rows of one sale end up under a single ANULACION header.
                        numFactura = dtDetalle.Rows(j).Item("NUMVENTA")
                        ' CONDICIONVENTA is used as the account when it is non-empty; otherwise
                        ' NUMCLIENTE is used. Hyphens are stripped. A blank result becomes the
                        ' "NULL" sentinel, which AgregarParametro stores as DBNull.
                        numCuenta = dtDetalle.Rows(j).Item("NUMCUENTA") : numCuenta = numCuenta.Replace("-", "")
                        If numCuenta.Trim.Length = 0 Then numCuenta = "NULL"
                        numDivision = dtDetalle.Rows(j).Item("NUMDIVISION")
                        ' CODIGOAJ is the seller's PUNTOEXPEDISION cast to integer, or 0 when
                        ' missing. A positive value replaces NUMVENDEDOR as the exported seller
                        ' code.
                        If dtDetalle.Rows(j).Item("CODIGOAJ") > 0 Then
                            numVendedor = dtDetalle.Rows(j).Item("CODIGOAJ")
                        Else
                            numVendedor = dtDetalle.Rows(j).Item("NUMVENDEDOR")
                        End If

                        ' A seller code of "0" is sent as NULL. Example: CODIGOAJ 0 and
                        ' NUMVENDEDOR 0 give numVendedor = "NULL" and a DBNull CODVENDEDOR.
                        If numVendedor.Trim = "0" Then numVendedor = "NULL"
                        numAgencia = dtDetalle.Rows(j).Item("NUMAGENCIA")
                        numDeposito = numAgencia

                        ' Agency number 148 is exported as agency 10 with depot 5. Every other
                        ' agency is exported unchanged, with the depot equal to the agency.
                        Select Case numAgencia
                            Case "148"
                                numAgencia = "10" : numDeposito = "5"
                        End Select

                        codMoneda = dtDetalle.Rows(j).Item("CODMONEDA")
                        ' The date is converted to text with the client's current culture. The
                        ' header batch switches the session language to Spanish before inserting,
                        ' so SQL Server reads this text as day-first.
                        fechaEntrega = dtDetalle.Rows(j).Item("FECHAVENTA")
                        '-----------------------------------------------------------------------------------------------------------
                        montoTotal = dtDetalle.Rows(j).Item("TOTALVENTA") : montoTotal = montoTotal.Replace(".", "").Replace(",", ".")
                        montoIVA = dtDetalle.Rows(j).Item("TOTALIVA") : montoIVA = montoIVA.Replace(".", "").Replace(",", ".")
                        montoNetoIVA = dtDetalle.Rows(j).Item("TOTALNETOVENTA") : montoNetoIVA = montoNetoIVA.Replace(".", "").Replace(",", ".")
                        '-----------------------------------------------------------------------------------------------------------
                        numArticulo = dtDetalle.Rows(j).Item("CODIGOORIGINAL")
                        precioBruto = dtDetalle.Rows(j).Item("PRECIOBRUTO") : precioBruto = precioBruto.Replace(".", "").Replace(",", ".")
                        ' NUMIVA is exported as CODREGIMEN and IVA as PORCENTAJEIVA in the detail
                        ' row.
                        codImpuesto = dtDetalle.Rows(j).Item("NUMIVA")
                        porcentajeIva = dtDetalle.Rows(j).Item("IVA") : porcentajeIva = porcentajeIva.Replace(".", "").Replace(",", ".")
                        '-----------------------------------------------------------------------------------------------------------
                        numCantidad = dtDetalle.Rows(j).Item("CANTIDADVENTA") : numCantidad = numCantidad.Replace(".", "").Replace(",", ".")
                        ' The query computes MONTOTOTAL = quantity × gross price, MONTONETOIVA =
                        ' that total / COHEFICIENTE, and MONTOIVA = their difference. Example: 2
                        ' units at 110 with coefficient 1.1 give 220, 200 and 20.
                        montoTotalArticulo = dtDetalle.Rows(j).Item("MONTOTOTAL") : montoTotalArticulo = montoTotalArticulo.Replace(".", "").Replace(",", ".")
                        montoIVAArticulo = dtDetalle.Rows(j).Item("MONTOIVA") : montoIVAArticulo = montoIVAArticulo.Replace(".", "").Replace(",", ".")
                        montoNetoIVAArticulo = dtDetalle.Rows(j).Item("MONTONETOIVA") : montoNetoIVAArticulo = montoNetoIVAArticulo.Replace(".", "").Replace(",", ".")
                        ' Each product row has its own handler. A failing insert is written to an
                        ' error file and the loop moves on, so one bad row does not stop the
                        ' export and the function can still return True.
                        Try
                            ' Target rows are written only when the company code from dtCodigos is
                            ' 6.
                            If idEmpresaAJ = 6 Then
                                'G) Insertar cabecera de ANULACION -------------------------------------------------------------------------
                                sql2 = ""
                                ' Inserts the ANULACION header only when no row exists for this
                                ' company and invoice number. Later product rows of the same sale,
                                ' and repeated runs, leave it alone. MIGRADO is set to 'S'. The
                                ' batch sets the Spanish language so the date text is read
                                ' day-first, then sets English again at the end because the
                                ' setting stays on the sqlc2 session.
                                sql2 = " set language 'spanish' " & vbCrLf & _
                                       " declare @CODEMPRESA as smallint, @CODIGO as bigint " & vbCrLf & _
                                       " declare @CODEXISTE as numeric(18,0) " & vbCrLf & _
                                       " set @CODEMPRESA = " & idEmpresaAJ & " " & vbCrLf & _
                                       " set @CODIGO = @NUMFACTURA " & vbCrLf & _
                                       " select @CODEXISTE = isnull((select max(CODEMPRESA) from ANULACION " & vbCrLf & _
                                       " where CODEMPRESA = @CODEMPRESA and NROFACTURA = @CODIGO), 0) " & vbCrLf & _
                                       " if @CODEXISTE = 0 " & vbCrLf & _
                                       vbTab & "begin " & vbCrLf & _
                                       vbTab & vbTab & "insert into ANULACION (CODEMPRESA, NROFACTURA, NROCUENTA, " & vbCrLf & _
                                       "       CODVENDEDOR, CODDIVISION, CODAGENCIA, CODDEPOSITO, CODMONEDA, " & vbCrLf & _
                                       "       FECHAOPERACION, MIGRADO, MONTOTOTAL, MONTOIVA, MONTONETOIVA) " & vbCrLf & _
                                       " " & vbTab & vbTab & "values(@CODEMPRESA, @CODIGO, @NUMCUENTA, " & vbCrLf & _
                                       "       @NUMVENDEDOR, @NUMDIVISION, @NUMAGENCIA, @NUMDEPOSITO, @CODMONEDA, " & vbCrLf & _
                                       "       @FECHAENTREGA, 'S', @MONTOTOTAL, @MONTOIVA, @MONTONETOIVA) " & vbCrLf & _
                                       "   end " & vbCrLf & _
                                       " set language 'english' " & vbCrLf
                                cmd2.Connection = sqlc2
                                cmd2.CommandText = sql2
                                cmd2.CommandTimeout = 300000
                                ' cmd2 is reused for every batch, so its parameter list is emptied
                                ' first. Otherwise parameters from the previous batch would be
                                ' sent along with this one.
                                cmd2.Parameters.Clear()
                                AgregarParametro(cmd2, "@NUMFACTURA", numFactura)
                                AgregarParametro(cmd2, "@NUMCUENTA", numCuenta)
                                AgregarParametro(cmd2, "@NUMVENDEDOR", numVendedor)
                                AgregarParametro(cmd2, "@NUMDIVISION", numDivision)
                                AgregarParametro(cmd2, "@NUMAGENCIA", numAgencia)
                                AgregarParametro(cmd2, "@NUMDEPOSITO", numDeposito)
                                AgregarParametro(cmd2, "@CODMONEDA", codMoneda)
                                AgregarParametro(cmd2, "@FECHAENTREGA", fechaEntrega)
                                AgregarParametro(cmd2, "@MONTOTOTAL", montoTotal)
                                AgregarParametro(cmd2, "@MONTOIVA", montoIVA)
                                AgregarParametro(cmd2, "@MONTONETOIVA", montoNetoIVA)
                                cmd2.ExecuteNonQuery()

                                'I) Insertar detalle de ANULACION --------------------------------------------------------------------------
                                sql2 = ""
                                ' Inserts one DETALLEANULACION line keyed by company, invoice,
                                ' agency, depot and article. It is skipped if that key already
                                ' exists, so re-runs do not duplicate lines. The batch does not
                                ' change the session language, which stays as the previous batch
                                ' left it.
                                sql2 = " declare @CODEMPRESA as smallint, @NROFACTURA as bigint " & vbCrLf & _
                                       " declare @CODAGENCIA as smallint, @CODDEPOSITO as smallint " & vbCrLf & _
                                       " declare @NROARTICULO as int, @CODEXISTE as numeric(18,0) " & vbCrLf & _
                                       " set @CODEMPRESA = " & idEmpresaAJ & " " & vbCrLf & _
                                       " set @NROFACTURA = @NUMFACTURA " & vbCrLf & _
                                       " set @CODAGENCIA = @NUMAGENCIA " & vbCrLf & _
                                       " set @CODDEPOSITO = @NUMDEPOSITO " & vbCrLf & _
                                       " set @NROARTICULO = @NUMARTICULO " & vbCrLf & _
                                       " select @CODEXISTE = isnull((select max(CODEMPRESA) from DETALLEANULACION " & vbCrLf & _
                                       " where CODEMPRESA = @CODEMPRESA and NROFACTURA = @NROFACTURA " & vbCrLf & _
                                       " and CODAGENCIA = @CODAGENCIA and CODDEPOSITO = @CODDEPOSITO and NROARTICULO = @NROARTICULO), 0) " & vbCrLf & _
                                       " if @CODEXISTE = 0 " & vbCrLf & _
                                       vbTab & "begin " & vbCrLf & _
                                       vbTab & vbTab & "insert into DETALLEANULACION (CODEMPRESA, NROFACTURA, CODAGENCIA, " & vbCrLf & _
                                       "       CODDEPOSITO, NROARTICULO, PRECIO, CODREGIMEN, " & vbCrLf & _
                                       "       PORCENTAJEIVA, CANTIDAD, MONTOTOTAL, " & vbCrLf & _
                                       "       MONTOIVA, MONTONETOIVA) " & vbCrLf & _
                                       " " & vbTab & vbTab & "values(@CODEMPRESA, @NROFACTURA, @CODAGENCIA, " & vbCrLf & _
                                       "       @CODDEPOSITO, @NROARTICULO, @PRECIOBRUTO, @CODIMPUESTO, " & vbCrLf & _
                                       "       @PORCENTAJEIVA, @CANTIDAD, @MONTOTOTAL, " & vbCrLf & _
                                       "       @MONTOIVA, @MONTONETOIVA) " & vbCrLf & _
                                       "   end " & vbCrLf
                                cmd2.Connection = sqlc2
                                cmd2.CommandText = sql2
                                cmd2.CommandTimeout = 300000
                                cmd2.Parameters.Clear()
                                AgregarParametro(cmd2, "@NUMFACTURA", numFactura)
                                AgregarParametro(cmd2, "@NUMAGENCIA", numAgencia)
                                AgregarParametro(cmd2, "@NUMDEPOSITO", numDeposito)
                                AgregarParametro(cmd2, "@NUMARTICULO", numArticulo)
                                AgregarParametro(cmd2, "@PRECIOBRUTO", precioBruto)
                                AgregarParametro(cmd2, "@CODIMPUESTO", codImpuesto)
                                AgregarParametro(cmd2, "@PORCENTAJEIVA", porcentajeIva)
                                AgregarParametro(cmd2, "@CANTIDAD", numCantidad)
                                AgregarParametro(cmd2, "@MONTOTOTAL", montoTotalArticulo)
                                AgregarParametro(cmd2, "@MONTOIVA", montoIVAArticulo)
                                AgregarParametro(cmd2, "@MONTONETOIVA", montoNetoIVAArticulo)
                                cmd2.ExecuteNonQuery()

                                sql2 = ""
                                ' Rewrites the header totals as the sums of all detail lines
                                ' stored so far for this invoice, replacing the totals inserted
                                ' from TOTALVENTA. Example: after lines of 220 and 110, MONTOTOTAL
                                ' is 330. A sale with no stored lines gets 0.
                                sql2 = " set language 'spanish' " & vbCrLf & _
                                       " declare @CODEMPRESA as smallint, @CODIGO as bigint " & vbCrLf & _
                                       " set @CODEMPRESA = " & idEmpresaAJ & " " & vbCrLf & _
                                       " set @CODIGO = @NUMFACTURA " & vbCrLf & _
                                       vbTab & vbTab & "UPDATE ANULACION SET MONTOTOTAL = ISNULL((SELECT SUM(MONTOTOTAL) FROM DETALLEANULACION WHERE NROFACTURA = @CODIGO AND CODEMPRESA = @CODEMPRESA),0),  " & vbCrLf & _
                                       "       MONTOIVA =  ISNULL((SELECT SUM(MONTOIVA) FROM DETALLEANULACION WHERE NROFACTURA = @CODIGO AND CODEMPRESA = @CODEMPRESA),0) ," & vbCrLf & _
                                       "       MONTONETOIVA = ISNULL((SELECT SUM(MONTONETOIVA) FROM DETALLEANULACION WHERE NROFACTURA = @CODIGO AND CODEMPRESA = @CODEMPRESA),0) " & vbCrLf & _
                                       " " & vbTab & vbTab & "WHERE NROFACTURA = @CODIGO AND CODEMPRESA = @CODEMPRESA " & vbCrLf & _
                                       " set language 'english' " & vbCrLf
                                cmd2.Connection = sqlc2
                                cmd2.CommandText = sql2
                                cmd2.CommandTimeout = 300000
                                cmd2.Parameters.Clear()
                                ' Only the invoice number goes in as a parameter. The company code
                                ' is written into the batch text.
                                AgregarParametro(cmd2, "@NUMFACTURA", numFactura)
                                cmd2.ExecuteNonQuery()
                            End If


                            If idEmpresaAJ = 7 Then
                            End If

                        Catch ex As Exception
                            ' Logs the failure to a text file under Reg_Error in the application
                            ' folder. The file name holds the time to the minute plus the
                            ' company-row index i and the product-row index j. File.Create
                            ' replaces an existing file with the same name.
                            Dim s As New Funcion.Sistema
                            Dim res As String = s.AppPath(False)
                            Try
                                ' A path ending in "bin" loses its last four characters (separator
                                ' and "bin"), so the log goes under the parent folder. The Try has
                                ' no Catch, so an exception here leaves this handler and reaches
                                ' the outer Catch.
                                Dim valor As String = res.Substring(res.Length - 3, 3)
                                If valor = "bin" Then
                                    res = res.Substring(0, res.Length - 4)
                                End If
                            Finally
                            End Try

                            ' The Reg_Error folder must already exist. If File.Create fails, the
                            ' exception escapes to the outer Catch and the whole export ends with
                            ' False.
                            res = res & "\Reg_Error\ErrorInsercionTransaccionAnulacion_" & Now.ToString("yyyyMMdd_HHmm") & "_" & i.ToString & "_" & j.ToString & ".txt"
                            Dim fs As FileStream = File.Create(res)
                            ' The file records the keys of the row and the exception message. It
                            ' also records sql2, which is whichever batch text was last assigned
                            ' when the failure happened. GetBytes writes no byte-order mark, even
                            ' though the encoding is created with True.
                            Dim info As Byte() = New UTF8Encoding(True).GetBytes("ANULACION;" & vbCrLf & "codEmpresaAJ: " & idEmpresaAJ.ToString & ";" & vbCrLf & "Factura: " & numFactura.ToString & ";" & vbCrLf & "Agencia: " & numAgencia.ToString & ";" & vbCrLf & "Deposito: " & numDeposito.ToString & ";" & vbCrLf & "Articulo: " & numArticulo.ToString & ";" & vbCrLf & "Error: " & ex.Message & ";" & vbCrLf & "Sentencia: " & sql2.ToString)
                            fs.Write(info, 0, info.Length)
                            fs.Close()

                        End Try
                    Next j

                End If
            Next i

        Catch ex As Exception
            ' Anything that fails outside the per-row handler (the source query, the adapter, or
            ' writing an error file) shows the full exception and returns False. Rows already
            ' written to the target stay written.
            MsgBox(ex.ToString)
            Return False
        Finally
            ' Runs on every exit after the Try starts, including the Return False above, so both
            ' connections are always handed to Cerrar.
            ser1.Cerrar(sqlc1)
            ser2.Cerrar(sqlc2)
        End Try
        ' Also returned when some product rows failed; those failures appear only in the Reg_Error
        ' files.
        Return True
    End Function

    '#End Region

End Class
