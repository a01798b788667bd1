Imports System.Net
Imports System.Xml

''' <summary>
''' Drives the error report flow through scripted dialogs. It counts the report files in the folder
''' named by EVT_ERR_DIR to tell whether a report was sent.
''' </summary>
Public Class SendErrorTests
    ''' <summary>
    ''' Read once. If the variable is unset or the folder is absent, ReportFiles returns an empty
    ''' array.
    ''' </summary>
    Private Shared ReadOnly Reports As String = Environment.GetEnvironmentVariable("EVT_ERR_DIR")

    Private Shared Function ReportFiles() As String()
        If Not Directory.Exists(Reports) Then Return New String() {}
        Return Directory.GetFiles(Reports)
    End Function

    ''' <summary>An error shown through ErrHandle, whose send button opens frmSendError.</summary>
    Private Shared Sub ShowErrorAndSend(ByVal app As clsMyApp, ByVal onSendForm As Action(Of Form), ParamArray messages As String())
        ' Each frmMsgBox shown while the send form is open has its label recorded and is closed
        ' with OK. The messages must therefore appear in the given number and order.
        Dim said As New List(Of String)
        ' Handlers are queued before ErrHandle is called because the forms open inside that call:
        ' the error form's send button, then the send form, then its message boxes, then its close
        ' button.
        Dialogs.Click(Of frmErrHandle)("cmdGuiLoi")
        Dialogs.Expect(Of frmSendError)(onSendForm)
        For Each m As String In messages
            Dialogs.Expect(Of frmMsgBox)(Sub(f)
                                             said.Add(Dialogs.Find(f, "lblMsg").Text)
                                             Dialogs.Press(f, "cmdOK")
                                         End Sub)
        Next
        Dialogs.Click(Of frmSendError)("cmdDong")
        app.IS_EVTARO = True
        ' The method and action names passed here appear in the attached log, one per line, before
        ' the message.
        app.ErrHandle(New IOException("Không ghi được tệp tờ khai"), "GhiTep", "Lưu tờ khai")
        Dialogs.Done()
        ' Comparing whole arrays also catches an extra or missing message box.
        Assert.Equal(messages, said.ToArray())
    End Sub

    Private Shared Sub Fill(ByVal f As Form, ByVal contact As String, ByVal phone As String, ByVal comment As String)
        Dialogs.Find(f, "txtNguoiLienHe").Text = contact
        Dialogs.Find(f, "txtDienThoai").Text = phone
        Dialogs.Find(f, "txtEmail").Text = "an@example.com"
        Dialogs.Find(f, "txtErrComment").Text = comment
    End Sub

    <Fact>
    Public Sub ReportIsPostedStoredAndTheContactRemembered()
        Dim app As clsMyApp = NewApp()
        Dim before As Integer = ReportFiles().Length
        Dim technical As String = ""
        ShowErrorAndSend(app, Sub(f)
                                  technical = Dialogs.Find(f, "txtErrTechnical").Text
                                  Fill(f, "Nguyễn An", "0901234567", "Bấm Lưu thì lỗi")
                                  Dialogs.Press(f, "cmdGuiLoi")
                              End Sub, "Đã gửi xong, cám ơn bạn đã gửi thông tin lỗi đến nhà cung cấp ")
        Assert.StartsWith("System.IO.IOException: Không ghi được tệp tờ khai", technical)
        Dim files As String() = ReportFiles()
        Assert.Equal(before + 1, files.Length)
        Dim doc As New XmlDocument
        ' The last name in sorted order is taken as the report just written.
        doc.Load(files.OrderBy(Function(x) x).Last())
        Assert.Contains("Bấm Lưu thì lỗi", doc.SelectSingleNode("root/moTaLoi").InnerText)
        Assert.Contains("Nguyễn An", doc.SelectSingleNode("root/moTaLoi").InnerText)
        Assert.Contains("0901234567", doc.SelectSingleNode("root/moTaLoi").InnerText)
        Assert.StartsWith("System.IO.IOException", doc.SelectSingleNode("root/errorDescription").InnerText)
        ' logFileData holds the log file as Base64 of UTF-8 bytes; Trim removes whitespace around
        ' the encoded text.
        Dim log As String = Text.Encoding.UTF8.GetString(Convert.FromBase64String(doc.SelectSingleNode("root/logFileData").InnerText.Trim()))
        Assert.Contains("GhiTep" & vbCrLf & "Lưu tờ khai" & vbCrLf & "Không ghi được tệp tờ khai", log)

        ' The next report form starts with the contact, and a missing description sends nothing.
        Dim contact As String = ""
        ' No description is entered, but the contact and phone carry over from the first report.
        ' Only the description check fails, and no file is added.
        ShowErrorAndSend(app, Sub(f)
                                  contact = Dialogs.Find(f, "txtNguoiLienHe").Text & "|" & Dialogs.Find(f, "txtDienThoai").Text
                                  Dialogs.Press(f, "cmdGuiLoi")
                              End Sub, "Bạn phải nhập nội dung mô tả thao tác lỗi")
        Assert.Equal("Nguyễn An|0901234567", contact)
        Assert.Equal(before + 1, ReportFiles().Length)
    End Sub

    <Fact>
    Public Sub ReportBuiltThroughTheDomCarriesItsFilesAsBase64()
        Dim before As Integer = ReportFiles().Length
        ' These bytes only need to come back unchanged in errorFileData.
        Dim archive As Byte() = {82, 97, 114, 33, 26, 7, 0}
        ' The send form attaches error.rar, Tempts\Error.HTML and EcusErr.log from the startup
        ' folder, each to its own element, as the assertions below show.
        File.WriteAllBytes(Path.Combine(StartupFolder, "error.rar"), archive)
        Dim tempts As String = Path.Combine(StartupFolder, "Tempts")
        Directory.CreateDirectory(tempts)
        File.WriteAllText(Path.Combine(tempts, "Error.HTML"), "<html>Lỗi máy chủ</html>")
        File.AppendAllText(Path.Combine(StartupFolder, "EcusErr.log"), "dòng nhật ký")
        ' Queued before sendError1 because the success message box opens during that call.
        Dim said = Dialogs.ReadThenClick(Of frmMsgBox)("cmdOK")
        Try
            Dim f As New frmSendError
            Fill(f, "An", "0901234567", "Lỗi")
            f.sendError1()
        Finally
            File.Delete(Path.Combine(StartupFolder, "error.rar"))
            Directory.Delete(tempts, True)
        End Try
        Dialogs.Done()
        Assert.Equal("Đã gửi xong, cám ơn bạn đã gửi thông tin lỗi đến nhà cung cấp ", said.Value)
        Assert.Equal(before + 1, ReportFiles().Length)
        Dim doc As New XmlDocument
        doc.Load(ReportFiles().OrderBy(Function(x) x).Last())
        Dim data As New Dictionary(Of String, Byte())
        For Each name As String In {"logFileData", "errorFileData", "logFileServerData"}
            Dim el As XmlElement = CType(doc.SelectSingleNode("root/" & name), XmlElement)
            ' Each attachment element is typed bin.base64 in the Microsoft datatypes namespace.
            Assert.Equal("bin.base64", el.GetAttribute("dt", "urn:schemas-microsoft-com:datatypes"))
            data(name) = Convert.FromBase64String(el.InnerText)
        Next
        Assert.Contains("dòng nhật ký", Text.Encoding.UTF8.GetString(data("logFileData")))
        Assert.Equal(archive, data("errorFileData"))
        Assert.Equal("<html>Lỗi máy chủ</html>", Text.Encoding.UTF8.GetString(data("logFileServerData")))
    End Sub

    <Fact>
    Public Sub MissingContactIsAskedFor()
        Dim app As clsMyApp = NewApp()
        Dim before As Integer = ReportFiles().Length
        ' Contact and phone are each required; leaving either empty blocks the send, so the file
        ' count stays the same.
        ShowErrorAndSend(app, Sub(f)
                                  Fill(f, "", "0901234567", "Lỗi")
                                  Dialogs.Press(f, "cmdGuiLoi")
                              End Sub, "Bạn phải nhập người liên hệ")
        ShowErrorAndSend(app, Sub(f)
                                  Fill(f, "An", "", "Lỗi")
                                  Dialogs.Press(f, "cmdGuiLoi")
                              End Sub, "Bạn phải nhập điện thoại người liên hệ")
        Assert.Equal(before, ReportFiles().Length)
    End Sub

    <Fact>
    Public Sub UnreachableServiceShowsTheFailure()
        Dim app As clsMyApp = NewApp()
        Dim saved As IWebProxy = WebRequest.DefaultWebProxy
        ' A proxy address where nothing listens: the service cannot be reached.
        Dim closed As New Sockets.TcpListener(IPAddress.Loopback, 0)
        closed.Start()
        Dim port As Integer = CType(closed.LocalEndpoint, IPEndPoint).Port
        closed.Stop()
        WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:" & port)
        Try
            ShowErrorAndSend(app, Sub(f)
                                      Fill(f, "An", "0901234567", "Lỗi")
                                      Dialogs.Press(f, "cmdGuiLoi")
                                  End Sub, "Bạn chưa kết nối Internet để gửi thông tin lỗi ", "Có lỗi khi gửi thông tin lỗi")
        Finally
            ' The default proxy is process-wide, so it is restored even if the test fails.
            WebRequest.DefaultWebProxy = saved
        End Try
    End Sub
End Class
