''' <summary>
''' A custom message box. The caller sets Message, StyleMessage and DefaultCommand before the form
''' loads. Load then sizes the form to the longest line of the message and shows only the icon and
''' buttons for that style, and Shown picks the default button. Each button click stores a
''' MsgBoxResult value in ResultMessage and closes the form, so ResultMessage holds the answer once
''' the form is closed.
''' </summary>
Public Class frmMsgBox1
    Public Message As String = ""
    Public ResultMessage As Long
    Public StyleMessage As Long
    Public DefaultCommand As Long
    Private Sub frmMsgBox_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
    End Sub
    Private Sub frmMsgBox_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblMsg.Text = Message
        cmdOK.Visible = False
        cmdYes.Visible = False
        cmdNo.Visible = False
        cmdCancel.Visible = False
        Pic_info.Visible = False
        Pic_Question.Visible = False
        ' The lines are used only to find the length of the longest one, which drives the width
        ' below.
        Dim str() As String = Message.Split(vbCrLf)
        Dim Max_Len As Int64 = 0
        Dim i As Int64
        Dim Mes_width As Int64
        For i = 0 To str.Length - 1
            If Max_Len < str(i).Length Then
                Max_Len = str(i).Length
            Else

            End If
        Next
        ' Every width is first halved from its current size, then grows by 6 pixels per character
        ' beyond 15. For example, a longest line of 25 characters gives Mes_width = (25 - 15) * 6
        ' = 60, so a 400-wide form becomes 200 + 60 = 260.
        If Max_Len <= 15 Then
            Me.lblMsg.Width = lblMsg.Width - lblMsg.Width / 2
            Me.Width = Me.Width - Me.Width / 2
            Me.Panel1.Width = Me.Panel1.Width - Me.Panel1.Width / 2
        Else
            Mes_width = (Max_Len - 15) * 6
            Me.lblMsg.Width = lblMsg.Width - lblMsg.Width / 2 + Mes_width
            Me.Width = Me.Width - Me.Width / 2 + Mes_width
            Me.Panel1.Width = Me.Panel1.Width - Me.Panel1.Width / 2 + Mes_width
        End If
        If StyleMessage = MessageStyle.MsgQuestionSaveAs Then
            ' Minimum widths so the two or three 85-pixel buttons still fit in the resized
            ' panel.
            If Me.Width < 220 Then
                Me.Width = 220
                Me.Panel1.Width = 220
            End If
        End If

        If StyleMessage = MessageStyle.MsgQuestionYesNoCancel Then
            If Me.Width < 320 Then
                Me.Width = 320
                Me.Panel1.Width = 320
            End If
        End If


        If StyleMessage = MessageStyle.MsgInformation Then
            Pic_info.Visible = True
            cmdOK.Visible = True
            ' Setting CancelButton makes the Esc key click this button, so pressing Esc still sets
            ' a ResultMessage.
            cmdOK.Left = (Panel1.Width - cmdOK.Width) / 2
            Me.CancelButton = cmdOK
        ElseIf StyleMessage = MessageStyle.MsgQuestionSaveAs Then
            Pic_Question.Visible = True
            cmdYes.Visible = True
            cmdNo.Visible = True
            cmdYes.Left = (Panel1.Width - cmdYes.Width * 2) / 2
            cmdNo.Left = cmdYes.Left + cmdYes.Width + 7
            Me.CancelButton = cmdNo


        ElseIf StyleMessage = MessageStyle.MsgQuestionYesNoCancel Then
            Pic_Question.Visible = True
            cmdYes.Visible = True
            cmdNo.Visible = True
            cmdCancel.Visible = True
            ' The three buttons are centred on the panel width without counting the two 7-pixel
            ' gaps. With a 320 panel and 85-wide buttons, cmdYes sits at 32, cmdNo at 124 and
            ' cmdCancel at 216.
            cmdYes.Left = (Panel1.Width - cmdYes.Width * 3) / 2
            cmdNo.Left = cmdYes.Left + cmdYes.Width + 7
            cmdCancel.Left = cmdNo.Left + cmdNo.Width + 7
            Me.CancelButton = cmdCancel

        End If

        ' The form is centred on the full bounds of the primary screen, after all the width
        ' changes above have been made.
        Me.Left = (My.Computer.Screen.Bounds.Width - Me.Width) / 2
        Me.Top = (My.Computer.Screen.Bounds.Height - Me.Height) / 2

    End Sub
    Private Sub cmdYes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdYes.Click
        ' ResultMessage is set before Close so that it already holds the answer when the form
        ' closes.
        ResultMessage = MsgBoxResult.Yes
        Me.Close()
    End Sub
    Private Sub cmdNo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNo.Click
        ResultMessage = MsgBoxResult.No
        Me.Close()
    End Sub
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ResultMessage = MsgBoxResult.Cancel
        Me.Close()
    End Sub
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ResultMessage = MsgBoxResult.OK
        Me.Close()
    End Sub
    ''' <summary>
    ''' Makes the Enter key click the chosen button and gives that button focus. Any DefaultCommand
    ''' value that this style does not handle falls back to cmdYes for the question styles.
    ''' </summary>
    Private Sub SetDefaultCommand()
        If StyleMessage = MessageStyle.MsgInformation Then
            Me.AcceptButton = cmdOK
            cmdOK.Focus()
        ElseIf StyleMessage = MessageStyle.MsgQuestionSaveAs Then
            If DefaultCommand = MessageDefaultCommand.vbMsgDefaultButton1 Then
                Me.AcceptButton = cmdYes
                cmdYes.Focus()
            ElseIf DefaultCommand = MessageDefaultCommand.vbMsgDefaultButton2 Then
                Me.AcceptButton = cmdNo
                cmdNo.Focus()
            Else
                Me.AcceptButton = cmdYes
                cmdYes.Focus()
            End If
        ElseIf StyleMessage = MessageStyle.MsgQuestionYesNoCancel Then
            If DefaultCommand = MessageDefaultCommand.vbMsgDefaultButton1 Then
                Me.AcceptButton = cmdYes
                cmdYes.Focus()
            ElseIf DefaultCommand = MessageDefaultCommand.vbMsgDefaultButton2 Then
                Me.AcceptButton = cmdNo
                cmdNo.Focus()
            ElseIf DefaultCommand = MessageDefaultCommand.vbMsgDefaultButton3 Then
                Me.AcceptButton = cmdCancel
                cmdCancel.Focus()
            Else
                Me.AcceptButton = cmdYes
                cmdYes.Focus()
            End If
        End If
    End Sub
    ''' <summary>
    ''' The default button is set here rather than in Load because Load has only just made the
    ''' buttons visible, and focus can be given once the form is on screen.
    ''' </summary>
    Private Sub frmMsgBox_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        SetDefaultCommand()
    End Sub
End Class
