Imports System.Data.SqlClient

''' <summary>
''' Each test points one of the K3, X3 or G3 connections at a database named by NewDatabaseName on
''' the test SQL server. It reuses the main user and password, then checks that the execute, scalar
''' and dataset helpers reach that database.
''' </summary>
Public Class SecondDatabaseTests
    ''' <summary>
    ''' Sets the K3 server, database and credentials before SQLOpenConnK3, whose success the other
    ''' K3 calls depend on.
    ''' </summary>
    Private Shared Function WithK3(ByVal app As clsMyApp) As clsMyApp
        app.glbDatabaseServerK3 = SqlServerAddress() : app.glbDatabaseNameK3 = NewDatabaseName()
        app.glbDatabaseUserK3 = app.glbDatabaseUser : app.glbDatabasePasswordK3 = app.glbDatabasePassword
        Assert.True(app.SQLOpenConnK3())
        Return app
    End Function

    <Fact>
    Public Sub K3DatabaseReadsAndWrites()
        Dim app As clsMyApp = WithK3(NewDbApp())
        app.SQLExecuteSQLK3("Insert into SNUOC(MA_NUOC, TEN_NUOC) Values(N'VN', N'Việt Nam')")
        Assert.Equal("Việt Nam", app.SQLExecuteScalarK3("Select TEN_NUOC From SNUOC"))
        Assert.Equal("", app.Get_TenNuoc("VN"))
        Dim ds As DataSet = app.SQLOpenDataSetK3("Select * From SNUOC", "SNUOC")
        ds.Tables(0).Rows.Add("JP", "Nhật Bản")
        ' Only the added JP row is pending, so the update reports 1 affected row.
        Assert.Equal(1, app.SQLUpdateDatasetK3("Select * From SNUOC", "SNUOC", ds))
        Dim more As New DataSet
        ' VN plus JP gives 2 rows in the table added to the given DataSet and returned.
        Assert.Equal(2, app.SQLAddDataTableToDSK3(more, "Select * From SNUOC", "SNUOC").Rows.Count)
        ' The added table is the DataSet's first one and is also reachable by the name passed in.
        Assert.Same(more.Tables("SNUOC"), more.Tables(0))
    End Sub

    <Fact>
    Public Sub K3SyncTransactionIsRolledBackOnAFailingRow()
        Dim app As clsMyApp = WithK3(NewDbApp())
        app.SQLExecuteSQLK3("Insert into SNUOC(MA_NUOC, TEN_NUOC) Values(N'VN', N'Việt Nam')")
        ' Where 0=1 yields an empty table with the SNUOC schema, so every row added to it is an
        ' insert.
        Dim ds As DataSet = app.SQLOpenDataSetK3("Select * From SNUOC Where 0=1", "SNUOC")
        ds.Tables(0).Rows.Add("JP", "Nhật Bản")
        ' Duplicates the VN key already stored, so this row fails.
        ds.Tables(0).Rows.Add("VN", "Trùng khóa")
        ' The transaction is started on the K3 command, so the failure goes to the log as a sync
        ' error and no dialog opens.
        app.glbCommandK3.Transaction = CType(app.glbConnK3, SqlConnection).BeginTransaction()
        Dim inSync As Boolean = True
        ' A failing update returns -1 and clears inSync, which must be passed ByRef.
        Assert.Equal(-1, app.SQLUpdateDatasetK3("Select * From SNUOC Where 0=1", "SNUOC", ds, inSync))
        Assert.False(inSync)
        Assert.Contains("Lỗi đồng bộ", LogText())
        ' The count stays at 1: JP was not kept alongside VN.
        Assert.Equal(1, CInt(app.SQLExecuteScalarK3("Select Count(*) From SNUOC")))

        ' Outside a transaction the error is shown, with the table name when asked for.
        Dim shown = Dialogs.ReadThenClick(Of frmErrHandle)("cmdDong")
        Assert.Equal(-1, app.SQLUpdateDatasetK3("Select * From SNUOC Where 0=1", "SNUOC", ds, False, True))
        Dialogs.Done()
        Assert.StartsWith("Bảng dữ liệu: SNUOC", shown.Value)
    End Sub

    <Fact>
    Public Sub X3DatabaseReadsAndWrites()
        Dim app As clsMyApp = NewDbApp()
        app.glbDatabaseServerX3 = SqlServerAddress() : app.glbDatabaseNameX3 = NewDatabaseName()
        app.glbDatabaseUserX3 = app.glbDatabaseUser : app.glbDatabasePasswordX3 = app.glbDatabasePassword
        Assert.True(app.SQLOpenConnX3())
        app.SQLExecuteSQLX3("Insert into SDVT(Ma_DVT, Ten_DVT) Values(N'KG', N'Ki-lô-gam')")
        Assert.Equal("Ki-lô-gam", app.SQLExecuteScalarX3("Select Ten_DVT From SDVT"))
        Assert.Equal(1, app.SQLOpenDataSetX3("Select * From SDVT", "SDVT").Tables("SDVT").Rows.Count)
    End Sub

    <Fact>
    Public Sub G3TextInTcvnComesBackAsUnicode()
        Dim app As clsMyApp = NewDbApp()
        app.glbDatabaseServerG3 = SqlServerAddress() : app.glbDatabaseNameG3 = NewDatabaseName()
        app.glbDatabaseUserG3 = app.glbDatabaseUser : app.glbDatabasePasswordG3 = app.glbDatabasePassword
        Assert.True(app.SQLOpenConnG3())
        ' The text is stored in TCVN form, with its CR LF, through the G3 connection.
        app.SQLExecuteSQLG3("Insert into SDVT(Ma_DVT, Ten_DVT) Values(N'KG', N'" & app.FontUnicode2TCVN("Ki-lô-gam" & vbCrLf & "khối") & "')")
        ' The G3 scalar for Count(*) is compared as a Long.
        Assert.Equal(1L, app.SQLExecuteScalarG3("Select Count(*) From SDVT"))
        ' SQLOpenDataSetG3 returns the stored TCVN text unchanged.
        Assert.Equal(app.FontUnicode2TCVN("Ki-lô-gam" & vbCrLf & "khối"), app.SQLOpenDataSetG3("Select * From SDVT", "SDVT").Tables(0).Rows(0)("Ten_DVT"))
        Dim ds As New DataSet
        ' SQLAddDataTableToDSG3 converts to Unicode and drops the CR LF: "Ki-lô-gam" & vbCrLf &
        ' "khối" comes back as "Ki-lô-gamkhối".
        Assert.Equal("Ki-lô-gamkhối", app.SQLAddDataTableToDSG3(ds, "Select * From SDVT", "SDVT").Rows(0)("Ten_DVT"))
        ' Only the one table is added to the DataSet.
        Assert.Equal(1, ds.Tables.Count)
    End Sub
End Class
