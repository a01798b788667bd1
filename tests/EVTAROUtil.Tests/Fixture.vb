<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Helpers shared by the tests: a clsMyApp whose config file in the startup folder is new.
''' </summary>
Public Module Fixture
    Public ReadOnly StartupFolder As String = Application.StartupPath

    Public Function NewApp() As clsMyApp
        Dim app As New clsMyApp
        File.Delete(Path.Combine(StartupFolder, app.CONFIG_FILE))
        app.CreateEUCSConfig()
        Return app
    End Function

    Public Function LogText() As String
        Dim f As String = Path.Combine(StartupFolder, "EcusErr.log")
        If File.Exists(f) Then Return File.ReadAllText(f)
        Return ""
    End Function
End Module
