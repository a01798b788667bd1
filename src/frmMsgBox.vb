''' <summary>
''' Shows a message dialog whose size, icon and buttons come from public fields that the caller
''' fills in before showing it. On load it splits Message on carriage returns and adds height for
''' each extra line. It scales the width from the longest line, hides every button and icon, then
''' reveals and centres only those for StyleMessage, and finally centres itself on screen. Once
''' shown, the button picked by DefaultCommand becomes the accept button and takes focus. Each
''' button click stores the matching MsgBoxResult in ResultMessage and closes the form, so the
''' caller reads ResultMessage afterwards.
''' </summary>
Public Class frmMsgBox 

    Public Message As String = ""
    ''' <summary>
    ''' StyleMessage and DefaultCommand must be set before Load runs, because layout and the default
    ''' button are decided from them; ResultMessage keeps its earlier value, zero on a new form, if
    ''' the form closes without a button click.
    ''' </summary>
    Public ResultMessage, StyleMessage, DefaultCommand As Long

#Region "Code xu ly hop thoai"
    Private Sub frmMsgBox_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

    End Sub

    Private Sub frmMsgBox_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim iWidth As Long
        Dim i, MaxLen As Long
        Dim strarr() As String

        lblMsg.Text = Message

        ' The branch matching StyleMessage below is the only place anything is made visible again,
        ' so a style it does not list leaves text with no icon and no buttons.
        cmdOK.Visible = False
        cmdYes.Visible = False
        cmdNo.Visible = False
        cmdCancel.Visible = False
        Pic_info.Visible = False
        Pic_Question.Visible = False

        ' HEIGTH
        ' kiem tra xem dong lblCaption nhieu hon 1 dong hay khong
        strarr = Message.Split(Chr(13))

        ' neu nhieu hon 1 dong thi tang chieu cao cua frm
        Me.Height = Me.Height + (strarr.Length - 1) * 5

        ' WIDTH
        ' kiem tra do dai phan tu lon nhat
        MaxLen = 0
        ' An empty Message still splits into one empty line, so the height stays as designed and
        ' MaxLen stays 0; three lines add (3 - 1) * 5 = 10 to the height.
        For i = 0 To strarr.Length - 1
            If MaxLen < strarr(i).Length Then
                MaxLen = strarr(i).Length
            End If
        Next i

        ' Label, form and panel are all halved, and past 15 characters each extra character adds 6
        ' back; for example, 25 characters give iWidth 60, so a 400-wide form becomes 200 + 60 =
        ' 260.
        If MaxLen <= 15 Then
            ' neu chuoi ky tu nho hon 15 --> g?n form l?i so v?i form top
            Me.lblMsg.Width = CInt(Me.lblMsg.Width - Me.lblMsg.Width / 2)
            Me.Width = CInt(Me.Width - Me.Width / 2)
            Me.Panel1.Width = CInt(Me.Panel1.Width - Me.Panel1.Width / 2)
        Else
            iWidth = (MaxLen - 15) * 6
            ' chieu rong cua label
            Me.lblMsg.Width = CInt(Me.lblMsg.Width - Me.lblMsg.Width / 2 + iWidth)
            Me.Width = CInt(Me.Width - Me.Width / 2 + iWidth)
            Me.Panel1.Width = CInt(Me.Panel1.Width - Me.Panel1.Width / 2 + iWidth)
        End If
        ' These minimum widths are applied after scaling and before the buttons are placed, so the
        ' buttons are centred within the final panel width.
        If StyleMessage = MessageStyle.MsgQuestionSaveAs Then
            ' do dai button khong du to... thi kh?c ph?c t?m th?i
            If Me.Width < 220 Then
                Me.Width = 220
                Me.Panel1.Width = 220

            End If
        End If
        ' These floors apply to short and long messages alike, so the 85 px buttons still fit.
        If StyleMessage = MessageStyle.MsgQuestionYesNoCancel Then
            If Me.Width < 320 Then
                Me.Width = 320
                Me.Panel1.Width = 320
            End If
        End If

        If StyleMessage = MessageStyle.MsgInformation Then
            Me.Pic_info.Visible = True
            Me.cmdOK.Visible = True
            ' Centring uses Panel1's width, not the form's; setting CancelButton makes Escape
            ' click OK, so Escape also yields OK.
            Me.cmdOK.Left = CInt((Me.Panel1.Width - cmdOK.Width) / 2)
            Me.CancelButton = Me.cmdOK
        ElseIf StyleMessage = MessageStyle.MsgQuestionSaveAs Then
            Me.Pic_Question.Visible = True
            Me.cmdYes.Visible = True
            Me.cmdNo.Visible = True
            ' Yes starts at half the space left after two button widths, and No sits 7 px to its
            ' right; Escape clicks No.
            Me.cmdYes.Left = CInt((Me.Panel1.Width - cmdYes.Width * 2) / 2)
            Me.cmdNo.Left = cmdYes.Left + cmdYes.Width + 7
            Me.CancelButton = Me.cmdNo
        ElseIf StyleMessage = MessageStyle.MsgQuestionYesNoCancel Then
            Me.Pic_Question.Visible = True
            Me.cmdYes.Visible = True
            Me.cmdNo.Visible = True
            Me.cmdCancel.Visible = True
            ' Same placement, but with three button widths, two 7 px gaps, and Escape mapped to
            ' Cancel.
            Me.cmdYes.Left = CInt((Me.Panel1.Width - cmdYes.Width * 3) / 2)
            Me.cmdNo.Left = cmdYes.Left + cmdYes.Width + 7
            Me.cmdCancel.Left = cmdNo.Left + cmdNo.Width + 7
            Me.CancelButton = Me.cmdCancel
        End If

        ''gan lai vi tri X  cua Form
        Me.Left = CInt((My.Computer.Screen.Bounds.Width - Me.Width) / 2)
        '
        ' gan lai vi tri Y cua Form
        Me.Top = CInt((My.Computer.Screen.Bounds.Height - Me.Height) / 2)

    End Sub

    ''' <summary>
    ''' The four click handlers differ only in the MsgBoxResult they store before Close.
    ''' </summary>
    Private Sub cmdYes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdYes.Click
        ResultMessage = MsgBoxResult.Yes
        Me.Close()
    End Sub

    Private Sub cmdNo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNo.Click
        Me.ResultMessage = MsgBoxResult.No
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ResultMessage = MsgBoxResult.Cancel
        Me.Close()
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me.ResultMessage = MsgBoxResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' The information style ignores DefaultCommand; for the question styles, any value without a
    ''' matching button falls back to Yes, such as Button3 with the save-as style.
    ''' </summary>
    Private Sub SetDefaultCommand()
        If StyleMessage = MessageStyle.MsgInformation Then
            AcceptButton = cmdOK
            cmdOK.Focus()
        ElseIf StyleMessage = MessageStyle.MsgQuestionSaveAs Then
            If DefaultCommand = MessageDefaultCommand.vbMsgDefaultButton1 Then
                AcceptButton = cmdYes
                cmdYes.Focus()
            ElseIf DefaultCommand = MessageDefaultCommand.vbMsgDefaultButton2 Then
                AcceptButton = cmdNo
                cmdNo.Focus()
            Else
                AcceptButton = cmdYes
                cmdYes.Focus()
            End If
        ElseIf StyleMessage = MessageStyle.MsgQuestionYesNoCancel Then
            If DefaultCommand = MessageDefaultCommand.vbMsgDefaultButton1 Then
                AcceptButton = cmdYes
                cmdYes.Focus()
            ElseIf DefaultCommand = MessageDefaultCommand.vbMsgDefaultButton2 Then
                AcceptButton = cmdNo
                cmdNo.Focus()
            ElseIf DefaultCommand = MessageDefaultCommand.vbMsgDefaultButton3 Then
                AcceptButton = cmdCancel
                cmdCancel.Focus()
            Else
                AcceptButton = cmdYes
                cmdYes.Focus()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Focus has no effect until the form is visible, which is why the default button is set here
    ''' rather than in Load.
    ''' </summary>
    Private Sub frmMsgBox_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        SetDefaultCommand()
    End Sub
#End Region
End Class
