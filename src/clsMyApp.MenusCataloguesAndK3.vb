' Helpers on the partial clsMyApp class fall into four groups. Menu lookups and upkeep of the menu
' permission tables against users and groups. Name and code lookups in catalogue tables that
' return an empty string when nothing matches or a query fails. Combo box, rounding and Base64
' utilities. A separate K3, X3 and G3 set of SQL Server connections with their own command and
' adapter fields. Most database calls build their text in the shared strSQL field and run it
' through inherited helpers, so strSQL holds only the last statement built. Each K3 or X3 query
' method relies on the connection, command and adapter that the matching SQLOpenConn method set
' up.
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Text
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

Partial Public Class clsMyApp
    Inherits clsMyApp_Parent

#Region "Declare variable"

    'Database

#End Region

#Region "Declare Function"

    ''' <summary>
    ''' Finds the MenuID for a menu code, upper-cased, with single quotes doubled so the code fits
    ''' inside the SQL literal. A scalar of 0 gives 0. An exception also gives 0, after a message
    ''' box, because the function then ends without a Return and yields the default Long.
    ''' </summary>
    Private Function CheckMenu(ByVal menuName As String) As Long
        Try
            Dim menuID As Long
            strSQL = "Select MenuID From SYSAPPMENU Where MenuCode = '" & Replace(UCase(menuName), "'", "''") & "'"
            menuID = SQLExecuteScalar(strSQL, False, "")
            If menuID <> 0 Then
                Return menuID
            Else
                Return 0
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, 0, 0)
        End Try
    End Function

    ''' <summary>
    ''' True when at least one menu has this ID as its ParentID. A failed query returns False, so it
    ''' looks the same as a menu with no children.
    ''' </summary>
    Public Function isMenuParent(ByVal menuID As Long) As Boolean
        Try
            strSQL = "Select * From SYSAPPMENU Where ParentID = " & menuID
            Dim mydt As DataTable
            mydt = SQLOpenDataTable(strSQL, "SYSAPPMENU")
            If mydt.Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same query and same results as CheckMenu, including 0 for both no match and an exception.
    ''' </summary>
    Private Function GetMenuID(ByVal menuName As String) As Long
        Try
            Dim menuID As Long
            strSQL = "Select MenuID From SYSAPPMENU Where MenuCode = '" & Replace(UCase(menuName), "'", "''") & "'"
            menuID = SQLExecuteScalar(strSQL, False, "")
            If menuID <> 0 Then
                Return menuID
            Else
                Return 0
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, 0, 0)
        End Try
    End Function

    ''' <summary>
    ''' CheckTable is true only when SYSAPPUSER has rows, so an empty user table clears every user
    ''' permission row.
    ''' </summary>
    Private Sub UpdateSYSAPPMENU_USER()
        If Not (CheckTable("SYSAPPUSER")) Then
            strSQL = "Delete from SYSAPPMENU_USER"
            SQLExecuteSQL(strSQL, False, "")
        Else


            ' Orphan rows are removed before the insert, so its NOT IN test sees only rows that
            ' survive.
            strSQL = "Delete from SYSAPPMENU_USER Where UserID not in (Select UserID From SYSAPPUSER)"
            SQLExecuteSQL(strSQL, False, "")
            strSQL = "Delete from SYSAPPMENU_USER Where MenuID not in (Select MenuID From SYSAPPMENU)"
            SQLExecuteSQL(strSQL, False, "")

            ' Cross-joins every menu with every user, with IsAccess, Created, Edited, Deleted and
            ' IsView set to 1,0,1,0,1. The filter is on MenuID alone. With menus 1 and 2, users A
            ' and B, and only row (1,A) present, it adds (2,A) and (2,B) but not (1,B).
            strSQL = "Insert into SYSAPPMENU_USER(MenuID, UserID, IsAccess, Created, Edited, Deleted, IsView) Select MenuID, UserID, 1,0,1,0,1 From SYSAPPMENU, SYSAPPUSER Where MenuID not in (Select MenuID From SYSAPPMENU_USER)"

            SQLExecuteSQL(strSQL, False, "")
        End If
    End Sub

    ''' <summary>
    ''' Same steps as UpdateSYSAPPMENU_USER, applied to user groups: an empty SYSAPPUSERGROUP clears
    ''' all group permission rows.
    ''' </summary>
    Private Sub UpdateSYSAPPMENU_GROUP()
        If Not (CheckTable("SYSAPPUSERGROUP")) Then
            strSQL = "Delete from SYSAPPMENU_GROUP"
            SQLExecuteSQL(strSQL, False, "")
        Else

            strSQL = "Delete from SYSAPPMENU_GROUP Where UserGroupID not in (Select UserGroupID From SYSAPPUSERGROUP)"
            SQLExecuteSQL(strSQL, False, "")
            strSQL = "Delete from SYSAPPMENU_GROUP Where MenuID not in (Select MenuID From SYSAPPMENU)"
            SQLExecuteSQL(strSQL, False, "")

            ' As with users, a menu that already has a row for any group gets no rows for other
            ' groups.
            strSQL = "Insert into SYSAPPMENU_GROUP(MenuID, UserGroupID, IsAccess, Created, Edited, Deleted, IsView) Select MenuID, UserGroupID, 1,0,1,0,1 From SYSAPPMENU, SYSAPPUSERGROUP Where MenuID not in (Select MenuID From SYSAPPMENU_GROUP)"

            SQLExecuteSQL(strSQL, False, "")
        End If
    End Sub

    ''' <summary>
    ''' Loads the whole table and reports whether it holds at least one row. An existing but empty
    ''' table returns False.
    ''' </summary>
    Public Function CheckTable(ByVal TableName As String) As Boolean
        Dim ds As New DataSet
        strSQL = "Select * From " & TableName
        ds = SQLOpenDataSet(strSQL, TableName, False, "")
        If ds.Tables(0).Rows.Count > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Busy-waits by counting changes in the clock's seconds value, keeping the calling thread
    ''' fully occupied. The first pass usually counts at once: called at 10.4 s with prTime 3, it
    ''' counts at 10, 11 and 12, so it returns after about 1.6 s. A prTime of 0 returns immediately.
    ''' </summary>
    Public Sub WaitSeconds(ByVal prTime As Integer)
        Dim i As Integer = 0
        Dim PreTime As Integer = 0
        Do While True
            If i = prTime Then Exit Sub
            If PreTime <> Second(Now) Then
                PreTime = Second(Now)
                i += 1
            End If
        Loop
    End Sub
    ''' <summary>
    ''' A positive ID reads MA_HQ from that DtokhaiMD row; zero or less uses Key_MaHQCurr. There is
    ''' no Try here, so a missing row raises to the caller.
    ''' </summary>
    Public Function getCucHQ(ByVal KEY_DTOKHAIMDID As Long) As String
        Dim Mahq As String
        If KEY_DTOKHAIMDID > 0 Then
            Dim myData As DataTable = SQLOpenDataTable("SELECT MA_HQ FROM DtokhaiMD WHERE [_DtokhaiMDID]=" & KEY_DTOKHAIMDID, "DtokhaiMD")
            Mahq = myData.Rows(0)("MA_HQ")
        Else
            Mahq = Key_MaHQCurr
        End If

        ' Returns the second and third characters of the trimmed code, so "A12B" gives "12".
        getCucHQ = Mid(Trim(Mahq), 2, 2)
    End Function
    ''' <summary>
    ''' NumberID is used directly as an item index. Any other value outside 0 to Items.Count-1
    ''' leaves the current selection unchanged.
    ''' </summary>
    Public Sub PosComboBox(ByVal cbo As ComboBox, ByVal NumberID As Long)
        If NumberID = 0 Then 'Nếu bằng Không thì chọn dòng đầu tiên
            cbo.SelectedIndex = 0
        End If
        For i As Long = 0 To cbo.Items.Count - 1
            If i = NumberID Then
                cbo.SelectedIndex = i
                Exit Sub
            End If
        Next
    End Sub
    ''' <summary>
    ''' Both branches return SelectedIndex itself, so -1 comes back when nothing is selected.
    ''' </summary>
    Public Function GetItemData(ByVal cbo As ComboBox) As Long
        If cbo.SelectedIndex = 0 Then
            Return 0
        Else
            Return cbo.SelectedIndex
        End If
    End Function
    ''' <summary>
    ''' Maps item positions to stored codes: 0 to 0, 1 to 1, 2 to 11, 3 to 12, 4 to 2 and 5 to 3.
    ''' Any other index, including -1, ends without a Return and yields 0.
    ''' </summary>
    Public Function GetItemDataKBNPL(ByVal cbo As ComboBox) As Long
        Select Case cbo.SelectedIndex
            Case 0
                Return 0
            Case 1 'Nhập s. x xuất khẩu
                Return 1
            Case 2 'Nhập s.x.th nội địa
                Return 11
            Case 3 'Nhập sữa chữa
                Return 12
            Case 4
                Return 2
            Case 5
                Return 3
        End Select
    End Function
    ''' <summary>
    ''' Copies the configured code and name into the Curr pair that getCucHQ falls back on.
    ''' </summary>
    Public Sub GetHQCurrThietLap()
        Key_MaHQCurr = Key_MaHQ
        Key_TenHQCurr = Key_TenHQ
    End Sub
    Public Function SQLGetRowDtokhaiMD(ByVal Key_ToKhaiID As Long) As System.Data.DataRow
        Dim RowTKMD As DataRow
        RowTKMD = SQLOpenDataRow("SELECT * FROM DtokhaiMD WHERE [_DtokhaiMDID]= " & Key_ToKhaiID, "DtokhaiMD")
        Return RowTKMD
    End Function
    ''' <summary>
    ''' Non-numeric input comes back unchanged. Numeric input goes through checkNumber and is
    ''' rounded with midpoints away from zero, so -2.5 to 0 places gives -3 rather than the default
    ''' banker's result of -2. Errors are reported, any failure of ErrHandle is ignored, and Nothing
    ''' is returned.
    ''' </summary>
    Public Function myRound(ByVal dNum As Object, Optional ByVal numDecimalPlaces As Integer = 0) As Object
        Try
            If Not IsNumeric(dNum) Then Return dNum
            Dim x As Double
            x = checkNumber(dNum)
            Dim kq As Object = Math.Round(x, numDecimalPlaces, MidpointRounding.AwayFromZero) 'Làm tròn: 0,455=0,46;0,454=0,45; 3,455=3,46;3,454=3,45
            Return kq
        Catch ex As Exception
            Try
                ErrHandle(ex, "myRound", "")
            Catch

            End Try
            Return Nothing
        End Try
    End Function
    Public Function Get_TenCucHQ(ByVal Ma_HQ As String) As String
        Dim ds As New DataSet
        Try
            ' Codes shorter than four characters skip the query and give an empty string.
            If Len(Ma_HQ) < 4 Then
                Get_TenCucHQ = ""
                Exit Function
            End If
            ' The lookup key is characters 2 and 3 of Ma_HQ, the same slice getCucHQ returns.
            strSQL = "Select Ten_CUC  From SCUCHQ  Where Ma_CUC='" & Replace(Mid(Ma_HQ, 2, 2), "'", "''") & "'"
            ds = SQLOpenDataSet(strSQL, "SCUCHQ", False, "")
            If ds.Tables(0).Rows.Count > 0 Then
                ' Appending an empty string turns a null Ten_CUC into an empty string; the name
                ' gets the fixed prefix.
                Get_TenCucHQ = "Cục Hải Quan " & ds.Tables(0).Rows(0)("Ten_CUC") & ""
            Else
                Get_TenCucHQ = ""
            End If
        Catch ex As Exception
            Get_TenCucHQ = ""
            ErrHandle(ex, "Get_TenCucHQ", "")
        End Try
    End Function
    ''' <summary>
    ''' Same lookup as Get_TenCucHQ but without the length check or the prefix. A one-character code
    ''' makes Mid return an empty key.
    ''' </summary>
    Public Function Get_TenTinhHQ(ByVal Ma_HQ As String) As String
        Dim ds As New DataSet
        Try
            strSQL = "Select Ten_CUC  From SCUCHQ  Where Ma_CUC='" & Replace(Mid(Ma_HQ, 2, 2), "'", "''") & "'"
            ds = SQLOpenDataSet(strSQL, "SCUCHQ", False, "")
            If ds.Tables(0).Rows.Count = 0 Then
                Get_TenTinhHQ = ""
            Else
                Get_TenTinhHQ = ds.Tables(0).Rows(0)("Ten_CUC") & ""
            End If
        Catch ex As Exception
            Get_TenTinhHQ = ""
            ErrHandle(ex, "Get_TenTinhHQ", "")
        End Try
    End Function
    Public Function Get_TenCCHQ(ByVal Ma_HQ As String) As String
        Dim ds As New DataSet
        Try
            ' Exact match on the full code. With several matches the first row wins, and no row or
            ' an error both give an empty string.
            strSQL = "Select Ten_HQ  From SHAIQUAN  Where Ma_HQ='" & Replace(Ma_HQ, "'", "''") & "'"
            ds = SQLOpenDataSet(strSQL, "SHAIQUAN", False, "")
            If ds.Tables(0).Rows.Count = 0 Then
                Get_TenCCHQ = ""
            Else
                Get_TenCCHQ = ds.Tables(0).Rows(0)("Ten_HQ") & ""
            End If
        Catch ex As Exception
            ErrHandle(ex, "Get_TenCCHQ", "")
            Get_TenCCHQ = ""
        End Try
    End Function
    ''' <summary>
    ''' Reverse lookup from unit name to unit code, exact match on the name text.
    ''' </summary>
    Public Function Get_MaDVTByTen(ByVal Ten_DVT As String) As String
        Dim ds As New DataSet
        Try
            strSQL = "Select Ma_DVT  From SDVT  Where Ten_DVT='" & Replace(Ten_DVT, "'", "''") & "'"
            ds = SQLOpenDataSet(strSQL, "SDVT", False, "")
            If ds.Tables(0).Rows.Count = 0 Then
                Get_MaDVTByTen = ""
            Else
                Get_MaDVTByTen = ds.Tables(0).Rows(0)("Ma_DVT") & ""
            End If
        Catch ex As Exception
            ErrHandle(ex, "Get_MaDVTByTen", "")
            Get_MaDVTByTen = ""
        End Try
    End Function
    ''' <summary>
    ''' Country name for a code; empty when no row matches or the query fails.
    ''' </summary>
    Public Function Get_TenNuoc(ByVal MA_NUOC As String) As String
        Dim ds As New DataSet
        Try
            strSQL = "Select TEN_NUOC  From SNUOC" & " Where MA_NUOC='" & Replace(MA_NUOC, "'", "''") & "'"
            ds = SQLOpenDataSet(strSQL, "SNUOC", False, "")
            If ds.Tables(0).Rows.Count = 0 Then
                Get_TenNuoc = ""
            Else
                Get_TenNuoc = ds.Tables(0).Rows(0)("TEN_NUOC") & ""
            End If
        Catch ex As Exception
            Get_TenNuoc = ""
            ErrHandle(ex, "Get_TenNuoc", "")
        End Try
    End Function
    ''' <summary>
    ''' Reverse of Get_TenNuoc: exact match on the country name.
    ''' </summary>
    Public Function Get_MaNuocByTen(ByVal TEN_NUOC As String) As String
        Dim ds As New DataSet
        Try
            strSQL = "Select MA_NUOC  From SNUOC" & " Where TEN_NUOC='" & Replace(TEN_NUOC, "'", "''") & "'"
            ds = SQLOpenDataSet(strSQL, "SNUOC", False, "")
            If ds.Tables(0).Rows.Count = 0 Then
                Get_MaNuocByTen = ""
            Else
                Get_MaNuocByTen = ds.Tables(0).Rows(0)("MA_NUOC") & ""
            End If
        Catch ex As Exception
            Get_MaNuocByTen = ""
            ErrHandle(ex, "Get_MaNuocByTen", "")
        End Try
    End Function
    ''' <summary>
    ''' Unit name for a code; Get_MaDVTByTen goes the other way.
    ''' </summary>
    Public Function Get_TenDVT(ByVal MaDVT As String) As String
        Dim ds As New DataSet
        Try
            strSQL = "Select Ten_DVT From SDVT" & " Where Ma_DVT='" & Replace(MaDVT, "'", "''") & "'"
            ds = SQLOpenDataSet(strSQL, "SDVT", False, "")
            If ds.Tables(0).Rows.Count > 0 Then
                Get_TenDVT = ds.Tables(0).Rows(0)("Ten_DVT") & ""
            Else
                Get_TenDVT = ""
            End If
        Catch ex As Exception
            Get_TenDVT = ""
            ErrHandle(ex, "Get_TenDVT", "")
        End Try
    End Function
    ''' <summary>
    ''' Name for a Ma_CK code, with the same empty-string results on no match or error.
    ''' </summary>
    Public Function Get_TenCK(ByVal Ma_CK As String) As String
        Dim ds As New DataSet
        Try
            strSQL = "Select Ten_CK  From SCUAKHAU" & " Where Ma_CK='" & Replace(Ma_CK, "'", "''") & "'"
            ds = SQLOpenDataSet(strSQL, "SCUAKHAU", False, "")
            If ds.Tables(0).Rows.Count = 0 Then
                Get_TenCK = ""
            Else
                Get_TenCK = ds.Tables(0).Rows(0)("Ten_CK") & ""
            End If
        Catch ex As Exception
            Get_TenCK = ""
            ErrHandle(ex, "Get_TenCK", "")
        End Try
    End Function
#Region "Doi Base64"
    ''' <summary>
    ''' Encodes UTF-16 little-endian bytes, two per character, so "A" becomes "QQA=".
    ''' </summary>
    Public Function Base64_StrToBase64(ByVal strOriginal As String) As String
        Dim arrByteText As Byte() = System.Text.Encoding.Unicode.GetBytes(strOriginal)
        ' Và bây giờ chúng ta có thể bắt đầu
        Return System.Convert.ToBase64String(arrByteText)
    End Function
    ''' <summary>
    ''' UTF-8 bytes instead, so "A" becomes "QQ==". Base64_Base64ToStr would not read this back
    ''' correctly.
    ''' </summary>
    Public Function Base64_StrToBase64_UTF8(ByVal strOriginal As String) As String
        ' đầu tiên chúng ta cần một chuỗi byte. Chuỗi này chứa các ký tự unicode và mã hóa theo UTF8
        Dim arrByteText As Byte() = System.Text.Encoding.UTF8.GetBytes(strOriginal)
        ' Và bây giờ chúng ta có thể bắt đầu
        Return System.Convert.ToBase64String(arrByteText)
    End Function

    ''' <summary>
    ''' Decodes as UTF-16 and so pairs only with Base64_StrToBase64. Text that is not valid Base64
    ''' throws, and nothing here catches it.
    ''' </summary>
    Public Function Base64_Base64ToStr(ByVal strBase64 As String) As String
        Dim arrByteText As Byte() = System.Convert.FromBase64String(strBase64)
        Return System.Text.Encoding.Unicode.GetString(arrByteText)
    End Function

#End Region
    ''' <summary>
    ''' Wrapper over the UTF-16 Base64 encoder; DeEncodeHQ reverses it.
    ''' </summary>
    Function EncodeHQ(ByVal strOriginal As String) As String
        Return (Base64_StrToBase64(strOriginal))
    End Function
    Function DeEncodeHQ(ByVal strOriginal As String) As String
        Return Base64_Base64ToStr(strOriginal)
    End Function
    ''' <summary>
    ''' When the first ten characters of Key_MADNCurr equal the fixed code, FStr is ignored and
    ''' plain UTF-16 Base64 is used; otherwise clsMaHoa.MaHoa is called. GiaiMa tests the same
    ''' condition, so decoding must run under the same Key_MADNCurr prefix as encoding.
    ''' </summary>
    Public Function MaHoa(ByVal src As String, ByVal FStr As String) As String
        If Microsoft.VisualBasic.Left(Key_MADNCurr, 10) = "0100000001" Then
            Return EncodeHQ(src)
        Else
            Return clsMaHoa.MaHoa(src, FStr)
        End If
    End Function
    ''' <summary>
    ''' Mirror of MaHoa: Base64 decoding for the fixed code prefix, clsMaHoa.GiaiMa for anything
    ''' else.
    ''' </summary>
    Public Function GiaiMa(ByVal src As String, ByVal FStr As String) As String
        If Microsoft.VisualBasic.Left(Key_MADNCurr, 10) = "0100000001" Then
            Return Base64_Base64ToStr(src)
        Else
            Return clsMaHoa.GiaiMa(src, FStr)
        End If
    End Function
    ''' <summary>
    ''' Closes any earlier K3 connection, then builds a SQL Server login string from the four K3
    ''' fields. It creates a fresh adapter and command builder and opens the connection.
    ''' glbIsConnnected is shared with the X3 and G3 openers, so it reflects whichever ran last.
    ''' </summary>
    Public Function SQLOpenConnK3() As Boolean
        Try
            If Not glbConnK3 Is Nothing Then glbConnK3.Close()
            glbConnK3 = Nothing
            glbConnK3 = New SqlClient.SqlConnection
            glbConnK3.ConnectionString = _
                "Server=" & glbDatabaseServerK3 & _
                ";Database=" & glbDatabaseNameK3 & _
                ";User ID=" & glbDatabaseUserK3 & _
                ";Password=" & glbDatabasePasswordK3 & _
                ";Trusted_Connection=False;"
            glbDataAdapterK3 = New SqlClient.SqlDataAdapter
            glbBuilderK3 = New SqlClient.SqlCommandBuilder

            glbConnK3.Open()
            glbIsConnnected = True
            ' Makes date literals parse as year-month-day for this session. This call also goes
            ' through SQLExecuteSQLK3, which creates the glbCommandK3 that SQLOpenDataSetK3
            ' reuses.
            If Not isAccess Then SQLExecuteSQLK3("Set dateformat  ymd ")
            Return True
        Catch ex As Exception
            Try
                glbIsConnnected = False
                ' Failures of all three openers are logged under the same label, so the log does
                ' not say which connection failed.
                ErrHandle(ex, "SQLOpenConn", "")
            Catch

            End Try

            Return False
        End Try
    End Function
    ''' <summary>
    ''' Same steps as SQLOpenConnK3 for the X3 fields, without a command builder.
    ''' </summary>
    Public Function SQLOpenConnX3() As Boolean
        Try
            If Not glbConnX3 Is Nothing Then glbConnX3.Close()
            glbConnX3 = Nothing
            glbConnX3 = New SqlClient.SqlConnection
            glbConnX3.ConnectionString = _
                "Server=" & glbDatabaseServerX3 & _
                ";Database=" & glbDatabaseNameX3 & _
                ";User ID=" & glbDatabaseUserX3 & _
                ";Password=" & glbDatabasePasswordX3 & _
                ";Trusted_Connection=False;"
            glbDataAdapterX3 = New SqlClient.SqlDataAdapter

            glbConnX3.Open()
            glbIsConnnected = True
            If Not isAccess Then SQLExecuteSQLX3("Set dateformat  ymd ")
            Return True
        Catch ex As Exception
            Try
                glbIsConnnected = False
                ErrHandle(ex, "SQLOpenConn", "")
            Catch

            End Try

            Return False
        End Try
    End Function
    ''' <summary>
    ''' Same steps for the G3 fields; its session date format is set through SQLExecuteSQLG3.
    ''' </summary>
    Public Function SQLOpenConnG3() As Boolean
        Try
            If Not glbConnG3 Is Nothing Then glbConnG3.Close()
            glbConnG3 = Nothing
            glbConnG3 = New SqlClient.SqlConnection
            glbConnG3.ConnectionString = _
                "Server=" & glbDatabaseServerG3 & _
                ";Database=" & glbDatabaseNameG3 & _
                ";User ID=" & glbDatabaseUserG3 & _
                ";Password=" & glbDatabasePasswordG3 & _
                ";Trusted_Connection=False;"
            glbDataAdapterG3 = New SqlClient.SqlDataAdapter

            glbConnG3.Open()
            glbIsConnnected = True
            If Not isAccess Then SQLExecuteSQLG3("Set dateformat  ymd ")
            Return True
        Catch ex As Exception
            Try
                glbIsConnnected = False
                ErrHandle(ex, "SQLOpenConn", "")
            Catch

            End Try

            Return False
        End Try
    End Function
    ''' <summary>
    ''' Maps the hive enum to its root key, falling back to ClassesRoot, and opens the subkey
    ''' read-only. A missing key gives an empty string. A missing value name gives Nothing, because
    ''' GetValue's Nothing is assigned to the String. Other errors return an empty string.
    ''' </summary>
    Public Function RegReadRegistryK3(ByVal Hive As RegistryHive, ByVal Key As String, ByVal ValueName As String) As String
        Try
            Dim objReg As RegistryKey = Registry.ClassesRoot
            Dim myValue As String = ""
            Select Case Hive
                Case RegistryHive.ClassesRoot
                    objReg = Registry.ClassesRoot
                Case RegistryHive.CurrentConfig
                    objReg = Registry.CurrentConfig
                Case RegistryHive.CurrentUser
                    objReg = Registry.CurrentUser
                Case RegistryHive.DynData
                    objReg = Registry.DynData
                Case RegistryHive.LocalMachine
                    objReg = Registry.LocalMachine
                Case RegistryHive.PerformanceData
                    objReg = Registry.PerformanceData
                Case RegistryHive.Users
                    objReg = Registry.Users
            End Select
            Dim objKey As RegistryKey = objReg.OpenSubKey(Key)
            If Not objKey Is Nothing Then
                myValue = objKey.GetValue(ValueName)
                objKey.Close()
            End If
            Return myValue
        Catch ex As Exception
            Try
                ErrHandle(ex, "RegReadRegistryK3", "")
            Catch

            End Try
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Same lookup and same results as RegReadRegistryK3.
    ''' </summary>
    Public Function RegReadRegistryX3(ByVal Hive As RegistryHive, ByVal Key As String, ByVal ValueName As String) As String
        Try
            Dim objReg As RegistryKey = Registry.ClassesRoot
            Dim myValue As String = ""
            Select Case Hive
                Case RegistryHive.ClassesRoot
                    objReg = Registry.ClassesRoot
                Case RegistryHive.CurrentConfig
                    objReg = Registry.CurrentConfig
                Case RegistryHive.CurrentUser
                    objReg = Registry.CurrentUser
                Case RegistryHive.DynData
                    objReg = Registry.DynData
                Case RegistryHive.LocalMachine
                    objReg = Registry.LocalMachine
                Case RegistryHive.PerformanceData
                    objReg = Registry.PerformanceData
                Case RegistryHive.Users
                    objReg = Registry.Users
            End Select
            Dim objKey As RegistryKey = objReg.OpenSubKey(Key)
            If Not objKey Is Nothing Then
                myValue = objKey.GetValue(ValueName)
                objKey.Close()
            End If
            Return myValue
        Catch ex As Exception
            Try
                ErrHandle(ex, "RegReadRegistryX3", "")
            Catch

            End Try
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' The parameter hides the shared strSQL field, so that field is neither read nor changed. Each
    ''' call replaces glbCommandK3 with a new command on the current connection. Errors are logged
    ''' with the SQL text and swallowed, so the caller gets no failure signal.
    ''' </summary>
    Public Sub SQLExecuteSQLK3(ByVal strSQL As String)
        Try
            glbCommandK3 = glbConnK3.CreateCommand
            glbCommandK3.CommandText = strSQL
            glbCommandK3.ExecuteNonQuery()
        Catch ex As Exception
            Try
                ErrorLog.WriteToErrorLog(strSQL, "SQL", "Loi SQL")
                ErrHandle(ex, "SQLExecuteSQL", "")
            Catch

            End Try
        End Try
    End Sub
    ''' <summary>
    ''' Same as SQLExecuteSQLK3 for the X3 connection, replacing glbCommandX3 on each call.
    ''' </summary>
    Public Sub SQLExecuteSQLX3(ByVal strSQL As String)
        Try
            glbCommandX3 = glbConnX3.CreateCommand
            glbCommandX3.CommandText = strSQL
            glbCommandX3.ExecuteNonQuery()
        Catch ex As Exception
            Try
                ErrorLog.WriteToErrorLog(strSQL, "SQL", "Loi SQL")
                ErrHandle(ex, "SQLExecuteSQL", "")
            Catch

            End Try
        End Try
    End Sub
    ''' <summary>
    ''' Same as SQLExecuteSQLK3 for the G3 connection.
    ''' </summary>
    Public Sub SQLExecuteSQLG3(ByVal strSQL As String)
        Try
            glbCommandG3 = glbConnG3.CreateCommand
            glbCommandG3.CommandText = strSQL
            glbCommandG3.ExecuteNonQuery()
        Catch ex As Exception
            Try
                ErrorLog.WriteToErrorLog(strSQL, "SQL", "Loi SQL")
                ErrHandle(ex, "SQLExecuteSQL", "")
            Catch

            End Try
        End Try
    End Sub
    ''' <summary>
    ''' Reuses glbCommandK3 and glbDataAdapterK3, so SQLOpenConnK3 must have run first. Each call
    ''' fills a new DataSet with one table under tableName. An error is logged and Nothing is
    ''' returned, so callers must check for it.
    ''' </summary>
    Public Function SQLOpenDataSetK3(ByVal SQLString As String, ByVal tableName As String) As DataSet
        Dim myDataSet As New DataSet
        Try
            glbCommandK3.CommandText = SQLString
            glbCommandK3.Connection = glbConnK3
            ' Gets the DataAdapter
            glbDataAdapterK3.SelectCommand = glbCommandK3
            glbDataAdapterK3.Fill(myDataSet, tableName)
            Return myDataSet
        Catch ex As Exception
            Try
                ErrorLog.WriteToErrorLog(SQLString, "SQL", "Loi SQL")
                ErrHandle(ex, "SQLOpenDataSet", "")
            Catch

            End Try

            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' X3 counterpart of SQLOpenDataSetK3. It depends on glbCommandX3, which SQLExecuteSQLX3
    ''' creates when SQLOpenConnX3 sets the date format.
    ''' </summary>
    Public Function SQLOpenDataSetX3(ByVal SQLString As String, ByVal tableName As String) As DataSet
        Dim myDataSet As New DataSet
        Try
            glbCommandX3.CommandText = SQLString
            glbCommandX3.Connection = glbConnX3
            ' Gets the DataAdapter
            glbDataAdapterX3.SelectCommand = glbCommandX3
            glbDataAdapterX3.Fill(myDataSet, tableName)
            Return myDataSet
        Catch ex As Exception
            Try
                ErrorLog.WriteToErrorLog(SQLString, "SQL", "Loi SQL")
                ErrHandle(ex, "SQLOpenDataSet", "")
            Catch

            End Try
            Return Nothing
        End Try

    End Function

#End Region

End Class
