<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmErrHandle1
    Inherits frmErrHandle

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'cmdGuiLoi
        '
        Me.cmdGuiLoi.Visible = False
        '
        'frmErrHandle1
        '
        Me.Name = "frmErrHandle1"
        Me.ResumeLayout(False)

    End Sub
End Class
