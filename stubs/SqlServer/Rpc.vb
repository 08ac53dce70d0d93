' Stand-in for Microsoft SQL Server: typed RPC parameters (sp_executesql) as PostgreSQL parameters.
' Strings are sent to PostgreSQL untyped, so that it reads them as the number or date their use needs,
' as SQL Server converts nvarchar parameters implicitly.

Public Module RpcParam
    ''' <summary>
    ''' Decodes one RPC parameter from its TDS type byte into a VarInfo, with a PostgreSQL type for
    ''' numbers, bits and dates and Unknown for strings and GUIDs; a null leaves Value as Nothing.
    ''' </summary>
    Public Function Read(r As TdsReader) As VarInfo
        Dim t = r.U8()
        Dim v As New VarInfo With {.DbType = NpgsqlTypes.NpgsqlDbType.Unknown}
        Dim len As Integer
        Select Case t
            Case &HE7, &HA7, &HAF, &HEF, &H63, &H23, &H62  ' nvarchar varchar char nchar ntext text
                Dim b As Byte()
                If t = &H63 OrElse t = &H23 Then
                    r.I32() : r.Bytes(5)
                    len = r.I32()
                    b = If(len = -1, Nothing, r.Bytes(len))
                Else
                    Dim max = r.U16()
                    r.Bytes(5)
                    If max = &HFFFF Then
                        b = ReadPlp(r)
                    Else
                        len = r.U16()
                        b = If(len = &HFFFF, Nothing, r.Bytes(len))
                    End If
                End If
                ' varchar, char and text bytes are decoded as Latin-1 whatever collation the five
                ' skipped bytes carry, whereas SQL Server uses the collation's code page.
                If b IsNot Nothing Then v.Value = If(t = &HE7 OrElse t = &HEF OrElse t = &H63, Encoding.Unicode.GetString(b), Encoding.Latin1.GetString(b))
            Case &H26, &H30, &H34, &H38, &H7F   ' INTN and fixed ints
                If t = &H26 Then r.U8() : len = r.U8() Else len = If(t = &H30, 1, If(t = &H34, 2, If(t = &H38, 4, 8)))
                v.DbType = If(len <= 2, NpgsqlTypes.NpgsqlDbType.Smallint, If(len = 4, NpgsqlTypes.NpgsqlDbType.Integer, NpgsqlTypes.NpgsqlDbType.Bigint))
                Select Case len
                    Case 1 : v.Value = CShort(r.U8())
                    Case 2 : v.Value = CShort(BitConverter.ToInt16(r.Bytes(2), 0))
                    Case 4 : v.Value = r.I32()
                    Case 8 : v.Value = r.I64()
                End Select
            Case &H6A, &H6C                     ' decimal, numeric
                r.U8() : r.U8()
                Dim scale = r.U8()
                v.DbType = NpgsqlTypes.NpgsqlDbType.Numeric
                len = r.U8()
                If len > 0 Then
                    Dim neg = r.U8() = 0
                    Dim mag = New System.Numerics.BigInteger(r.Bytes(len - 1).Concat({CByte(0)}).ToArray())
                    ' A magnitude over Decimal's 28 or so digits, or a scale above 28, overflows
                    ' here and the call fails, while SQL Server accepts decimal parameters up to
                    ' precision 38.
                    Dim d = CDec(mag) / CDec(Math.Pow(10, scale))
                    d = Math.Round(d, scale)
                    v.Value = If(neg, -d, d)
                End If
            Case &H6D, &H3E, &H3B               ' float
                len = If(t = &H6D, r.U8(), If(t = &H3E, 8, 4))
                If t = &H6D Then len = r.U8()
                v.DbType = NpgsqlTypes.NpgsqlDbType.Double
                If len = 4 Then v.Value = CDbl(BitConverter.ToSingle(r.Bytes(4), 0))
                If len = 8 Then v.Value = BitConverter.ToDouble(r.Bytes(8), 0)
            Case &H68, &H32                     ' bit
                len = 1
                If t = &H68 Then r.U8() : len = r.U8()
                v.DbType = NpgsqlTypes.NpgsqlDbType.Boolean
                If len = 1 Then v.Value = r.U8() <> 0
            Case &H6F, &H3D, &H3A               ' datetime, smalldatetime
                len = If(t = &H3D, 8, 4)
                If t = &H6F Then r.U8() : len = r.U8()
                v.DbType = NpgsqlTypes.NpgsqlDbType.Timestamp
                If len = 8 Then
                    Dim days = r.I32(), ticks = r.I32()
                    v.Value = New DateTime(1900, 1, 1).AddDays(days).AddTicks(CLng(Math.Round(ticks * 10000000.0 / 300)))
                ElseIf len = 4 Then
                    Dim days = r.U16(), mins = r.U16()
                    v.Value = New DateTime(1900, 1, 1).AddDays(days).AddMinutes(mins)
                End If
            Case &H6E, &H3C, &H7A               ' money
                len = If(t = &H3C, 8, 4)
                If t = &H6E Then r.U8() : len = r.U8()
                v.DbType = NpgsqlTypes.NpgsqlDbType.Numeric
                If len = 8 Then
                    Dim hi = CLng(r.I32()), lo = CLng(r.I32()) And &HFFFFFFFFL
                    v.Value = CDec((hi << 32) Or lo) / 10000D
                ElseIf len = 4 Then
                    v.Value = CDec(r.I32()) / 10000D
                End If
            Case &H28, &H2A                     ' date, datetime2
                Dim scale = If(t = &H2A, r.U8(), 0)
                len = r.U8()
                v.DbType = NpgsqlTypes.NpgsqlDbType.Timestamp
                If len > 0 Then
                    Dim tb = r.Bytes(len)
                    Dim tl = len - 3, ticks As Long = 0
                    For q = tl - 1 To 0 Step -1
                        ticks = (ticks << 8) Or tb(q)
                    Next
                    Dim days = tb(tl) Or (CInt(tb(tl + 1)) << 8) Or (CInt(tb(tl + 2)) << 16)
                    v.Value = New DateTime(1, 1, 1).AddDays(days).AddTicks(ticks * CLng(Math.Pow(10, 7 - scale)))
                End If
            Case &H24                            ' uniqueidentifier
                r.U8() : len = r.U8()
                If len = 16 Then v.Value = New Guid(r.Bytes(16)).ToString()
            Case Else
                Throw New TsqlError(8009, "Parameter type 0x" & t.ToString("X2") & " is not supported by this server.")
        End Select
        If v.Value Is Nothing AndAlso v.DbType = NpgsqlTypes.NpgsqlDbType.Unknown Then v.Value = Nothing
        Return v
    End Function

    Private Function ReadPlp(r As TdsReader) As Byte()
        Dim total = r.I64()
        If total = -1 Then Return Nothing
        Dim ms As New MemoryStream()
        Do
            Dim n = r.I32()
            If n = 0 Then Exit Do
            ms.Write(r.Bytes(n), 0, n)
        Loop
        Return ms.ToArray()
    End Function
End Module
