' Stand-in for SQL Server: the TDS 7.4 packets and tokens that System.Data.SqlClient exchanges
' with the server (PRELOGIN, LOGIN7, SQL batch, RPC, transaction manager, attention).

''' <summary>A column of a result set: its name and the TDS type it is sent as.</summary>
Public Class Col
  Public Name As String
  Public Kind As String ' bit, tinyint, smallint, int, bigint, float, datetime, nvarchar, varbinary
  Sub New(n As String, k As String)
    Name = n : Kind = k
  End Sub
End Class

Public Class Tds
  Public ReadOnly S As IO.Stream
  Public PacketSize As Integer = 4096
  Dim Buf As New MemoryStream
  ' Czech_CI_AS: LCID 0x405, ignore case, kana and width; sent for every character column.
  Public Shared ReadOnly Collation As Byte() = {5, 4, &HD0, 0, 0}

  Sub New(stream As IO.Stream)
    S = stream
  End Sub

  Function ReadExact(n As Integer) As Byte()
    Dim b(n - 1) As Byte, got = 0
    While got < n
      Dim r = S.Read(b, got, n - got)
      If r <= 0 Then Throw New EndOfStreamException()
      got += r
    End While
    Return b
  End Function

  ''' <summary>Reads one message (all packets up to end of message); returns the payload.</summary>
  Function ReadMessage(ByRef type As Byte, ByRef status As Byte) As Byte()
    Dim m As New MemoryStream, first = True
    Do
      Dim h = ReadExact(8)
      If first Then type = h(0) : status = h(1) : first = False
      Dim len = h(2) * 256 + h(3)
      m.Write(ReadExact(len - 8), 0, len - 8)
      If (h(1) And 1) = 1 Then Return m.ToArray()
    Loop
  End Function

  ''' <summary>Sends the buffered tokens as a reply message split into packets.</summary>
  Sub Flush(Optional type As Byte = 4)
    Dim data = Buf.ToArray(), pos = 0, id As Byte = 1
    Buf.SetLength(0)
    Do
      Dim n = Math.Min(PacketSize - 8, data.Length - pos)
      ' Bytes 4 and 5, the SPID, stay 0 in every packet, where SQL Server puts the session's
      ' process id.
      Dim h As Byte() = {type, If(pos + n >= data.Length, CByte(1), CByte(0)), CByte((n + 8) >> 8), CByte((n + 8) And 255), 0, 0, id, 0}
      S.Write(h, 0, 8) : S.Write(data, pos, n)
      pos += n : id = CByte((id + 1) And 255)
    Loop While pos < data.Length
    S.Flush()
  End Sub

  Sub B(ParamArray v As Byte())
    Buf.Write(v, 0, v.Length)
  End Sub
  Sub U16(v As Integer)
    B(CByte(v And 255), CByte((v >> 8) And 255))
  End Sub
  Sub I32(v As Integer)
    B(BitConverter.GetBytes(v))
  End Sub
  Sub I64(v As Long)
    B(BitConverter.GetBytes(v))
  End Sub
  Sub BVar(t As String)
    B(CByte(t.Length)) : B(Encoding.Unicode.GetBytes(t))
  End Sub
  Sub USVar(t As String)
    U16(t.Length) : B(Encoding.Unicode.GetBytes(t))
  End Sub
  ' Tokens whose length is known only after writing: start and patch the USHORT length.
  Function Mark() As Long
    U16(0) : Return Buf.Position
  End Function
  Sub Patch(p As Long)
    Dim e = Buf.Position, n = CInt(e - p)
    Buf.Position = p - 2 : U16(n) : Buf.Position = e
  End Sub

  Sub PreloginReply()
    ' VERSION, ENCRYPTION = NOT_SUP, INSTOPT, THREADID, MARS, terminator
    B(0, 0, 26, 0, 6, 1, 0, 32, 0, 1, 2, 0, 33, 0, 1, 3, 0, 34, 0, 4, 4, 0, 38, 0, 1, &HFF)
    B(15, 0, 7, &HD0, 0, 0, 2, 0, 0, 0, 0, 0, 0)
    Flush()
  End Sub

  Sub EnvChange(kind As Byte, nw As String, old As String)
    B(&HE3) : Dim p = Mark() : B(kind) : BVar(nw) : BVar(old) : Patch(p)
  End Sub
  Sub EnvBytes(kind As Byte, nw As Byte(), old As Byte())
    B(&HE3) : Dim p = Mark() : B(kind, CByte(nw.Length)) : B(nw) : B(CByte(old.Length)) : B(old) : Patch(p)
  End Sub

  Sub LoginAck()
    B(&HAD) : Dim p = Mark() : B(1, &H74, 0, 0, 4) : BVar("Microsoft SQL Server") : B(15, 0, 7, &HD0) : Patch(p)
  End Sub

  Sub Message(info As Boolean, number As Integer, cls As Byte, text As String)
    B(If(info, CByte(&HAB), CByte(&HAA))) : Dim p = Mark()
    ' The server and procedure names are always empty and the line number is always 1, where SQL
    ' Server fills in the real values.
    I32(number) : B(1, cls) : USVar(text) : BVar("") : BVar("") : I32(1) : Patch(p)
  End Sub

  Sub Done(token As Byte, status As Integer, cmd As Integer, count As Long)
    B(token) : U16(status) : U16(cmd) : I64(count)
  End Sub

  Sub ReturnStatus(v As Integer)
    B(&H79) : I32(v)
  End Sub

  Sub Result(cols As List(Of Col), rows As List(Of Object()))
    B(&H81) : U16(cols.Count)
    For Each c In cols
      I32(0) : U16(1)
      Select Case c.Kind
        Case "bit" : B(&H68, 1)
        Case "tinyint" : B(&H26, 1)
        Case "smallint" : B(&H26, 2)
        Case "int" : B(&H26, 4)
        Case "bigint" : B(&H26, 8)
        Case "float" : B(&H6D, 8)
        Case "datetime" : B(&H6F, 8)
        ' Every varbinary and character column is declared with the MAX length and sent in PLP
        ' form, unlike SQL Server, which reports each column's declared length.
        Case "varbinary" : B(&HA5) : U16(&HFFFF)
        Case Else : B(&HE7) : U16(&HFFFF) : B(Collation)
      End Select
      BVar(c.Name)
    Next
    For Each r In rows
      B(&HD1)
      For i = 0 To cols.Count - 1
        Dim v = r(i)
        Dim k = cols(i).Kind
        If v Is Nothing OrElse TypeOf v Is DBNull Then
          If k = "nvarchar" OrElse k = "varbinary" Then I64(-1) Else B(0)
          Continue For
        End If
        Select Case k
          Case "bit" : B(1, If(CBool(v), CByte(1), CByte(0)))
          Case "tinyint" : B(1, CByte(v))
          Case "smallint" : B(2) : B(BitConverter.GetBytes(CShort(v)))
          Case "int" : B(4) : I32(CInt(v))
          Case "bigint" : B(8) : I64(CLng(v))
          Case "float" : B(8) : B(BitConverter.GetBytes(CDbl(v)))
          Case "datetime"
            Dim d = CDate(v)
            B(8) : I32(CInt((d.Date - New DateTime(1900, 1, 1)).TotalDays)) : I32(CInt(Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3)))
          Case Else
            Dim data = If(TypeOf v Is Byte(), CType(v, Byte()), Encoding.Unicode.GetBytes(Engine.Str(v)))
            I64(data.Length)
            If data.Length > 0 Then I32(data.Length) : B(data)
            I32(0)
        End Select
      Next
    Next
  End Sub
End Class

''' <summary>Reads the payload of a client message: LOGIN7 fields, ALL_HEADERS, RPC parameters.</summary>
Public Class PayloadReader
  Public D As Byte(), P As Integer
  Sub New(data As Byte())
    D = data
  End Sub
  Function U8() As Integer
    P += 1 : Return D(P - 1)
  End Function
  Function U16() As Integer
    P += 2 : Return D(P - 2) Or (CInt(D(P - 1)) << 8)
  End Function
  Function I32() As Integer
    P += 4 : Return BitConverter.ToInt32(D, P - 4)
  End Function
  Function Bytes(n As Integer) As Byte()
    Dim r(n - 1) As Byte
    Array.Copy(D, P, r, 0, n) : P += n : Return r
  End Function
  Function Uni(chars As Integer) As String
    P += chars * 2 : Return Encoding.Unicode.GetString(D, P - chars * 2, chars * 2)
  End Function
  Sub SkipAllHeaders()
    P += BitConverter.ToInt32(D, P)
  End Sub
  ''' <summary>A LOGIN7 string: offset and length (in characters) at the given place of the fixed part.</summary>
  Function LoginField(at As Integer, Optional password As Boolean = False) As String
    Dim off = D(at) Or (CInt(D(at + 1)) << 8), n = D(at + 2) Or (CInt(D(at + 3)) << 8)
    Dim b(n * 2 - 1) As Byte
    Array.Copy(D, off, b, 0, n * 2)
    If password Then
      For i = 0 To b.Length - 1
        Dim x = b(i) Xor &HA5
        b(i) = CByte(((x << 4) And &HF0) Or (x >> 4))
      Next
    End If
    Return Encoding.Unicode.GetString(b)
  End Function

  Function Plp() As Byte()
    Dim total = BitConverter.ToInt64(D, P) : P += 8
    If total = -1 Then Return Nothing
    Dim m As New MemoryStream
    Do
      Dim n = I32()
      If n = 0 Then Return m.ToArray()
      m.Write(D, P, n) : P += n
    Loop
  End Function

  Shared Function Enc(coll As Byte()) As Encoding
    Try
      Return Encoding.GetEncoding(Globalization.CultureInfo.GetCultureInfo(coll(0) Or (CInt(coll(1)) << 8) Or ((coll(2) And 15) << 16)).TextInfo.ANSICodePage)
    Catch
      Return Encoding.GetEncoding(1252)
    End Try
  End Function

  ''' <summary>Reads one RPC parameter value by its TYPE_INFO into a .NET value (Nothing for NULL).</summary>
  Function ParamValue() As Object
    Dim t = U8()
    Select Case t
      Case &H26, &H68, &H6D, &H6F, &H6E, &H24 ' INTN BITN FLTN DATETIMN MONEYN GUID
        U8()
        Dim n = U8()
        If n = 0 Then Return Nothing
        Dim b = Bytes(n)
        Select Case t
          Case &H26 : Return If(n = 1, CObj(CShort(b(0))), If(n = 2, CObj(BitConverter.ToInt16(b, 0)), If(n = 4, CObj(BitConverter.ToInt32(b, 0)), CObj(BitConverter.ToInt64(b, 0)))))
          Case &H68 : Return b(0) <> 0
          Case &H6D : Return If(n = 4, CDbl(BitConverter.ToSingle(b, 0)), BitConverter.ToDouble(b, 0))
          Case &H24 : Return New Guid(b).ToString()
          Case &H6E : Return If(n = 4, BitConverter.ToInt32(b, 0), (CLng(BitConverter.ToInt32(b, 0)) << 32) Or BitConverter.ToUInt32(b, 4)) / 10000D
          Case Else
            If n = 4 Then Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2))
            Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(b, 0)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(b, 4) / 0.3))
        End Select
      Case &H6A, &H6C ' DECIMALN NUMERICN
        U8() : U8()
        Dim scale = U8(), n = U8()
        If n = 0 Then Return Nothing
        Dim sign = U8(), m(15) As Byte
        Array.Copy(D, P, m, 0, n - 1) : P += n - 1
        Return New Decimal(BitConverter.ToInt32(m, 0), BitConverter.ToInt32(m, 4), BitConverter.ToInt32(m, 8), sign = 0, CByte(scale))
      Case &H2A, &H28 ' DATETIME2N DATEN
        Dim scale = If(t = &H2A, U8(), 0), n = U8()
        If n = 0 Then Return Nothing
        Dim b = Bytes(n), tl = If(t = &H2A, n - 3, 0), ticks As Long = 0
        For i = tl - 1 To 0 Step -1
          ticks = ticks * 256 + b(i)
        Next
        Return New DateTime(1, 1, 1).AddDays(b(tl) Or (CInt(b(tl + 1)) << 8) Or (CInt(b(tl + 2)) << 16)).AddTicks(ticks * CLng(10 ^ (7 - scale)))
      Case &HA7, &HAF, &HE7, &HEF, &HA5, &HAD ' varchar char nvarchar nchar varbinary binary
        Dim max = U16()
        Dim coll = If(t = &HA5 OrElse t = &HAD, Nothing, Bytes(5))
        Dim b As Byte()
        If max = &HFFFF Then
          b = Plp()
        Else
          Dim n = U16()
          b = If(n = &HFFFF, Nothing, Bytes(n))
        End If
        If b Is Nothing OrElse coll Is Nothing Then Return b
        Return If(t = &HE7 OrElse t = &HEF, Encoding.Unicode, Enc(coll)).GetString(b)
      Case &HF1 ' XML
        If U8() = 1 Then P += U8() * 2 : P += U8() * 2 : P += U16() * 2
        Dim b = Plp()
        If b Is Nothing Then Return Nothing
        Return If(b.Length >= 2 AndAlso b(0) = &HFF AndAlso b(1) = &HFE, Encoding.Unicode.GetString(b, 2, b.Length - 2), Encoding.Unicode.GetString(b))
    End Select
    ' Any type not matched above, such as time or datetimeoffset, ends here, while SQL Server
    ' accepts those parameters.
    Throw New SqlError("Parameter type 0x" & Hex(t) & " is not supported.")
  End Function
End Class

''' <summary>An error that reaches the client as an ERROR token.</summary>
Public Class SqlError
  Inherits Exception
  Public Number As Integer
  Sub New(msg As String, Optional num As Integer = 50000)
    MyBase.New(msg)
    Number = num
  End Sub
End Class
