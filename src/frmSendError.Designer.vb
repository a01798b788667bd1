<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSendError
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSendError))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.cmdGuiLoi = New System.Windows.Forms.Button()
        Me.cmdDong = New System.Windows.Forms.Button()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.txtDienThoai = New System.Windows.Forms.TextBox()
        Me.txtEmail = New System.Windows.Forms.TextBox()
        Me.txtErrComment = New System.Windows.Forms.TextBox()
        Me.txtErrTechnical = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtNguoiLienHe = New System.Windows.Forms.TextBox()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.cmdGuiLoi)
        Me.GroupBox1.Controls.Add(Me.cmdDong)
        Me.GroupBox1.Controls.Add(Me.ProgressBar1)
        Me.GroupBox1.Controls.Add(Me.txtDienThoai)
        Me.GroupBox1.Controls.Add(Me.txtEmail)
        Me.GroupBox1.Controls.Add(Me.txtErrComment)
        Me.GroupBox1.Controls.Add(Me.txtErrTechnical)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.txtNguoiLienHe)
        Me.GroupBox1.Location = New System.Drawing.Point(4, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(625, 432)
        Me.GroupBox1.TabIndex = 19
        Me.GroupBox1.TabStop = False
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(332, 75)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(251, 13)
        Me.Label9.TabIndex = 35
        Me.Label9.Text = "(cung cấp số di động để chúng tôi liên lạc trực tiếp)"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Label8.Location = New System.Drawing.Point(312, 75)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(21, 25)
        Me.Label8.TabIndex = 34
        Me.Label8.Text = "*"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Label7.Location = New System.Drawing.Point(311, 49)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(21, 25)
        Me.Label7.TabIndex = 33
        Me.Label7.Text = "*"
        '
        'cmdGuiLoi
        '
        Me.cmdGuiLoi.Image = Global.EVTARO.Util.My.Resources.Resources.FolderOpen16
        Me.cmdGuiLoi.Location = New System.Drawing.Point(87, 400)
        Me.cmdGuiLoi.Name = "cmdGuiLoi"
        Me.cmdGuiLoi.Size = New System.Drawing.Size(144, 25)
        Me.cmdGuiLoi.TabIndex = 25
        Me.cmdGuiLoi.Text = "&Gửi lỗi tới nhà cung cấp"
        Me.cmdGuiLoi.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdGuiLoi.UseVisualStyleBackColor = True
        '
        'cmdDong
        '
        Me.cmdDong.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdDong.Image = CType(resources.GetObject("cmdDong.Image"), System.Drawing.Image)
        Me.cmdDong.Location = New System.Drawing.Point(237, 400)
        Me.cmdDong.Name = "cmdDong"
        Me.cmdDong.Size = New System.Drawing.Size(85, 25)
        Me.cmdDong.TabIndex = 28
        Me.cmdDong.Text = "Đó&ng"
        Me.cmdDong.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdDong.UseVisualStyleBackColor = True
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(328, 401)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(289, 23)
        Me.ProgressBar1.TabIndex = 32
        '
        'txtDienThoai
        '
        Me.txtDienThoai.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDienThoai.Location = New System.Drawing.Point(87, 73)
        Me.txtDienThoai.Name = "txtDienThoai"
        Me.txtDienThoai.Size = New System.Drawing.Size(224, 20)
        Me.txtDienThoai.TabIndex = 20
        Me.txtDienThoai.TabStop = False
        '
        'txtEmail
        '
        Me.txtEmail.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtEmail.Location = New System.Drawing.Point(87, 97)
        Me.txtEmail.Name = "txtEmail"
        Me.txtEmail.Size = New System.Drawing.Size(224, 20)
        Me.txtEmail.TabIndex = 21
        '
        'txtErrComment
        '
        Me.txtErrComment.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtErrComment.Location = New System.Drawing.Point(87, 121)
        Me.txtErrComment.Multiline = True
        Me.txtErrComment.Name = "txtErrComment"
        Me.txtErrComment.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtErrComment.Size = New System.Drawing.Size(529, 134)
        Me.txtErrComment.TabIndex = 24
        '
        'txtErrTechnical
        '
        Me.txtErrTechnical.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtErrTechnical.Location = New System.Drawing.Point(87, 259)
        Me.txtErrTechnical.Multiline = True
        Me.txtErrTechnical.Name = "txtErrTechnical"
        Me.txtErrTechnical.ReadOnly = True
        Me.txtErrTechnical.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtErrTechnical.Size = New System.Drawing.Size(530, 136)
        Me.txtErrTechnical.TabIndex = 31
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(7, 262)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(81, 13)
        Me.Label6.TabIndex = 30
        Me.Label6.Text = "Technical error:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 125)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(76, 26)
        Me.Label5.TabIndex = 29
        Me.Label5.Text = "Mô tả thao tác" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "phát sinh lỗi:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(53, 103)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(35, 13)
        Me.Label4.TabIndex = 27
        Me.Label4.Text = "Email:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(30, 75)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(58, 13)
        Me.Label3.TabIndex = 26
        Me.Label3.Text = "Điện thoại:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(15, 51)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(72, 13)
        Me.Label2.TabIndex = 23
        Me.Label2.Text = "Người liên hệ:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.MediumBlue
        Me.Label1.Location = New System.Drawing.Point(7, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(551, 13)
        Me.Label1.TabIndex = 22
        Me.Label1.Text = "Mô tả nội dung thao tác, cung cấp điện thoại, Email, người liên hệ. Chúng tôi sẽ l" & _
            "iên hệ với bạn"
        '
        'txtNguoiLienHe
        '
        Me.txtNguoiLienHe.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtNguoiLienHe.Location = New System.Drawing.Point(87, 49)
        Me.txtNguoiLienHe.Name = "txtNguoiLienHe"
        Me.txtNguoiLienHe.Size = New System.Drawing.Size(224, 20)
        Me.txtNguoiLienHe.TabIndex = 19
        '
        'frmSendError
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdDong
        Me.ClientSize = New System.Drawing.Size(633, 436)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSendError"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Gửi thông tin lỗi đến nhà cung cấp sản phẩm"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents cmdGuiLoi As System.Windows.Forms.Button
    Friend WithEvents cmdDong As System.Windows.Forms.Button
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents txtDienThoai As System.Windows.Forms.TextBox
    Friend WithEvents txtEmail As System.Windows.Forms.TextBox
    Friend WithEvents txtErrComment As System.Windows.Forms.TextBox
    Friend WithEvents txtErrTechnical As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtNguoiLienHe As System.Windows.Forms.TextBox
End Class
