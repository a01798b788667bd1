''' <summary>
''' Cloud account dialog. Set myApp before showing it; Valid is True only after OK with both
''' the account and the password filled in, which are then stored in myApp.AccName and AccPass.
''' </summary>
Public Class frmTaiKhoanEVTAROCloud
    Public myApp As clsMyApp
    Public Valid As Boolean = False

    Private Sub frmTaiKhoanEVTAROCloud_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtAccName.Text = myApp.AccName
        txtAccPass.Text = myApp.AccPass
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        If Trim(txtAccName.Text) = "" Then
            myApp.MsgBox("Bạn phải nhập tài khoản")
            txtAccName.Focus()
            Exit Sub
        End If
        If txtAccPass.Text = "" Then
            myApp.MsgBox("Bạn phải nhập mật khẩu")
            txtAccPass.Focus()
            Exit Sub
        End If
        myApp.AccName = Trim(txtAccName.Text)
        myApp.AccPass = txtAccPass.Text
        Valid = True
        Me.Close()
    End Sub

    Private Sub cmdDong_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDong.Click
        Me.Close()
    End Sub
End Class
