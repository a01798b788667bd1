' Keeps one shared ADO.NET connection, command, data adapter and command builder per database, and
' sends the application's SQL through them. SQLOpenConn builds either a SQL Server or a Jet OLE DB
' connection depending on isAccess, and SQLOpenConnAccessK3 opens a second Access file into the
' parallel K3 objects. The query, execute and update helpers all use these shared objects, so the
' matching open call must succeed before any of them runs. Some helpers replace glbCommand with a
' fresh command and others reuse it, which decides whether a timeout or transaction set earlier
' still applies. Failures go to ErrHandle and mostly come back as sentinel values such as Nothing,
' -1 or False instead of exceptions.
Imports System.Security.Cryptography
Imports System.Data.SqlClient
Imports System.Data.Common
Imports System.Data.OleDb

Partial Public Class clsMyApp
    Inherits clsMyApp_Parent
    Public ISTEST As String = "0"
    Public AccName As String = "EVTARO"
    Public AccPass As String = "YOUR_ACCOUNT_PASSWORD"
    Public AppCode As String = "ECUS5"
    Public ServiceCode As String = "DAL"
    Public IsWSConnection As Boolean = False
    Public ValidCloud As Boolean = False
    ''' <summary>
    ''' Several helpers put this value into their sessionID argument whenever the caller passes an
    ''' empty string.
    ''' </summary>
    Public DefaultSessionID As String = ""

    Public glbKieuPhanBoXuat As Integer

    ''' <summary>
    ''' Declared as String, so the assigned 2 is converted and stored as the text "2"; any
    ''' comparison must use that text form.
    ''' </summary>
    Public ProcedureType As String = 2 '1: SQL- 2: ORACLE
    ''' <summary>
    ''' Action codes are plain strings. All of them except the three _PK fields hold the same text
    ''' as their own name after ActionCode_.
    ''' </summary>
    Public ActionCode_SUA_TK_NHAP_CT As String = "SUA_TK_NHAP_CT"
    Public ActionCode_SUA_TK_XUAT_CT As String = "SUA_TK_XUAT_CT"
    Public ActionCode_THEM_TK_NHAP_CT As String = "THEM_TK_NHAP_CT"
    Public ActionCode_THEM_TK_XUAT_CT As String = "THEM_TK_XUAT_CT"

    Public ActionCode_XOA_TK_NHAP_CT As String = "XOA_TK_NHAP_CT"
    Public ActionCode_XOA_TK_XUAT_CT As String = "XOA_TK_XUAT_CT"

    Public ActionCode_SUA_TK_NHAP_SXXK As String = "SUA_TK_NHAP_SXXK"
    Public ActionCode_SUA_TK_XUAT_SXXK As String = "SUA_TK_XUAT_SXXK"
    Public ActionCode_THEM_TK_NHAP_SXXK As String = "THEM_TK_NHAP_SXXK"
    Public ActionCode_THEM_TK_XUAT_SXXK As String = "THEM_TK_XUAT_SXXK"

    Public ActionCode_XOA_TK_NHAP_SXXK As String = "XOA_TK_NHAP_SXXK"
    Public ActionCode_XOA_TK_XUAT_SXXK As String = "XOA_TK_XUAT_SXXK"


    Public ActionCode_SUA_TK_NHAP_GC As String = "SUA_TK_NHAP_GC"
    Public ActionCode_SUA_TK_XUAT_GC As String = "SUA_TK_XUAT_GC"
    Public ActionCode_THEM_TK_NHAP_GC As String = "THEM_TK_NHAP_GC"
    Public ActionCode_THEM_TK_XUAT_GC As String = "THEM_TK_XUAT_GC"

    Public ActionCode_XOA_TK_NHAP_GC As String = "XOA_TK_NHAP_GC"
    Public ActionCode_XOA_TK_XUAT_GC As String = "XOA_TK_XUAT_GC"

    Public ActionCode_SUA_HDGC As String = "SUA_HDGC"
    Public ActionCode_SUA_PK As String = "SUA_PHU_KIEN"
    Public ActionCode_THEM_HDGC As String = "THEM_HDGC"
    Public ActionCode_THEM_PK As String = "THEM_PHU_KIEN"
    Public ActionCode_XOA_HDGC As String = "XOA_HDGC"
    Public ActionCode_XOA_PK As String = "XOA_PHU_KIEN"
    Public ActionCode_DongBo_DGIA_TT As String = "DongBo_DGIA_TT"

    Public isShowThanhKhoan As Boolean = False
    Public isBHXHHN As Boolean = False
    Public CONFIG_NODE_BHXHHN As String = "Root/BHXHHN/"

    Public LamTron As Integer
    'INV
    Public Reg_Key_Inv As String = "INV"

    'Cấu hình X3
    Public glbConnX3 As DbConnection
    ''' <summary>
    ''' X3 objects are typed as the Db* base classes, so either SqlClient or OleDb instances can be
    ''' assigned to them.
    ''' </summary>
    Public glbIsConnnectedX3 As Boolean = False
    Public glbDataAdapterX3 As DbDataAdapter
    Public glbCommandX3 As DbCommand
    Public glbBuilderX3 As DbCommandBuilder
    Public glbTypeX3 As DbType

    'Cấu hình G3
    Public glbConnG3 As DbConnection
    ''' <summary>
    ''' The G3 set mirrors the X3 set field for field, with its own connection flag and credentials.
    ''' </summary>
    Public glbIsConnnectedG3 As Boolean = False
    Public glbDataAdapterG3 As DbDataAdapter
    Public glbCommandG3 As DbCommand
    Public glbBuilderG3 As DbCommandBuilder
    Public glbTypeG3 As DbType

    Public glbUserX3 As String
    Public glbPasswordX3 As String
    Public glbDatabaseNameX3 As String
    Public glbDatabaseUserX3 As String
    Public glbDatabasePasswordX3 As String
    Public glbDatabaseServerX3 As String

    Public glbSessionIDX3 As String

    Public glbUserG3 As String
    Public glbPasswordG3 As String
    Public glbDatabaseNameG3 As String
    Public glbDatabaseUserG3 As String
    Public glbDatabasePasswordG3 As String
    Public glbDatabaseServerG3 As String

    Public glbSessionIDG3 As String

    'Cấu hình Ket noi
    Public APP_NAME_K5NET As String = "ECUSK5NET"
    Public APP_NAME_X5NET As String = "ECUSX5NET"
    Public APP_NAME_G5NET As String = "ECUSG5NET"
    Public APP_NAME_GCT5NET As String = "ECUSG5NET_CT"
    Public APP_NAME_C5NET As String = "ECUSC5NET"

    Public TYPE_SEND_KNET As String = "ECUSK"
    Public TYPE_SEND_XNET As String = "ECUSX"
    Public TYPE_SEND_GNET As String = "ECUSG"
    Public TYPE_SEND_CNET As String = "ECUSC"


    Public TYPE_SEND_K4NET As String = "ECUSK4"
    Public TYPE_SEND_X4NET As String = "ECUSX4"
    Public TYPE_SEND_G4NET As String = "ECUSG4"
    Public TYPE_SEND_C4NET As String = "ECUSC4"

    Public CONFIG_NODE_INV As String = "Root/INV/"

    Public ArrForm As New Collection

    'phan quyen
    Public gsUserLeve As String

    Public gsIsNhapDMNPL_VN As Integer
    Public gsIsNhapDMNPL As Integer
    Public glbLamTronDinhMuc As Integer = 8
    Public glLamTronDGTT As Integer = 12
    Public gsHSQuyDoiM2 As Integer = 1

    Public gbKey_TrangThai As String
    Public glbThoiHanThanhKhoan As Integer = 50

    Public glbHDGC_ID As Long
    Public glbHDGC_TrangThai As Integer
    Public glbHDGC_SO_HD As String
    Public glbHDGC_SO_HD_HQ As String
    Public glbHDGC_NGAY_HD As Date
    Public glbHDGC_NGAY_HHHD As Date

    'Phien ban gia cong 4
    Public IsApDungGCV4 As Boolean = False

    Public glbHDTM_ID As Long
    Public glbSoTrangInNganDinh As Integer

    ''' <summary>
    ''' Clears ValidCloud first, so it stays False unless the dialog reports success. It then shows
    ''' the form modally with a reference to this instance, and copies the form's Valid flag into
    ''' ValidCloud and the return value once the form closes.
    ''' </summary>
    Function CauHinhTaiKhoanEVTAROCloud() As Boolean
        ValidCloud = False
        Dim frm As New frmTaiKhoanEVTAROCloud
        frm.myApp = Me
        frm.ShowDialog()
        ValidCloud = frm.Valid
        Return frm.Valid
    End Function

    ''' <summary>
    ''' Rebuilds glbConn, glbDataAdapter and glbBuilder from scratch on every call, choosing
    ''' SqlClient or OleDb by isAccess. It returns True only after Open succeeds; on any failure it
    ''' clears glbIsConnnected and returns False.
    ''' </summary>
    Public Function SQLOpenConn(Optional ByVal sessionID As String = "") As Boolean
        ' So ket noi, thuc hien ket noi, thu gui cau lenh kiem tra, neu loi, xu ly loi
        '======================================
        Try
            ' Any earlier connection is closed and dropped, so calling this again gives a fresh
            ' connection and not a second one held open.
            If Not glbConn Is Nothing Then glbConn.Close()
            glbConn = Nothing
            If Not isAccess Then
                ' dung connection ở class  
                glbConn = New SqlClient.SqlConnection()
                ' Uses SQL Server authentication with the stored user and password.
                ' Trusted_Connection=False keeps Windows credentials out of it.
                glbConn.ConnectionString = "Server=" & glbDatabaseServer & ";Database=" & glbDatabaseName & ";User ID=" & glbDatabaseUser & ";Password=" & glbDatabasePassword & ";Trusted_Connection=False"
                glbDataAdapter = New SqlClient.SqlDataAdapter()
                glbBuilder = New SqlClient.SqlCommandBuilder()
            Else
                ' Only the bare name "KBH.mdb" is resolved to the DATA folder under
                ' AppStartupPath; any other value is used as the path unchanged.
                If glbDatabaseFile = "KBH.mdb" Then
                    glbDatabaseFile = AppStartupPath & "\DATA\KBH.mdb"
                End If
                ' dung connection ở class  
                glbConn = New OleDb.OleDbConnection()
                ' glbCommand is created here only for Access. On the SQL Server branch it is first
                ' created by the SQLExecuteSQL call below.
                glbConn.ConnectionString = "Provider = Microsoft.Jet.OleDB.4.0;Data Source =" & glbDatabaseFile & ";Jet OLEDB:Database Password=YOUR_DATABASE_PASSWORD"
                glbDataAdapter = New OleDb.OleDbDataAdapter()
                glbBuilder = New OleDb.OleDbCommandBuilder()
                glbCommand = glbConn.CreateCommand()
            End If
            glbConn.Open()
            glbIsConnnected = True
            If Not isAccess Then
                ' SET DATEFORMAT lasts for the connection's session, so later commands on glbConn
                ' read date strings in year-month-day order. The call also leaves glbCommand bound
                ' to this connection.
                SQLExecuteSQL("Set dateformat  ymd ")
            End If

            Return True
        Catch ex As Exception
            ' The inner Try keeps a failure inside ErrHandle from escaping, so the method still
            ' returns False.
            Try
                glbIsConnnected = False
                ErrHandle(ex, "SQLOpenConn", "")
            Catch ex2 As Exception
            End Try
            Return False
        End Try


        '======================================
    End Function

    ''' <summary>
    ''' Same pattern as SQLOpenConn, but Access only, filling the separate K3 objects so a second
    ''' database can stay open next to glbConn.
    ''' </summary>
    Public Function SQLOpenConnAccessK3() As Boolean
        ' So ket noi, thuc hien ket noi, thu gui cau lenh kiem tra, neu loi, xu ly loi
        '======================================
        Try
            If Not glbConnK3 Is Nothing Then glbConnK3.Close()
            glbConnK3 = Nothing


            ' Unlike SQLOpenConn, the bare name resolves directly under AppStartupPath, with no
            ' DATA subfolder.
            If glbDatabaseFileK3 = "KBH.mdb" Then
                glbDatabaseFileK3 = AppStartupPath & "\KBH.mdb"
            End If
            ' dung connection ở class  
            glbConnK3 = New OleDb.OleDbConnection()
            glbConnK3.ConnectionString = "Provider = Microsoft.Jet.OleDB.4.0;Data Source =" & glbDatabaseFileK3 & ";Jet OLEDB:Database Password=" & glbDatabasePasswordAccessK3
            glbDataAdapterK3 = New OleDb.OleDbDataAdapter()
            glbBuilderK3 = New OleDb.OleDbCommandBuilder()
            glbCommandK3 = glbConnK3.CreateCommand()

            glbConnK3.Open()
            glbIsConnnectedK3 = True

            Return True
        Catch ex As Exception
            Try
                glbIsConnnectedK3 = False
                ErrHandle(ex, "SQLOpenConn", "")
            Catch ex2 As Exception
            End Try
            Return False
        End Try


        '======================================
    End Function


    ''' <summary>
    ''' Writes the pending changes of one DataTable back through glbDataAdapter. glbBuilder
    ''' generates the INSERT, UPDATE and DELETE statements from SQLString, so that SELECT must cover
    ''' the table's key columns. It returns the number of rows saved, or -1 after an error.
    ''' </summary>
    Public Function SQLUpdateDataset(ByVal SQLString As String, ByVal tableName As String, ByVal myDataSet As DataSet, Optional ByRef IsTransaction As Boolean = False, Optional ByVal blnIsShowTableName As Boolean = False, Optional ByVal sessionID As String = "") As Integer
        ' Hàm cập nhật lại dữ liệu
        ' summary: ham de update du lieu Dataset
        '=========================================
        Dim numOfSavedRecords As Integer = -1
        Try
            glbBuilder.Dispose()

            glbCommand.CommandText = SQLString
            glbCommand.Connection = glbConn
            glbDataAdapter.SelectCommand = glbCommand

            'Tạo đối tượng dùng để update dữ liệu và xác nhận xung đột 

            glbBuilder.DataAdapter = glbDataAdapter

            ' OverwriteChanges makes the generated UPDATE and DELETE match rows by key only, so
            ' changes made by others since the read are overwritten and raise no concurrency
            ' error.
            glbBuilder.ConflictOption = ConflictOption.OverwriteChanges
            ' Bracket quoting lets column names with spaces or reserved words work in both SQL
            ' Server and Jet statements.
            glbBuilder.QuotePrefix = "["
            glbBuilder.QuoteSuffix = "]"

            ' Only rows in tableName whose RowState is Added, Modified or Deleted are sent. A
            ' table with no changes returns 0.
            numOfSavedRecords = glbDataAdapter.Update(myDataSet, tableName)

            Return numOfSavedRecords

            '===================================
        Catch ex As Exception
            ErrHandle(ex, "SQLUpdateDataset", "")
            Return numOfSavedRecords
        End Try
    End Function
    Function SQLUpdateDatasetGetID(ByVal strSQL As String, ByVal tableName As String, ByVal myDataSet As DataSet) As Integer
        Dim numOfSavedRecords As Integer = -1
        Try
            ' The cast requires glbDataAdapter to be an OleDbDataAdapter, which SQLOpenConn
            ' creates only when isAccess is set. While the handler is attached, every inserted row
            ' gets its new identity written back into its ID column.
            AddHandler CType(glbDataAdapter, OleDb.OleDbDataAdapter).RowUpdated, AddressOf SQLAdapterRowUpdatedGetID

            glbBuilder.Dispose()

            glbCommand.CommandText = strSQL
            glbCommand.Connection = glbConn
            glbDataAdapter.SelectCommand = glbCommand

            'Tạo đối tượng dùng để update dữ liệu và xác nhận xung đột 

            glbBuilder.DataAdapter = glbDataAdapter

            glbBuilder.ConflictOption = ConflictOption.OverwriteChanges
            glbBuilder.QuotePrefix = "["
            glbBuilder.QuoteSuffix = "]"

            numOfSavedRecords = glbDataAdapter.Update(myDataSet, tableName)
        Catch ex As Exception
            Call ErrHandle(ex, "SQLUpdateDatasetGetID", "Table name: " & tableName)
        Finally
            ' Removing the handler in Finally, even after an error, stops handlers from piling up
            ' across calls. Without it, each later insert would run the identity lookup once for
            ' every earlier call.
            RemoveHandler CType(glbDataAdapter, OleDb.OleDbDataAdapter).RowUpdated, AddressOf SQLAdapterRowUpdatedGetID
        End Try
        Return numOfSavedRecords
    End Function

    ' New ham xu ly sau khi them moi DataRow(cac Row trong luoi)
    '===============================================
    Private Sub SQLAdapterRowUpdatedGetID(ByVal sender As Object, ByVal e As System.Data.OleDb.OleDbRowUpdatedEventArgs)
        Dim myCmd As OleDb.OleDbCommand

        If e.StatementType <> StatementType.Insert Then Exit Sub
        myCmd = New OleDb.OleDbCommand("Select @@IDENTITY", e.Command.Connection)
        myCmd.Transaction = e.Command.Transaction

        ' Only inserted rows take the new ID. @@IDENTITY is read on the same connection and
        ' transaction as the row's command, so it returns the identity the Jet provider just
        ' generated. An OleDb command on a connection with a pending transaction must carry that
        ' transaction, or ExecuteScalar throws. AcceptChanges clears the Modified state that
        ' setting ID causes, so the ID is not sent back as another update.
        e.Row("ID") = myCmd.ExecuteScalar
        e.Row.AcceptChanges()
        myCmd.Dispose()
    End Sub
    ''' <summary>
    ''' K3 counterpart of SQLUpdateDataset with the same builder settings, but run on glbConnK3. It
    ''' also adds transaction-aware error handling and optional table naming in the error report.
    ''' </summary>
    Public Function SQLUpdateDatasetK3(ByVal SQLString As String, ByVal tableName As String, ByVal myDataSet As DataSet, Optional ByRef IsTransaction As Boolean = False, Optional ByVal blnIsShowTableName As Boolean = False) As Integer
        ' Hàm cập nhật lại dữ liệu
        ' summary: ham de update du lieu Dataset
        '=========================================
        Dim numOfSavedRecords As Integer = -1
        Try
            glbBuilderK3.Dispose()

            glbCommandK3.CommandText = SQLString
            glbCommandK3.Connection = glbConnK3
            glbDataAdapterK3.SelectCommand = glbCommandK3

            'Tạo đối tượng dùng để update dữ liệu và xác nhận xung đột 
            glbBuilderK3.DataAdapter = glbDataAdapterK3

            glbBuilderK3.ConflictOption = ConflictOption.OverwriteChanges


            ' Cấu hình loại dấu ngoặc phù hợp với loại CSDL
            glbBuilderK3.QuotePrefix = "["
            glbBuilderK3.QuoteSuffix = "]"

            numOfSavedRecords = glbDataAdapterK3.Update(myDataSet, tableName)

            Return numOfSavedRecords

            '===================================
        Catch ex As Exception
            Try
                ' IsTransaction is ByRef. When a transaction is attached to glbCommandK3, a
                ' failure logs the table, rolls that transaction back and sets the caller's flag
                ' to False to show it has ended. Outside a transaction, the error goes to
                ' ErrHandle, naming the table only if blnIsShowTableName is set.
                If IsTransaction Then
                    If Not (glbCommandK3.Transaction Is Nothing) Then
                        ErrorLog.WriteToErrorLog("Thực hiện đồng bộ dự liệu ECUS5 -> ECUS4: Bảng " & tableName, ex.StackTrace.ToString(), "Lỗi đồng bộ")
                        glbCommandK3.Transaction.Rollback()

                        IsTransaction = False
                    End If
                Else
                    If blnIsShowTableName Then
                        ErrHandle(ex, "SQLUpdateDatasetK3", "Bảng dữ liệu: " & tableName)
                    Else
                        ErrHandle(ex, "SQLUpdateDatasetK3", "")
                    End If
                End If


            Catch ex2 As Exception

            End Try
            Return numOfSavedRecords
        End Try
    End Function
    ''' <summary>
    ''' Runs SQLString on the shared glbCommand and fills a new DataSet with one table called
    ''' tableName. glbCommand is reused, not recreated, so any timeout or transaction already on it
    ''' still applies.
    ''' </summary>
    Public Function SQLOpenDataSet(ByVal SQLString As String, ByVal tableName As String, Optional ByVal useTran As Boolean = False, Optional ByVal sessionID As String = "") As DataSet
        ' Hàm select dữ liệu trả về DataSet
        ' Summary: Lay du lieu qua CSDL bang DataSet
        '==========================================
        Dim cscDataSet As New DataSet
        Try
            'Chuyển câu lệnh SQL vào đối tượng Command
            'Chuyển đối tượng Command vào đối tượng SqlDataAdapter
            glbCommand.CommandText = SQLString
            glbCommand.Connection = glbConn

            glbDataAdapter.SelectCommand = glbCommand

            'Đổ dữ liệu vào bảng cscDataSet
            glbDataAdapter.Fill(cscDataSet, tableName)

            Return cscDataSet

            '====================
        Catch ex As Exception
            Try
                ErrHandle(ex, "SQLOpenDataSet", "")
            Catch e2 As Exception
            End Try
            ' Callers must check for Nothing, because a failed query gives no empty DataSet.
            Return Nothing
        End Try

        '==============================
    End Function
    ''' <summary>
    ''' Executes a statement that returns no rows on glbConn. Errors are logged with the SQL text
    ''' and then swallowed, so the caller has no return value to detect a failure.
    ''' </summary>
    Public Sub SQLExecuteSQL(ByVal strSQL As String, Optional ByVal useTran As Boolean = False, Optional ByVal sessionID As String = "")
        ' Dua lenh truy van Access cap nhat vao CSDL
        '=======================
        Try
            If sessionID.Length = 0 Then
                sessionID = DefaultSessionID
            End If

            ' A fresh command replaces glbCommand. Any timeout or transaction set on the previous
            ' command is dropped for the helpers that reuse glbCommand afterwards.
            glbCommand = glbConn.CreateCommand()
            glbCommand.CommandText = strSQL
            glbCommand.ExecuteNonQuery()

        Catch ex As Exception
            Try
                ErrorLog.WriteToErrorLog(strSQL, "SQL", "Loi SQL")
                ErrHandle(ex, "SQLExecuteSQL", "")
            Catch e2 As Exception
            End Try
        End Try
        '==================================
    End Sub
    ''' <summary>
    ''' Same as SQLOpenDataSet, but it first sets CommandTimeout to 60000 seconds, about 16.7 hours.
    ''' The setting stays on the shared glbCommand, so later reuse-based queries keep it until a
    ''' helper replaces glbCommand.
    ''' </summary>
    Public Function SQLOpenDataSet_Timeout(ByVal SQLString As String, ByVal tableName As String, Optional ByVal useTran As Boolean = False, Optional ByVal sessionID As String = "") As DataSet
        ' Hàm select dữ liệu trả về DataSet
        ' Summary: Lay du lieu qua CSDL bang DataSet
        '==========================================
        Dim cscDataSet As New DataSet
        Try
            If sessionID.Length = 0 Then
                sessionID = DefaultSessionID
            End If


            'Chuyển câu lệnh SQL vào đối tượng Command
            'Chuyển đối tượng Command vào đối tượng SqlDataAdapter
            glbCommand.CommandTimeout = 60000
            glbCommand.CommandText = SQLString
            glbCommand.Connection = glbConn

            glbDataAdapter.SelectCommand = glbCommand

            'Đổ dữ liệu vào bảng cscDataSet
            glbDataAdapter.Fill(cscDataSet, tableName)

            Return cscDataSet

            '====================
        Catch ex As Exception
            Try
                ErrHandle(ex, "SQLOpenDataSet", "")
            Catch e2 As Exception
            End Try
            Return Nothing
        End Try

        '==============================
    End Function
    ''' <summary>
    ''' Fills two tables into one DataSet by running both queries on the same command in turn. If
    ''' the second query fails, the whole result is Nothing and the first table is lost as well.
    ''' </summary>
    Public Function SQLOpenDataSet2Table(ByVal SQLString As String, ByVal tableName As String, ByVal SQLString2 As String, ByVal tableName2 As String, Optional ByVal useTran As Boolean = False, Optional ByVal sessionID As String = "") As DataSet
        ' Hàm select dữ liệu trả về DataSet
        ' Summary: Lay du lieu qua CSDL bang DataSet
        '==========================================
        Dim cscDataSet As New DataSet
        Try
            If sessionID.Length = 0 Then
                sessionID = DefaultSessionID
            End If


            'Chuyển câu lệnh SQL vào đối tượng Command
            'Chuyển đối tượng Command vào đối tượng SqlDataAdapter
            glbCommand.CommandText = SQLString
            glbCommand.Connection = glbConn

            glbDataAdapter.SelectCommand = glbCommand

            'Đổ dữ liệu vào bảng cscDataSet
            glbDataAdapter.Fill(cscDataSet, tableName)
            '===================
            glbCommand.CommandText = SQLString2
            ' The adapter already holds glbCommand, so reassigning it only repeats the binding.
            ' The new CommandText is what changes the query.
            glbDataAdapter.SelectCommand = glbCommand

            'Đổ dữ liệu vào bảng cscDataSet
            glbDataAdapter.Fill(cscDataSet, tableName2)
            '===================

            Return cscDataSet

            '====================
        Catch ex As Exception
            Try
                ErrHandle(ex, "SQLOpenDataSet2Table", "")
            Catch e2 As Exception
            End Try
            Return Nothing
        End Try
        '==============================
    End Function
    ''' <summary>
    ''' Runs the stored procedure ReIndexAll on glbConn and shows a message box only if it finishes
    ''' without error.
    ''' </summary>
    Public Sub ToiUuCSDL()
        Dim myCommand As New SqlClient.SqlCommand
        Try
            myCommand = glbConn.CreateCommand()
            myCommand.CommandText = "ReIndexAll"
            myCommand.CommandType = CommandType.StoredProcedure
            myCommand.ExecuteNonQuery()
            MsgBox("Đã thực hiện xong", 0, 0)
        Catch ex As Exception
            ErrHandle(ex, "ToiUuCSDL", "")
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' Returns the affected-row count from ExecuteNonQuery, or -1 after an error. ExecuteNonQuery
    ''' itself also returns -1 for statements such as SET or DDL, so -1 alone does not prove a
    ''' failure.
    ''' </summary>
    Public Function SQLExecuteSQLNonQuery(ByVal strSQL As String, Optional ByVal TRAN As SqlTransaction = Nothing, Optional ByVal useTran As Boolean = False, Optional ByVal sessionID As String = "") As Integer
        ' Dua lenh truy van Access cap nhat vao CSDL
        '=======================
        Dim i As Integer = -1
        Try
            If sessionID.Length = 0 Then
                sessionID = DefaultSessionID
            End If
            glbCommand = glbConn.CreateCommand()
            glbCommand.CommandText = strSQL
            ' When a transaction is passed, it is attached to the new glbCommand, so later
            ' reuse-based helpers such as SQLExecuteSQLTransaction run inside it too.
            If Not TRAN Is Nothing Then
                glbCommand.Transaction = TRAN
            End If
            i = glbCommand.ExecuteNonQuery()
        Catch ex As Exception
            ErrorLog.WriteToErrorLog(strSQL, "SQL", "Lỗi thực hiện truy vấn")
            ErrHandle(ex, "SQLExecuteSQLNonQuery", "")
        End Try
        Return i
        '==================================
    End Function
    ''' <summary>
    ''' Reuses glbCommand instead of creating a new one, so a transaction attached earlier, for
    ''' example by SQLExecuteSQLNonQuery with TRAN, stays in effect. Errors are logged and
    ''' swallowed.
    ''' </summary>
    Public Sub SQLExecuteSQLTransaction(ByVal strSQL As String, Optional ByVal useTran As Boolean = False, Optional ByVal sessionID As String = "")
        ' Dua lenh truy van Access cap nhat vao CSDL
        '=======================
        Try
            If sessionID.Length = 0 Then
                sessionID = DefaultSessionID
            End If

            glbCommand.CommandText = strSQL
            glbCommand.Connection = glbConn
            glbCommand.ExecuteNonQuery()
        Catch ex As Exception
            Try
                ErrorLog.WriteToErrorLog(strSQL, "SQL", "Loi SQL")
                ErrHandle(ex, "SQLExecuteSQL", "")
            Catch e2 As Exception
            End Try
        End Try
        '==================================
    End Sub
    ''' <summary>
    ''' Like SQLExecuteSQL on a fresh command, but with CommandTimeout set to 60000 seconds, about
    ''' 16.7 hours, for long-running statements.
    ''' </summary>
    Public Sub SQLExecuteSQL_Timeout(ByVal strSQL As String, Optional ByVal useTran As Boolean = False, Optional ByVal sessionID As String = "")
        ' Dua lenh truy van Access cap nhat vao CSDL
        '=======================
        Try
            If sessionID.Length = 0 Then
                sessionID = DefaultSessionID
            End If

            glbCommand = glbConn.CreateCommand()
            glbCommand.CommandTimeout = 60000
            glbCommand.CommandText = strSQL
            glbCommand.ExecuteNonQuery()

        Catch ex As Exception
            Try
                ErrorLog.WriteToErrorLog(strSQL, "SQL", "Loi SQL")
                ErrHandle(ex, "SQLExecuteSQL", "")
            Catch e2 As Exception
            End Try
        End Try
        '==================================
    End Sub
    ''' <summary>
    ''' Returns the first column of the first row on a fresh command. An empty result gives Nothing
    ''' and a SQL NULL gives DBNull, but an error also gives Nothing, so Nothing alone does not
    ''' separate "no row" from "failed".
    ''' </summary>
    Public Function SQLExecuteScalar(ByVal strSQL As String, Optional ByVal useTran As Boolean = False, Optional ByVal sessionID As String = "") As Object
        ' Dua lenh truy van Access cap nhat vao CSDL
        '=======================
        Try
            If sessionID.Length = 0 Then
                sessionID = DefaultSessionID
            End If

            glbCommand = glbConn.CreateCommand()
            glbCommand.CommandText = strSQL
            SQLExecuteScalar = glbCommand.ExecuteScalar()

        Catch ex As Exception
            Try
                ErrorLog.WriteToErrorLog("", "SQL", strSQL)
                ErrHandle(ex, "SQLExecuteScalar", "")
            Catch e2 As Exception
            End Try
            Return Nothing
        End Try
        '==================================
    End Function
    ''' <summary>
    ''' Reuses glbCommand, keeping its connection and any attached transaction, and returns the
    ''' first column of the first row or Nothing after an error.
    ''' </summary>
    Public Function SQLExecuteScalarTransaction(ByVal strSQL As String, Optional ByVal useTran As Boolean = False, Optional ByVal sessionID As String = "") As Object
        ' Dua lenh truy van Access cap nhat vao CSDL
        '=======================
        Try
            If sessionID.Length = 0 Then
                sessionID = DefaultSessionID
            End If

            glbCommand.CommandText = strSQL
            SQLExecuteScalarTransaction = glbCommand.ExecuteScalar()

        Catch ex As Exception
            Try
                ErrorLog.WriteToErrorLog("", "SQL", strSQL)
                ErrHandle(ex, "SQLExecuteScalarTransaction", "")
            Catch e2 As Exception
            End Try
            Return Nothing
        End Try
        '==================================
    End Function
    Function GoiSPThanhKhoan(ByVal SPName As String, ByVal HDGCID As Long, Optional ByVal NumberRowPage As Long = 0, Optional ByVal orderByLen As Long = 0, Optional ByVal useTran As Boolean = False, Optional ByVal sessionID As String = "") As String
        Dim cmdDeleteTon As New SqlClient.SqlCommand
        Dim arrParam(4) As Object
        Try

            Dim Err_String As String = ""
            If sessionID.Length = 0 Then
                sessionID = DefaultSessionID
            End If
            If IsWSConnection Then
                Dim para As SqlParameter

                para = New SqlParameter("@HDGCID", SqlDbType.Decimal)
                para.Value = HDGCID
                arrParam(0) = para

                para = New SqlParameter("@NumberRowPage", SqlDbType.Decimal)
                para.Value = NumberRowPage
                arrParam(1) = para

                para = New SqlParameter("@orderByLen", SqlDbType.Decimal)
                para.Value = orderByLen
                arrParam(2) = para

                para = New SqlParameter("@ERRORSTRING", SqlDbType.Decimal)
                para.Direction = ParameterDirection.Output
                arrParam(3) = para
                For index As Integer = 0 To UBound(arrParam)
                    para = CType(arrParam(index), SqlParameter)
                    If para.ParameterName = "@ERRORSTRING" Then
                        Err_String = para.Value
                        Return Err_String
                    End If
                Next


            End If
            cmdDeleteTon = glbConn.CreateCommand()
            cmdDeleteTon.CommandText = SPName
            cmdDeleteTon.CommandType = System.Data.CommandType.StoredProcedure
            'tham so truyen vao
            cmdDeleteTon.Parameters.Add("@HDGCID", SqlDbType.Decimal)
            cmdDeleteTon.Parameters("@HDGCID").Value = HDGCID

            cmdDeleteTon.Parameters.Add("@NumberRowPage", SqlDbType.Decimal)
            cmdDeleteTon.Parameters("@NumberRowPage").Value = NumberRowPage

            cmdDeleteTon.Parameters.Add("@orderByLen", SqlDbType.Decimal)
            cmdDeleteTon.Parameters("@orderByLen").Value = orderByLen

            ' The output parameter needs an explicit size, here 250 characters, for the
            ' procedure's text to come back.
            cmdDeleteTon.Parameters.Add("@ERRORSTRING", SqlDbType.NVarChar, 250)
            cmdDeleteTon.Parameters("@ERRORSTRING").Direction = ParameterDirection.Output
            ' CommandTimeout is in seconds, so 5000 allows about 83 minutes.
            cmdDeleteTon.CommandTimeout = 5000
            cmdDeleteTon.ExecuteNonQuery()
            ' Assigning the output Value to a String throws if the procedure leaves it NULL, so
            ' that case ends in the Catch below.
            Err_String = cmdDeleteTon.Parameters("@ERRORSTRING").Value
            Return Err_String

        Catch ex As Exception
            ErrHandle(ex, "SPName", "")
            ' On any exception the fixed text "GoiSPThanhKhoan" is returned in place of the
            ' procedure's own output.
            Return "GoiSPThanhKhoan"
        End Try

    End Function

    '----------------------------------- K3-----------------------------------------

    Public Function SQLExecuteScalarK3(ByVal strSQL As String) As Object
        ' Dua lenh truy van Access cap nhat vao CSDL
        '=======================
        Try
            ' A fresh command replaces glbCommandK3, so a transaction attached to the previous
            ' command is no longer visible to the rollback check in SQLUpdateDatasetK3.
            glbCommandK3 = glbConnK3.CreateCommand()
            glbCommandK3.CommandText = strSQL
            SQLExecuteScalarK3 = glbCommandK3.ExecuteScalar()

        Catch ex As Exception
            Try
                ErrorLog.WriteToErrorLog("", "SQL", strSQL)
                ErrHandle(ex, "SQLExecuteScalar", "")
            Catch e2 As Exception
            End Try
            Return Nothing
        End Try
        '==================================
    End Function

End Class
