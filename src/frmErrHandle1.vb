''' <summary>
''' The error dialog of frmErrHandle without the send button.
''' </summary>
Public Class frmErrHandle1
End Class
