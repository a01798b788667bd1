Imports System.Data.SqlClient

''' <summary>
''' Exercises the database helpers of clsMyApp against a new, empty database per test, obtained
''' through NewDbApp. The tests cover reads into DataSets, tables, rows and scalars; writes with and
''' without transactions; dataset updates; a stored procedure with an OUTPUT parameter; audit
''' logging; system parameters; and catalogue lookups. Results are checked by reading them back
''' through the same helpers. Where a call is expected to fail and show an error dialog, the
''' matching Dialogs step is queued before the call, because the call blocks until the dialog is
''' answered. Dialogs.Done after the call fails the test if that dialog never appeared.
''' </summary>
Public Class DatabaseTests
    <Fact>
    Public Sub WrongPasswordGivesFalseAndTheErrorDialog()
        ' Each test gets its own database, so every table starts empty and identity values start
        ' from the beginning.
        Dim app As clsMyApp = NewDbApp()
        ' The password loaded from the config is replaced after loading, so the next open uses the
        ' wrong one and the server refuses the login.
        app.glbDatabasePassword = "sai"
        ' The step is queued first because SQLOpenConn does not return until the error dialog is
        ' closed; the captured label text is read after Done.
        Dim shown = Dialogs.ReadThenClick(Of frmErrHandle)("cmdDong")
        Assert.False(app.SQLOpenConn())
        Dialogs.Done()
        Assert.Contains("Login failed for user 'sa'", shown.Value)
        ' A refused login leaves the connected flag False.
        Assert.False(app.glbIsConnnected)
    End Sub

    <Fact>
    Public Sub OptimiseRunsTheReindexProcedureAndAccessModeIsRefused()
        Dim app As clsMyApp = NewDbApp()
        ' ToiUuCSDL ends with an information box; its label is captured before OK is pressed.
        Dim said = Dialogs.ReadThenClick(Of frmMsgBox)("cmdOK")
        app.ToiUuCSDL()
        Dialogs.Done()
        Assert.Equal("Đã thực hiện xong", said.Value)
        ' While isAccess is False, checkRunAccess returns False and shows nothing; once it is
        ' True, a message box must be answered and the call returns True.
        Assert.False(app.checkRunAccess())
        app.isAccess = True
        Dialogs.Click(Of frmMsgBox)("cmdOK")
        Assert.True(app.checkRunAccess())
        Dialogs.Done()
    End Sub

    <Fact>
    Public Sub ReadsComeBackAsDataSetsTablesRowsAndScalars()
        Dim app As clsMyApp = NewDbApp()
        ' CheckTable is False on the empty table and True after the two inserts, so it reports
        ' whether the table has rows.
        Assert.False(app.CheckTable("SDVT"))
        app.SQLExecuteSQL("Insert into SDVT(Ma_DVT, Ten_DVT) Values(N'KG', N'Ki-lô-gam')")
        app.SQLExecuteSQL("Insert into SDVT(Ma_DVT, Ten_DVT) Values(N'M', N'Mét')")
        Assert.True(app.CheckTable("SDVT"))
        ' No identity value on this session yet: @@IDENTITY is NULL, which the library turns into 0.
        Dialogs.Click(Of frmErrHandle)("cmdDong")
        Assert.Equal(0L, app.SQLGetLastID("SDVT"))
        Dialogs.Done()
        ' The plain and _Timeout variants are expected to return the same two rows.
        Assert.Equal(2, app.SQLOpenDataSet("Select * From SDVT", "SDVT").Tables("SDVT").Rows.Count)
        Assert.Equal(2, app.SQLOpenDataSet_Timeout("Select * From SDVT", "SDVT").Tables("SDVT").Rows.Count)
        ' Two queries fill two named tables of one DataSet: A holds only KG, and B holds both
        ' rows.
        Dim two As DataSet = app.SQLOpenDataSet2Table("Select * From SDVT Where Ma_DVT='KG'", "A", "Select * From SDVT", "B")
        Assert.Equal(1, two.Tables("A").Rows.Count)
        Assert.Equal(2, two.Tables("B").Rows.Count)
        ' Sorting the codes in descending order puts 'M' before 'KG', so the first row is "Mét".
        Assert.Equal("Mét", app.SQLOpenDataTable("Select Ten_DVT From SDVT Order By Ma_DVT DESC", "SDVT").Rows(0)(0))
        ' The code is searched as lower-case 'kg' and still finds the KG row, so the match is
        ' case-insensitive on this server.
        Assert.Equal("Ki-lô-gam", app.SQLOpenDataRow("Select * From SDVT Where Ma_DVT='kg'", "SDVT")("Ten_DVT"))
        ' No matching row gives Nothing, not an empty row.
        Assert.Null(app.SQLOpenDataRow("Select * From SDVT Where Ma_DVT='X'", "SDVT"))
        Dim ds As New DataSet
        ' The table is added to the DataSet passed in, and the same table is returned.
        Assert.Equal(2, app.SQLAddDataTableToDS(ds, "Select * From SDVT", "SDVT").Rows.Count)
        Assert.Equal(2, CInt(app.SQLExecuteScalar("Select Count(*) From SDVT")))
        Assert.Equal("Mét", app.SQLExecuteScalarTransaction("Select Ten_DVT From SDVT Where Ma_DVT='M'"))

        ' Two log rows get identities 1 and 2. The SDVT insert that follows must not change the
        ' answer for SYSACTIONLOG.
        app.SQLExecuteSQL("Insert into SYSACTIONLOG(ActionCode) Values(N'A')")
        app.SQLExecuteSQL("Insert into SYSACTIONLOG(ActionCode) Values(N'B')")
        app.SQLExecuteSQL("Insert into SDVT(Ma_DVT, Ten_DVT) Values(N'T', N'Tấn')")
        ' Both overloads, with and without the key column name, give the second log row's ID.
        Assert.Equal(2L, app.SQLGetLastID("SYSACTIONLOG"))
        Assert.Equal(2L, app.SQLGetLastID("SYSACTIONLOG", "ID"))
        ' An empty table with a named key column gives 0 and shows no dialog.
        Assert.Equal(0L, app.SQLGetLastID("SYSAPPMENU", "MenuID"))
    End Sub

    <Fact>
    Public Sub FailingQueryShowsTheErrorAndGivesNothing()
        Dim app As clsMyApp = NewDbApp()
        Dim shown = Dialogs.ReadThenClick(Of frmErrHandle)("cmdDong")
        ' A query on a table that does not exist returns Nothing. The dialog shows the server's
        ' message, which names the table.
        Assert.Null(app.SQLOpenDataSet("Select * From KhongCo", "X"))
        Dialogs.Done()
        Assert.Contains("KhongCo", shown.Value)
        Dialogs.Click(Of frmErrHandle)("cmdDong")
        ' An unknown column in a scalar query also gives Nothing. The SQL text itself is written
        ' to the error log.
        Assert.Null(app.SQLExecuteScalar("Select Khong From SDVT"))
        Dialogs.Done()
        Assert.Contains("Select Khong From SDVT", LogText())
    End Sub

    <Fact>
    Public Sub WritesRunAndTransactionsCommitOrRollBack()
        Dim app As clsMyApp = NewDbApp()
        app.SQLExecuteSQL("Insert into SNUOC(MA_NUOC, TEN_NUOC) Values(N'VN', N'Việt Nam')")
        app.SQLExecuteSQL_Timeout("Insert into SNUOC(MA_NUOC, TEN_NUOC) Values(N'JP', N'Nhật Bản')")
        app.SQLExecuteSQLTransaction("Update SNUOC Set TEN_NUOC = N'Nhật' Where MA_NUOC = 'JP'")
        ' The transactional update is committed, so a fresh lookup already sees the shortened
        ' name.
        Assert.Equal("Nhật", app.Get_TenNuoc("JP"))
        ' The returned value is the count of affected rows. The update changes nothing, but it
        ' still touches both countries, which gives 2.
        Assert.Equal(2, app.SQLExecuteSQLNonQuery("Update SNUOC Set TEN_NUOC = TEN_NUOC"))

        ' The transaction is begun on the shared connection and passed in, so the delete joins it
        ' and Rollback undoes it.
        Dim t As SqlTransaction = CType(app.glbConn, SqlConnection).BeginTransaction()
        Assert.Equal(1, app.SQLExecuteSQLNonQuery("Delete From SNUOC Where MA_NUOC = 'VN'", t))
        t.Rollback()
        Assert.Equal("Việt Nam", app.Get_TenNuoc("VN"))
        ' The same delete is made again, this time committed. A missing country then reads as an
        ' empty string, not Nothing.
        t = CType(app.glbConn, SqlConnection).BeginTransaction()
        Assert.Equal(1, app.SQLExecuteSQLNonQuery("Delete From SNUOC Where MA_NUOC = 'VN'", t))
        t.Commit()
        Assert.Equal("", app.Get_TenNuoc("VN"))
    End Sub

    <Fact>
    Public Sub ExecuteWithTransactionReturnsEachKind()
        Dim app As clsMyApp = NewDbApp()
        ' Each call below gets its own command and adapter, but all of them share the app's open
        ' connection.
        Dim conn As SqlConnection = CType(app.glbConn, SqlConnection)
        ' The kind picks the result: the affected-row count for ExecuteNonQuery, the first value
        ' for ExecuteScalar, and a DataSet or DataTable for the two Return kinds.
        Assert.Equal(1, app.SQLExecuteWithTransaction("Insert into SCUAKHAU(Ma_CK, Ten_CK) Values(N'C1', N'Cửa khẩu 1')", clsMyApp.TypeExecuteSQL.ExecuteNonQuery, conn.CreateCommand(), New SqlDataAdapter, conn))
        Assert.Equal("Cửa khẩu 1", app.SQLExecuteWithTransaction("Select Ten_CK From SCUAKHAU", clsMyApp.TypeExecuteSQL.ExecuteScalar, conn.CreateCommand(), New SqlDataAdapter, conn))
        Dim ds As DataSet = app.SQLExecuteWithTransaction("Select * From SCUAKHAU", clsMyApp.TypeExecuteSQL.ExecuteReturnDataset, conn.CreateCommand(), New SqlDataAdapter, conn)
        Assert.Equal("C1", ds.Tables(0).Rows(0)("Ma_CK"))
        Dim dt As DataTable = app.SQLExecuteWithTransaction("Select * From SCUAKHAU", clsMyApp.TypeExecuteSQL.ExecuteReturnDatatable, conn.CreateCommand(), New SqlDataAdapter, conn)
        Assert.Equal(1, dt.Rows.Count)
        ' Failures are logged without a dialog: -1 for the command kinds, Nothing for tables.
        Assert.Equal(-1, app.SQLExecuteWithTransaction("Select Khong From SCUAKHAU", clsMyApp.TypeExecuteSQL.ExecuteScalar, conn.CreateCommand(), New SqlDataAdapter, conn))
        Assert.Null(app.SQLExecuteWithTransaction("Select Khong From SCUAKHAU", clsMyApp.TypeExecuteSQL.ExecuteReturnDatatable, conn.CreateCommand(), New SqlDataAdapter, conn))
        ' With no command object, the call gives Nothing and no dialog is queued or shown.
        Assert.Null(app.SQLExecuteWithTransaction("Select 1", clsMyApp.TypeExecuteSQL.ExecuteScalar, Nothing, New SqlDataAdapter, conn))
        Assert.Contains("Select Khong From SCUAKHAU", LogText())
    End Sub

    <Fact>
    Public Sub UpdateDatasetInsertsUpdatesAndDeletes()
        Dim app As clsMyApp = NewDbApp()
        Dim sql As String = "Select * From SHAIQUAN"
        ' The DataSet comes from the same SELECT that SQLUpdateDataset is given, so Rows.Add fills
        ' the columns in table order: Ma_HQ, then Ten_HQ.
        Dim ds As DataSet = app.SQLOpenDataSet(sql, "SHAIQUAN")
        ds.Tables(0).Rows.Add("C34B", "Chi cục Đà Nẵng")
        ds.Tables(0).Rows.Add("C01A", "Chi cục Hà Nội")
        ' The return value counts the rows written: the two inserts give 2.
        Assert.Equal(2, app.SQLUpdateDataset(sql, "SHAIQUAN", ds))
        ds = app.SQLOpenDataSet(sql, "SHAIQUAN")
        ds.Tables(0).Select("Ma_HQ = 'C34B'")(0)("Ten_HQ") = "Chi cục Hải quan Đà Nẵng"
        ds.Tables(0).Select("Ma_HQ = 'C01A'")(0).Delete()
        ' One modified row and one deleted row also give 2. The lookups after it show that both
        ' changes reached the table.
        Assert.Equal(2, app.SQLUpdateDataset(sql, "SHAIQUAN", ds))
        Assert.Equal("Chi cục Hải quan Đà Nẵng", app.Get_TenCCHQ("C34B"))
        Assert.Equal("", app.Get_TenCCHQ("C01A"))

        ' Without a key column the builder cannot make the UPDATE: the error is shown and -1 returned.
        ds = app.SQLOpenDataSet("Select Ten_HQ From SHAIQUAN", "SHAIQUAN")
        ds.Tables(0).Rows(0)(0) = "Khác"
        Dialogs.Click(Of frmErrHandle)("cmdDong")
        Assert.Equal(-1, app.SQLUpdateDataset("Select Ten_HQ From SHAIQUAN", "SHAIQUAN", ds))
        Dialogs.Done()
        ' The failed update leaves the stored name unchanged.
        Assert.Equal("Chi cục Hải quan Đà Nẵng", app.Get_TenCCHQ("C34B"))
    End Sub

    <Fact>
    Public Sub LiquidationProcedureReturnsItsErrorString()
        Dim app As clsMyApp = NewDbApp()
        ' The procedure is created in the test database with the three numeric inputs and the
        ' NVARCHAR OUTPUT that GoiSPThanhKhoan binds. It records the ID under code TK and builds
        ' its message from the ID and the page size.
        app.SQLExecuteSQL("CREATE PROCEDURE spThanhKhoanThu @HDGCID DECIMAL(18,0), @NumberRowPage DECIMAL(18,0), @orderByLen DECIMAL(18,0), @ERRORSTRING NVARCHAR(250) OUTPUT AS BEGIN " &
                          "INSERT INTO SYSPARA(Code, ECUSNumber) VALUES (N'TK', @HDGCID) " &
                          "SET @ERRORSTRING = N'Hợp đồng ' + CAST(@HDGCID AS NVARCHAR(20)) + N' trang ' + CAST(@NumberRowPage AS NVARCHAR(20)) END")
        ' With 7 and 50, the OUTPUT text built by the procedure is what GoiSPThanhKhoan returns.
        Assert.Equal("Hợp đồng 7 trang 50", app.GoiSPThanhKhoan("spThanhKhoanThu", 7, 50))
        Assert.Equal(7.0, app.GetSYSPARA_Number("TK"))

        Dialogs.Click(Of frmErrHandle)("cmdDong")
        ' A procedure that does not exist shows the error dialog, and the method's own name is
        ' returned in place of a message.
        Assert.Equal("GoiSPThanhKhoan", app.GoiSPThanhKhoan("spKhongCo", 7))
        Dialogs.Done()
        ' Through the web service branch the OUTPUT parameter is read without running anything.
        app.IsWSConnection = True
        Assert.Null(app.GoiSPThanhKhoan("spThanhKhoanThu", 8))
        ' The stored number is still 7, not 8, so the procedure did not run on that call.
        Assert.Equal(7.0, app.GetSYSPARA_Number("TK"))
    End Sub

    <Fact>
    Public Sub LogUserWritesAnAuditRow()
        Dim app As clsMyApp = NewDbApp()
        ' The description contains apostrophes and must be stored unchanged. The action constant
        ' is stored as the code XOA_PHU_KIEN.
        app.LogUser(app.ActionCode_XOA_PK, "Bình", "Xóa phụ kiện 'số 1'", "S1", "ghi chú")
        Dim row As DataRow = app.SQLOpenDataRow("Select * From SYSACTIONLOG", "L")
        Assert.Equal("XOA_PHU_KIEN", row("ActionCode"))
        Assert.Equal("Bình", row("Username"))
        Assert.Equal("Xóa phụ kiện 'số 1'", row("Description"))
        Assert.Equal("S1", row("SessionID"))
        ' ActionTime is set when the row is written; five minutes allows for a slow test run.
        Assert.True((Now - CDate(row("ActionTime"))).TotalMinutes < 5)
    End Sub

    <Fact>
    Public Sub SystemParametersAreStoredAndRead()
        Dim app As clsMyApp = NewDbApp()
        ' A code that is not stored reads as an empty string or 0, with no dialog.
        Assert.Equal("", app.GetSYSPARA_String("TEN"))
        Assert.Equal(0.0, app.GetSYSPARA_Number("SO"))
        app.SetSYSPARA_String("TEN", "Công ty A")
        ' A second Set for the same code overwrites the first, so two codes leave two rows, not
        ' three.
        app.SetSYSPARA_String("TEN", "Công ty B")
        ' The number is passed as text and read back as the Double 2.5.
        app.SetSYSPARA_Number("SO", "2.5")
        Assert.Equal("Công ty B", app.GetSYSPARA_String("TEN"))
        Assert.Equal(2.5, app.GetSYSPARA_Number("SO"))
        Assert.Equal(2, CInt(app.SQLExecuteScalar("Select Count(*) From SYSPARA")))
    End Sub

    <Fact>
    Public Sub CataloguesGiveNamesAndCodes()
        Dim app As clsMyApp = NewDbApp()
        app.SQLExecuteSQL("Insert into SCUCHQ(Ma_CUC, Ten_CUC) Values(N'34', N'Đà Nẵng')")
        app.SQLExecuteSQL("Insert into SHAIQUAN(Ma_HQ, Ten_HQ) Values(N'C34B', N'Chi cục cửa khẩu cảng')")
        app.SQLExecuteSQL("Insert into SDVT(Ma_DVT, Ten_DVT) Values(N'KGM', N'Ki-lô-gam')")
        app.SQLExecuteSQL("Insert into SNUOC(MA_NUOC, TEN_NUOC) Values(N'VN', N'Việt Nam')")
        app.SQLExecuteSQL("Insert into SCUAKHAU(Ma_CK, Ten_CK) Values(N'VNDAD', N'Cảng Đà Nẵng')")
        app.SQLExecuteSQL("Insert into DTOKHAIMD(MA_HQ, SOTK) Values(N'C34B', N'100')")
        ' The office code C34B leads to department 34, and its name comes back with the "Cục Hải
        ' Quan" prefix. The shorter code C34 gives an empty string.
        Assert.Equal("Cục Hải Quan Đà Nẵng", app.Get_TenCucHQ("C34B"))
        Assert.Equal("", app.Get_TenCucHQ("C34"))
        ' Get_TenTinhHQ gives the same department's name without the prefix.
        Assert.Equal("Đà Nẵng", app.Get_TenTinhHQ("C34B"))
        Assert.Equal("Chi cục cửa khẩu cảng", app.Get_TenCCHQ("C34B"))
        Assert.Equal("KGM", app.Get_MaDVTByTen("Ki-lô-gam"))
        Assert.Equal("Ki-lô-gam", app.Get_TenDVT("KGM"))
        Assert.Equal("Việt Nam", app.Get_TenNuoc("VN"))
        Assert.Equal("VN", app.Get_MaNuocByTen("Việt Nam"))
        Assert.Equal("Cảng Đà Nẵng", app.Get_TenCK("VNDAD"))
        ' A code containing an apostrophe gives an empty string, and no dialog is expected for it.
        Assert.Equal("", app.Get_TenCK("O'Hare"))
        ' The only declaration, ID 1, belongs to office C34B, and its department code 34 is
        ' returned.
        Assert.Equal("34", app.getCucHQ(1))

        ' In this lookup table the old-code column holds a comma-separated list of codes.
        app.SQLExecuteSQL("CREATE TABLE SMAHQ_MOI (MA_MOI NVARCHAR(10), MA_CU NVARCHAR(100))")
        app.SQLExecuteSQL("Insert into SMAHQ_MOI(MA_MOI, MA_CU) Values(N'34CE', N'C34B,C34C')")
        app.SQLExecuteSQL("Insert into SMAHQ_MOI(MA_MOI, MA_CU) Values(NULL, N'C01A')")
        ' C34C is the second entry of the list, so it maps to that row's new code.
        Assert.Equal("34CE", app.GetNewCodeVNACCS5("C34C", "SMAHQ_MOI", "MA_CU", "MA_MOI"))
        ' C34 is only a prefix of an entry, not an entry, so the code comes back unchanged.
        Assert.Equal("C34", app.GetNewCodeVNACCS5("C34", "SMAHQ_MOI", "MA_CU", "MA_MOI"))
        ' The matching row has a NULL new code, so the old code is kept.
        Assert.Equal("C01A", app.GetNewCodeVNACCS5("C01A", "SMAHQ_MOI", "MA_CU", "MA_MOI"))
        Assert.Null(app.GetNewCodeVNACCS5(Nothing, "SMAHQ_MOI", "MA_CU", "MA_MOI"))
        ' A failing lookup shows its errors and gives the old code back.
        For i As Integer = 1 To 3
            Dialogs.Click(Of frmErrHandle)("cmdDong")
        Next
        Assert.Equal("C34C", app.GetNewCodeVNACCS5("C34C", "KhongCo", "MA_CU", "MA_MOI"))
        Dialogs.Done()
    End Sub
End Class
