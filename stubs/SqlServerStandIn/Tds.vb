' Stand-in for SQL Server: TDS 7.4 packets, tokens and value encoding (not the real SQL Server).
Imports System.IO
Imports System.Net.Sockets
Imports System.Text

''' <summary>
''' Encodes TDS type descriptions and values in both directions, builds the token stream of a
''' response in memory, and frames messages into packets on a TCP connection. A TdsType is read with
''' ReadInfo and then used to read each value, or is written with WriteInfo and then writes values
''' with WriteValue; TokenWriter's Row does the latter for each Col of a result. Length-prefixed
''' tokens are first built in a separate TokenWriter so their size is known before the token byte is
''' written. Send splits the finished buffer into packets of at most PacketSize bytes and marks the
''' last one as end of message. ReadMessage joins packet bodies until that mark, keeps the first
''' packet's status in LastStatus, and returns -1 if the connection closes.
''' </summary>
Public Class TdsType
  Public Code As Byte, Len As Integer, Prec As Byte, Scale As Byte
  Public Collation As Byte() = TdsType.DefaultCollation
  Public Shared ReadOnly DefaultCollation As Byte() = {&H9, &H4, &HD0, &H0, &H34}

  Public ReadOnly Property IsPlp As Boolean
    Get
      Return (Code = &HE7 OrElse Code = &HA7 OrElse Code = &HA5 OrElse Code = &HEF OrElse Code = &HAF OrElse Code = &HAD) AndAlso Len = &HFFFF
    End Get
  End Property

  Public Shared Function Make(code As Byte, Optional len As Integer = 0, Optional prec As Byte = 0, Optional scale As Byte = 0) As TdsType
    Return New TdsType With {.Code = code, .Len = len, .Prec = prec, .Scale = scale}
  End Function

  ' T-SQL type name of this TDS type (for variables and parameters)
  Public Function SqlName() As String
    Select Case Code
      Case &H26, &H38, &H34, &H30, &H7F
        Dim n = If(Code = &H26, Len, If(Code = &H38, 4, If(Code = &H34, 2, If(Code = &H30, 1, 8))))
        Return If(n = 1, "tinyint", If(n = 2, "smallint", If(n = 4, "int", "bigint")))
      Case &H68, &H32 : Return "bit"
      Case &H6D, &H3E, &H3B : Return If(Len = 4 OrElse Code = &H3B, "real", "float")
      Case &H6A, &H6C, &H37, &H3F : Return $"decimal({Prec},{Scale})"
      Case &H6E, &H3C, &H7A : Return "money"
      Case &H28 : Return "date"
      Case &H29 : Return "time"
      Case &H6F, &H3D, &H3A : Return "datetime"
      Case &H2A : Return "datetime2"
      Case &H2B : Return "datetimeoffset"
      Case &H24 : Return "uniqueidentifier"
      Case &HE7, &HEF, &H63 : Return If(Len = &HFFFF OrElse Code = &H63, "nvarchar(max)", $"nvarchar({Math.Max(1, Len \ 2)})")
      Case &HA7, &HAF, &H23 : Return If(Len = &HFFFF OrElse Code = &H23, "varchar(max)", $"varchar({Math.Max(1, Len)})")
      Case Else : Return "varbinary(max)"
    End Select
  End Function

  Public Shared Function ReadInfo(r As BinaryReader) As TdsType
    Dim t As New TdsType With {.Code = r.ReadByte()}
    Select Case t.Code
      Case &H26, &H68, &H6D, &H6E, &H6F, &H24 : t.Len = r.ReadByte()
      Case &H6A, &H6C : t.Len = r.ReadByte() : t.Prec = r.ReadByte() : t.Scale = r.ReadByte()
      Case &H29, &H2A, &H2B : t.Scale = r.ReadByte()
      Case &H28 : t.Len = 3
      Case &HE7, &HEF, &HA7, &HAF : t.Len = r.ReadUInt16() : t.Collation = r.ReadBytes(5)
      Case &HA5, &HAD : t.Len = r.ReadUInt16()
      Case &H63, &H23 : t.Len = r.ReadInt32() : t.Collation = r.ReadBytes(5)
      Case &H22 : t.Len = r.ReadInt32()
      Case &H30 : t.Len = 1
      Case &H32 : t.Len = 1
      Case &H34 : t.Len = 2
      Case &H38, &H3B, &H3A, &H7A : t.Len = 4
      Case &H7F, &H3E, &H3D, &H3C : t.Len = 8
      Case &HF1 : If r.ReadByte() <> 0 Then ReadBVar(r) : ReadBVar(r) : ReadUsVar(r)
        t.Len = &HFFFF
      Case Else : Throw New TsqlError(8016, $"The incoming TDS stream has an unsupported data type 0x{t.Code:X2}.")
    End Select
    Return t
  End Function

  Public Sub WriteInfo(w As BinaryWriter)
    w.Write(Code)
    Select Case Code
      Case &H26, &H68, &H6D, &H6E, &H6F, &H24 : w.Write(CByte(Len))
      Case &H6A, &H6C : w.Write(CByte(Len)) : w.Write(Prec) : w.Write(Scale)
      Case &H29, &H2A, &H2B : w.Write(Scale)
      Case &HE7, &HEF, &HA7, &HAF : w.Write(CUShort(Len)) : w.Write(Collation)
      Case &HA5, &HAD : w.Write(CUShort(Len))
    End Select
  End Sub

  Public Shared Function ReadBVar(r As BinaryReader) As String
    Dim n = r.ReadByte() : Return Encoding.Unicode.GetString(r.ReadBytes(n * 2))
  End Function
  Public Shared Function ReadUsVar(r As BinaryReader) As String
    Dim n = r.ReadUInt16() : Return Encoding.Unicode.GetString(r.ReadBytes(n * 2))
  End Function

  Private Function ReadPlp(r As BinaryReader) As Byte()
    Dim total = r.ReadUInt64()
    If total = &HFFFFFFFFFFFFFFFFUL Then Return Nothing
    Dim ms As New MemoryStream()
    Do
      Dim n = r.ReadUInt32()
      If n = 0 Then Exit Do
      ms.Write(r.ReadBytes(CInt(n)), 0, CInt(n))
    Loop
    Return ms.ToArray()
  End Function

  Private Function Str(b As Byte()) As Object
    If b Is Nothing Then Return DBNull.Value
    Select Case Code
      Case &HE7, &HEF, &H63 : Return Encoding.Unicode.GetString(b)
      ' Varchar text is always decoded as Latin-1, whatever the collation bytes say; real SQL
      ' Server uses the code page of the collation.
      Case &HA7, &HAF, &H23 : Return Encoding.Latin1.GetString(b)
      Case &HF1 : Return Encoding.Unicode.GetString(b)
      Case Else : Return b
    End Select
  End Function

  Public Function ReadValue(r As BinaryReader) As Object
    Select Case Code
      Case &HE7, &HEF, &HA7, &HAF, &HA5, &HAD, &HF1
        If IsPlp OrElse Code = &HF1 Then Return Str(ReadPlp(r))
        Dim n = r.ReadUInt16()
        If n = &HFFFF Then Return DBNull.Value
        Return Str(r.ReadBytes(n))
      Case &H63, &H23, &H22
        ' RPC form: LONGLEN + data; row form (bulk): textptr + timestamp + LONGLEN + data
        Dim n = r.ReadInt32()
        If n = -1 Then Return DBNull.Value
        Return Str(r.ReadBytes(n))
      Case &H30, &H32, &H34, &H38, &H7F, &H3B, &H3E, &H3D, &H3A, &H3C, &H7A
        Return Decode(r, Len)
      Case Else
        Dim n = r.ReadByte()
        If n = 0 Then Return DBNull.Value
        Return Decode(r, n)
    End Select
  End Function

  Private Function Decode(r As BinaryReader, n As Integer) As Object
    Select Case Code
      Case &H26, &H30, &H34, &H38, &H7F
        Select Case n
          Case 1 : Return r.ReadByte()
          Case 2 : Return r.ReadInt16()
          Case 4 : Return r.ReadInt32()
          Case Else : Return r.ReadInt64()
        End Select
      Case &H68, &H32 : Return r.ReadByte() <> 0
      Case &H6D, &H3B, &H3E : Return If(n = 4, CDbl(r.ReadSingle()), r.ReadDouble())
      Case &H6E, &H3C, &H7A
        If n = 4 Then Return CDec(r.ReadInt32()) / 10000D
        Dim hi = r.ReadInt32(), lo = r.ReadUInt32()
        Return CDec((CLng(hi) << 32) Or lo) / 10000D
      Case &H6A, &H6C
        Dim sign = r.ReadByte()
        Dim mag = New System.Numerics.BigInteger(r.ReadBytes(n - 1).Concat({CByte(0)}).ToArray())
        Dim d = CDec(mag) / CDec(Math.Pow(10, Scale))
        Return If(sign = 0, -d, d)
      Case &H28 : Return ReadDate(r)
      Case &H6F, &H3D, &H3A
        If n = 4 Then Return New DateTime(1900, 1, 1).AddDays(r.ReadUInt16()).AddMinutes(r.ReadUInt16())
        Dim days = r.ReadInt32(), ticks = r.ReadUInt32()
        Return New DateTime(1900, 1, 1).AddDays(days).AddTicks(CLng(Math.Round(ticks * 10000000.0 / 300)))
      Case &H29 : Return ReadTime(r, n)
      Case &H2A
        Dim t = ReadTime(r, n - 3) : Return ReadDate(r).Add(t)
      Case &H2B
        Dim t = ReadTime(r, n - 5) : Dim d = ReadDate(r).Add(t) : Dim off = r.ReadInt16()
        Return New DateTimeOffset(d.AddMinutes(off), TimeSpan.FromMinutes(off))
      Case &H24 : Return New Guid(r.ReadBytes(16))
      Case Else : Return r.ReadBytes(n)
    End Select
  End Function

  Private Shared Function ReadDate(r As BinaryReader) As DateTime
    Dim b = r.ReadBytes(3)
    Return New DateTime(1, 1, 1).AddDays(b(0) Or (CInt(b(1)) << 8) Or (CInt(b(2)) << 16))
  End Function
  Private Function ReadTime(r As BinaryReader, n As Integer) As TimeSpan
    Dim b = r.ReadBytes(n) : Dim v As Long = 0
    For i = n - 1 To 0 Step -1 : v = (v << 8) Or b(i) : Next
    Return TimeSpan.FromTicks(v * CLng(Math.Pow(10, 7 - Scale)))
  End Function

  Public Sub WriteValue(w As BinaryWriter, v As Object)
    Dim isNull = v Is Nothing OrElse TypeOf v Is DBNull
    Select Case Code
      Case &HE7, &HEF, &HA7, &HAF, &HA5, &HAD
        Dim b As Byte() = Nothing
        If Not isNull Then
          If TypeOf v Is Byte() Then
            b = v
          ElseIf Code = &HA7 OrElse Code = &HAF Then
            b = Encoding.Latin1.GetBytes(ToText(v))
          Else
            b = Encoding.Unicode.GetBytes(ToText(v))
          End If
        End If
        If IsPlp Then
          If b Is Nothing Then w.Write(&HFFFFFFFFFFFFFFFFUL) : Return
          w.Write(CULng(b.Length))
          If b.Length > 0 Then w.Write(CUInt(b.Length)) : w.Write(b)
          w.Write(0UI)
        Else
          If b Is Nothing Then w.Write(CUShort(&HFFFF)) : Return
          If Code = &HEF OrElse Code = &HAF Then ' fixed length: pad
            Dim pad = If(Code = &HEF, Encoding.Unicode.GetBytes(" "), {CByte(32)})
            Dim l As New List(Of Byte)(b)
            While l.Count < Len : l.AddRange(pad) : End While
            b = l.Take(Len).ToArray()
          End If
          If b.Length > Len Then b = b.Take(Len).ToArray()
          w.Write(CUShort(b.Length)) : w.Write(b)
        End If
        Return
    End Select
    If isNull Then w.Write(CByte(0)) : Return
    Select Case Code
      Case &H26
        w.Write(CByte(Len))
        Select Case Len
          Case 1 : w.Write(CByte(Convert.ToInt64(v) And &HFF))
          Case 2 : w.Write(Convert.ToInt16(v))
          Case 4 : w.Write(Convert.ToInt32(v))
          Case Else : w.Write(Convert.ToInt64(v))
        End Select
      Case &H68 : w.Write(CByte(1)) : w.Write(CByte(If(Convert.ToBoolean(v), 1, 0)))
      Case &H6D
        w.Write(CByte(Len))
        If Len = 4 Then w.Write(Convert.ToSingle(v)) Else w.Write(Convert.ToDouble(v))
      Case &H6A, &H6C
        Dim d = Math.Round(Convert.ToDecimal(v), Scale)
        Dim mag = System.Numerics.BigInteger.Abs(New System.Numerics.BigInteger(d * CDec(Math.Pow(10, Scale))))
        w.Write(CByte(Len)) : w.Write(CByte(If(d < 0, 0, 1)))
        Dim bytes = mag.ToByteArray().ToList()
        While bytes.Count < Len - 1 : bytes.Add(0) : End While
        w.Write(bytes.Take(Len - 1).ToArray())
      Case &H6E
        Dim m = CLng(Convert.ToDecimal(v) * 10000D)
        ' Money is always sent with length 8, even when the declared length is 4; real SQL Server
        ' sends smallmoney values in 4 bytes.
        w.Write(CByte(8)) : w.Write(CInt(m >> 32)) : w.Write(CUInt(m And &HFFFFFFFFL))
      Case &H28 : w.Write(CByte(3)) : WriteDate(w, ToDate(v))
      Case &H6F
        Dim d = ToDate(v)
        Dim days = CInt((d.Date - New DateTime(1900, 1, 1)).TotalDays)
        Dim ticks = CUInt(Math.Round((d - d.Date).Ticks * 300.0 / 10000000))
        ' Datetime is always sent with length 8, even when the declared length is 4; real SQL
        ' Server sends smalldatetime values in 4 bytes.
        w.Write(CByte(8)) : w.Write(days) : w.Write(ticks)
      Case &H29
        Dim ts = If(TypeOf v Is TimeSpan, CType(v, TimeSpan), ToDate(v).TimeOfDay)
        ' The time part is always written as 5 bytes, whatever the scale; real SQL Server sends 3,
        ' 4 or 5 bytes depending on the scale.
        w.Write(CByte(5)) : WriteTime(w, ts)
      Case &H2A
        Dim d = ToDate(v) : w.Write(CByte(8)) : WriteTime(w, d.TimeOfDay) : WriteDate(w, d)
      Case &H2B
        Dim o As DateTimeOffset = If(TypeOf v Is DateTimeOffset, CType(v, DateTimeOffset), New DateTimeOffset(ToDate(v), TimeSpan.Zero))
        Dim u = o.UtcDateTime : w.Write(CByte(10)) : WriteTime(w, u.TimeOfDay) : WriteDate(w, u) : w.Write(CShort(o.Offset.TotalMinutes))
      Case &H24
        Dim g = If(TypeOf v Is Guid, CType(v, Guid), Guid.Parse(v.ToString()))
        w.Write(CByte(16)) : w.Write(g.ToByteArray())
      Case Else : Throw New TsqlError(8016, "unsupported output type")
    End Select
  End Sub

  Public Shared Function ToText(v As Object) As String
    If TypeOf v Is Boolean Then Return If(CBool(v), "1", "0")
    If TypeOf v Is DateTime Then Return CType(v, DateTime).ToString("yyyy-MM-dd HH:mm:ss.fff")
    Return Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)
  End Function
  Private Shared Function ToDate(v As Object) As DateTime
    If TypeOf v Is DateTime Then Return v
    If TypeOf v Is DateOnly Then Return CType(v, DateOnly).ToDateTime(TimeOnly.MinValue)
    If TypeOf v Is DateTimeOffset Then Return CType(v, DateTimeOffset).DateTime
    Return DateTime.Parse(v.ToString(), Globalization.CultureInfo.InvariantCulture)
  End Function
  Private Shared Sub WriteDate(w As BinaryWriter, d As DateTime)
    Dim n = CInt((d.Date - New DateTime(1, 1, 1)).TotalDays)
    w.Write(CByte(n And &HFF)) : w.Write(CByte((n >> 8) And &HFF)) : w.Write(CByte((n >> 16) And &HFF))
  End Sub
  Private Sub WriteTime(w As BinaryWriter, t As TimeSpan)
    Dim v = t.Ticks \ CLng(Math.Pow(10, 7 - Scale))
    For i = 0 To 4 : w.Write(CByte(v And &HFF)) : v >>= 8 : Next
  End Sub
End Class

Public Class TsqlError
  Inherits Exception
  Public Number As Integer, Severity As Byte = 16, State As Byte = 1, Proc As String = "", Line As Integer = 1
  Public Sub New(number As Integer, msg As String, Optional severity As Integer = 16, Optional state As Integer = 1)
    MyBase.New(msg) : Me.Number = number : Me.Severity = CByte(severity) : Me.State = CByte(state)
  End Sub
End Class

Public Class Col
  Public Name As String, Type As TdsType, Nullable As Boolean = True, Identity As Boolean, Key As Boolean
  Public BaseTable As String, BaseCol As String
End Class

' Writes the token stream of one response.
Public Class TokenWriter
  Public Ms As New MemoryStream()
  Public W As BinaryWriter
  Public Sub New()
    W = New BinaryWriter(Ms, Encoding.Unicode)
  End Sub
  Public Sub BVar(s As String)
    s = If(s, "") : W.Write(CByte(s.Length)) : W.Write(Encoding.Unicode.GetBytes(s))
  End Sub
  Public Sub UsVar(s As String)
    s = If(s, "") : W.Write(CUShort(s.Length)) : W.Write(Encoding.Unicode.GetBytes(s))
  End Sub
  Private Sub WithLen(token As Byte, body As Action(Of TokenWriter))
    Dim t As New TokenWriter() : body(t) : Dim b = t.Ms.ToArray()
    W.Write(token) : W.Write(CUShort(b.Length)) : W.Write(b)
  End Sub
  Public Sub EnvChange(type As Byte, newV As String, oldV As String)
    WithLen(&HE3, Sub(t)
                    t.W.Write(type) : t.BVar(newV) : t.BVar(oldV)
                  End Sub)
  End Sub
  Public Sub EnvChangeBytes(type As Byte, newV As Byte(), oldV As Byte())
    WithLen(&HE3, Sub(t)
                    t.W.Write(type)
                    t.W.Write(CByte(newV.Length)) : t.W.Write(newV)
                    t.W.Write(CByte(oldV.Length)) : t.W.Write(oldV)
                  End Sub)
  End Sub
  Public Sub Message(isError As Boolean, number As Integer, state As Byte, cls As Byte, msg As String, proc As String, line As Integer)
    WithLen(If(isError, CByte(&HAA), CByte(&HAB)), Sub(t)
                                                   t.W.Write(number) : t.W.Write(state) : t.W.Write(cls)
                                                   ' The server name field is a fixed text here; real
                                                   ' SQL Server puts its own server name in this field.
                                                   t.UsVar(msg) : t.BVar("SQLSTANDIN") : t.BVar(proc) : t.W.Write(line)
                                                 End Sub)
  End Sub
  Public Sub LoginAck()
    WithLen(&HAD, Sub(t)
                    ' The TDS version and the server version bytes below are fixed here, whatever
                    ' the client asked for; real SQL Server reports the version it agreed on and
                    ' its own build.
                    t.W.Write(CByte(1)) : t.W.Write(New Byte() {&H74, 0, 0, 4})
                    t.BVar("Microsoft SQL Server") : t.W.Write(New Byte() {15, 0, 7, &HD0})
                  End Sub)
  End Sub
  Public Sub Done(token As Byte, status As Integer, curCmd As Integer, count As Long)
    W.Write(token) : W.Write(CUShort(status)) : W.Write(CUShort(curCmd)) : W.Write(count)
  End Sub
  Public Sub ColMetadata(cols As List(Of Col))
    W.Write(CByte(&H81)) : W.Write(CUShort(cols.Count))
    For Each c In cols
      W.Write(0UI)
      Dim f = If(c.Nullable, 1, 0) Or If(c.Identity, &H10, 8) Or If(c.Key, &H4000, 0)
      W.Write(CUShort(f))
      c.Type.WriteInfo(W)
      BVar(c.Name)
    Next
  End Sub
  Public Sub KeyInfo(cols As List(Of Col))
    Dim tables = cols.Where(Function(c) c.BaseTable IsNot Nothing).Select(Function(c) c.BaseTable).Distinct().ToList()
    If tables.Count = 0 Then Return
    WithLen(&HA4, Sub(t)
                    For Each n In tables : t.W.Write(CByte(1)) : t.UsVar(n) : Next
                  End Sub)
    WithLen(&HA5, Sub(t)
                    For i = 0 To cols.Count - 1
                      Dim c = cols(i), ti = If(c.BaseTable Is Nothing, 0, tables.IndexOf(c.BaseTable) + 1)
                      Dim st = If(ti = 0, 4, 0) Or If(c.Key, 8, 0) Or If(c.BaseCol IsNot Nothing AndAlso c.BaseCol <> c.Name, &H20, 0)
                      t.W.Write(CByte(i + 1)) : t.W.Write(CByte(ti)) : t.W.Write(CByte(st))
                      If (st And &H20) <> 0 Then t.BVar(c.BaseCol)
                    Next
                  End Sub)
  End Sub
  Public Sub Row(cols As List(Of Col), vals As Object())
    W.Write(CByte(&HD1))
    For i = 0 To cols.Count - 1 : cols(i).Type.WriteValue(W, vals(i)) : Next
  End Sub
  Public Sub ReturnStatus(v As Integer)
    W.Write(CByte(&H79)) : W.Write(v)
  End Sub
  Public Sub ReturnValue(ordinal As Integer, name As String, t As TdsType, v As Object)
    W.Write(CByte(&HAC)) : W.Write(CUShort(ordinal)) : BVar(name) : W.Write(CByte(1)) : W.Write(0UI) : W.Write(CUShort(1))
    t.WriteInfo(W) : t.WriteValue(W, v)
  End Sub
End Class

' Packet framing on one TCP connection.
Public Class TdsStream
  Public S As NetworkStream
  Public PacketSize As Integer = 4096
  Public LastStatus As Byte
  Private packetId As Byte = 1
  Public Sub New(s As NetworkStream)
    Me.S = s
  End Sub
  Private Function ReadExact(n As Integer) As Byte()
    Dim b(n - 1) As Byte, o = 0
    While o < n
      Dim k = S.Read(b, o, n - o)
      If k <= 0 Then Return Nothing
      o += k
    End While
    Return b
  End Function
  ' Reads one message (all packets up to EOM). Returns type, or -1 on close.
  Public Function ReadMessage(ByRef payload As Byte()) As Integer
    Dim ms As New MemoryStream(), type = -1
    Do
      Dim h = ReadExact(8)
      If h Is Nothing Then Return -1
      type = h(0)
      If ms.Length = 0 Then LastStatus = h(1)
      Dim len = (CInt(h(2)) << 8) Or h(3)
      Dim body = ReadExact(len - 8)
      If body Is Nothing Then Return -1
      ms.Write(body, 0, body.Length)
      If (h(1) And 1) <> 0 Then Exit Do
    Loop
    payload = ms.ToArray()
    Return type
  End Function
  Public Sub Send(type As Byte, data As Byte())
    Dim max = PacketSize - 8, o = 0
    Do
      Dim n = Math.Min(max, data.Length - o)
      Dim last = o + n >= data.Length
      Dim h As Byte() = {type, CByte(If(last, 1, 0)), CByte(((n + 8) >> 8) And &HFF), CByte((n + 8) And &HFF), 0, 51, packetId, 0}
      packetId = CByte((packetId + 1) Mod 256)
      S.Write(h, 0, 8) : S.Write(data, o, n)
      o += n
      If last Then Exit Do
    Loop
    S.Flush()
  End Sub
End Class
