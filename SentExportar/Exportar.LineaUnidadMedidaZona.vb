' Copies three catalogs (product lines, units of measure and zones) from a source database into a
' target database, one function per catalog, each following the same steps. Each function opens
' both connections, then for every branch row in dtCodigos refills the shared dtDatos table from
' sqlc1 and sends one insert-if-missing batch per source row over sqlc2. The three functions reuse
' the same shared members (dtDatos, sql1, sql2, cmd1, cmd2, da1 and the two connections), so they
' must run one after another and not interleaved. A failed insert is written to a text file under
' Reg_Error and the loop goes on; any other failure stops the export and returns False.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text

Partial Public Class Exportar

#Region "EXPORTAR LINEA"
    ''' <summary>
    ''' Returns False if dtCodigos is empty or if any error escapes the per-row handler. Otherwise
    ''' it returns True, even when some rows failed and were only written to error files.
    ''' </summary>
    Public Function Exportar_Linea(ByVal codEmpresa As Long, ByVal dtCodigos As DataTable) As Boolean

        ' This check runs before AbrirConexiones, so an empty table returns without opening or
        ' closing any connection.
        If dtCodigos.Rows.Count = 0 Then

            MsgBox("No existe código de Sucursal - Empresa")

            Return False

        End If

        ' Called outside the Try, so a failure while opening is not caught here and the Finally
        ' that closes the connections does not run for it.
        AbrirConexiones()

        Try

            Dim i As Integer
            Dim ii As Integer
            Dim codEmpresaAJ As Long
            Dim codSucursalAJ As Long

            ' Each branch row repeats the whole source query; the query filters on the codEmpresa
            ' parameter, not on the row's CODEMPRESA, so every pass reads the same set of lines.
            For i = 0 To dtCodigos.Rows.Count - 1

                ' Fill appends to an existing table, so without this clear the rows of earlier
                ' passes would be inserted again; the columns are kept.
                dtDatos.Rows.Clear()

                ' Implicit conversions: a DBNull in CODEMPRESA or CODSUCURSAL throws here, outside
                ' the inner Try, and ends the whole export through the outer Catch.
                codEmpresaAJ = dtCodigos.Rows(i)("CODEMPRESA")
                codSucursalAJ = dtCodigos.Rows(i)("CODSUCURSAL")

                sql1 = ""

                ' Only lines used by products of the supplier whose NUMPROVEEDOR matches the
                ' literal are read. DESLINEA is cut to 50 characters to fit the char(50)
                ' @DESCRIPCION used by the insert batch.
                sql1 = " select CODLINEA, " & vbCrLf & _
                       " cast(NUMLINEA as integer) as NUMLINEA, " & vbCrLf & _
                       " substring(DESLINEA, 1, 50) as DESLINEA " & vbCrLf & _
                       " from LINEA where CODEMPRESA = " & codEmpresa & vbCrLf & _
                       " and CODLINEA in(select CODLINEA from PRODUCTOS where CODPROVEEDOR " & vbCrLf & _
                       " in(select CODPROVEEDOR from PROVEEDOR where NUMPROVEEDOR = '80009641-0')) " & vbCrLf


                cmd1.Connection = sqlc1
                cmd1.CommandText = sql1

                ' SqlCommand.CommandTimeout is in seconds, so this allows a very long-running
                ' query.
                cmd1.CommandTimeout = 300000

                da1 = New SqlClient.SqlDataAdapter(cmd1)

                da1.Fill(dtDatos)

                If dtDatos.Rows.Count > 0 Then

                    Dim numLinea As Long = 0
                    Dim desLinea As String = ""

                    For ii = 0 To dtDatos.Rows.Count - 1

                        ' NUMLINEA is cast to integer in the query and widened to Long here; this
                        ' read sits outside the inner Try, so a bad value aborts the export
                        ' instead of being logged.
                        numLinea = dtDatos.Rows(ii)("NUMLINEA")
                        desLinea = dtDatos.Rows(ii)("DESLINEA").ToString()

                        ' Errors inside this Try affect only the current row: they are logged to a
                        ' file and the loop moves on to the next row.
                        Try

                            ' Only target company 6 gets inserts; for any other CODEMPRESA value
                            ' the row is read but nothing is written.
                            If codEmpresaAJ = 6 Then

                                sql2 = ""

                                ' The batch inserts only when the key is absent: max(CODEMPRESA)
                                ' over no rows is NULL, which isnull turns into 0. Example: for
                                ' company 6 and code 12 with no existing row, @CODEXISTE = 0 and
                                ' the insert runs; if the row exists, @CODEXISTE = 6 and nothing
                                ' changes, so reruns leave existing descriptions as they are. A
                                ' code above 32767 does not fit smallint and raises an error that
                                ' the inner Catch logs.
                                sql2 = " declare @CODEMPRESA as smallint, @CODIGO as smallint " & vbCrLf & _
                                       " declare @DESCRIPCION as char(50), @CODEXISTE as numeric(18,0) " & vbCrLf & _
                                       " set @CODEMPRESA = " & codEmpresaAJ & " " & vbCrLf & _
                                       " set @CODIGO = " & numLinea & " " & vbCrLf & _
                                       " set @DESCRIPCION = '" & desLinea.Replace("'", "''") & "' " & vbCrLf & _
                                       " select @CODEXISTE = isnull((select max(CODEMPRESA) from LINEA " & vbCrLf & _
                                       " where CODEMPRESA = @CODEMPRESA and CODLINEA = @CODIGO), 0) " & vbCrLf & _
                                       " if @CODEXISTE = 0 " & vbCrLf & _
                                       vbTab & "begin " & vbCrLf & _
                                       vbTab & vbTab & "insert into LINEA (CODEMPRESA, CODLINEA, DESCRIPCIONLINEA) " & vbCrLf & _
                                       " " & vbTab & vbTab & "values(@CODEMPRESA, @CODIGO, @DESCRIPCION) " & vbCrLf & _
                                       "   end " & vbCrLf

                                cmd2.Connection = sqlc2
                                cmd2.CommandText = sql2

                                cmd2.CommandTimeout = 300000

                                ' Runs on sqlc2, the second connection, so the read through sqlc1
                                ' and the writes go to different databases.
                                cmd2.ExecuteNonQuery()

                            End If

                            If codEmpresaAJ = 7 Then


                            End If

                        Catch ex As Exception

                            Dim s As New Funcion.Sistema

                            ' The error files go beside the application, not in its bin folder.
                            Dim sPath As String = s.AppPath(False)

                            Try

                                Dim subPath As String
                                ' Example: if AppPath returns X\bin, the last three characters are
                                ' bin, and cutting four removes the backslash too, giving X. A
                                ' path shorter than three characters makes Substring throw; with
                                ' no Catch here, that exception leaves this handler and ends the
                                ' export.
                                subPath = sPath.Substring(sPath.Length - 3, 3)

                                If subPath = "bin" Then
                                    sPath = sPath.Substring(0, sPath.Length - 4)
                                End If
                            Finally

                            End Try

                            ' The date and time are zero-padded, and the branch index i and row
                            ' index ii keep apart the files of rows that fail in the same minute.
                            sPath = sPath & "\Reg_Error\ErrorInsercionLinea_" & Now.ToString("yyyyMMdd_HHmm") & "_" & i.ToString & "_" & ii.ToString & ".txt"

                            ' File.Create overwrites a file of the same name, and it throws if the
                            ' Reg_Error folder does not exist, which ends the export through the
                            ' outer Catch.
                            Dim fs As FileStream = File.Create(sPath)

                            ' GetBytes writes no byte-order mark even though the encoder is built
                            ' with True, so the file holds plain UTF-8 text. The failed batch is
                            ' stored last so the statement can be rerun by hand.
                            Dim info As Byte() = New UTF8Encoding(True). _
                                                 GetBytes("LINEA" & vbCrLf & _
                                                          "codEmpresaAJ: " & codEmpresaAJ.ToString & ";" & vbCrLf & _
                                                          "Codigo: " & numLinea.ToString & ";" & vbCrLf & _
                                                          "Linea: " & desLinea.Trim() & ";" & vbCrLf & _
                                                          "Error: " & ex.Message & ";" & vbCrLf & _
                                                          "Sentencia: " & sql2.ToString())

                            fs.Write(info, 0, info.Length)
                            fs.Close()

                        End Try

                    Next

                End If

            Next

        Catch ex As Exception

            ' Shows the full exception text, stack trace included, and returns False; the rows of
            ' later branches are not processed.
            MsgBox(ex.ToString)

            Return False

        Finally

            ' The Finally runs on both the False and True return paths, so both connections are
            ' passed to Cerrar however the loop ends.
            ser1.Cerrar(sqlc1)
            ser2.Cerrar(sqlc2)

        End Try

        ' Reached only when no exception escaped the per-row handlers.
        Return True

    End Function
#End Region

#Region "EXPORTAR UNIDADMEDIDA"
    ''' <summary>
    ''' Same flow as Exportar_Linea, for units of measure; returns False on an empty dtCodigos or an
    ''' unhandled error, and True otherwise.
    ''' </summary>
    Public Function Exportar_UnidadMedida(ByVal codEmpresa As Long, ByVal dtCodigos As DataTable) As Boolean

        If dtCodigos.Rows.Count = 0 Then

            MsgBox("No existe código de Sucursal - Empresa")

            Return False

        End If

        AbrirConexiones()

        Try

            Dim i As Integer
            Dim ii As Integer
            Dim codEmpresaAJ As Long
            Dim codSucursalAJ As Long

            For i = 0 To dtCodigos.Rows.Count - 1

                dtDatos.Rows.Clear()

                codEmpresaAJ = dtCodigos.Rows(i)("CODEMPRESA")
                codSucursalAJ = dtCodigos.Rows(i)("CODSUCURSAL")

                sql1 = ""

                ' The source CODMEDIDA is matched against PRODUCTOS.CODEMBALAJE, so only units
                ' used as product packaging for that supplier are read.
                sql1 = " select CODMEDIDA, " & vbCrLf & _
                       " cast(NUMMEDIDA as integer) as NUMMEDIDA, " & vbCrLf & _
                       " substring(DESMEDIDA, 1, 50) as DESMEDIDA " & vbCrLf & _
                       " from UNIDADMEDIDA where CODEMPRESA = " & codEmpresa & vbCrLf & _
                       " and CODMEDIDA in(select CODEMBALAJE from PRODUCTOS where CODPROVEEDOR " & vbCrLf & _
                       " in(select CODPROVEEDOR from PROVEEDOR where NUMPROVEEDOR = '80009641-0')) " & vbCrLf

                cmd1.Connection = sqlc1
                cmd1.CommandText = sql1

                cmd1.CommandTimeout = 300000

                da1 = New SqlClient.SqlDataAdapter(cmd1)

                da1.Fill(dtDatos)

                If dtDatos.Rows.Count > 0 Then

                    Dim numUMedida As Long = 0
                    Dim desUMedida As String = ""

                    For ii = 0 To dtDatos.Rows.Count - 1

                        numUMedida = dtDatos.Rows(ii)("NUMMEDIDA")
                        desUMedida = dtDatos.Rows(ii)("DESMEDIDA").ToString()

                        Try

                            If codEmpresaAJ = 6 Then

                                sql2 = ""

                                ' Same insert-if-missing batch, keyed on CODUNIDADMEDIDA in the
                                ' target table; an existing code leaves its description as it is.
                                sql2 = " declare @CODEMPRESA as smallint, @CODIGO as smallint " & vbCrLf & _
                                       " declare @DESCRIPCION as char(50), @CODEXISTE as numeric(18,0) " & vbCrLf & _
                                       " set @CODEMPRESA = " & codEmpresaAJ & " " & vbCrLf & _
                                       " set @CODIGO = " & numUMedida & " " & vbCrLf & _
                                       " set @DESCRIPCION = '" & desUMedida.Replace("'", "''") & "' " & vbCrLf & _
                                       " select @CODEXISTE = isnull((select max(CODEMPRESA) from UNIDADMEDIDA " & vbCrLf & _
                                       " where CODEMPRESA = @CODEMPRESA and CODUNIDADMEDIDA = @CODIGO), 0) " & vbCrLf & _
                                       " if @CODEXISTE = 0 " & vbCrLf & _
                                       vbTab & "begin " & vbCrLf & _
                                       vbTab & vbTab & "insert into UNIDADMEDIDA (CODEMPRESA, CODUNIDADMEDIDA, DESCRIPCIONUNIDADMEDIDA) " & vbCrLf & _
                                       " " & vbTab & vbTab & "values(@CODEMPRESA, @CODIGO, @DESCRIPCION) " & vbCrLf & _
                                       "   end " & vbCrLf

                                cmd2.Connection = sqlc2
                                cmd2.CommandText = sql2

                                cmd2.CommandTimeout = 300000

                                cmd2.ExecuteNonQuery()

                            End If

                            If codEmpresaAJ = 7 Then


                            End If

                        Catch ex As Exception

                            Dim s As New Funcion.Sistema

                            Dim sPath As String = s.AppPath(False)

                            Try

                                Dim subPath As String
                                subPath = sPath.Substring(sPath.Length - 3, 3)

                                If subPath = "bin" Then
                                    sPath = sPath.Substring(0, sPath.Length - 4)
                                End If
                            Finally

                            End Try

                            ' The ErrorInsercionUMedida prefix keeps these files apart from line
                            ' and zone failures logged in the same minute with the same indexes.
                            sPath = sPath & "\Reg_Error\ErrorInsercionUMedida_" & Now.ToString("yyyyMMdd_HHmm") & "_" & i.ToString & "_" & ii.ToString & ".txt"

                            Dim fs As FileStream = File.Create(sPath)

                            Dim info As Byte() = New UTF8Encoding(True). _
                                                 GetBytes("UNIDADMEDIDA" & vbCrLf & _
                                                          "codEmpresaAJ: " & codEmpresaAJ.ToString & ";" & vbCrLf & _
                                                          "Codigo: " & numUMedida.ToString & ";" & vbCrLf & _
                                                          "UMedida: " & desUMedida.Trim() & ";" & vbCrLf & _
                                                          "Error: " & ex.Message & ";" & vbCrLf & _
                                                          "Sentencia: " & sql2.ToString())

                            fs.Write(info, 0, info.Length)
                            fs.Close()

                        End Try

                    Next

                End If

            Next

        Catch ex As Exception

            ' As in Exportar_Linea, an error outside the per-row handler, including one from
            ' writing the error file, stops the whole export.
            MsgBox(ex.ToString)

            Return False

        Finally

            ser1.Cerrar(sqlc1)
            ser2.Cerrar(sqlc2)

        End Try

        Return True

    End Function
#End Region

#Region "EXPORTAR ZONA"
    ''' <summary>
    ''' Same flow as Exportar_Linea, for zones, but without the supplier filter on the source rows.
    ''' </summary>
    Public Function Exportar_Zona(ByVal codEmpresa As Long, ByVal dtCodigos As DataTable) As Boolean

        If dtCodigos.Rows.Count = 0 Then

            MsgBox("No existe código de Sucursal - Empresa")

            Return False

        End If

        AbrirConexiones()

        Try

            Dim i As Integer
            Dim ii As Integer
            Dim codEmpresaAJ As Long
            Dim codSucursalAJ As Long

            For i = 0 To dtCodigos.Rows.Count - 1

                dtDatos.Rows.Clear()

                codEmpresaAJ = dtCodigos.Rows(i)("CODEMPRESA")
                codSucursalAJ = dtCodigos.Rows(i)("CODSUCURSAL")

                sql1 = ""

                ' The CLIENTES filter sits inside a SQL block comment, so codSucursalAJ is
                ' concatenated but ignored and every zone of codEmpresa is read. Descriptions are
                ' cut to 30 characters.
                sql1 = " select CODZONA, " & vbCrLf & _
                       " cast(NUMZONA as integer) as NUMZONA, " & vbCrLf & _
                       " substring(DESZONA, 1, 30) as DESZONA " & vbCrLf & _
                       " from ZONA where CODEMPRESA = " & codEmpresa & vbCrLf & _
                       " /*and CODZONA in(select CODZONA from CLIENTES where CODSUCURSAL = " & codSucursalAJ & ")*/ " & vbCrLf

                cmd1.Connection = sqlc1
                cmd1.CommandText = sql1

                cmd1.CommandTimeout = 300000

                da1 = New SqlClient.SqlDataAdapter(cmd1)

                da1.Fill(dtDatos)

                If dtDatos.Rows.Count > 0 Then

                    Dim numZona As Long = 0
                    Dim desZona As String = ""

                    For ii = 0 To dtDatos.Rows.Count - 1

                        numZona = dtDatos.Rows(ii)("NUMZONA")
                        desZona = dtDatos.Rows(ii)("DESZONA").ToString()

                        Try

                            If codEmpresaAJ = 6 Then

                                sql2 = ""

                                ' The 30-character zone description goes into a char(50) variable,
                                ' which pads it with spaces to 50 before the insert.
                                sql2 = " declare @CODEMPRESA as smallint, @CODIGO as smallint " & vbCrLf & _
                                       " declare @DESCRIPCION as char(50), @CODEXISTE as numeric(18,0) " & vbCrLf & _
                                       " set @CODEMPRESA = " & codEmpresaAJ & " " & vbCrLf & _
                                       " set @CODIGO = " & numZona & " " & vbCrLf & _
                                       " set @DESCRIPCION = '" & desZona.Replace("'", "''") & "' " & vbCrLf & _
                                       " select @CODEXISTE = isnull((select max(CODEMPRESA) from ZONA " & vbCrLf & _
                                       " where CODEMPRESA = @CODEMPRESA and CODZONA = @CODIGO), 0) " & vbCrLf & _
                                       " if @CODEXISTE = 0 " & vbCrLf & _
                                       vbTab & "begin " & vbCrLf & _
                                       vbTab & vbTab & "insert into ZONA (CODEMPRESA, CODZONA, DESCRIPCIONZONA) " & vbCrLf & _
                                       " " & vbTab & vbTab & "values(@CODEMPRESA, @CODIGO, @DESCRIPCION) " & vbCrLf & _
                                       "   end " & vbCrLf

                                cmd2.Connection = sqlc2
                                cmd2.CommandText = sql2

                                cmd2.CommandTimeout = 300000

                                cmd2.ExecuteNonQuery()

                            End If

                            If codEmpresaAJ = 7 Then


                            End If

                        Catch ex As Exception

                            Dim s As New Funcion.Sistema

                            Dim sPath As String = s.AppPath(False)

                            Try

                                Dim subPath As String
                                subPath = sPath.Substring(sPath.Length - 3, 3)

                                If subPath = "bin" Then
                                    sPath = sPath.Substring(0, sPath.Length - 4)
                                End If
                            Finally

                            End Try

                            ' Zone failures use their own ErrorInsercionZona prefix, with the same
                            ' timestamp and index suffix as the other two catalogs.
                            sPath = sPath & "\Reg_Error\ErrorInsercionZona_" & Now.ToString("yyyyMMdd_HHmm") & "_" & i.ToString & "_" & ii.ToString & ".txt"

                            Dim fs As FileStream = File.Create(sPath)

                            Dim info As Byte() = New UTF8Encoding(True). _
                                                 GetBytes("ZONA" & vbCrLf & _
                                                          "codEmpresaAJ: " & codEmpresaAJ.ToString & ";" & vbCrLf & _
                                                          "Codigo: " & numZona.ToString & ";" & vbCrLf & _
                                                          "Zona: " & desZona.Trim() & ";" & vbCrLf & _
                                                          "Error: " & ex.Message & ";" & vbCrLf & _
                                                          "Sentencia: " & sql2.ToString())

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

            ' Both connections are closed here on every exit from the Try, whether it returns True
            ' or False.
            ser1.Cerrar(sqlc1)
            ser2.Cerrar(sqlc2)

        End Try

        ' True means the loop ended; rows that failed were logged to files and are not reported to
        ' the caller.
        Return True

    End Function
#End Region

End Class
