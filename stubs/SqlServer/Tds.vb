' Stand-in for Microsoft SQL Server: TDS 7.4 packets and tokens (the part of the protocol that
' System.Data.SqlClient uses: PRELOGIN, LOGIN7, SQL batch, RPC, transaction manager, attention).

Public Module TdsConst
    Public Const PktBatch As Byte = 1, PktRpc As Byte = 3, PktReply As Byte = 4, PktAttention As Byte = 6
    Public Const PktTm As Byte = 14, PktLogin As Byte = 16, PktPrelogin As Byte = 18
    Public Const DoneMore As Integer = 1, DoneError As Integer = 2, DoneCount As Integer = &H10, DoneAttn As Integer = &H20
    Public Const TokDone As Byte = &HFD, TokDoneProc As Byte = &HFE, TokDoneInProc As Byte = &HFF
    Public ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
End Module

' One message read from the client (possibly several packets).
Public Class TdsMessage
    Public Type As Byte
    Public Status As Byte
    Public Data As Byte()
End Class

Public Class TdsPacketIO
    Private ReadOnly s As Stream
    Public PacketSize As Integer = 4096

    Public Sub New(stream As Stream)
        s = stream
    End Sub

    Private Function ReadExact(buf As Byte(), off As Integer, n As Integer) As Boolean
        While n > 0
            Dim r = s.Read(buf, off, n)
            If r <= 0 Then Return False
            off += r : n -= r
        End While
        Return True
    End Function

    Public Function ReadMessage() As TdsMessage
        Dim ms As New MemoryStream()
        Dim msg As New TdsMessage()
        Dim first = True
        Do
            Dim h(7) As Byte
            If Not ReadExact(h, 0, 8) Then Return Nothing
            Dim len = (CInt(h(2)) << 8) Or h(3)
            Dim body(len - 9) As Byte
            If len > 8 AndAlso Not ReadExact(body, 0, len - 8) Then Return Nothing
            If first Then msg.Type = h(0) : msg.Status = h(1) : first = False
            ms.Write(body, 0, len - 8)
            If (h(1) And 1) <> 0 Then Exit Do
        Loop
        msg.Data = ms.ToArray()
        Return msg
    End Function

    Public Sub Send(type As Byte, payload As Byte())
        Dim max = PacketSize - 8
        Dim off = 0, id = 1
        Do
            Dim n = Math.Min(max, payload.Length - off)
            Dim last = off + n >= payload.Length
            Dim p(n + 7) As Byte
            p(0) = type : p(1) = If(last, CByte(1), CByte(0))
            p(2) = CByte((n + 8) >> 8) : p(3) = CByte((n + 8) And 255)
            ' Header bytes 4–5 are left zero in every packet, whereas SQL Server puts the
            ' session's SPID there in its replies.
            p(6) = CByte(id And 255)
            Buffer.BlockCopy(payload, off, p, 8, n)
            s.Write(p, 0, p.Length)
            off += n : id += 1
            If last Then Exit Do
        Loop
        s.Flush()
    End Sub
End Class

' Reads the fields of a client message.
Public Class TdsReader
    Public ReadOnly B As Byte()
    Public Pos As Integer

    Public Sub New(data As Byte(), Optional start As Integer = 0)
        B = data : Pos = start
    End Sub

    Public ReadOnly Property AtEnd As Boolean
        Get
            Return Pos >= B.Length
        End Get
    End Property
    Public Function U8() As Integer
        Pos += 1 : Return B(Pos - 1)
    End Function
    Public Function U16() As Integer
        Pos += 2 : Return B(Pos - 2) Or (CInt(B(Pos - 1)) << 8)
    End Function
    Public Function I32() As Integer
        Pos += 4 : Return BitConverter.ToInt32(B, Pos - 4)
    End Function
    Public Function I64() As Long
        Pos += 8 : Return BitConverter.ToInt64(B, Pos - 8)
    End Function
    Public Function Bytes(n As Integer) As Byte()
        Dim r(n - 1) As Byte
        Buffer.BlockCopy(B, Pos, r, 0, n) : Pos += n
        Return r
    End Function
    Public Function UStr(chars As Integer) As String
        Dim r = Encoding.Unicode.GetString(B, Pos, chars * 2) : Pos += chars * 2
        Return r
    End Function
    Public Function BVarChar() As String
        Return UStr(U8())
    End Function
    ' ALL_HEADERS: returns the transaction descriptor (0 when none)
    Public Function SkipAllHeaders() As Long
        Dim start = Pos
        Dim total = I32()
        Dim desc As Long = 0
        While Pos < start + total
            Dim hstart = Pos
            Dim hlen = I32()
            Dim htype = U16()
            If htype = 2 Then desc = I64()
            Pos = hstart + hlen
        End While
        Pos = start + total
        Return desc
    End Function
End Class

' Column of a result set as sent in COLMETADATA.
Public Class TdsColumn
    Public Name As String
    Public Kind As Char   ' I int, D decimal, S string, T datetime, F float, B bit
    Public Size As Integer
    Public Prec As Integer
    Public Scale As Integer
    Public Plp As Boolean
End Class

' Builds the tokens of a reply.
Public Class TdsWriter
    Public ReadOnly Buf As New MemoryStream()

    Public Sub U8(v As Integer)
        Buf.WriteByte(CByte(v And 255))
    End Sub
    Public Sub U16(v As Integer)
        U8(v) : U8(v >> 8)
    End Sub
    Public Sub I32(v As Integer)
        Buf.Write(BitConverter.GetBytes(v), 0, 4)
    End Sub
    Public Sub I64(v As Long)
        Buf.Write(BitConverter.GetBytes(v), 0, 8)
    End Sub
    Public Sub Raw(b As Byte())
        Buf.Write(b, 0, b.Length)
    End Sub
    Public Sub BVarChar(s As String)
        s = If(s, "")
        If s.Length > 255 Then s = s.Substring(0, 255)
        U8(s.Length) : Raw(Encoding.Unicode.GetBytes(s))
    End Sub
    Public Sub UsVarChar(s As String)
        s = If(s, "")
        If s.Length > 4000 Then s = s.Substring(0, 4000)
        U16(s.Length) : Raw(Encoding.Unicode.GetBytes(s))
    End Sub

    Public Function TakeBytes() As Byte()
        Dim r = Buf.ToArray()
        Buf.SetLength(0)
        Return r
    End Function

    ' ENVCHANGE with B_VARCHAR values
    Public Sub EnvString(type As Integer, newV As String, oldV As String)
        Dim body As New TdsWriter()
        body.U8(type) : body.BVarChar(newV) : body.BVarChar(oldV)
        Dim b = body.TakeBytes()
        U8(&HE3) : U16(b.Length) : Raw(b)
    End Sub
    ' ENVCHANGE with B_VARBYTE values (collation, transactions)
    Public Sub EnvBytes(type As Integer, newV As Byte(), oldV As Byte())
        Dim n = If(newV Is Nothing, 0, newV.Length), o = If(oldV Is Nothing, 0, oldV.Length)
        U8(&HE3) : U16(3 + n + o) : U8(type)
        U8(n) : If n > 0 Then Raw(newV)
        U8(o) : If o > 0 Then Raw(oldV)
    End Sub

    Public Sub LoginAck()
        Dim prog = "Microsoft SQL Server"
        U8(&HAD) : U16(1 + 4 + 1 + prog.Length * 2 + 4)
        U8(1) : Raw(New Byte() {&H74, 0, 0, 4})
        BVarChar(prog)
        Raw(New Byte() {15, 0, 7, &HD0})
    End Sub

    Public Sub Done(token As Byte, status As Integer, curCmd As Integer, count As Long)
        U8(token) : U16(status) : U16(curCmd) : I64(count)
    End Sub

    Public Sub ReturnStatus(v As Integer)
        U8(&H79) : I32(v)
    End Sub

    Public Sub ErrorToken(number As Integer, msg As String, cls As Integer, Optional token As Byte = &HAA)
        Dim body As New TdsWriter()
        ' The state is always 1, the server name is fixed, the procedure name is empty and the
        ' line number is always 1, whereas SQL Server reports the real state, its own server name,
        ' the procedure and the line of the failing statement.
        body.I32(number) : body.U8(1) : body.U8(cls)
        body.UsVarChar(msg) : body.BVarChar("ELRIVO") : body.BVarChar("") : body.I32(1)
        Dim b = body.TakeBytes()
        U8(token) : U16(b.Length) : Raw(b)
    End Sub

    Public Sub ColMetadata(cols As List(Of TdsColumn))
        U8(&H81) : U16(cols.Count)
        For Each c In cols
            ' Every column gets user type 0 and the same flags value 9, whatever its nullability,
            ' whereas SQL Server sets these flags from each column's definition.
            I32(0) : U16(&H9)  ' user type; flags: nullable, updateable unknown
            Select Case c.Kind
                Case "I"c : U8(&H26) : U8(c.Size)
                Case "D"c : U8(&H6A) : U8(DecLen(c.Prec)) : U8(c.Prec) : U8(c.Scale)
                ' Every datetime-like column is described as DATETIMN with length 8, whereas SQL
                ' Server uses length 4 for smalldatetime and a separate type for datetime2.
                Case "T"c : U8(&H6F) : U8(8)
                Case "F"c : U8(&H6D) : U8(8)
                Case "B"c : U8(&H68) : U8(1)
                ' Every string column is described as nvarchar with one fixed collation and a
                ' length of 8000 or PLP, whereas SQL Server reports each column's declared type
                ' (such as varchar or char) and its declared length.
                Case Else : U8(&HE7) : U16(If(c.Plp, &HFFFF, 8000)) : Raw(Collation)
            End Select
            BVarChar(c.Name)
        Next
    End Sub

    Public Shared Function DecLen(prec As Integer) As Integer
        If prec <= 9 Then Return 5
        If prec <= 19 Then Return 9
        If prec <= 28 Then Return 13
        Return 17
    End Function

    Public Sub Row(cols As List(Of TdsColumn), vals As Object())
        U8(&HD1)
        For i = 0 To cols.Count - 1
            Value(cols(i), vals(i))
        Next
    End Sub

    Private Sub Value(c As TdsColumn, v As Object)
        Dim isNull = v Is Nothing OrElse TypeOf v Is DBNull
        Select Case c.Kind
            Case "I"c
                If isNull Then U8(0) : Return
                U8(c.Size)
                Dim l = Convert.ToInt64(v)
                Select Case c.Size
                    Case 1 : U8(CInt(l))
                    Case 2 : U16(CInt(l))
                    Case 4 : I32(CInt(l))
                    Case Else : I64(l)
                End Select
            Case "D"c
                If isNull Then U8(0) : Return
                Dim n = DecLen(c.Prec)
                Dim bi = Scaled(CDec(v), c.Scale)
                U8(n) : U8(If(bi.Sign < 0, 0, 1))
                Dim mag = System.Numerics.BigInteger.Abs(bi).ToByteArray()
                Dim b(n - 2) As Byte
                Buffer.BlockCopy(mag, 0, b, 0, Math.Min(mag.Length, n - 1))
                Raw(b)
            Case "T"c
                If isNull Then U8(0) : Return
                Dim d = CDate(v)
                Dim days = (d.Date - New DateTime(1900, 1, 1)).Days
                Dim t = CLng(Math.Round(d.TimeOfDay.Ticks * 300.0 / 10000000.0))
                If t >= 300L * 86400 Then days += 1 : t = 0
                U8(8) : I32(days) : I32(CInt(t))
            Case "F"c
                If isNull Then U8(0) : Return
                U8(8) : Raw(BitConverter.GetBytes(Convert.ToDouble(v)))
            Case "B"c
                If isNull Then U8(0) : Return
                U8(1) : U8(If(CBool(v), 1, 0))
            Case Else
                If c.Plp Then
                    If isNull Then I64(-1) : Return
                    Dim b = Encoding.Unicode.GetBytes(CStr(v))
                    I64(b.Length)
                    If b.Length > 0 Then I32(b.Length) : Raw(b)
                    I32(0)
                Else
                    If isNull Then U16(&HFFFF) : Return
                    Dim b = Encoding.Unicode.GetBytes(CStr(v))
                    U16(b.Length) : Raw(b)
                End If
        End Select
    End Sub

    ' unscaled integer of d at the given scale (rounded half away from zero)
    Public Shared Function Scaled(d As Decimal, scale As Integer) As System.Numerics.BigInteger
        Dim bits = Decimal.GetBits(d)
        Dim sc = (bits(3) >> 16) And 255
        Dim mag = (New System.Numerics.BigInteger(CLng(bits(2)) And &HFFFFFFFFL) << 64) Or (New System.Numerics.BigInteger(CLng(bits(1)) And &HFFFFFFFFL) << 32) Or New System.Numerics.BigInteger(CLng(bits(0)) And &HFFFFFFFFL)
        If scale >= sc Then
            mag *= System.Numerics.BigInteger.Pow(10, scale - sc)
        Else
            Dim div = System.Numerics.BigInteger.Pow(10, sc - scale)
            Dim rmd As System.Numerics.BigInteger
            Dim q = System.Numerics.BigInteger.DivRem(mag, div, rmd)
            If rmd * 2 >= div Then q += 1
            mag = q
        End If
        Return If(bits(3) < 0, -mag, mag)
    End Function

    Public Shared Function ScaleOf(d As Decimal) As Integer
        Return (Decimal.GetBits(d)(3) >> 16) And 255
    End Function
End Class
