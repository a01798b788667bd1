' Synchronises the SYSAPPMENU table with the items of a form's MenuStrip controls, down to four
' levels deep. insertMenu walks the menus once to count items and sizes a name array from that
' count. It then walks them again, recording each item's name and inserting or updating its row
' through CheckMenu, GetMenuID and SQLExecuteSQL. Next it reads every stored row, deletes those
' whose MenuCode matches no recorded name (with their user and group rows), and sets MenuBar for a
' fixed set of codes. Last it calls UpdateSYSAPPMENU_USER and UpdateSYSAPPMENU_GROUP, with the
' class's strSQL field and isAccess flag shaping every statement.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Windows.Forms
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Security.Cryptography


Partial Public Class clsMyApp
    Inherits clsMyApp_Parent

    ''' <summary>
    ''' Only MenuStrips sitting directly in frm.Controls are found; a strip placed inside a panel or
    ''' other container is ignored. Both passes must walk items by the same rules, because the first
    ''' pass only sizes arrControl and the second fills it by index.
    ''' </summary>
    Sub insertMenu(ByVal frm As Form)
        Dim arrControl() As String, menuID As Long, cname As String, cnt As Integer = 0
        Dim ds As DataSet, exist As Boolean, i As Integer, parentID As Integer
        Dim j As Integer
        Dim knd As String
        Dim temp As String
        Dim sName As String

        ' Declared as Object so that Items, DropDownItems, Name, Tag and Text are reached by late
        ' binding, which Option Strict Off allows; a mistyped member name fails only at run time,
        ' not at compile time.
        Dim parent As Object

        For Each parent In frm.Controls
            knd = parent.GetType.ToString
            ' The type is matched by its full name string, so a class derived from MenuStrip would
            ' not match and its items would be skipped.
            If knd = "System.Windows.Forms.MenuStrip" Then
                For Each parenttoolitem As Object In parent.Items
                    sName = parenttoolitem.name
                    ' Top-level items are counted whatever their type, while lower levels count
                    ' only ToolStripMenuItem entries; separators and other item kinds are skipped
                    ' along with everything beneath them.
                    cnt += 1
                    ' Add each child of the Parent Node
                    For Each childToolStripItem As Object In parenttoolitem.DropDownItems

                        knd = childToolStripItem.GetType.ToString
                        If knd = "System.Windows.Forms.ToolStripMenuItem" Then
                            temp = childToolStripItem.name
                            cnt += 1

                            ' Add each child of the Parent Node
                            For Each subchildToolStripItem As Object In childToolStripItem.DropDownItems

                                knd = subchildToolStripItem.GetType.ToString
                                If knd = "System.Windows.Forms.ToolStripMenuItem" Then
                                    temp = subchildToolStripItem.name
                                    cnt += 1

                                    For Each subsubchildToolStripItem As Object In subchildToolStripItem.DropDownItems
                                        knd = subsubchildToolStripItem.GetType.ToString
                                        If knd = "System.Windows.Forms.ToolStripMenuItem" Then
                                            cnt += 1
                                        End If
                                    Next
                                End If
                            Next
                        End If
                    Next
                Next
            End If
        Next

        ' ReDim gives indexes 0 to cnt, one slot more than the count. Example: a strip with File
        ' holding Open and a separator counts 2, so arrControl gets 3 slots; the second pass fills
        ' 0 and 1 and slot 2 stays Nothing.
        ReDim arrControl(cnt)
        ' Reset so the second pass can use cnt as the next free index into arrControl.
        cnt = 0

        For Each parent In frm.Controls
            knd = parent.GetType.ToString
            If knd = "System.Windows.Forms.MenuStrip" Then
                For Each parenttoolitem As Object In parent.Items
                    ' Every visited item's trimmed name is recorded, even when its text or name is
                    ' blank and no row is written, so the cleanup below keeps any stored row with
                    ' that code.
                    arrControl(cnt) = Trim(parenttoolitem.Name)
                    cnt += 1
                    ' A blank Tag stores the item as a root with ParentID 0; otherwise the tag is
                    ' passed to GetMenuID and its result becomes the ParentID.
                    If Trim(parenttoolitem.tag) = "" Then
                        parentID = 0
                    Else
                        parentID = GetMenuID(parenttoolitem.tag)
                    End If
                    ' Items lacking either text or name get no database row, but their children
                    ' are still walked below.
                    If Not Trim(parenttoolitem.text) = "" And Not Trim(parenttoolitem.Name) = "" Then
                        ' CheckMenu is relied on to return 0 for an unknown code and otherwise the
                        ' MenuID that the update targets; it is called again while building the
                        ' update string.
                        If CheckMenu(parenttoolitem.Name) = 0 Then
                            ' Non-Access databases get N-prefixed literals so names are sent as
                            ' Unicode, while Access takes plain literals. In both, single quotes
                            ' are doubled so a name containing an apostrophe stays inside its
                            ' string literal.
                            If isAccess = False Then
                                strSQL = "Insert into SYSAPPMENU(MenuName, MenuForm, ParentID, MenuCode) Values(N'" & Replace(Trim(parenttoolitem.text), "'", "''") & "', " & _
                                    "'frm'," & parentID & ", N'" & Replace(Trim(parenttoolitem.Name), "'", "''") & "')"
                            Else
                                ' New rows always get MenuForm 'frm'; the update branches leave
                                ' MenuForm unchanged.
                                strSQL = "Insert into SYSAPPMENU(MenuName, MenuForm, ParentID, MenuCode) Values('" & Replace(Trim(parenttoolitem.text), "'", "''") & "', " & _
                                    "'frm'," & parentID & ", '" & Replace(Trim(parenttoolitem.Name), "'", "''") & "')"
                            End If
                        Else
                            If isAccess = False Then
                                strSQL = "Update SYSAPPMENU set MenuName = N'" & Replace(Trim(parenttoolitem.Text), "'", "''") & "', ParentID = " & parentID & _
                                    ", MenuCode = N'" & Replace(Trim(parenttoolitem.Name), "'", "''") & "' Where MenuID = " & CheckMenu(parenttoolitem.Name)
                            Else
                                strSQL = "Update SYSAPPMENU set MenuName = '" & Replace(Trim(parenttoolitem.Text), "'", "''") & "', ParentID = " & parentID & _
                                    ", MenuCode = '" & Replace(Trim(parenttoolitem.Name), "'", "''") & "' Where MenuID = " & CheckMenu(parenttoolitem.Name)
                            End If

                        End If
                        ' Runs whichever single insert or update statement was built above for
                        ' this item.
                        Call SQLExecuteSQL(strSQL, False, "")
                    End If
                    ' Add each child of the Parent Node
                    For Each childToolStripItem As Object In parenttoolitem.DropDownItems

                        knd = childToolStripItem.GetType.ToString
                        If knd = "System.Windows.Forms.ToolStripMenuItem" Then
                            arrControl(cnt) = Trim(childToolStripItem.Name)
                            cnt += 1
                            If Trim(childToolStripItem.tag) = "" Then
                                ' j holds the parent value at this level and the deeper ones; it
                                ' is reused as a loop counter only later, in the cleanup.
                                j = 0
                            Else
                                j = GetMenuID(childToolStripItem.tag)
                            End If
                            If Not Trim(childToolStripItem.text) = "" And Not Trim(childToolStripItem.Name) = "" Then
                                If CheckMenu(childToolStripItem.Name) = 0 Then
                                    If isAccess = False Then
                                        strSQL = "Insert into SYSAPPMENU(MenuName, MenuForm, ParentID, MenuCode) Values(N'" & Replace(Trim(childToolStripItem.text), "'", "''") & "', " & _
                                            "'frm'," & j & ", N'" & Replace(Trim(childToolStripItem.Name), "'", "''") & "')"
                                    Else
                                        strSQL = "Insert into SYSAPPMENU(MenuName, MenuForm, ParentID, MenuCode) Values('" & Replace(Trim(childToolStripItem.text), "'", "''") & "', " & _
                                            "'frm'," & j & ", '" & Replace(Trim(childToolStripItem.Name), "'", "''") & "')"
                                    End If
                                Else
                                    If isAccess = False Then
                                        strSQL = "Update SYSAPPMENU set MenuName = N'" & Replace(Trim(childToolStripItem.Text), "'", "''") & "', ParentID = " & j & _
                                            ", MenuCode = N'" & Replace(Trim(childToolStripItem.Name), "'", "''") & "' Where MenuID = " & CheckMenu(childToolStripItem.Name)
                                    Else
                                        strSQL = "Update SYSAPPMENU set MenuName = '" & Replace(Trim(childToolStripItem.Text), "'", "''") & "', ParentID = " & j & _
                                            ", MenuCode = '" & Replace(Trim(childToolStripItem.Name), "'", "''") & "' Where MenuID = " & CheckMenu(childToolStripItem.Name)
                                    End If

                                End If
                                Call SQLExecuteSQL(strSQL, False, "")
                            End If

                            ' Add each child of the Parent Node
                            For Each subchildToolStripItem As Object In childToolStripItem.DropDownItems

                                knd = subchildToolStripItem.GetType.ToString
                                If knd = "System.Windows.Forms.ToolStripMenuItem" Then
                                    arrControl(cnt) = Trim(subchildToolStripItem.Name)
                                    cnt += 1
                                    If Trim(subchildToolStripItem.tag) = "" Then
                                        j = 0
                                    Else
                                        j = GetMenuID(subchildToolStripItem.tag)
                                    End If
                                    If Not Trim(subchildToolStripItem.text) = "" And Not Trim(subchildToolStripItem.Name) = "" Then
                                        If CheckMenu(subchildToolStripItem.Name) = 0 Then
                                            If isAccess = False Then
                                                strSQL = "Insert into SYSAPPMENU(MenuName, MenuForm, ParentID, MenuCode) Values(N'" & Replace(Trim(subchildToolStripItem.text), "'", "''") & "', " & _
                                                    "'frm'," & j & ", N'" & Replace(Trim(subchildToolStripItem.Name), "'", "''") & "')"
                                            Else
                                                strSQL = "Insert into SYSAPPMENU(MenuName, MenuForm, ParentID, MenuCode) Values('" & Replace(Trim(subchildToolStripItem.text), "'", "''") & "', " & _
                                                    "'frm'," & j & ", '" & Replace(Trim(subchildToolStripItem.Name), "'", "''") & "')"
                                            End If
                                        Else
                                            If isAccess = False Then
                                                ' At the third and fourth levels an update changes
                                                ' only MenuName and ParentID; unlike the upper two
                                                ' levels, MenuCode is not rewritten.
                                                strSQL = "Update SYSAPPMENU set MenuName = N'" & Replace(Trim(subchildToolStripItem.Text), "'", "''") & "', ParentID = " & j & _
                                                    " Where MenuID = " & CheckMenu(subchildToolStripItem.Name)
                                            Else
                                                strSQL = "Update SYSAPPMENU set MenuName = '" & Replace(Trim(subchildToolStripItem.Text), "'", "''") & "', ParentID = " & j & _
                                                    " Where MenuID = " & CheckMenu(subchildToolStripItem.Name)
                                            End If

                                        End If
                                        Call SQLExecuteSQL(strSQL, False, "")
                                    End If

                                    ' Add each child of the Parent Node
                                    For Each subsubchildToolStripItem As Object In subchildToolStripItem.DropDownItems

                                        ' This is the deepest level walked; items below it are
                                        ' neither counted nor recorded, so any stored rows for
                                        ' them would be removed by the cleanup.
                                        knd = subsubchildToolStripItem.GetType.ToString
                                        If knd = "System.Windows.Forms.ToolStripMenuItem" Then
                                            arrControl(cnt) = Trim(subsubchildToolStripItem.Name)
                                            cnt += 1
                                            If Trim(subsubchildToolStripItem.tag) = "" Then
                                                j = 0
                                            Else
                                                j = GetMenuID(subsubchildToolStripItem.tag)
                                            End If
                                            If Not Trim(subsubchildToolStripItem.text) = "" And Not Trim(subsubchildToolStripItem.Name) = "" Then
                                                If CheckMenu(subsubchildToolStripItem.Name) = 0 Then
                                                    If isAccess = False Then
                                                        strSQL = "Insert into SYSAPPMENU(MenuName, MenuForm, ParentID, MenuCode) Values(N'" & Replace(Trim(subsubchildToolStripItem.text), "'", "''") & "', " & _
                                                            "'frm'," & j & ", N'" & Replace(Trim(subsubchildToolStripItem.Name), "'", "''") & "')"
                                                    Else
                                                        strSQL = "Insert into SYSAPPMENU(MenuName, MenuForm, ParentID, MenuCode) Values('" & Replace(Trim(subsubchildToolStripItem.text), "'", "''") & "', " & _
                                                            "'frm'," & j & ", '" & Replace(Trim(subsubchildToolStripItem.Name), "'", "''") & "')"
                                                    End If
                                                Else
                                                    If isAccess = False Then
                                                        strSQL = "Update SYSAPPMENU set MenuName = N'" & Replace(Trim(subsubchildToolStripItem.Text), "'", "''") & "', ParentID = " & j & _
                                                            " Where MenuID = " & CheckMenu(subsubchildToolStripItem.Name)
                                                    Else
                                                        strSQL = "Update SYSAPPMENU set MenuName = '" & Replace(Trim(subsubchildToolStripItem.Text), "'", "''") & "', ParentID = " & j & _
                                                            " Where MenuID = " & CheckMenu(subsubchildToolStripItem.Name)
                                                    End If

                                                End If
                                                Call SQLExecuteSQL(strSQL, False, "")
                                            End If
                                        End If
                                    Next
                                End If
                            Next
                        End If
                    Next
                Next
            End If
        Next
        ds = New DataSet()
        exist = False
        strSQL = "Select Menuid, Menucode from SYSAPPMENU"
        ' Reads every stored menu row so it can be compared against the names recorded in
        ' arrControl.
        ds = SQLOpenDataSet(strSQL, "Menu", False, "")
        ' With no rows nothing is deleted or updated, but the two calls at the end still run.
        If ds.Tables(0).Rows.Count > 0 Then
            For i = 0 To ds.Tables(0).Rows.Count - 1
                ' Option Strict Off lets the string from ToString convert to Long implicitly; a
                ' non-numeric value would throw here.
                menuID = ds.Tables(0).Rows(i).Item("Menuid").ToString
                cname = Trim(ds.Tables(0).Rows(i).Item("Menucode").ToString)
                exist = False
                ' Linear search over the recorded names, trimming both sides. Unfilled slots are
                ' Nothing and Trim turns them into an empty string, so a row whose MenuCode is
                ' blank counts as present and is kept.
                For j = 0 To arrControl.Length - 1
                    If Trim(ds.Tables(0).Rows(i).Item("Menucode").ToString) = Trim(arrControl(j)) Then
                        exist = True
                        Exit For
                    End If
                Next
                If exist = False Then
                    ' Dependent rows in the user and group tables are removed before the menu row
                    ' itself, so no assignment is left pointing at a deleted MenuID.
                    strSQL = "Delete from SYSAPPMENU_USER Where MenuId = " & menuID
                    Call SQLExecuteSQL(strSQL, False, "")
                    strSQL = "Delete from SYSAPPMENU_GROUP Where MenuId = " & menuID
                    Call SQLExecuteSQL(strSQL, False, "")
                    strSQL = "Delete from SYSAPPMENU Where MenuId = " & menuID
                    Call SQLExecuteSQL(strSQL, False, "")
                End If
                If exist = True Then
                    ' Each of these fixed codes gets its own MenuBar value, and codes not listed
                    ' keep whatever MenuBar they already have. The update repeats on every run, so
                    ' it also restores a value changed elsewhere.
                    If cname = "mnu1DKMTKNK" Then
                        strSQL = "Update SYSAPPMENU set MenuBar = 'ToolToKhaiNhap' Where Menuid = " & menuID
                        Call SQLExecuteSQL(strSQL, False, "")
                    End If
                    If cname = "mnu2TimtokhaiNK" Then
                        strSQL = "Update SYSAPPMENU set MenuBar = 'ToolTimToKhaiNhap' Where Menuid = " & menuID
                        Call SQLExecuteSQL(strSQL, False, "")
                    End If
                    If cname = "mnu3DKMTKXK" Then
                        strSQL = "Update SYSAPPMENU set MenuBar = 'ToolToKhaiXuat' Where Menuid = " & menuID
                        Call SQLExecuteSQL(strSQL, False, "")
                    End If
                    If cname = "mnu4TimtokhaiXK" Then
                        strSQL = "Update SYSAPPMENU set MenuBar = 'ToolTimToKhaiXuat' Where Menuid = " & menuID
                        Call SQLExecuteSQL(strSQL, False, "")
                    End If
                    If cname = "mnu1BaocaoTKXNK" Then
                        strSQL = "Update SYSAPPMENU set MenuBar = 'ToolBaoCaoHang' Where Menuid = " & menuID
                        Call SQLExecuteSQL(strSQL, False, "")
                    End If
                    If cname = "mnu2BaocaoTonghangXNK" Then
                        strSQL = "Update SYSAPPMENU set MenuBar = 'ToolBaoCaoTongHang' Where Menuid = " & menuID
                        Call SQLExecuteSQL(strSQL, False, "")
                    End If
                    If cname = "mnu3BaocaoChitiethangXNK" Then
                        strSQL = "Update SYSAPPMENU set MenuBar = 'ToolBaoCaoHangChiTiet' Where Menuid = " & menuID
                        Call SQLExecuteSQL(strSQL, False, "")
                    End If
                    If cname = "mnu5QuanlyTK" Then
                        strSQL = "Update SYSAPPMENU set MenuBar = 'ToolQuanLyTK' Where Menuid = " & menuID
                        Call SQLExecuteSQL(strSQL, False, "")
                    End If
                    If cname = "mnu22SaoluuDL" Then
                        strSQL = "Update SYSAPPMENU set MenuBar = 'ToolBackup' Where Menuid = " & menuID
                        Call SQLExecuteSQL(strSQL, False, "")
                    End If
                    If cname = "mnu25KhoaCT" Then
                        strSQL = "Update SYSAPPMENU set MenuBar = 'ToolKhoaChuongTrinh' Where Menuid = " & menuID
                        Call SQLExecuteSQL(strSQL, False, "")
                    End If
                    If cname = "mnu1Hepl" Then
                        strSQL = "Update SYSAPPMENU set MenuBar = 'ToolHelp' Where Menuid = " & menuID
                        Call SQLExecuteSQL(strSQL, False, "")
                    End If
                End If
            Next
        End If

        ' Called only after all inserts, updates and deletions are finished, so both routines see
        ' the final set of menu rows.
        Call UpdateSYSAPPMENU_USER()
        Call UpdateSYSAPPMENU_GROUP()
    End Sub

End Class
