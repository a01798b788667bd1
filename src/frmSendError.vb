' Collects a user's contact details and a description of a failure, then posts an XML error report
' to a fixed listener address over HTTP. cmdGuiLoi_Click validates the fields with CheckEmptyText,
' stores the contact fields in the registry, advances ProgressBar1 and calls sendError. sendError
' reads customer data from the config file, builds the report as one string, parses it with
' LoadXml and hands the document to SendMessage. sendError1 builds a similar report through
' XmlDocument calls instead. ProgressBar1 is shared: the click handler takes it from 10 to 60,
' SendMessage adds 30 and then sets it to 100.
Imports System.Security
Imports System.Xml
Public Class frmSendError
    Const cmsSOAPListener As String = "http://errorreport.example/ServiceError/ServiceError.asp"
    ''' <summary>
    ''' ErrorLog writes the log under this name. sendError writes "EcusErr.log" as a literal, so
    ''' changing this constant only changes where ErrorLog writes and what sendError1 sends.
    ''' </summary>
    Friend Const LogFile As String = "EcusErr.log"
    ''' <summary>
    ''' Filled by whoever opens the form. Load copies it into txtErrTechnical; sendError sends that
    ''' textbox, so user edits go out, while sendError1 sends this field directly.
    ''' </summary>
    Public key_ErrorDescription As String
    ''' <summary>
    ''' Source of registry access, config-file reading, application name and version, and the
    ''' message boxes used throughout.
    ''' </summary>
    Dim myApp As New EVTARO.Util.clsMyApp
    Private Declare Sub keybd_event Lib "user32" (ByVal bVk As Byte, ByVal bScan As Byte, ByVal dwFlags As Long, ByVal dwExtraInfo As Long)
    Private Const VK_MENU As Integer = &H12
    Private Const VK_SNAPSHOT As Integer = &H2C ' chụp toàn màn hình
    Private Const KEYEVENTF_KEYUP As Integer = &H2
    ''' <summary>
    ''' Load hides this form if it is still alive, so only the report form stays on screen.
    ''' </summary>
    Public WithEvents objfrmErr As frmErrHandle

    Private Sub cmdDong_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDong.Click
        Me.Close()
    End Sub

    Private Sub frmSendError_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
    End Sub

    ''' <summary>
    ''' Pre-fills the contact fields from registry values saved by an earlier click, so a returning
    ''' user need not retype them.
    ''' </summary>
    Private Sub frmSendError_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If Not objfrmErr Is Nothing AndAlso Not objfrmErr.IsDisposed Then objfrmErr.Visible = False
        Me.txtErrTechnical.Text = Me.key_ErrorDescription
        Me.txtNguoiLienHe.Text = myApp.RegReadRegistry(myApp.Reg_Key_Hive, myApp.Reg_Key_SendError, "NguoiLienHe")
        Me.txtDienThoai.Text = myApp.RegReadRegistry(myApp.Reg_Key_Hive, myApp.Reg_Key_SendError, "DienThoai")
        Me.txtEmail.Text = myApp.RegReadRegistry(myApp.Reg_Key_Hive, myApp.Reg_Key_SendError, "Email")
    End Sub

    ''' <summary>
    ''' Checks fields in order and stops at the first empty one. Email is optional and is never
    ''' checked.
    ''' </summary>
    Private Sub cmdGuiLoi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGuiLoi.Click
        If Not CheckEmptyText(Me.txtNguoiLienHe, "Bạn phải nhập người liên hệ") Then Exit Sub
        If Not CheckEmptyText(Me.txtDienThoai, "Bạn phải nhập điện thoại người liên hệ") Then Exit Sub
        If Not CheckEmptyText(Me.txtErrComment, "Bạn phải nhập nội dung mô tả thao tác lỗi") Then Exit Sub

        Try
            ' Contact details are saved once validation passes and before sending, so they are
            ' kept for next time even if the send fails.
            myApp.RegWriteRegistry(myApp.Reg_Key_Hive, myApp.Reg_Key_SendError, "NguoiLienHe", Me.txtNguoiLienHe.Text)
            myApp.RegWriteRegistry(myApp.Reg_Key_Hive, myApp.Reg_Key_SendError, "DienThoai", Me.txtDienThoai.Text)
            myApp.RegWriteRegistry(myApp.Reg_Key_Hive, myApp.Reg_Key_SendError, "Email", Me.txtEmail.Text)
            Me.ProgressBar1.Visible = True
            Me.ProgressBar1.Value = 10

            ' Five 200 ms sleeps move the bar from 10 to 60 and block the UI thread for about a
            ' second. Refresh forces a repaint because the message loop cannot run meanwhile.
            For i As Integer = 1 To 5
                Threading.Thread.Sleep(200)
                Me.ProgressBar1.Value += 10
                Me.Refresh()
            Next
            ' sendError catches every exception itself, so this Catch only sees failures from the
            ' registry writes or the progress bar.
            Call Me.sendError()
        Catch ex As Exception

            myApp.MsgBox("Có lỗi khi gửi thông tin " & vbCrLf & Err.Description)
            Exit Sub
        End Try

    End Sub
    ''' <summary>
    ''' Builds the report through the DOM. InnerText escapes markup, so the &lt;BR&gt; and &lt;B&gt;
    ''' text arrives as literal text, not as elements.
    ''' </summary>
    Public Sub sendError1()
        Dim XMLBody As String, lastUpdate As String
        Dim maHQ, tenHQ, MaDoanhNghiep, DiaChi, DienThoai, email, DT_NLH, nguoiLH, keyKH, tenDN As String
        Dim dnTTDN As String, dateStartUse As String
        Try
            Dim xmlDom2 As New XmlDocument
            ' Ensures the config file exists so the Load below does not fail on a first run.
            myApp.createFileConfigIfNotExists()
            xmlDom2.Load(myApp.AppStartupPath & "\" & myApp.CONFIG_FILE)

            ' Each value is looked up by a node prefix from myApp plus a key name.
            maHQ = myApp.readFormFileConfig(xmlDom2, myApp.CONFIG_NODE_Haiquan & "MaHQ")
            tenHQ = myApp.readFormFileConfig(xmlDom2, myApp.CONFIG_NODE_Haiquan & "TenHQ")
            MaDoanhNghiep = myApp.readFormFileConfig(xmlDom2, myApp.CONFIG_NODE_UserInfo & "Key_MADN")
            tenDN = myApp.readFormFileConfig(xmlDom2, myApp.CONFIG_NODE_UserInfo & "Key_TenDN")
            DiaChi = myApp.readFormFileConfig(xmlDom2, myApp.CONFIG_NODE_UserInfo & "DiaChiDNGC")
            DienThoai = myApp.readFormFileConfig(xmlDom2, myApp.CONFIG_NODE_UserInfo & "DTFAXDNGC")
            email = myApp.readFormFileConfig(xmlDom2, myApp.CONFIG_NODE_UserInfo & "EMail")
            DT_NLH = myApp.readFormFileConfig(xmlDom2, myApp.CONFIG_NODE_UserInfo & "DT_NLH")
            nguoiLH = myApp.readFormFileConfig(xmlDom2, myApp.CONFIG_NODE_UserInfo & "NguoiLH")
            keyKH = myApp.readFormFileConfig(xmlDom2, myApp.CONFIG_NODE_Key & "ProductKey")



            ' Writes the loaded config document back to the same path.
            xmlDom2.Save(myApp.AppStartupPath & "\" & myApp.CONFIG_FILE)
            lastUpdate = myApp.lastUpdate
            dateStartUse = ""
            dnTTDN = ""
            ' Plain-text summary with one "label:value" per line, each ending in <BR> and CRLF. It
            ' becomes the text of thongTinDoanhNghiep.
            dnTTDN &= "SanPham:" & myApp.APP_NAME & "<BR>" & ControlChars.CrLf
            dnTTDN &= "Version:" & myApp.glbVersion & "<BR>" & ControlChars.CrLf
            dnTTDN &= "lastUpdate:" & lastUpdate & "<BR>" & ControlChars.CrLf
            dnTTDN &= "dateStartUse:" & dateStartUse & "<BR>" & ControlChars.CrLf
            dnTTDN &= "maHQ:" & maHQ & "<BR>" & ControlChars.CrLf
            dnTTDN &= "tenHQ:" & tenHQ & "<BR>" & ControlChars.CrLf
            dnTTDN &= "MaDN:" & MaDoanhNghiep & "<BR>" & ControlChars.CrLf
            dnTTDN &= "TenDN:" & tenDN & "<BR>" & ControlChars.CrLf
            dnTTDN &= "DiaChi:" & DiaChi & "<BR>" & ControlChars.CrLf
            dnTTDN &= "DienThoaiFax:" & DienThoai & "<BR>" & ControlChars.CrLf
            dnTTDN &= "Email:" & email & "<BR>" & ControlChars.CrLf
            dnTTDN &= "NguoiLH:" & nguoiLH & "<BR>" & ControlChars.CrLf
            dnTTDN &= "DT_NLH:" & DT_NLH & "<BR>" & ControlChars.CrLf
            dnTTDN &= "ProductionKey:" & keyKH & "<BR>" & ControlChars.CrLf
            XMLBody = dnTTDN
            XMLBody &= "====================KHACH HANG MO TA LOI ====================<BR>"
            XMLBody &= Me.txtErrComment.Text
            XMLBody &= "<BR>====================Technical error====================<BR>"
            XMLBody &= Err.Description()

            Dim xmlDom As New System.Xml.XmlDocument
            Dim xmlnodeLocal, newNode As System.Xml.XmlNode
            Dim xmlEl, xmlElData As XmlElement
            Dim strResult As String

            ' Because the new document has no children, Item(0) is Nothing, so InsertBefore
            ' appends the declaration as the first node.
            xmlnodeLocal = xmlDom.CreateProcessingInstruction("xml", "version='1.0'")
            xmlnodeLocal = xmlDom.InsertBefore(xmlnodeLocal, xmlDom.ChildNodes.Item(0))
            xmlEl = xmlDom.CreateElement("root")
            ' Declares the datatypes namespace on root so the base64 markers set later on data
            ' elements resolve against it.
            xmlEl.SetAttribute("xmlns:dt", "urn:schemas-microsoft-com:datatypes")

            xmlnodeLocal = xmlDom.CreateElement("app")
            xmlnodeLocal.InnerText = myApp.APP_NAME
            xmlEl.AppendChild(xmlnodeLocal)

            xmlnodeLocal = xmlDom.CreateElement("version")
            xmlnodeLocal.InnerText = myApp.glbVersion
            xmlEl.AppendChild(xmlnodeLocal)

            xmlnodeLocal = xmlDom.CreateElement("lastUpdate")
            xmlnodeLocal.InnerText = lastUpdate
            xmlEl.AppendChild(xmlnodeLocal)
            xmlnodeLocal = xmlDom.CreateElement("dateStartUse")
            xmlnodeLocal.InnerText = dateStartUse
            xmlEl.AppendChild(xmlnodeLocal)

            xmlnodeLocal = xmlDom.CreateElement("maDoanhNghiep")
            xmlnodeLocal.InnerText = MaDoanhNghiep
            xmlEl.AppendChild(xmlnodeLocal)


            xmlnodeLocal = xmlDom.CreateElement("maHQ")
            xmlnodeLocal.InnerText = maHQ
            xmlEl.AppendChild(xmlnodeLocal)


            xmlnodeLocal = xmlDom.CreateElement("tenHQ")
            xmlnodeLocal.InnerText = tenHQ
            xmlEl.AppendChild(xmlnodeLocal)

            xmlnodeLocal = xmlDom.CreateElement("thongTinDoanhNghiep")
            ' The summary text is set first and the child elements are then appended after it, so
            ' thongTinDoanhNghiep holds mixed content: the text followed by maDN through
            ' productionKey. This is the same layout sendError writes by hand.
            xmlnodeLocal.InnerText = dnTTDN
            xmlEl.AppendChild(xmlnodeLocal)

            newNode = xmlDom.CreateElement("maDN")
            newNode.InnerText = MaDoanhNghiep
            xmlnodeLocal.AppendChild(newNode)

            newNode = xmlDom.CreateElement("tenDN")
            newNode.InnerText = tenDN
            xmlnodeLocal.AppendChild(newNode)

            newNode = xmlDom.CreateElement("diaChi")
            newNode.InnerText = DiaChi
            xmlnodeLocal.AppendChild(newNode)

            newNode = xmlDom.CreateElement("dienThoaiFax")
            newNode.InnerText = DienThoai
            xmlnodeLocal.AppendChild(newNode)

            newNode = xmlDom.CreateElement("email")
            newNode.InnerText = email
            xmlnodeLocal.AppendChild(newNode)

            newNode = xmlDom.CreateElement("nguoiLH")
            newNode.InnerText = nguoiLH
            xmlnodeLocal.AppendChild(newNode)

            newNode = xmlDom.CreateElement("DT_NLH")
            newNode.InnerText = DT_NLH
            xmlnodeLocal.AppendChild(newNode)

            newNode = xmlDom.CreateElement("productionKey")
            newNode.InnerText = keyKH
            xmlnodeLocal.AppendChild(newNode)

            ' Customer infor
            xmlnodeLocal = xmlDom.CreateElement("moTaLoi")
            ' Repeats the contact fields typed on the form, which may differ from the config
            ' values above, followed by the user's comment.
            xmlnodeLocal.InnerText = "Nguoi lien he: <B>" & Me.txtNguoiLienHe.Text & "</B><BR>Dien thoai: <B>" & Me.txtDienThoai.Text & "</B><BR>Email: <B>" & Me.txtEmail.Text & "</B><BR>====================KHACH HANG MO TA LOI ====================<BR>" & Me.txtErrComment.Text
            xmlEl.AppendChild(xmlnodeLocal)


            xmlnodeLocal = xmlDom.CreateElement("errorDescription")
            ' Uses the field, not txtErrTechnical, so edits to the textbox are not sent from here.
            xmlnodeLocal.InnerText = Me.key_ErrorDescription
            xmlEl.AppendChild(xmlnodeLocal)

            xmlnodeLocal = xmlDom.CreateElement("logFile")
            xmlnodeLocal.InnerText = LogFile
            xmlEl.AppendChild(xmlnodeLocal)

            xmlnodeLocal = xmlDom.CreateElement("logFileData")
            xmlEl.AppendChild(xmlnodeLocal)
            xmlElData = xmlnodeLocal
            ' Marks the element's content as base64 in the namespace declared on root.
            xmlElData.SetAttribute("dt", "urn:schemas-microsoft-com:datatypes", "bin.base64")

            ' ReadFileAsByteArray throws if the log is missing, which aborts the whole report into
            ' the Catch below. An empty log yields a zero-length array and empty text.
            xmlnodeLocal.InnerText = System.Convert.ToBase64String(ReadFileAsByteArray(myApp.AppStartupPath & "\" & LogFile))

            xmlnodeLocal = xmlDom.CreateElement("errorFile")
            xmlnodeLocal.InnerText = "error.rar"
            xmlEl.AppendChild(xmlnodeLocal)

            xmlnodeLocal = xmlDom.CreateElement("errorFileData")

            xmlEl.AppendChild(xmlnodeLocal)
            xmlElData = xmlnodeLocal
            xmlElData.SetAttribute("dt", "urn:schemas-microsoft-com:datatypes", "bin.base64")
            ' error.rar is read the same way and is required on this path.
            xmlnodeLocal.InnerText = System.Convert.ToBase64String(ReadFileAsByteArray(myApp.AppStartupPath & "\" & "error.rar"))
            ' Error.HTML is optional. ReadBinData shows its own message and returns Nothing on
            ' failure; ToBase64String then throws, so the Catch shows a second message.
            If FileIO.FileSystem.FileExists(myApp.AppStartupPath & "\Tempts\Error.HTML") Then
                xmlnodeLocal = xmlDom.CreateElement("logFileServer")
                xmlnodeLocal.InnerText = "Error.HTML"
                xmlEl.AppendChild(xmlnodeLocal)

                xmlnodeLocal = xmlDom.CreateElement("logFileServerData")
                xmlEl.AppendChild(xmlnodeLocal)
                xmlElData = xmlnodeLocal
                xmlElData.SetAttribute("dt", "urn:schemas-microsoft-com:datatypes", "bin.base64")
                xmlnodeLocal.InnerText = System.Convert.ToBase64String(ReadBinData(myApp.AppStartupPath & "\Tempts\Error.HTML"))
            End If

            ' Root is appended last, after the declaration, so the serialized document starts with
            ' the XML declaration.
            xmlDom.AppendChild(xmlEl)

            strResult = Me.SendMessage(xmlDom)

            ProgressBar1.Visible = False

            ' An empty string means SendMessage failed. A non-empty reply is parsed with LoadXml,
            ' which throws if the reply is not XML, so a delivered report can still end in the
            ' error message.
            If strResult <> "" Then
                'Load the document from a string
                xmlDom.LoadXml(strResult)
                myApp.MsgBox("Đã gửi xong, cám ơn bạn đã gửi thông tin lỗi đến nhà cung cấp ")
            Else
                myApp.MsgBox("sendError1 Có lỗi khi gửi thông tin lỗi")
            End If

        Catch ex As Exception
            myApp.MsgBox("sendError2 Có lỗi khi gửi thông tin lỗi" & vbNewLine & Err.Description)
        End Try

    End Sub

    ''' <summary>
    ''' String-built counterpart of sendError1 used by the click handler. The wait cursor is set
    ''' first and cleared on both the success and failure paths.
    ''' </summary>
    Public Sub sendError()
        Dim XMLBody As String, lastUpdate As String
        Dim maHQ, tenHQ, MaDoanhNghiep, DiaChi, DienThoai, email, DT_NLH, nguoiLH, keyKH, tenDN As String
        Dim dateStartUse As String
        Try
            myMouseBusy(Me)
            Dim xmlDom2 As New XmlDocument
            myApp.createFileConfigIfNotExists()
            ' Same config loading as sendError1; createFileConfigIfNotExists must run before Load.
            xmlDom2.Load(myApp.AppStartupPath & "\" & myApp.CONFIG_FILE)

            maHQ = myApp.readFormFileConfig(xmlDom2, myApp.CONFIG_NODE_Haiquan & "MaHQ")
            tenHQ = myApp.readFormFileConfig(xmlDom2, myApp.CONFIG_NODE_Haiquan & "TenHQ")
            MaDoanhNghiep = myApp.readFormFileConfig(xmlDom2, myApp.CONFIG_NODE_UserInfo & "Key_MADN")
            tenDN = myApp.readFormFileConfig(xmlDom2, myApp.CONFIG_NODE_UserInfo & "Key_TenDN")
            DiaChi = myApp.readFormFileConfig(xmlDom2, myApp.CONFIG_NODE_UserInfo & "DiaChiDNGC")
            DienThoai = myApp.readFormFileConfig(xmlDom2, myApp.CONFIG_NODE_UserInfo & "DTFAXDNGC")
            email = myApp.readFormFileConfig(xmlDom2, myApp.CONFIG_NODE_UserInfo & "EMail")
            DT_NLH = myApp.readFormFileConfig(xmlDom2, myApp.CONFIG_NODE_UserInfo & "DT_NLH")
            nguoiLH = myApp.readFormFileConfig(xmlDom2, myApp.CONFIG_NODE_UserInfo & "NguoiLH")
            keyKH = myApp.readFormFileConfig(xmlDom2, myApp.CONFIG_NODE_Key & "ProductKey")



            xmlDom2.Save(myApp.AppStartupPath & "\" & myApp.CONFIG_FILE)
            lastUpdate = myApp.lastUpdate
            dateStartUse = ""

            Dim strResult As String

            Dim xmlDOC As XmlDocument
            xmlDOC = New XmlDocument

            ' <BR> and <B> are written as &lt;...&gt; so they stay text, the same result InnerText
            ' gives in sendError1. Only tenHQ passes through FontUnicode2TCVN. errorFileData is a
            ' fixed value, so error.rar is never read here.
            XMLBody = "<root xmlns:dt='urn:schemas-microsoft-com:datatypes'><app>" & myApp.APP_NAME & "</app><version>" & myApp.glbVersion & "</version>  <lastUpdate>" & lastUpdate & "</lastUpdate><dateStartUse></dateStartUse><maDoanhNghiep>" & SecurityElement.Escape(MaDoanhNghiep) & "</maDoanhNghiep> <maHQ>" & _
                      SecurityElement.Escape(maHQ) & "</maHQ>" & "<tenHQ>" & SecurityElement.Escape(myApp.FontUnicode2TCVN(tenHQ)) & "</tenHQ>" & "<thongTinDoanhNghiep>" & _
                      "SanPham:" & myApp.APP_NAME & "&lt;BR&gt;Version:" & myApp.glbVersion & "&lt;BR&gt;lastUpdate:" & lastUpdate & "&lt;BR&gt;dateStartUse:" & dateStartUse & "&lt;BR&gt;maHQ:" & SecurityElement.Escape(maHQ) & "&lt;BR&gt;tenHQ:" & SecurityElement.Escape(myApp.FontUnicode2TCVN(tenHQ)) & _
                      "&lt;BR&gt;MaDN:" & SecurityElement.Escape(MaDoanhNghiep) & "&lt;BR&gt;TenDN:" & SecurityElement.Escape(tenDN) & "&lt;BR&gt;DiaChi:" & SecurityElement.Escape(DiaChi) & "&lt;BR&gt;DienThoaiFax:" & SecurityElement.Escape(DienThoai) & "&lt;BR&gt;Email:" & SecurityElement.Escape(email) & _
                      "&lt;BR&gt;NguoiLH:" & SecurityElement.Escape(nguoiLH) & "&lt;BR&gt;DT_NLH:" & SecurityElement.Escape(DT_NLH) & "&lt;BR&gt;ProductionKey:" & SecurityElement.Escape(keyKH) & _
                      "&lt;BR&gt;<maDN>" & SecurityElement.Escape(MaDoanhNghiep) & "</maDN><tenDN>" & SecurityElement.Escape(tenDN) & "</tenDN><diaChi>" & SecurityElement.Escape(DiaChi) & "</diaChi><dienThoaiFax>" & SecurityElement.Escape(DienThoai) & "</dienThoaiFax><email>" & SecurityElement.Escape(email) & _
                      "</email><nguoiLH>" & SecurityElement.Escape(nguoiLH) & "</nguoiLH><DT_NLH>" & SecurityElement.Escape(DT_NLH) & "</DT_NLH><productionKey>" & SecurityElement.Escape(keyKH) & "</productionKey>" & _
                      "</thongTinDoanhNghiep><moTaLoi>Nguoi lien he: &lt;B&gt;" & SecurityElement.Escape(Me.txtNguoiLienHe.Text) & "&lt;/B&gt;&lt;BR&gt;Dien thoai: &lt;B&gt;" & SecurityElement.Escape(Me.txtDienThoai.Text) & "&lt;/B&gt;&lt;BR&gt;Email: &lt;B&gt; " & SecurityElement.Escape(Me.txtEmail.Text) & _
                      "&lt;/B&gt;&lt;BR&gt;====================KHACH HANG MO TA LOI ====================&lt;BR&gt;" & SecurityElement.Escape(Me.txtErrComment.Text) & "</moTaLoi><errorDescription>" & SecurityElement.Escape(txtErrTechnical.Text) & _
                      "</errorDescription><logFile>EcusErr.log</logFile> <logFileData dt:dt='bin.base64'> " & System.Convert.ToBase64String(ReadBinData(myApp.AppStartupPath & "\" & "EcusErr.log")) & " </logFileData> <errorFile>error.rar</errorFile><errorFileData dt:dt='bin.base64'>AA==</errorFileData></root>"

            ' Parsing here checks the hand-built text before sending. APP_NAME, glbVersion and
            ' lastUpdate are inserted without SecurityElement.Escape, so any '<' or '&' in them
            ' makes LoadXml throw into the Catch.
            xmlDOC.LoadXml(XMLBody)


            ' SendMessage continues the progress bar from wherever the click handler left it.
            strResult = Me.SendMessage(xmlDOC)

            ProgressBar1.Visible = False

            ' Same reply handling as sendError1: a reply that is not XML makes LoadXml throw after
            ' a successful POST.
            If strResult <> "" Then
                'Load the document from a string
                xmlDOC.LoadXml(strResult)
                myApp.MsgBox("Đã gửi xong, cám ơn bạn đã gửi thông tin lỗi đến nhà cung cấp ")
            Else
                myApp.MsgBox("Có lỗi khi gửi thông tin lỗi")
            End If
            myMouseFree(Me)
        Catch ex As Exception
            ' Restores the cursor before the message box, because the normal reset above is
            ' skipped when an exception occurs.
            myMouseFree(Me)
            myApp.MsgBox("Có lỗi khi gửi thông tin lỗi" & vbNewLine & Err.Description)
        End Try

    End Sub
    ''' <summary>
    ''' Posts the document synchronously through the late-bound Msxml2.XMLHTTP COM object. It
    ''' returns the response text, or "" if anything throws. The HTTP status is not checked, so any
    ''' non-empty body counts as success to the callers.
    ''' </summary>
    Function SendMessage(ByVal oDom As XmlDocument) As String
        Dim objX As Object
        Dim strReplyX As String
        Dim i As Integer

        ' Created outside the Try, so a failure to create the COM object reaches the caller's
        ' Catch instead of returning "".
        objX = CreateObject("Msxml2.XMLHTTP")

        'Call the POST method
        Try
            ' The third argument False makes the call synchronous, so send blocks the UI thread
            ' until the reply arrives.
            objX.Open("POST", cmsSOAPListener, False)
            objX.setRequestHeader("Content-Type", "text/xml")

            ' Send the XMLBody to the target
            objX.send(oDom.OuterXml)

            strReplyX = objX.responseText
            ' Three steps of 10 after the click handler's 60 give 90, then the bar is set to 100
            ' before the reply is returned.
            For i = 1 To 3
                Threading.Thread.Sleep(2)
                Me.ProgressBar1.Value += 10
                Me.Refresh()
            Next
            Me.ProgressBar1.Value = 100
            Me.Refresh()
            Threading.Thread.Sleep(2)
            Return strReplyX
        Catch ex As Exception
            ProgressBar1.Visible = False
            ' Only this one error code gets a specific message. Every other failure returns ""
            ' silently, and the caller then shows its generic error.
            If Err.Number = -2146697211 Then myApp.MsgBox("Bạn chưa kết nối Internet để gửi thông tin lỗi ")
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Reads the whole file in one Read call and allows other readers to keep it open. An empty
    ''' file gives an upper bound of -1, which is an empty array. Lengths beyond Int32 make
    ''' Convert.ToInt32 throw.
    ''' </summary>
    Public Function ReadFileAsByteArray(ByVal path As String) As Byte()
        Dim fs As New System.IO.FileStream(path, IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read)
        Dim data(Convert.ToInt32(fs.Length - 1)) As Byte
        fs.Read(data, 0, data.Length)
        fs.Close()
        Return data
    End Function

    ''' <summary>
    ''' Legacy VB file I/O with no declared return type, so it returns Object: a Byte array on
    ''' success, or Nothing after showing a message on any failure.
    ''' </summary>
    Function ReadBinData(ByVal strFileName As String)
        Dim buff() As Byte
        Dim nHandle As Integer, lCount As Long

        Try
            nHandle = FreeFile()
            FileOpen(nHandle, strFileName, OpenMode.Binary, OpenAccess.ReadWrite)

            lCount = FileLen(strFileName)
            ' Forcing a length of 1 keeps ReDim from getting an upper bound of -1 for an empty
            ' file.
            If lCount = 0 Then lCount = 1
            ReDim buff(0 To lCount - 1)
            FileGet(nHandle, buff)
            ReadBinData = buff
            FileClose(nHandle)
        Catch ex As Exception
            ReadBinData = Nothing
            myApp.MsgBox("ReadBinData Không thể gửi màn hình lỗi!")
        End Try
    End Function

    ''' <summary>
    ''' Reads Text through late binding, so obj may be any control with Text and Focus. Only an
    ''' exact empty string counts as empty, so whitespace passes. If anything throws, the nested Try
    ''' swallows it and the function falls through with the default False, which makes callers stop.
    ''' </summary>
    Function CheckEmptyText(ByVal obj As Object, ByVal Message_Error As String, Optional ByVal tab_ctrl As TabControl = Nothing, Optional ByVal tab_page As Integer = 0) As Boolean
        Try
            If obj.Text = "" Then
                myApp.MsgBox(Message_Error)
                ' The tab is selected before Focus, so the control is visible when it receives
                ' focus.
                If Not tab_ctrl Is Nothing Then tab_ctrl.SelectTab(tab_page)
                obj.Focus()
                Return False
            Else
                Return True
            End If
        Catch Ex As Exception
            Try
            Catch ex1 As Exception
            End Try
        End Try
    End Function
    ''' <summary>
    ''' Paired with myMouseBusy in sendError to show the wait cursor while the blocking send runs.
    ''' </summary>
    Sub myMouseFree(ByVal frmForm As Form)
        frmForm.Cursor = Cursors.Default
    End Sub
    Sub myMouseBusy(ByRef frmForm As Form)
        frmForm.Cursor = Cursors.WaitCursor
    End Sub

End Class
