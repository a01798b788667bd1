Imports Microsoft.Win32

Public Class ConfigTests
    <Fact>
    Public Sub LoadAppReadsLoginDecodesPasswordAndFallsBack()
        Dim app As clsMyApp = NewApp()
        app.writeNodeFileConfig(app.CONFIG_NODE_Login & "DBServerName", "127.0.0.1,1433")
        ' The password is stored encoded, and LoadApp must decode it into glbDatabasePassword.
        app.writeNodeFileConfig(app.CONFIG_NODE_Login & "txtDatabasePassword", app.MaHoa("Mat-khau 1!", app.Key_MaHoa))
        app.writeNodeFileConfig(app.CONFIG_NODE_UserInfo & "Key_MADNCurr", "0101234567")
        app.writeNodeFileConfig(app.CONFIG_NODE_UserInfo & "Key_TenDN", "Công ty A")

        ' A second instance reads back what the first one wrote, so the test goes through the
        ' config file and not through fields held in memory.
        Dim loaded As New clsMyApp
        loaded.LoadApp()
        Assert.Equal("127.0.0.1,1433", loaded.glbDatabaseServer)
        Assert.Equal("Mat-khau 1!", loaded.glbDatabasePassword)
        ' None of these three values was written above, so the expected ones are the fallbacks
        ' LoadApp uses when a setting is missing.
        Assert.Equal("KBH", loaded.glbDatabaseName)
        Assert.Equal("sa", loaded.glbDatabaseUser)
        Assert.Equal("Root", loaded.glbUser)
        Assert.Equal("0101234567", loaded.Key_MaDN)
        Assert.Equal("Công ty A", loaded.Key_TenDNCurr)
        ' Key_MaDN and Key_MaDN_TRINH_KY both take the code written under Key_MADNCurr.
        Assert.Equal("0101234567", loaded.Key_MaDN_TRINH_KY)
        Assert.False(loaded.isAccess)
        ' Blank settings are written back so the next run finds them.
        Assert.Equal("0", loaded.readNodeFileConfig(loaded.CONFIG_NODE_KETXUAT & "Office2003"))
    End Sub

    <Fact>
    Public Sub LoadAppWithoutConfigFileCreatesOneAndTakesDefaults()
        Dim app As New clsMyApp
        ' Deleting the file forces LoadApp to create it and fall back to defaults; the server then
        ' defaults to this machine's name.
        File.Delete(Path.Combine(StartupFolder, app.CONFIG_FILE))
        app.LoadApp()
        Assert.True(File.Exists(Path.Combine(StartupFolder, app.CONFIG_FILE)))
        Assert.Equal(app.glbComputerName, app.glbDatabaseServer)
        Assert.Equal("KBH.mdb", app.glbDatabaseFile)
        Assert.Equal("1", app.glbTuDongLayIP)
    End Sub

    <Fact>
    Public Sub SaveThongTinDNWritesCompanyNodes()
        Dim app As clsMyApp = NewApp()
        app.Key_MaDN = "0309999999" : app.Key_TenDN = "Công ty B" : app.Key_EMail = "b@example.com"
        app.SaveThongTinDN()
        Assert.Equal("0309999999", app.readNodeFileConfig(app.CONFIG_NODE_UserInfo & "Key_MADN"))
        Assert.Equal("Công ty B", app.readNodeFileConfig(app.CONFIG_NODE_UserInfo & "Key_TenDN"))
        Assert.Equal("b@example.com", app.readNodeFileConfig(app.CONFIG_NODE_UserInfo & "EMail"))
        ' A node under a parent that does not exist yet gets the parent too.
        app.writeNodeFileConfig("Root/Moi/GiaTri", "x")
        Assert.Equal("x", app.readNodeFileConfig("Root/Moi/GiaTri"))
        ' A missing leaf under an existing parent gives Nothing, not an empty string.
        Assert.Null(app.readNodeFileConfig("Root/Moi/Thieu"))
    End Sub

    <Fact>
    Public Sub RegistryInConfigFileIgnoresCase()
        Dim app As clsMyApp = NewApp()
        Assert.True(app.RegWriteRegistry(RegistryHive.CurrentUser, "SendError", "NguoiLienHe", "An"))
        ' The second write replaces the first value.
        app.RegWriteRegistry(RegistryHive.CurrentUser, "SendError", "NguoiLienHe", "Bình")
        ' The read uses another hive and different letter case and still finds the value, so for
        ' this store neither the hive nor the case of the names matters.
        Assert.Equal("Bình", app.RegReadRegistry(RegistryHive.LocalMachine, "sendERROR", "nguoilienhe"))
        ' An absent value name reads as an empty string.
        Assert.Equal("", app.RegReadRegistry(RegistryHive.CurrentUser, "SendError", "Khac"))
    End Sub

    <Fact>
    Public Sub WindowsRegistryWritesAndReads()
        Dim app As New clsMyApp
        app.SaveSetHLM("UtilTests", "Chung", "Ten", 42)
        Assert.Equal("42", app.GetSetHLM("UtilTests", "Chung", "Ten"))
        Assert.Equal("mac dinh", app.GetSetHLM("UtilTests", "Chung", "Thieu", "mac dinh"))
        ' Both readers find the value under Software\EVTARO\UtilTests\Chung, which is where
        ' SaveSetHLM stored it, and the integer 42 comes back as the text "42".
        Assert.Equal("42", app.RegReadRegistryK3(RegistryHive.LocalMachine, "Software\EVTARO\UtilTests\Chung", "Ten"))
        Assert.Equal("42", app.RegReadRegistryX3(RegistryHive.LocalMachine, "Software\EVTARO\UtilTests\Chung", "Ten"))
        Assert.True(app.RegWriteRegistryWin(RegistryHive.CurrentUser, "Software\EVTARO\UtilTests", "Nhi", New Byte() {1, 171}))
        ' The bytes 1 and 171 come back as two-digit uppercase hex, each followed by a space.
        Assert.Equal("01 AB ", app.RegReadRegistry_Binary(RegistryHive.CurrentUser, "Software\EVTARO\UtilTests", "Nhi"))
        Assert.Equal("", app.RegReadRegistry_Binary(RegistryHive.CurrentUser, "Software\EVTARO\Thieu", "Nhi"))

        ' This changes the current user's real decimal separator, and the last write leaves it set
        ' to a dot.
        app.RegWriteRegistryWin(RegistryHive.CurrentUser, "Control Panel\International", "sDecimal", ",")
        Assert.False(app.checkDecimalNumber())
        app.RegWriteRegistryWin(RegistryHive.CurrentUser, "Control Panel\International", "sDecimal", ".")
        Assert.True(app.checkDecimalNumber())
    End Sub
End Class
