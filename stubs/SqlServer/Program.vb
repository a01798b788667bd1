' SQL Server stand-in for tests and the example (not SQL Server): it speaks the TDS 7.4 protocol on a
' loopback port and keeps each database in a SQLite file. It answers only what the library's own
' SQL and SqlClient calls need; TSql.vb translates that T-SQL for SQLite.
'
' Usage: SqlServer <port> <data folder> <user> <password> [<T-SQL file run in each new database>]
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Module Program
    Public DataFolder As String
    Public LoginUser As String
    Public LoginPassword As String
    Public SchemaFile As String = ""

    Sub Main(ByVal args As String())
        If args.Length < 4 Then
            Console.Error.WriteLine("usage: SqlServer <port> <data folder> <user> <password> [<schema.sql>]")
            Environment.Exit(2)
        End If
        DataFolder = args(1)
        LoginUser = args(2)
        LoginPassword = args(3)
        If args.Length > 4 Then SchemaFile = args(4)
        Directory.CreateDirectory(DataFolder)
        ' Listens on the loopback address only, so no other machine can connect, unlike SQL
        ' Server, which accepts connections on the network interfaces it is configured for.
        Dim listener As New TcpListener(IPAddress.Loopback, Integer.Parse(args(0)))
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & args(0))
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim session As New Session(client)
            Dim t As New Thread(AddressOf session.Run) With {.IsBackground = True}
            t.Start()
        Loop
    End Sub
End Module

''' <summary>One client connection: reads TDS messages and answers them.</summary>
Public Class Session
    Private Const PacketSize As Integer = 4096
    Private ReadOnly client As TcpClient
    Private ReadOnly net As NetworkStream
    Private engine As Engine
    Private packetId As Byte

    Public Sub New(ByVal c As TcpClient)
        client = c
        net = c.GetStream()
    End Sub

    Public Sub Run()
        Try
            Do
                Dim type As Byte, data As Byte() = Nothing, reset As Boolean
                If Not ReadMessage(type, data, reset) Then Exit Do
                ' A reset flag here clears only the FMTONLY, browse and NOCOUNT options, and
                ' @@IDENTITY keeps its value, whereas SQL Server's connection reset clears session
                ' state such as this.
                If reset AndAlso engine IsNot Nothing Then engine.ResetOptions()
                Dim w As New TdsWriter
                Select Case type
                    Case &H12 : Prelogin(w)
                    Case &H10
                        If Not Login(data, w) Then
                            Send(w)
                            Exit Do
                        End If
                    Case &H1 : engine.Batch(Encoding.Unicode.GetString(data, SkipHeaders(data), data.Length - SkipHeaders(data)), w)
                    Case &H3 : Rpc(data, w)
                    Case &HE : TransactionRequest(data, w)
                    ' An attention gets DONE with its attention bit and cancels nothing, because
                    ' each request is answered in full before the next message is read; SQL Server
                    ' stops the running request.
                    Case &H6 : w.Done(&HFD, &H20, 0)
                    Case Else : w.Error(50000, 20, "Unsupported request type " & type) : w.Done(&HFD, 2, 0)
                End Select
                Send(w)
            Loop
        Catch ex As IOException
        Catch ex As SocketException
        Catch ex As Exception
            Console.Error.WriteLine(ex.ToString())
        Finally
            If engine IsNot Nothing Then engine.Dispose()
            client.Close()
        End Try
    End Sub

    Private Function ReadMessage(ByRef type As Byte, ByRef data As Byte(), ByRef reset As Boolean) As Boolean
        Dim body As New MemoryStream
        Dim header(7) As Byte
        Do
            If Not ReadExactly(header, 8) Then Return False
            type = header(0)
            If (header(1) And &H18) <> 0 Then reset = True
            Dim length As Integer = header(2) * 256 + header(3)
            Dim part(length - 9) As Byte
            If Not ReadExactly(part, length - 8) Then Return False
            body.Write(part, 0, part.Length)
            If (header(1) And 1) = 1 Then Exit Do
        Loop
        data = body.ToArray()
        Return True
    End Function

    Private Function ReadExactly(ByVal buffer As Byte(), ByVal count As Integer) As Boolean
        Dim got As Integer = 0
        While got < count
            Dim n As Integer = net.Read(buffer, got, count - got)
            If n = 0 Then Return False
            got += n
        End While
        Return True
    End Function

    ''' <summary>Sends the reply as packets of type 4 (tabular result).</summary>
    Private Sub Send(ByVal w As TdsWriter)
        Dim payload As Byte() = w.ToArray()
        Dim offset As Integer = 0
        Do
            Dim size As Integer = Math.Min(PacketSize - 8, payload.Length - offset)
            Dim last As Boolean = offset + size >= payload.Length
            Dim packet(size + 7) As Byte
            packet(0) = 4
            packet(1) = If(last, CByte(1), CByte(0))
            packet(2) = CByte((size + 8) >> 8)
            packet(3) = CByte((size + 8) And &HFF)
            ' Every connection reports the same session id in its packet headers, where SQL Server
            ' gives each session its own.
            packet(5) = 51
            packetId = CByte((packetId + 1) And &HFF)
            packet(6) = packetId
            Buffer.BlockCopy(payload, offset, packet, 8, size)
            net.Write(packet, 0, packet.Length)
            offset += size
            If last Then Exit Do
        Loop
        net.Flush()
    End Sub

    ''' <summary>ALL_HEADERS: its first 4 bytes give its whole length.</summary>
    Private Shared Function SkipHeaders(ByVal data As Byte()) As Integer
        If data.Length < 4 Then Return 0
        Return BitConverter.ToInt32(data, 0)
    End Function

    Private Sub Prelogin(ByVal w As TdsWriter)
        ' VERSION, ENCRYPTION (not supported), INSTOPT, THREADID, MARS, then the option data.
        Dim options As Byte()() = {New Byte() {15, 0, 7, &HD0, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {}, New Byte() {0}}
        Dim offset As Integer = options.Length * 5 + 1
        For i As Integer = 0 To options.Length - 1
            w.Byte(CByte(i))
            w.UShortBE(offset)
            w.UShortBE(options(i).Length)
            offset += options(i).Length
        Next
        w.Byte(&HFF)
        For Each o As Byte() In options
            w.Bytes(o)
        Next
    End Sub

    Private Function Login(ByVal data As Byte(), ByVal w As TdsWriter) As Boolean
        Dim user As String = LoginField(data, 40)
        Dim pwd As Byte() = New Byte(BitConverter.ToUInt16(data, 46) * 2 - 1) {}
        Buffer.BlockCopy(data, BitConverter.ToUInt16(data, 44), pwd, 0, pwd.Length)
        For i As Integer = 0 To pwd.Length - 1
            Dim b As Integer = pwd(i) Xor &HA5
            pwd(i) = CByte(((b << 4) Or (b >> 4)) And &HFF)
        Next
        Dim password As String = Encoding.Unicode.GetString(pwd)
        ' The only login is the name and password given on the command line; SQL Server checks
        ' against its own logins.
        If user <> LoginUser OrElse password <> LoginPassword Then
            w.Error(18456, 14, "Login failed for user '" & user & "'.")
            w.Done(&HFD, 2, 0)
            Return False
        End If
        Dim database As String = LoginField(data, 68).Trim("["c, "]"c)
        If database = "" Then database = "master"
        ' Engine creates a database that does not exist as a new SQLite file, so the login
        ' succeeds, where SQL Server refuses a login to an unknown database.
        engine = New Engine(database)
        w.EnvChange(1, database, "master")
        w.Byte(&HE3) : w.[UShort](3 + TdsWriter.Collation.Length) : w.Byte(7) : w.Byte(CByte(TdsWriter.Collation.Length)) : w.Bytes(TdsWriter.Collation) : w.Byte(0)
        w.EnvChange(4, PacketSize.ToString(), PacketSize.ToString())
        Dim prog As String = "SQL Server stand-in"
        w.Byte(&HAD) : w.[UShort](1 + 4 + 1 + prog.Length * 2 + 4)
        w.Byte(1) : w.Bytes(New Byte() {&H74, 0, 0, 4}) : w.BVarChar(prog) : w.Bytes(New Byte() {15, 0, 7, &HD0})
        w.Done(&HFD, 0, 0)
        Return True
    End Function

    ''' <summary>A LOGIN7 string: offset and length in characters at pos.</summary>
    Private Shared Function LoginField(ByVal data As Byte(), ByVal pos As Integer) As String
        Return Encoding.Unicode.GetString(data, BitConverter.ToUInt16(data, pos), BitConverter.ToUInt16(data, pos + 2) * 2)
    End Function

    Private Sub TransactionRequest(ByVal data As Byte(), ByVal w As TdsWriter)
        Dim kind As Integer = BitConverter.ToUInt16(data, SkipHeaders(data))
        Dim descriptor As Byte() = BitConverter.GetBytes(CLng(Threading.Thread.CurrentThread.ManagedThreadId))
        Try
            ' Only begin, commit and rollback act here. Any other kind, such as a save point, gets
            ' a plain DONE and changes nothing, and the isolation level of a begin request is
            ' ignored, all unlike SQL Server.
            Select Case kind
                Case 5
                    engine.Execute("BEGIN")
                    w.Byte(&HE3) : w.[UShort](11) : w.Byte(8) : w.Byte(8) : w.Bytes(descriptor) : w.Byte(0)
                Case 7, 8
                    engine.Execute(If(kind = 7, "COMMIT", "ROLLBACK"))
                    w.Byte(&HE3) : w.[UShort](11) : w.Byte(CByte(If(kind = 7, 9, 10))) : w.Byte(0) : w.Byte(8) : w.Bytes(descriptor)
            End Select
            w.Done(&HFD, 0, 0)
        Catch ex As Exception
            w.Error(3902, 16, ex.Message)
            w.Done(&HFD, 2, 0)
        End Try
    End Sub

    ''' <summary>A remote procedure call: sp_executesql or a stored procedure by name.</summary>
    Private Sub Rpc(ByVal data As Byte(), ByVal w As TdsWriter)
        Dim r As New TdsReader(data, SkipHeaders(data))
        Dim name As String
        Dim nameLen As Integer = r.[UShort]()
        ' Of the procedures a client can call by number, only sp_executesql is known. Any other
        ' number gives an empty name, which CallProcedure reports as not found, though SQL Server
        ' runs them.
        If nameLen = &HFFFF Then
            name = If(r.[UShort]() = 10, "sp_executesql", "")
        Else
            name = r.Chars(nameLen)
        End If
        r.[UShort]()
        Dim params As New List(Of RpcParam)
        While r.Position < data.Length
            Dim p As New RpcParam With {.Name = r.Chars(r.Byte()), .IsOutput = (r.Byte() And 1) = 1}
            r.ReadTypedValue(p)
            params.Add(p)
        End While
        If name.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
            Dim values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            For Each p As RpcParam In params.Skip(2)
                values(p.Name) = p.Value
            Next
            ' OUTPUT parameters of sp_executesql are updated in values but never sent back,
            ' whereas SQL Server returns them to the client.
            engine.Batch(CStr(params(0).Value), w, values, True)
            w.ReturnStatus(0)
            w.Done(&HFE, 0, 0)
        Else
            engine.CallProcedure(name, params, w)
        End If
    End Sub
End Class

''' <summary>A parameter of an RPC request, with its type kept so that an OUTPUT value goes back in it.</summary>
Public Class RpcParam
    Public Name As String
    Public IsOutput As Boolean
    Public Type As Byte
    Public TypeInfo As Byte()
    Public Value As Object
End Class

''' <summary>Reads the little-endian values of a request.</summary>
Public Class TdsReader
    Private ReadOnly data As Byte()
    Public Position As Integer

    Public Sub New(ByVal d As Byte(), ByVal start As Integer)
        data = d
        Position = start
    End Sub

    Public Function [Byte]() As Integer
        Position += 1
        Return data(Position - 1)
    End Function

    Public Function [UShort]() As Integer
        Position += 2
        Return BitConverter.ToUInt16(data, Position - 2)
    End Function

    Public Function Take(ByVal n As Integer) As Byte()
        Dim b(n - 1) As Byte
        Buffer.BlockCopy(data, Position, b, 0, n)
        Position += n
        Return b
    End Function

    Public Function Chars(ByVal n As Integer) As String
        Return Encoding.Unicode.GetString(Take(n * 2))
    End Function

    ''' <summary>TYPE_INFO followed by the value, for the types SqlClient sends.</summary>
    Public Sub ReadTypedValue(ByVal p As RpcParam)
        p.Type = CByte([Byte]())
        Dim start As Integer = Position
        Select Case p.Type
            Case &H26, &H68, &H6D, &H6F
                Dim len As Integer = [Byte]()
                p.TypeInfo = New Byte() {CByte(len)}
                Dim n As Integer = [Byte]()
                If n = 0 Then p.Value = DBNull.Value : Return
                Dim b As Byte() = Take(n)
                Select Case p.Type
                    Case &H26 : p.Value = If(n = 1, CLng(b(0)), If(n = 2, CLng(BitConverter.ToInt16(b, 0)), If(n = 4, CLng(BitConverter.ToInt32(b, 0)), BitConverter.ToInt64(b, 0))))
                    Case &H68 : p.Value = CLng(If(b(0) <> 0, 1, 0))
                    Case &H6D : p.Value = If(n = 4, CDbl(BitConverter.ToSingle(b, 0)), BitConverter.ToDouble(b, 0))
                    Case &H6F
                        Dim d As Date = If(n = 4, New Date(1900, 1, 1).AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2)),
                                           New Date(1900, 1, 1).AddDays(BitConverter.ToInt32(b, 0)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(b, 4) / 0.3)))
                        p.Value = d.ToString("yyyy-MM-dd HH:mm:ss.fff", Globalization.CultureInfo.InvariantCulture)
                End Select
            Case &H6A, &H6C
                p.TypeInfo = Take(3)
                Dim n As Integer = [Byte]()
                If n = 0 Then p.Value = DBNull.Value : Return
                Dim sign As Integer = [Byte]()
                Dim mag As New Numerics.BigInteger(Take(n - 1).Concat(New Byte() {0}).ToArray())
                Dim v As Decimal = CDec(mag) / CDec(Math.Pow(10, p.TypeInfo(2)))
                If sign = 0 Then v = -v
                ' Decimal and numeric parameters become Long when whole and Double otherwise, so
                ' digits beyond a Double's precision are lost, where SQL Server keeps the exact
                ' value.
                If v = Decimal.Truncate(v) Then p.Value = CLng(v) Else p.Value = CDbl(v)
            Case &HE7
                p.TypeInfo = Take(7)
                If BitConverter.ToUInt16(p.TypeInfo, 0) = &HFFFF Then
                    p.Value = ReadPlp()
                Else
                    Dim n As Integer = [UShort]()
                    p.Value = If(n = &HFFFF, CObj(DBNull.Value), Encoding.Unicode.GetString(Take(n)))
                End If
            Case Else
                ' Any other parameter type throws. The exception reaches the general catch in Run,
                ' which logs it and closes the connection, where SQL Server takes the type.
                Throw New NotSupportedException("parameter type 0x" & p.Type.ToString("X2"))
        End Select
    End Sub

    Private Function ReadPlp() As Object
        Dim total As ULong = BitConverter.ToUInt64(Take(8), 0)
        If total = ULong.MaxValue Then Return DBNull.Value
        Dim all As New MemoryStream
        Do
            Dim n As Integer = BitConverter.ToInt32(Take(4), 0)
            If n = 0 Then Exit Do
            all.Write(Take(n), 0, n)
        Loop
        Return Encoding.Unicode.GetString(all.ToArray())
    End Function
End Class

''' <summary>Builds the tokens of a reply.</summary>
Public Class TdsWriter
    ' Latin1_General CI_AS
    Public Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Private ReadOnly ms As New MemoryStream

    Public Function ToArray() As Byte()
        Return ms.ToArray()
    End Function

    Public Sub [Byte](ByVal b As Integer)
        ms.WriteByte(CByte(b And &HFF))
    End Sub

    Public Sub Bytes(ByVal b As Byte())
        ms.Write(b, 0, b.Length)
    End Sub

    Public Sub [UShort](ByVal v As Integer)
        Bytes(BitConverter.GetBytes(CUShort(v And &HFFFF)))
    End Sub

    Public Sub UShortBE(ByVal v As Integer)
        [Byte](v >> 8) : [Byte](v)
    End Sub

    Public Sub Int(ByVal v As Integer)
        Bytes(BitConverter.GetBytes(v))
    End Sub

    Public Sub BVarChar(ByVal s As String)
        [Byte](s.Length) : Bytes(Encoding.Unicode.GetBytes(s))
    End Sub

    Public Sub UsVarChar(ByVal s As String)
        [UShort](s.Length) : Bytes(Encoding.Unicode.GetBytes(s))
    End Sub

    Public Sub EnvChange(ByVal type As Integer, ByVal newValue As String, ByVal oldValue As String)
        [Byte](&HE3) : [UShort](3 + 2 * (newValue.Length + oldValue.Length))
        [Byte](type) : BVarChar(newValue) : BVarChar(oldValue)
    End Sub

    ''' <summary>DONE (0xFD), DONEPROC (0xFE) or DONEINPROC (0xFF).</summary>
    Public Sub Done(ByVal token As Integer, ByVal status As Integer, ByVal count As Long)
        [Byte](token) : [UShort](status) : [UShort](0) : Bytes(BitConverter.GetBytes(count))
    End Sub

    Public Sub [Error](ByVal number As Integer, ByVal cls As Integer, ByVal message As String)
        Dim server As String = "standin"
        [Byte](&HAA)
        [UShort](4 + 1 + 1 + 2 + message.Length * 2 + 1 + server.Length * 2 + 1 + 4)
        Int(number) : [Byte](1) : [Byte](cls) : UsVarChar(message) : BVarChar(server) : BVarChar("") : Int(1)
    End Sub

    Public Sub ReturnStatus(ByVal v As Integer)
        [Byte](&H79) : Int(v)
    End Sub

    ''' <summary>An OUTPUT parameter's value, in the type the client declared.</summary>
    Public Sub ReturnValue(ByVal ordinal As Integer, ByVal p As RpcParam)
        [Byte](&HAC) : [UShort](ordinal) : BVarChar(p.Name) : [Byte](1) : Int(0) : [UShort](1)
        [Byte](p.Type) : Bytes(p.TypeInfo)
        Dim v As Object = p.Value
        Select Case p.Type
            Case &HE7
                Dim max As Boolean = BitConverter.ToUInt16(p.TypeInfo, 0) = &HFFFF
                If v Is Nothing OrElse v Is DBNull.Value Then
                    If max Then Bytes(BitConverter.GetBytes(ULong.MaxValue)) Else [UShort](&HFFFF)
                Else
                    Dim b As Byte() = Encoding.Unicode.GetBytes(Convert.ToString(v, Globalization.CultureInfo.InvariantCulture))
                    If max Then
                        Bytes(BitConverter.GetBytes(CULng(b.Length))) : Int(b.Length) : Bytes(b) : Int(0)
                    Else
                        [UShort](b.Length) : Bytes(b)
                    End If
                End If
            Case Else
                Value(New ColumnInfo With {.Kind = KindOf(p.Type, p.TypeInfo(0))}, v)
        End Select
    End Sub

    Private Shared Function KindOf(ByVal type As Byte, ByVal len As Integer) As ColumnKind
        Select Case type
            Case &H68 : Return ColumnKind.Bit
            Case &H6D : Return ColumnKind.Float
            Case &H6F : Return ColumnKind.DateTime
            Case Else : Return If(len = 8, ColumnKind.BigInt, ColumnKind.Int)
        End Select
    End Function

    Public Sub ColMetadata(ByVal cols As List(Of ColumnInfo))
        [Byte](&H81) : [UShort](cols.Count)
        For Each c As ColumnInfo In cols
            Int(0)
            [UShort](If(c.Nullable, 1, 0) Or If(c.Updatable, 8, 0) Or If(c.Identity, &H10, 0))
            Select Case c.Kind
                Case ColumnKind.Int : [Byte](If(c.Nullable, &H26, &H38)) : Length(c, 4)
                Case ColumnKind.BigInt : [Byte](If(c.Nullable, &H26, &H7F)) : Length(c, 8)
                Case ColumnKind.Bit : [Byte](If(c.Nullable, &H68, &H32)) : Length(c, 1)
                Case ColumnKind.Float : [Byte](If(c.Nullable, &H6D, &H3E)) : Length(c, 8)
                Case ColumnKind.DateTime : [Byte](If(c.Nullable, &H6F, &H3D)) : Length(c, 8)
                Case ColumnKind.NVarChar : [Byte](&HE7) : [UShort](c.MaxChars * 2) : Bytes(Collation)
                Case ColumnKind.NVarCharMax : [Byte](&HE7) : [UShort](&HFFFF) : Bytes(Collation)
            End Select
            BVarChar(c.Name)
        Next
    End Sub

    ''' <summary>TABNAME and COLINFO, which browse mode adds: base tables and key columns.</summary>
    Public Sub BrowseInfo(ByVal cols As List(Of ColumnInfo))
        Dim tables As List(Of String) = cols.Where(Function(c) c.BaseTable <> "").Select(Function(c) c.BaseTable).Distinct(StringComparer.OrdinalIgnoreCase).ToList()
        Dim t As New TdsWriter
        For Each name As String In tables
            t.Byte(1) : t.UsVarChar(name)
        Next
        Dim tb As Byte() = t.ToArray()
        [Byte](&HA4) : [UShort](tb.Length) : Bytes(tb)
        Dim ci As New TdsWriter
        For i As Integer = 0 To cols.Count - 1
            Dim c As ColumnInfo = cols(i)
            Dim tableNum As Integer = tables.FindIndex(Function(n) n.Equals(c.BaseTable, StringComparison.OrdinalIgnoreCase)) + 1
            Dim different As Boolean = tableNum > 0 AndAlso Not c.BaseColumn.Equals(c.Name, StringComparison.OrdinalIgnoreCase)
            ci.Byte(i + 1) : ci.Byte(tableNum)
            ci.Byte(If(tableNum = 0, 4, 0) Or If(c.IsKey, 8, 0) Or If(different, &H20, 0))
            If different Then ci.BVarChar(c.BaseColumn)
        Next
        Dim cb As Byte() = ci.ToArray()
        [Byte](&HA5) : [UShort](cb.Length) : Bytes(cb)
    End Sub

    Public Sub Row(ByVal cols As List(Of ColumnInfo), ByVal values As Object())
        [Byte](&HD1)
        For i As Integer = 0 To cols.Count - 1
            Value(cols(i), values(i))
        Next
    End Sub

    ''' <summary>A NOT NULL column travels in the fixed-length type, without the length byte.</summary>
    Private Sub Length(ByVal c As ColumnInfo, ByVal n As Integer)
        If c.Nullable Then [Byte](n)
    End Sub

    Private Sub Value(ByVal c As ColumnInfo, ByVal v As Object)
        Dim inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
        Dim isNull As Boolean = v Is Nothing OrElse v Is DBNull.Value
        Select Case c.Kind
            Case ColumnKind.Int, ColumnKind.BigInt, ColumnKind.Bit
                Dim n As Long
                If Not isNull AndAlso Not Long.TryParse(Convert.ToString(v, inv), Globalization.NumberStyles.Any, inv, n) Then
                    Dim d As Double
                    isNull = Not Double.TryParse(Convert.ToString(v, inv), Globalization.NumberStyles.Any, inv, d)
                    n = CLng(d)
                End If
                If isNull AndAlso c.Nullable Then [Byte](0) : Return
                Select Case c.Kind
                    Case ColumnKind.Int : Length(c, 4) : Int(CInt(n))
                    Case ColumnKind.BigInt : Length(c, 8) : Bytes(BitConverter.GetBytes(n))
                    Case Else : Length(c, 1) : [Byte](If(n <> 0, 1, 0))
                End Select
            Case ColumnKind.Float
                Dim d As Double
                If (isNull OrElse Not Double.TryParse(Convert.ToString(v, inv), Globalization.NumberStyles.Any, inv, d)) AndAlso c.Nullable Then [Byte](0) : Return
                Length(c, 8) : Bytes(BitConverter.GetBytes(d))
            Case ColumnKind.DateTime
                Dim d As Date
                If (isNull OrElse Not Date.TryParse(Convert.ToString(v, inv), inv, Globalization.DateTimeStyles.None, d)) AndAlso c.Nullable Then [Byte](0) : Return
                Length(c, 8)
                ' Dates before 1900 are sent as 1900-01-01, although SQL Server's datetime reaches
                ' back to 1753.
                If d < New Date(1900, 1, 1) Then d = New Date(1900, 1, 1)
                Int((d.Date - New Date(1900, 1, 1)).Days)
                Bytes(BitConverter.GetBytes(CUInt(Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3))))
            Case ColumnKind.NVarChar
                If isNull Then [UShort](&HFFFF) : Return
                Dim b As Byte() = Encoding.Unicode.GetBytes(Convert.ToString(v, inv))
                [UShort](b.Length) : Bytes(b)
            Case ColumnKind.NVarCharMax
                If isNull Then Bytes(BitConverter.GetBytes(ULong.MaxValue)) : Return
                Dim b As Byte() = Encoding.Unicode.GetBytes(Convert.ToString(v, inv))
                Bytes(BitConverter.GetBytes(CULng(b.Length)))
                If b.Length > 0 Then Int(b.Length) : Bytes(b)
                Int(0)
        End Select
    End Sub
End Class

Public Enum ColumnKind
    Int
    BigInt
    Bit
    Float
    DateTime
    NVarChar
    NVarCharMax
End Enum

''' <summary>How a result column travels, and where it comes from.</summary>
Public Class ColumnInfo
    Public Name As String
    Public Kind As ColumnKind
    Public MaxChars As Integer
    Public Nullable As Boolean = True
    Public Updatable As Boolean
    Public Identity As Boolean
    Public IsKey As Boolean
    Public BaseTable As String = ""
    Public BaseColumn As String = ""
End Class
