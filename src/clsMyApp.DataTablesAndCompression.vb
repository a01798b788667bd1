' Runs SELECT queries through the class's shared command, adapter and connection fields (plain, G3
' and K3 sets) and collects the results as DataTables, cleaning text columns on the G3 path. It
' also packs strings into a Base64 text that carries a length prefix and gzip data, and unpacks
' them again. Several helpers seed default user groups and their menu rights, load declaration
' tables by key, size forms and map old codes to new ones. Most methods catch their own errors,
' pass them to ErrHandle, and return Nothing, 0, "" or -1 rather than throwing.
Imports System.Data.Common
Imports System.Runtime.InteropServices
Imports System.Data
Imports System.Data.Odbc
Imports System.Drawing
Imports System.IO
Imports System.Diagnostics
Imports System.Windows.Forms
Imports System.Text
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.IO.Compression
Imports System.Security.Cryptography


Partial Public Class clsMyApp
    Inherits EVTARO.Util.clsMyApp_Parent

#Region "KHONG APP CODE SQL SEVER"

    ' Mở bảng và trả về 1 DataSet, add đối với sql server
    Public Function SQLOpenDataSetG3(ByVal SQLString As String, ByVal tableName As String) As DataSet
        ' Fill runs on the shared G3 adapter, so the shared command's text and connection are
        ' changed for any later user of glbCommandG3. On any failure the caller gets Nothing, not
        ' an empty DataSet.
        Dim dsMap As New DataSet()
        Try
            Me.glbCommandG3.CommandText = SQLString
            Me.glbCommandG3.Connection = Me.glbConnG3
            Me.glbDataAdapterG3.SelectCommand = Me.glbCommandG3
            Me.glbDataAdapterG3.Fill(dsMap, tableName)
            Return dsMap
        Catch ex As Exception
            ' The error-reporting calls are wrapped in their own Try so that a failure while
            ' logging cannot escape; the method still returns Nothing.
            Try
                EVTARO.Util.ErrorLog.WriteToErrorLog(Me.strSQL, "SQL", "Loi SQL")
                ErrHandle(ex, "SQLOpenDataSet", "")
            Catch ex1 As Exception
            End Try
            Return Nothing
        End Try
    End Function

    '-----------------------------------------------------------------------------------------
    ' Add datatable to DS 
    '-----------------------------------------------------------------------------------------
    Public Function SQLAddDataTableToDSG3(ByRef ds As DataSet, ByVal SQLString As String, ByVal tableName As String) As DataTable
        ' The table takes tableName before it is filled, so it is added to ds under that name. If
        ' ds already holds a table with that name, Tables.Add throws, the catch runs, and Nothing
        ' is returned even though the query succeeded.
        Dim dtMap As New DataTable(tableName)
        Try
            Me.glbCommandG3.CommandText = SQLString
            Me.glbCommandG3.Connection = Me.glbConnG3
            Me.glbDataAdapterG3.SelectCommand = Me.glbCommandG3
            Me.glbDataAdapterG3.Fill(dtMap)
            ' 20170930 Chuyen sang dang unicode
            ConvertDataRowTCVNToUni(dtMap)
            ds.Tables.Add(dtMap)
            Return dtMap
        Catch ex As Exception
            Try
                EVTARO.Util.ErrorLog.WriteToErrorLog(Me.strSQL, "SQL", "Loi SQL")
                ErrHandle(ex, "SQLAddDataTableToDSG3", "")
            Catch ex1 As Exception
            End Try
            Return Nothing
        End Try
    End Function

    ''chuyen dang tcvn sang unicode tung row
    Public Sub ConvertDataRowTCVNToUni(ByVal tableDes As DataTable)
        ' Every cell of every row is visited. DBNull cells and columns whose type name does not
        ' contain "string" keep their value. Other cells are passed through FontTCVN2Unicode and
        ' then written back.
        For Each r As DataRow In tableDes.Rows
            For Each c As DataColumn In tableDes.Columns
                Dim _value As Object = r(c.ColumnName)
                If Not _value Is DBNull.Value Then
                    If c.DataType.ToString.ToLower.Contains("string") Then
                        _value = FontTCVN2Unicode(_value)
                        ' Columns whose names start with "MA_", in any letter case, keep line
                        ' breaks and special spaces. Other string columns lose line feeds,
                        ' carriage returns, non-breaking spaces and the en dash.
                        If Not c.ColumnName.ToUpper.StartsWith("MA_") Then
                            _value = _value.ToString.Replace(Chr(10).ToString, "")
                            _value = _value.ToString.Replace(Chr(13).ToString, "")
                            ' Chr(160) is mapped through the current ANSI code page, while
                            ' ChrW(160) is always U+00A0, so both are removed to cover either
                            ' form.
                            _value = _value.ToString.Replace(Chr(160).ToString, "")
                            _value = _value.ToString.Replace(ChrW(160), "")
                            _value = _value.ToString.Replace("–", "")
                        End If
                        r(c.ColumnName) = _value
                    End If
                End If
            Next
        Next
    End Sub
#End Region

    '-----------------------------------------------------------------------------------------
    ' Add datatable to DS
    '-----------------------------------------------------------------------------------------
    Public Function SQLAddDataTableToDS(ByVal ds As DataSet, ByVal SQLString As String, ByVal tableName As String) As DataTable
        ' This is the same pattern as the G3 version but on the default command, adapter and
        ' connection, with no text conversion. On failure the result is Nothing.
        Dim dtMap As New DataTable(tableName)
        Try
            Me.glbCommand.CommandText = SQLString
            Me.glbCommand.Connection = Me.glbConn
            Me.glbDataAdapter.SelectCommand = Me.glbCommand
            Me.glbDataAdapter.Fill(dtMap)
            ds.Tables.Add(dtMap)
        Catch ex As Exception
            Try
                EVTARO.Util.ErrorLog.WriteToErrorLog(Me.strSQL, "SQL", "Loi SQL")
                ErrHandle(ex, "SQLAddDataTableToDS", "")
            Catch ex1 As Exception
            End Try
            dtMap = Nothing
        Finally
            ' The shared default adapter is disposed after every call, whether it succeeds or
            ' fails. The Finally block runs before the Return below.
            Me.glbDataAdapter.Dispose()
        End Try
        Return dtMap
    End Function
#Region "KHONG APP K3"
    ''' <summary>
    ''' This is the K3 counterpart of SQLAddDataTableToDS. It uses the K3 command, connection and
    ''' adapter, and it disposes the K3 adapter in the same way.
    ''' </summary>
    Public Function SQLAddDataTableToDSK3(ByVal ds As DataSet, ByVal SQLString As String, ByVal tableName As String) As DataTable
        Dim dtMap As New DataTable(tableName)
        Try
            Me.glbCommandK3.CommandText = SQLString
            Me.glbCommandK3.Connection = Me.glbConnK3
            Me.glbDataAdapterK3.SelectCommand = Me.glbCommandK3
            Me.glbDataAdapterK3.Fill(dtMap)
            ds.Tables.Add(dtMap)
        Catch ex As Exception
            Try
                EVTARO.Util.ErrorLog.WriteToErrorLog(Me.strSQL, "SQL", "Loi SQL")
                ErrHandle(ex, "SQLAddDataTableToDS", "")
            Catch ex1 As Exception
            End Try
            dtMap = Nothing
        Finally
            Me.glbDataAdapterK3.Dispose()
        End Try
        Return dtMap
    End Function
#End Region
    ''' <summary>
    ''' Turns any value into a Double. DBNull and values that IsNumeric rejects both give 0, so
    ''' "12.5" gives 12.5 while "abc" and DBNull give 0.
    ''' </summary>
    Public Function checkNumber(ByVal pr As Object) As Double
        Dim i As Double
        Try
            If IsDBNull(pr) Then
                Return 0
            End If
            If Not IsNumeric(pr) Then
                Return 0
            End If
            i = CType(pr, Double)
        Catch ex As Exception
            Try
                ErrHandle(ex, "checkNumber", "")
            Catch ex1 As Exception
            End Try
            Return ""
        End Try
        Return i
    End Function

    ''' <summary>
    ''' True when at least one running process has the given name. GetProcessesByName expects the
    ''' name without ".exe", so "notepad" matches a running notepad process. Any exception is
    ''' reported and the result stays False.
    ''' </summary>
    Public Function IsCheckProcess(ByVal namePro As String) As Boolean
        Dim _return As Boolean = False
        Try
            Dim _lst() As System.Diagnostics.Process = System.Diagnostics.Process.GetProcessesByName(namePro)
            If Not _lst Is Nothing Then
                If _lst.Length > 0 Then
                    _return = True
                    ' Exit Try leaves the Try block at once, skipping the rest of it, and goes
                    ' straight to the Return.
                    Exit Try
                End If
            End If
        Catch ex As Exception
            Me.ErrHandle(ex, "IsCheckProcess", "")
        End Try
        Return _return
    End Function

    ''' <summary>
    ''' Packs a string as Base64 of a buffer that starts with a 4-byte length field followed by the
    ''' gzip data. The length is the UTF-8 byte count of the input, not the character count.
    ''' </summary>
    Public Function LHCCompress(ByVal data As String) As String
        Dim dataBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(data)
        Dim ms As New MemoryStream
        ' leaveOpen is True, so disposing the GZipStream flushes the last compressed block into ms
        ' without closing ms. The stream is then read back from its start.
        Using zip As GZipStream = New GZipStream(ms, CompressionMode.Compress, True)
            zip.Write(dataBytes, 0, dataBytes.Length)
        End Using

        ms.Position = 0

        Dim compressed As Byte() = New Byte(ms.Length - 1) {}
        ms.Read(compressed, 0, compressed.Length)

        ' The buffer is four bytes longer than the compressed data, which starts at offset 4.
        ' BitConverter writes the length in machine byte order, so on a little-endian machine the
        ' input "abc" (3 bytes) gives the prefix 03 00 00 00.
        Dim gzBuffer As Byte() = New Byte(compressed.Length + 3) {}
        Buffer.BlockCopy(compressed, 0, gzBuffer, 4, compressed.Length)
        Buffer.BlockCopy(BitConverter.GetBytes(dataBytes.Length), 0, gzBuffer, 0, 4)
        Return Convert.ToBase64String(gzBuffer)
    End Function

    ''' <summary>
    ''' Reverses LHCCompress. The first four bytes give the exact size of the output buffer, and the
    ''' remaining bytes are gunzipped into it and decoded as UTF-8. Input without that prefix and
    ''' gzip layout throws here.
    ''' </summary>
    Public Function LHCDecompress(ByVal cmpData As String) As String
        Dim gzBuffer As Byte() = Convert.FromBase64String(cmpData)
        Using ms As New MemoryStream
            Dim msgLength As Integer = BitConverter.ToInt32(gzBuffer, 0)
            ms.Write(gzBuffer, 4, gzBuffer.Length - 4)

            ' The buffer length comes from the prefix alone. If the stream ends early, the bytes
            ' that were never filled stay zero and are still decoded.
            Dim buffer As Byte() = New Byte(msgLength - 1) {}
            ms.Position = 0
            Using zip As GZipStream = New GZipStream(ms, CompressionMode.Decompress)
                ' One Read may return fewer bytes than asked for, so it is repeated until the
                ' buffer is full or the stream ends.
                Dim got As Integer = 0, n As Integer
                Do
                    n = zip.Read(buffer, got, buffer.Length - got)
                    got += n
                Loop While n > 0 AndAlso got < buffer.Length
            End Using
            Return Encoding.UTF8.GetString(buffer)
        End Using
    End Function


    ''' <summary>
    ''' A wrapper that reports any failure through ErrHandle and returns an empty string instead of
    ''' throwing.
    ''' </summary>
    Public Function Compress(ByVal msg As String) As String
        Try
            Return LHCCompress(msg)
        Catch ex As Exception
            Me.ErrHandle(ex, "Compress", "")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' On any failure, such as bad Base64 or damaged gzip data, it returns an empty string, which
    ''' cannot be told apart from a genuinely empty message.
    ''' </summary>
    Public Function DeCompress(ByVal msg As String) As String
        Try
            Return LHCDecompress(msg)
        Catch ex As Exception
            Me.ErrHandle(ex, "DeCompress", "")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Pings three public hosts one after another and counts how many of them throw. The result is
    ''' False only when every ping throws, so one host that answers without an exception is enough
    ''' for True.
    ''' </summary>
    Public Function IsNetConnectOnline() As Boolean
        Dim strName() As String = New String(2) {"www.google.com", "www.microsoft.com", "www.dreamincode.net"}
        Dim err As Integer = 0
        For Each _name As String In strName
            Try
                My.Computer.Network.Ping(_name)
            Catch ex As Exception
                err += 1
            End Try
        Next
        If err = strName.Length Then Return False
        Return True
    End Function

    Public Function chuyenCHU_HOA(ByVal KeyAscii As Char) As Char
        ' When glbCHU_HOA holds "1", a typed character is upper-cased before it is used, so 'a'
        ' becomes 'A'. Any other setting leaves it unchanged.
        If glbCHU_HOA = "1" Then
            Return UCase(KeyAscii)
        End If
        Return KeyAscii
    End Function

    'Tạo nhóm người chỉ xem, nhóm người dùng mặc định
    Public Sub CreateGroupDefault()
        Dim uID As Long, uID1 As Long, uid2 As Long
        Dim dsCheck As DataSet
        ' SQL Server needs the N prefix so the Vietnamese group name is compared as a Unicode
        ' literal, while the Access form uses a plain literal. All three group lookups follow this
        ' pattern.
        If Not isAccess Then
            Me.strSQL = "Select * from SYSAPPUSERGROUP where UserGroupName=N'Nhóm người quản trị'"
        Else
            Me.strSQL = "Select * from SYSAPPUSERGROUP where UserGroupName='Nhóm người quản trị'"
        End If
        dsCheck = Me.SQLOpenDataSet(Me.strSQL, "SYSAPPMENU_GROUP", False, "")

        ' The group is created only when the lookup finds no row. Its new UserGroupID is then read
        ' back by name, because the ID is set by the database when the row is saved.
        If dsCheck.Tables(0).Rows.Count = 0 Then
            dsCheck.Tables(0).Rows.Add()
            With dsCheck.Tables(0).Rows(dsCheck.Tables(0).Rows.Count - 1)
                .Item("UserGroupName") = glbTenNhomQuanTri
                .Item("Description") = "Nhóm quản trị hệ thống"
                .Item("IsActive") = -1
            End With
            Me.SQLUpdateDataset(Me.strSQL, "SYSAPPMENU_GROUP", dsCheck, False, False, "")
            If Not isAccess Then
                uID = CType(Me.SQLExecuteScalar("Select UserGroupID from SYSAPPUSERGROUP where UserGroupName = N'Nhóm người quản trị'", False, ""), Long)
            Else
                uID = CType(Me.SQLExecuteScalar("Select UserGroupID from SYSAPPUSERGROUP where UserGroupName = 'Nhóm người quản trị'", False, ""), Long)
            End If
        Else
            ' An ID of 0 marks a group that already existed. The menu-rights steps below skip such
            ' groups, so rights are seeded only for groups made during this call.
            uID = 0
        End If

        If Not isAccess Then
            Me.strSQL = "Select * from SYSAPPUSERGROUP where UserGroupName=N'Nhóm người sử dụng'"
        Else
            Me.strSQL = "Select * from SYSAPPUSERGROUP where UserGroupName='Nhóm người sử dụng'"
        End If
        dsCheck = Me.SQLOpenDataSet(Me.strSQL, "SYSAPPMENU_GROUP", False, "")
        If dsCheck.Tables(0).Rows.Count = 0 Then
            dsCheck.Tables(0).Rows.Add()
            With dsCheck.Tables(0).Rows(dsCheck.Tables(0).Rows.Count - 1)
                .Item("UserGroupName") = glbTenNhomSuDung
                .Item("Description") = "Nhóm người sử dụng chương trình"
                .Item("IsActive") = -1
            End With
            Me.SQLUpdateDataset(Me.strSQL, "SYSAPPMENU_GROUP", dsCheck, False, False, "")
            If Not isAccess Then
                uID1 = CType(Me.SQLExecuteScalar("Select UserGroupID from SYSAPPUSERGROUP where UserGroupName = N'Nhóm người sử dụng'", False, ""), Long)
            Else
                uID1 = CType(Me.SQLExecuteScalar("Select UserGroupID from SYSAPPUSERGROUP where UserGroupName = 'Nhóm người sử dụng'", False, ""), Long)
            End If
        Else
            uID1 = 0
        End If

        If Not isAccess Then
            Me.strSQL = "Select * from SYSAPPUSERGROUP where UserGroupName= N'Nhóm người chỉ xem'"
        Else
            Me.strSQL = "Select * from SYSAPPUSERGROUP where UserGroupName='Nhóm người chỉ xem'"
        End If
        dsCheck = Me.SQLOpenDataSet(Me.strSQL, "SYSAPPMENU_GROUP", False, "")
        If dsCheck.Tables(0).Rows.Count = 0 Then
            dsCheck.Tables(0).Rows.Add()
            With dsCheck.Tables(0).Rows(dsCheck.Tables(0).Rows.Count - 1)
                .Item("UserGroupName") = glbTenNhomChiXem
                .Item("Description") = "Nhóm người chỉ xem chương trình"
                .Item("IsActive") = -1
            End With
            Me.SQLUpdateDataset(Me.strSQL, "SYSAPPMENU_GROUP", dsCheck, False, False, "")
            If Not isAccess Then
                uid2 = CType(Me.SQLExecuteScalar("Select UserGroupID from SYSAPPUSERGROUP where UserGroupName = N'Nhóm người chỉ xem'", False, ""), Long)
            Else
                uid2 = CType(Me.SQLExecuteScalar("Select UserGroupID from SYSAPPUSERGROUP where UserGroupName = 'Nhóm người chỉ xem'", False, ""), Long)
            End If
        Else
            uid2 = 0
        End If

        ' The administrator group is given every menu in SYSAPPMENU, with no filter.
        Me.strSQL = "Select * from SYSAPPMENU"
        Dim dtMenu As DataTable = Me.SQLOpenDataTable(Me.strSQL, "SYSAPPMENU")

        ' The query "where 0=1" returns no rows but still gives an empty table with the
        ' SYSAPPMENU_GROUP columns, so new rights rows can be added to it and inserted in one
        ' update.
        Me.strSQL = "Select * from SYSAPPMENU_GROUP where 0=1"
        dsCheck = Me.SQLOpenDataSet(Me.strSQL, "SYSAPPMENU_GROUP", False, "")
        'Nhóm quản trị - Access hết all menu
        If uID > 0 Then
            For i As Integer = 0 To dtMenu.Rows.Count - 1
                dsCheck.Tables(0).Rows.Add()
                With dsCheck.Tables(0).Rows(dsCheck.Tables(0).Rows.Count - 1)
                    .Item("UserGroupID") = uID
                    .Item("MenuID") = dtMenu.Rows(i)("MenuID")
                    ' The value -1 marks a flag as set. Administrators get access, edit and view
                    ' on every menu, with Created and Deleted cleared.
                    .Item("IsAccess") = -1
                    .Item("Created") = 0
                    .Item("Edited") = -1
                    .Item("Deleted") = 0
                    .Item("IsView") = -1
                End With
            Next
        End If

        ' The user group and the view-only group get every menu except the three listed menu
        ' codes.
        Me.strSQL = "Select * from SYSAPPMENU where MenuCode <> 'mnuHeThong_DanhsachKH_DL' And MenuCode <> 'mnuHeThong_QuanlyNSD' And MenuCode <> 'mnuHeThong_DoiMKketnoiHQ'"
        dtMenu = Me.SQLOpenDataTable(Me.strSQL, "SYSAPPMENU")

        For i As Integer = 0 To dtMenu.Rows.Count - 1
            'Danh sách menu người sử dụng: Trừ menu mở kết nối, trừ menu đổi mật khẩu, trừ  menu phân quyền
            If uID1 > 0 Then
                dsCheck.Tables(0).Rows.Add()
                With dsCheck.Tables(0).Rows(dsCheck.Tables(0).Rows.Count - 1)
                    .Item("UserGroupID") = uID1
                    .Item("MenuID") = dtMenu.Rows(i)("MenuID")
                    .Item("IsAccess") = -1
                    .Item("Created") = 0
                    .Item("Edited") = -1
                    .Item("Deleted") = 0
                    .Item("IsView") = -1
                End With
            End If
            'Nhóm chỉ xem
            If uid2 > 0 Then
                dsCheck.Tables(0).Rows.Add()
                With dsCheck.Tables(0).Rows(dsCheck.Tables(0).Rows.Count - 1)
                    .Item("UserGroupID") = uid2
                    .Item("MenuID") = dtMenu.Rows(i)("MenuID")
                    .Item("IsAccess") = -1
                    .Item("Created") = 0
                    ' The view-only group differs from the user group only in Edited, which is
                    ' cleared here.
                    .Item("Edited") = 0
                    .Item("Deleted") = 0
                    .Item("IsView") = -1
                End With
            End If
        Next
        ' All rights rows gathered above are saved in one call, using the same empty-schema query
        ' as the template for the update. If none of the groups was new, no rows were added.
        Me.SQLUpdateDataset("Select * from SYSAPPMENU_GROUP where 0=1", "SYSAPPMENU_GROUP", dsCheck, False, False, "")

    End Sub

    Public Function SQLOpenDataTable_DTOKHAIMD(ByVal Key_DtokhaiMDID As Long) As DataTable
        Dim strSQL_DTOKHAIMD As String
        Try
            ' The key is a Long, so the text joined into the query contains only digits and an
            ' optional minus sign. On any error the method returns Nothing, and the VNACCS
            ' variants below behave the same way.
            strSQL_DTOKHAIMD = "Select * From DTOKHAIMD Where [_DTokhaiMDID]= " & Key_DtokhaiMDID
            Return Me.SQLOpenDataTable(strSQL_DTOKHAIMD, "DTOKHAIMD")
        Catch ex As Exception
            Try
                Me.ErrHandle(ex, "SQLOpenDataTable", "")
            Catch ex1 As Exception
            End Try
            Return Nothing
        End Try
    End Function
    Public Function SQLOpenDataTable_DTOKHAIMD_VNACCS(ByVal Key_DtokhaiMDID As Long) As DataTable
        Dim strSQL_DTOKHAIMD As String
        Try
            strSQL_DTOKHAIMD = "Select * From DTOKHAIMD_VNACCS Where [_DTokhaiMDID]= " & Key_DtokhaiMDID
            Return Me.SQLOpenDataTable(strSQL_DTOKHAIMD, "DTOKHAIMD_VNACCS")
        Catch ex As Exception
            Try
                Me.ErrHandle(ex, "SQLOpenDataTable", "")
            Catch ex1 As Exception
            End Try
            Return Nothing
        End Try
    End Function
    'VNACCS
    Public Function SQLOpenDataTable_DTOKHAIMD_VNACCS2(ByVal Key_DtokhaiMDID As Long) As DataTable
        Dim strSQL_DTOKHAIMD As String
        Try
            strSQL_DTOKHAIMD = "Select * From DTOKHAIMD_VNACCS2 Where [_DTokhaiMDID]= " & Key_DtokhaiMDID
            Return Me.SQLOpenDataTable(strSQL_DTOKHAIMD, "DTOKHAIMD_VNACCS2")
        Catch ex As Exception
            Try
                Me.ErrHandle(ex, "SQLOpenDataTable", "")
            Catch ex1 As Exception
            End Try
            Return Nothing
        End Try
    End Function

    Public Function SQLOpenDataTable_DHANGMDDK(ByVal Key_DtokhaiMDID As Long) As DataTable
        Try
            ' Goods rows for one declaration key, sorted by STTHANG so callers get them in line
            ' order.
            Return Me.SQLOpenDataTable("SELECT * FROM DHANGMDDK WHERE [_DtokhaiMDID]=" & Key_DtokhaiMDID & " Order By STTHANG", "DHANGMDDK")
        Catch ex As Exception
            Try
                Me.ErrHandle(ex, "SQLOpenDataTable", "")
            Catch ex1 As Exception
            End Try
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sets the form to a fixed 950 by 600 size, 4 pixels from the top, and centred across the
    ''' width of the screen that holds it. For a 1366-pixel screen, (1366 − 950) / 2 = 208.
    ''' </summary>
    Public Function FormStyle_Size(ByVal FRM As Form) As Form
        Dim DESKTOP_WIDTH As Integer = 0
        DESKTOP_WIDTH = Screen.GetBounds(FRM).Width
        FRM.Width = 950
        FRM.Height = 600
        ' The / operator gives a Double, which is rounded to the nearest even number when it is
        ' stored in the Integer Left. A 1365-pixel screen gives 207.5, which becomes 208.
        FRM.Left = (DESKTOP_WIDTH - 950) / 2
        FRM.Top = 4
        FRM.StartPosition = FormStartPosition.CenterParent
        Return FRM
    End Function

    ''' <summary>
    ''' Finds the first row whose separator-delimited list in strOldFieldName contains objOldValue,
    ''' and returns strNewFieldName from that row. Both ends of the list are wrapped in the
    ''' separator, so "A01,B02" becomes ",A01,B02," and matches '%,B02,%' without matching a partial
    ''' code such as "B0".
    ''' </summary>
    Public Function GetNewCodeVNACCS5(ByVal objOldValue As Object, ByVal strTableName As String, ByVal strOldFieldName As String, ByVal strNewFieldName As String, Optional ByVal strSplit As String = ",") As Object
        Dim objValue As Object = Nothing
        Dim strSQL As String = String.Empty
        Dim dt As DataTable
        Try
            If objOldValue Is Nothing Then Return Nothing
            If isAccess Then
                ' Single quotes in the separator and in the value are doubled so they stay inside
                ' the SQL literals. The expression strSplit & "" turns a Nothing separator into an
                ' empty string.
                strSQL = String.Format("SELECT TOP 1 IIF({0} IS NULL,0,{0}) as MA FROM {1} WHERE '{2}' + {3} + '{2}' LIKE '%{2}{4}{2}%'", _
                                   strNewFieldName, strTableName, (strSplit & "").Replace("'", "''"), strOldFieldName, objOldValue.ToString.Trim.Replace("'", "''"))
            Else
                strSQL = String.Format("SELECT TOP 1 ISNULL({0},'') as MA FROM {1} WHERE '{2}' + {3} + '{2}' LIKE N'%{2}{4}{2}%'", _
                                   strNewFieldName, strTableName, (strSplit & "").Replace("'", "''"), strOldFieldName, objOldValue.ToString.Trim.Replace("'", "''"))
            End If
            If String.IsNullOrEmpty(strSQL) Then Return Nothing
            dt = Me.SQLOpenDataTable(strSQL, "Table")
            If dt.Rows.Count > 0 Then
                ' The & "" turns a DBNull or numeric value into a string, so the empty check below
                ' can test it.
                objValue = dt.Rows(0)("MA") & ""
            Else
                objValue = ""
            End If
        Catch ex As Exception
            Me.ErrHandle(ex, "GetNewCodeVNACCS5", "")
        End Try
        ' When the lookup fails, no row matches, or MA is empty, the original value is returned
        ' unchanged.
        If objValue Is Nothing Then
            objValue = objOldValue
        ElseIf String.IsNullOrEmpty(CType(objValue, String)) Then
            objValue = objOldValue
        End If
        Return objValue
    End Function

    ''' <summary>
    ''' Strips the same characters as the cleanup in ConvertDataRowTCVNToUni: line feed, carriage
    ''' return, both forms of non-breaking space, and the en dash. Values that are not strings, and
    ''' Nothing, are returned unchanged.
    ''' </summary>
    Public Function ReplaceAddHocCharacter(ByVal objValue As Object) As Object
        Dim _value As Object = New Object
        Try
            If objValue Is Nothing Then Return objValue
            ' The runtime type name is checked, so only real String values are cleaned. A string
            ' stored in an Object of another type, such as Char, is left as it is.
            If objValue.GetType().Name.Equals("String") Then
                _value = objValue.ToString.Replace(Chr(10).ToString, "")
                _value = _value.ToString.Replace(Chr(13).ToString, "")
                _value = _value.ToString.Replace(Chr(160).ToString, "")
                _value = _value.ToString.Replace(ChrW(160), "")
                _value = _value.ToString.Replace("–", "")
            Else
                _value = objValue
            End If
        Catch ex As Exception
            _value = objValue
            Me.ErrHandle(ex, "ReplaceAddHocCharacter", "")
        End Try
        Return _value
    End Function

    ''' <summary>
    ''' Runs strSQL on the connection, command and adapter the caller supplies, so any transaction
    ''' already attached to sqlCommand is used as it is. typeExecuteSQL decides whether the result
    ''' is a scalar, a row count, a DataSet or a DataTable.
    ''' </summary>
    Public Function SQLExecuteWithTransaction(ByVal strSQL As String, ByVal typeExecuteSQL As TypeExecuteSQL, ByVal sqlCommand As DbCommand, ByVal sqlDataAdapter As DbDataAdapter, ByVal sqlConnect As DbConnection) As Object
        Dim objResult As Object = New Object
        Dim ds As New DataSet()
        Dim dt As New DataTable()
        Try
            ' If any of the three objects is missing, the result is Nothing. Exit Function still
            ' runs the Finally block, which disposes whichever of the adapter and command were
            ' given.
            If sqlConnect Is Nothing OrElse sqlCommand Is Nothing OrElse sqlDataAdapter Is Nothing Then
                objResult = Nothing : Exit Function
            End If
            sqlCommand.CommandText = strSQL
            sqlCommand.Connection = sqlConnect

            Select Case typeExecuteSQL
                Case TypeExecuteSQL.ExecuteScalar
                    objResult = sqlCommand.ExecuteScalar
                Case TypeExecuteSQL.ExecuteNonQuery
                    objResult = sqlCommand.ExecuteNonQuery
                Case TypeExecuteSQL.ExecuteReturnDataset
                    sqlDataAdapter.SelectCommand = sqlCommand
                    sqlDataAdapter.Fill(ds)
                    objResult = ds
                Case TypeExecuteSQL.ExecuteReturnDatatable
                    sqlDataAdapter.SelectCommand = sqlCommand
                    sqlDataAdapter.Fill(dt)
                    objResult = dt
                Case Else
                    MsgBox("^ ^ chưa thực hiện.", 0, 0)
                    objResult = Nothing
            End Select
        Catch ex As Exception
            ErrorLog.WriteToErrorLog(ex.Message & vbNewLine & strSQL, ex.StackTrace, "Lỗi thực hiện truy vấn")
            ' On failure, scalar and non-query calls return -1 and the two fill modes return
            ' Nothing. Callers must therefore test for -1 as well as for Nothing.
            Select Case typeExecuteSQL
                Case TypeExecuteSQL.ExecuteScalar
                    objResult = -1
                Case TypeExecuteSQL.ExecuteNonQuery
                    objResult = -1
                Case TypeExecuteSQL.ExecuteReturnDataset
                    objResult = Nothing
                Case TypeExecuteSQL.ExecuteReturnDatatable
                    objResult = Nothing
                Case Else
                    MsgBox("^ ^ chưa thực hiện.", 0, 0)
                    objResult = Nothing
            End Select
        Finally
            ds = Nothing : dt = Nothing
            ' The adapter and command belong to the caller, but they are disposed here on every
            ' path, so they cannot be used again after this call. The connection is left open.
            If sqlDataAdapter IsNot Nothing Then sqlDataAdapter.Dispose()
            If sqlCommand IsNot Nothing Then sqlCommand.Dispose()
        End Try
        Return objResult
    End Function
End Class
