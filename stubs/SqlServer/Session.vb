' Stand-in for Microsoft SQL Server: one client connection. Runs T-SQL batches statement by statement
' on its own PostgreSQL connection; batch variables live here and are bound as parameters.

Public Class VarInfo
    ''' <summary>
    ''' Serves one TDS client: login opens a PostgreSQL connection to the lower-cased catalog, then
    ''' each batch, RPC or transaction request is answered with tokens gathered in w and sent as one
    ''' reply. Statements run one by one; variables live in vars, which each batch replaces, and
    ''' reach PostgreSQL as numbered parameters through Binder. The shared caches are locked because
    ''' each client runs on its own thread.
    ''' </summary>
    Public TypeToks As List(Of Tok)   ' declared T-SQL type (Nothing: a parameter, keeps its own type)
    Public DbType As NpgsqlTypes.NpgsqlDbType
    Public Value As Object
End Class

Public Class Session
    Public Shared PgBase As String
    Private Shared ReadOnly Prepared As New HashSet(Of String)
    Private Shared ReadOnly ColNames As New Dictionary(Of String, Dictionary(Of String, String))

    Private ReadOnly io As TdsPacketIO
    Private conn As NpgsqlConnection
    Private db As String
    Private inTx As Boolean
    Private txDesc As Long
    Private vars As Dictionary(Of String, VarInfo)
    Private w As New TdsWriter()
    Private doneTok As Byte = TokDone

    Public Sub New(stream As Stream)
        io = New TdsPacketIO(stream)
    End Sub

    Public Sub Run()
        Try
            Do
                Dim m = io.ReadMessage()
                If m Is Nothing Then Exit Do
                Select Case m.Type
                    Case PktPrelogin : Prelogin()
                    Case PktLogin : If Not Login(m.Data) Then Exit Do
                    Case PktAttention
                        ' The cancel is only acknowledged: this loop reads it after the previous
                        ' request has finished and replied, so a long statement is not stopped,
                        ' unlike SQL Server, which cancels the running request.
                        w.Done(TokDone, DoneAttn, 0, 0) : io.Send(PktReply, w.TakeBytes())
                    Case PktBatch, PktRpc, PktTm
                        If (m.Status And &H8) <> 0 Then ResetConnection((m.Status And &H10) = 0)
                        Dim r As New TdsReader(m.Data)
                        r.SkipAllHeaders()
                        If m.Type = PktBatch Then
                            Batch(r.UStr((m.Data.Length - r.Pos) \ 2), Nothing)
                        ElseIf m.Type = PktRpc Then
                            Rpc(r)
                        Else
                            TxRequest(r)
                        End If
                        io.Send(PktReply, w.TakeBytes())
                    Case Else
                        Exit Do
                End Select
            Loop
        Catch ex As IOException
        Catch ex As Exception
            Console.Error.WriteLine("session: " & ex.ToString())
        Finally
            If conn IsNot Nothing Then conn.Dispose()
        End Try
    End Sub

    ' ---------- login ----------
    Private Sub Prelogin()
        Dim t As New TdsWriter()
        Dim opts = {(0, 6), (1, 1), (2, 1), (3, 0), (4, 1)}
        Dim off = opts.Length * 5 + 1
        For Each o In opts
            t.U8(o.Item1) : t.U8(off >> 8) : t.U8(off And 255) : t.U8(0) : t.U8(o.Item2)
            off += o.Item2
        Next
        t.U8(&HFF)
        t.Raw(New Byte() {15, 0, 7, &HD0, 0, 0})   ' version
        t.U8(2)                                     ' ENCRYPT_NOT_SUP
        t.U8(0)                                     ' instance ok
        t.U8(0)                                     ' MARS off
        io.Send(PktReply, t.TakeBytes())
    End Sub

    ''' <summary>
    ''' No user name or password is checked and a login succeeds whenever the database opens, unlike
    ''' SQL Server, which authenticates the login.
    ''' </summary>
    Private Function Login(d As Byte()) As Boolean
        Dim r As New TdsReader(d)
        r.Pos = 8
        Dim pkt = r.I32()
        If pkt >= 512 AndAlso pkt <= 32767 Then io.PacketSize = pkt
        Dim dbOff = BitConverter.ToUInt16(d, 68), dbLen = BitConverter.ToUInt16(d, 70)
        Dim catalog = Encoding.Unicode.GetString(d, dbOff, dbLen * 2)
        ' An empty catalog opens the postgres database, where SQL Server would use the login's
        ' default database.
        If catalog = "" Then catalog = "postgres"
        db = catalog.ToLowerInvariant()
        Try
            conn = New NpgsqlConnection(PgBase & ";Database=" & db & ";Pooling=false;Command Timeout=0;Include Error Detail=true")
            conn.Open()
            Prepare()
            SetDateStyle("DMY")
        Catch ex As Exception
            w.ErrorToken(4060, "Cannot open database """ & catalog & """ requested by the login. " & ex.Message, 11)
            w.Done(TokDone, DoneError, 0, 0)
            io.Send(PktReply, w.TakeBytes())
            Return False
        End Try
        w.EnvString(1, catalog, "master")
        w.EnvBytes(7, Collation, Nothing)
        w.EnvString(2, "Español", "us_english")
        w.LoginAck()
        w.EnvString(4, io.PacketSize.ToString(), io.PacketSize.ToString())
        w.Done(TokDone, 0, 0, 0)
        io.Send(PktReply, w.TakeBytes())
        Return True
    End Function

    ' compat objects, once per database and process
    Private Sub Prepare()
        SyncLock Prepared
            If Prepared.Contains(db) Then Return
            Using s = GetType(Session).Assembly.GetManifestResourceStream("compat.sql"), rd As New StreamReader(s)
                Using c As New NpgsqlCommand(rd.ReadToEnd(), conn)
                    c.ExecuteNonQuery()
                End Using
            End Using
            Prepared.Add(db)
        End SyncLock
    End Sub

    Private Sub Pg(sql As String)
        Using c As New NpgsqlCommand(sql, conn)
            c.ExecuteNonQuery()
        End Using
    End Sub

    Private Sub SetDateStyle(order As String)
        Pg("SET DateStyle = 'ISO, " & order & "'")
    End Sub

    ''' <summary>
    ''' Only the open transaction and the date order are reset; temporary tables and other state on
    ''' the PostgreSQL connection remain, unlike a SQL Server connection reset.
    ''' </summary>
    Private Sub ResetConnection(rollback As Boolean)
        If rollback AndAlso inTx Then
            Try
                Pg("ROLLBACK")
            Catch
            End Try
            inTx = False
        End If
        SetDateStyle("DMY")
    End Sub

    ' ---------- transaction manager requests ----------
    Private Sub TxRequest(r As TdsReader)
        Dim kind = r.U16()
        Try
            Select Case kind
                Case 5 : BeginTx(r.U8())
                Case 7, 8
                    r.UStr(r.U8() \ 2)   ' name: length in bytes here
                    Dim old = BitConverter.GetBytes(txDesc)
                    If inTx Then Pg(If(kind = 7, "COMMIT", "ROLLBACK"))
                    inTx = False
                    w.EnvBytes(If(kind = 7, 9, 10), Nothing, old)
                    If Not r.AtEnd AndAlso r.U8() = 1 Then BeginTx(r.U8())
                Case 9 : If inTx Then Pg("SAVEPOINT " & Quote(r.UStr(r.U8() \ 2)))
                Case Else : Throw New TsqlError(8525, "Distributed transactions are not supported by this server.")
            End Select
            w.Done(TokDone, 0, 0, 0)
        Catch ex As Exception
            SendError(ex)
            w.Done(TokDone, DoneError, 0, 0)
        End Try
    End Sub

    Private Sub BeginTx(iso As Integer)
        Dim lvl = If(iso = 3, "REPEATABLE READ", If(iso = 4, "SERIALIZABLE", If(iso = 5, "REPEATABLE READ", "READ COMMITTED")))
        Pg("BEGIN ISOLATION LEVEL " & lvl)
        inTx = True
        txDesc += 1
        w.EnvBytes(8, BitConverter.GetBytes(txDesc), Nothing)
    End Sub

    Private Shared Function Quote(name As String) As String
        Return """" & name.Replace("""", "") & """"
    End Function

    ' ---------- RPC ----------
    Private Sub Rpc(r As TdsReader)
        doneTok = TokDoneInProc
        Try
            Dim nameLen = r.U16()
            Dim procId = If(nameLen = &HFFFF, r.U16(), -1)
            Dim procName = If(nameLen = &HFFFF, "", r.UStr(nameLen))
            r.U16()
            ' Only sp_executesql is run; any other procedure name or id gives error 2812, where
            ' SQL Server would run the procedure.
            If procId <> 10 AndAlso Not procName.EndsWith("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
                Throw New TsqlError(2812, "Could not find stored procedure '" & procName & "'.")
            End If
            Dim sql As String = Nothing
            Dim ps As New Dictionary(Of String, VarInfo)(StringComparer.OrdinalIgnoreCase)
            Dim idx = 0
            While Not r.AtEnd
                Dim pname = r.BVarChar()
                ' The status flags are skipped, so OUTPUT parameters never get a value back,
                ' unlike SQL Server.
                r.U8()
                Dim v = RpcParam.Read(r)
                If idx = 0 Then
                    sql = CStr(v.Value)
                ElseIf idx > 1 Then
                    ps(pname) = v
                End If
                idx += 1
            End While
            Batch(sql, ps)
            w.ReturnStatus(0)
            w.Done(TokDoneProc, 0, 0, 0)
        Catch ex As Exception
            SendError(ex)
            w.Done(TokDoneProc, DoneError, 0, 0)
        Finally
            doneTok = TokDone
        End Try
    End Sub

    ' ---------- batches ----------
    Private Sub Batch(sql As String, ps As Dictionary(Of String, VarInfo))
        vars = If(ps, New Dictionary(Of String, VarInfo)(StringComparer.OrdinalIgnoreCase))
        Dim failed = False
        Try
            Dim toks = Tokenize(sql)
            If toks.Count > 1 AndAlso toks(0).IsW("CREATE", "ALTER") AndAlso toks(1).IsW("FUNCTION") Then
                Ddl.CreateFunction(toks, AddressOf ExecNonQuery)
            Else
                For Each s In Parse(toks)
                    Exec(s)
                Next
            End If
        Catch ex As Exception
            SendError(ex)
            failed = True
        End Try
        If doneTok = TokDone Then w.Done(TokDone, If(failed, DoneError, 0), 0, 0)
        If failed AndAlso doneTok <> TokDone Then Throw New HandledError()
    End Sub

    Private Class HandledError
        Inherits Exception
    End Class

    Private Sub SendError(ex As Exception)
        If TypeOf ex Is HandledError Then Return
        Dim num = 50000, msg = ex.Message
        If TypeOf ex Is TsqlError Then num = CType(ex, TsqlError).Number
        Dim pe = TryCast(ex, PostgresException)
        If pe IsNot Nothing Then
            msg = pe.MessageText
            If pe.Detail IsNot Nothing Then msg &= " (" & pe.Detail & ")"
            ' PostgreSQL states outside this list keep number 50000, whereas SQL Server would
            ' report the specific error's own number.
            Select Case pe.SqlState
                Case "23505" : num = 2627
                Case "23502" : num = 515
                Case "42P01" : num = 208
                Case "42703" : num = 207
                Case "22P02", "22007", "22008" : num = 245
                Case "22003" : num = 8115
                Case "22012" : num = 8134
                Case "42601" : num = 102
            End Select
        ElseIf Not TypeOf ex Is TsqlError Then
            Console.Error.WriteLine(ex.ToString())
        End If
        w.ErrorToken(num, msg, 16)
    End Sub

    Private Sub Exec(s As Stmt)
        Select Case s.Kind
            Case "B"c
                For Each x In s.Body
                    Exec(x)
                Next
            Case "I"c
                If CInt(Scalar(Seq("SELECT CASE WHEN", s.Toks, "THEN 1 ELSE 0 END"))) = 1 Then
                    Exec(s.ThenS)
                ElseIf s.ElseS IsNot Nothing Then
                    Exec(s.ElseS)
                End If
            Case Else
                Simple(s.Toks)
        End Select
    End Sub

    Private Sub Simple(t As List(Of Tok))
        If t.Count = 0 Then Return
        Select Case t(0).Up
            Case "DECLARE" : DeclareVars(t)
            Case "SET"
                If t.Count >= 3 AndAlso t(1).Kind = TK.Var AndAlso t(2).Text = "=" Then
                    Assign({t(1)}.ToList(), {t.GetRange(3, t.Count - 3)}.ToList(), New List(Of Tok))
                ElseIf t.Count >= 3 AndAlso t(1).IsW("LANGUAGE") Then
                    Dim lang = t(2).Name.ToLowerInvariant()
                    SetDateStyle(If(lang = "english" OrElse lang = "us_english", "MDY", "DMY"))
                ElseIf t.Count >= 3 AndAlso t(1).IsW("DATEFORMAT") Then
                    SetDateStyle(If(t(2).Name.ToLowerInvariant().StartsWith("m"), "MDY", If(t(2).Name.ToLowerInvariant().StartsWith("y"), "YMD", "DMY")))
                End If
                ' other SET options (NOCOUNT, ANSI_*, ...) have no effect here
            Case "PRINT", "USE"
            ' Transactions do not nest: a BEGIN inside one is ignored and the first COMMIT ends
            ' it, while SQL Server counts nesting in @@TRANCOUNT and commits only at the outermost
            ' COMMIT.
            Case "BEGIN" : If Not inTx Then Pg("BEGIN") : inTx = True
            Case "COMMIT" : If inTx Then Pg("COMMIT") : inTx = False
            Case "ROLLBACK" : If inTx Then Pg("ROLLBACK") : inTx = False
            Case "EXEC", "EXECUTE", "WHILE", "RETURN" : Throw New TsqlError(102, t(0).Text & " is not supported by this server.")
            Case "CREATE", "ALTER", "DROP", "TRUNCATE"
                If t.Count > 1 AndAlso t(1).IsW("TABLE") AndAlso t(0).IsW("CREATE") Then
                    Ddl.CreateTable(t, AddressOf ExecNonQuery)
                Else
                    ExecNonQuery(Emit(Translate(Ddl.Clean(t), AddressOf NoVars)))
                End If
                SyncLock ColNames
                    ColNames.Remove(db)
                End SyncLock
                w.Done(doneTok, DoneMore, 0, 0)
            Case "SELECT"
                Dim names As New List(Of String)
                Dim fixedT = FixSelects(t, names)
                ' SELECT @v = expr, ... assigns instead of returning rows
                If names.Count > 0 AndAlso t.Count > 2 AndAlso t(1).Kind = TK.Var AndAlso t(2).Text = "=" Then
                    AssignSelect(t)
                Else
                    Query(fixedT, names)
                End If
            Case Else
                Query(t, Nothing)
        End Select
    End Sub

    Private Function NoVars(name As String) As String
        Throw New TsqlError(137, "Must declare the scalar variable """ & name & """.")
    End Function

    Private Sub ExecNonQuery(sql As String)
        RunPg(sql, New List(Of NpgsqlParameter), Sub(rd)
                                                   End Sub)
    End Sub

    Private Sub DeclareVars(t As List(Of Tok))
        Dim i = 1
        While i < t.Count
            If t(i).Kind <> TK.Var Then Throw New TsqlError(102, "Incorrect syntax near '" & t(i).Text & "'.")
            Dim name = t(i).Name
            i += 1
            If i < t.Count AndAlso t(i).IsW("AS") Then i += 1
            Dim st = i
            Dim pg = MapType(t, i)
            Dim v As New VarInfo With {.TypeToks = t.GetRange(st, i - st), .DbType = PgDbType(pg)}
            vars(name) = v
            If i < t.Count AndAlso t(i).Text = "=" Then
                Dim e As New List(Of Tok)
                i += 1
                Dim d = 0
                While i < t.Count AndAlso Not (d = 0 AndAlso t(i).Kind = TK.Comma)
                    If t(i).Kind = TK.LP Then d += 1
                    If t(i).Kind = TK.RP Then d -= 1
                    e.Add(t(i)) : i += 1
                End While
                Assign({New Tok(TK.Var, name)}.ToList(), {e}.ToList(), New List(Of Tok))
            End If
            If i < t.Count AndAlso t(i).Kind = TK.Comma Then i += 1
        End While
    End Sub

    ' SELECT @a = e1, @b = e2 FROM ...
    Private Sub AssignSelect(t As List(Of Tok))
        Dim targets As New List(Of Tok), exprs As New List(Of List(Of Tok))
        Dim i = 1, d = 0
        Dim cur As List(Of Tok) = Nothing
        While i < t.Count
            Dim k = t(i)
            If d = 0 AndAlso k.Kind = TK.Word AndAlso {"FROM", "WHERE", "GROUP", "ORDER", "HAVING", "UNION"}.Contains(k.Up) Then Exit While
            If cur Is Nothing OrElse (d = 0 AndAlso k.Kind = TK.Comma) Then
                If k.Kind = TK.Comma Then i += 1
                targets.Add(t(i)) : i += 2
                cur = New List(Of Tok) : exprs.Add(cur)
                Continue While
            End If
            If k.Kind = TK.LP Then d += 1
            If k.Kind = TK.RP Then d -= 1
            cur.Add(k) : i += 1
        End While
        Assign(targets, exprs, t.GetRange(i, t.Count - i))
    End Sub

    Private Sub Assign(targets As List(Of Tok), exprs As List(Of List(Of Tok)), rest As List(Of Tok))
        Dim sel = Seq("SELECT")
        For n = 0 To targets.Count - 1
            Dim v As VarInfo = Nothing
            If Not vars.TryGetValue(targets(n).Name, v) Then NoVars(targets(n).Name)
            If n > 0 Then sel.Add(New Tok(TK.Comma, ","))
            If v.TypeToks IsNot Nothing Then sel.AddRange(Seq("CAST (", exprs(n), "AS", v.TypeToks, ")")) Else sel.AddRange(exprs(n))
        Next
        sel.AddRange(rest)
        Dim ps As New List(Of NpgsqlParameter)
        Dim sql = Emit(Translate(sel, Binder(ps)))
        RunPg(sql, ps, Sub(rd)
                           While rd.Read()
                               For n = 0 To targets.Count - 1
                                   Dim v = vars(targets(n).Name)
                                   v.Value = If(rd.IsDBNull(n), Nothing, ReadValue(rd, n))
                                   If v.TypeToks Is Nothing AndAlso v.DbType = NpgsqlTypes.NpgsqlDbType.Unknown AndAlso v.Value IsNot Nothing Then v.Value = Convert.ToString(v.Value, CultureInfo.InvariantCulture)
                               Next
                           End While
                       End Sub)
    End Sub

    Private Function Scalar(t As List(Of Tok)) As Object
        Dim ps As New List(Of NpgsqlParameter)
        Dim res As Object = Nothing
        RunPg(Emit(Translate(t, Binder(ps))), ps, Sub(rd)
                                                      If rd.Read() Then res = rd.GetValue(0)
                                                  End Sub)
        Return res
    End Function

    Private Function Binder(ps As List(Of NpgsqlParameter)) As Func(Of String, String)
        Dim map As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Return Function(name As String) As String
                   Dim s As String = Nothing
                   If map.TryGetValue(name, s) Then Return s
                   Dim v As VarInfo = Nothing
                   If Not vars.TryGetValue(name, v) Then
                       ' @@ROWCOUNT is always 0 here, while SQL Server gives the rows affected by
                       ' the previous statement.
                       If name.Equals("@@ROWCOUNT", StringComparison.OrdinalIgnoreCase) Then Return "0"
                       NoVars(name)
                   End If
                   Dim p As New NpgsqlParameter()
                   p.NpgsqlDbType = v.DbType
                   p.Value = If(v.Value, DBNull.Value)
                   ps.Add(p)
                   s = "$" & ps.Count
                   map(name) = s
                   Return s
               End Function
    End Function

    ' a SELECT/INSERT/UPDATE/DELETE: rows or a count go to the client
    Private Sub Query(t As List(Of Tok), names As List(Of String))
        Dim ps As New List(Of NpgsqlParameter)
        Dim sql = Emit(Translate(t, Binder(ps)))
        Dim ddl = DdlNames()
        RunPg(sql, ps, Sub(rd)
                           If rd.FieldCount > 0 Then
                               SendRows(rd, names, ddl)
                           Else
                               w.Done(doneTok, DoneMore Or DoneCount, &HC3, Math.Max(0, rd.RecordsAffected))
                           End If
                       End Sub)
    End Sub

    ' runs one statement; inside a transaction a failing statement does not abort it (savepoint)
    Private Sub RunPg(sql As String, ps As List(Of NpgsqlParameter), handler As Action(Of NpgsqlDataReader))
        Dim retried = False
        Do
            If inTx Then Pg("SAVEPOINT tsql_stmt")
            Try
                Using c As New NpgsqlCommand(sql, conn)
                    c.Parameters.AddRange(ps.Select(Function(p) p.Clone()).ToArray())
                    Using rd = c.ExecuteReader()
                        handler(rd)
                    End Using
                End Using
                If inTx Then Pg("RELEASE SAVEPOINT tsql_stmt")
                Return
            Catch ex As PostgresException
                If inTx Then Pg("ROLLBACK TO SAVEPOINT tsql_stmt")
                ' a parameter PostgreSQL cannot type from its use: send the strings as text
                If ex.SqlState = "42P18" AndAlso Not retried Then
                    retried = True
                    For Each p In ps
                        If p.NpgsqlDbType = NpgsqlTypes.NpgsqlDbType.Unknown Then p.NpgsqlDbType = NpgsqlTypes.NpgsqlDbType.Text
                    Next
                    Continue Do
                End If
                ' SQL Server reads '' as 0 for int and float types (not for numeric)
                If ex.SqlState = "22P02" AndAlso ex.MessageText.EndsWith(": """"") AndAlso
                   System.Text.RegularExpressions.Regex.IsMatch(ex.MessageText, "type (integer|smallint|bigint|double precision|real):") AndAlso
                   ps.Exists(Function(p) "".Equals(p.Value)) Then
                    For Each p In ps
                        If "".Equals(p.Value) Then p.Value = "0"
                    Next
                    Continue Do
                End If
                If Environment.GetEnvironmentVariable("SQLSTUB_TRACE") IsNot Nothing Then Console.Error.WriteLine("failed: " & sql & " -- " & ex.MessageText)
                Throw
            End Try
        Loop
    End Sub

    Private Shared Function ReadValue(rd As NpgsqlDataReader, i As Integer) As Object
        If rd.IsDBNull(i) Then Return DBNull.Value
        Try
            Dim v = rd.GetValue(i)
            If TypeOf v Is DateTime AndAlso CDate(v).Kind = DateTimeKind.Utc Then v = CDate(v).ToLocalTime()
            Return v
        Catch ex As Exception When TypeOf ex Is OverflowException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is NotSupportedException
            ' Numbers too big for Decimal come back through a double rounded to 10 places, so
            ' digits beyond double precision are lost, while SQL Server returns them exactly up to
            ' 38 digits.
            If rd.GetDataTypeName(i) = "numeric" Then Return CDec(Math.Round(rd.GetDouble(i), 10))
            Return rd.GetFieldValue(Of String)(i)
        End Try
    End Function

    ' ---------- result sets ----------
    Private Sub SendRows(rd As NpgsqlDataReader, names As List(Of String), ddl As Dictionary(Of String, String))
        Dim schema = rd.GetColumnSchema()
        Dim n = rd.FieldCount
        Dim rows As New List(Of Object())
        While rd.Read()
            Dim vals(n - 1) As Object
            For i = 0 To n - 1
                vals(i) = ReadValue(rd, i)
            Next
            rows.Add(vals)
        End While
        Dim cols As New List(Of TdsColumn)
        Dim starSpan = n - If(names Is Nothing, 0, names.Count - 1)
        Dim ni = 0, inStar = 0
        For i = 0 To n - 1
            Dim sc = schema(i)
            Dim c As New TdsColumn With {.Name = sc.ColumnName}
            Dim fromTable As String = Nothing
            If sc.TableOID <> 0 AndAlso sc.ColumnAttributeNumber.HasValue Then ddl.TryGetValue(sc.TableOID & ":" & sc.ColumnAttributeNumber.Value, fromTable)
            Dim nm As String = Nothing
            If names IsNot Nothing AndAlso ni < names.Count Then
                nm = names(ni)
                If nm = "*" AndAlso names.Where(Function(x) x = "*").Count() = 1 Then
                    inStar += 1
                    If inStar >= starSpan Then ni += 1
                    nm = If(fromTable, sc.ColumnName.ToUpperInvariant())
                ElseIf nm = "*" Then
                    nm = If(fromTable, sc.ColumnName.ToUpperInvariant()) : names = Nothing
                Else
                    ni += 1
                    If nm.StartsWith(ChrW(1)) Then nm = If(fromTable, nm.Substring(1))
                End If
            Else
                nm = If(fromTable, If(sc.ColumnName = "?column?", "", sc.ColumnName))
            End If
            c.Name = nm
            Select Case CInt(sc.TypeOID)
                Case 21 : c.Kind = "I"c : c.Size = 2
                Case 23 : c.Kind = "I"c : c.Size = 4
                Case 20, 26 : c.Kind = "I"c : c.Size = 8
                Case 700, 701 : c.Kind = "F"c
                Case 16 : c.Kind = "B"c
                Case 1114, 1184, 1082 : c.Kind = "T"c
                Case 1700
                    c.Kind = "D"c
                    If sc.NumericPrecision.HasValue AndAlso sc.NumericPrecision.Value > 0 AndAlso sc.NumericPrecision.Value <= 38 Then
                        c.Prec = sc.NumericPrecision.Value : c.Scale = If(sc.NumericScale, 0)
                    Else
                        Dim sMax = 0, iMax = 1
                        For Each r In rows
                            If TypeOf r(i) Is Decimal Then
                                Dim dv = CDec(r(i))
                                sMax = Math.Max(sMax, TdsWriter.ScaleOf(dv))
                                iMax = Math.Max(iMax, Decimal.Truncate(Math.Abs(dv)).ToString(CultureInfo.InvariantCulture).Length)
                            End If
                        Next
                        c.Prec = 38 : c.Scale = Math.Max(0, Math.Min(sMax, 28 - iMax))
                    End If
                Case Else
                    ' Any other PostgreSQL type, such as uuid or bytea, reaches the client as a
                    ' string column, where SQL Server would send uniqueidentifier or binary.
                    c.Kind = "S"c
                    For Each r In rows
                        If r(i) IsNot DBNull.Value AndAlso Not TypeOf r(i) Is String Then r(i) = Convert.ToString(r(i), CultureInfo.InvariantCulture)
                        If r(i) IsNot DBNull.Value AndAlso CStr(r(i)).Length > 4000 Then c.Plp = True
                    Next
            End Select
            cols.Add(c)
        Next
        w.ColMetadata(cols)
        For Each r In rows
            w.Row(cols, r)
        Next
        w.Done(doneTok, DoneMore Or DoneCount, &HC1, rows.Count)
    End Sub

    ' column names as written in CREATE TABLE (kept as column comments), by "tableoid:attnum"
    Private Function DdlNames() As Dictionary(Of String, String)
        SyncLock ColNames
            Dim d As Dictionary(Of String, String) = Nothing
            If ColNames.TryGetValue(db, d) Then Return d
        End SyncLock
        Dim r As New Dictionary(Of String, String)
        Using c As New NpgsqlCommand("SELECT objoid::bigint, objsubid, description FROM pg_description WHERE classoid = 'pg_class'::regclass AND objsubid > 0", conn)
            Using rd = c.ExecuteReader()
                While rd.Read()
                    r(rd.GetInt64(0) & ":" & rd.GetInt32(1)) = rd.GetString(2)
                End While
            End Using
        End Using
        SyncLock ColNames
            ColNames(db) = r
        End SyncLock
        Return r
    End Function
End Class
