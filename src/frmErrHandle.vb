''' <summary>
''' Error dialog. Set ex and msgError before showing it. The send button opens frmSendError with
''' the error details.
''' </summary>
Public Class frmErrHandle
    Public ex As Exception
    Public msgError As String = ""

    Private Sub frmErrHandle_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If msgError <> "" Then
            lblMsg.Text = msgError & vbCrLf & ex.Message
        Else
            lblMsg.Text = ex.Message
        End If
        txtChiTiet.Text = ex.ToString
    End Sub

    Private Sub cmdGuiLoi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGuiLoi.Click
        Dim frm As New frmSendError
        frm.key_ErrorDescription = txtChiTiet.Text
        frm.objfrmErr = Me
        frm.ShowDialog()
    End Sub

    Private Sub cmdDong_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDong.Click
        Me.Close()
    End Sub
End Class
