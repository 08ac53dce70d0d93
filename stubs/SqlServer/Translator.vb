' Stand-in for Microsoft SQL Server: T-SQL tokens, statements and their rewriting for PostgreSQL.

Public Enum TK
    Word
    Quoted
    Str
    Num
    Var
    Op
    LP
    RP
    Comma
    Dot
    Semi
End Enum

Public Class Tok
    Public Kind As TK
    Public Text As String   ' as sent to PostgreSQL
    Public Name As String   ' identifier or string content as written
    Public Sub New(k As TK, t As String, Optional n As String = Nothing)
        Kind = k : Text = t : Name = If(n, t)
    End Sub
    Public ReadOnly Property Up As String
        Get
            Return If(Kind = TK.Word, Text.ToUpperInvariant(), "")
        End Get
    End Property
    Public Function IsW(ParamArray ws As String()) As Boolean
        Return Kind = TK.Word AndAlso ws.Contains(Text.ToUpperInvariant())
    End Function
End Class

Public Class TsqlError
    Inherits Exception
    Public Number As Integer
    Public Sub New(num As Integer, msg As String)
        MyBase.New(msg)
        Number = num
    End Sub
End Class

' A statement of a batch: simple (tokens), block, IF.
Public Class Stmt
    Public Kind As Char   ' S simple, B block, I if
    Public Toks As List(Of Tok)
    Public Body As New List(Of Stmt)
    Public ThenS As Stmt, ElseS As Stmt
End Class

Public Module Tsql
    Private ReadOnly Starters As New HashSet(Of String)({"SELECT", "INSERT", "UPDATE", "DELETE", "DECLARE", "SET", "IF", "ELSE",
        "BEGIN", "END", "CREATE", "DROP", "ALTER", "TRUNCATE", "WHILE", "RETURN", "PRINT", "EXEC", "EXECUTE", "USE", "GRANT",
        "COMMIT", "ROLLBACK", "SAVE"})
    Private ReadOnly ListEnd As New HashSet(Of String)({"FROM", "INTO", "WHERE", "GROUP", "ORDER", "UNION", "HAVING", "EXCEPT", "INTERSECT", "OPTION", "FOR"})
    Private ReadOnly NotAliasPrev As New HashSet(Of String)({"CASE", "WHEN", "THEN", "ELSE", "AND", "OR", "NOT", "IS", "LIKE", "IN", "BETWEEN", "AS", "DISTINCT", "SELECT", "TOP"})

    ' ---------- tokens ----------
    Public Function Tokenize(sql As String) As List(Of Tok)
        Dim r As New List(Of Tok)
        Dim i = 0, n = sql.Length
        While i < n
            Dim c = sql(i)
            Dim nx = If(i + 1 < n, sql(i + 1), ChrW(0))
            If Char.IsWhiteSpace(c) Then
                i += 1
            ElseIf c = "-"c AndAlso nx = "-"c Then
                While i < n AndAlso sql(i) <> ChrW(10) AndAlso sql(i) <> ChrW(13)
                    i += 1
                End While
            ElseIf c = "/"c AndAlso nx = "*"c Then
                ' An unterminated block comment silently swallows the rest of the batch here,
                ' whereas SQL Server raises a missing end comment mark error.
                Dim depth = 0
                Do
                    If i + 1 < n AndAlso sql(i) = "/"c AndAlso sql(i + 1) = "*"c Then
                        depth += 1 : i += 2
                    ElseIf i + 1 < n AndAlso sql(i) = "*"c AndAlso sql(i + 1) = "/"c Then
                        depth -= 1 : i += 2
                    Else
                        i += 1
                    End If
                Loop While depth > 0 AndAlso i < n
            ElseIf c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso nx = "'"c) Then
                If c <> "'"c Then i += 1
                Dim j = i + 1
                Dim sb As New StringBuilder()
                While j < n
                    If sql(j) = "'"c Then
                        If j + 1 < n AndAlso sql(j + 1) = "'"c Then
                            sb.Append("'"c) : j += 2 : Continue While
                        End If
                        Exit While
                    End If
                    sb.Append(sql(j)) : j += 1
                End While
                ' An unterminated string runs to the end of the batch and becomes a token without
                ' any error, whereas SQL Server rejects it with an unclosed quotation mark error.
                r.Add(New Tok(TK.Str, sql.Substring(i, Math.Min(j, n - 1) - i + 1), sb.ToString()))
                i = j + 1
            ElseIf c = "["c OrElse c = """"c Then
                Dim close = If(c = "["c, "]"c, """"c)
                Dim j = sql.IndexOf(close, i + 1)
                ' An unclosed bracket or double quote takes the rest of the batch as the
                ' identifier, whereas SQL Server reports a syntax error.
                If j < 0 Then j = n
                Dim nm = sql.Substring(i + 1, j - i - 1)
                r.Add(QuotedTok(nm))
                i = j + 1
            ElseIf c = "@"c Then
                Dim j = i + 1
                While j < n AndAlso (Char.IsLetterOrDigit(sql(j)) OrElse "_@#$".Contains(sql(j)))
                    j += 1
                End While
                r.Add(New Tok(TK.Var, sql.Substring(i, j - i)))
                i = j
            ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso Char.IsDigit(nx)) Then
                Dim j = i
                While j < n AndAlso (Char.IsDigit(sql(j)) OrElse sql(j) = "."c)
                    j += 1
                End While
                If j + 1 < n AndAlso (sql(j) = "e"c OrElse sql(j) = "E"c) AndAlso (Char.IsDigit(sql(j + 1)) OrElse sql(j + 1) = "-"c OrElse sql(j + 1) = "+"c) Then
                    j += 2
                    While j < n AndAlso Char.IsDigit(sql(j))
                        j += 1
                    End While
                End If
                r.Add(New Tok(TK.Num, sql.Substring(i, j - i)))
                i = j
            ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "#"c Then
                Dim j = i
                While j < n AndAlso (Char.IsLetterOrDigit(sql(j)) OrElse "_$#".Contains(sql(j)))
                    j += 1
                End While
                r.Add(New Tok(TK.Word, sql.Substring(i, j - i)))
                i = j
            Else
                Select Case c
                    Case "("c : r.Add(New Tok(TK.LP, "("))
                    Case ")"c : r.Add(New Tok(TK.RP, ")"))
                    Case ","c : r.Add(New Tok(TK.Comma, ","))
                    Case "."c : r.Add(New Tok(TK.Dot, "."))
                    Case ";"c : r.Add(New Tok(TK.Semi, ";"))
                    Case Else
                        Dim two = c & nx
                        If {"<=", ">=", "<>", "!=", "!<", "!>", "||"}.Contains(two) Then
                            r.Add(New Tok(TK.Op, If(two = "!=", "<>", If(two = "!<", ">=", If(two = "!>", "<=", two)))))
                            i += 1
                        Else
                            r.Add(New Tok(TK.Op, c.ToString()))
                        End If
                End Select
                i += 1
            End If
        End While
        Return r
    End Function

    ' identifier folded as PostgreSQL folds an unquoted one (ASCII letters only)
    Public Function Fold(s As String) As String
        Dim sb As New StringBuilder(s.Length)
        For Each ch In s
            sb.Append(If(ch >= "A"c AndAlso ch <= "Z"c, Char.ToLowerInvariant(ch), ch))
        Next
        Return sb.ToString()
    End Function

    Public Function QuotedTok(name As String) As Tok
        ' Quoted names are ASCII-folded to lowercase as well, so [Name] and [NAME] match. That
        ' agrees with SQL Server under a case-insensitive collation but not under a case-sensitive
        ' one.
        Return New Tok(TK.Quoted, """" & Fold(name).Replace("""", """""") & """", name)
    End Function

    Public Function Emit(t As List(Of Tok)) As String
        Dim sb As New StringBuilder()
        For i = 0 To t.Count - 1
            Dim k = t(i).Kind
            If i > 0 AndAlso k <> TK.Dot AndAlso k <> TK.Comma AndAlso k <> TK.RP AndAlso t(i - 1).Kind <> TK.Dot AndAlso t(i - 1).Kind <> TK.LP Then sb.Append(" "c)
            sb.Append(t(i).Text)
        Next
        Return sb.ToString()
    End Function

    ' tokens from pieces: strings are tokenized, token lists inserted
    Public Function Seq(ParamArray parts As Object()) As List(Of Tok)
        Dim r As New List(Of Tok)
        For Each p In parts
            If TypeOf p Is String Then r.AddRange(Tokenize(CStr(p))) Else r.AddRange(CType(p, List(Of Tok)))
        Next
        Return r
    End Function

    Public Function MatchParen(t As List(Of Tok), lp As Integer) As Integer
        Dim d = 0
        For i = lp To t.Count - 1
            If t(i).Kind = TK.LP Then d += 1
            If t(i).Kind = TK.RP Then
                d -= 1
                If d = 0 Then Return i
            End If
        Next
        Return t.Count
    End Function

    ' arguments between the parenthesis at lp and its match
    Public Function SplitArgs(t As List(Of Tok), lp As Integer, close As Integer) As List(Of List(Of Tok))
        Dim r As New List(Of List(Of Tok)) From {New List(Of Tok)}
        Dim d = 0
        For i = lp + 1 To close - 1
            Dim k = t(i)
            If k.Kind = TK.LP Then d += 1
            If k.Kind = TK.RP Then d -= 1
            If k.Kind = TK.Comma AndAlso d = 0 Then r.Add(New List(Of Tok)) Else r(r.Count - 1).Add(k)
        Next
        Return r
    End Function

    ' ---------- types ----------
    Public Function MapType(t As List(Of Tok), ByRef i As Integer) As String
        Dim name = t(i).Name.ToUpperInvariant()
        i += 1
        Dim args As New List(Of String)
        If i < t.Count AndAlso t(i).Kind = TK.LP Then
            i += 1
            While i < t.Count AndAlso t(i).Kind <> TK.RP
                If t(i).Kind <> TK.Comma Then args.Add(t(i).Text)
                i += 1
            End While
            i += 1
        End If
        Dim a0 = If(args.Count > 0, args(0), Nothing)
        Select Case name
            Case "INT", "INTEGER" : Return "integer"
            ' TINYINT becomes smallint, so its range of 0 to 255 is not enforced, whereas SQL
            ' Server rejects negative values and values over 255 with an overflow error.
            Case "SMALLINT", "TINYINT" : Return "smallint"
            Case "BIGINT" : Return "bigint"
            Case "NUMERIC", "DECIMAL", "DEC"
                If args.Count = 0 Then Return "numeric(18,0)"
                Return "numeric(" & a0 & "," & If(args.Count > 1, args(1), "0") & ")"
            Case "MONEY" : Return "numeric(19,4)"
            Case "SMALLMONEY" : Return "numeric(10,4)"
            ' Any precision argument is ignored, so FLOAT(24) and below become double precision
            ' here, whereas SQL Server stores them as 4-byte real.
            Case "FLOAT", "DOUBLE" : Return "double precision"
            Case "REAL" : Return "real"
            Case "BIT" : Return "boolean"
            Case "CHAR", "NCHAR", "CHARACTER" : Return "char(" & If(a0, "1") & ")"
            Case "VARCHAR", "NVARCHAR", "SYSNAME"
                ' VARCHAR or NVARCHAR with no length becomes unbounded text, whereas SQL Server
                ' gives length 1 in a declaration and length 30 in CAST or CONVERT.
                If a0 Is Nothing OrElse a0.ToUpperInvariant() = "MAX" Then Return "text"
                Return "varchar(" & a0 & ")"
            Case "TEXT", "NTEXT", "XML" : Return "text"
            Case "DATETIME", "SMALLDATETIME", "DATETIME2" : Return "timestamp"
            Case "DATE" : Return "date"
            Case "TIME" : Return "time"
            Case "UNIQUEIDENTIFIER" : Return "uuid"
            Case "VARBINARY", "BINARY", "IMAGE" : Return "bytea"
            ' An unknown type name is passed through lowercased instead of being rejected as SQL
            ' Server does.
            Case Else : Return name.ToLowerInvariant()
        End Select
    End Function

    Public Function PgDbType(pg As String) As NpgsqlTypes.NpgsqlDbType
        If pg.StartsWith("numeric") Then Return NpgsqlTypes.NpgsqlDbType.Numeric
        If pg.StartsWith("char(") Then Return NpgsqlTypes.NpgsqlDbType.Char
        If pg.StartsWith("varchar") Then Return NpgsqlTypes.NpgsqlDbType.Varchar
        Select Case pg
            Case "integer" : Return NpgsqlTypes.NpgsqlDbType.Integer
            Case "smallint" : Return NpgsqlTypes.NpgsqlDbType.Smallint
            Case "bigint" : Return NpgsqlTypes.NpgsqlDbType.Bigint
            Case "double precision" : Return NpgsqlTypes.NpgsqlDbType.Double
            Case "real" : Return NpgsqlTypes.NpgsqlDbType.Real
            Case "boolean" : Return NpgsqlTypes.NpgsqlDbType.Boolean
            Case "timestamp" : Return NpgsqlTypes.NpgsqlDbType.Timestamp
            Case "date" : Return NpgsqlTypes.NpgsqlDbType.Date
            Case "text" : Return NpgsqlTypes.NpgsqlDbType.Text
            Case Else : Return NpgsqlTypes.NpgsqlDbType.Unknown
        End Select
    End Function

    ' CAST(expr AS type) as PostgreSQL should do it (expr already translated)
    Public Function CastTo(e As List(Of Tok), typeToks As List(Of Tok)) As List(Of Tok)
        Dim j = 0
        Dim pg = MapType(typeToks, j)
        Select Case typeToks(0).Name.ToUpperInvariant()
            Case "DATETIME", "SMALLDATETIME", "DATETIME2" : Return Seq("tsql_dt (", e, ")")
            Case "DATE" : Return Seq("CAST ( tsql_dt (", e, ") AS date )")
            Case "INT", "INTEGER", "SMALLINT", "TINYINT", "BIGINT" : Return Seq("CAST ( tsql_trunc (", e, ") AS " & pg & " )")
            Case Else : Return Seq("CAST (", e, "AS " & pg & " )")
        End Select
    End Function

    ' ---------- expressions ----------
    Public Function Translate(t As List(Of Tok), bind As Func(Of String, String)) As List(Of Tok)
        Dim r As New List(Of Tok)
        Dim i = 0
        While i < t.Count
            Dim k = t(i)
            If k.Kind = TK.Word AndAlso i + 1 < t.Count Then
                If k.IsW("DBO") AndAlso t(i + 1).Kind = TK.Dot Then i += 2 : Continue While
                If t(i + 1).Kind = TK.LP Then
                    Dim close = MatchParen(t, i + 1)
                    Dim args = SplitArgs(t, i + 1, close)
                    Dim done As List(Of Tok) = Nothing
                    Select Case k.Up
                        Case "CAST"
                            Dim inner = t.GetRange(i + 2, close - i - 2)
                            Dim asAt = -1, d = 0
                            For q = 0 To inner.Count - 1
                                If inner(q).Kind = TK.LP Then d += 1
                                If inner(q).Kind = TK.RP Then d -= 1
                                If d = 0 AndAlso inner(q).IsW("AS") Then asAt = q
                            Next
                            If asAt > 0 Then done = CastTo(Translate(inner.GetRange(0, asAt), bind), inner.GetRange(asAt + 1, inner.Count - asAt - 1))
                        Case "CONVERT"
                            If args.Count >= 2 Then
                                Dim e = Translate(args(1), bind)
                                If args.Count >= 3 Then e = Seq("tsql_style (", e, ",", Translate(args(2), bind), ")")
                                done = CastTo(e, args(0))
                            End If
                        Case "DATEPART"
                            If args.Count = 2 Then done = Seq("tsql_datepart ( '" & args(0)(0).Text.ToLowerInvariant() & "' ,", Translate(args(1), bind), ")")
                        Case "ISNULL" : done = Seq("tsql_isnull (", JoinArgs(args, bind), ")")
                        Case "SUBSTRING" : done = Seq("tsql_substring (", JoinArgs(args, bind), ")")
                    End Select
                    If done IsNot Nothing Then
                        r.AddRange(done) : i = close + 1 : Continue While
                    End If
                End If
            End If
            If k.Kind = TK.Var Then
                r.Add(New Tok(TK.Word, bind(k.Name))) : i += 1 : Continue While
            End If
            If k.Kind = TK.Str AndAlso k.Text.StartsWith("N", StringComparison.OrdinalIgnoreCase) Then k = New Tok(TK.Str, k.Text.Substring(1), k.Name)
            r.Add(k) : i += 1
        End While
        Return r
    End Function

    Private Function JoinArgs(args As List(Of List(Of Tok)), bind As Func(Of String, String)) As List(Of Tok)
        Dim r As New List(Of Tok)
        For a = 0 To args.Count - 1
            If a > 0 Then r.Add(New Tok(TK.Comma, ","))
            r.AddRange(Translate(args(a), bind))
        Next
        Return r
    End Function

    ' ---------- select lists ----------
    ' Rewrites 'alias' = expr / alias = expr / expr 'alias' into expr AS "alias" in every select list.
    ' names (when given) receives the output names of the first select list at the top:
    ' an alias as written, ChrW(1) & column for an unaliased column, "*" for a star, "" for an expression.
    Public Function FixSelects(t As List(Of Tok), names As List(Of String)) As List(Of Tok)
        Dim r As New List(Of Tok)
        Dim i = 0, d = 0
        While i < t.Count
            Dim k = t(i)
            If k.Kind = TK.LP Then d += 1
            If k.Kind = TK.RP Then d -= 1
            If Not k.IsW("SELECT") Then r.Add(k) : i += 1 : Continue While
            r.Add(k) : i += 1
            While i < t.Count AndAlso t(i).IsW("DISTINCT", "ALL")
                r.Add(t(i)) : i += 1
            End While
            ' SQL Server accepts SELECT TOP n, but here any TOP fails with error 102 before the
            ' select list is read.
            If i < t.Count AndAlso t(i).IsW("TOP") Then
                ' TOP n -> LIMIT is not needed by the program; keep the count for a LIMIT at the end
                Throw New TsqlError(102, "TOP is not supported by this server")
            End If
            Dim items As New List(Of List(Of Tok)) From {New List(Of Tok)}
            Dim dd = 0
            While i < t.Count
                Dim x = t(i)
                If dd = 0 AndAlso (x.Kind = TK.RP OrElse x.Kind = TK.Semi OrElse (x.Kind = TK.Word AndAlso ListEnd.Contains(x.Up))) Then Exit While
                If x.Kind = TK.LP Then dd += 1
                If x.Kind = TK.RP Then dd -= 1
                If x.Kind = TK.Comma AndAlso dd = 0 Then items.Add(New List(Of Tok)) Else items(items.Count - 1).Add(x)
                i += 1
            End While
            For n = 0 To items.Count - 1
                If n > 0 Then r.Add(New Tok(TK.Comma, ","))
                Dim nm As String = ""
                r.AddRange(FixItem(items(n), nm))
                If names IsNot Nothing AndAlso d = 0 Then names.Add(nm)
            Next
            If d = 0 Then names = Nothing
        End While
        Return r
    End Function

    Private Function FixItem(it0 As List(Of Tok), ByRef name As String) As List(Of Tok)
        Dim it = FixSelects(it0, Nothing)
        Dim n = it.Count
        name = ""
        If n = 0 Then Return it
        If n >= 3 AndAlso (it(0).Kind = TK.Str OrElse it(0).Kind = TK.Word OrElse it(0).Kind = TK.Quoted) AndAlso it(1).Kind = TK.Op AndAlso it(1).Text = "=" Then
            name = it(0).Name
            Return Seq(it.GetRange(2, n - 2), New List(Of Tok) From {New Tok(TK.Word, "AS"), QuotedTok(name)})
        End If
        Dim last = it(n - 1)
        Dim nameLike = last.Kind = TK.Word OrElse last.Kind = TK.Quoted OrElse last.Kind = TK.Str
        If n >= 2 AndAlso nameLike AndAlso it(n - 2).IsW("AS") Then
            name = last.Name : it(n - 1) = QuotedTok(name) : Return it
        End If
        If n >= 2 AndAlso nameLike AndAlso Not last.IsW("END", "NULL") Then
            Dim p = it(n - 2)
            If p.Kind = TK.RP OrElse p.Kind = TK.Quoted OrElse p.Kind = TK.Num OrElse p.Kind = TK.Str OrElse p.Kind = TK.Var OrElse (p.Kind = TK.Word AndAlso Not NotAliasPrev.Contains(p.Up)) Then
                If Not (p.Kind = TK.Str AndAlso last.Kind = TK.Str) Then
                    name = last.Name : it(n - 1) = QuotedTok(name) : Return it
                End If
            End If
        End If
        If last.Kind = TK.Op AndAlso last.Text = "*" AndAlso (n = 1 OrElse it(n - 2).Kind = TK.Dot) Then
            name = "*"
        ElseIf (last.Kind = TK.Word OrElse last.Kind = TK.Quoted) AndAlso (n = 1 OrElse it(n - 2).Kind = TK.Dot) AndAlso Not last.IsW("NULL") Then
            name = ChrW(1) & last.Name
        End If
        Return it
    End Function

    ' ---------- statements ----------
    Public Function Parse(t As List(Of Tok)) As List(Of Stmt)
        Dim p = 0
        Dim r As New List(Of Stmt)
        While p < t.Count
            If t(p).Kind = TK.Semi Then p += 1 : Continue While
            If t(p).IsW("END") Then Throw New TsqlError(156, "Incorrect syntax near the keyword 'END'.")
            r.Add(ParseOne(t, p))
        End While
        Return r
    End Function

    Private Function ParseOne(t As List(Of Tok), ByRef p As Integer) As Stmt
        While p < t.Count AndAlso t(p).Kind = TK.Semi
            p += 1
        End While
        If p >= t.Count Then Return New Stmt With {.Kind = "S"c, .Toks = New List(Of Tok)}
        Dim k = t(p)
        If k.IsW("BEGIN") AndAlso Not (p + 1 < t.Count AndAlso t(p + 1).IsW("TRAN", "TRANSACTION")) Then
            Dim b As New Stmt With {.Kind = "B"c}
            p += 1
            While p < t.Count AndAlso Not t(p).IsW("END")
                If t(p).Kind = TK.Semi Then p += 1 : Continue While
                b.Body.Add(ParseOne(t, p))
            End While
            If p >= t.Count Then Throw New TsqlError(102, "Incorrect syntax: BEGIN without END.")
            p += 1
            Return b
        End If
        If k.IsW("IF") Then
            p += 1
            Dim s As New Stmt With {.Kind = "I"c, .Toks = Collect(t, p, "IF")}
            s.ThenS = ParseOne(t, p)
            While p < t.Count AndAlso t(p).Kind = TK.Semi
                p += 1
            End While
            If p < t.Count AndAlso t(p).IsW("ELSE") Then
                p += 1
                s.ElseS = ParseOne(t, p)
            End If
            Return s
        End If
        Dim st = p
        p += 1
        Dim rest = Collect(t, p, k.Up)
        rest.Insert(0, t(st))
        Return New Stmt With {.Kind = "S"c, .Toks = rest}
    End Function

    ' tokens of the current statement from p up to the start of the next one
    Private Function Collect(t As List(Of Tok), ByRef p As Integer, first As String) As List(Of Tok)
        Dim r As New List(Of Tok)
        Dim d = 0, caseD = 0
        Dim sawSet = False, sawBody = False
        While p < t.Count
            Dim k = t(p)
            If d = 0 AndAlso k.Kind = TK.Semi Then Exit While
            If k.Kind = TK.Word Then
                Dim u = k.Up
                If d = 0 AndAlso caseD = 0 AndAlso Starters.Contains(u) Then
                    Dim prev = If(r.Count > 0, r(r.Count - 1), Nothing)
                    Dim cont = False
                    If prev IsNot Nothing AndAlso prev.IsW("UNION", "ALL", "EXCEPT", "INTERSECT", "ON") Then cont = True
                    If u = "SELECT" AndAlso first = "INSERT" AndAlso Not sawBody Then cont = True : sawBody = True
                    If u = "SELECT" AndAlso first = "CREATE" AndAlso prev IsNot Nothing AndAlso prev.IsW("AS") Then cont = True
                    If u = "SET" AndAlso first = "UPDATE" AndAlso Not sawSet Then cont = True : sawSet = True
                    If Not cont Then Exit While
                End If
                If u = "VALUES" AndAlso d = 0 Then sawBody = True
                If u = "CASE" Then caseD += 1
                If u = "END" AndAlso caseD > 0 Then caseD -= 1
            End If
            If k.Kind = TK.LP Then d += 1
            If k.Kind = TK.RP Then d -= 1
            r.Add(k) : p += 1
        End While
        Return r
    End Function
End Module
