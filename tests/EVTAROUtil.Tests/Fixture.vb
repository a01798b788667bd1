<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Helpers shared by the tests: a clsMyApp whose config file in the startup folder is new, and one
''' connected to the SQL Server stand-in that run-tests.sh starts.
''' </summary>
Public Module Fixture
    Public ReadOnly StartupFolder As String = Application.StartupPath

    Public Function NewApp() As clsMyApp
        Dim app As New clsMyApp
        File.Delete(Path.Combine(StartupFolder, app.CONFIG_FILE))
        app.CreateEUCSConfig()
        Return app
    End Function

    ''' <summary>
    ''' Connected as a calling program does: the config file's Login node points at the stand-in
    ''' and a new database, then LoadApp and SQLOpenConn.
    ''' </summary>
    Public Function NewDbApp() As clsMyApp
        Dim app As clsMyApp = NewApp()
        app.writeNodeFileConfig(app.CONFIG_NODE_Login & "DBServerName", SqlServerAddress())
        app.writeNodeFileConfig(app.CONFIG_NODE_Login & "DataBaseName", NewDatabaseName())
        app.writeNodeFileConfig(app.CONFIG_NODE_Login & "UserID", Environment.GetEnvironmentVariable("EVT_SQL_USER"))
        app.writeNodeFileConfig(app.CONFIG_NODE_Login & "txtDatabasePassword", app.MaHoa(Environment.GetEnvironmentVariable("EVT_SQL_PASSWORD"), app.Key_MaHoa))
        Dim loaded As New clsMyApp
        loaded.LoadApp()
        Assert.True(loaded.SQLOpenConn())
        Return loaded
    End Function

    Public Function SqlServerAddress() As String
        Return "127.0.0.1," & Environment.GetEnvironmentVariable("EVT_SQL_PORT")
    End Function

    Public Function NewDatabaseName() As String
        Return "T" & Guid.NewGuid().ToString("N").Substring(0, 10)
    End Function

    Public Function LogText() As String
        Dim f As String = Path.Combine(StartupFolder, "EcusErr.log")
        If File.Exists(f) Then Return File.ReadAllText(f)
        Return ""
    End Function
End Module
