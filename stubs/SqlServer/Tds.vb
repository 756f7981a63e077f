' Stands in for SQL Server: the TDS 7.4 wire format as System.Data.SqlClient speaks it (packets,
' PRELOGIN/LOGIN7, RPC parameters, and the result tokens written back).

Public Enum ColKind
    Int
    Bit
    Float
    Dec
    DateTime
    NVarChar
    VarBinary
End Enum

Public Class Col
    Public Name As String
    Public Kind As ColKind
    Public Size As Integer      ' Int/Float: bytes; Dec: scale; NVarChar/VarBinary: -1 for MAX
End Class

Public Class TdsStream
    Private ReadOnly s As Stream
    Public PacketSize As Integer = 4096
    Public Spid As Integer

    Public Sub New(stream As Stream)
        s = stream
    End Sub

    ''' <summary>One message (all packets up to end-of-message); Nothing at end of stream.</summary>
    Public Function Read(ByRef type As Byte, ByRef status As Byte) As Byte()
        Dim ms As New MemoryStream, head(7) As Byte
        Do
            If Not Fill(head, 8) Then Return Nothing
            type = head(0) : status = head(1)
            Dim len = head(2) * 256 + head(3) - 8, body(Math.Max(len, 0) - 1) As Byte
            If Not Fill(body, len) Then Return Nothing
            ms.Write(body, 0, len)
        Loop Until (status And 1) = 1
        Return ms.ToArray()
    End Function

    Private Function Fill(b As Byte(), n As Integer) As Boolean
        Dim off = 0
        While off < n
            Dim k = s.Read(b, off, n - off)
            If k <= 0 Then Return False
            off += k
        End While
        Return True
    End Function

    Public Sub Send(type As Byte, data As Byte())
        Dim max = PacketSize - 8, off = 0, id = 1
        Do
            Dim n = Math.Min(max, data.Length - off), last = off + n >= data.Length
            Dim head As Byte() = {type, CByte(If(last, 1, 0)), CByte((n + 8) >> 8), CByte((n + 8) And 255), CByte(Spid >> 8), CByte(Spid And 255), CByte(id And 255), 0}
            s.Write(head, 0, 8) : s.Write(data, off, n)
            off += n : id += 1
            If last Then Exit Do
        Loop
        s.Flush()
    End Sub
End Class

''' <summary>Reads the fields of a client message.</summary>
Public Class TdsReader
    Public ReadOnly B As Byte()
    Public Pos As Integer
    Public LastCol As Col
    Public Sub New(data As Byte())
        B = data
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
        Pos += 2 : Return BitConverter.ToUInt16(B, Pos - 2)
    End Function
    Public Function I32() As Integer
        Pos += 4 : Return BitConverter.ToInt32(B, Pos - 4)
    End Function
    Public Function I64() As Long
        Pos += 8 : Return BitConverter.ToInt64(B, Pos - 8)
    End Function
    Public Function Bytes(n As Integer) As Byte()
        Dim r(n - 1) As Byte
        Array.Copy(B, Pos, r, 0, n) : Pos += n
        Return r
    End Function
    Public Function UStr(chars As Integer) As String
        Pos += chars * 2 : Return Encoding.Unicode.GetString(B, Pos - chars * 2, chars * 2)
    End Function
    ''' <summary>Skips ALL_HEADERS (TDS 7.2+).</summary>
    Public Sub SkipHeaders()
        Dim n = BitConverter.ToInt32(B, Pos)
        If n >= 4 AndAlso n <= B.Length - Pos Then Pos += n
    End Sub
    Public Function Plp() As Byte()
        Dim total = I64()
        If total = -1 Then Return Nothing
        Dim ms As New MemoryStream
        Do
            Dim n = I32()
            If n = 0 Then Exit Do
            ms.Write(B, Pos, n) : Pos += n
        Loop
        Return ms.ToArray()
    End Function

    ''' <summary>A parameter's TYPE_INFO and value, as a .NET value (DBNull for NULL); LastCol gets its type.</summary>
    Public Function Value() As Object
        Dim t = U8()
        LastCol = New Col With {.Kind = ColKind.NVarChar, .Size = If(t = &HE7 OrElse t = &HEF OrElse t = &HA7 OrElse t = &HAF, B(Pos) + B(Pos + 1) * 256, -1)}
        Select Case t
            Case &H30, &H34, &H38, &H7F, &H26 : LastCol.Kind = ColKind.Int : LastCol.Size = If(t = &H26, B(Pos), If(t = &H30, 1, If(t = &H34, 2, If(t = &H38, 4, 8))))
            Case &H32, &H68 : LastCol.Kind = ColKind.Bit
            Case &H3B, &H3E, &H6D : LastCol.Kind = ColKind.Float : LastCol.Size = If(t = &H6D, B(Pos), If(t = &H3B, 4, 8))
            Case &H3D, &H6F, &H28, &H2A, &H2B : LastCol.Kind = ColKind.DateTime
            Case &H6A, &H6C, &H6E : LastCol.Kind = ColKind.Dec : LastCol.Size = If(t = &H6E, 4, B(Pos + 2))
            Case &HA5, &HAD, &H22 : LastCol.Kind = ColKind.VarBinary : LastCol.Size = If(t = &H22 OrElse B(Pos) + B(Pos + 1) * 256 = &HFFFF, -1, 0)
        End Select
        If LastCol.Kind = ColKind.NVarChar Then LastCol.Size = If(LastCol.Size = &HFFFF, -1, 0)
        Select Case t
            Case &H30 : Return CByte(U8())
            Case &H34 : Return CShort(U16())
            Case &H38 : Return I32()
            Case &H7F : Return I64()
            Case &H32 : Return U8() <> 0
            Case &H3B : Pos += 4 : Return BitConverter.ToSingle(B, Pos - 4)
            Case &H3E : Pos += 8 : Return BitConverter.ToDouble(B, Pos - 8)
            Case &H3D : Return FromDateTime(8)
            Case &H26, &H68, &H6D, &H6F, &H6E, &H24
                U8()
                Dim n = U8()
                If n = 0 Then Return DBNull.Value
                Select Case t
                    Case &H26 : Return If(n = 1, CObj(CByte(U8())), If(n = 2, CObj(CShort(U16())), If(n = 4, CObj(I32()), CObj(I64()))))
                    Case &H68 : Return U8() <> 0
                    Case &H6D : Pos += n : Return If(n = 4, CDbl(BitConverter.ToSingle(B, Pos - 4)), BitConverter.ToDouble(B, Pos - 8))
                    Case &H6F : Return FromDateTime(n)
                    Case &H6E
                        If n = 4 Then Return I32() / 10000D
                        Dim hi As Long = I32(), lo As Long = CUInt(I32() And &HFFFFFFFFL)
                        Return ((hi << 32) Or lo) / 10000D
                    Case Else : Return New Guid(Bytes(16))
                End Select
            Case &H6A, &H6C
                U8() : U8()
                Dim scale = U8(), n = U8()
                If n = 0 Then Return DBNull.Value
                Dim sign = U8(), m = Bytes(n - 1), p(15) As Byte
                Array.Copy(m, p, Math.Min(16, m.Length))
                Return New Decimal(BitConverter.ToInt32(p, 0), BitConverter.ToInt32(p, 4), BitConverter.ToInt32(p, 8), sign = 0, CByte(scale))
            Case &H28, &H29, &H2A, &H2B
                Dim scale = If(t = &H28, 0, U8()), n = U8()
                If n = 0 Then Return DBNull.Value
                Dim tb = If(t = &H28, 0, If(scale <= 2, 3, If(scale <= 4, 4, 5))), ticks As Long = 0
                For k = tb - 1 To 0 Step -1 : ticks = ticks * 256 + B(Pos + k) : Next
                Pos += tb
                ticks *= CLng(Math.Pow(10, 7 - scale))
                If t = &H29 Then Return New TimeSpan(ticks)
                Dim days = B(Pos) + B(Pos + 1) * 256 + B(Pos + 2) * 65536
                Pos += 3
                Dim d = New DateTime(1, 1, 1).AddDays(days).AddTicks(ticks)
                If t = &H2B Then d = d.AddMinutes(CShort(U16()))
                Return d
            Case &HE7, &HEF, &HA7, &HAF, &HA5, &HAD
                Dim max = U16()
                If t <> &HA5 AndAlso t <> &HAD Then Pos += 5
                Dim data As Byte()
                If max = &HFFFF Then
                    data = Plp()
                Else
                    Dim n = U16()
                    data = If(n = &HFFFF, Nothing, Bytes(n))
                End If
                If data Is Nothing Then Return DBNull.Value
                If t = &HA5 OrElse t = &HAD Then Return data
                Return If(t = &HE7 OrElse t = &HEF, Encoding.Unicode.GetString(data), Encoding.GetEncoding(1252).GetString(data))
            Case &H63, &H23, &H22
                I32()
                If t <> &H22 Then Pos += 5
                Dim n = I32()
                If n = -1 Then Return DBNull.Value
                Dim data = Bytes(n)
                Return If(t = &H22, CObj(data), If(t = &H63, Encoding.Unicode.GetString(data), Encoding.GetEncoding(1252).GetString(data)))
            Case &HF1
                If U8() = 1 Then UStr(U8()) : UStr(U8()) : UStr(U16())
                Dim data = Plp()
                Return If(data Is Nothing, CObj(DBNull.Value), Encoding.Unicode.GetString(data))
        End Select
        Throw New NotSupportedException("Parameter type 0x" & t.ToString("X2") & " is not supported.")
    End Function

    Private Function FromDateTime(n As Integer) As DateTime
        If n = 4 Then Return New DateTime(1900, 1, 1).AddDays(U16()).AddMinutes(U16())
        Dim days = I32(), ticks = CUInt(I32() And &HFFFFFFFFL)
        Return New DateTime(1900, 1, 1).AddDays(days).AddMilliseconds(Math.Round(ticks * 10 / 3.0))
    End Function
End Class

''' <summary>Builds the token stream of one reply.</summary>
Public Class TdsWriter
    Public ReadOnly Ms As New MemoryStream
    Private ReadOnly w As BinaryWriter

    Public Sub New()
        w = New BinaryWriter(Ms)
    End Sub
    Public Sub U8(v As Integer)
        w.Write(CByte(v))
    End Sub
    Public Sub U16(v As Integer)
        w.Write(CUShort(v))
    End Sub
    Public Sub BStr(s As String)
        U8(s.Length) : w.Write(Encoding.Unicode.GetBytes(s))
    End Sub
    Private Sub Token(type As Integer, body As Byte())
        U8(type) : U16(body.Length) : w.Write(body)
    End Sub
    Private Shared Function Build(f As Action(Of TdsWriter)) As Byte()
        Dim t As New TdsWriter : f(t) : Return t.Ms.ToArray()
    End Function

    Public Sub EnvChange(type As Integer, newVal As Byte(), oldVal As Byte())
        Token(&HE3, Build(Sub(t)
                              t.U8(type) : t.U8(newVal.Length) : t.w.Write(newVal) : t.U8(oldVal.Length) : t.w.Write(oldVal)
                          End Sub))
    End Sub
    Public Sub EnvChange(type As Integer, newVal As String, oldVal As String)
        Token(&HE3, Build(Sub(t)
                              t.U8(type) : t.BStr(newVal) : t.BStr(oldVal)
                          End Sub))
    End Sub
    Public Sub LoginAck()
        ' Every login is acknowledged with the same interface byte, TDS version bytes, program
        ' name and server version bytes, whatever the client's LOGIN7 asked for; SQL Server
        ' answers with the version it negotiated and its own build.
        Token(&HAD, Build(Sub(t)
                              t.U8(1) : t.w.Write(New Byte() {&H74, 0, 0, 4}) : t.BStr("Microsoft SQL Server") : t.w.Write(New Byte() {11, 0, 0, 0})
                          End Sub))
    End Sub
    Public Sub [Error](number As Integer, msg As String, cls As Integer)
        If msg.Length > 4000 Then msg = msg.Substring(0, 4000)
        Token(&HAA, Build(Sub(t)
                              t.w.Write(number) : t.U8(1) : t.U8(cls) : t.U16(msg.Length) : t.w.Write(Encoding.Unicode.GetBytes(msg))
                              t.BStr("SqlServer") : t.BStr("") : t.w.Write(1)
                          End Sub))
    End Sub
    ''' <summary>DONE (0xFD), DONEPROC (0xFE) or DONEINPROC (0xFF); count &lt; 0 leaves the count flag off.</summary>
    Public Sub Done(token As Integer, status As Integer, curCmd As Integer, count As Long)
        U8(token) : U16(status Or If(count >= 0, &H10, 0)) : U16(curCmd) : w.Write(Math.Max(count, 0L))
    End Sub
    Public Sub ReturnStatus(v As Integer)
        U8(&H79) : w.Write(v)
    End Sub

    Public Sub ColMetadata(cols As List(Of Col))
        U8(&H81) : U16(cols.Count)
        For Each c In cols
            ' Every column goes out with user type 0 and flags 1, so all columns are reported as
            ' nullable; SQL Server sends each column's own flags, such as identity or not-null.
            w.Write(0) : U16(1) : TypeInfo(c)
            BStr(If(c.Name.Length > 128, c.Name.Substring(0, 128), c.Name))
        Next
    End Sub

    Public Sub ReturnValue(ordinal As Integer, name As String, c As Col, v As Object)
        U8(&HAC) : U16(ordinal) : BStr(name) : U8(1) : w.Write(0) : U16(0) : TypeInfo(c) : Value(c, v)
    End Sub

    Private Sub TypeInfo(c As Col)
            Select Case c.Kind
                Case ColKind.Int : U8(&H26) : U8(c.Size)
                Case ColKind.Bit : U8(&H68) : U8(1)
                Case ColKind.Float : U8(&H6D) : U8(c.Size)
                ' Decimal columns always declare precision 38, with only the scale taken from the
                ' column; SQL Server reports the column's declared precision.
                Case ColKind.Dec : U8(&H6A) : U8(17) : U8(38) : U8(c.Size)
                Case ColKind.DateTime : U8(&H6F) : U8(8)
                ' Every non-MAX NVarChar column declares 8000 bytes and one fixed collation,
                ' ignoring Size beyond the MAX check; SQL Server sends the column's declared
                ' length and its actual collation.
                Case ColKind.NVarChar : U8(&HE7) : U16(If(c.Size < 0, &HFFFF, 8000)) : w.Write(New Byte() {9, 4, &HD0, 0, &H34})
                ' Non-MAX VarBinary columns likewise always declare 8000 bytes rather than the
                ' column's declared length.
                Case ColKind.VarBinary : U8(&HA5) : U16(If(c.Size < 0, &HFFFF, 8000))
            End Select
    End Sub

    Public Sub Row(cols As List(Of Col), vals As Object())
        U8(&HD1)
        For k = 0 To cols.Count - 1
            Value(cols(k), vals(k))
        Next
    End Sub

    Public Sub Value(c As Col, v As Object)
        Dim isNull = v Is Nothing OrElse TypeOf v Is DBNull
        Select Case c.Kind
            Case ColKind.Int, ColKind.Bit, ColKind.Float, ColKind.DateTime, ColKind.Dec
                If isNull Then U8(0) : Return
                Select Case c.Kind
                    Case ColKind.Int
                        U8(c.Size)
                        Select Case c.Size
                            Case 1 : U8(CByte(v))
                            Case 2 : w.Write(CShort(v))
                            Case 4 : w.Write(CInt(v))
                            Case Else : w.Write(CLng(v))
                        End Select
                    Case ColKind.Bit : U8(1) : U8(If(CBool(v), 1, 0))
                    Case ColKind.Float : U8(c.Size) : If c.Size = 4 Then w.Write(CSng(v)) Else w.Write(CDbl(v))
                    Case ColKind.DateTime
                        Dim d = CDate(v), days = CInt((d.Date - New DateTime(1900, 1, 1)).TotalDays)
                        Dim ticks = CLng(Math.Round(d.TimeOfDay.Ticks / 10000.0 * 0.3))
                        If ticks >= 25920000 Then days += 1 : ticks = 0
                        U8(8) : w.Write(days) : w.Write(CUInt(ticks))
                    Case ColKind.Dec
                        Dim d = CDec(v) + New Decimal(0, 0, 0, False, CByte(c.Size)), bits = Decimal.GetBits(d)
                        U8(17) : U8(If(d < 0, 0, 1)) : w.Write(bits(0)) : w.Write(bits(1)) : w.Write(bits(2)) : w.Write(0)
                End Select
            Case Else
                Dim data = If(isNull, Nothing, If(c.Kind = ColKind.VarBinary, CType(v, Byte()), Encoding.Unicode.GetBytes(CStr(v))))
                If c.Size >= 0 Then
                    If data Is Nothing Then U16(&HFFFF) Else U16(data.Length) : w.Write(data)
                ElseIf data Is Nothing Then
                    w.Write(-1L)
                Else
                    w.Write(CLng(data.Length))
                    If data.Length > 0 Then w.Write(data.Length) : w.Write(data)
                    w.Write(0)
                End If
        End Select
    End Sub
End Class
