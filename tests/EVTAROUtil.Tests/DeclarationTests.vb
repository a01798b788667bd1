''' <summary>
''' Checks reading a declaration back with its goods, and deleting a declaration together with all
''' its dependent rows. AddDeclaration seeds one declaration plus a row in each related table. Every
''' foreign key in those rows is the declaration's own number, which matches only because each
''' test's database starts its identities at 1. The delete test seeds two declarations. It checks
''' that the second one's rows survive, that exactly one audit row is written, and that a failure
''' partway through leaves every table as it was.
''' </summary>
Public Class DeclarationTests
    ''' <summary>
    ''' These tables reference the declaration through a _DTOKHAIMDID column, so they are checked by
    ''' that column after a delete.
    ''' </summary>
    Private Shared ReadOnly Tables As String() = {"DHANGMDDK", "DTOKHAIMD_VNACCS", "DTOKHAIMD_VNACCS2", "DCHUNGTUBS_AMA", "DChungTuKem", "DNPLCU_TK"}

    ''' <summary>A declaration with a row in each table that hangs on its ID.</summary>
    Private Shared Sub AddDeclaration(ByVal app As clsMyApp, ByVal id As Integer)
        ' SOTK is the ID followed by "00", so declaration 1 has the number "100".
        app.SQLExecuteSQL("Insert into DTOKHAIMD(MA_HQ, SOTK) Values(N'C34B', N'" & id & "00')")
        ' The goods are inserted with STTHANG 2 before 1, so reading them back shows whether they
        ' are sorted by that column.
        app.SQLExecuteSQL("Insert into DHANGMDDK(_DTOKHAIMDID, STTHANG, TEN_HANG) Values(" & id & ", 2, N'Hàng 2')")
        app.SQLExecuteSQL("Insert into DHANGMDDK(_DTOKHAIMDID, STTHANG, TEN_HANG) Values(" & id & ", 1, N'Hàng 1')")
        app.SQLExecuteSQL("Insert into DTOKHAIMD_VNACCS(_DTOKHAIMDID, SO_TK) Values(" & id & ", N'V')")
        app.SQLExecuteSQL("Insert into DTOKHAIMD_VNACCS2(_DTOKHAIMDID, SO_TK) Values(" & id & ", N'V2')")
        app.SQLExecuteSQL("Insert into DCHUNGTUBS_AMA(_DTOKHAIMDID) Values(" & id & ")")
        app.SQLExecuteSQL("Insert into DChungTuBS_AMA_ChiTiet(DCHUNGTUBS_AMAID) Values(" & id & ")")
        app.SQLExecuteSQL("Insert into DChungTuKem(_DTOKHAIMDID) Values(" & id & ")")
        app.SQLExecuteSQL("Insert into DChungTuKem_CHI_TIET(DChungTuKemID) Values(" & id & ")")
        app.SQLExecuteSQL("Insert into DHoaDonTM(SO_HD) Values(N'HD" & id & "')")
        app.SQLExecuteSQL("Insert into DHoaDonTM_CHI_TIET(DHoaDonTMID) Values(" & id & ")")
        app.SQLExecuteSQL("Insert into DToKhaiMD_HoaDonTM(_DTOKHAIMDID, DHoaDonTMID) Values(" & id & ", " & id & ")")
        app.SQLExecuteSQL("Insert into DMsg_Out_REP(ChungTuID) Values(" & id & ")")
        app.SQLExecuteSQL("Insert into DNPLCU_TK(_DTOKHAIMDID) Values(" & id & ")")
        app.SQLExecuteSQL("Insert into CHUNG_TU_CU(DNPLCU_TKID) Values(" & id & ")")
    End Sub

    Private Shared Function Count(ByVal app As clsMyApp, ByVal table As String) As Integer
        Return CInt(app.SQLExecuteScalar("Select Count(*) From " & table))
    End Function

    <Fact>
    Public Sub DeclarationIsReadBackWithItsGoods()
        Dim app As clsMyApp = NewDbApp()
        AddDeclaration(app, 1)
        Assert.Equal("100", app.SQLGetRowDtokhaiMD(1)("SOTK"))
        ' An ID with no declaration gives Nothing.
        Assert.Null(app.SQLGetRowDtokhaiMD(9))
        Assert.Equal("C34B", app.SQLOpenDataTable_DTOKHAIMD(1).Rows(0)("MA_HQ"))
        Assert.Equal("V", app.SQLOpenDataTable_DTOKHAIMD_VNACCS(1).Rows(0)("SO_TK"))
        Assert.Equal("V2", app.SQLOpenDataTable_DTOKHAIMD_VNACCS2(1).Rows(0)("SO_TK"))
        ' The goods come back in STTHANG order, so "Hàng 1" comes first even though it was
        ' inserted second.
        Dim goods As DataTable = app.SQLOpenDataTable_DHANGMDDK(1)
        Assert.Equal("Hàng 1", goods.Rows(0)("TEN_HANG"))
        Assert.Equal("Hàng 2", goods.Rows(1)("TEN_HANG"))
    End Sub

    <Fact>
    Public Sub DeleteToKhaiRemovesAllItsRowsInOneTransaction()
        Dim app As clsMyApp = NewDbApp()
        AddDeclaration(app, 1)
        AddDeclaration(app, 2)
        ' An ID that is not a plain number is refused: the call returns False and both
        ' declarations remain.
        Assert.False(app.DeleteToKhai("1 OR 1=1"))
        Assert.Equal(2, Count(app, "DTOKHAIMD"))

        Assert.True(app.DeleteToKhai("1", True))
        Assert.Equal(1, Count(app, "DTOKHAIMD"))
        For Each t As String In Tables
            Assert.Equal(0, CInt(app.SQLExecuteScalar("Select Count(*) From " & t & " Where [_DTOKHAIMDID] = 1")))
            ' DHANGMDDK holds two goods rows per declaration, so its count is integer-divided by
            ' 2; every table should keep declaration 2's rows.
            Assert.Equal(1, CInt(app.SQLExecuteScalar("Select Count(*) From " & t & " Where [_DTOKHAIMDID] = 2")) \ If(t = "DHANGMDDK", 2, 1))
        Next
        ' These tables link through other IDs. Each held one row per declaration, so exactly one
        ' should remain.
        For Each t As String In {"DChungTuBS_AMA_ChiTiet", "DChungTuKem_CHI_TIET", "DHoaDonTM", "DHoaDonTM_CHI_TIET", "DMsg_Out_REP", "CHUNG_TU_CU"}
            Assert.Equal(1, Count(app, t))
        Next
        ' The audit row stores the declaration ID as text, the user Root, and the action text.
        Dim log As DataRow = app.SQLOpenDataRow("Select * From SYSUSERLOG", "L")
        Assert.Equal(1, Count(app, "SYSUSERLOG"))
        Assert.Equal("1", log("ChungTu"))
        Assert.Equal("Root", log("UserName"))
        Assert.Equal("Xóa thông tin tờ khai", log("ThaoTac"))

        ' A failing batch is rolled back whole, audit row included.
        app.SQLExecuteSQL("DROP TABLE DMsg_Out_REP")
        Dialogs.Click(Of frmErrHandle)("cmdDong")
        Assert.False(app.DeleteToKhai("2"))
        Dialogs.Done()
        ' The declaration, its two goods rows and the single audit row are all still there, so the
        ' whole batch was rolled back.
        Assert.Equal(1, Count(app, "DTOKHAIMD"))
        Assert.Equal(2, Count(app, "DHANGMDDK"))
        Assert.Equal(1, Count(app, "SYSUSERLOG"))
    End Sub
End Class
