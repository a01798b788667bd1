Imports System.IO

''' <summary>
''' Appends error entries to the log file in the startup folder, the file frmSendError sends.
''' </summary>
Public Class ErrorLog
    Public Shared Sub WriteToErrorLog(ByVal msg As String, ByVal stack As String, ByVal title As String)
        Dim entry As String = "==== " & Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & title & vbCrLf & _
            msg & vbCrLf & stack & vbCrLf
        File.AppendAllText(Path.Combine(Application.StartupPath, frmSendError.LogFile), entry, System.Text.Encoding.UTF8)
    End Sub
End Class
