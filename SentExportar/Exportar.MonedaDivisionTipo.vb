' Copies currency and exchange-rate rows, and family and category rows linked to the supplier
' named in the queries, from the database read through sqlc1 into the MONEDA/COTIZACION, DIVISION
' and TIPO tables written through sqlc2. Each of the three export functions loops over the
' company-branch rows in dtCodigos, refills the shared dtDatos table with a source query, then
' runs an insert-if-absent batch on cmd2 for each source row. Writes happen only when the branch
' row's CODEMPRESA is 6. A failure on one row is saved to a text file under Reg_Error and the loop
' goes on, while any other exception shows a message box and returns False. Both connections are
' closed in Finally either way, so every call goes through AbrirConexiones again before using
' them.
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Text
Imports System.IO
Imports Funcion
Imports BD


Partial Public Class Exportar

#Region "Moneda-Cotización"
    ''' <summary>
    ''' Returns False when dtCodigos is empty or when an exception reaches the outer Catch, and True
    ''' otherwise, even if some rows failed and were only logged to files.
    ''' </summary>
    Public Function Exportar_Moneda(ByVal codEmpresa As Long, ByVal dtCodigos As DataTable) As Boolean
        If dtCodigos.Rows.Count = 0 Then
            MsgBox("No existe código de Sucursal - Empresa")
            Return False
        End If

        ' Called before the Try, so the Finally below, which closes sqlc1 and sqlc2, runs only
        ' after this call has returned.
        AbrirConexiones()

        Try
            ' These hold the destination company and branch for the current dtCodigos row; the
            ' branch code is used only in the error log text.
            Dim codigoEmpresaAJ As Long
            Dim codigoSucursalAJ As Long

            For i = 0 To dtCodigos.Rows.Count - 1
                ' Fill appends to the shared table, so without this clear the rows read for an
                ' earlier branch would be exported again.
                dtDatos.Rows.Clear()
                dtDetalle.Rows.Clear()
                codigoEmpresaAJ = dtCodigos.Rows(i)("CODEMPRESA")
                codigoSucursalAJ = dtCodigos.Rows(i)("CODSUCURSAL")

                sql1 = ""
                ' The query depends only on codEmpresa, so every dtCodigos row reads the same
                ' source rows; the branch row only supplies the destination company code and the
                ' log values. Every COTIZACION row of a currency yields its own result row, so a
                ' currency with three rates appears three times. The 50-character cut matches the
                ' char(50) @DESCRIPCION below, and the smallint cast matches @DECIMALES.
                sql1 = " select M.CODMONEDA, " & vbCrLf & _
                       " substring(M.DESMONEDA, 1, 50) as DESMONEDA, " & vbCrLf & _
                       " cast(M.DECIMALES as smallint) as DECIMALES, " & vbCrLf & _
                       " FECHAMOVIMIENTO as FECHACAMBIO, " & vbCrLf & _
                       " FACTORVENTA as MONTOCAMBIO " & vbCrLf & _
                       " from MONEDA M inner join COTIZACION C on M.CODMONEDA = C.CODMONEDA " & vbCrLf & _
                       " where M.CODEMPRESA = " & codEmpresa & vbCrLf

                cmd1.Connection = sqlc1
                cmd1.CommandText = sql1
                ' SqlCommand.CommandTimeout is in seconds, so 300000 gives the command a very long
                ' time before it fails.
                cmd1.CommandTimeout = 300000
                da1 = New SqlClient.SqlDataAdapter(cmd1)
                da1.Fill(dtDatos)

                If dtDatos.Rows.Count > 0 Then
                    Dim CodMoneda As Long = 0
                    Dim DesMoneda As String = ""
                    Dim Decimales As Long = 0
                    Dim FechaCambio As Date
                    Dim MontoCambio As String = ""

                    ' The field reads come before the row-level Try, so a DBNull or value that
                    ' cannot be converted here (for example a null FECHAMOVIMIENTO into a Date) is
                    ' not logged per row but reaches the outer Catch and ends the whole export.
                    For j = 0 To dtDatos.Rows.Count - 1
                        CodMoneda = dtDatos.Rows(j)("CODMONEDA")
                        DesMoneda = dtDatos.Rows(j)("DESMONEDA").ToString()
                        Decimales = dtDatos.Rows(j)("DECIMALES")
                        FechaCambio = dtDatos.Rows(j)("FECHACAMBIO")
                        MontoCambio = dtDatos.Rows(j)("MONTOCAMBIO")
                        ' The rate is turned into text and then rewritten from dot-thousands and
                        ' comma-decimals into the form the SQL literal below needs, e.g. 1.234,56
                        ' becomes 1234,56 and then 1234.56.
                        MontoCambio = MontoCambio.Replace(".", "").Replace(",", ".")

                        ' Exceptions from either batch are caught here, so one failing currency or
                        ' rate is logged and the loop moves on to the next row.
                        Try
                            If codigoEmpresaAJ = 6 Then
                                sql2 = ""
                                ' Insert-if-absent: max(CODEMPRESA) returns NULL when no row
                                ' matches, and isnull turns that into 0. For company 6 and
                                ' currency 2, an existing (6, 2) gives 6, so nothing is written
                                ' and its stored description is left as it is; with no match the
                                ' row is inserted. Running the export twice therefore adds no
                                ' duplicates. A code outside the smallint range makes SQL Server
                                ' raise an error, which the row-level Catch logs.
                                sql2 = " declare @CODEMPRESA as smallint, @CODIGO as smallint " & vbCrLf & _
                                       " declare @DESCRIPCION as char(50), @CODEXISTE as numeric(18,0) " & vbCrLf & _
                                       " declare @DECIMALES as smallint " & vbCrLf & _
                                       " set @CODEMPRESA = " & codigoEmpresaAJ & " " & vbCrLf & _
                                       " set @CODIGO = " & CodMoneda & " " & vbCrLf & _
                                       " set @DESCRIPCION = @pDESCRIPCION " & vbCrLf & _
                                       " set @DECIMALES = " & Decimales & " " & vbCrLf & _
                                       " /* MONEDA */ " & vbCrLf & _
                                       " select @CODEXISTE = isnull((select max(CODEMPRESA) from MONEDA " & vbCrLf & _
                                       " where CODEMPRESA = @CODEMPRESA and CODMONEDA = @CODIGO), 0) " & vbCrLf & _
                                       " if @CODEXISTE = 0 " & vbCrLf & _
                                       "	begin " & vbCrLf & _
                                       "		insert into MONEDA (CODEMPRESA, CODMONEDA, DESCRIPCIONMONEDA, DECIMALES) " & vbCrLf & _
                                       " 		values(@CODEMPRESA, @CODIGO, @DESCRIPCION, @DECIMALES) " & vbCrLf & _
                                       "   end " & vbCrLf

                                cmd2.Connection = sqlc2
                                cmd2.CommandText = sql2
                                cmd2.CommandTimeout = 300000
                                ' The description is the only value bound as a parameter; clearing
                                ' before and after keeps the rate batch below, which reuses cmd2
                                ' with no parameters, from carrying a leftover @pDESCRIPCION.
                                cmd2.Parameters.Clear()
                                cmd2.Parameters.AddWithValue("@pDESCRIPCION", DesMoneda)
                                cmd2.ExecuteNonQuery()
                                cmd2.Parameters.Clear()

                                sql2 = ""
                                ' The date is inserted as text in the client's default Date
                                ' format. Setting the session language to Spanish makes SQL Server
                                ' read that literal in day-month-year order, and the last
                                ' statement switches the session back to English for later
                                ' commands on sqlc2. The existence check keys on company, currency
                                ' and date, so one rate per currency and day is kept, and a second
                                ' source row for the same day is skipped.
                                sql2 = " set language 'spanish' " & vbCrLf & _
                                       " declare @CODEMPRESA as smallint, @CODIGO as smallint " & vbCrLf & _
                                       " declare @CODEXISTE as numeric(18,0) " & vbCrLf & _
                                       " declare @FECHACAMBIO as date " & vbCrLf & _
                                       " set @CODEMPRESA = " & codigoEmpresaAJ & " " & vbCrLf & _
                                       " set @CODIGO = " & CodMoneda & " " & vbCrLf & _
                                       " set @FECHACAMBIO = '" & FechaCambio & "' " & vbCrLf & _
                                       " /* COTIZACIÓN */ " & vbCrLf & _
                                       " select @CODEXISTE = isnull((select max(CODEMPRESA) from COTIZACION " & vbCrLf & _
                                       " where CODEMPRESA = @CODEMPRESA and CODMONEDA = @CODIGO and FECHACAMBIO = @FECHACAMBIO), 0) " & vbCrLf & _
                                       " if @CODEXISTE = 0 " & vbCrLf & _
                                       "	begin " & vbCrLf & _
                                       "		insert into COTIZACION (CODEMPRESA, CODMONEDA, FECHACAMBIO, MONTOCAMBIO) " & vbCrLf & _
                                       " 		values(@CODEMPRESA, @CODIGO, @FECHACAMBIO, " & MontoCambio & ") " & vbCrLf & _
                                       "   end " & vbCrLf & _
                                       " set language 'english' " & vbCrLf

                                cmd2.Connection = sqlc2
                                cmd2.CommandText = sql2
                                cmd2.CommandTimeout = 300000
                                cmd2.ExecuteNonQuery()


                            End If
                            If codigoEmpresaAJ = 7 Then

                            End If

                       
                        Catch ex As Exception
                            ' Builds the log folder from the application path: a path ending in
                            ' "bin", e.g. C:\App\bin, loses its last four characters and becomes
                            ' C:\App.
                            Dim texto As New Sistema
                            Dim path As String = texto.AppPath(False)
                            Dim ultimocaracter As String
                            Dim path2 As String

                            ' This Try has no Catch, so if the path has fewer than three
                            ' characters Substring throws and the exception leaves the row handler
                            ' for the outer Catch, ending the export.
                            Try
                                ultimocaracter = path.Substring(path.Length - 3, 3)
                                If ultimocaracter = "bin" Then
                                    path2 = path.Substring(0, path.Length - 4)
                                    path = path2
                                End If

                            Finally

                            End Try

                            ' The date and time are zero-padded. The branch index i and row index
                            ' j keep rows failing in the same minute in separate files.
                            ' File.Create replaces an existing file with the same name.
                            path = path & "\Reg_Error\ErrorInsercionMoneda_" & Now.ToString("yyyyMMdd_HHmm") & "_" & i.ToString & "_" & j.ToString & ".txt"
                            ' An exception from File.Create, such as a missing Reg_Error folder,
                            ' is raised inside this Catch and so goes to the outer Catch, which
                            ' stops the export and returns False.
                            Dim fs As FileStream = File.Create(path)
                            ' GetBytes does not emit the byte-order mark, so the file holds only
                            ' the encoded text. Sentencia shows whichever statement was last
                            ' assigned to sql2, the MONEDA batch if the first command failed or
                            ' the COTIZACION batch if the second did.
                            Dim info As Byte() = New UTF8Encoding(True).GetBytes("MONEDA-COTIZACION;" & vbCrLf & _
                                                                                  "codEmpresaAJ: " & codigoEmpresaAJ.ToString & ";" & vbCrLf & _
                                                                                  "Codigo: " & CodMoneda.ToString & ";" & vbCrLf & _
                                                                                  "Moneda: " & DesMoneda.Trim & ";" & vbCrLf & _
                                                                                  "Empresa: " & codigoEmpresaAJ.ToString & ";" & vbCrLf & _
                                                                                  "Sucursal: " & codigoSucursalAJ.ToString & ";" & vbCrLf & _
                                                                                  "Fecha: " & FechaCambio.ToString & ";" & vbCrLf & _
                                                                                  "Error: " & ex.Message & ";" & vbCrLf & _
                                                                                  "Sentencia: " & sql2.ToString)
                            fs.Write(info, 0, info.Length)
                            fs.Close()
                        End Try
                    Next
                End If
            Next

        Catch ex As Exception
            ' Any exception outside the row-level handler ends every remaining branch and row,
            ' since the loops sit inside this Try.
            MsgBox(ex.ToString)
            Return False
        Finally
            ' Both connections are closed whether the export succeeded or failed.
            ser1.Cerrar(sqlc1)
            ser2.Cerrar(sqlc2)
        End Try

        Return True
    End Function

#End Region

#Region "Division-Tipo-Adicionales"
    ''' <summary>
    ''' Same flow as Exportar_Moneda, but each source family becomes a DIVISION row; returns False
    ''' only for an empty dtCodigos or an exception outside the row handler.
    ''' </summary>
    Public Function Exportar_Division(ByVal codEmpresa As Long, ByVal dtCodigos As DataTable) As Boolean
        If dtCodigos.Rows.Count = 0 Then
            MsgBox("No existe código de Sucursal - Empresa")
            Return False
        End If

        AbrirConexiones()

        Try
            Dim codigoEmpresaAJ As Long
            Dim codigoSucursalAJ As Long

            For i = 0 To dtCodigos.Rows.Count - 1
                ' Clearing keeps rows from the previous branch out of this Fill, which appends to
                ' the shared table.
                dtDatos.Rows.Clear()
                codigoEmpresaAJ = dtCodigos.Rows(i)("CODEMPRESA")
                codigoSucursalAJ = dtCodigos.Rows(i)("CODSUCURSAL")

                sql1 = ""
                ' The family's NUMFAMILIA, not its CODFAMILIA, becomes the destination division
                ' code; the integer cast allows values that the smallint @CODIGO below cannot
                ' hold, and such a row fails in SQL Server and is logged.
                sql1 = " select CODFAMILIA, " & vbCrLf & _
                       " cast(NUMFAMILIA as integer) as NUMFAMILIA, " & vbCrLf & _
                       " substring(DESFAMILIA, 1, 50) as DESFAMILIA " & vbCrLf & _
                       " from FAMILIA where CODEMPRESA = " & codEmpresa & vbCrLf & _
                       " and CODFAMILIA in(select CODFAMILIA from PRODUCTOS where CODPROVEEDOR " & vbCrLf & _
                       " in(select CODPROVEEDOR from PROVEEDOR where NUMPROVEEDOR = '80009641-0')) " & vbCrLf ' solo para este proveedor
                cmd1.Connection = sqlc1
                cmd1.CommandText = sql1
                cmd1.CommandTimeout = 300000
                da1 = New SqlClient.SqlDataAdapter(cmd1)
                da1.Fill(dtDatos)

                If dtDatos.Rows.Count > 0 Then
                    Dim CodDivision As Long = 0
                    Dim DesDivision As String = ""

                    For j = 0 To dtDatos.Rows.Count - 1
                        ' As in the currency export, these reads sit outside the row-level Try, so
                        ' a null NUMFAMILIA is not logged per row but ends the export through the
                        ' outer Catch.
                        CodDivision = dtDatos.Rows(j)("NUMFAMILIA")
                        DesDivision = dtDatos.Rows(j)("DESFAMILIA").ToString()

                        Try
                            If codigoEmpresaAJ = 6 Then
                                sql2 = ""
                                ' Inserts the division only when no (company, code) pair exists
                                ' yet; an existing row keeps its old description, so a renamed
                                ' family is not updated by a rerun.
                                sql2 = " declare @CODEMPRESA as smallint, @CODIGO as smallint " & vbCrLf & _
                                       " declare @DESCRIPCION as char(50), @CODEXISTE as numeric(18,0) " & vbCrLf & _
                                       " set @CODEMPRESA = " & codigoEmpresaAJ & " " & vbCrLf & _
                                       " set @CODIGO = " & CodDivision & " " & vbCrLf & _
                                       " set @DESCRIPCION = @pDESCRIPCION " & vbCrLf & _
                                       " select @CODEXISTE = isnull((select max(CODEMPRESA) from DIVISION " & vbCrLf & _
                                       " where CODEMPRESA = @CODEMPRESA and CODDIVISION = @CODIGO), 0) " & vbCrLf & _
                                       " if @CODEXISTE = 0 " & vbCrLf & _
                                       "	begin " & vbCrLf & _
                                       "		insert into DIVISION (CODEMPRESA, CODDIVISION, DESCRIPCIONDIVISION) " & vbCrLf & _
                                       " 		values(@CODEMPRESA, @CODIGO, @DESCRIPCION) " & vbCrLf & _
                                       "   end " & vbCrLf

                                cmd2.Connection = sqlc2
                                cmd2.CommandText = sql2
                                cmd2.CommandTimeout = 300000
                                ' Only the description is bound as a parameter; the company and
                                ' code are written into the batch text.
                                cmd2.Parameters.Clear()
                                cmd2.Parameters.AddWithValue("@pDESCRIPCION", DesDivision)
                                cmd2.ExecuteNonQuery()
                                cmd2.Parameters.Clear()


                            End If
                            If codigoEmpresaAJ = 7 Then

                            End If


                        Catch ex As Exception
                            ' Log files go under the application folder, with a trailing "bin"
                            ' folder stripped as in the currency export.
                            Dim texto As New Sistema
                            Dim path As String = texto.AppPath(False)
                            Dim ultimocaracter As String
                            Dim path2 As String

                            Try
                                ultimocaracter = path.Substring(path.Length - 3, 3)
                                If ultimocaracter = "bin" Then
                                    path2 = path.Substring(0, path.Length - 4)
                                    path = path2
                                End If

                            Finally

                            End Try

                            ' Same naming scheme as the currency log with a division prefix; the
                            ' branch index i and the row index j keep two failures in the same
                            ' minute in separate files.
                            path = path & "\Reg_Error\ErrorInsercionDivision_" & Now.ToString("yyyyMMdd_HHmm") & "_" & i.ToString & "_" & j.ToString & ".txt"
                            Dim fs As FileStream = File.Create(path)
                            ' The record header "DIVISION" has no trailing semicolon, unlike the
                            ' field lines after it.
                            Dim info As Byte() = New UTF8Encoding(True).GetBytes("DIVISION" & vbCrLf & _
                                                                                  "codEmpresaAJ: " & codigoEmpresaAJ.ToString & ";" & vbCrLf & _
                                                                                  "Codigo: " & CodDivision.ToString & ";" & vbCrLf & _
                                                                                  "Familia: " & DesDivision.Trim & ";" & vbCrLf & _
                                                                                  "Error: " & ex.Message & ";" & vbCrLf & _
                                                                                  "Sentencia: " & sql2.ToString)
                            fs.Write(info, 0, info.Length)
                            fs.Close()
                        End Try
                    Next
                End If
            Next

        Catch ex As Exception
            ' Reached for failures outside the row handler, including errors from writing the log
            ' file itself.
            MsgBox(ex.ToString)
            Return False
        Finally
            ser1.Cerrar(sqlc1)
            ser2.Cerrar(sqlc2)
        End Try

        ' True means the loops finished, not that every division was inserted; per-row failures
        ' show up only as files in Reg_Error.
        Return True
    End Function

    ''' <summary>
    ''' Same flow as Exportar_Division, mapping each source category to a TIPO row for destination
    ''' company 6.
    ''' </summary>
    Public Function Exportar_Tipo(ByVal codEmpresa As Long, ByVal dtCodigos As DataTable) As Boolean
        If dtCodigos.Rows.Count = 0 Then
            MsgBox("No existe código de Sucursal - Empresa")
            Return False
        End If

        AbrirConexiones()

        Try
            Dim codigoEmpresaAJ As Long
            Dim codigoSucursalAJ As Long

            For i = 0 To dtCodigos.Rows.Count - 1
                dtDatos.Rows.Clear()
                codigoEmpresaAJ = dtCodigos.Rows(i)("CODEMPRESA")
                codigoSucursalAJ = dtCodigos.Rows(i)("CODSUCURSAL")

                sql1 = ""
                ' Descriptions are cut to 30 characters here although @DESCRIPCION is char(50), so
                ' SQL Server pads the shorter value with spaces to 50.
                sql1 = " select CODRUBRO, " & vbCrLf & _
                       " cast(NUMRUBRO as integer) as NUMRUBRO, " & vbCrLf & _
                       " substring(DESRUBRO, 1, 30) as DESRUBRO " & vbCrLf & _
                       " from RUBRO where CODEMPRESA = " & codEmpresa & vbCrLf & _
                       " and CODRUBRO in(select CODRUBRO from PRODUCTOS where CODPROVEEDOR " & vbCrLf & _
                       " in(select CODPROVEEDOR from PROVEEDOR where NUMPROVEEDOR = '80009641-0')) " & vbCrLf ' solo para este proveedor
                cmd1.Connection = sqlc1
                cmd1.CommandText = sql1
                cmd1.CommandTimeout = 300000
                da1 = New SqlClient.SqlDataAdapter(cmd1)
                da1.Fill(dtDatos)

                If dtDatos.Rows.Count > 0 Then
                    Dim CodTipo As Long = 0
                    Dim DesTipo As String = ""

                    For j = 0 To dtDatos.Rows.Count - 1
                        ' NUMRUBRO becomes the destination type code; a value above the smallint
                        ' range of @CODIGO raises an error in SQL Server that the row-level Catch
                        ' logs.
                        CodTipo = dtDatos.Rows(j)("NUMRUBRO")
                        DesTipo = dtDatos.Rows(j)("DESRUBRO").ToString()

                        Try
                            If codigoEmpresaAJ = 6 Then
                                sql2 = ""
                                ' Insert-if-absent on (CODEMPRESA, CODTIPO): isnull turns the NULL
                                ' from max into 0 when nothing matches, and only then is the row
                                ' inserted.
                                sql2 = " declare @CODEMPRESA as smallint, @CODIGO as smallint " & vbCrLf & _
                                       " declare @DESCRIPCION as char(50), @CODEXISTE as numeric(18,0) " & vbCrLf & _
                                       " set @CODEMPRESA = " & codigoEmpresaAJ & " " & vbCrLf & _
                                       " set @CODIGO = " & CodTipo & " " & vbCrLf & _
                                       " set @DESCRIPCION = @pDESCRIPCION " & vbCrLf & _
                                       " select @CODEXISTE = isnull((select max(CODEMPRESA) from TIPO " & vbCrLf & _
                                       " where CODEMPRESA = @CODEMPRESA and CODTIPO = @CODIGO), 0) " & vbCrLf & _
                                       " if @CODEXISTE = 0 " & vbCrLf & _
                                       "	begin " & vbCrLf & _
                                       "		insert into TIPO (CODEMPRESA, CODTIPO, DESCRIPCIONTIPO) " & vbCrLf & _
                                       " 		values(@CODEMPRESA, @CODIGO, @DESCRIPCION) " & vbCrLf & _
                                       "   end " & vbCrLf

                                cmd2.Connection = sqlc2
                                cmd2.CommandText = sql2
                                cmd2.CommandTimeout = 300000
                                cmd2.Parameters.Clear()
                                cmd2.Parameters.AddWithValue("@pDESCRIPCION", DesTipo)
                                cmd2.ExecuteNonQuery()
                                cmd2.Parameters.Clear()


                            End If
                            If codigoEmpresaAJ = 7 Then

                            End If


                        Catch ex As Exception
                            Dim texto As New Sistema
                            Dim path As String = texto.AppPath(False)
                            Dim ultimocaracter As String
                            Dim path2 As String

                            Try
                                ultimocaracter = path.Substring(path.Length - 3, 3)
                                If ultimocaracter = "bin" Then
                                    path2 = path.Substring(0, path.Length - 4)
                                    path = path2
                                End If

                            Finally

                            End Try

                            ' The type export uses its own file prefix, so its logs stay apart
                            ' from those of the currency and division exports written in the same
                            ' minute.
                            path = path & "\Reg_Error\ErrorInsercionTipo_" & Now.ToString("yyyyMMdd_HHmm") & "_" & i.ToString & "_" & j.ToString & ".txt"
                            Dim fs As FileStream = File.Create(path)
                            ' Sentencia holds the TIPO batch text, whose @pDESCRIPCION is shown
                            ' only by name; the actual description appears on the Rubro line.
                            Dim info As Byte() = New UTF8Encoding(True).GetBytes("TIPO" & vbCrLf & _
                                                                                  "codEmpresaAJ: " & codigoEmpresaAJ.ToString & ";" & vbCrLf & _
                                                                                  "Codigo: " & CodTipo.ToString & ";" & vbCrLf & _
                                                                                  "Rubro: " & DesTipo.Trim & ";" & vbCrLf & _
                                                                                  "Error: " & ex.Message & ";" & vbCrLf & _
                                                                                  "Sentencia: " & sql2.ToString)
                            fs.Write(info, 0, info.Length)
                            fs.Close()
                        End Try
                    Next
                End If
            Next

        Catch ex As Exception
            MsgBox(ex.ToString)
            Return False
        Finally
            ser1.Cerrar(sqlc1)
            ser2.Cerrar(sqlc2)
        End Try

        ' Reached after every branch row has been processed; failed rows are reported only through
        ' the Reg_Error files.
        Return True
    End Function

#End Region
End Class
