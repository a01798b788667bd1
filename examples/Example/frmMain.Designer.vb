<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.mnuHeThong = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu22SaoluuDL = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuToKhai = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu1DKMTKNK = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuHeThong, Me.mnuToKhai})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(400, 24)
        Me.MenuStrip1.TabIndex = 0
        '
        'mnuHeThong
        '
        Me.mnuHeThong.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu22SaoluuDL})
        Me.mnuHeThong.Name = "mnuHeThong"
        Me.mnuHeThong.Text = "Hệ thống"
        '
        'mnu22SaoluuDL
        '
        Me.mnu22SaoluuDL.Name = "mnu22SaoluuDL"
        Me.mnu22SaoluuDL.Tag = "mnuHeThong"
        Me.mnu22SaoluuDL.Text = "Sao lưu dữ liệu"
        '
        'mnuToKhai
        '
        Me.mnuToKhai.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu1DKMTKNK})
        Me.mnuToKhai.Name = "mnuToKhai"
        Me.mnuToKhai.Text = "Tờ khai"
        '
        'mnu1DKMTKNK
        '
        Me.mnu1DKMTKNK.Name = "mnu1DKMTKNK"
        Me.mnu1DKMTKNK.Tag = "mnuToKhai"
        Me.mnu1DKMTKNK.Text = "Đăng ký tờ khai nhập"
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(400, 200)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "frmMain"
        Me.Text = "Chương trình mẫu"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuHeThong As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu22SaoluuDL As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuToKhai As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu1DKMTKNK As System.Windows.Forms.ToolStripMenuItem
End Class
