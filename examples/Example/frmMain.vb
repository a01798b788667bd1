''' <summary>
''' On showing, the form loads settings, opens the database, records its menu and logs the start,
''' then lists the stored menu rows in one message.
''' </summary>
Public Class frmMain
    Private Sub frmMain_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Shown
        ' Must run first, because it fills the connection settings and glbUser used below.
        myApp.LoadApp()
        ' On failure, nothing is written and the form closes.
        If Not myApp.SQLOpenConn() Then
            Me.Close()
            Exit Sub
        End If
        myApp.insertMenu(Me)
        myApp.LogUser("DANG_NHAP", myApp.glbUser, "Mở chương trình mẫu", "")
        Dim menus As DataTable = myApp.SQLOpenDataTable("Select MenuID, ParentID, MenuCode, MenuName From SYSAPPMENU Order By MenuID", "SYSAPPMENU")
        Dim lines As New List(Of String)
        For Each r As DataRow In menus.Rows
            lines.Add(r("MenuID") & " (" & r("ParentID") & ") " & r("MenuCode") & ": " & r("MenuName"))
        Next
        myApp.MsgBox("Menu đã ghi:" & vbCrLf & String.Join(vbCrLf, lines))
    End Sub
End Class
