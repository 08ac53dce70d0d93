' Copies customer accounts and their weekly visit routes from a source database (sqlc1 and cmd1)
' into the CUENTA and CUENTARUTA tables on a second connection (sqlc2 and cmd2), one company and
' branch pair at a time. Both functions follow the same path. They open both connections through
' AbrirConexiones and walk the rows of dtCodigos. For each row they refill the shared dtDatos
' table from a source query, then run an insert-or-update batch for each result row. Writes happen
' only when a row's CODEMPRESA is 6; other pairs still run the source query but write nothing. A
' failure on one account is written to a text file and the loop goes on, while any other exception
' shows a message box and returns False.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Partial Public Class Exportar

    ''' <summary>
    ''' Writes one CUENTA row per customer, keyed by CODEMPRESA and NROCUENTA. It returns False when
    ''' dtCodigos is empty or when the outer handler catches an exception. Otherwise it returns
    ''' True, even if some rows failed and were logged to files.
    ''' </summary>
    Function Exportar_Cuenta(ByVal codEmpresa As Long, ByVal dtCodigos As DataTable) As Boolean
        ' The check comes before AbrirConexiones, so this early return has no connections to
        ' close.
        If dtCodigos.Rows.Count = 0 Then
            MsgBox("No existe código de Sucursal - Empresa")
            Return False
        End If
        AbrirConexiones()
        Try
            For irow As Integer = 0 To dtCodigos.Rows.Count - 1
                ' dtDatos is shared by both functions. Fill appends rows, so without this clear
                ' the rows of the previous branch would be written again.
                dtDatos.Rows.Clear()

                ' codAJ becomes @CODEMPRESA in the target and gates the writes, while the
                ' codEmpresa argument only filters the source query.
                Dim codAJ = CLng(dtCodigos.Rows(irow)("CODEMPRESA"))
                Dim codSucursal = CLng(dtCodigos.Rows(irow)("CODSUCURSAL"))

                sql1 = ""
                ' The PEDIDO join gives one row per order, so grouping by CODCLIENTE with max()
                ' folds them into one row per customer. NUMCUENTA is CONDICIONVENTA when it has
                ' any length; when it is empty or null, NUMCLIENTE is used instead. Customers with
                ' no order at this branch, or with no match in any other joined table, are left
                ' out. The name is cut to 100 characters, the address to 50, and the phone and RUC
                ' to 15; a null RUC becomes 'S/R'.
                sql1 = " select C.CODCLIENTE,     " &
                "max(rtrim(C.NUMCLIENTE)) as NUMCLIENTE,           " &
                "case when len(max(C.CONDICIONVENTA)) > 0 then max(C.CONDICIONVENTA)            " &
                "else max(C.NUMCLIENTE) end as NUMCUENTA,            " &
                "substring(rtrim(isnull(max(C.NOMBRE), '')) + ' ' + rtrim(isnull(max(C.APELLIDO), '')), 1, 100) as DESCLIENTE,   " &
                "substring(rtrim(max(C.DIRECCION)), 1, 50) as DIRECCION,            " &
                "isnull(max(V.CODVENDEDOR), 0) as CODVENDEDOR,            " &
                "cast(max(V.NUMVENDEDOR) as integer) as NUMVENDEDOR,    " &
                "ISNULL(CAST(RTRIM(max(V.PUNTOEXPEDISION)) AS INTEGER),0) AS CODIGOAJ,     " &
                "isnull(max(C.CODZONA), 1) as CODZONA,            " &
                "cast(max(Z.NUMZONA) as integer) as NUMZONA,            " &
                "isnull(max(C.CODRAMO), 1) as CODRAMO,            " &
                "cast(max(R.NUMRAMO) as integer) as NUMRAMO,            " &
                "isnull(max(C.CODCANALVENTA), 1) as CODCANAL,            " &
                "cast(max(CV.NUMCANALVENTA) as integer) as NUMCANAL,     " &
                "substring(max(C.TELEFONO), 1, 15) as TELEFONO,            " &
                "isnull(substring(max(C.RUC), 1, 15), 'S/R') as RUC,            " &
                "isnull(max(C.CODLISTA), 1) as CODLISTA,            " &
                "cast(max(TL.NUMLISTA) as integer) as NUMLISTA,            " &
                "isnull(cast(max(C.LIMCREDITO) as numeric(18,5)), 0) as LIMITECREDITO            " &
                "from CLIENTES C         " &
                "inner join PEDIDO pe on pe.codcliente = c.CODCLIENTE         " &
                "inner join VENDEDOR V on v.CODVENDEDOR = pe.CODVENDEDOR            " &
                "inner join ZONA Z on C.CODZONA = Z.CODZONA            " &
                "inner join RAMO R on C.CODRAMO = R.CODRAMO            " &
                "inner join CANALVENTA CV on C.CODCANALVENTA = CV.CODCANALVENTA            " &
                "inner join TIPOLISTA TL on C.CODLISTA = TL.CODLISTA            " &
                "where C.CODEMPRESA = " & codEmpresa &
                " and pe.codsucursal = " & codSucursal &
                "   and V.CODESCALA in(select CODESCALA from ESCALATARJETAS where NUMESCALA = '1')  " &
                "  group by c.CODCLIENTE   "

                cmd1.Connection = sqlc1
                cmd1.CommandText = sql1
                ' CommandTimeout is in seconds, so 300000 is about 83 hours.
                cmd1.CommandTimeout = 300000
                da1 = New SqlDataAdapter(cmd1)
                da1.Fill(dtDatos)

                If dtDatos.Rows.Count > 0 Then
                    ' These variables live outside the row loop so the error log in the catch
                    ' block can show the values of the row that failed.
                    Dim numCuenta = ""
                    Dim desCliente = ""
                    Dim direccion = ""
                    Dim codVendedor = 0L
                    Dim codZona = 0L
                    Dim codRamo = 0L
                    Dim codCanal = 0L
                    Dim telefono = ""
                    Dim ruc = ""
                    Dim codLista = 0L
                    Dim limiteCredito = "0"
                    For j As Integer = 0 To dtDatos.Rows.Count - 1
                        ' These reads sit outside the per-row Try. A value that cannot be
                        ' converted, such as a DBNull in a column the query does not wrap in
                        ' isnull, reaches the outer handler and ends the whole export with False.
                        numCuenta = dtDatos.Rows(j)("NUMCUENTA")
                        ' Hyphens are dropped, so '80012345-6' becomes '800123456'. The batch then
                        ' assigns this text to the int variable @CODIGO.
                        numCuenta = numCuenta.Replace("-", "")
                        desCliente = dtDatos.Rows(j)("DESCLIENTE")
                        direccion = dtDatos.Rows(j)("DIRECCION")
                        ' CODIGOAJ comes from the seller's PUNTOEXPEDISION and is 0 when that is
                        ' null. For example, 12 is written as the seller code, while 0 falls back
                        ' to NUMVENDEDOR.
                        If dtDatos.Rows(j)("CODIGOAJ") > 0 Then
                            codVendedor = dtDatos.Rows(j)("CODIGOAJ")
                        Else
                            codVendedor = dtDatos.Rows(j)("NUMVENDEDOR")
                        End If
                        codZona = dtDatos.Rows(j)("NUMZONA")
                        codRamo = dtDatos.Rows(j)("NUMRAMO")
                        codCanal = dtDatos.Rows(j)("NUMCANAL")
                        telefono = dtDatos.Rows(j)("TELEFONO")
                        ruc = dtDatos.Rows(j)("RUC")
                        codLista = dtDatos.Rows(j)("NUMLISTA")
                        limiteCredito = dtDatos.Rows(j)("LIMITECREDITO")
                        ' The credit limit is placed into the SQL text as a literal. With a
                        ' comma-decimal culture, "1.500,00000" loses its thousands dot and becomes
                        ' "1500.00000".
                        limiteCredito = limiteCredito.Replace(".", "").Replace(",", ".")

                        Try
                            If codAJ = 6 Then
                                sql2 = ""
                                ' @CODEXISTE is max(CODEMPRESA) of a matching row, or 0 when none
                                ' exists. A new account is inserted with both balances at 0 and
                                ' ESTADO 'A'. An existing one has its fields updated and both
                                ' balances reset to 0, with ESTADO left as it is. Text values are
                                ' bound as parameters, while the numeric codes are joined into the
                                ' SQL text.
                                sql2 = " declare @CODEMPRESA as smallint, @CODIGO as int " & vbNewLine & _
                " declare @CODEXISTE as numeric(18,0) " & vbNewLine & _
                " set @CODEMPRESA = " & codAJ & " " & vbNewLine & _
                " set @CODIGO = @NUMCUENTA " & vbNewLine & _
                " select @CODEXISTE = isnull((select max(CODEMPRESA) from CUENTA " & vbNewLine & _
                " where CODEMPRESA = @CODEMPRESA and NROCUENTA = @CODIGO), 0) " & vbNewLine & _
                " if @CODEXISTE = 0 " & vbNewLine & _
                "	begin " & vbNewLine & _
                "		insert into CUENTA (CODEMPRESA, NROCUENTA, RAZONSOCIAL, DIRECCION, CODVENDEDOR, " & vbNewLine & _
                "       CODZONA, CODRAMO, CODCANAL, TELEFONO, RUC, NROLISTAPRECIO, " & vbNewLine & _
                "       LIMITECREDITO, SALDOGUARANIES, SALDODOLARES, ESTADO) " & vbNewLine & _
                " 		values(@CODEMPRESA, @CODIGO, @DESCLIENTE, @DIRECCION, " & codVendedor & ", " & vbNewLine & _
                "       " & codZona & ", " & codRamo & ", " & codCanal & ", @TELEFONO, @RUC, " & vbNewLine & _
                "       " & codLista & ", " & limiteCredito & ", 0, 0, 'A') " & vbNewLine & _
                "   end " & vbNewLine & _
                " else " & vbNewLine & _
                "   begin " & vbNewLine & _
                "       update CUENTA set RAZONSOCIAL = @DESCLIENTE, " & vbNewLine & _
                "       DIRECCION = @DIRECCION, " & vbNewLine & _
                "       CODVENDEDOR =  " & codVendedor & ", " & vbNewLine & _
                "       CODZONA =  " & codZona & ", " & vbNewLine & _
                "       CODRAMO =  " & codRamo & ", " & vbNewLine & _
                "       CODCANAL =  " & codCanal & ", " & vbNewLine & _
                "       TELEFONO = @TELEFONO, " & vbNewLine & _
                "       RUC = @RUC, " & vbNewLine & _
                "       NROLISTAPRECIO =  " & codLista & ", " & vbNewLine & _
                "       LIMITECREDITO =  " & limiteCredito & ", " & vbNewLine & _
                "       SALDOGUARANIES = 0, " & vbNewLine & _
                "       SALDODOLARES = 0 " & vbNewLine & _
                "       where CODEMPRESA = @CODEMPRESA and NROCUENTA = @CODIGO " & vbNewLine & _
                "   end " & vbNewLine

                                ' A blank account number skips the command, so that customer gets
                                ' no CUENTA row.
                                If numCuenta.Trim.Length > 0 Then
                                    cmd2.Connection = sqlc2
                                    cmd2.CommandText = sql2
                                    cmd2.CommandTimeout = 300000
                                    ' cmd2 is reused for every row and by both functions. Clearing
                                    ' first keeps the previous row's parameters from piling up
                                    ' under the same names.
                                    cmd2.Parameters.Clear()
                                    cmd2.Parameters.AddWithValue("@NUMCUENTA", numCuenta)
                                    cmd2.Parameters.AddWithValue("@DESCLIENTE", desCliente)
                                    cmd2.Parameters.AddWithValue("@DIRECCION", direccion)
                                    cmd2.Parameters.AddWithValue("@TELEFONO", telefono)
                                    cmd2.Parameters.AddWithValue("@RUC", ruc)
                                    cmd2.ExecuteNonQuery()
                                End If

                            End If
                            If numCuenta = 800835778 Then
                                numCuenta = 800835778
                            End If
                        Catch ex As Exception
                            ' The log path is the application path with a trailing "bin" folder
                            ' removed, so "C:\App\bin" becomes "C:\App". The inner Try has no
                            ' Catch, so a path shorter than three characters throws from Substring
                            ' and reaches the outer handler.
                            Dim sistema As New Funcion.Sistema
                            Dim sPathError As String = sistema.AppPath(False)
                            Try
                                Dim sAux As String = sPathError.Substring(sPathError.Length - 3, 3)
                                If sAux = "bin" Then
                                    sPathError = sPathError.Substring(0, sPathError.Length - 4)
                                End If
                            Finally
                            End Try
                            ' The date and time are zero-padded, and the name carries the branch
                            ' index irow and the row index j, so failures of one minute keep their
                            ' own files. The Reg_Error folder must exist, or the exception reaches
                            ' the outer handler.
                            sPathError = sPathError & "\Reg_Error\ErrorInsercionCuenta_" & Now.ToString("yyyyMMdd_HHmm") & "_" & irow.ToString & "_" & j.ToString & ".txt"
                            ' File.Create replaces any file that already has this name.
                            Dim stream1 As FileStream = System.IO.File.Create(sPathError)
                            ' GetBytes does not add the byte-order mark that the True flag
                            ' enables, so the file is written without one.
                            Dim temp As New System.Text.UTF8Encoding(True)
                            ' The log holds the key fields of the customer, the exception message
                            ' and the full batch text that was last built in sql2.
                            Dim bytText As Byte() = temp.GetBytes("CUENTA;" & vbNewLine & "codEmpresaAJ: " & codAJ.ToString & ";" & vbNewLine & "Nro Cuenta: " & numCuenta.ToString & ";" & vbNewLine & "Razon Social: " & desCliente.ToString & ";" & vbNewLine & "RUC: " & ruc.ToString & ";" & vbNewLine & vbNewLine & "Error: " & ex.Message & ";" & vbNewLine & "Sentencia: " & sql2.ToString)
                            stream1.Write(bytText, 0, bytText.Length)
                            stream1.Close()
                        End Try
                    Next
                End If

            Next
        Catch ex As Exception
            ' Any exception that escapes the per-row handler ends all remaining branches and
            ' returns False.
            MsgBox(ex.ToString)
            Return False
        Finally
            ' Cerrar runs on both connections after either return inside the Try or Catch.
            ser1.Cerrar(sqlc1)
            ser2.Cerrar(sqlc2)
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Writes visit days to CUENTARUTA, keyed by company, account and day, with NROORDEN taken from
    ''' the route sequence. Its checks, return values and error handling match those of
    ''' Exportar_Cuenta.
    ''' </summary>
    Function Exportar_CuentaRuta(ByVal codEmpresa As Long, ByVal dtCodigos As DataTable) As Boolean
        If dtCodigos.Rows.Count = 0 Then
            MsgBox("No existe código de Sucursal - Empresa")
            Return False
        End If
        AbrirConexiones()
        Try
            For irow As Integer = 0 To dtCodigos.Rows.Count - 1
                dtDatos.Rows.Clear()

                Dim codAJ = CLng(dtCodigos.Rows(irow)("CODEMPRESA"))
                Dim codSucursal = CLng(dtCodigos.Rows(irow)("CODSUCURSAL"))


                sql1 = ""
                ' There is no grouping here, so a customer assigned to two sellers in
                ' CLIENTEVENDEDOR yields two rows. The second row then overwrites NROORDEN for any
                ' day both rows share. A customer is kept only if it has sales on an order at this
                ' branch taken by a seller whose scale has NUMESCALA '1'.
                sql1 = " select C.CODCLIENTE, " & vbNewLine &
                " /*C.CONDICIONVENTA as NUMCUENTA,*/ " & vbNewLine &
                " case when len(C.CONDICIONVENTA) > 0 then C.CONDICIONVENTA " & vbNewLine &
                " else C.NUMCLIENTE end as NUMCUENTA, " & vbNewLine &
                " isnull(C.CODVENDEDOR, 1) as CODVENDEDOR, " & vbNewLine &
                " cast(V.NUMVENDEDOR as integer) as NUMVENDEDOR, " & vbNewLine &
                " cast(CV.SECUENCIA as integer) as SECUENCIA, " & vbNewLine &
                " rtrim(CV.FRECUENCIA) as DIA " & vbNewLine &
                " from CLIENTEVENDEDOR CV " & vbNewLine &
                " inner join CLIENTES C on CV.CODCLIENTE = C.CODCLIENTE " & vbNewLine &
                " inner join VENDEDOR V on CV.CODVENDEDOR = V.CODVENDEDOR " & vbNewLine &
                " where CV.CODEMPRESA = " & codEmpresa &
                vbNewLine & " and V.CODESCALA in(select CODESCALA from ESCALATARJETAS where NUMESCALA = '1') " & vbNewLine &
                " and C.CODCLIENTE in(select V1.CODCLIENTE from VENTAS V1 inner join PEDIDO P1 on " & vbNewLine &
                " V1.CODPEDIDO = P1.CODPEDIDO where p1.codsucursal = " & codSucursal & "  and " &
                " P1.CODVENDEDOR in(select VE2.CODVENDEDOR " & vbNewLine &
                " from VENDEDOR VE2 where VE2.CODESCALA in(select ET3.CODESCALA from ESCALATARJETAS ET3 " & vbNewLine &
                " where ET3.NUMESCALA = '1'))) " & vbNewLine

                cmd1.Connection = sqlc1
                cmd1.CommandText = sql1
                cmd1.CommandTimeout = 300000
                da1 = New SqlDataAdapter(cmd1)
                ' Fill appends to the dtDatos rows cleared at the start of this branch.
                da1.Fill(dtDatos)

                If dtDatos.Rows.Count > 0 Then
                    Dim numCuenta = ""
                    Dim numVendedor = ""
                    Dim nroOrden = ""
                    Dim dia = ""
                    Dim diaVisita = 0
                    For j As Integer = 0 To dtDatos.Rows.Count - 1
                        ' As in Exportar_Cuenta, a null NUMCUENTA, NUMVENDEDOR, SECUENCIA or DIA
                        ' fails to convert here and ends the export through the outer handler.
                        numCuenta = dtDatos.Rows(j)("NUMCUENTA")
                        numCuenta = numCuenta.Replace("-", "")
                        numVendedor = dtDatos.Rows(j)("NUMVENDEDOR")
                        nroOrden = dtDatos.Rows(j)("SECUENCIA")
                        dia = dtDatos.Rows(j)("DIA")
                        ' Each character of FRECUENCIA flags one day. With "0101000", positions 1
                        ' and 3 are not zero, so days 2 and 4 are written. A character that is not
                        ' a digit cannot be converted to diaVisita and reaches the outer handler.
                        For kDia As Integer = 0 To dia.Trim.Length - 1
                            diaVisita = dia.Substring(kDia, 1)
                            If diaVisita <> 0 Then
                                ' diaVisita is reused, changing from the flag value to the 1-based
                                ' day number that the batch stores.
                                diaVisita = kDia + 1
                                Try
                                    If codAJ = 6 Then
                                        sql2 = ""
                                        ' The existence check includes DIAVISITA, so each visit
                                        ' day of an account is its own row. An update changes only
                                        ' NROORDEN. nroOrden is joined into the SQL text, while
                                        ' only @NUMCUENTA is bound as a parameter.
                                        sql2 = " declare @CODEMPRESA as smallint, @CODIGO as int " & vbNewLine & _
                " declare @CODEXISTE as numeric(18,0), @DIAVISITA as smallint  " & vbNewLine & _
                " set @CODEMPRESA = " & codAJ & " " & vbNewLine & _
                " set @CODIGO = @NUMCUENTA " & vbNewLine & _
                " set @DIAVISITA = " & diaVisita & " " & vbNewLine & _
                " select @CODEXISTE = isnull((select max(CODEMPRESA) from CUENTARUTA " & vbNewLine & _
                " where CODEMPRESA = @CODEMPRESA and NROCUENTA = @CODIGO and DIAVISITA = @DIAVISITA), 0) " & vbNewLine & _
                " if @CODEXISTE = 0 " & vbNewLine & _
                "	begin " & vbNewLine & _
                "		insert into CUENTARUTA (CODEMPRESA, NROCUENTA, DIAVISITA, NROORDEN) " & vbNewLine & _
                " 		values(@CODEMPRESA, @CODIGO, @DIAVISITA, " & nroOrden & ") " & vbNewLine & _
                "   end " & vbNewLine & _
                " else " & vbNewLine & _
                "   begin " & vbNewLine & _
                "       update CUENTARUTA set NROORDEN = " & nroOrden & " where CODEMPRESA = @CODEMPRESA " & vbNewLine & _
                "       and NROCUENTA = @CODIGO and DIAVISITA = @DIAVISITA " & vbNewLine & _
                "   end " & vbNewLine

                                        ' A blank account number skips the command for every day
                                        ' of that row.
                                        If numCuenta.Trim.Length > 0 Then
                                            cmd2.Connection = sqlc2
                                            cmd2.CommandText = sql2
                                            cmd2.CommandTimeout = 300000
                                            cmd2.Parameters.Clear()
                                            cmd2.Parameters.AddWithValue("@NUMCUENTA", numCuenta)
                                            cmd2.ExecuteNonQuery()
                                        End If
                                    End If
                                Catch ex As Exception
                                    Dim sistema As New Funcion.Sistema
                                    Dim sPathError As String = sistema.AppPath(False)
                                    Try
                                        Dim sAux As String = sPathError.Substring(sPathError.Length - 3, 3)
                                        If sAux = "bin" Then
                                            sPathError = sPathError.Substring(0, sPathError.Length - 4)
                                        End If
                                    Finally
                                    End Try
                                    ' The name carries irow and j but not kDia. Failures on two
                                    ' days of the same row within one minute therefore use the
                                    ' same file name, and the later one replaces the earlier.
                                    sPathError = sPathError & "\Reg_Error\ErrorInsercionCuentaRuta_" & Now.ToString("yyyyMMdd_HHmm") & "_" & irow.ToString & "_" & j.ToString & ".txt"
                                    Dim stream1 As FileStream = System.IO.File.Create(sPathError)
                                    Dim temp As New System.Text.UTF8Encoding(True)
                                    Dim bytText As Byte() = temp.GetBytes("CUENTARUTA;" & vbNewLine & "codEmpresaAJ: " & codAJ.ToString & ";" & vbNewLine & "Nro Cuenta: " & numCuenta.ToString & ";" & vbNewLine & "Nro Orden: " & nroOrden.ToString & ";" & vbNewLine & "Dia: " & diaVisita.ToString & ";" & vbNewLine & "Error: " & ex.Message & ";" & vbNewLine & "Sentencia: " & sql2.ToString)

                                    stream1.Write(bytText, 0, bytText.Length)
                                    stream1.Close()
                                End Try
                            End If
                        Next
                    Next
                End If
            Next
        Catch ex As Exception
            ' As in Exportar_Cuenta, this ends all remaining branches and returns False.
            MsgBox(ex.ToString)
            Return False
        Finally
            ' Both connections are closed here, whether the Try finished or the Catch returned.
            ser1.Cerrar(sqlc1)
            ser2.Cerrar(sqlc2)
        End Try
        ' True means the loops finished. Rows that failed are recorded only in the files under
        ' Reg_Error.
        Return True
    End Function


End Class
