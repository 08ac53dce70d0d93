' Copies reference rows (agencies with their deposits, IVA regimes and brands) from the database
' reached through sqlc1 into the one reached through sqlc2, inserting a row only when the
' destination does not already hold its key. Each Exportar_ method takes a table of
' CODEMPRESA/CODSUCURSAL pairs and opens both connections through AbrirConexiones. For each pair
' it fills the shared dtDatos with a sql1 query, then runs one sql2 batch per source row on cmd2.
' A failed batch is written to a text file under Reg_Error and the loop goes on, while any other
' failure shows a message box and returns False. Destination writes happen only for pairs whose
' CODEMPRESA is 6, and because the methods share dtDatos, the commands and the SQL strings as
' fields, one instance runs one export at a time.
Imports System.Data.SqlClient
Imports System.IO
Partial Public Class Exportar
    Private objFuncion As New Funcion.Funcion
    ''' <summary>
    ''' ser1 opens and closes sqlc1, the connection every sql1 query reads from, and ser2 does the
    ''' same for sqlc2, the connection every sql2 batch writes to.
    ''' </summary>
    Private ser1 As New BD.ABD
    Private ser2 As New BD.ABD_AJ
    Private ser3 As New BD.ABD_AJ
    Private sqlc1, sqlc2, sqlc3 As SqlConnection
    Private cmd1, cmd2, cmd3 As SqlCommand
    Private myTrans1, myTrans2 As SqlTransaction
    Private sql1, sql2, sql3, sql4 As String
    ''' <summary>
    ''' Shared result buffer: each export clears it before refilling it for a branch pair, and
    ''' Dt_Recorrer_Sucursal hands this same instance to its caller.
    ''' </summary>
    Private dtDatos As New DataTable("DATOS")
    Private dtDetalle As New DataTable("DETALLE")
    Private dtDescripcion As New DataTable("DESCRIPCION")
    Private dr1, dr2 As SqlDataReader
    Private da1, da2, da3 As SqlDataAdapter

    ''' <summary>
    ''' The commands and connections are created empty here and get their command text and
    ''' connection just before each use, so they can be reused across calls.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        cmd1 = New SqlCommand
        cmd2 = New SqlCommand
        cmd3 = New SqlCommand
        sqlc1 = New SqlConnection
        sqlc2 = New SqlConnection
        sqlc3 = New SqlConnection
    End Sub

    ''' <summary>
    ''' Opens sqlc1 and sqlc2. When the second one cannot be opened, the first is closed again
    ''' before the error reaches the caller.
    ''' </summary>
    Private Sub AbrirConexiones()
        ser1.Abrir(sqlc1)
        Try
            ser2.Abrir(sqlc2)
        Catch
            ser1.Cerrar(sqlc1)
            Throw
        End Try
    End Sub
#Region "SUCURSAL Y AGENCIA"
    ''' <summary>
    ''' Lists the branches of one company that have no CODSUCURSALPERTENECE, with NUMSUCURSAL
    ''' right-trimmed, using only sqlc1. The company code is concatenated into the query text, so
    ''' any Long value is accepted without quoting.
    ''' </summary>
    Public Function Dt_Recorrer_Sucursal(ByVal codempresa As Long) As DataTable
        dtDatos.Rows.Clear()
        ser1.Abrir(sqlc1)
        sql1 = ""
        sql1 = " select CODSUCURSAL, rtrim(NUMSUCURSAL) as NUMSUCURSAL " & vbCrLf &
            " from SUCURSAL where CODSUCURSALPERTENECE is null and CODEMPRESA = " & codempresa & " "
        Try
            cmd1.Connection = sqlc1
            cmd1.CommandText = sql1
            da1 = New SqlDataAdapter(cmd1)
            da1.Fill(dtDatos)
        Catch ex As Exception
            ' A query error is shown to the user and not rethrown, so the caller receives whatever
            ' rows were loaded, possibly none.
            MsgBox(ex.ToString)
        Finally
            ser1.Cerrar(sqlc1)
        End Try
        ' The returned table is the dtDatos field itself, so a later export call on this instance
        ' clears the caller's rows.
        Return dtDatos
    End Function

    ''' <summary>
    ''' Exports agency and deposit rows for each branch pair in dtCodigos. It returns False when
    ''' dtCodigos is empty or when a failure escapes the per-row handler. It returns True when the
    ''' loop finishes, even if some rows were only logged to Reg_Error files.
    ''' </summary>
    Public Function Exportar_Agencia(ByVal codEmpresa As Long, ByVal dtCodigos As DataTable) As Boolean
        ' This check runs before any connection is opened, so an empty table leaves nothing to
        ' close.
        If dtCodigos.Rows.Count = 0 Then
            MsgBox("No existe código de Sucursal - Empresa")
            Return False
        End If

        ' Called outside the Try, so an open failure skips the Finally below and reaches the
        ' caller as an exception instead of a message box; AbrirConexiones has already closed
        ' sqlc1 in that case.
        AbrirConexiones()
        Try
            Dim codemp, codsuc As Long
            For w = 0 To dtCodigos.Rows.Count - 1
                dtDatos.Rows.Clear()
                dtDetalle.Rows.Clear()

                ' The destination company comes from the row, while the source query below filters
                ' by the codEmpresa argument, so the two can differ.
                codemp = dtCodigos.Rows(w)("CODEMPRESA")
                codsuc = dtCodigos.Rows(w)("CODSUCURSAL")

                Dim numAgencia, desAgencia, numDeposito, desDeposito As String
                sql1 = ""
                ' The left join on CODSUCURSALPERTENECE yields one row per child branch, or one
                ' row with NUMDEPOSITO 0 and DESDEPOSITO 'S/D' when there is none. For example, a
                ' branch with two children gives two rows, and the agency batch runs twice for it.
                sql1 = " select S.CODSUCURSAL, " & vbCrLf &
                    " cast(S.NUMSUCURSAL as integer) as NUMAGENCIA, " & vbCrLf &
                    " substring(S.DESSUCURSAL, 1, 50) as DESAGENCIA, " & vbCrLf &
                    " isnull(SS.CODSUCURSAL, 0) as CODDEPOSITO, " & vbCrLf &
                    " cast(isnull(SS.NUMSUCURSAL, 0) as integer) as NUMDEPOSITO, " & vbCrLf &
                    " substring(isnull(SS.DESSUCURSAL, 'S/D'), 1, 50) as DESDEPOSITO " & vbCrLf &
                    " from SUCURSAL S " & vbCrLf &
                    " left outer join SUCURSAL SS on S.CODSUCURSAL = SS.CODSUCURSALPERTENECE " & vbCrLf &
                    " where S.CODEMPRESA = " & codEmpresa & vbCrLf &
                    " and S.CODSUCURSAL = " & codsuc & vbCrLf
                cmd1.Connection = sqlc1
                cmd1.CommandText = sql1
                ' CommandTimeout is in seconds; the same value is set on every command in this
                ' class.
                cmd1.CommandTimeout = 300000
                da1 = New SqlDataAdapter(cmd1)
                da1.Fill(dtDatos)
                If dtDatos.Rows.Count > 0 Then
                    numAgencia = ""
                    desAgencia = ""
                    numDeposito = ""
                    desDeposito = ""
                    For i = 0 To dtDatos.Rows.Count - 1
                        ' These reads sit outside the per-row Try, so a null or unconvertible
                        ' column ends the whole export through the outer Catch rather than
                        ' producing an error file.
                        numAgencia = dtDatos.Rows(i)("NUMAGENCIA")
                        desAgencia = dtDatos.Rows(i)("DESAGENCIA").ToString()
                        numDeposito = dtDatos.Rows(i)("NUMDEPOSITO")
                        desDeposito = dtDatos.Rows(i)("DESDEPOSITO")
                        'agencia ===============================================
                        Try
                            'AP 6 ES AJ AGENCIAS 1 A 5, DEPOSITO 5 (codagencia 10)
                            'DEPOSITO 14801 (codAgencia 101101)
                            If codemp = 6 Then
                                ' The agency batch uses a fixed code and description, not the
                                ' values of the source row, so it is identical for every row. The
                                ' existence check turns every run after the first into a no-op.
                                sql2 = ""
                                ' @CODEXISTE is max(CODEMPRESA) of matching rows, or 0 when none
                                ' match. For example, an existing row for company 6 gives 6 and
                                ' skips the insert, while an empty match gives 0 and inserts.
                                sql2 = " declare @CODEMPRESA as smallint, @CODIGO as smallint " & vbCrLf &
                                    " declare @DESCRIPCION as char(50), @CODEXISTE as numeric(18,0) " & vbCrLf &
                                    " set @CODEMPRESA = " & codemp & " " & vbCrLf &
                                    " set @CODIGO = 10 " & vbCrLf &
                                    " set @DESCRIPCION = 'SAN LORENZO' " & vbCrLf &
                                    " /*AGENCIA */ " & vbCrLf &
                                    " select @CODEXISTE = isnull((select max(CODEMPRESA) from AGENCIA " & vbCrLf &
                                    " where CODEMPRESA = @CODEMPRESA and CODAGENCIA = @CODIGO), 0) " & vbCrLf &
                                    " if @CODEXISTE = 0 " & vbCrLf &
                                    "	begin " & vbCrLf &
                                    "		insert into AGENCIA (CODEMPRESA, CODAGENCIA, DESCRIPCIONAGENCIA) " & vbCrLf &
                                    " 		values(@CODEMPRESA, @CODIGO, @DESCRIPCION) " & vbCrLf &
                                    "   end " & vbCrLf
                                cmd2.Connection = sqlc2
                                cmd2.CommandText = sql2
                                cmd2.CommandTimeout = 300000
                                ' No transaction is used, so an agency inserted here stays even if
                                ' the deposit batch below fails.
                                cmd2.ExecuteNonQuery()
                                'SUCURSAL 14801
                                If Val(numDeposito) = 5 Or Val(numDeposito) = 14801 Then
                                    'deposito 1 ==============================================
                                    sql2 = ""
                                    ' Val reads the leading number of the text, and numDeposito
                                    ' comes from an integer cast, so "5" gives 5. The deposit is
                                    ' keyed by agency 10 and deposit 5 whichever of the two source
                                    ' numbers matched.
                                    sql2 = " declare @CODEMPRESA as smallint, @CODIGO as smallint, @CODAGENCIA as smallint " & vbCrLf &
                                        " declare @DESCRIPCION as char(50), @CODEXISTE as numeric(18,0) " & vbCrLf &
                                        " set @CODEMPRESA = " & codemp & " " & vbCrLf &
                                        " set @CODIGO = 5 " & vbCrLf &
                                        " set @DESCRIPCION = 'DEPOSITO DE PRODUCTOS AJ' " & vbCrLf &
                                        " set @CODAGENCIA = 10 " & vbCrLf &
                                        " /*AGENCIA */ " & vbCrLf &
                                        " select @CODEXISTE = isnull((select max(CODEMPRESA) from AGENCIADEPOSITO " & vbCrLf &
                                        " where CODEMPRESA = @CODEMPRESA and CODAGENCIA = @CODAGENCIA and CODDEPOSITO = @CODIGO), 0) " & vbCrLf &
                                        " if @CODEXISTE = 0 " & vbCrLf &
                                        "	begin " & vbCrLf &
                                        "		insert into AGENCIADEPOSITO (CODEMPRESA, CODAGENCIA, CODDEPOSITO, DESCRIPCIONDEPOSITO) " & vbCrLf &
                                        " 		values(@CODEMPRESA, @CODAGENCIA, @CODIGO, @DESCRIPCION) " & vbCrLf &
                                        "   end " & vbCrLf
                                    cmd2.Connection = sqlc2
                                    cmd2.CommandText = sql2
                                    cmd2.CommandTimeout = 300000
                                    cmd2.ExecuteNonQuery()
                                End If
                            End If
                            ' Company 7 rows pass through without any destination statement.
                            If codemp = 7 Then
                                'AP 7 ES MAS AJ AGENCIAS 1 A 5, DEPOSITO 5 (codagencia 10)
                                'DEPOSITO 14802 (codAgencia 101102)
                                If Val(numDeposito) = 4 Then

                                End If
                            End If
                        Catch ex As Exception
                            ' Per-row error log: the exception is caught here so the loop
                            ' continues with the next source row.
                            Dim AppPath As String
                            Dim x As New Funcion.Sistema
                            AppPath = x.AppPath(False)
                            ' When the path ends in "bin", four characters (the separator and
                            ' "bin") are removed, so a path ending in \App\bin becomes \App. A
                            ' path shorter than three characters makes Substring throw, and with
                            ' no Catch here that ends the export through the outer Catch.
                            Try
                                Dim ultimos = AppPath.Substring(AppPath.Length - 3, 3)
                                If ultimos = "bin" Then
                                    AppPath = AppPath.Substring(0, AppPath.Length - 4)
                                End If
                            Finally
                            End Try


                            ' Date parts are zero-padded and the name carries the branch index w
                            ' and the row index i, so each failed record of a minute keeps its own
                            ' file. The Reg_Error folder must already exist, because File.Create
                            ' does not create folders and its exception ends the whole export
                            ' through the outer Catch.
                            AppPath = AppPath & "\Reg_Error\ErrorInsercionAgencia_" & Now.ToString("yyyyMMdd_HHmm") & "_" & w.ToString & "_" & i.ToString & ".txt"
                            ' The message box is modal, so each failing row pauses the export
                            ' until the user dismisses it.
                            MsgBox(AppPath)

                            ' File.Create overwrites an existing file of the same name, so a rerun
                            ' within the same minute replaces the earlier log for the same w and
                            ' i.
                            Dim info As FileStream = File.Create(AppPath)
                            Dim utfEncoder As System.Text.UTF8Encoding = New System.Text.UTF8Encoding(True)

                            ' Fields are separated by CRLF. Sentencia holds the last batch
                            ' assigned to sql2, which is the deposit batch when that one failed.
                            Dim bytesInfo() As Byte = _
                            utfEncoder.GetBytes("AGENCIA-DEPOSITO" & Chr(13) & Chr(10) & _
                            "codEmpresaAJ: " & codemp.ToString & ";" & Chr(13) & Chr(10) & _
                            "Codigo: " & numAgencia.ToString & ";" & Chr(13) & Chr(10) & _
                            "Agencia: " & desAgencia.Trim & ";" & Chr(13) & Chr(10) & _
                            "Codigo: " & numDeposito.ToString & ";" & Chr(13) & Chr(10) & _
                            "Deposito: " & desDeposito.Trim & ";" & Chr(13) & Chr(10) & _
                            "Error: " & ex.Message & ";" & Chr(13) & Chr(10) & _
                            "Sentencia: " & sql2.ToString)
                            info.Write(bytesInfo, 0, bytesInfo.Length)
                            info.Close()
                        End Try
                    Next
                End If
            Next
        Catch ex As Exception
            ' Any failure outside the per-row handler stops all remaining pairs, but inserts
            ' already executed stay in the destination.
            MsgBox(ex.ToString)
            Return False
        Finally
            ' Runs on every exit after the connections opened, including the Return False in the
            ' Catch.
            ser1.Cerrar(sqlc1)
            ser2.Cerrar(sqlc2)
        End Try
        Return True
    End Function
#End Region
#Region "DIVISAS"

#End Region
#Region "REGIMEN"

    ''' <summary>
    ''' Exports IVA rates of the source company into the REGIMEN table of the destination for each
    ''' branch pair, with the same return rules and error-file handling as Exportar_Agencia.
    ''' </summary>
    Public Function Exportar_Regimen(ByVal codEmpresa As Long, ByVal dtCodigos As DataTable) As Boolean
        If dtCodigos.Rows.Count = 0 Then
            MsgBox("No existe código de Sucursal - Empresa")
            Return False
        End If

        AbrirConexiones()
        Try
            Dim codemp, codsuc As Long
            For w = 0 To dtCodigos.Rows.Count - 1
                dtDatos.Rows.Clear()

                codemp = dtCodigos.Rows(w)("CODEMPRESA")
                codsuc = dtCodigos.Rows(w)("CODSUCURSAL")

                sql1 = ""
                ' The query does not use codsuc, so the same IVA rows are read once per pair in
                ' dtCodigos and the existence check absorbs the repeats. A decimal with no
                ' precision is decimal(18,0) in SQL Server, so the rate arrives as a whole number.
                sql1 = " select CODIVA, " & vbCrLf &
                    " cast(NUMIVA as integer) as NUMIVA, " & vbCrLf &
                    " substring(DESIVA, 1, 50) as DESIVA, " & vbCrLf &
                    " cast(PORCENTAJEIVA as decimal) as PORCENTAJEIVA " & vbCrLf &
                    " from IVA where CODEMPRESA = " & codEmpresa & vbCrLf
                cmd1.Connection = sqlc1
                cmd1.CommandText = sql1
                cmd1.CommandTimeout = 300000
                da1 = New SqlDataAdapter(cmd1)
                da1.Fill(dtDatos)
                If dtDatos.Rows.Count > 0 Then
                    Dim numiva As Long = 0
                    Dim desiva As String = ""
                    Dim porcentajeiva As Decimal = 0
                    For i = 0 To dtDatos.Rows.Count - 1
                        ' Read outside the per-row Try; a null NUMIVA or PORCENTAJEIVA ends the
                        ' export through the outer Catch.
                        numiva = dtDatos.Rows(i)("NUMIVA")
                        desiva = dtDatos.Rows(i)("DESIVA").ToString()
                        porcentajeiva = dtDatos.Rows(i)("PORCENTAJEIVA")

                        Try

                            'REGIMEN
                            If codemp = 6 Then

                                sql2 = ""
                                ' Apostrophes in the description are doubled so the quoted literal
                                ' stays intact. @CODIGO is smallint, so a NUMIVA above 32767
                                ' raises an overflow that the per-row Catch logs.
                                sql2 = " declare @CODEMPRESA as smallint, @CODIGO as smallint " & vbCrLf &
                                    " declare @DESCRIPCION as char(50), @PORCENTAJEIVA as decimal " & vbCrLf &
                                    " declare @CODEXISTE as numeric(18,0) " & vbCrLf &
                                    " set @CODEMPRESA = " & codemp & vbCrLf &
                                    " set @CODIGO = " & numiva & vbCrLf &
                                    " set @DESCRIPCION = '" & desiva.Replace("'", "''") & "' " & vbCrLf &
                                    " set @PORCENTAJEIVA = " & porcentajeiva & vbCrLf &
                                    " select @CODEXISTE = isnull((select max(CODEMPRESA) from REGIMEN " & vbCrLf &
                                    " where CODEMPRESA = @CODEMPRESA and CODREGIMEN = @CODIGO), 0) " & vbCrLf &
                                    " if @CODEXISTE = 0 " & vbCrLf &
                                    "   begin " & vbCrLf &
                                    "       insert into REGIMEN (CODEMPRESA, CODREGIMEN, DESCRIPCIONREGIMEN, PORCENTAJEIVA) " & vbCrLf &
                                    "		values(@CODEMPRESA, @CODIGO, @DESCRIPCION, @PORCENTAJEIVA) " & vbCrLf &
                                    "   end " & vbCrLf
                                cmd2.Connection = sqlc2
                                cmd2.CommandText = sql2
                                cmd2.CommandTimeout = 300000
                                cmd2.ExecuteNonQuery()
                            End If
                            ' Company 7 rows pass through without any destination statement.
                            If codemp = 7 Then

                            End If
                        Catch ex As Exception
                            ' Builds the same kind of log file as the agency export, with the
                            ' regime code and description.
                            Dim AppPath As String
                            Dim x As New Funcion.Sistema
                            AppPath = x.AppPath(False)
                            Try
                                Dim ultimos = AppPath.Substring(AppPath.Length - 3, 3)
                                If ultimos = "bin" Then
                                    AppPath = AppPath.Substring(0, AppPath.Length - 4)
                                End If
                            Finally
                            End Try


                            ' The prefix ErrorInsercionRegimen_ keeps these logs apart from the
                            ' agency and brand files in the same folder.
                            AppPath = AppPath & "\Reg_Error\ErrorInsercionRegimen_" & Now.ToString("yyyyMMdd_HHmm") & "_" & w.ToString & "_" & i.ToString & ".txt"

                            Dim info As FileStream = File.Create(AppPath)
                            Dim utfEncoder As System.Text.UTF8Encoding = New System.Text.UTF8Encoding(True)

                            Dim bytesInfo() As Byte = _
                            utfEncoder.GetBytes("REGIMEN" & Chr(13) & Chr(10) & _
                            "codEmpresaAJ: " & codemp.ToString & ";" & Chr(13) & Chr(10) & _
                            "Codigo: " & numiva.ToString & ";" & Chr(13) & Chr(10) & _
                            "Regimen: " & desiva.Trim & ";" & Chr(13) & Chr(10) & _
                            "Error: " & ex.Message & ";" & Chr(13) & Chr(10) & _
                            "Sentencia: " & sql2.ToString)
                            info.Write(bytesInfo, 0, bytesInfo.Length)
                            info.Close()
                        End Try
                    Next
                End If
            Next
        Catch ex As Exception
            ' Shows the failure and stops the remaining pairs; rows already inserted are kept.
            MsgBox(ex.ToString)
            Return False
        Finally
            ser1.Cerrar(sqlc1)
            ser2.Cerrar(sqlc2)
        End Try
        ' True means the loop finished; failed rows are only in the Reg_Error files.
        Return True
    End Function
#End Region
#Region "MARCA"

    ''' <summary>
    ''' Exports brands used by products of one supplier into the MARCA table of the destination for
    ''' each branch pair, with the same return rules and error handling as the other exports.
    ''' </summary>
    Public Function Exportar_Marca(ByVal codEmpresa As Long, ByVal dtCodigos As DataTable) As Boolean
        If dtCodigos.Rows.Count = 0 Then
            MsgBox("No existe código de Sucursal - Empresa")
            Return False
        End If

        AbrirConexiones()
        Try
            Dim codemp, codsuc As Long
            For w = 0 To dtCodigos.Rows.Count - 1
                dtDatos.Rows.Clear()

                codemp = dtCodigos.Rows(w)("CODEMPRESA")
                codsuc = dtCodigos.Rows(w)("CODSUCURSAL")

                sql1 = ""
                ' Apostrophes are removed from DESMARCA in the source query, which keeps the
                ' quoted @DESCRIPCION literal built below well formed. Like the regime query it
                ' ignores codsuc, so every pair rereads the same brands.
                sql1 = " select CODMARCA, " & vbCrLf &
                    " cast(NUMMARCA as integer) as NUMMARCA, " & vbCrLf &
                    " substring(replace(DESMARCA, '''', ''), 1, 50) as DESMARCA " & vbCrLf &
                    " from MARCA where CODEMPRESA = " & codEmpresa & vbCrLf &
                    " and CODMARCA in(select CODMARCA from PRODUCTOS where CODPROVEEDOR " & vbCrLf &
                    " in(select CODPROVEEDOR from PROVEEDOR where NUMPROVEEDOR = '80009641-0')) "
                cmd1.Connection = sqlc1
                cmd1.CommandText = sql1
                cmd1.CommandTimeout = 300000
                da1 = New SqlDataAdapter(cmd1)
                ' The brand list depends only on codEmpresa and the supplier filter, so a second
                ' pair refills dtDatos with the same rows.
                da1.Fill(dtDatos)
                If dtDatos.Rows.Count > 0 Then
                    Dim numimarca As Long = 0
                    Dim desmarca As String = ""
                    For i = 0 To dtDatos.Rows.Count - 1
                        ' Read outside the per-row Try; a null NUMMARCA ends the export through
                        ' the outer Catch.
                        numimarca = dtDatos.Rows(i)("NUMMARCA")
                        desmarca = dtDatos.Rows(i)("DESMARCA").ToString()

                        Try
                            'MARCA
                            If codemp = 6 Then
                                sql2 = ""
                                ' desmarca goes into the literal unchanged, relying on the
                                ' apostrophe removal in sql1. A NUMMARCA above the smallint range
                                ' overflows @CODIGO and is logged by the per-row Catch.
                                sql2 = " declare @CODEMPRESA as smallint, @CODIGO as smallint " & vbCrLf &
                                    " declare @DESCRIPCION as char(50), @CODEXISTE as numeric(18,0) " & vbCrLf &
                                    " set @CODEMPRESA = " & codemp & " " & vbCrLf &
                                    " set @CODIGO = " & numimarca & " " & vbCrLf &
                                    " set @DESCRIPCION = '" & desmarca & "' " & vbCrLf &
                                    " select @CODEXISTE = isnull((select max(CODEMPRESA) from MARCA " & vbCrLf &
                                    " where CODEMPRESA = @CODEMPRESA and CODMARCA = @CODIGO), 0) " & vbCrLf &
                                    " if @CODEXISTE = 0 " & vbCrLf &
                                    "	begin " & vbCrLf &
                                    "		insert into MARCA (CODEMPRESA, CODMARCA, DESCRIPCIONMARCA) " & vbCrLf &
                                    " 		values(@CODEMPRESA, @CODIGO, @DESCRIPCION) " & vbCrLf &
                                    "   end " & vbCrLf
                                cmd2.Connection = sqlc2
                                cmd2.CommandText = sql2
                                cmd2.CommandTimeout = 300000
                                cmd2.ExecuteNonQuery()
                            End If
                            ' Company 7 rows pass through without any destination statement.
                            If codemp = 7 Then

                            End If
                        Catch ex As Exception
                            Dim AppPath As String
                            Dim x As New Funcion.Sistema
                            AppPath = x.AppPath(False)
                            Try
                                Dim ultimos = AppPath.Substring(AppPath.Length - 3, 3)
                                If ultimos = "bin" Then
                                    AppPath = AppPath.Substring(0, AppPath.Length - 4)
                                End If
                            Finally
                            End Try


                            ' The prefix ErrorInsercionMarca_ separates brand logs; w and i again
                            ' keep failed rows of one minute in distinct files.
                            AppPath = AppPath & "\Reg_Error\ErrorInsercionMarca_" & Now.ToString("yyyyMMdd_HHmm") & "_" & w.ToString & "_" & i.ToString & ".txt"

                            Dim info As FileStream = File.Create(AppPath)
                            Dim utfEncoder As System.Text.UTF8Encoding = New System.Text.UTF8Encoding(True)

                            Dim bytesInfo() As Byte = _
                            utfEncoder.GetBytes("MARCA" & Chr(13) & Chr(10) & _
                            "codEmpresaAJ: " & codemp.ToString & ";" & Chr(13) & Chr(10) & _
                            "Codigo: " & numimarca.ToString & ";" & Chr(13) & Chr(10) & _
                            "Marca: " & desmarca.Trim & ";" & Chr(13) & Chr(10) & _
                            "Error: " & ex.Message & ";" & Chr(13) & Chr(10) & _
                            "Sentencia: " & sql2.ToString)
                            info.Write(bytesInfo, 0, bytesInfo.Length)
                            ' The stream is closed right after the single write, so each log file
                            ' holds one record.
                            info.Close()
                        End Try
                    Next
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.ToString)
            Return False
        Finally
            ' Both connections are closed here whether the loop finished or the outer Catch
            ' returned False.
            ser1.Cerrar(sqlc1)
            ser2.Cerrar(sqlc2)
        End Try
        Return True
    End Function
#End Region

End Class
