' Error report service stand-in (not the maker's service): an HTTP listener on a loopback port that
' takes the reports frmSendError posts, also as proxy requests (absolute address in the request line,
' "Expect: 100-continue"), keeps each report as a file in the folder given at start, and answers with
' a small XML document naming the stored report. A body that is not well-formed XML gets an XML error.
'
' Usage: ErrorService <port> <report folder>
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports System.Xml

Module Program
    Private folder As String
    Private count As Integer

    Sub Main(ByVal args As String())
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: ErrorService <port> <report folder>")
            Environment.Exit(2)
        End If
        folder = args(1)
        Directory.CreateDirectory(folder)
        ' Numbers on from the reports the folder already holds, so a restart overwrites none.
        For Each f As String In Directory.GetFiles(folder, "report-*.xml")
            Dim n As Integer
            If Integer.TryParse(Path.GetFileNameWithoutExtension(f).Substring(7), n) Then count = Math.Max(count, n)
        Next
        Dim listener As New TcpListener(IPAddress.Loopback, Integer.Parse(args(0)))
        listener.Start()
        Console.WriteLine("error service stand-in listening on 127.0.0.1:" & args(0))
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim t As New Thread(Sub() Serve(client)) With {.IsBackground = True}
            t.Start()
        Loop
    End Sub

    Private Sub Serve(ByVal client As TcpClient)
        Try
            Using client
                Dim net As NetworkStream = client.GetStream()
                Dim requestLine As String = ReadLine(net)
                Dim headers As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                Do
                    Dim line As String = ReadLine(net)
                    If line = "" Then Exit Do
                    Dim colon As Integer = line.IndexOf(":"c)
                    If colon > 0 Then headers(line.Substring(0, colon).Trim()) = line.Substring(colon + 1).Trim()
                Loop
                If headers.ContainsKey("Expect") AndAlso headers("Expect").Equals("100-continue", StringComparison.OrdinalIgnoreCase) Then
                    Write(net, "HTTP/1.1 100 Continue" & vbCrLf & vbCrLf)
                End If
                Dim length As Integer = 0
                If headers.ContainsKey("Content-Length") Then length = Integer.Parse(headers("Content-Length"))
                Dim body(length - 1) As Byte
                Dim got As Integer = 0
                While got < length
                    Dim n As Integer = net.Read(body, got, length - got)
                    If n = 0 Then Exit While
                    got += n
                End While
                Dim status As String, answer As String
                Dim doc As New XmlDocument
                Try
                    If Not requestLine.StartsWith("POST ") Then Throw New XmlException("only POST is taken")
                    doc.LoadXml(Encoding.UTF8.GetString(body))
                    Dim name As String = "report-" & Interlocked.Increment(count).ToString("0000") & ".xml"
                    File.WriteAllBytes(Path.Combine(folder, name), body)
                    status = "200 OK"
                    answer = "<?xml version=""1.0""?><result><status>OK</status><report>" & name & "</report></result>"
                Catch ex As XmlException
                    status = "400 Bad Request"
                    answer = "<?xml version=""1.0""?><result><status>ERROR</status><message>" & System.Security.SecurityElement.Escape(ex.Message) & "</message></result>"
                End Try
                Dim bytes As Byte() = Encoding.UTF8.GetBytes(answer)
                Write(net, "HTTP/1.1 " & status & vbCrLf & "Content-Type: text/xml; charset=utf-8" & vbCrLf &
                      "Content-Length: " & bytes.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
                net.Write(bytes, 0, bytes.Length)
                Console.WriteLine(requestLine & " -> " & status)
            End Using
        Catch ex As IOException
        End Try
    End Sub

    Private Function ReadLine(ByVal net As NetworkStream) As String
        Dim sb As New StringBuilder
        Do
            Dim b As Integer = net.ReadByte()
            If b < 0 OrElse b = 10 Then Exit Do
            If b <> 13 Then sb.Append(ChrW(b))
        Loop
        Return sb.ToString()
    End Function

    Private Sub Write(ByVal net As NetworkStream, ByVal text As String)
        Dim b As Byte() = Encoding.ASCII.GetBytes(text)
        net.Write(b, 0, b.Length)
    End Sub
End Module
