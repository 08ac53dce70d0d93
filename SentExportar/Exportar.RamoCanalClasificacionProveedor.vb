' Copies ramo, canal, clasificación and proveedor rows into per-company tables. Each Exportar_
' function reads the rows for codEmpresa over sqlc1 into the class-level dtDatos. Then, for every
' row of dtCodigos, it writes each read row over sqlc2 unless that company already has a row with
' the same code. All four functions reuse the class-level sql1, sql2, cmd1, cmd2 and da1, call
' AbrirConexiones before the first query, and pass both connections to Cerrar in a Finally block.
' Writes happen only for dtCodigos rows whose CODEMPRESA is 6; a failing insert is recorded in its
' own text file under Reg_Error and the loop goes on, while any other exception is shown in a
' message box and the function returns False.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text
Imports Funcion
Imports BD

Partial Public Class Exportar

    'insertamos ramo AJ
    Public Function Exportar_Ramo(ByVal codEmpresa As Long, ByVal dtCodigos As DataTable) As Boolean
        ' An empty dtCodigos is rejected before AbrirConexiones runs, so this early return leaves
        ' no connection to hand to Cerrar.
        If dtCodigos.Rows.Count = 0 Then
            MsgBox("No existe código de Sucursal - Empresa")
            Return False
        End If

        ' This call must come before the Try, because the Finally below passes sqlc1 and sqlc2 to
        ' Cerrar on every exit, including the Return False in the outer Catch.
        AbrirConexiones()

        Try
            For i As Integer = 0 To dtCodigos.Rows.Count - 1
                ' Fill appends to whatever dtDatos already holds, so clearing here keeps rows read
                ' for an earlier dtCodigos row from being inserted a second time. The query
                ' depends only on codEmpresa, so each pass reads the same ramo rows and writes
                ' them under a different CODEMPRESA.
                dtDatos.Rows.Clear()
                Dim codEmpresaEEDD As Long = dtCodigos.Rows(i)("CODEMPRESA")
                Dim codSucursal As Long = dtCodigos.Rows(i)("CODSUCURSAL")


                sql1 = ""
                ' Reads the ramos of codEmpresa that are used by at least one product whose
                ' supplier has the fixed NUMPROVEEDOR value. The description is cut to 30
                ' characters, and NUMRAMO is cast to integer so it can be read into a Long below.
                sql1 = " select CODRAMO, " & vbCrLf & _
                        " cast(NUMRAMO as integer) as NUMRAMO, " & vbCrLf & _
                        " substring(DESRAMO, 1, 30) as DESRAMO " & vbCrLf & _
                        " from RAMO where CODEMPRESA = " & codEmpresa & vbCrLf & _
                        " and CODRAMO in(select CODRAMO from PRODUCTOS where CODPROVEEDOR " & vbCrLf & _
                        " in(select CODPROVEEDOR from PROVEEDOR where NUMPROVEEDOR = '80009641-0')) " & vbCrLf
                cmd1.Connection = sqlc1
                cmd1.CommandText = sql1
                cmd1.CommandTimeout = 300000
                ' cmd1 keeps the connection and text just set, and a new adapter is built on it
                ' for each dtCodigos row.
                da1 = New SqlDataAdapter(cmd1)
                da1.Fill(dtDatos)
                If dtDatos.Rows.Count > 0 Then
                    Dim codRamo As Long = 0
                    Dim Desramo As String = ""
                    For j As Integer = 0 To dtDatos.Rows.Count - 1
                        ' NUMRAMO, not CODRAMO, becomes the code stored in RAMO. A null NUMRAMO
                        ' cannot be converted to Long, and because this happens outside the inner
                        ' Try, it reaches the outer Catch and stops the whole export with False.
                        codRamo = dtDatos.Rows(j)("NUMRAMO")
                        Desramo = dtDatos.Rows(j)("DESRAMO").ToString()

                        ' Only exceptions raised inside this block are logged per row. After
                        ' logging, the loop moves on to the next j, so one bad row does not stop
                        ' the others.
                        Try
                            If codEmpresaEEDD = 6 Then
                                sql2 = ""
                                ' The batch inserts only when no matching row exists.
                                ' max(CODEMPRESA) over rows with this company and code is null
                                ' when there are none, and isnull turns that into 0. For example,
                                ' with @CODEMPRESA = 6 and an existing row for code 12, @CODEXISTE
                                ' becomes 6 and nothing is inserted, so running the export twice
                                ' adds no duplicates.
                                sql2 = " declare @CODEXISTE as numeric(18,0) " & vbCrLf & _
                                        " select @CODEXISTE = isnull((select max(CODEMPRESA) from RAMO " & vbCrLf & _
                                        " where CODEMPRESA = @CODEMPRESA and CODRAMO = @CODIGO), 0) " & vbCrLf & _
                                        " if @CODEXISTE = 0 " & vbCrLf & _
                                        vbTab & "begin " & vbCrLf & _
                                        vbTab & vbTab & "insert into RAMO (CODEMPRESA, CODRAMO, DESCRIPCIONRAMO) " & vbCrLf & _
                                        " " & vbTab & vbTab & "values(@CODEMPRESA, @CODIGO, @DESCRIPCION) " & vbCrLf & _
                                        "   end " & vbCrLf
                                cmd2.Connection = sqlc2
                                cmd2.CommandText = sql2
                                cmd2.CommandTimeout = 300000
                                ' cmd2 is reused for every row, so without this the parameters of
                                ' the previous row would stay on the command next to the new ones.
                                cmd2.Parameters.Clear()
                                cmd2.Parameters.Add("@CODEMPRESA", SqlDbType.SmallInt).Value = codEmpresaEEDD
                                ' The code is sent as SmallInt, so it must lie between -32768 and
                                ' 32767. A larger NUMRAMO makes the execution throw, and the inner
                                ' Catch logs it.
                                cmd2.Parameters.Add("@CODIGO", SqlDbType.SmallInt).Value = codRamo
                                ' The Char parameter is sized 50, which always holds the
                                ' 30-character description produced by the select.
                                cmd2.Parameters.Add("@DESCRIPCION", SqlDbType.Char, 50).Value = Desramo
                                cmd2.ExecuteNonQuery()
                            End If
                            If codEmpresaEEDD = 7 Then

                            End If
                        Catch ex As Exception
                            ' The log folder is derived from the application path. When the path
                            ' ends in "bin", the last four characters (the separator and "bin")
                            ' are dropped, so "C:\App\bin" becomes "C:\App" and logs go to
                            ' "C:\App\Reg_Error".
                            Dim sistemaApp As New Sistema
                            Dim MiPath = sistemaApp.AppPath(False)
                            Try
                                ' A path shorter than three characters makes Substring throw. The
                                ' Finally has no Catch, so that exception leaves the inner Catch
                                ' and ends the export through the outer Catch.
                                Dim Temp01 = MiPath.Substring(MiPath.Length - 3, 3)
                                If Temp01 = "bin" Then
                                    MiPath = MiPath.Substring(0, MiPath.Length - 4)
                                End If
                            Finally

                            End Try
                            ' The branch index i and row index j keep apart the files of
                            ' different failed rows written in the same minute.
                            Dim rutaArchivo = MiPath & "\Reg_Error\ErrorInsercionRamo_" & Now.ToString("yyyyMMdd_HHmm") & "_" & i.ToString & "_" & j.ToString & ".txt"
                            ' File.Create overwrites a file of the same name and throws if
                            ' Reg_Error does not exist. An exception here is not caught per row,
                            ' so it ends the export through the outer Catch.
                            Dim fs As FileStream = File.Create(rutaArchivo)
                            ' The log holds the target company, the code, the trimmed description,
                            ' the exception message and the text of sql2, each field ending in a
                            ' semicolon on its own line.
                            Dim info As Byte() = New UTF8Encoding(True).GetBytes("RAMO;" & vbCrLf & "codEmpresaAJ: " & codEmpresaEEDD.ToString & ";" & _
                                            vbCrLf & "Codigo: " & codRamo.ToString & ";" & vbCrLf & "Ramo: " & Desramo.Trim & ";" & vbCrLf & "Error: " & ex.Message & ";" & vbCrLf & "Sentencia: " & sql2.ToString)
                            fs.Write(info, 0, info.Length)
                            fs.Close()
                        End Try

                    Next
                End If
            Next
        Catch ex As Exception
            ' Reached by failures outside the per-row Try, such as the select, a null column
            ' conversion or writing the log file.
            MsgBox(ex.ToString)
            Return False
        Finally
            ' Runs on every exit from the Try, both after the loop and after the Return False
            ' above.
            ser1.Cerrar(sqlc1)
            ser2.Cerrar(sqlc2)
        End Try

        ' True only means the loop finished. Rows that failed inside the inner Try were logged, so
        ' True does not mean every row was written.
        Return True
    End Function


    'insertamos canal AJ
    Public Function Exportar_Canal(ByVal codEmpresa As Long, ByVal dtCodigos As DataTable) As Boolean
        ' Same guard as in Exportar_Ramo: nothing is opened when dtCodigos has no rows.
        If dtCodigos.Rows.Count = 0 Then
            MsgBox("No existe código de Sucursal - Empresa")
            Return False
        End If

        AbrirConexiones()

        Try
            For i As Integer = 0 To dtCodigos.Rows.Count - 1
                ' Clearing keeps canal rows from an earlier pass from being written again, because
                ' Fill only adds rows.
                dtDatos.Rows.Clear()
                Dim codEmpresaEEDD As Long = dtCodigos.Rows(i)("CODEMPRESA")
                Dim codSucursal As Long = dtCodigos.Rows(i)("CODSUCURSAL")


                sql1 = ""
                ' Unlike the ramo and clasificación queries, this one has no supplier filter. The
                ' CODSUCURSAL condition sits inside a SQL comment, so every CANALVENTA row of
                ' codEmpresa is read and codSucursal does not change the result.
                sql1 = " select CODCANALVENTA, " & vbCrLf & _
                        " cast(NUMCANALVENTA as integer) as NUMCANALVENTA, " & vbCrLf & _
                        " substring(DESCANALVENTA, 1, 30) as DESCANALVENTA " & vbCrLf & _
                        " from CANALVENTA where CODEMPRESA = " & codEmpresa & vbCrLf & _
                        " /*and CODCANALVENTA in(select CODCANALVENTA from CLIENTES where CODSUCURSAL = " & codSucursal & ")*/ " & vbCrLf
                cmd1.Connection = sqlc1
                cmd1.CommandText = sql1
                cmd1.CommandTimeout = 300000
                da1 = New SqlDataAdapter(cmd1)
                da1.Fill(dtDatos)
                If dtDatos.Rows.Count > 0 Then
                    Dim codCanal As Long = 0
                    Dim Descanal As String = ""
                    For j As Integer = 0 To dtDatos.Rows.Count - 1
                        ' NUMCANALVENTA is the code written to CANAL. Like NUMRAMO, it must fit
                        ' SmallInt, and a null value fails here, outside the inner Try.
                        codCanal = dtDatos.Rows(j)("NUMCANALVENTA")
                        Descanal = dtDatos.Rows(j)("DESCANALVENTA").ToString()

                        Try
                            If codEmpresaEEDD = 6 Then
                                sql2 = ""
                                ' Same existence check as for RAMO, keyed on CANAL.CODCANAL. A
                                ' canal already present for this company leaves @CODEXISTE at the
                                ' company number and skips the insert.
                                sql2 = " declare @CODEXISTE as numeric(18,0) " & vbCrLf & _
                                        " select @CODEXISTE = isnull((select max(CODEMPRESA) from CANAL " & vbCrLf & _
                                        " where CODEMPRESA = @CODEMPRESA and CODCANAL = @CODIGO), 0) " & vbCrLf & _
                                        " if @CODEXISTE = 0 " & vbCrLf & _
                                        vbTab & "begin " & vbCrLf & _
                                        vbTab & vbTab & "insert into CANAL (CODEMPRESA, CODCANAL, DESCRIPCIONCANAL) " & vbCrLf & _
                                        " " & vbTab & vbTab & "values(@CODEMPRESA, @CODIGO, @DESCRIPCION) " & vbCrLf & _
                                        "   end " & vbCrLf
                                cmd2.Connection = sqlc2
                                cmd2.CommandText = sql2
                                cmd2.CommandTimeout = 300000
                                cmd2.Parameters.Clear()
                                cmd2.Parameters.Add("@CODEMPRESA", SqlDbType.SmallInt).Value = codEmpresaEEDD
                                cmd2.Parameters.Add("@CODIGO", SqlDbType.SmallInt).Value = codCanal
                                ' The 50-character Char parameter holds the 30 characters kept by
                                ' the select.
                                cmd2.Parameters.Add("@DESCRIPCION", SqlDbType.Char, 50).Value = Descanal
                                cmd2.ExecuteNonQuery()
                            End If
                            If codEmpresaEEDD = 7 Then

                            End If
                        Catch ex As Exception
                            Dim sistemaApp As New Sistema
                            Dim MiPath = sistemaApp.AppPath(False)
                            Try
                                Dim Temp01 = MiPath.Substring(MiPath.Length - 3, 3)
                                If Temp01 = "bin" Then
                                    MiPath = MiPath.Substring(0, MiPath.Length - 4)
                                End If
                            Finally

                            End Try
                            ' The ErrorInsercionCanal_ prefix keeps canal failures apart from
                            ' ramo, clasificación and proveedor failures written in the same
                            ' minute with the same i and j.
                            Dim rutaArchivo = MiPath & "\Reg_Error\ErrorInsercionCanal_" & Now.ToString("yyyyMMdd_HHmm") & "_" & i.ToString & "_" & j.ToString & ".txt"
                            Dim fs As FileStream = File.Create(rutaArchivo)
                            Dim info As Byte() = New UTF8Encoding(True).GetBytes("CANAL;" & vbCrLf & "codEmpresaAJ: " & codEmpresaEEDD.ToString & ";" & _
                                            vbCrLf & "Codigo: " & codCanal.ToString & ";" & vbCrLf & "Canal: " & Descanal.Trim & ";" & vbCrLf & "Error: " & ex.Message & ";" & vbCrLf & "Sentencia: " & sql2.ToString)
                            fs.Write(info, 0, info.Length)
                            fs.Close()
                        End Try

                    Next
                End If
            Next
        Catch ex As Exception
            ' Reached by any failure outside the per-row Try, including a missing Reg_Error
            ' folder.
            MsgBox(ex.ToString)
            Return False
        Finally
            ' Both connections are handed to Cerrar whether the loop finished or failed.
            ser1.Cerrar(sqlc1)
            ser2.Cerrar(sqlc2)
        End Try

        ' Rows logged as failed do not change this result.
        Return True
    End Function

    'insertamos clasificacion AJ
    Public Function Exportar_Clasificacion(ByVal codEmpresa As Long, ByVal dtCodigos As DataTable) As Boolean
        If dtCodigos.Rows.Count = 0 Then
            MsgBox("No existe código de Sucursal - Empresa")
            Return False
        End If

        AbrirConexiones()

        Try
            For i As Integer = 0 To dtCodigos.Rows.Count - 1
                dtDatos.Rows.Clear()
                Dim codEmpresaEEDD As Long = dtCodigos.Rows(i)("CODEMPRESA")
                Dim codSucursal As Long = dtCodigos.Rows(i)("CODSUCURSAL")


                sql1 = ""
                ' SEGMENTO rows become clasificaciones. As with ramos, only segments used by
                ' products of the supplier with the fixed NUMPROVEEDOR value are read, but here
                ' the description is kept to 50 characters.
                sql1 = " select CODSEGMENTO, " & vbCrLf & _
                        " cast(NUMSEGMENTO as integer) as NUMSEGMENTO, " & vbCrLf & _
                        " substring(DESSEGMENTO, 1, 50) as DESSEGMENTO " & vbCrLf & _
                        " from SEGMENTO where CODEMPRESA = " & codEmpresa & vbCrLf & _
                        " and CODSEGMENTO in(select CODSEGMENTO from PRODUCTOS where CODPROVEEDOR " & vbCrLf & _
                        " in(select CODPROVEEDOR from PROVEEDOR where NUMPROVEEDOR = '80009641-0')) " & vbCrLf
                cmd1.Connection = sqlc1
                cmd1.CommandText = sql1
                cmd1.CommandTimeout = 300000
                da1 = New SqlDataAdapter(cmd1)
                da1.Fill(dtDatos)
                If dtDatos.Rows.Count > 0 Then
                    Dim codClasificacion As Long = 0
                    Dim DesClasificacion As String = ""
                    For j As Integer = 0 To dtDatos.Rows.Count - 1
                        ' NUMSEGMENTO becomes CODCLASIFICACION. A value outside the SmallInt range
                        ' fails in ExecuteNonQuery and is logged, while a null fails here and ends
                        ' the export.
                        codClasificacion = dtDatos.Rows(j)("NUMSEGMENTO")
                        DesClasificacion = dtDatos.Rows(j)("DESSEGMENTO").ToString()

                        Try
                            If codEmpresaEEDD = 6 Then
                                sql2 = ""
                                ' Inserts into CLASIFICACIONARTICULO only when no row with this
                                ' company and CODCLASIFICACION exists, using the same max and
                                ' isnull check as for RAMO.
                                sql2 = " declare @CODEXISTE as numeric(18,0) " & vbCrLf & _
                                        " select @CODEXISTE = isnull((select max(CODEMPRESA) from CLASIFICACIONARTICULO " & vbCrLf & _
                                        " where CODEMPRESA = @CODEMPRESA and CODCLASIFICACION = @CODIGO), 0) " & vbCrLf & _
                                        " if @CODEXISTE = 0 " & vbCrLf & _
                                        vbTab & "begin " & vbCrLf & _
                                        vbTab & vbTab & "insert into CLASIFICACIONARTICULO (CODEMPRESA, CODCLASIFICACION, DESCRIPCIONCLASIFICACION) " & vbCrLf & _
                                        " " & vbTab & vbTab & "values(@CODEMPRESA, @CODIGO, @DESCRIPCION) " & vbCrLf & _
                                        "   end " & vbCrLf
                                cmd2.Connection = sqlc2
                                cmd2.CommandText = sql2
                                cmd2.CommandTimeout = 300000
                                cmd2.Parameters.Clear()
                                cmd2.Parameters.Add("@CODEMPRESA", SqlDbType.SmallInt).Value = codEmpresaEEDD
                                cmd2.Parameters.Add("@CODIGO", SqlDbType.SmallInt).Value = codClasificacion
                                ' The up to 50 characters from the select fit the Char(50)
                                ' parameter, so no text is lost between the read and the insert.
                                cmd2.Parameters.Add("@DESCRIPCION", SqlDbType.Char, 50).Value = DesClasificacion
                                cmd2.ExecuteNonQuery()
                            End If
                            If codEmpresaEEDD = 7 Then

                            End If
                        Catch ex As Exception
                            Dim sistemaApp As New Sistema
                            Dim MiPath = sistemaApp.AppPath(False)
                            Try
                                Dim Temp01 = MiPath.Substring(MiPath.Length - 3, 3)
                                If Temp01 = "bin" Then
                                    MiPath = MiPath.Substring(0, MiPath.Length - 4)
                                End If
                            Finally

                            End Try
                            ' The i and j suffix identify the dtCodigos row and the segment row
                            ' that failed. A run in the same minute with the same indexes
                            ' overwrites the earlier log through File.Create.
                            Dim rutaArchivo = MiPath & "\Reg_Error\ErrorInsercionClasificacion_" & Now.ToString("yyyyMMdd_HHmm") & "_" & i.ToString & "_" & j.ToString & ".txt"
                            Dim fs As FileStream = File.Create(rutaArchivo)
                            Dim info As Byte() = New UTF8Encoding(True).GetBytes("CLASIFICACION;" & vbCrLf & "codEmpresaAJ: " & codEmpresaEEDD.ToString & ";" & _
                                            vbCrLf & "Codigo: " & codClasificacion.ToString & ";" & vbCrLf & "Categoria: " & DesClasificacion.Trim & ";" & vbCrLf & "Error: " & ex.Message & ";" & vbCrLf & "Sentencia: " & sql2.ToString)
                            fs.Write(info, 0, info.Length)
                            fs.Close()
                        End Try

                    Next
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.ToString)
            ' As in the other exports, a message box and False report failures outside the per-row
            ' Try.
            Return False
        Finally
            ser1.Cerrar(sqlc1)
            ser2.Cerrar(sqlc2)
        End Try

        ' True is returned even when some segments were only logged.
        Return True
    End Function

    'insertamos proveedor AJ
    Public Function Exportar_Proveedor(ByVal codEmpresa As Long, ByVal dtCodigos As DataTable) As Boolean
        If dtCodigos.Rows.Count = 0 Then
            MsgBox("No existe código de Sucursal - Empresa")
            Return False
        End If

        AbrirConexiones()

        Try
            For i As Integer = 0 To dtCodigos.Rows.Count - 1
                dtDatos.Rows.Clear()
                Dim codEmpresaEEDD As Long = dtCodigos.Rows(i)("CODEMPRESA")
                Dim codSucursal As Long = dtCodigos.Rows(i)("CODSUCURSAL")


                ' Reads the supplier rows of codEmpresa that have the fixed NUMPROVEEDOR value.
                ' The loop below writes them under each dtCodigos company.
                sql1 = ""
                ' NOMBRE and APELLIDO are joined with one space and cut to 50 characters. A null
                ' RUC becomes an empty string so the String variable below can take it. A null
                ' NOMBRE or APELLIDO is read as an empty string in the same way.
                sql1 = " select CODPROVEEDOR, " & vbCrLf & _
                        " substring(rtrim(isnull(NOMBRE, '')) + ' ' + rtrim(isnull(APELLIDO, '')), 1, 50) as DESPROVEEDOR, " & vbCrLf & _
                        " isnull(substring(rtrim(APELLIDO), 1, 50), '') as RAZONSOCIAL, " & vbCrLf & _
                        " isnull(substring(rtrim(RUC), 1, 12), '') as RUC " & vbCrLf & _
                        " from PROVEEDOR where NUMPROVEEDOR = '80009641-0' and CODEMPRESA = " & codEmpresa & vbCrLf

                cmd1.Connection = sqlc1
                cmd1.CommandText = sql1
                cmd1.CommandTimeout = 300000
                da1 = New SqlDataAdapter(cmd1)
                da1.Fill(dtDatos)
                If dtDatos.Rows.Count > 0 Then
                    Dim codProveedor As Long = 0
                    Dim DesProveedor As String = ""
                    Dim RazonSocial As String = ""
                    Dim RUC As String = ""
                    For j As Integer = 0 To dtDatos.Rows.Count - 1
                        ' Every supplier row is written with code 1, whatever its CODPROVEEDOR
                        ' was, so the existence check looks for code 1. For example, with two read
                        ' rows for company 6 and no existing code 1, the first is inserted and the
                        ' second finds @CODEXISTE = 6 and is skipped.
                        codProveedor = 1
                        ' DESPROVEEDOR joins the trimmed names, so NOMBRE "ABC" and APELLIDO "XYZ"
                        ' give "ABC XYZ".
                        DesProveedor = dtDatos.Rows(j)("DESPROVEEDOR")
                        ' RAZONSOCIAL is the trimmed APELLIDO alone, up to 50 characters, and is
                        ' an empty string rather than null when APELLIDO is null.
                        RazonSocial = dtDatos.Rows(j)("RAZONSOCIAL")
                        RUC = dtDatos.Rows(j)("RUC")

                        Try
                            If codEmpresaEEDD = 6 Then
                                sql2 = ""
                                ' Same existence check as the other exports, here on CODPROVEEDOR.
                                ' When no row is found, the name, razón social and RUC are
                                ' inserted together with the code.
                                sql2 = " declare @CODEXISTE as numeric(18,0) " & vbCrLf & _
                                        " select @CODEXISTE = isnull((select max(CODEMPRESA) from PROVEEDOR " & vbCrLf & _
                                        " where CODEMPRESA = @CODEMPRESA and CODPROVEEDOR = @CODIGO), 0) " & vbCrLf & _
                                        " if @CODEXISTE = 0 " & vbCrLf & _
                                        vbTab & "begin " & vbCrLf & _
                                        vbTab & vbTab & "insert into PROVEEDOR (CODEMPRESA, CODPROVEEDOR, NOMBREPROVEEDOR, RAZONSOCIAL, RUC) " & vbCrLf & _
                                        " " & vbTab & vbTab & "values(@CODEMPRESA, @CODIGO, @DESCRIPCION, @RAZONSOCIAL, @RUC) " & vbCrLf & _
                                        "   end " & vbCrLf
                                cmd2.Connection = sqlc2
                                cmd2.CommandText = sql2
                                cmd2.CommandTimeout = 300000
                                cmd2.Parameters.Clear()
                                cmd2.Parameters.Add("@CODEMPRESA", SqlDbType.SmallInt).Value = codEmpresaEEDD
                                cmd2.Parameters.Add("@CODIGO", SqlDbType.SmallInt).Value = codProveedor
                                cmd2.Parameters.Add("@DESCRIPCION", SqlDbType.Char, 50).Value = DesProveedor
                                cmd2.Parameters.Add("@RAZONSOCIAL", SqlDbType.Char, 50).Value = RazonSocial
                                ' RUC is sent as Char(12), matching the 12 characters kept by the
                                ' select. An empty RUC from the isnull is sent as an empty string,
                                ' not as null.
                                cmd2.Parameters.Add("@RUC", SqlDbType.Char, 12).Value = RUC
                                cmd2.ExecuteNonQuery()
                            End If
                            If codEmpresaEEDD = 7 Then

                            End If
                        Catch ex As Exception
                            Dim sistemaApp As New Sistema
                            Dim MiPath = sistemaApp.AppPath(False)
                            Try
                                Dim Temp01 = MiPath.Substring(MiPath.Length - 3, 3)
                                If Temp01 = "bin" Then
                                    MiPath = MiPath.Substring(0, MiPath.Length - 4)
                                End If
                            Finally

                            End Try
                            ' Same naming and overwrite rule as the other logs, with the
                            ' ErrorInsercionProveedor_ prefix.
                            Dim rutaArchivo = MiPath & "\Reg_Error\ErrorInsercionProveedor_" & Now.ToString("yyyyMMdd_HHmm") & "_" & i.ToString & "_" & j.ToString & ".txt"
                            Dim fs As FileStream = File.Create(rutaArchivo)
                            ' Only the supplier name goes into the log; RazonSocial and RUC are
                            ' not written.
                            Dim info As Byte() = New UTF8Encoding(True).GetBytes("PROVEEDOR;" & vbCrLf & "codEmpresaAJ: " & codEmpresaEEDD.ToString & ";" & _
                                            vbCrLf & "Codigo: " & codProveedor.ToString & ";" & vbCrLf & "Proveedor: " & DesProveedor.Trim & ";" & vbCrLf & "Error: " & ex.Message & ";" & vbCrLf & "Sentencia: " & sql2.ToString)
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
            ' Both connections reach Cerrar on every exit, as in the other three exports.
            ser1.Cerrar(sqlc1)
            ser2.Cerrar(sqlc2)
        End Try

        ' As elsewhere, per-row failures appear only in the Reg_Error files, not in this result.
        Return True
    End Function

End Class
