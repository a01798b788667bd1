''' <summary>
''' Tests clsMyApp's process helpers on a Unix host: CallProcess must run a shell script, and
''' IsCheckProcess and KillProcess must find and end a process by name. WaitUntil covers the delay
''' before a started process is visible or has run.
''' </summary>
Public Class ProcessTests
    ''' <summary>Polls for up to 5 s: a started process takes a moment to appear or to run.</summary>
    Private Shared Function WaitUntil(ByVal condition As Func(Of Boolean)) As Boolean
        For i As Integer = 1 To 50
            If condition() Then Return True
            Threading.Thread.Sleep(100)
        Next
        ' One last check after the final sleep, so the whole 5 s is covered.
        Return condition()
    End Function

    <Fact>
    Public Sub CallProcessStartsTheProgram()
        Dim app As New clsMyApp
        Dim script As String = Path.Combine(StartupFolder, "evtchay.sh")
        ' Removes a marker left by an earlier run, which would otherwise pass the assertion at
        ' once.
        File.Delete(script & ".ran")
        File.WriteAllText(script, "#!/bin/sh" & vbLf & "touch ""$0.ran""" & vbLf)
        Process.Start(New ProcessStartInfo("chmod", "+x " & script) With {.UseShellExecute = False}).WaitForExit()
        app.CallProcess(script)
        Assert.True(WaitUntil(Function() File.Exists(script & ".ran")))
    End Sub

    <Fact>
    Public Sub RunningProcessIsFoundByNameAndKilled()
        Dim app As New clsMyApp
        Dim exe As String = Path.Combine(StartupFolder, "evtcho")
        ' A copy of sleep under its own name keeps other running sleep processes from matching the
        ' name lookup.
        File.Copy("/bin/sleep", exe, True)
        Assert.False(app.IsCheckProcess("evtcho"))
        Dim p As Process = Process.Start(New ProcessStartInfo(exe, "30") With {.UseShellExecute = False})
        Assert.True(WaitUntil(Function() app.IsCheckProcess("evtcho")))
        app.KillProcess("evtcho")
        Assert.True(p.WaitForExit(5000))
        Assert.False(app.IsCheckProcess("evtcho"))
    End Sub
End Class
