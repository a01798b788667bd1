' Provides shared helpers on the application class: settings kept as rows of the SYSPARA table
' keyed by Code, machine-wide settings kept under a fixed LocalMachine registry path, XML text
' escaping, character-whitelist checks, and deletion of a declaration. The validators load the XML
' template named after the operation code and walk its Field nodes. They read each field's value
' from the passed datasets, test fields of one declared type against a whitelist, and collect the
' names of failing fields or their text boxes. The Set methods reuse the Get query and add a keyed
' row when none exists before calling SQLUpdateDataset. DeleteToKhai removes a declaration and its
' dependent rows in one transaction on the shared connection.
Imports System.Data.SqlClient
Imports System
Imports Microsoft.VisualBasic
Imports Microsoft.Win32

Partial Public Class clsMyApp
    Inherits clsMyApp_Parent
    ''' <summary>
    ''' Members are numbered from 1, so a variable of this type left at its default of 0 matches no
    ''' member.
    ''' </summary>
    Enum MyDataType
        StringType = 1
        NumericType = 2
        DateType = 3
        NumericType0 = 4
    End Enum
    Enum TypeExecuteSQL
        ExecuteScalar = 1
        ExecuteNonQuery = 2
        ExecuteReturnDataset = 3
        ExecuteReturnDatatable = 4
    End Enum
    ''' <summary>
    ''' Values are grouped by hundreds, and the last digits pair with the name suffix: x01 with _HD,
    ''' x02 with _SP, x03 with _NPL, x04 with _TB and x05 with _HM. For example, 502 and 102 both
    ''' carry the _SP suffix.
    ''' </summary>
    Enum LOAI_PHU_KIEN
        PK_BO_SUNG_SP = 802
        PK_BO_SUNG_NPL = 803
        PK_BO_SUNG_TB = 804
        PK_BO_SUNG_HM = 805
        PK_SUA_HD = 501
        PK_SUA_SP = 502
        PK_SUA_NPL = 503
        PK_SUA_TB = 504
        PK_SUA_HM = 505
        PK_HUY_SP = 102
        PK_HUY_NPL = 103
        PK_HUY_TB = 104
        PK_HUY_HM = 105
        PK_HUY_HD = 101
        PK_GIA_HAN_HD = 201
    End Enum
    ''' <summary>
    ''' These values 501 to 506 overlap the 5xx values of LOAI_PHU_KIEN, so a bare integer cannot
    ''' show which enum it came from; convert it with the intended enum type.
    ''' </summary>
    Enum LOAI_PHU_KIEN_TK
        PK_TK_SUA_NGAYTK = 501
        PK_TK_SUA_HD = 502
        PK_TK_SUA_MA = 503
        PK_TK_SUA_LUONG = 504
        PK_TK_SUA_DVT = 505
        PK_TK_SUA_NUOC = 506
    End Enum
    ''' <summary>
    ''' Returns isAccess unchanged and shows the warning only when it is True, so callers should
    ''' stop the action on a True result.
    ''' </summary>
    Function checkRunAccess() As Boolean
        checkRunAccess = isAccess
        If isAccess Then
            MsgBox("Không thể thực hiện chức năng này." & ControlChars.CrLf & "Bạn phải dùng phiên bản đầy đủ để thực hiện chức năng này!", 0, 0)
        End If
    End Function
    'Hàm lấy dữ liệu bảng Sysparam
    Public Function GetSYSPARA_String(ByVal strCode As String) As String
        Dim dsSysPara As DataSet
        Dim str As String
        ' Single quotes in the code are doubled so it stays inside the SQL literal; for example,
        ' O'K is sent as 'O''K'.
        dsSysPara = SQLOpenDataSet("SELECT * FROM  SYSPARA WHERE Code='" & Replace(strCode, "'", "''") & "' ", "SYSPARA", False, "")
        ' A missing Code returns an empty string, which callers cannot tell apart from a stored
        ' empty value.
        If dsSysPara.Tables(0).Rows.Count = 0 Then
            Return ""
        End If
        ' If several rows share the Code, only the first one is read.
        str = dsSysPara.Tables(0).Rows(0)("ECUSString")
        dsSysPara = Nothing
        Return str
    End Function
    'Hàm lưu dữ liệu bảng sysparam
    Public Sub SetSYSPARA_String(ByVal strCode As String, ByVal stringValue As String)
        Dim dsSysPara As DataSet
        dsSysPara = SQLOpenDataSet("SELECT * FROM  SYSPARA WHERE Code='" & Replace(strCode, "'", "''") & "' ", "SYSPARA", False, "")
        ' When no row exists, an empty row is appended and given the Code, so one call covers both
        ' insert and update.
        If dsSysPara.Tables(0).Rows.Count = 0 Then
            dsSysPara.Tables(0).Rows.Add()
            dsSysPara.Tables(0).Rows(0)("Code") = strCode
        End If
        dsSysPara.Tables(0).Rows(0)("ECUSString") = stringValue
        ' The dataset goes back to SQLUpdateDataset with the same SELECT text that loaded it.
        SQLUpdateDataset("SELECT * FROM  SYSPARA WHERE Code='" & Replace(strCode, "'", "''") & "' ", "SYSPARA", dsSysPara, False, False, "")
        dsSysPara = Nothing
    End Sub
    Public Function GetSYSPARA_Number(ByVal strCode As String) As Double
        Dim dsSysPara As DataSet
        Dim number As Double
        dsSysPara = SQLOpenDataSet("SELECT * FROM  SYSPARA WHERE Code='" & Replace(strCode, "'", "''") & "' ", "SYSPARA", False, "")
        ' A missing Code reads as 0, the same as a stored zero.
        If dsSysPara.Tables(0).Rows.Count = 0 Then
            Return 0
        End If
        number = dsSysPara.Tables(0).Rows(0)("ECUSNumber")
        dsSysPara = Nothing
        Return number
    End Function
    ''' <summary>
    ''' The value arrives as a String and is assigned to the numeric column, which leaves the
    ''' conversion to that column's data type.
    ''' </summary>
    Public Sub SetSYSPARA_Number(ByVal strCode As String, ByVal stringValue As String)
        Dim dsSysPara As DataSet
        dsSysPara = SQLOpenDataSet("SELECT * FROM  SYSPARA WHERE Code='" & Replace(strCode, "'", "''") & "' ", "SYSPARA", False, "")
        If dsSysPara.Tables(0).Rows.Count = 0 Then
            dsSysPara.Tables(0).Rows.Add()
            dsSysPara.Tables(0).Rows(0)("Code") = strCode
        End If
        dsSysPara.Tables(0).Rows(0)("ECUSNumber") = stringValue
        SQLUpdateDataset("SELECT * FROM  SYSPARA WHERE Code='" & Replace(strCode, "'", "''") & "' ", "SYSPARA", dsSysPara, False, False, "")
        dsSysPara = Nothing
    End Sub

    ''' <summary>
    ''' Trims the input and passes it through FontUnicode2TCVN, then replaces the five XML special
    ''' characters with entities; for example, a&lt;b &amp; 'c' becomes a&amp;lt;b &amp;amp;
    ''' &amp;apos;c&amp;apos;.
    ''' </summary>
    Function MsgXMLData2TCVN(ByVal Value As String) As String
        Dim S As String = FontUnicode2TCVN(Trim(Value))
        ' Ampersands are escaped first so the entities added below keep their own "&". For
        ' example, "a<b" becomes "a&lt;b", but escaping "&" later would give "a&amp;lt;b".
        S = Replace(S, "&", "&amp;")
        S = Replace(S, ">", "&gt;")
        S = Replace(S, "<", "&lt;")
        S = Replace(S, "'", "&apos;")
        S = Replace(S, Chr(34), "&quot;")
        MsgXMLData2TCVN = S
    End Function
    ''' <summary>
    ''' Writes under Software\&lt;fixed folder&gt;\AppName\Section in LocalMachine. Value is turned
    ''' into text with CStr, and the Boolean result of the write is not passed back to the caller.
    ''' </summary>
    Public Sub SaveSetHLM(ByVal AppName As String, ByVal Section As String, ByVal Key As String, ByVal Value As Object)
        RegWriteRegistryWin(RegistryHive.LocalMachine, "Software\EVTARO\" & AppName & "\" & Section, Key, CStr(Value))
    End Sub
    'Load cau hinh chung cho ca may
    Public Function GetSetHLM(ByVal sAppName As String, ByVal sSection As String, ByVal sKey As String, Optional ByVal sDefault As String = "") As String
        Dim S As String
        ' The path is built the same way as in SaveSetHLM, so values saved there are found here.
        S = RegReadRegistryWin(RegistryHive.LocalMachine, "Software\EVTARO\" & sAppName & "\" & sSection, sKey)

        ' A missing key, an empty value and a read error all come back from RegReadRegistryWin as
        ' "", so each of these yields sDefault.
        If S = "" Then S = sDefault
        Return S
    End Function
    ''' <summary>
    ''' Maps the hive enum to its root key, opens the subkey read-only and returns the named value.
    ''' A missing subkey gives "", and any exception is reported through ErrHandle before "" is
    ''' returned.
    ''' </summary>
    Function RegReadRegistryWin(ByVal Hive As RegistryHive, ByVal SubKeyName As String, ByVal ValueName As String) As String
        Try
            ' Initialize to default value.
            Dim keyParent As RegistryKey = Registry.ClassesRoot
            Dim valueReturn As String = ""

            ' Open the parent key from the specified hive.
            Select Case Hive
                ' A hive value not listed here keeps the ClassesRoot default set above.
                Case RegistryHive.ClassesRoot
                    keyParent = Registry.ClassesRoot
                Case RegistryHive.CurrentConfig
                    keyParent = Registry.CurrentConfig
                Case RegistryHive.CurrentUser
                    keyParent = Registry.CurrentUser
                Case RegistryHive.DynData
                    keyParent = Registry.DynData
                Case RegistryHive.LocalMachine
                    keyParent = Registry.LocalMachine
                Case RegistryHive.PerformanceData
                    keyParent = Registry.PerformanceData
                Case RegistryHive.Users
                    keyParent = Registry.Users
            End Select

            ' Open the specified subkey.
            Dim keySub As RegistryKey = keyParent.OpenSubKey(SubKeyName)
            ' A subkey that does not exist leaves valueReturn at "" and opens nothing, so nothing
            ' needs closing.
            If Not keySub Is Nothing Then
                ' Read the registry value.
                valueReturn = keySub.GetValue(ValueName)
                keySub.Close()
            End If

            ' Return the registry value.
            RegReadRegistryWin = valueReturn
        Catch ex As Exception
            ' Reporting is wrapped in its own Try so that a failure inside ErrHandle cannot
            ' escape, and the function still returns "".
            Try
                ErrHandle(ex, "RegReadRegistryWin", "")
            Catch ex1 As Exception

            End Try
            RegReadRegistryWin = ""
        End Try


    End Function
    ''' <summary>
    ''' Opens the subkey with write access, creating it when it is missing, and stores the value.
    ''' Writing under LocalMachine usually needs elevated rights on Windows. Any exception is
    ''' reported and the function returns False.
    ''' </summary>
    Function RegWriteRegistryWin(ByVal ParentKeyHive As RegistryHive, _
               ByVal SubKeyName As String, _
               ByVal ValueName As String, _
               ByVal Value As Object) As Boolean

        Try
            ' Open the specified subkey with write access.
            Dim keyParent As RegistryKey = Registry.ClassesRoot

            ' Uses the same hive mapping as RegReadRegistryWin, so a hive value not listed falls
            ' back to ClassesRoot.
            Select Case ParentKeyHive
                Case RegistryHive.ClassesRoot
                    keyParent = Registry.ClassesRoot
                Case RegistryHive.CurrentConfig
                    keyParent = Registry.CurrentConfig
                Case RegistryHive.CurrentUser
                    keyParent = Registry.CurrentUser
                Case RegistryHive.DynData
                    keyParent = Registry.DynData
                Case RegistryHive.LocalMachine
                    keyParent = Registry.LocalMachine
                Case RegistryHive.PerformanceData
                    keyParent = Registry.PerformanceData
                Case RegistryHive.Users
                    keyParent = Registry.Users
            End Select

            ' The True argument asks for write access; without it, SetValue below would be
            ' refused.
            Dim keySub As RegistryKey = keyParent.OpenSubKey(SubKeyName, True)

            ' If the SubKey wasn't found, create it.
            If keySub Is Nothing Then keySub = keyParent.CreateSubKey(SubKeyName)

            ' Save the value.
            keySub.SetValue(ValueName, Value)
            keySub.Close()

            ' Signal success.
            RegWriteRegistryWin = True

        Catch ex As Exception
            ' Errors raised while reporting are swallowed so the caller still receives False.
            Try
                ErrHandle(ex, "RegWriteRegistryWin", "")
            Catch ex1 As Exception

            End Try
            ' Signal failure.
            RegWriteRegistryWin = False
        End Try
    End Function

    ''' <summary>
    ''' With Master non-empty, checks every row of dshang against the Root/Items_Detail/Items/Field
    ''' entries and records field names. Otherwise it checks the first row of dsTokhai against
    ''' Root/Items/Field and records the names of matching "txt" controls on frm. Only fields of
    ''' type "an" are tested. If an exception occurs, the result stays at the function default of
    ''' Nothing.
    ''' </summary>
    Function isValide_an(ByVal dsTokhai As DataSet, ByVal dshang As DataSet, ByVal MA_NGHIEP_VU As String, ByVal frm As Form, Optional ByVal Master As String = "") As String()
        Dim ctr As Object, i, j As Integer : j = 0
        Dim Fieldname, fieldtype, str As String
        Dim docXML As New Xml.XmlDocument()
        ' The array has 101 slots, indices 0 to 100. Unused slots stay Nothing, so the filled
        ' entries are those before the first Nothing.
        Dim errCol() As String = New String((100)) {}
        Dim j_count As Integer = 0
        Dim rootNode As Xml.XmlNode
        Try
            docXML = getContentFileXML(glbTemplateXML_Path & "\EDI_" & MA_NGHIEP_VU & ".xml")
            ' Master is only tested for being non-empty; its content is not used.
            If Not Master = "" Then
                rootNode = docXML.SelectSingleNode("Root/Items_Detail")
                ' When the template has no Items_Detail node, the array is returned with no
                ' entries filled.
                If Not rootNode Is Nothing Then
                    For i = 0 To dshang.Tables(0).Rows.Count - 1
                        Dim nodeF As Xml.XmlNode
                        For Each nodeF In docXML.SelectNodes("Root/Items_Detail/Items/Field")
                            Fieldname = nodeF.SelectSingleNode("Name").InnerText
                            fieldtype = nodeF.SelectSingleNode("Type").InnerText
                            ' Appending "" turns a DBNull cell into an empty string, which passes
                            ' the check. A field missing from the table throws instead, and the
                            ' Catch handles it.
                            str = dshang.Tables(0).Rows(i).Item(Fieldname) & ""
                            If fieldtype = "an" Then
                                If Not isCheck_Kytu_an(str) Then
                                    ' The same field name is added once for each failing row; two
                                    ' bad rows in field X give X twice.
                                    errCol(j_count) = Fieldname
                                    j_count = j_count + 1
                                End If
                            End If
                        Next
                    Next
                End If
            Else
                Dim nodeF As Xml.XmlNode
                For Each nodeF In docXML.SelectNodes("Root/Items/Field")
                    Fieldname = nodeF.SelectSingleNode("Name").InnerText
                    fieldtype = nodeF.SelectSingleNode("Type").InnerText
                    str = dsTokhai.Tables(0).Rows(0).Item(Fieldname) & ""
                    If fieldtype = "an" Then
                        If Not isCheck_Kytu_an(str) Then
                            ' A failing field with no "txt" + field name control on the form is
                            ' not recorded at all.
                            ctr = FindControlInForm(frm.Controls, "txt" & Fieldname)
                            If Not ctr Is Nothing Then
                                errCol(j_count) = ctr.Name
                                j_count = j_count + 1
                            End If
                        End If
                    End If
                Next
            End If
            isValide_an = errCol
        Catch ex As Exception
            Try
                ErrHandle(ex, "isValide_an", "")
            Catch ex1 As Exception
            End Try
        End Try
    End Function

    ''' <summary>
    ''' Works like the master branch of isValide_an, but tests fields of type "v" with
    ''' isCheck_Kytu_V. The Master argument is not read.
    ''' </summary>
    Function isValide_V(ByVal dsTokhai As DataSet, ByVal MA_NGHIEP_VU As String, ByVal frm As Form, Optional ByVal Master As String = "") As String()
        Dim ctr As Object, j As Integer : j = 0
        Dim Fieldname, fieldtype, str As String
        Dim docXML As New Xml.XmlDocument()
        Dim errCol() As String = New String((100)) {}
        Dim j_count As Integer = 0
        Try
            docXML = getContentFileXML(glbTemplateXML_Path & "\EDI_" & MA_NGHIEP_VU & ".xml")

            Dim nodeF As Xml.XmlNode
            For Each nodeF In docXML.SelectNodes("Root/Items/Field")
                Fieldname = nodeF.SelectSingleNode("Name").InnerText
                fieldtype = nodeF.SelectSingleNode("Type").InnerText
                str = dsTokhai.Tables(0).Rows(0).Item(Fieldname) & ""
                If fieldtype = "v" Then
                    If Not isCheck_Kytu_V(str) Then
                        ctr = FindControlInForm(frm.Controls, "txt" & Fieldname)
                        If Not ctr Is Nothing Then
                            errCol(j_count) = ctr.Name
                            j_count = j_count + 1
                        End If
                    End If
                End If
            Next
            isValide_V = errCol
        Catch ex As Exception
            Try
                ErrHandle(ex, "isValide_an", "")
            Catch ex1 As Exception
            End Try
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when every character of Data appears in the whitelist re. An empty string
    ''' returns True, and so does Nothing, because VB compares Nothing equal to "". For example,
    ''' "AB1" passes and "Ab" fails at 'b'.
    ''' </summary>
    Function isCheck_Kytu_an(ByVal Data As String) As Boolean
        Try
            Dim kq As Boolean = True
            ' Only membership matters, because IndexOf is the sole use of this string; the order
            ' and any repeats of its characters have no effect.
            Dim re As String = " 0" & "@P" & "!1" & "AQ" & "2B" & "R#" & "3C" & "S4" & "DT" & "%5" & "EU" & "&6" & "FV" & "'7" & "GW" & "(8" & "HX" & ")9" & "IY" & "*:" & "JZ" & "+;" & "K" & ",<" & "L\" & "-=" & "M" & ".>" & "N/" & "?O" & "'" & Chr(34) & "'"

            If Data = "" Then
                Return True
            Else
                Dim index As Integer
                For i As Integer = 0 To Data.Length - 1
                    ' IndexOf(Char) compares ordinally, so letter case and the exact code point
                    ' must match.
                    index = re.IndexOf(Data.Chars(i))
                    If index < 0 Then
                        Return False
                    End If
                Next
                Return kq
            End If
        Catch ex As Exception
            Try
                ErrHandle(ex, "isCheck_Kytu_an", "")
            Catch ex1 As Exception
            End Try
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Gathers each character of Data that is missing from the same whitelist as isCheck_Kytu_an,
    ''' then removes every occurrence of each from Data. For example, "Ab1" collects 'b' and returns
    ''' "A1".
    ''' </summary>
    Function Replace_Kytu_an(ByVal Data As String) As String
        Try
            Dim re As String = " 0" & "@P" & "!1" & "AQ" & "2B" & "R#" & "3C" & "S4" & "DT" & "%5" & "EU" & "&6" & "FV" & "'7" & "GW" & "(8" & "HX" & ")9" & "IY" & "*:" & "JZ" & "+;" & "K" & ",<" & "L\" & "-=" & "M" & ".>" & "N/" & "?O" & "'" & Chr(34) & "'"
            Dim data_return(35) As String
            Dim j As Integer = 0
            ' Both an empty string and Nothing return "".
            If Data = "" Then
                Return ""
            End If
            Dim index As Integer
            For i As Integer = 0 To Data.Length - 1
                index = re.IndexOf(Data.Chars(i))
                If index < 0 Then
                    data_return(j) = Data(i)
                    j = j + 1
                End If
            Next
            If j > 0 Then
                For i As Integer = 0 To data_return.Length - 1
                    ' The Trim test skips the unused slots, because Trim(Nothing) is empty;
                    ' repeated characters are removed again harmlessly.
                    If Trim(data_return(i)) <> "" Then
                        Data = Data.Replace(data_return(i), "")
                    End If
                Next
            End If
            Return Data
        Catch ex As Exception
            Try
                ErrHandle(ex, "isCheck_Kytu_an", "")
            Catch ex1 As Exception

            End Try
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Applies the same membership test as isCheck_Kytu_an, but with a wider whitelist that also
    ''' holds lowercase and accented letters. For example, "ab" passes here but fails
    ''' isCheck_Kytu_an.
    ''' </summary>
    Function isCheck_Kytu_V(ByVal Data As String) As Boolean
        Try
            Dim kq As Boolean = True
            Dim re As String = "0@P`p!1AQaq'" & Chr(34) & "'2BRbr#3CScs$4DTdt%5EUeu&6FVfv7GWgw(8HXhx)9IYiy*:JZjz+;K[k{ắếỏởữ ,<L\l|-=M]m}.>N^n~/?O_oÀàÁáÂÒâÒÃÓãÓÔÔÕÕÈèÉÙéùÙÊÚêÚÌìÍÝíÝĐđƠươĂăĨĨŨũƯ" & Chr(34) & "ẮẾỎỞỮẠẰỀỐỠỰạằềốỡựẢẲỂỒỢỲảẳểồợỳẤẴỄỔỤỴấẵễổóụỵẦẶỆỖúỦỶầặệỗủỷẨẸỈỘỨỸẩẹỉộứỹẪẺỊỚỪẫẻịớừẬẼỌỜỬậẽọờửáàảãạăắằẳẵặâấầẩẫậéèẻẽẹêếềểễệíìỉĩịóòỏõọôốồổỗộơớờởỡợúùủũụưứừửữựýỳỷỹỵđÁÀẢÃẠĂẮẰẲẴẶÂẤẦẨẪẬÉÈẺẼẸÊẾỀỂỄỆÍÌỈĨỊÓÒỎÕỌÔỐỒỔỖỘƠỚỜỞỠỢÚÙỦŨỤƯỨỪỬỮỰÝỲỶỸỴĐÐ"
            If Data = "" Then
                Return True
            Else
                Dim index As Integer
                For i As Integer = 0 To Data.Length - 1
                    index = re.IndexOf(Data.Chars(i))
                    If index < 0 Then
                        Return False
                    End If
                Next
                Return kq
            End If
        Catch ex As Exception
            Try
                ErrHandle(ex, "isCheck_Kytu_an", "")
            Catch ex1 As Exception
            End Try
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes characters outside the wider whitelist, using the same collect-then-replace steps as
    ''' Replace_Kytu_an with room for 201 collected characters.
    ''' </summary>
    Function Replace_Kytu_V(ByVal Data As String) As String
        Try
            Dim data_return(200) As String
            ' This whitelist is kept separately from the one in isCheck_Kytu_V, so a change to one
            ' needs the same change to the other for the check and the cleanup to agree.
            Dim re As String = "0@P`p!1AQaq'" & Chr(34) & "'2BRbr#3CScs$4DTdt%5EUeu&6FVfv7GWgw(8HXhx)9IYiy*:JZjz+;K[k{ắếỏởữ ,<L\l|-=M]m}.>N^n~/?O_oÀàÁáÂÒâÒÃÓãÓÔÔÕÕÈèÉÙùéÙÊÚêÚÌìÍÝíÝĐđƠươĂăĨĨŨũƯ" & Chr(34) & "ẮẾỎỞỮẠẰỀỐỠỰạằềốỡựẢẲỂỒỢỲảẳểồợỳẤẴỄỔóỤỴấẵễổụỵẦẶỆỖỦúỶầặệỗủỷẨẸỈỘỨỸẩẹỉộứỹẪẺỊỚỪẫẻịớừẬẼỌỜỬậẽọờửáàảãạăắằẳẵặâấầẩẫậéèẻẽẹêếềểễệíìỉĩịóòỏõọôốồổỗộơớờởỡợúùủũụưứừửữựýỳỷỹỵđÁÀẢÃẠĂẮẰẲẴẶÂẤẦẨẪẬÉÈẺẼẸÊẾỀỂỄỆÍÌỈĨỊÓÒỎÕỌÔỐỒỔỖỘƠỚỜỞỠỢÚÙỦŨỤƯỨỪỬỮỰÝỲỶỸỴĐÐ"
            Dim j As Integer = 0
            If Data = "" Then
                Return ""
            End If
            Dim index As Integer
            For i As Integer = 0 To Data.Length - 1
                index = re.IndexOf(Data.Chars(i))
                If index < 0 Then
                    data_return(j) = Data(i)
                    j = j + 1
                End If
            Next
            If j > 0 Then
                For i As Integer = 0 To data_return.Length - 1
                    If Trim(data_return(i)) <> "" Then
                        Data = Data.Replace(data_return(i), "")
                    End If
                Next
            End If
            Return Data
        Catch ex As Exception
            Try
                ErrHandle(ex, "isCheck_Kytu_an", "")
            Catch ex1 As Exception
            End Try
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds one SQL batch that deletes dependent rows first, then the DTOKHAIMD header, and then
    ''' appends a log row. It runs the batch inside a transaction on glbConn and returns True only
    ''' after a commit.
    ''' </summary>
    Function DeleteToKhai(ByVal DtokhaiMDID As String, Optional ByVal IsGiaCong As Boolean = False) As Boolean
        Dim kq As Boolean = False
        ' The id is joined into the SQL as a bare number, so a non-numeric value such as "12a"
        ' returns False before any transaction starts.
        If Not IsNumeric(DtokhaiMDID) Then Return False
        Dim t As Data.Common.DbTransaction = Nothing
        Try
            Dim sExc As String = String.Empty
            Dim rowaffect As Long
            t = glbConn.BeginTransaction()
            ' Dependent tables are cleared before DTOKHAIMD, the last one in this batch, so no row
            ' still points at the header when it is removed.
            sExc &= "DELETE DHANGMDDK WHERE [_DTOKHAIMDID] = " & DtokhaiMDID & vbCrLf
            sExc &= "DELETE DTOKHAIMD_VNACCS WHERE [_DTOKHAIMDID] = " & DtokhaiMDID & vbCrLf
            sExc &= "DELETE DTOKHAIMD_VNACCS2 WHERE [_DTOKHAIMDID] = " & DtokhaiMDID & vbCrLf
            ' This subquery finds detail rows through DCHUNGTUBS_AMA, so it must run before the
            ' next line deletes those header rows.
            sExc &= "DELETE DChungTuBS_AMA_ChiTiet WHERE DCHUNGTUBS_AMAID IN (SELECT DCHUNGTUBS_AMAID FROM DCHUNGTUBS_AMA WHERE [_DTOKHAIMDID] = " & DtokhaiMDID & ")" & vbCrLf
            sExc &= "DELETE DCHUNGTUBS_AMA WHERE [_DTOKHAIMDID] = " & DtokhaiMDID & vbCrLf
            sExc &= "DELETE DChungTuKem_CHI_TIET WHERE DChungTuKemID IN (SELECT DChungTuKemID FROM DChungTuKem WHERE [_DTOKHAIMDID] = " & DtokhaiMDID & ")" & vbCrLf
            sExc &= "DELETE DChungTuKem WHERE [_DTOKHAIMDID] = " & DtokhaiMDID & vbCrLf

            'Xoa hoa don thuong mai
            sExc &= "DELETE DHoaDonTM_CHI_TIET WHERE DHoaDonTMID IN (SELECT DHoaDonTMID FROM DToKhaiMD_HoaDonTM WHERE [_DTOKHAIMDID] = " & DtokhaiMDID & ")" & vbCrLf
            ' Both invoice deletes look up ids through DToKhaiMD_HoaDonTM; that link table is only
            ' read here and its rows are not in this batch.
            sExc &= "DELETE DHoaDonTM WHERE DHoaDonTMID IN (SELECT DHoaDonTMID FROM DToKhaiMD_HoaDonTM WHERE [_DTOKHAIMDID] = " & DtokhaiMDID & ")" & vbCrLf

            ' This table is matched on ChungTuID rather than on _DTOKHAIMDID.
            sExc &= "DELETE DMsg_Out_REP WHERE ChungTuID = " & DtokhaiMDID & vbCrLf

            ' These two tables are cleared only for declarations flagged as IsGiaCong.
            If IsGiaCong = True Then
                sExc &= "DELETE CHUNG_TU_CU WHERE DNPLCU_TKID IN (SELECT DNPLCU_TKID FROM DNPLCU_TK WHERE [_DTOKHAIMDID] = " & DtokhaiMDID & ")"
                sExc &= "DELETE DNPLCU_TK WHERE [_DTOKHAIMDID] = " & DtokhaiMDID & vbCrLf
            End If
            sExc &= "DELETE DTOKHAIMD WHERE [_DTOKHAIMDID] = " & DtokhaiMDID & vbCrLf
            ' The log insert is part of the same batch and transaction, so it is committed or
            ' rolled back together with the deletes; Now() is formatted with the current culture.
            sExc &= String.Format("INSERT INTO SYSUSERLOG(UserName, ThaoTac, MucViec, ChungTu, ThoiGian, GhiChu, PCName) VALUES ('{0}',N'{1}',N'{2}','{3}','{4}','','{5}')", Replace(glbUser, "'", "''"), "Xóa thông tin tờ khai", "Import dữ liệu tờ khai", DtokhaiMDID, Now(), "")
            rowaffect = SQLExecuteSQLNonQuery(sExc, t, False, "")
            ' A negative count from SQLExecuteSQLNonQuery is treated as failure, and the whole
            ' batch is rolled back.
            If rowaffect >= 0 Then
                kq = True
                t.Commit()
            Else
                t.Rollback()
            End If
        Catch ex As Exception
            ' t is still Nothing when BeginTransaction itself fails, so the rollback is skipped in
            ' that case.
            If Not t Is Nothing Then t.Rollback()
            ErrHandle(ex, "DeleteToKhai", "")
        End Try
        Return kq
    End Function
    ''' <summary>
    ''' Reads the current user's decimal separator from Control Panel\International\sDecimal and
    ''' returns True only when it is "."; "," gives False, and so does any read error.
    ''' </summary>
    Function checkDecimalNumber() As Boolean
        Try
            Dim decimalSeparator As String = RegReadRegistryK3(RegistryHive.CurrentUser, "Control Panel\International", "sDecimal")
            If decimalSeparator <> "." Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
