' Gathers database helpers, character conversion, error reporting and settings persistence for
' clsMyApp. Query helpers pass SQL text to the X3 or G3 connection, or to SQLOpenDataSet,
' SQLExecuteScalar and SQLExecuteSQL, and reduce the result to a scalar, table, row or ID. Every
' method except ErrHandle catches its own exceptions and routes them to ErrHandle, which logs them
' and shows a modal error form. Functions then return Nothing, 0 or an empty string, so callers
' detect failure by the return value rather than by an exception. SQL is built by concatenation,
' and embedded text values go through SQLStdString first.
Option Explicit On 

Imports System.Data.SqlClient
Imports System.Xml
Imports System.Text

Partial Public Class clsMyApp
    Inherits clsMyApp_Parent
#Region "Biến toàn cục"
#End Region

    ''' <summary>
    ''' Runs a query on the X3 connection and returns the first column of the first row. The
    ''' connection must already be open, because ExecuteScalar fails on a closed connection and the
    ''' call would then return Nothing.
    ''' </summary>
    Public Function SQLExecuteScalarX3(ByVal strSQL As String) As Object
        Try
            ' The command is kept in the member glbCommandX3 and is replaced on every call, so it
            ' only ever holds the most recent query.
            glbCommandX3 = glbConnX3.CreateCommand
            glbCommandX3.CommandText = strSQL
            SQLExecuteScalarX3 = glbCommandX3.ExecuteScalar()
        Catch ex As Exception
            ' The inner Try keeps a failure while logging or showing the error form from escaping
            ' to the caller.
            Try
                ErrorLog.WriteToErrorLog("", "SQL", strSQL)
                ErrHandle(ex, "SQLExecuteScalar")
            Catch ex1 As Exception

            End Try
            ' Nothing here means the query failed. A successful query that finds no rows also
            ' returns Nothing from ExecuteScalar, so the two cases look the same to the caller.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same flow as SQLExecuteScalarX3, but it uses the G3 connection and the glbCommandG3 member.
    ''' </summary>
    Public Function SQLExecuteScalarG3(ByVal strSQL As String) As Object
        Try
            glbCommandG3 = glbConnG3.CreateCommand
            glbCommandG3.CommandText = strSQL
            SQLExecuteScalarG3 = glbCommandG3.ExecuteScalar()
        Catch ex As Exception
            Try
                ErrorLog.WriteToErrorLog("", "SQL", strSQL)
                ErrHandle(ex, "SQLExecuteScalar")
            Catch ex1 As Exception

            End Try
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Doubles each single quote so a value can sit inside a quoted SQL literal. For example,
    ''' O'Neil becomes O''Neil, which the database reads back as O'Neil.
    ''' </summary>
    Public Function SQLStdString(ByVal sqlValue As String) As String
        Try
            ' Nothing is returned unchanged rather than turned into an empty string.
            If sqlValue Is Nothing Then Return sqlValue
            Return sqlValue.Replace("'", "''")
        Catch ex As Exception
            Try
                ErrHandle(ex, "SQLStdString")
            Catch ex1 As Exception

            End Try
            Return String.Empty
        End Try
    End Function

    Public Function SQLGetLastID(ByVal tableName As String) As Long
        Dim ds As New DataSet
        Try
            ' The result is stored in the DataSet under tableName, which is only a label for the
            ' result and does not limit the query to that table.
            ds = SQLOpenDataSet("SELECT @@IDENTITY as ID ", tableName, False, "")

            ' If @@IDENTITY is NULL, CLng on DBNull throws. The catch then shows the error form
            ' and returns 0.
            If ds.Tables(tableName).Rows.Count > 0 Then
                Return CLng(ds.Tables(tableName).Rows(0).Item("ID"))
            Else
                Return 0
            End If
        Catch ex As Exception
            Try
                ErrHandle(ex, "SQLGetLastID")
            Catch ex1 As Exception

            End Try
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Takes the largest value of a column as the latest ID. For example, if the rows hold 3, 7 and
    ''' 12, it returns 12.
    ''' </summary>
    Public Function SQLGetLastID(ByVal tableName As String, _
                                  ByVal fieldName As String) As Long
        Dim strSQL As String = String.Empty
        Dim obj As Object = New Object

        Try
            ' The table and column names are inserted as they are, without quoting, so they must
            ' be valid identifiers.
            strSQL = String.Format("SELECT MAX({0}) FROM {1}", fieldName, tableName)
            obj = SQLExecuteScalar(strSQL, False, "")
            ' MAX on an empty table gives NULL, and IsNumeric(DBNull) is False, so the result
            ' becomes 0.
            If Not IsNumeric(obj) Then
                obj = 0
            End If
        Catch ex As Exception
            Try
                ErrHandle(ex, "SQLGetLastID")
            Catch ex1 As Exception
            End Try
            Return 0
        End Try

        Return CLng(obj)
    End Function

    ''' <summary>
    ''' Returns the table that SQLOpenDataSet filled under tableName, or Nothing if the query
    ''' failed.
    ''' </summary>
    Public Function SQLOpenDataTable(ByVal SQLString As String, ByVal tableName As String) As DataTable
        Dim dsTmp As New DataSet

        Try
            dsTmp = SQLOpenDataSet(SQLString, tableName, False, "")
            SQLOpenDataTable = dsTmp.Tables(tableName)
        Catch ex As Exception
            Try
                ErrHandle(ex, "SQLOpenDataTable")
            Catch ex1 As Exception
            End Try
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns only the first row of the result. Nothing means either that no rows matched or that
    ''' an error occurred.
    ''' </summary>
    Public Function SQLOpenDataRow(ByVal SQLString As String, ByVal tableName As String) As DataRow
        Dim dsTmp As New DataSet

        Try
            dsTmp = SQLOpenDataSet(SQLString, tableName, False, "")

            If dsTmp.Tables(tableName).Rows.Count > 0 Then
                Return dsTmp.Tables(tableName).Rows(0)
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Try
                ErrHandle(ex, "SQLOpenDataRow")
            Catch ex1 As Exception
            End Try
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Converts text character by character using two parallel lookup strings. A character found at
    ''' position j in the first string is replaced by the character at position j in the second
    ''' string.
    ''' </summary>
    Public Function FontTCVN2Unicode(ByVal Data As String) As String
        Dim i As Integer, j As Integer

        Dim StrB As System.Text.StringBuilder

        Try
            ' In Visual Basic, comparing with "" is also True for Nothing, so both empty and
            ' Nothing input return "".
            If Data = "" Then
                FontTCVN2Unicode = ""
                Exit Function
            End If
            StrB = New System.Text.StringBuilder(Data.Length)
            For i = 0 To Data.Length - 1
                ' IndexOf returns the first match. Where a character appears more than once in the
                ' lookup string, only its first position is ever used. Both strings must keep the
                ' same order and length, or Chars(j) fails and the function returns Nothing.
                j = "¸µ¶·¹¨¾»¼½Æ©ÊÇÈÉËÐÌÎÏÑªÕÒÓÔÖÝ×ØÜÞãßáâä«èåæçé¬íêëìîóïñòô­øõö÷ùýúûüþ®¸µ¶·¹¡¾»¼½Æ¢ÊÇÈÉËÐÌÎÏÑ£ÕÒÓÔÖÝ×ØÜÞãßáâä¤èåæçé¥íêëìîóïñòô¦øõö÷ùýúûüþ§§".IndexOf(Data.Chars(i))
                If j >= 0 Then
                    StrB.Append("áàảãạăắằẳẵặâấầẩẫậéèẻẽẹêếềểễệíìỉĩịóòỏõọôốồổỗộơớờởỡợúùủũụưứừửữựýỳỷỹỵđÁÀẢÃẠĂẮẰẲẴẶÂẤẦẨẪẬÉÈẺẼẸÊẾỀỂỄỆÍÌỈĨỊÓÒỎÕỌÔỐỒỔỖỘƠỚỜỞỠỢÚÙỦŨỤƯỨỪỬỮỰÝỲỶỸỴĐÐ".Chars(j))
                Else
                    StrB.Append(Data.Chars(i))
                End If
            Next i

            FontTCVN2Unicode = StrB.ToString()
        Catch ex As Exception
            Try
                ErrHandle(ex, "SQLOpenDataTable")
            Catch ex1 As Exception
            End Try
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Reverse of FontTCVN2Unicode with the two lookup strings swapped. Because the swapped source
    ''' has repeated characters, converting a string and then converting it back may not give the
    ''' original text.
    ''' </summary>
    Public Function FontUnicode2TCVN(ByVal Data As String) As String
        Dim i As Integer, j As Integer

        Dim StrB As System.Text.StringBuilder

        Try
            If Data = "" Then
                FontUnicode2TCVN = ""
                Exit Function
            End If
            StrB = New System.Text.StringBuilder(Data.Length)
            For i = 0 To Data.Length - 1
                j = "áàảãạăắằẳẵặâấầẩẫậéèẻẽẹêếềểễệíìỉĩịóòỏõọôốồổỗộơớờởỡợúùủũụưứừửữựýỳỷỹỵđÁÀẢÃẠĂẮẰẲẴẶÂẤẦẨẪẬÉÈẺẼẸÊẾỀỂỄỆÍÌỈĨỊÓÒỎÕỌÔỐỒỔỖỘƠỚỜỞỠỢÚÙỦŨỤƯỨỪỬỮỰÝỲỶỸỴĐÐ".IndexOf(Data.Chars(i))
                If j >= 0 Then
                    StrB.Append("¸µ¶·¹¨¾»¼½Æ©ÊÇÈÉËÐÌÎÏÑªÕÒÓÔÖÝ×ØÜÞãßáâä«èåæçé¬íêëìîóïñòô­øõö÷ùýúûüþ®¸µ¶·¹¡¾»¼½Æ¢ÊÇÈÉËÐÌÎÏÑ£ÕÒÓÔÖÝ×ØÜÞãßáâä¤èåæçé¥íêëìîóïñòô¦øõö÷ùýúûüþ§§".Chars(j))
                Else
                    StrB.Append(Data.Chars(i))
                End If
            Next i
            FontUnicode2TCVN = StrB.ToString()
        Catch ex As Exception
            Try
                ErrHandle(ex, "SQLOpenDataTable")
            Catch ex1 As Exception
            End Try
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Removes diacritics by looking up each character in the accented string and taking the letter
    ''' at the same position in the plain string. For example, Việt becomes Viet: V, i and t are not
    ''' in the table, and ệ maps to e.
    ''' </summary>
    Public Function FontUnicode2Unsigned(ByVal Data As String) As String
        Dim i As Integer, j As Integer

        Dim StrB As System.Text.StringBuilder

        Try
            If Data = "" Then
                FontUnicode2Unsigned = ""

                Exit Function
            End If

            StrB = New System.Text.StringBuilder(Data.Length)

            For i = 0 To Data.Length - 1
                j = "áàảãạăắằẳẵặâấầẩẫậéèẻẽẹêếềểễệíìỉĩịóòỏõọôốồổỗộơớờởỡợúùủũụưứừửữựýỳỷỹỵđÁÀẢÃẠĂẮẰẲẴẶÂẤẦẨẪẬÉÈẺẼẸÊẾỀỂỄỆÍÌỈĨỊÓÒỎÕỌÔỐỒỔỖỘƠỚỜỞỠỢÚÙỦŨỤƯỨỪỬỮỰÝỲỶỸỴĐÐ".IndexOf(Data.Chars(i))
                If j >= 0 Then
                    ' Every accented vowel group maps to a run of the same base letter, so the two
                    ' strings line up position by position.
                    StrB.Append("aaaaaaaaaaaaaaaaaeeeeeeeeeeeiiiiiooooooooooooooooouuuuuuuuuuuyyyyydAAAAAAAAAAAAAAAAAEEEEEEEEEEEIIIIIOOOOOOOOOOOOOOOOOUUUUUUUUUUUYYYYYDD".Chars(j))
                Else
                    StrB.Append(Data.Chars(i))
                End If

            Next i

            FontUnicode2Unsigned = StrB.ToString()
        Catch ex As Exception
            Try
                ErrHandle(ex, "FontUnicode2Unsigned", "")
            Catch ex1 As Exception
            End Try
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Writes one audit row to SYSACTIONLOG. The timestamp comes from the database clock, not the
    ''' client clock.
    ''' </summary>
    Public Sub LogUser(ByVal ActionCode As String, ByVal UserName As String, ByVal Description As String, ByVal SessionID As String, Optional ByVal GhiChu As String = "")
        Try
            ' isAccess picks the SQL dialect. The server branch uses N'' Unicode literals and
            ' getdate(), and the Access branch uses plain literals and now.
            If Not isAccess Then
                ' The statement is built in the member strSQL rather than a local variable. Every
                ' value is escaped with SQLStdString.
                strSQL = "Insert into SYSACTIONLOG(ActionCode,Username,ActionTime,Description,SessionID,GhiChu) Values(N'" & SQLStdString(ActionCode) & "',N'" & _
                    SQLStdString(UserName) & "',getdate(),N'" & SQLStdString(Description) & "',N'" & SQLStdString(SessionID) & "',N'" & SQLStdString(GhiChu) & "')"
            Else
                strSQL = "Insert into SYSACTIONLOG(ActionCode,Username,ActionTime,Description,SessionID,GhiChu) Values('" & SQLStdString(ActionCode) & "','" & _
                    SQLStdString(UserName) & "',now,'" & SQLStdString(Description) & "','" & SQLStdString(SessionID) & "','" & SQLStdString(GhiChu) & "')"

            End If
            SQLExecuteSQL(strSQL, False, "")
        Catch ex As Exception
            Try
                ErrHandle(ex, "LogUser")
            Catch ex1 As Exception
            End Try
        End Try
    End Sub
    ''' <summary>
    ''' Logs the message and stack trace, then shows an error form modally, so the calling code
    ''' waits until the user closes it.
    ''' </summary>
    Public Sub ErrHandle(ByVal ex As Exception, ByVal title As String, Optional ByVal msgError As String = "")
        ErrorLog.WriteToErrorLog(msgError & vbCrLf & ex.Message, ex.StackTrace, title)
        ' f is declared as Object, so ex and msgError are resolved by late binding at run time.
        ' Whichever form IS_EVTARO selects must expose both members.
        Dim f As Object
        If IS_EVTARO Then
            f = New frmErrHandle()
        Else
            f = New frmErrHandle1()
        End If

        f.ex = ex
        f.msgError = msgError
        ' Sets the fonts before ShowDialog so the form opens already styled.
        checkFont()
        SetTitleFont(f, False)
        f.ShowDialog()
    End Sub

    ''' <summary>
    ''' Saves the enterprise and contact values into the UserInfo section of the XML config file in
    ''' the startup folder.
    ''' </summary>
    Public Sub SaveThongTinDN()
        Dim doc As XmlDocument
        Try
            doc = New XmlDocument
            ' Runs before Load, because Load throws when the file does not exist.
            createFileConfigIfNotExists()
            doc.Load(AppStartupPath & "\" & CONFIG_FILE)
            ' Each write changes only the in-memory document. Nothing reaches the disk until the
            ' Save call below.
            writeToFileConfig(doc, CONFIG_NODE_UserInfo & "Key_MADN", Key_MaDN)
            writeToFileConfig(doc, CONFIG_NODE_UserInfo & "Key_TenDN", Key_TenDN)
            writeToFileConfig(doc, CONFIG_NODE_UserInfo & "Key_MADN", Key_MaDN)
            writeToFileConfig(doc, CONFIG_NODE_UserInfo & "Key_TenDN", Key_TenDN)
            writeToFileConfig(doc, CONFIG_NODE_UserInfo & "DiaChiDNGC", Key_DiaChiDNGC)
            writeToFileConfig(doc, CONFIG_NODE_UserInfo & "DTFAXDNGC", Key_DTFAXDNGC)
            writeToFileConfig(doc, CONFIG_NODE_UserInfo & "DiaChiDNGC", Key_DiaChiDNGC)
            writeToFileConfig(doc, CONFIG_NODE_UserInfo & "DTFAXDNGC", Key_DTFAXDNGC)
            writeToFileConfig(doc, CONFIG_NODE_UserInfo & "Key_MADNCurr", Key_MADNCurr)
            writeToFileConfig(doc, CONFIG_NODE_UserInfo & "Key_TenDNCurr", Key_TenDNCurr)
            writeToFileConfig(doc, CONFIG_NODE_UserInfo & "Key_MADN", Key_MaDN)
            writeToFileConfig(doc, CONFIG_NODE_UserInfo & "Key_TenDN", Key_TenDN)
            writeToFileConfig(doc, CONFIG_NODE_UserInfo & "DiaChiDNGCCurr", Key_DiaChiDNGCCurr)
            writeToFileConfig(doc, CONFIG_NODE_UserInfo & "DTFAXDNGCCurr", Key_DTFAXDNGCCurr)
            writeToFileConfig(doc, CONFIG_NODE_UserInfo & "DiaChiDNGC", Key_DiaChiDNGC)
            writeToFileConfig(doc, CONFIG_NODE_UserInfo & "DTFAXDNGC", Key_DTFAXDNGC)
            writeToFileConfig(doc, CONFIG_NODE_UserInfo & "EMail", Key_EMail)
            writeToFileConfig(doc, CONFIG_NODE_UserInfo & "DT_NLH", Key_DT_NLH)
            writeToFileConfig(doc, CONFIG_NODE_UserInfo & "NguoiLH", Key_NguoiLH)
            writeToFileConfig(doc, CONFIG_NODE_UserInfo & "LaDaiLy", Key_LaDaiLy)
            If glbDateStartUse.Trim = "" Then

            End If
            ' Overwrites the config file with every value written above in a single save.
            doc.Save(AppStartupPath & "\" & CONFIG_FILE)

        Catch ex As Exception
            Try
                ErrHandle(ex, "SaveThongTinDN")
            Catch ex1 As Exception
            End Try
        End Try
    End Sub
End Class
