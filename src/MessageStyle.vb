''' <summary>
''' Button sets of frmMsgBox and frmMsgBox1: 0 OK, 4 Yes/No, 3 Yes/No/Cancel.
''' </summary>
Public Enum MessageStyle
    MsgInformation = 0
    MsgQuestionYesNoCancel = 3
    MsgQuestionSaveAs = 4
End Enum

''' <summary>
''' Default button of frmMsgBox and frmMsgBox1: first, second or third.
''' </summary>
Public Enum MessageDefaultCommand
    vbMsgDefaultButton1 = 0
    vbMsgDefaultButton2 = 256
    vbMsgDefaultButton3 = 512
End Enum
