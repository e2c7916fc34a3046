' Stand-in for SQL Server: TDS tokens written to and parameters read from SqlClient.
Imports System.Globalization
Imports System.IO
Imports System.Numerics
Imports System.Text

' A column or parameter type: TDS type byte, length, precision, scale.
Public Class Col
    Public Name As String = ""
    Public Type As Byte
    Public Len As Integer
    Public Prec As Byte
    Public Scale As Byte
End Class

' One RPC parameter as the client sent it.
Public Class Prm
    Public RawName As String
    Public Output As Boolean
    Public IsDefault As Boolean
    Public T As New Col
    Public Value As Object = DBNull.Value
    Public ReadOnly Property Name As String
        Get
            Return RawName.Trim().TrimStart("@"c).ToLowerInvariant()
        End Get
    End Property
End Class

Public Class TdsWriter
    Public ReadOnly M As New MemoryStream
    Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Shared ReadOnly Epoch As New DateTime(1900, 1, 1)

    Sub B(v As Integer)
        M.WriteByte(CByte(v And 255))
    End Sub
    Sub Bs(v As Byte())
        M.Write(v, 0, v.Length)
    End Sub
    Sub U16(v As Integer)
        B(v) : B(v >> 8)
    End Sub
    Sub I32(v As Integer)
        Bs(BitConverter.GetBytes(v))
    End Sub
    Sub I64(v As Long)
        Bs(BitConverter.GetBytes(v))
    End Sub
    Sub BVar(s As String)
        B(s.Length) : Bs(Encoding.Unicode.GetBytes(s))
    End Sub
    Sub USVar(s As String)
        U16(s.Length) : Bs(Encoding.Unicode.GetBytes(s))
    End Sub
    Shared Function BV(s As String) As Byte()
        Dim t As New TdsWriter : t.BVar(s) : Return t.M.ToArray()
    End Function
    Shared Function BB(v As Byte()) As Byte()
        Dim t As New TdsWriter : t.B(v.Length) : t.Bs(v) : Return t.M.ToArray()
    End Function

    Sub Done(token As Integer, status As Integer, curCmd As Integer, count As Long)
        B(token) : U16(status) : U16(curCmd) : I64(count)
    End Sub
    Sub EnvChange(type As Integer, newV As Byte(), oldV As Byte())
        B(&HE3) : U16(1 + newV.Length + oldV.Length) : B(type) : Bs(newV) : Bs(oldV)
    End Sub
    Sub EnvCollation()
        EnvChange(7, BB(Collation), BB({}))
    End Sub
    Sub LoginAck()
        ' The acknowledgement carries fixed interface and version bytes and a fixed program name,
        ' where SQL Server reports its own product name and version.
        Dim t As New TdsWriter
        t.B(1) : t.Bs({&H74, 0, 0, 4}) : t.BVar("SqlServer stand-in") : t.Bs({11, 0, 8, &H34})
        B(&HAD) : U16(CInt(t.M.Length)) : Bs(t.M.ToArray())
    End Sub
    Sub ErrorToken(msg As String, Optional cls As Integer = 16, Optional number As Integer = 50000)
        Dim t As New TdsWriter
        t.I32(number) : t.B(1) : t.B(cls) : t.USVar(If(msg.Length > 4000, msg.Substring(0, 4000), msg))
        t.BVar("127.0.0.1") : t.BVar("") : t.I32(1)
        B(&HAA) : U16(CInt(t.M.Length)) : Bs(t.M.ToArray())
    End Sub
    Sub ReturnStatus(v As Integer)
        B(&H79) : I32(v)
    End Sub
    Sub ReturnValue(ordinal As Integer, name As String, c As Col, v As Object)
        Dim t As New TdsWriter
        ' A value that cannot be converted to the reply type comes back as NULL instead of failing
        ' the call, as SQL Server would with a conversion error.
        Try
            t.Value(c, v)
        Catch
            t.M.SetLength(0) : t.Value(c, DBNull.Value)
        End Try
        B(&HAC) : U16(ordinal) : BVar(name) : B(1) : I32(0) : U16(1) : TypeInfo(c) : Bs(t.M.ToArray())
    End Sub

    Sub ColMeta(cols As List(Of Col))
        B(&H81) : U16(cols.Count)
        For Each c In cols
            I32(0) : U16(1) : TypeInfo(c) : BVar(c.Name)
        Next
    End Sub
    Sub TypeInfo(c As Col)
        B(c.Type)
        Select Case c.Type
            Case &H6A : B(17) : B(c.Prec) : B(c.Scale)
            Case &HE7 : U16(c.Len) : Bs(Collation)
            Case &HA5 : U16(c.Len)
            Case Else : B(c.Len)
        End Select
    End Sub
    Sub Row(cols As List(Of Col), vals As Object())
        B(&HD1)
        For i = 0 To cols.Count - 1
            Value(cols(i), vals(i))
        Next
    End Sub

    ' Writes one value in the format of its column type; conversions happen before anything is written.
    Sub Value(c As Col, v As Object)
        If TypeOf v Is DateTimeOffset Then v = CType(v, DateTimeOffset).LocalDateTime
        If TypeOf v Is DateOnly Then v = CType(v, DateOnly).ToDateTime(TimeOnly.MinValue)
        If v Is Nothing OrElse IsDBNull(v) Then
            Select Case c.Type
                Case &HE7, &HA5
                    If c.Len = &HFFFF Then I64(-1) Else U16(&HFFFF)
                Case Else : B(0)
            End Select
            Return
        End If
        Select Case c.Type
            Case &H26
                Dim x = CLng(v) : B(c.Len) : M.Write(BitConverter.GetBytes(x), 0, c.Len)
            Case &H68
                Dim x = CBool(v) : B(1) : B(If(x, 1, 0))
            Case &H6D
                If c.Len = 4 Then
                    Dim x = CSng(v) : B(4) : Bs(BitConverter.GetBytes(x))
                Else
                    Dim x = CDbl(v) : B(8) : Bs(BitConverter.GetBytes(x))
                End If
            Case &H6F
                Dim d As DateTime = CDate(v)
                If d.Kind = DateTimeKind.Utc Then d = d.ToLocalTime()
                Dim days = (d.Date - Epoch).Days
                Dim t = CLng(Math.Round(d.TimeOfDay.Ticks * 300.0R / TimeSpan.TicksPerSecond))
                If t >= 300L * 86400 Then days += 1 : t = 0
                B(8) : I32(days) : I32(CInt(t))
            Case &H6A
                Dim d = Math.Round(CDec(v), c.Scale)
                Dim bits = Decimal.GetBits(d)
                Dim mag = (New BigInteger(CUInt(bits(2))) << 64) + (New BigInteger(CUInt(bits(1))) << 32) + New BigInteger(CUInt(bits(0)))
                mag *= BigInteger.Pow(10, c.Scale - ((bits(3) >> 16) And 255))
                Dim raw = mag.ToByteArray()
                B(17) : B(If(bits(3) < 0, 0, 1))
                For i = 0 To 15
                    B(If(i < raw.Length, raw(i), 0))
                Next
            Case &HE7
                Dim s = If(TypeOf v Is String, CStr(v), Convert.ToString(v, CultureInfo.InvariantCulture))
                Dim data = Encoding.Unicode.GetBytes(s)
                If c.Len = &HFFFF Then Plp(data) Else U16(data.Length) : Bs(data)
            Case &HA5
                Plp(CType(v, Byte()))
        End Select
    End Sub
    Sub Plp(data As Byte())
        I64(data.Length)
        If data.Length > 0 Then I32(data.Length) : Bs(data)
        I32(0)
    End Sub

    ' The column type that SqlClient maps back to the .NET type of the values.
    Shared Function ColFor(name As String, t As Type, vals As IEnumerable(Of Object)) As Col
        Dim c As New Col With {.Name = name}
        If t Is GetType(Short) OrElse t Is GetType(Byte) OrElse t Is GetType(SByte) Then
            c.Type = &H26 : c.Len = 2
        ElseIf t Is GetType(Integer) Then
            c.Type = &H26 : c.Len = 4
        ElseIf t Is GetType(Long) Then
            c.Type = &H26 : c.Len = 8
        ElseIf t Is GetType(Decimal) Then
            c.Type = &H6A : c.Prec = 38
            For Each v In vals
                If TypeOf v Is Decimal Then c.Scale = CByte(Math.Max(c.Scale, (Decimal.GetBits(CDec(v))(3) >> 16) And 255))
            Next
        ElseIf t Is GetType(Double) Then
            c.Type = &H6D : c.Len = 8
        ElseIf t Is GetType(Single) Then
            c.Type = &H6D : c.Len = 4
        ElseIf t Is GetType(Boolean) Then
            c.Type = &H68 : c.Len = 1
        ElseIf t Is GetType(DateTime) OrElse t Is GetType(DateTimeOffset) OrElse t Is GetType(DateOnly) Then
            c.Type = &H6F : c.Len = 8
        ElseIf t Is GetType(Byte()) Then
            c.Type = &HA5 : c.Len = &HFFFF
        Else
            c.Type = &HE7 : c.Len = 8000
            For Each v In vals
                If Not IsDBNull(v) AndAlso Convert.ToString(v, CultureInfo.InvariantCulture).Length > 4000 Then c.Len = &HFFFF
            Next
        End If
        Return c
    End Function

    ' The reply type of an output parameter, after the type the client declared.
    Shared Function OutCol(p As Prm, v As Object) As Col
        Dim c As New Col
        ' Replies are narrower than the declared types: tinyint comes back as smallint, money and
        ' smallmoney as decimal(38,4), and date, smalldatetime, datetime2 and datetimeoffset as
        ' datetime, while SQL Server returns the declared type.
        Select Case p.T.Type
            Case &H26, &H30, &H34, &H38, &H7F
                c.Type = &H26 : c.Len = If(p.T.Len = 0, 4, p.T.Len)
                If c.Len = 1 Then c.Len = 2
            Case &H68, &H32 : c.Type = &H68 : c.Len = 1
            Case &H6D, &H3B, &H3E : c.Type = &H6D : c.Len = p.T.Len
            Case &H6A, &H6C, &H37, &H3F : c.Type = &H6A : c.Prec = 38 : c.Scale = p.T.Scale
            Case &H6E, &H3C, &H7A : c.Type = &H6A : c.Prec = 38 : c.Scale = 4
            Case &H6F, &H3D, &H3A, &H28, &H2A, &H2B : c.Type = &H6F : c.Len = 8
            Case &HA5, &HAD, &H22 : c.Type = &HA5 : c.Len = &HFFFF
            Case Else : Return ColFor("", GetType(String), {v})
        End Select
        Return c
    End Function
End Class

Public Class TdsReader
    Public P As Byte()
    Public Pos As Integer
    Sub New(data As Byte())
        P = data
    End Sub
    Function B() As Integer
        Pos += 1 : Return P(Pos - 1)
    End Function
    Function U16() As Integer
        Pos += 2 : Return BitConverter.ToUInt16(P, Pos - 2)
    End Function
    Function I32() As Integer
        Pos += 4 : Return BitConverter.ToInt32(P, Pos - 4)
    End Function
    Function I64() As Long
        Pos += 8 : Return BitConverter.ToInt64(P, Pos - 8)
    End Function
    Function Bytes(n As Integer) As Byte()
        Dim r(n - 1) As Byte : Array.Copy(P, Pos, r, 0, n) : Pos += n : Return r
    End Function
    Function Str(chars As Integer) As String
        Pos += chars * 2 : Return Encoding.Unicode.GetString(P, Pos - chars * 2, chars * 2)
    End Function
    Function UInt(n As Integer) As ULong
        Dim r As ULong = 0
        For i = n - 1 To 0 Step -1
            r = (r << 8) Or P(Pos + i)
        Next
        Pos += n : Return r
    End Function
    ' ALL_HEADERS of batch, RPC and transaction requests.
    Sub SkipHeaders()
        Pos = BitConverter.ToInt32(P, 0)
    End Sub

    Function ReadParam() As Prm
        Dim p As New Prm With {.RawName = Str(B())}
        Dim st = B()
        p.Output = (st And 1) <> 0 : p.IsDefault = (st And 2) <> 0
        Dim c = p.T
        c.Type = CByte(B())
        Select Case c.Type
            Case &H30, &H32 : c.Len = 1
            Case &H34 : c.Len = 2
            Case &H38, &H3B, &H3A, &H7A : c.Len = 4
            Case &H7F, &H3E, &H3D, &H3C : c.Len = 8
            Case &H26, &H68, &H6D, &H6E, &H6F, &H24 : c.Len = B()
            Case &H6A, &H6C, &H37, &H3F : c.Len = B() : c.Prec = CByte(B()) : c.Scale = CByte(B())
            Case &H28
            Case &H29, &H2A, &H2B : c.Scale = CByte(B())
            Case &HA7, &HAF, &HE7, &HEF : c.Len = U16() : Pos += 5
            Case &HA5, &HAD : c.Len = U16()
            Case &H23, &H63 : c.Len = I32() : Pos += 5
            Case &H22 : c.Len = I32()
            Case Else : Throw New NotSupportedException("TDS parameter type 0x" & c.Type.ToString("X2") & " is not supported.")
        End Select
        p.Value = ReadValue(c)
        Return p
    End Function

    Function ReadValue(c As Col) As Object
        Dim n As Integer
        Select Case c.Type
            Case &H30, &H32, &H34, &H38, &H3B, &H3A, &H7A, &H7F, &H3E, &H3D, &H3C : n = c.Len
            Case &HA7, &HAF, &HE7, &HEF, &HA5, &HAD
                If c.Len = &HFFFF Then
                    If I64() = -1 Then Return DBNull.Value
                    Dim ms As New MemoryStream
                    Do
                        Dim k = I32()
                        If k = 0 Then Exit Do
                        ms.Write(P, Pos, k) : Pos += k
                    Loop
                    Return Decode(c.Type, ms.ToArray())
                End If
                n = U16()
                If n = &HFFFF Then Return DBNull.Value
                Return Decode(c.Type, Bytes(n))
            Case &H23, &H63, &H22
                n = I32()
                If n = -1 Then Return DBNull.Value
                Return Decode(c.Type, Bytes(n))
            Case Else
                n = B()
                If n = 0 Then Return DBNull.Value
        End Select
        Dim start = Pos
        Select Case c.Type
            Case &H26, &H30, &H34, &H38, &H7F
                Dim x = CLng(UInt(n))
                Select Case n
                    Case 1 : Return CByte(x)
                    Case 2 : Return CShort(If(x > Short.MaxValue, x - 65536, x))
                    Case 4 : Return CInt(If(x > Integer.MaxValue, x - 4294967296L, x))
                    Case Else : Return x
                End Select
            Case &H68, &H32 : Return B() <> 0
            Case &H6D, &H3B, &H3E
                Pos += n
                Return If(n = 4, CDbl(BitConverter.ToSingle(P, start)), BitConverter.ToDouble(P, start))
            Case &H6E, &H3C, &H7A
                If n = 4 Then Return I32() / 10000D
                Dim hi = CLng(I32()), lo = CLng(CUInt(I32()))
                Return ((hi << 32) Or lo) / 10000D
            Case &H6F, &H3D, &H3A
                If n = 4 Then Return New DateTime(1900, 1, 1).AddDays(U16()).AddMinutes(U16())
                Dim days = I32(), ticks = CLng(CUInt(I32()))
                Return New DateTime(1900, 1, 1).AddDays(days).AddTicks(CLng(Math.Round(ticks * TimeSpan.TicksPerSecond / 300.0R)))
            Case &H6A, &H6C, &H37, &H3F
                Dim neg = B() = 0
                Dim mag As New BigInteger(Bytes(n - 1).Concat({CByte(0)}).ToArray())
                Dim d = CDec(mag) / CDec(BigInteger.Pow(10, c.Scale))
                Return If(neg, -d, d)
            Case &H24 : Return New Guid(Bytes(16))
            Case &H28 : Return New DateTime(1, 1, 1).AddDays(UInt(3))
            Case &H29, &H2A, &H2B
                Dim tlen = If(c.Scale <= 2, 3, If(c.Scale <= 4, 4, 5))
                Dim t = CLng(UInt(tlen)) * CLng(Math.Pow(10, 7 - c.Scale))
                If c.Type = &H29 Then Return New TimeSpan(t)
                Dim d = New DateTime(1, 1, 1).AddDays(UInt(3)).AddTicks(t)
                ' The offset minutes are added to the stored UTC time and then dropped, which
                ' gives a plain DateTime, whereas SQL Server keeps a datetimeoffset value together
                ' with its offset.
                If c.Type = &H2B Then d = d.AddMinutes(CShort(U16()))
                Return d
        End Select
        Pos = start + n
        Return DBNull.Value
    End Function

    Shared Function Decode(type As Byte, data As Byte()) As Object
        Select Case type
            ' Embedded NUL characters are removed from string parameters, which SQL Server would
            ' keep as sent.
            Case &HE7, &HEF, &H63 : Return Encoding.Unicode.GetString(data).Replace(ChrW(0), "")
            Case &HA7, &HAF, &H23 : Return Encoding.GetEncoding(1252).GetString(data).Replace(ChrW(0), "")
            Case Else : Return data
        End Select
    End Function
End Class
