Public Class ProcessTests
    <Fact>
    Public Sub CallProcessStartsTheProgram()
        Dim app As New clsMyApp
        Dim script As String = Path.Combine(StartupFolder, "evtchay.sh")
        File.Delete(script & ".ran")
        File.WriteAllText(script, "#!/bin/sh" & vbLf & "touch ""$0.ran""" & vbLf)
        Process.Start(New ProcessStartInfo("chmod", "+x " & script) With {.UseShellExecute = False}).WaitForExit()
        app.CallProcess(script)
        Dim waited As Integer = 0
        While Not File.Exists(script & ".ran") AndAlso waited < 50
            Threading.Thread.Sleep(100) : waited += 1
        End While
        Assert.True(File.Exists(script & ".ran"))
    End Sub

    <Fact>
    Public Sub RunningProcessIsFoundByNameAndKilled()
        Dim app As New clsMyApp
        Dim exe As String = Path.Combine(StartupFolder, "evtcho")
        File.Copy("/bin/sleep", exe, True)
        Assert.False(app.IsCheckProcess("evtcho"))
        Dim p As Process = Process.Start(New ProcessStartInfo(exe, "30") With {.UseShellExecute = False})
        Assert.True(app.IsCheckProcess("evtcho"))
        app.KillProcess("evtcho")
        Assert.True(p.WaitForExit(5000))
        Assert.False(app.IsCheckProcess("evtcho"))
    End Sub
End Class
