' A stand-in for SQL Server for tests and tries on this machine: the TDS protocol (MS-TDS 7.4)
' as far as System.Data.SqlClient uses it, with SMP (MS-SMP) session multiplexing for MARS.
' No encryption: pre-login answers that it is not supported.

''' <summary>A TDS type: its code and the lengths, precision and collation of its TYPE_INFO.</summary>
Friend Class TdsType
    Public Code As Byte
    Public Size As Integer
    Public Precision As Byte
    Public Scale As Byte
    Public Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}

    Public Sub New(code As Byte, size As Integer, Optional precision As Byte = 0, Optional scale As Byte = 0)
        Me.Code = code
        Me.Size = size
        Me.Precision = precision
        Me.Scale = scale
    End Sub

    Public ReadOnly Property Plp As Boolean
        Get
            Return Size = &HFFFF AndAlso IsVar OrElse Code = &HF1
        End Get
    End Property

    Public ReadOnly Property IsVar As Boolean
        Get
            Return Code = &HE7 OrElse Code = &HEF OrElse Code = &HA7 OrElse Code = &HAF OrElse Code = &HA5 OrElse Code = &HAD
        End Get
    End Property

    Public ReadOnly Property IsText As Boolean
        Get
            Return Code = &HE7 OrElse Code = &HEF OrElse Code = &HA7 OrElse Code = &HAF OrElse Code = &HF1 OrElse Code = &H23 OrElse Code = &H63
        End Get
    End Property

    ''' <summary>
    ''' The type SQL Server would give a column: from its declared SQLite type, else from its values.
    ''' The rows' values are turned into that type's .NET values; a column whose values do not fit
    ''' its type goes out as nvarchar.
    ''' </summary>
    Public Shared Function ForColumn(declared As String, rows As List(Of Object()), c As Integer) As TdsType
        Dim decl = If(declared, "").ToLowerInvariant()
        Dim args = decl.Split("("c, ")"c, ","c).Skip(1).Select(Function(x) x.Trim()).Where(Function(x) x <> "" AndAlso IsNumeric(x)).Select(Function(x) CInt(x)).ToList()
        Dim base = decl.Split("("c)(0).Trim()
        Dim values = rows.Select(Function(r) r(c)).Where(Function(v) v IsNot Nothing AndAlso Not IsDBNull(v)).ToList()
        Dim t As TdsType
        Select Case base
            Case "bigint" : t = New TdsType(&H26, 8)
            Case "int", "integer", "mediumint" : t = New TdsType(&H26, 4)
            Case "smallint" : t = New TdsType(&H26, 2)
            Case "tinyint" : t = New TdsType(&H26, 1)
            Case "bit", "bool", "boolean" : t = New TdsType(&H68, 1)
            ' Date, datetime2 and smalldatetime columns all go out as 8-byte datetime here, so
            ' times are rounded to 1/300 second. SQL Server sends each in its own type: date,
            ' datetime2 with its scale, and smalldatetime as 4-byte datetimen.
            Case "datetime", "smalldatetime", "datetime2", "date" : t = New TdsType(&H6F, 8)
            Case "float", "double" : t = New TdsType(&H6D, 8)
            Case "real" : t = New TdsType(&H6D, 4)
            Case "money" : t = New TdsType(&H6E, 8)
            Case "smallmoney" : t = New TdsType(&H6E, 4)
            Case "decimal", "numeric"
                t = DecimalType(If(args.Count > 0, args(0), 18), If(args.Count > 1, args(1), 0))
            Case "uniqueidentifier", "guid" : t = New TdsType(&H24, 16)
            ' Every binary type, image and blob included, is sent as varbinary of 8000 bytes
            ' (widened below when a value is longer). SQL Server keeps binary as fixed-length
            ' binary and image as its own type.
            Case "binary", "varbinary", "image", "blob" : t = New TdsType(&HA5, 8000)
            Case "char", "varchar", "nchar", "nvarchar", "text", "ntext", "sysname", "xml"
                ' Char, varchar, text and xml columns alike are sent as nvarchar, with a declared
                ' length of up to 4000 doubled into bytes. A client therefore sees Unicode text
                ' where SQL Server would report varchar, char, text or xml.
                t = New TdsType(&HE7, If(args.Count > 0 AndAlso args(0) > 0 AndAlso args(0) <= 4000, args(0) * 2, 8000))
            Case Else
                Dim v = values.FirstOrDefault()
                If v Is Nothing OrElse TypeOf v Is Integer OrElse TypeOf v Is Long OrElse TypeOf v Is Short OrElse TypeOf v Is Byte Then
                    t = New TdsType(&H26, 4)
                ElseIf TypeOf v Is Double OrElse TypeOf v Is Single Then
                    t = New TdsType(&H6D, 8)
                ElseIf TypeOf v Is Decimal Then
                    t = DecimalType(38, CByte(values.OfType(Of Decimal)().Max(Function(d) (Decimal.GetBits(d)(3) >> 16) And &HFF)))
                ElseIf TypeOf v Is Boolean Then
                    t = New TdsType(&H68, 1)
                ElseIf TypeOf v Is Date OrElse values.All(Function(x) TypeOf x Is String AndAlso
                        Text.RegularExpressions.Regex.IsMatch(CStr(x), "^\d{4}-\d\d-\d\d \d\d:\d\d:\d\d(\.\d+)?$")) Then
                    ' dates computed by SQLite (GETDATE()) come as texts
                    t = New TdsType(&H6F, 8)
                ElseIf TypeOf v Is Guid Then
                    t = New TdsType(&H24, 16)
                ElseIf TypeOf v Is Byte() Then
                    t = New TdsType(&HA5, 8000)
                Else
                    t = New TdsType(&HE7, 8000)
                End If
        End Select
        If t.Code = &H26 AndAlso t.Size = 4 AndAlso values.Any(Function(v) IsNumeric(v) AndAlso (CDbl(v) > Integer.MaxValue OrElse CDbl(v) < Integer.MinValue)) Then t.Size = 8
        Dim converted As New List(Of Object)
        Try
            For Each r In rows
                converted.Add(t.ToClr(r(c)))
            Next
        Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException OrElse
                                   TypeOf ex Is ArgumentException OrElse TypeOf ex Is SqlTypeException
            t = New TdsType(&HE7, 8000)
            converted.Clear()
            For Each r In rows
                converted.Add(t.ToClr(r(c)))
            Next
        End Try
        For i = 0 To rows.Count - 1
            rows(i)(c) = converted(i)
        Next
        If t.IsVar AndAlso rows.Any(Function(r) r(c) IsNot Nothing AndAlso Not IsDBNull(r(c)) AndAlso t.Bytes(r(c)).Length > t.Size) Then t.Size = If(rows.All(Function(r) IsDBNull(r(c)) OrElse t.Bytes(r(c)).Length <= 8000), 8000, &HFFFF)
        Return t
    End Function

    Private Shared Function DecimalType(precision As Integer, scale As Integer) As TdsType
        Dim p = Math.Max(1, Math.Min(38, precision))
        Return New TdsType(&H6A, 1 + If(p <= 9, 4, If(p <= 19, 8, If(p <= 28, 12, 16))), CByte(p), CByte(Math.Min(p, scale)))
    End Function

    ''' <summary>A value as the .NET type of this TDS type.</summary>
    Public Function ToClr(v As Object) As Object
        If v Is Nothing OrElse IsDBNull(v) Then Return DBNull.Value
        Dim inv = Globalization.CultureInfo.InvariantCulture
        Select Case Code
            Case &H26, &H30, &H34, &H38, &H7F
                If TypeOf v Is String Then v = Double.Parse(CStr(v), inv)
                Select Case Size
                    Case 1 : Return Convert.ToByte(v)
                    Case 2 : Return Convert.ToInt16(v)
                    Case 4 : Return Convert.ToInt32(v)
                    Case Else : Return Convert.ToInt64(v)
                End Select
            Case &H68, &H32
                If TypeOf v Is String Then
                    Dim s = CStr(v).Trim()
                    Return s = "1" OrElse s.Equals("true", StringComparison.OrdinalIgnoreCase)
                End If
                Return Convert.ToBoolean(v)
            Case &H6D, &H3E, &H3B
                Return If(Size = 4, CObj(Convert.ToSingle(v, inv)), Convert.ToDouble(v, inv))
            Case &H6A, &H6C
                Return SqlDecimal.ConvertToPrecScale(New SqlDecimal(Convert.ToDecimal(v, inv)), Precision, Scale).Value
            Case &H6E, &H3C, &H7A
                Return Convert.ToDecimal(v, inv)
            Case &H6F, &H3D, &H3A, &H28, &H2A, &H29
                If TypeOf v Is String Then Return Date.Parse(CStr(v), inv)
                If TypeOf v Is DateTimeOffset Then Return CType(v, DateTimeOffset).DateTime
                Return CDate(v)
            Case &H24
                If TypeOf v Is Byte() Then Return New Guid(CType(v, Byte()))
                If TypeOf v Is String Then Return New Guid(CStr(v))
                Return CType(v, Guid)
            Case &HA5, &HAD, &H22
                If TypeOf v Is Guid Then Return CType(v, Guid).ToByteArray()
                Return CType(v, Byte())
            Case Else
                If TypeOf v Is Date Then Return CDate(v).ToString("yyyy-MM-dd HH:mm:ss.fff", inv)
                If TypeOf v Is Byte() Then Return BitConverter.ToString(CType(v, Byte())).Replace("-", "")
                Return Convert.ToString(v, inv)
        End Select
    End Function

    ''' <summary>The bytes of a text or binary value.</summary>
    Public Function Bytes(v As Object) As Byte()
        If TypeOf v Is Byte() Then Return CType(v, Byte())
        ' Single-byte text is always encoded in code page 1252, whatever collation its TYPE_INFO
        ' carries. SQL Server uses the code page of the value's collation.
        If Code = &HA7 OrElse Code = &HAF OrElse Code = &H23 Then Return Encoding.GetEncoding(1252).GetBytes(CStr(v))
        Return Encoding.Unicode.GetBytes(CStr(v))
    End Function

    Public Sub WriteInfo(w As BinaryWriter)
        w.Write(Code)
        Select Case Code
            Case &H26, &H68, &H6D, &H6E, &H6F, &H24
                w.Write(CByte(Size))
            Case &H6A, &H6C
                w.Write(CByte(Size))
                w.Write(Precision)
                w.Write(Scale)
            Case &HE7, &HEF, &HA7, &HAF
                w.Write(CUShort(Size))
                w.Write(Collation)
            Case &HA5, &HAD
                w.Write(CUShort(Size))
            Case &H29, &H2A, &H2B
                w.Write(Scale)
            Case &H23, &H63
                w.Write(Size)
                w.Write(Collation)
            Case &H22
                w.Write(Size)
            Case &HF1
                w.Write(CByte(0))
        End Select
    End Sub

    Public Shared Function ReadInfo(r As BinaryReader) As TdsType
        Dim code = r.ReadByte()
        Dim t As New TdsType(code, 0)
        Select Case code
            Case &H30, &H32 : t.Size = 1
            Case &H34 : t.Size = 2
            Case &H38, &H3B, &H3A, &H7A : t.Size = 4
            Case &H7F, &H3E, &H3D, &H3C : t.Size = 8
            Case &H1F, &H28
            Case &H26, &H68, &H6D, &H6E, &H6F, &H24
                t.Size = r.ReadByte()
            Case &H6A, &H6C
                t.Size = r.ReadByte()
                t.Precision = r.ReadByte()
                t.Scale = r.ReadByte()
            Case &HE7, &HEF, &HA7, &HAF
                t.Size = r.ReadUInt16()
                t.Collation = r.ReadBytes(5)
            Case &HA5, &HAD
                t.Size = r.ReadUInt16()
            Case &H29, &H2A, &H2B
                t.Scale = r.ReadByte()
            Case &H23, &H63
                t.Size = r.ReadInt32()
                t.Collation = r.ReadBytes(5)
            Case &H22
                t.Size = r.ReadInt32()
            Case &HF1
                If r.ReadByte() <> 0 Then Throw New StandInError(50000, "XML parameters with a schema are not supported.")
            Case Else
                Throw New StandInError(50000, "The stand-in does not take parameters of TDS type 0x" & code.ToString("X2") & ".")
        End Select
        Return t
    End Function

    Public Function ReadValue(r As BinaryReader) As Object
        Dim len As Integer
        Select Case Code
            Case &H1F : Return DBNull.Value
            Case &H30, &H32, &H34, &H38, &H7F, &H3B, &H3E, &H3D, &H3A, &H3C, &H7A : len = Size
            Case &H22, &H23, &H63
                len = r.ReadInt32()
                If len < 0 Then Return DBNull.Value
            Case Else
                If Plp Then
                    Dim total = r.ReadUInt64()
                    If total = UInt64.MaxValue Then Return DBNull.Value
                    Dim ms As New MemoryStream
                    Do
                        Dim chunk = r.ReadInt32()
                        If chunk = 0 Then Exit Do
                        ms.Write(r.ReadBytes(chunk), 0, chunk)
                    Loop
                    Return FromBytes(ms.ToArray())
                End If
                len = If(IsVar, CInt(r.ReadUInt16()), r.ReadByte())
                If IsVar AndAlso len = &HFFFF OrElse Not IsVar AndAlso len = 0 Then Return DBNull.Value
        End Select
        Dim b = r.ReadBytes(len)
        Select Case Code
            Case &H26, &H30, &H34, &H38, &H7F
                Select Case len
                    Case 1 : Return b(0)
                    Case 2 : Return BitConverter.ToInt16(b, 0)
                    Case 4 : Return BitConverter.ToInt32(b, 0)
                    Case Else : Return BitConverter.ToInt64(b, 0)
                End Select
            Case &H68, &H32 : Return b(0) <> 0
            Case &H6D, &H3B, &H3E : Return If(len = 4, CDbl(BitConverter.ToSingle(b, 0)), BitConverter.ToDouble(b, 0))
            Case &H6E, &H3C, &H7A
                Dim cents = If(len = 4, CLng(BitConverter.ToInt32(b, 0)), (CLng(BitConverter.ToInt32(b, 0)) << 32) Or BitConverter.ToUInt32(b, 4))
                Return cents / 10000D
            Case &H6A, &H6C
                Dim data(3) As Integer
                For i = 0 To (len - 1) \ 4 - 1
                    data(i) = BitConverter.ToInt32(b, 1 + i * 4)
                Next
                Return New SqlDecimal(Precision, Scale, b(0) = 1, data).Value
            Case &H6F, &H3D, &H3A
                If len = 4 Then Return New Date(1900, 1, 1).AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2))
                Return New Date(1900, 1, 1).AddDays(BitConverter.ToInt32(b, 0)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(b, 4) * 10 / 3.0))
            Case &H28 : Return Date.MinValue.AddDays(b(0) Or (CInt(b(1)) << 8) Or (CInt(b(2)) << 16))
            Case &H29, &H2A, &H2B
                Dim tl = If(Scale <= 2, 3, If(Scale <= 4, 4, 5))
                Dim units As Long = 0
                For i = tl - 1 To 0 Step -1
                    units = (units << 8) Or b(i)
                Next
                Dim time = TimeSpan.FromTicks(units * CLng(10 ^ (7 - Scale)))
                If Code = &H29 Then Return time
                Dim d = Date.MinValue.AddDays(b(tl) Or (CInt(b(tl + 1)) << 8) Or (CInt(b(tl + 2)) << 16)).Add(time)
                If Code = &H2A Then Return d
                Dim offset = TimeSpan.FromMinutes(BitConverter.ToInt16(b, tl + 3))
                Return New DateTimeOffset(d.Add(offset), offset)
            Case &H24 : Return New Guid(b)
            Case Else : Return FromBytes(b)
        End Select
    End Function

    Private Function FromBytes(b As Byte()) As Object
        If Code = &HA7 OrElse Code = &HAF OrElse Code = &H23 Then Return Encoding.GetEncoding(1252).GetString(b)
        If IsText Then Return Encoding.Unicode.GetString(b)
        Return b
    End Function

    ''' <summary>Writes a value already of this type's .NET type (see ToClr).</summary>
    Public Sub WriteValue(w As BinaryWriter, v As Object)
        Dim isNull = v Is Nothing OrElse IsDBNull(v)
        If Plp Then
            If isNull Then
                w.Write(UInt64.MaxValue)
                Return
            End If
            Dim b = Bytes(v)
            w.Write(CULng(b.Length))
            If b.Length > 0 Then
                w.Write(b.Length)
                w.Write(b)
            End If
            w.Write(0)
            Return
        End If
        If IsVar Then
            If isNull Then
                w.Write(UShort.MaxValue)
            Else
                Dim b = Bytes(v)
                If b.Length > Size Then Array.Resize(b, Size)
                w.Write(CUShort(b.Length))
                w.Write(b)
            End If
            Return
        End If
        If isNull Then
            w.Write(CByte(0))
            Return
        End If
        Select Case Code
            Case &H26
                w.Write(CByte(Size))
                Select Case Size
                    Case 1 : w.Write(CByte(v))
                    Case 2 : w.Write(CShort(v))
                    Case 4 : w.Write(CInt(v))
                    Case Else : w.Write(CLng(v))
                End Select
            Case &H68
                w.Write(CByte(1))
                w.Write(CByte(If(CBool(v), 1, 0)))
            Case &H6D
                w.Write(CByte(Size))
                If Size = 4 Then w.Write(CSng(v)) Else w.Write(CDbl(v))
            Case &H6E
                w.Write(CByte(Size))
                Dim cents = CLng(Math.Round(CDec(v) * 10000D))
                If Size = 4 Then
                    w.Write(CInt(cents))
                Else
                    w.Write(CInt(cents >> 32))
                    w.Write(CUInt(cents And &HFFFFFFFFL))
                End If
            Case &H6A, &H6C
                Dim d = SqlDecimal.ConvertToPrecScale(New SqlDecimal(CDec(v)), Precision, Scale)
                w.Write(CByte(Size))
                w.Write(CByte(If(d.IsPositive, 1, 0)))
                For i = 0 To (Size - 1) \ 4 - 1
                    w.Write(d.Data(i))
                Next
            Case &H6F
                Dim d = CDate(v)
                Dim days = (d.Date - New Date(1900, 1, 1)).Days
                Dim ticks = CLng(Math.Round(d.TimeOfDay.Ticks * 300.0 / TimeSpan.TicksPerSecond))
                If ticks >= 25920000 Then
                    days += 1
                    ticks -= 25920000
                End If
                w.Write(CByte(8))
                w.Write(days)
                w.Write(CUInt(ticks))
            Case &H24
                w.Write(CByte(16))
                w.Write(CType(v, Guid).ToByteArray())
            Case &H28, &H29, &H2A, &H2B
                Dim d = If(TypeOf v Is TimeSpan, Date.MinValue.Add(CType(v, TimeSpan)), CDate(v))
                Dim tl = If(Code = &H28, 0, If(Scale <= 2, 3, If(Scale <= 4, 4, 5)))
                Dim units = d.TimeOfDay.Ticks \ CLng(10 ^ (7 - Scale))
                Dim days = CInt((d.Date - Date.MinValue).TotalDays)
                w.Write(CByte(tl + If(Code = &H29, 0, 3) + If(Code = &H2B, 2, 0)))
                For i = 0 To tl - 1
                    w.Write(CByte((units >> (8 * i)) And &HFF))
                Next
                If Code <> &H29 Then
                    w.Write(CByte(days And &HFF))
                    w.Write(CByte((days >> 8) And &HFF))
                    w.Write(CByte((days >> 16) And &HFF))
                End If
                ' The offset is always written as zero minutes, and the time is written as given.
                ' SQL Server sends the time in UTC together with the value's own offset.
                If Code = &H2B Then w.Write(CShort(0))
        End Select
    End Sub
End Class

''' <summary>One client connection: pre-login, login, then batches, RPCs and transaction requests.</summary>
Friend Class TdsConnection
    Private Shared NextTransaction As Long
    Private ReadOnly Client As TcpClient
    Private ReadOnly Net As Stream
    Private ReadOnly DataDir As String
    Private ReadOnly SchemaDir As String
    Private Session As SqlSession
    Private LoginDb As String
    Private PacketSize As Integer = 4096
    Private NewPacketSize As Integer
    Private MarsAsked As Boolean
    Private Mars As Boolean
    Private Transaction As Long
    Private ReadOnly Sessions As New Dictionary(Of Integer, SmpSession) From {{0, New SmpSession}}

    ''' <summary>An SMP session (or the one stream without MARS): its bytes and packet counts.</summary>
    Private Class SmpSession
        Public Buffer As New MemoryStream
        Public Received As UInteger
        Public Sent As UInteger
    End Class

    Private Class Message
        Public Type As Byte
        Public Status As Byte
        Public Data As Byte()
    End Class

    Public Sub New(client As TcpClient, dataDir As String, schemaDir As String)
        Me.Client = client
        Net = client.GetStream()
        Me.DataDir = dataDir
        Me.SchemaDir = schemaDir
    End Sub

    ''' <summary>
    ''' Reads on a thread of its own, so that an attention (cancel, timeout) can stop the running
    ''' statement; pre-login and login are answered there, the requests after them here in turn.
    ''' </summary>
    Public Sub Run()
        Dim queue As New Concurrent.BlockingCollection(Of KeyValuePair(Of Integer, Message))
        Dim reader As New Threading.Thread(
            Sub()
                Try
                    Do
                        Dim sid As Integer
                        Dim m = ReadMessage(sid)
                        If m Is Nothing Then Exit Do
                        If m.Type = &H12 OrElse m.Type = &H10 Then
                            If Not Handle(m, sid) Then Exit Do
                        Else
                            If m.Type = 6 AndAlso Session IsNot Nothing Then Session.Interrupt()
                            queue.Add(New KeyValuePair(Of Integer, Message)(sid, m))
                        End If
                    Loop
                Catch ex As Exception
                    Unexpected(ex)
                Finally
                    queue.CompleteAdding()
                End Try
            End Sub)
        reader.IsBackground = True
        reader.Start()
        Try
            For Each item In queue.GetConsumingEnumerable()
                If Not Handle(item.Value, item.Key) Then Exit For
            Next
        Catch ex As Exception
            Unexpected(ex)
        Finally
            If Session IsNot Nothing Then Session.Dispose()
            Client.Close()
        End Try
    End Sub

    ''' <summary>A closed connection ends quietly; anything else is written to the error output.</summary>
    Private Shared Sub Unexpected(ex As Exception)
        If Not (TypeOf ex Is IOException OrElse TypeOf ex Is ObjectDisposedException) Then Console.Error.WriteLine(ex.ToString())
    End Sub

    ' ---- packets ----

    Private Function ReadExact(n As Integer) As Byte()
        Dim b(n - 1) As Byte
        Dim got = 0
        Do While got < n
            Dim k = Net.Read(b, got, n - got)
            If k <= 0 Then Return Nothing
            got += k
        Loop
        Return b
    End Function

    ''' <summary>The next whole TDS message of any session; Nothing when the client has gone.</summary>
    Private Function ReadMessage(ByRef sid As Integer) As Message
        Do
            SyncLock Sessions
                For Each kv In Sessions
                    Dim m = TakeMessage(kv.Value)
                    If m IsNot Nothing Then
                        sid = kv.Key
                        Return m
                    End If
                Next
            End SyncLock
            If Mars Then
                Dim h = ReadExact(16)
                If h Is Nothing Then Return Nothing
                Dim id As Integer = BitConverter.ToUInt16(h, 2)
                Dim data = If(h(1) = 8, ReadExact(CInt(BitConverter.ToUInt32(h, 4)) - 16), New Byte() {})
                If data Is Nothing Then Return Nothing
                SyncLock Sessions
                    If h(1) = 1 Then Sessions(id) = New SmpSession
                    If h(1) = 4 Then Sessions.Remove(id)
                    Dim s As SmpSession = Nothing
                    If h(1) = 8 AndAlso Sessions.TryGetValue(id, s) Then
                        s.Buffer.Write(data, 0, data.Length)
                        s.Received += 1UI
                        ' a message in several packets: the client may send more than its window
                        If (data(1) And 1) = 0 Then SendSmp(id, 2, Nothing)
                    End If
                End SyncLock
            Else
                Dim h = ReadExact(8)
                If h Is Nothing Then Return Nothing
                Dim body = ReadExact(h(2) * 256 + h(3) - 8)
                If body Is Nothing Then Return Nothing
                Sessions(0).Buffer.Write(h, 0, 8)
                Sessions(0).Buffer.Write(body, 0, body.Length)
            End If
        Loop
    End Function

    Private Shared Function TakeMessage(s As SmpSession) As Message
        Dim b = s.Buffer.ToArray()
        Dim pos = 0
        Dim data As New MemoryStream
        Do While pos + 8 <= b.Length
            Dim len = b(pos + 2) * 256 + b(pos + 3)
            If pos + len > b.Length Then Exit Do
            data.Write(b, pos + 8, len - 8)
            If (b(pos + 1) And 1) = 1 Then
                Dim m As New Message With {.Type = b(0), .Status = b(1), .Data = data.ToArray()}
                s.Buffer = New MemoryStream
                s.Buffer.Write(b, pos + len, b.Length - pos - len)
                Return m
            End If
            pos += len
        Loop
        Return Nothing
    End Function

    ''' <summary>An SMP packet: DATA (8) with a TDS packet, or ACK (2) of the client's window.</summary>
    Private Sub SendSmp(sid As Integer, flags As Byte, packet As Byte())
        Dim s As SmpSession = Nothing
        SyncLock Sessions
            If Not Sessions.TryGetValue(sid, s) Then Return
            Dim h(15) As Byte
            h(0) = &H53
            h(1) = flags
            BitConverter.GetBytes(CUShort(sid)).CopyTo(h, 2)
            BitConverter.GetBytes(CUInt(16 + If(packet Is Nothing, 0, packet.Length))).CopyTo(h, 4)
            BitConverter.GetBytes(s.Sent).CopyTo(h, 8)
            BitConverter.GetBytes(s.Received + 4UI).CopyTo(h, 12)
            If flags = 8 Then s.Sent += 1UI
            Net.Write(h, 0, 16)
            If packet IsNot Nothing Then Net.Write(packet, 0, packet.Length)
        End SyncLock
    End Sub

    ''' <summary>Sends a tabular response in packets of the agreed size.</summary>
    Private Sub Send(sid As Integer, data As Byte())
        Dim pos = 0
        Dim id = 1
        Dim last As Boolean
        Do
            Dim n = Math.Min(PacketSize - 8, data.Length - pos)
            last = pos + n >= data.Length
            Dim p(n + 7) As Byte
            p(0) = 4
            p(1) = CByte(If(last, 1, 0))
            p(2) = CByte((n + 8) >> 8)
            p(3) = CByte((n + 8) And &HFF)
            p(5) = 51
            p(6) = CByte(id And &HFF)
            Array.Copy(data, pos, p, 8, n)
            If Mars Then SendSmp(sid, 8, p) Else Net.Write(p, 0, p.Length)
            pos += n
            id += 1
        Loop Until last
        Net.Flush()
    End Sub

    ' ---- messages ----

    Private Function Handle(m As Message, sid As Integer) As Boolean
        Dim ms As New MemoryStream
        Dim w As New BinaryWriter(ms, Encoding.Unicode)
        Dim keep = True
        Try
            If Session IsNot Nothing AndAlso (m.Status And &H18) <> 0 Then Session.Reset(LoginDb)
            Select Case m.Type
                Case &H12 : PreLogin(m.Data, w)
                Case &H10 : keep = Login(m.Data, w)
                Case &H1 : Batch(m.Data, w)
                Case &H3 : Rpc(m.Data, w)
                Case &HE : TransactionRequest(m.Data, w)
                Case &H6 : Done(w, &HFD, &H20, 0, 0)
                Case Else : Throw New StandInError(50000, "The stand-in does not take TDS messages of type " & m.Type & ".")
            End Select
        Catch ex As Exception
            ms.SetLength(0)
            [Error](w, ex)
            Done(w, &HFD, 2, 0, 0)
            keep = Session IsNot Nothing
        End Try
        w.Flush()
        Send(sid, ms.ToArray())
        If m.Type = &H10 AndAlso keep Then
            PacketSize = NewPacketSize
            Mars = MarsAsked
        End If
        Return keep
    End Function

    Private Sub PreLogin(data As Byte(), w As BinaryWriter)
        Dim i = 0
        Do While i < data.Length AndAlso data(i) <> &HFF
            If data(i) = 4 Then MarsAsked = data(data(i + 1) * 256 + data(i + 2)) = 1
            i += 5
        Loop
        ' VERSION 11.0.2100, ENCRYPTION not supported, INSTOPT, MARS as asked
        Dim options = {New Byte() {0, 0, 0, 0, 0}, New Byte() {1, 0, 0, 0, 0}, New Byte() {2, 0, 0, 0, 0}, New Byte() {4, 0, 0, 0, 0}}
        Dim values = {New Byte() {11, 0, 8, &H34, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {CByte(If(MarsAsked, 1, 0))}}
        Dim offset = options.Length * 5 + 1
        For k = 0 To options.Length - 1
            options(k)(2) = CByte(offset)
            options(k)(4) = CByte(values(k).Length)
            w.Write(options(k))
            offset += values(k).Length
        Next
        w.Write(CByte(&HFF))
        For Each v In values
            w.Write(v)
        Next
    End Sub

    Private Function Login(data As Byte(), w As BinaryWriter) As Boolean
        Dim text = Function(at As Integer) Encoding.Unicode.GetString(data, BitConverter.ToUInt16(data, at), BitConverter.ToUInt16(data, at + 2) * 2)
        Dim user = text(40)
        Dim pwd = Encoding.Unicode.GetBytes(text(44))
        For i = 0 To pwd.Length - 1
            Dim b = pwd(i) Xor &HA5
            pwd(i) = CByte(((b << 4) And &HF0) Or (b >> 4))
        Next
        Dim db = text(68)
        If db = "" Then db = "master"
        If Not SqlSession.LoginOk(DataDir, SchemaDir, user, Encoding.Unicode.GetString(pwd)) Then
            [Error](w, New StandInError(18456, "Login failed for user '" & user & "'.", 14))
            Done(w, &HFD, 2, 0, 0)
            Return False
        End If
        Session = New SqlSession(DataDir, SchemaDir)
        Try
            Session.Open(db)
        Catch ex As Exception
            [Error](w, New StandInError(4060, "Cannot open database """ & db & """ requested by the login. The login failed. " & ex.Message, 11))
            Done(w, &HFD, 2, 0, 0)
            Return False
        End Try
        LoginDb = Session.Database
        Dim size = Math.Max(512, Math.Min(32767, BitConverter.ToInt32(data, 8)))
        EnvChange(w, 1, BVarChar(LoginDb), BVarChar("master"))
        ' Every login is told these same collation bytes, whatever database it opens. SQL Server
        ' reports the collation of the database itself.
        EnvChange(w, 7, New Byte() {5, &H9, &H4, &HD0, &H0, &H34}, New Byte() {0})
        EnvChange(w, 4, BVarChar(size.ToString()), BVarChar(PacketSize.ToString()))
        Token(w, &HAD, Sub(t)
                            t.Write(CByte(1))
                            t.Write(New Byte() {&H74, 0, 0, 4})
                            t.Write(BVarChar("Microsoft SQL Server"))
                            t.Write(New Byte() {11, 0, 8, &H34})
                        End Sub)
        Done(w, &HFD, 0, 0, 0)
        NewPacketSize = size
        Return True
    End Function

    ''' <summary>Skips ALL_HEADERS (transaction descriptor and the like) and gives the rest.</summary>
    Private Shared Function Body(data As Byte()) As BinaryReader
        Dim r As New BinaryReader(New MemoryStream(data), Encoding.Unicode)
        Dim total = If(data.Length >= 4, BitConverter.ToInt32(data, 0), 0)
        If total >= 4 AndAlso total <= data.Length Then r.BaseStream.Position = total
        Return r
    End Function

    Private Sub Batch(data As Byte(), w As BinaryWriter)
        Dim r = Body(data)
        Dim text = Encoding.Unicode.GetString(data, CInt(r.BaseStream.Position), data.Length - CInt(r.BaseStream.Position))
        Dim outs As New List(Of Outcome)
        Try
            Session.Batch(text, SqlSession.NewVariables(), outs)
        Catch ex As Exception
            Outcomes(w, outs, &HFD)
            [Error](w, ex)
            Done(w, &HFD, 2, 0, 0)
            Return
        End Try
        Outcomes(w, outs, &HFD)
        Done(w, &HFD, 0, 0, 0)
    End Sub

    Private Sub Rpc(data As Byte(), w As BinaryWriter)
        Dim r = Body(data)
        Do While r.BaseStream.Position < data.Length
            Dim nameLen = r.ReadUInt16()
            Dim name As String
            If nameLen = &HFFFF Then
                Dim id = r.ReadUInt16()
                ' Only procedure ID 10 gets its name here. The other well-known IDs of MS-TDS
                ' (sp_cursor, sp_prepare, sp_execute and so on) become "sp_" followed by the
                ' number, where SQL Server would run those procedures.
                name = If(id = 10, "sp_executesql", "sp_" & id)
            Else
                name = Encoding.Unicode.GetString(r.ReadBytes(nameLen * 2))
            End If
            r.ReadUInt16()
            Dim args As New List(Of Arg)
            Dim types As New List(Of TdsType)
            Do While r.BaseStream.Position < data.Length
                Dim b = data(CInt(r.BaseStream.Position))
                If b = &HFF OrElse b = &H80 OrElse b = &HFE Then
                    r.ReadByte()
                    Exit Do
                End If
                Dim a As New Arg With {.Name = Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2))}
                a.Output = (r.ReadByte() And 1) = 1
                Dim t = TdsType.ReadInfo(r)
                a.Value = t.ReadValue(r)
                args.Add(a)
                types.Add(t)
            Loop
            Dim more = CUShort(If(r.BaseStream.Position < data.Length, 1, 0))
            Dim outs As New List(Of Outcome)
            Dim vars As Dictionary(Of String, Object)
            Try
                vars = Session.CallProcedure(name, args, outs)
            Catch ex As Exception
                Outcomes(w, outs, &HFF)
                [Error](w, ex)
                Done(w, &HFE, 2, 0, 0)
                Return
            End Try
            Outcomes(w, outs, &HFF)
            w.Write(CByte(&H79))
            w.Write(Session.ReturnStatus)
            For i = 0 To args.Count - 1
                If Not args(i).Output Then Continue For
                Dim t = types(i)
                Dim v As Object = Nothing
                If vars.TryGetValue(args(i).Name, v) Then
                    Try
                        v = t.ToClr(v)
                    Catch ex As Exception
                        v = DBNull.Value
                    End Try
                End If
                w.Write(CByte(&HAC))
                w.Write(CUShort(i))
                w.Write(BVarChar(args(i).Name))
                w.Write(CByte(1))
                w.Write(0)
                w.Write(CUShort(0))
                t.WriteInfo(w)
                t.WriteValue(w, v)
            Next
            Done(w, &HFE, more, 0, 0)
        Loop
    End Sub

    Private Sub TransactionRequest(data As Byte(), w As BinaryWriter)
        Dim r = Body(data)
        Dim kind = r.ReadUInt16()
        Dim outs As New List(Of Outcome)
        ' SqlClient writes the length of a transaction name in bytes, where MS-TDS has characters
        Dim name = Function(trailer As Integer)
                       Dim n As Integer = r.ReadByte()
                       If r.BaseStream.Position + n * 2 + trailer > data.Length Then n \= 2
                       Return Encoding.Unicode.GetString(r.ReadBytes(n * 2))
                   End Function
        Select Case kind
            Case 5
                ' The isolation level byte of the begin request is read and dropped. SQL Server
                ' sets the requested isolation level for the new transaction.
                r.ReadByte()
                name(0)
                Session.BeginTran(outs)
            Case 7, 8
                Dim n = name(1)
                Dim again = (r.ReadByte() And 1) = 1
                If kind = 7 Then Session.CommitTran(outs) Else Session.RollbackTran(n, outs)
                If again Then Session.BeginTran(outs)
            Case 9
                Session.SaveTran(name(0))
            Case Else
                Throw New StandInError(50000, "The stand-in does not take distributed transactions.")
        End Select
        Outcomes(w, outs, &HFD)
        Done(w, &HFD, 0, 0, 0)
    End Sub

    ' ---- tokens ----

    Private Sub Outcomes(w As BinaryWriter, outs As List(Of Outcome), doneToken As Byte)
        For Each o In outs
            Dim status = CUShort(If(o.NoCount, 1, &H11))
            If o.Env = 1 Then
                EnvChange(w, 1, BVarChar(o.EnvValue), BVarChar(LoginDb))
            ElseIf o.Env = 8 Then
                Transaction = Threading.Interlocked.Increment(NextTransaction)
                EnvChange(w, 8, Descriptor(), New Byte() {0})
            ElseIf o.Env = 9 OrElse o.Env = 10 Then
                EnvChange(w, CByte(o.Env), New Byte() {0}, Descriptor())
                Transaction = 0
            ElseIf o.Names IsNot Nothing Then
                Dim types As New List(Of TdsType)
                For c = 0 To o.Names.Count - 1
                    types.Add(TdsType.ForColumn(o.Types(c), o.Rows, c))
                Next
                w.Write(CByte(&H81))
                w.Write(CUShort(types.Count))
                For c = 0 To types.Count - 1
                    ' Each column gets user type 0 and flags 1, meaning nullable and nothing else.
                    ' SQL Server reports each column's real nullability, identity, computed and
                    ' updatable flags.
                    w.Write(0)
                    w.Write(CUShort(1))
                    types(c).WriteInfo(w)
                    w.Write(BVarChar(o.Names(c)))
                Next
                For Each row In o.Rows
                    w.Write(CByte(&HD1))
                    For c = 0 To types.Count - 1
                        types(c).WriteValue(w, row(c))
                    Next
                Next
                Done(w, doneToken, status, o.Command, o.Count)
            ElseIf o.Count >= 0 Then
                Done(w, doneToken, status, o.Command, o.Count)
            End If
        Next
    End Sub

    Private Function Descriptor() As Byte()
        Dim b(8) As Byte
        b(0) = 8
        BitConverter.GetBytes(Transaction).CopyTo(b, 1)
        Return b
    End Function

    Private Shared Sub Done(w As BinaryWriter, token As Byte, status As UShort, command As Integer, count As Long)
        w.Write(token)
        w.Write(status)
        w.Write(CUShort(command))
        w.Write(Math.Max(0L, count))
    End Sub

    Private Shared Sub [Error](w As BinaryWriter, ex As Exception)
        Dim e = TryCast(ex, StandInError)
        If e Is Nothing Then
            Console.Error.WriteLine(ex.ToString())
            e = New StandInError(50000, ex.Message)
        End If
        Token(w, &HAA, Sub(t)
                           t.Write(e.Number)
                           ' The error state is always 1 here. The server name is always STANDIN,
                           ' the procedure name is empty and the line number is 1. SQL Server
                           ' sends the real state, its instance name, the procedure in which the
                           ' error arose and the line in the batch.
                           t.Write(CByte(1))
                           t.Write(e.Severity)
                           t.Write(CUShort(e.Message.Length))
                           t.Write(Encoding.Unicode.GetBytes(e.Message))
                           t.Write(BVarChar("STANDIN"))
                           t.Write(CByte(0))
                           t.Write(1)
                       End Sub)
    End Sub

    Private Shared Sub EnvChange(w As BinaryWriter, kind As Byte, newValue As Byte(), oldValue As Byte())
        Token(w, &HE3, Sub(t)
                           t.Write(kind)
                           t.Write(newValue)
                           t.Write(oldValue)
                       End Sub)
    End Sub

    ''' <summary>A token with a USHORT length before its body.</summary>
    Private Shared Sub Token(w As BinaryWriter, token As Byte, body As Action(Of BinaryWriter))
        Dim ms As New MemoryStream
        Dim t As New BinaryWriter(ms)
        body(t)
        t.Flush()
        w.Write(token)
        w.Write(CUShort(ms.Length))
        w.Write(ms.ToArray())
    End Sub

    ''' <summary>B_VARCHAR: a length in characters, then UTF-16.</summary>
    Private Shared Function BVarChar(s As String) As Byte()
        Dim b = Encoding.Unicode.GetBytes(s)
        Dim r(b.Length) As Byte
        r(0) = CByte(s.Length)
        b.CopyTo(r, 1)
        Return r
    End Function
End Class
