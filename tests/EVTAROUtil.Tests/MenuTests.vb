''' <summary>
''' Checks that insertMenu mirrors a form's MenuStrip into SYSAPPMENU and keeps user and group
''' rights in step with it. Item builds menu items, and Menus and Row read the rows back. The test
''' runs insertMenu twice to show a repeat adds nothing. It then renames one item and removes
''' another, creates the default groups twice, and finally checks that a later insertMenu keeps the
''' group rights.
''' </summary>
Public Class MenuTests
    Private Shared Function Item(ByVal name As String, ByVal text As String, Optional ByVal parent As ToolStripMenuItem = Nothing) As ToolStripMenuItem
        Dim m As New ToolStripMenuItem(text) With {.Name = name}
        If parent IsNot Nothing Then
            m.Tag = parent.Name
            parent.DropDownItems.Add(m)
        End If
        Return m
    End Function

    Private Shared Function Menus(ByVal app As clsMyApp) As DataTable
        Return app.SQLOpenDataTable("Select * From SYSAPPMENU Order By MenuID", "SYSAPPMENU")
    End Function

    Private Shared Function Row(ByVal app As clsMyApp, ByVal code As String) As DataRow
        ' The code is placed inside quotes, so only codes without apostrophes can be looked up.
        Return app.SQLOpenDataRow("Select * From SYSAPPMENU Where MenuCode = '" & code & "'", "SYSAPPMENU")
    End Function

    <Fact>
    Public Sub MenuRowsFollowTheFormsMenuStrip()
        Dim app As clsMyApp = NewDbApp()
        app.SQLExecuteSQL("Insert into SYSAPPUSER(UserName) Values(N'admin')")
        ' A menu row with ID 1 that matches nothing on the strip, with rights for the first user.
        app.SQLExecuteSQL("Insert into SYSAPPMENU(MenuName, MenuForm, ParentID, MenuCode) Values(N'Cũ', 'frm', 0, N'mnuCu')")
        app.SQLExecuteSQL("Insert into SYSAPPMENU_USER(MenuID, UserID, IsAccess, Created, Edited, Deleted, IsView) Values(1, 1, 1, 0, 1, 0, 1)")

        Dim frm As New Form, strip As New MenuStrip
        Dim heThong As ToolStripMenuItem = Item("mnuHeThong", "Hệ thống")
        Dim saoLuu As ToolStripMenuItem = Item("mnu22SaoluuDL", "Sao lưu", heThong)
        ' The separator gets no row: only the five named items are expected.
        heThong.DropDownItems.Add(New ToolStripSeparator)
        Item("mnu1DKMTKNK", "Đăng ký tờ khai", saoLuu)
        Dim troGiup As ToolStripMenuItem = Item("mnuTroGiup", "Trợ giúp")
        Dim huongDan As ToolStripMenuItem = Item("mnu1Hepl", "Hướng dẫn", troGiup)
        strip.Items.AddRange(New ToolStripItem() {heThong, troGiup})
        frm.Controls.Add(strip)

        app.insertMenu(frm)
        app.insertMenu(frm)
        Dim rows As DataTable = Menus(app)
        ' Rows in MenuID order follow the strip depth-first, with each parent before its children.
        Assert.Equal(New String() {"mnuHeThong", "mnu22SaoluuDL", "mnu1DKMTKNK", "mnuTroGiup", "mnu1Hepl"}, rows.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("MenuCode"))).ToArray())
        Assert.Equal(Row(app, "mnuHeThong")("MenuID"), Row(app, "mnu22SaoluuDL")("ParentID"))
        Assert.Equal(Row(app, "mnu22SaoluuDL")("MenuID"), Row(app, "mnu1DKMTKNK")("ParentID"))
        ' Top-level items get ParentID 0.
        Assert.Equal(0, Row(app, "mnuTroGiup")("ParentID"))
        Assert.Equal("ToolBackup", Row(app, "mnu22SaoluuDL")("MenuBar"))
        Assert.Equal("ToolToKhaiNhap", Row(app, "mnu1DKMTKNK")("MenuBar"))
        Assert.Equal("ToolHelp", Row(app, "mnu1Hepl")("MenuBar"))
        ' The top-level item has no MenuBar, while the nested items each get one.
        Assert.True(IsDBNull(Row(app, "mnuHeThong")("MenuBar")))
        Assert.True(app.isMenuParent(CLng(Row(app, "mnuHeThong")("MenuID"))))
        Assert.False(app.isMenuParent(CLng(Row(app, "mnu1Hepl")("MenuID"))))
        ' The stale row and its rights are gone; every menu has the user's rights once.
        Assert.Null(Row(app, "mnuCu"))
        Assert.Equal(0, CInt(app.SQLExecuteScalar("Select Count(*) From SYSAPPMENU_USER Where MenuID = 1")))
        ' One user and five menus give five rights rows, one per menu.
        Assert.Equal(5, CInt(app.SQLExecuteScalar("Select Count(*) From SYSAPPMENU_USER")))

        heThong.Text = "Hệ thống mới"
        troGiup.DropDownItems.Remove(huongDan)
        ' The rename updates the existing row. The removed item loses its menu row and its user
        ' right, which leaves 4.
        app.insertMenu(frm)
        Assert.Equal("Hệ thống mới", Row(app, "mnuHeThong")("MenuName"))
        Assert.Null(Row(app, "mnu1Hepl"))
        Assert.Equal(4, CInt(app.SQLExecuteScalar("Select Count(*) From SYSAPPMENU_USER")))
        Assert.Equal(0, CInt(app.SQLExecuteScalar("Select Count(*) From SYSAPPMENU_GROUP")))

        ' Calling it twice still leaves only three groups.
        app.CreateGroupDefault()
        app.CreateGroupDefault()
        Dim groups As DataTable = app.SQLOpenDataTable("Select * From SYSAPPUSERGROUP Order By UserGroupID", "G")
        Assert.Equal(New String() {app.glbTenNhomQuanTri, app.glbTenNhomSuDung, app.glbTenNhomChiXem}, groups.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("UserGroupName"))).ToArray())
        ' IsActive is stored as -1, the VB value of True.
        Assert.Equal(-1, groups.Rows(0)("IsActive"))
        ' Three groups times four menus gives 12 rights rows; 4 of them, one group's worth, have
        ' Edited = 0.
        Assert.Equal(12, CInt(app.SQLExecuteScalar("Select Count(*) From SYSAPPMENU_GROUP")))
        Assert.Equal(4, CInt(app.SQLExecuteScalar("Select Count(*) From SYSAPPMENU_GROUP Where Edited = 0")))
        ' The next insertMenu keeps the group rights of menus that stay.
        app.insertMenu(frm)
        Assert.Equal(12, CInt(app.SQLExecuteScalar("Select Count(*) From SYSAPPMENU_GROUP")))
    End Sub
End Class
