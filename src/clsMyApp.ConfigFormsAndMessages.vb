' Reads and writes single values in an XML config file beside the application, and shows this
' application's message-box forms. It also starts and kills processes and escapes values for XML
' text. Its font routines work in order: checkFont reads the Windows caption and status fonts from
' the registry and sets the shared glbIsFontUnicode flags. SetTitleFont, SetToolTipFont and
' SetToolTipFontControl then read those flags to choose between Unicode text and text converted by
' FontUnicode2TCVN or FontUnicode2Unsigned. Form titles converted once are kept in ArrForm under
' the form name.
Imports System.Xml
Imports Microsoft.Win32
Partial Public Class clsMyApp
    Inherits clsMyApp_Parent

    Public Function readFormFileConfig(ByVal oXml As XmlDocument, ByVal nameNode As String) As String
        Try
            ' nameNode is an XPath expression. If nothing matches, the return variable is never
            ' assigned, so the caller gets Nothing rather than an empty string.
            Dim node As XmlNode = oXml.SelectSingleNode(nameNode)
            If Not node Is Nothing Then
                readFormFileConfig = Trim(node.InnerText)
            End If
        Catch ex As Exception
            ' An invalid XPath lands here and yields an empty string.
            readFormFileConfig = ""
        End Try
    End Function

    Public Function readNodeFileConfig(ByVal nameNode As String) As String
        Try
            Dim xmlDoc As New XmlDocument()
            ' The file must exist before Load, so a missing config is created first with
            ' CreateEUCSConfig.
            createFileConfigIfNotExists()
            xmlDoc.Load(AppStartupPath + "\" & CONFIG_FILE)
            readNodeFileConfig = readFormFileConfig(xmlDoc, nameNode)
        Catch ex As Exception
            ' Any failure, such as a missing file or malformed XML, yields an empty string.
            readNodeFileConfig = ""
        End Try

    End Function

    ' ghi noi dung mot node vao file config
    Public Sub writeNodeFileConfig(ByVal nameNode As String, ByVal valueNode As String)
        Try
            Dim xmlDoc As New XmlDocument()
            ' Errors while creating, loading or writing the file are swallowed, so the caller gets
            ' no sign that the write failed.
            createFileConfigIfNotExists()
            xmlDoc.Load(AppStartupPath + "\" & CONFIG_FILE)
            writeToFileConfig(xmlDoc, nameNode, valueNode)
        Catch ex As Exception
        End Try

    End Sub

    Public Sub createFileConfigIfNotExists()
        If Not FileIO.FileSystem.FileExists(AppStartupPath + "\" & CONFIG_FILE) Then
            CreateEUCSConfig()
        End If
    End Sub

    ' call any process from path 
    Public Sub CallProcess(ByVal path As String)
        ' StartInfo.FileName may be an executable or a document. The shell resolves it, so the
        ' call does not wait for the started program.
        Dim myProcess As New Process()
        Try
            myProcess.StartInfo.FileName = path
            myProcess.StartInfo.WindowStyle = ProcessWindowStyle.Normal
            myProcess.Start()
            ' Close only frees this Process object's resources. The started program keeps running.
            myProcess.Close()
        Catch ex As Exception
            ' The error handler is wrapped in its own Try so that a failure while reporting the
            ' error cannot escape CallProcess.
            Try
                ErrHandle(ex, "CallProcess", "")
            Catch
            End Try
        End Try
    End Sub

    ' kill all processes with the given name
    Public Sub KillProcess(ByVal name As String)
        Try
            ' GetProcessesByName expects the name without its extension. If none match, the array
            ' is empty and nothing happens.
            Dim processes() As Process = Process.GetProcessesByName(name)
            Dim pro As Process
            For Each pro In processes
                ' If one Kill throws, for example because access is denied, the loop stops and the
                ' remaining processes are left running.
                pro.Kill()
            Next
        Catch ex As Exception
            ErrHandle(ex, "KillProcess", "")
        End Try
    End Sub

    Public Function XMLData(ByVal Value As String, ByVal varDataType As MyDataType) As String
        Dim mdData As String
        Dim tmp As String
        Select Case varDataType
            Case MyDataType.StringType
                If Len(Value) > 0 Then
                    tmp = Trim(Value)
                    ' "&" is replaced first, so the "&" inside the entities added next is not
                    ' escaped again. For example "a<b & c" becomes "a&lt;b &amp; c".
                    tmp = Replace(tmp, "&", "&amp;")
                    tmp = Replace(tmp, ">", "&gt;")
                    tmp = Replace(tmp, "<", "&lt;")
                    mdData = tmp
                Else
                    mdData = ""
                End If

            ' NumericType and NumericType0 differ only when the input is not numeric: the first
            ' gives "" and the second gives "0".
            Case MyDataType.NumericType
                If IsNumeric(Value) Then
                    mdData = Value
                Else
                    mdData = ""
                End If

            Case MyDataType.DateType
                If IsDate(Value) Then
                    ' The date is parsed with MsgDateFormat and then turned back into a string
                    ' with the current culture's default format.
                    mdData = CType(StringToDate(Value, MsgDateFormat), String)
                Else
                    mdData = ""
                End If

            Case MyDataType.NumericType0
                If IsNumeric(Value) Then
                    mdData = Value
                Else
                    mdData = "0"
                End If

            Case Else
                mdData = ""
        End Select

        Return mdData

    End Function

    Public Function MsgBox(ByVal Message As String, Optional ByVal StyleMessage As Long = 0, Optional ByVal DefaultCommand As Long = 0) As Long
        ' Callers pass Long constants for style and default button, and the returned Long is
        ' whatever frmMsgBox stored in ResultMessage.
        Dim frmMsgBox As New frmMsgBox
        frmMsgBox.Message = Message
        frmMsgBox.StyleMessage = StyleMessage
        frmMsgBox.DefaultCommand = DefaultCommand

        ' The title font is set before the dialog is shown. ResultMessage is a field, so it is
        ' still read after the dialog closes and is disposed.
        SetTitleFont(frmMsgBox)
        frmMsgBox.ShowDialog()
        frmMsgBox.Dispose()

        Return frmMsgBox.ResultMessage
    End Function
    ''' <summary>
    ''' This works the same as MsgBox but uses frmMsgBox1, and StyleMessage is required.
    ''' </summary>
    Public Function MsgBox1(ByVal Message As String, ByVal StyleMessage As Long, Optional ByVal DefaultCommand As Long = 0) As Long
        Dim frmMsgBox1 As New frmMsgBox1
        frmMsgBox1.Message = Message
        frmMsgBox1.StyleMessage = StyleMessage
        frmMsgBox1.DefaultCommand = DefaultCommand

        SetTitleFont(frmMsgBox1)
        frmMsgBox1.ShowDialog()
        frmMsgBox1.Dispose()

        Return frmMsgBox1.ResultMessage
    End Function

    ''' <summary>
    ''' Kiem tra font control panel để hiển thị font đúng của hệ thống
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub checkFont()
        Dim _info As String
        ' CaptionFont is stored as a binary LOGFONT. hex2ascii turns its hex dump into characters
        ' so the face name can be searched as text.
        _info = RegReadRegistry_Binary(RegistryHive.CurrentUser, "Control Panel\Desktop\WindowMetrics", "CaptionFont")
        _info = hex2ascii(_info)
        _info = _info.ToUpper
        ' Each match sets only the Unicode flag. The TCVN3 flag is set in the Trebuchet MS branch
        ' and cleared when nothing matches, so the other branches leave it as it was.
        If (_info.IndexOf("TAHOMA") > 0) Then
            glbIsFontUnicode_FormTitle = True
        ElseIf (_info.IndexOf("TIMES NEW ROMAN") > 0) Then
            glbIsFontUnicode_FormTitle = True
        ElseIf (_info.IndexOf("ARIAL") > 0) Then
            glbIsFontUnicode_FormTitle = True
        ElseIf (_info.IndexOf("MICROSOFT SAN") > 0) Then
            glbIsFontUnicode_FormTitle = True
        ElseIf (_info.IndexOf("SEGOE UI") > 0) Then
            glbIsFontUnicode_FormTitle = True
        ElseIf (_info.IndexOf("TREBUCHET MS") > 0) Then
            glbIsFontUnicodeTCVN3_FormTitle = True
            glbIsFontUnicode_FormTitle = True
        Else
            glbIsFontUnicode_FormTitle = False
            glbIsFontUnicodeTCVN3_FormTitle = False
        End If


        Dim strInfoToolTip As String
        strInfoToolTip = RegReadRegistry_Binary(RegistryHive.CurrentUser, "Control Panel\Desktop\WindowMetrics", "StatusFont")
        strInfoToolTip = hex2ascii(strInfoToolTip)
        strInfoToolTip = strInfoToolTip.ToUpper
        If (strInfoToolTip.IndexOf("TAHOMA") > 0) Then
            glbIsFontUnicode_ToolTip = True
        ElseIf (strInfoToolTip.IndexOf("TIMES NEW ROMAN") > 0) Then
            glbIsFontUnicode_ToolTip = True
        ElseIf (strInfoToolTip.IndexOf("ARIAL") > 0) Then
            glbIsFontUnicode_ToolTip = True
        ElseIf (strInfoToolTip.IndexOf("MICROSOFT SAN") > 0) Then
            glbIsFontUnicode_ToolTip = True
        ElseIf (strInfoToolTip.IndexOf("SEGOE UI") > 0) Then
            glbIsFontUnicode_ToolTip = True
        ElseIf (strInfoToolTip.IndexOf("MS SANS SERIF") > 0) Then
            ' MS Sans Serif counts as Unicode-capable for tooltips unless the OS full name
            ' contains "WINDOWS XP".
            If (My.Computer.Info.OSFullName.ToUpper.IndexOf("WINDOWS XP") > 0) Then
                glbIsFontUnicode_ToolTip = False
            Else
                glbIsFontUnicode_ToolTip = True
            End If
        ElseIf (strInfoToolTip.IndexOf("TREBUCHET MS") > 0) Then
            glbIsFontUnicodeTCVN3_ToolTip = True
            glbIsFontUnicode_ToolTip = True
        Else
            glbIsFontUnicode_ToolTip = False
            glbIsFontUnicodeTCVN3_ToolTip = False
        End If

    End Sub

    Public Sub SetTitleFont(ByVal frm As Form, Optional ByVal isTitleChange As Boolean = False)
        Try
            If frm.Name = "frmMain" Then
                Exit Sub
            End If

            ' The named forms are converted on every call. Every other form's converted title is
            ' cached in ArrForm by form name, so later calls reuse it instead of converting
            ' already-converted text.
            If Not glbIsFontUnicode_FormTitle Then
                If frm.Name = "frmVNACCS_ToKhaiInput" Or _
                    frm.Name = "frmHoiDeTiepTuc" Or _
                    frm.Name = "frmMsgBox" Or _
                    frm.Name = "frmShowMessage" Or _
                    frm.Name = "frmSendError" Or _
                    frm.Name = "frmErrHandle" Or _
                    frm.Name = "frmInBCTKPgToPg13" Or _
                    frm.Name = "frmKhaiBaoHuy" Then
                    frm.Text = FontUnicode2TCVN(frm.Text)
                Else
                    If Not ArrForm.Contains(frm.Name) Then
                        frm.Text = FontUnicode2TCVN(frm.Text)
                        ArrForm.Add(frm.Text, frm.Name)
                    ElseIf ArrForm.Contains(frm.Name) Then
                        frm.Text = ArrForm(frm.Name).ToString
                    End If
                End If
            End If

            ' Both flags are true only after the Trebuchet MS branch in checkFont, and then the
            ' title is reduced with FontUnicode2Unsigned.
            If glbIsFontUnicode_FormTitle And glbIsFontUnicodeTCVN3_FormTitle Then
                frm.Text = FontUnicode2Unsigned(frm.Text)
            End If
        Catch ex As Exception

        End Try


    End Sub

    Public Sub SetToolTipFont(ByVal frm As Form)
        If Not glbIsFontUnicode_ToolTip Then
            Dim ctrl As Object
            Dim typeName As String
            Dim index As Integer
            ' Only direct children of the form are scanned. A control matches only if its runtime
            ' type is exactly ToolStrip, so derived strips such as MenuStrip or StatusStrip are
            ' skipped.
            For Each ctrl In frm.Controls
                typeName = ctrl.GetType.ToString
                If typeName = "System.Windows.Forms.ToolStrip" Then
                    ' Items and ToolTipText are reached through late binding on Object.
                    For index = 0 To ctrl.items.count - 1
                        ctrl.items(index).toolTipText = FontUnicode2TCVN(ctrl.items(index).tooltiptext)
                    Next
                End If
            Next
        End If
    End Sub
    Public Sub AddControlInForm(ByVal ctrlCollection As System.Windows.Forms.Control.ControlCollection, ByRef controlList As List(Of Object))
        Dim ctrl As Control
        ' The walk is depth-first: each control is added before its children, so FindControlInForm
        ' returns the first match in that order.
        For Each ctrl In ctrlCollection
            controlList.Add(ctrl)
            If (ctrl.HasChildren) Then
                AddControlInForm(ctrl.Controls, controlList)
            End If
        Next
    End Sub

    Public Function FindControlInForm(ByVal ctrlCollection As System.Windows.Forms.Control.ControlCollection, ByVal controlName As String) As Object

        Dim controlList As New List(Of Object)
        Try
            AddControlInForm(ctrlCollection, controlList)
            ' Nothing is the result when no control has that name or when the walk throws.
            FindControlInForm = Nothing
            For Each ctrl As Control In controlList
                If (ctrl.Name = controlName) Then
                    Return ctrl
                End If
            Next
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    Public Sub SetToolTipFontControl(ByVal toolTip As System.Windows.Forms.ToolTip, ByVal control As System.Windows.Forms.Control, ByVal sText As String)
        If Not glbIsFontUnicode_ToolTip Then
            ' sText is converted only when checkFont found the status font not Unicode-capable, so
            ' checkFont must run first.
            toolTip.SetToolTip(control, FontUnicode2TCVN(sText))
        Else
            toolTip.SetToolTip(control, sText)
        End If
    End Sub

    Private Function hex2ascii(ByVal hextext As String) As String
        Dim _info As String = hextext
        ' The registry hex dump of a UTF-16 name has "00" high bytes. Every "00" substring and
        ' every space is removed, then each remaining pair of hex digits becomes one character.
        ' For example "54 00 61 00" becomes "5461", which becomes "Ta".
        _info = _info.Replace("00", "")
        _info = _info.Replace(" ", "")
        Dim hexchar As String
        Dim result As String = ""
        Dim i As Integer
        For i = 1 To Len(_info) Step 2
            hexchar = Mid(_info, i, 2)
            result += Chr(Val("&h" & hexchar))
        Next i
        Return result
    End Function

End Class
