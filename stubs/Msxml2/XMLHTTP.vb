' Stand-in for the COM object Msxml2.XMLHTTP, which does not exist here: CreateObject finds this class
' by its ProgId. Only the members frmSendError calls. The request is made for real with
' HttpWebRequest, which goes through the system's proxy setting (http_proxy) as the real object does.
Imports System.IO
Imports System.Net
Imports System.Runtime.InteropServices
Imports System.Text

<ComVisible(True), ProgId("Msxml2.XMLHTTP")>
Public Class XMLHTTP
    ''' <summary>INET_E_RESOURCE_NOT_FOUND, what the real object raises when the host cannot be reached.</summary>
    Private Const ResourceNotFound As Integer = -2146697211
    Private method As String
    Private url As String
    Private ReadOnly headers As New List(Of KeyValuePair(Of String, String))
    Private text As String = ""

    Public Sub Open(ByVal bstrMethod As String, ByVal bstrUrl As String, Optional ByVal varAsync As Object = Nothing)
        method = bstrMethod
        url = bstrUrl
        headers.Clear()
    End Sub

    Public Sub setRequestHeader(ByVal bstrHeader As String, ByVal bstrValue As String)
        headers.Add(New KeyValuePair(Of String, String)(bstrHeader, bstrValue))
    End Sub

    Public Sub send(Optional ByVal varBody As Object = Nothing)
        Dim request As HttpWebRequest = CType(WebRequest.Create(url), HttpWebRequest)
        request.Method = method
        For Each h As KeyValuePair(Of String, String) In headers
            If h.Key.Equals("Content-Type", StringComparison.OrdinalIgnoreCase) Then request.ContentType = h.Value Else request.Headers(h.Key) = h.Value
        Next
        Try
            If varBody IsNot Nothing Then
                Dim body As Byte() = Encoding.UTF8.GetBytes(CStr(varBody))
                request.ContentLength = body.Length
                Using s As Stream = request.GetRequestStream()
                    s.Write(body, 0, body.Length)
                End Using
            End If
            Dim response As HttpWebResponse
            Try
                response = CType(request.GetResponse(), HttpWebResponse)
            Catch ex As WebException When ex.Response IsNot Nothing
                response = CType(ex.Response, HttpWebResponse)
            End Try
            Using reader As New StreamReader(response.GetResponseStream(), Encoding.UTF8)
                text = reader.ReadToEnd()
            End Using
        Catch ex As WebException
            Throw New COMException("The system cannot locate the resource specified.", ResourceNotFound)
        End Try
    End Sub

    Public ReadOnly Property responseText As String
        Get
            Return text
        End Get
    End Property
End Class
