' Loads and persists the application's settings in an XML file at AppStartupPath\CONFIG_FILE, and
' stores "registry" values as elements under Root/REGISTRY in that file. LoadApp reads each
' setting into shared fields, applies defaults, writes some in-memory values back as seeds, and
' saves the file. writeToFileConfig is the one writer used during that load: it creates a missing
' element, and one missing parent level, before saving. RegWriteRegistry and RegReadRegistry agree
' on an upper-cased Root/REGISTRY/KEY/VALUE path. A few helpers turn DBNull or empty values into
' defaults and reorder date strings.
Imports Microsoft.Win32
Imports System.Xml
Imports System.Windows.Forms
Imports System.IO
Partial Public Class clsMyApp
    Inherits clsMyApp_Parent

    Public Sub LoadApp()
        Try
            Dim x As String
            x = ""
            Dim oXmlDoc As New XmlDocument

            ' The file must exist before Load, so it is created first if absent; every read below
            ' uses this one loaded document.
            createFileConfigIfNotExists()
            oXmlDoc.Load(AppStartupPath & "\" & CONFIG_FILE)

            ' The current customs-office fields start from the base ones on every load; they are
            ' not read from the file.
            Key_MaHQCurr = Key_MaHQ
            Key_TenHQCurr = Key_TenHQ
            glbVanUser = readFormFileConfig(oXmlDoc, CONFIG_NODE_Login + "VanUserName")
            Key_MaDN = Trim(readFormFileConfig(oXmlDoc, CONFIG_NODE_UserInfo + "Key_MADN"))
            Key_TenDN = Trim(readFormFileConfig(oXmlDoc, CONFIG_NODE_UserInfo + "Key_TenDN"))

            Key_DiaChiDNGC = Trim(readFormFileConfig(oXmlDoc, CONFIG_NODE_UserInfo + "DiaChiDNGC"))
            Key_DTFAXDNGC = Trim(readFormFileConfig(oXmlDoc, CONFIG_NODE_UserInfo + "DTFAXDNGC"))

            Key_MADNCurr = Trim(readFormFileConfig(oXmlDoc, CONFIG_NODE_UserInfo + "Key_MADNCurr"))
            Key_TenDNCurr = Trim(readFormFileConfig(oXmlDoc, CONFIG_NODE_UserInfo + "Key_TenDNCurr"))
            Key_DiaChiDNGCCurr = Trim(readFormFileConfig(oXmlDoc, CONFIG_NODE_UserInfo + "DiaChiDNGCCurr"))
            Key_DTFAXDNGCCurr = Trim(readFormFileConfig(oXmlDoc, CONFIG_NODE_UserInfo + "DTFAXDNGCCurr"))


            ' For the IVAN, KETXUAT and Key_Start settings a non-empty file value replaces the
            ' field's current value. Otherwise the current field value is written into the file,
            ' and writeToFileConfig saves at once, so a missing node is seeded with whatever
            ' default the field already holds.
            If ((Trim(readFormFileConfig(oXmlDoc, CONFIG_NODE_IVAN + "MaIVAN") & "")) <> "") Then
                MaIVAN = Trim(readFormFileConfig(oXmlDoc, CONFIG_NODE_IVAN + "MaIVAN") & "")
            Else

                writeToFileConfig(oXmlDoc, CONFIG_NODE_IVAN + "MaIVAN", MaIVAN)
            End If

            If ((Trim(readFormFileConfig(oXmlDoc, CONFIG_NODE_IVAN + "TenIVAN") & "")) <> "") Then
                TenIVAN = Trim(readFormFileConfig(oXmlDoc, CONFIG_NODE_IVAN + "TenIVAN") & "")
            Else

                writeToFileConfig(oXmlDoc, CONFIG_NODE_IVAN + "TenIVAN", TenIVAN)
            End If

            If ((Trim(readFormFileConfig(oXmlDoc, CONFIG_NODE_IVAN + "PhienBanIVAN") & "")) <> "") Then
                PhienBanIVAN = Trim(readFormFileConfig(oXmlDoc, CONFIG_NODE_IVAN + "PhienBanIVAN") & "")
            Else

                writeToFileConfig(oXmlDoc, CONFIG_NODE_IVAN + "PhienBanIVAN", PhienBanIVAN)
            End If


            If ((Trim(readFormFileConfig(oXmlDoc, CONFIG_NODE_KETXUAT + "Office2003") & "")) <> "") Then
                isOffic2003 = Trim(readFormFileConfig(oXmlDoc, CONFIG_NODE_KETXUAT + "Office2003") & "")
            Else

                writeToFileConfig(oXmlDoc, CONFIG_NODE_KETXUAT + "Office2003", isOffic2003)
            End If

            If ((Trim(readFormFileConfig(oXmlDoc, CONFIG_NODE_KETXUAT + "TK1_TS_ROW") & "")) <> "") Then
                isTK1_TS_Row = Trim(readFormFileConfig(oXmlDoc, CONFIG_NODE_KETXUAT + "TK1_TS_ROW") & "")
            Else

                writeToFileConfig(oXmlDoc, CONFIG_NODE_KETXUAT + "TK1_TS_ROW", isTK1_TS_Row)
            End If

            If ((Trim(readFormFileConfig(oXmlDoc, "Root/Key_Start") & "")) <> "") Then
                Key_Start = Trim(readFormFileConfig(oXmlDoc, "Root/Key_Start") & "")
            Else

                writeToFileConfig(oXmlDoc, "Root/Key_Start", Key_Start)
            End If

            ' The base and Curr company code and name each fall back on the other, so when only
            ' one of them is set, both end up with the same value. This must run before the
            ' TRINH_KY copies, which take the filled Curr values.
            If Key_MaDN = "" Then
                Key_MaDN = Key_MADNCurr
            End If
            If Key_TenDN = "" Then
                Key_TenDN = Key_TenDNCurr
            End If
            If Key_MADNCurr = "" Then
                Key_MADNCurr = Key_MaDN
            End If
            If Key_TenDNCurr = "" Then
                Key_TenDNCurr = Key_TenDN
            End If
            Key_MaDN_TRINH_KY = Key_MADNCurr
            Key_TenDN_TRINH_KY = Key_TenDNCurr

            ' The Curr address and fax are filled from the base values first, and then the base
            ' values from the Curr ones. Either way, if one side is non-empty both sides hold it
            ' afterwards.
            If Key_DiaChiDNGCCurr = "" Then
                Key_DiaChiDNGCCurr = Key_DiaChiDNGC
            End If
            If Key_DTFAXDNGCCurr = "" Then
                Key_DTFAXDNGCCurr = Key_DTFAXDNGC
            End If

            If Key_DiaChiDNGC = "" Then
                Key_DiaChiDNGC = Key_DiaChiDNGCCurr
            End If
            If Key_DTFAXDNGC = "" Then
                Key_DTFAXDNGC = Key_DTFAXDNGCCurr
            End If

            Key_EMail = readFormFileConfig(oXmlDoc, CONFIG_NODE_UserInfo + "EMail")
            Key_DT_NLH = readFormFileConfig(oXmlDoc, CONFIG_NODE_UserInfo + "DT_NLH")
            Key_NguoiLH = readFormFileConfig(oXmlDoc, CONFIG_NODE_UserInfo + "NguoiLH")
            Key_LaDaiLy = readFormFileConfig(oXmlDoc, CONFIG_NODE_UserInfo + "LaDaiLy")

            ' Empty login values fall back to defaults: database name "KBH", server
            ' glbComputerName, user "sa", application user "Root".
            glbDatabaseName = checkEmtySetDefault(readFormFileConfig(oXmlDoc, CONFIG_NODE_Login + "DataBaseName"), "KBH")
            glbDatabaseServer = checkEmtySetDefault(readFormFileConfig(oXmlDoc, CONFIG_NODE_Login + "DBServerName"), glbComputerName)
            glbDatabaseUser = checkEmtySetDefault(readFormFileConfig(oXmlDoc, CONFIG_NODE_Login + "UserID"), "sa")
            glbUser = checkEmtySetDefault(readFormFileConfig(oXmlDoc, CONFIG_NODE_Login + "gsUserName"), "Root")
            glbDatabaseFile = readFormFileConfig(oXmlDoc, CONFIG_NODE_Login + "txtFileAccess")
            ' The stored password is passed through GiaiMa with Key_MaHoa before it is kept in
            ' glbDatabasePassword.
            glbDatabasePassword = GiaiMa(readFormFileConfig(oXmlDoc, CONFIG_NODE_Login + "txtDatabasePassword"), Key_MaHoa)
            If (glbDatabaseFile = "") Then glbDatabaseFile = "KBH.mdb"
            ' IIf evaluates both branches, so the node is read twice. A blank value gives "7" for
            ' the backup interval and "1" for the reminder; otherwise the untrimmed text is kept.
            Key_KhoangThoiGianBackup = IIf(Trim(readFormFileConfig(oXmlDoc, CONFIG_NODE_Backup + "KhoangThoiGianBackUp")) = "", "7", readFormFileConfig(oXmlDoc, CONFIG_NODE_Backup + "KhoangThoiGianBackUp"))
            Key_NhacNhoBackup = IIf(Trim(readFormFileConfig(oXmlDoc, CONFIG_NODE_Backup + "NhacNhoBackUp")) = "", "1", readFormFileConfig(oXmlDoc, CONFIG_NODE_Backup + "NhacNhoBackUp"))

            glbDateStartUse = readFormFileConfig(oXmlDoc, CONFIG_NODE_Backup + "DateStartUse")
            If (glbDateStartUse = "") Then
            End If
            ' The server addresses are replaced only by a non-empty value, so an empty node leaves
            ' whatever glbIPServer held before this call.
            x = readFormFileConfig(oXmlDoc, CONFIG_NODE_DialUp + "IPServer")
            If (x <> "") Then
                glbIPServer = x
            End If
            x = readFormFileConfig(oXmlDoc, CONFIG_NODE_DialUp + "IPServer_Webservice")
            If (x <> "") Then
                glbIPServer_Webservice = x
            End If
            gsIsProxy = readFormFileConfig(oXmlDoc, CONFIG_NODE_DialUp + "IsProxy")
            gsProxyAdd = readFormFileConfig(oXmlDoc, CONFIG_NODE_DialUp + "ProxyAdd")
            gsProxyPort = readFormFileConfig(oXmlDoc, CONFIG_NODE_DialUp + "ProxyPort")
            gsProxyUser = readFormFileConfig(oXmlDoc, CONFIG_NODE_DialUp + "ProxyUser")
            gsProxyPassWord = readFormFileConfig(oXmlDoc, CONFIG_NODE_DialUp + "ProxyPassWord")
            glbTuDongLayIP = readFormFileConfig(oXmlDoc, CONFIG_NODE_DialUp + "TuDongLayIP")
            If (glbTuDongLayIP = "") Then glbTuDongLayIP = "0"

            gsIsProxyDefault = readFormFileConfig(oXmlDoc, CONFIG_NODE_DialUp + "IsProxyDefault")


            ' The _VNACCS proxy fields are read from the same DialUp nodes as the plain proxy
            ' fields, so both sets start out identical.
            gsIsProxyDefault_VNACCS = readFormFileConfig(oXmlDoc, CONFIG_NODE_DialUp + "IsProxyDefault")
            gsIsProxy_VNACCS = readFormFileConfig(oXmlDoc, CONFIG_NODE_DialUp + "IsProxy")
            gsProxyAdd_VNACCS = readFormFileConfig(oXmlDoc, CONFIG_NODE_DialUp + "ProxyAdd")
            gsProxyPort_VNACCS = readFormFileConfig(oXmlDoc, CONFIG_NODE_DialUp + "ProxyPort")
            gsProxyUser_VNACCS = readFormFileConfig(oXmlDoc, CONFIG_NODE_DialUp + "ProxyUser")
            gsProxyPassWord_VNACCS = readFormFileConfig(oXmlDoc, CONFIG_NODE_DialUp + "ProxyPassWord")
            If (glbTuDongLayIP_VNACCS = "") Then glbTuDongLayIP_VNACCS = "0"

            gsIsProxyDomain_VNACCS = readFormFileConfig(oXmlDoc, CONFIG_NODE_DialUp + "ProxyDomain")
            If gsIsProxyDomain_VNACCS Is Nothing Then
                gsIsProxyDomain_VNACCS = ""
                writeToFileConfig(oXmlDoc, CONFIG_NODE_DialUp + "ProxyDomain", "")
            End If
            ' The plain proxy domain is copied from the _VNACCS value, which the step above has
            ' already turned into a string.
            gsIsProxyDomain = gsIsProxyDomain_VNACCS
            glbShowHuongDanToolTip = readFormFileConfig(oXmlDoc, CONFIG_NODE_ECUSVAR + "ShowHuongDanToolTip")
            If (glbShowHuongDanToolTip = "") Then glbShowHuongDanToolTip = "1"
            glbKey_log = readFormFileConfig(oXmlDoc, CONFIG_NODE_UserInfo + "Key_Log")

            ' A missing or empty isOffice2007 node gives 0; otherwise the text is assigned and
            ' converted implicitly.
            If readFormFileConfig(oXmlDoc, CONFIG_NODE_ECUSVAR + "isOffice2007") = "" Then
                isOffice2007 = 0
            Else
                isOffice2007 = readFormFileConfig(oXmlDoc, CONFIG_NODE_ECUSVAR + "isOffice2007")
            End If

            If (glbKey_INSTALL_DLL_Update = "") Then glbKey_INSTALL_DLL_Update = "29/05/2014"
            ' Only the exact text "0" gives False. Any other value, including an empty or missing
            ' node, makes isAccess True.
            isAccess = IIf(readFormFileConfig(oXmlDoc, CONFIG_NODE_Login + "cboMDS") = "0", False, True)
            ProductKey = readFormFileConfig(oXmlDoc, CONFIG_NODE_Key + "ProductKey")
            ' The final save persists the ProxyDomain node and any seeds added above, and
            ' checkFont runs only after the configuration is loaded.
            oXmlDoc.Save(AppStartupPath & "\" & CONFIG_FILE)
            checkFont()
        Catch ex As Exception
            Try
                ' Any load failure goes to ErrHandle, and an exception raised by ErrHandle itself
                ' is swallowed, so LoadApp never throws.
                ErrHandle(ex, "LoadApp", "")

            Catch exT As Exception

            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Reads from the XML file instead of the Windows registry; Hive is not used. Key and ValueName
    ''' are upper-cased to match the paths RegWriteRegistry creates. A missing node or any error
    ''' returns "".
    ''' </summary>
    Public Function RegReadRegistry(ByVal Hive As RegistryHive, ByVal Key As String, ByVal ValueName As String) As String
        Try
            Dim oDOC As New XmlDocument
            createFileConfigIfNotExists()
            oDOC.Load(AppStartupPath & "\" & CONFIG_FILE)

            ValueName = "Root/REGISTRY/" & UCase(Key) & "/" & UCase(ValueName)
            Dim rootNode As XmlNode = oDOC.SelectSingleNode(ValueName)
            If rootNode IsNot Nothing Then
                Return rootNode.InnerText
            End If
            Return ""
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Reads a binary value from the real registry and returns it as upper-case hex pairs, each
    ''' followed by a space. For example, the bytes 10 and 255 give "0A FF ". Any failure returns
    ''' "".
    ''' </summary>
    Public Function RegReadRegistry_Binary(ByVal Hive As RegistryHive, ByVal Key As String, ByVal ValueName As String) As String
        Dim Reg As RegistryKey
        Dim Result As String
        'Kiem tra Key Hive 
        Reg = Registry.ClassesRoot
        Result = ""
        Dim valueBytes() As Byte = Nothing 'Chi cac gia tri gia nguyen ve kieu Byte() , chuoi mac dinh rong
        Dim hexText As String = ""
        Try
            'Chon Hive
            Select Case Hive
                Case RegistryHive.ClassesRoot : Reg = Registry.ClassesRoot
                Case RegistryHive.CurrentConfig : Reg = Registry.CurrentConfig
                Case RegistryHive.CurrentUser : Reg = Registry.CurrentUser
                Case RegistryHive.DynData : Reg = Registry.DynData
                Case RegistryHive.LocalMachine : Reg = Registry.LocalMachine
                Case RegistryHive.PerformanceData : Reg = Registry.PerformanceData
                Case RegistryHive.Users : Reg = Registry.Users
            End Select

            'Mo Key de doc
            Dim RegKey As RegistryKey = Reg.OpenSubKey(Key)

            'Doc Value cua key
            If Not RegKey Is Nothing Then
                ' A missing key or value leaves valueBytes as Nothing, and a non-binary value fails
                ' the cast; either way the Catch returns "".
                valueBytes = CType(RegKey.GetValue(ValueName), Byte())  'Ép kiểu Byte()
                RegKey.Close()
            End If
            For I As Int64 = 0 To valueBytes.Length - 1
                hexText += String.Format("{0:X2} ", valueBytes(I)) '{0:X2} chuyen so Hex
            Next
            Return hexText
        Catch ex As Exception
            Try
            Catch
            End Try
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Stores Value at Root/REGISTRY/SUBKEYNAME/VALUENAME in the config file, upper-casing each
    ''' name so RegReadRegistry finds it. ParentKeyHive is not used. Returns False on any exception,
    ''' including a file without a Root element, and True after a successful save.
    ''' </summary>
    Public Function RegWriteRegistry(ByVal ParentKeyHive As RegistryHive, ByVal SubKeyName As String, ByVal ValueName As String, ByVal Value As Object) As Boolean
        Try
            Dim oDOC As New XmlDocument
            createFileConfigIfNotExists()
            oDOC.Load(AppStartupPath & "\" & CONFIG_FILE)
            Dim CONFIG_NODE As String = "Root/" & UCase("Registry")
            Dim xroot As XmlNode
            Dim xchild As XmlNode
            xroot = oDOC.SelectSingleNode("Root")
            xchild = oDOC.SelectSingleNode(CONFIG_NODE)
            ' Each level is created only if it is missing, so repeated writes reuse the same
            ' REGISTRY and subkey elements instead of adding duplicates.
            If (xchild Is Nothing) Then
                xchild = oDOC.CreateElement(UCase("Registry"))
                xroot.AppendChild(xchild)
            End If

            CONFIG_NODE = "Root/" & UCase("Registry") & "/" & UCase(SubKeyName)
            xroot = oDOC.SelectSingleNode("Root/" & UCase("Registry"))
            xchild = oDOC.SelectSingleNode(CONFIG_NODE)
            If (xchild Is Nothing) Then
                xchild = oDOC.CreateElement(UCase(SubKeyName))
                xroot.AppendChild(xchild)
            End If

            CONFIG_NODE = "Root/" & UCase("Registry") & "/" & UCase(SubKeyName) & "/" & UCase(ValueName)
            xroot = oDOC.SelectSingleNode("Root/" & UCase("Registry") & "/" & UCase(SubKeyName))
            xchild = oDOC.SelectSingleNode(CONFIG_NODE)
            If (xchild Is Nothing) Then
                xchild = oDOC.CreateElement(UCase(ValueName))
                ' Value is an Object, so assigning it to InnerText relies on an implicit
                ' conversion to String.
                xchild.InnerText = Value
                xroot.AppendChild(xchild)
            Else
                xchild.InnerText = Value
            End If

            oDOC.Save(AppStartupPath & "\" & CONFIG_FILE)

        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function
    ''' <summary>
    ''' DBNull becomes an empty string; any other value goes through CStr.
    ''' </summary>
    Public Function checkNullString(ByVal pr As Object) As String
        checkNullString = ""
        If (IsDBNull(pr)) Then
            checkNullString = ""
        Else
            checkNullString = CStr(pr)
        End If
    End Function
    ''' <summary>
    ''' An empty string is treated as "0", so the result is 0. CInt rounds fractional text to the
    ''' nearest even integer ("2.5" gives 2), and non-numeric text throws.
    ''' </summary>
    Public Function checkNullNumber(ByVal pr As String) As Integer
        checkNullNumber = 0
        If (pr = "") Then pr = CStr(0)
        If (IsDBNull(pr)) Then
            checkNullNumber = "0"
        Else
            checkNullNumber = CInt(pr)
        End If
    End Function
    ''' <summary>
    ''' OrElse matters here: DBNull is tested first, so it is never compared with "". An empty
    ''' string also gives DefaultValue.
    ''' </summary>
    Public Function checkEmtySetDefault(ByVal pr As Object, ByVal DefaultValue As String) As String
        checkEmtySetDefault = ""
        If (IsDBNull(pr) OrElse pr = "") Then
            checkEmtySetDefault = DefaultValue
        Else
            checkEmtySetDefault = CStr(pr)
        End If
    End Function
    ''' <summary>
    ''' Finds each token's position in the upper-cased format and takes the same positions from
    ''' strDate. For "DD/MM/YYYY", the year is taken at index 6 (4 characters), the month at 3 and
    ''' the day at 0, rebuilt as year-month-day for DateValue. A format missing any token gives an
    ''' index of -1, and Substring throws.
    ''' </summary>
    Public Function StringToDate(ByVal strDate As String, ByVal strFormat As String) As Date
        Dim DateString As String
        strFormat = strFormat.ToUpper

        DateString = (strDate.Substring(strFormat.IndexOf("YYYY"), 4)) & "-" & _
                     (strDate.Substring(strFormat.IndexOf("MM"), 2)) & "-" & _
                     (strDate.Substring(strFormat.IndexOf("DD"), 2))

        Return DateValue(DateString)
    End Function
    Public Function StrDateMMDDYYYYToStrDateYYYYMMDD(ByVal strDate As String) As String
        'Bo gio phut giay
        strDate = Strings.Left(strDate, 10)

        Dim ArrStrDate As Array

        'Tach chuoi thanh cac phan
        ArrStrDate = strDate.Split("/")

        ' With an unpadded date, the cut can leave time text in the year part. For example,
        ' "3/7/YYYY h" splits into a year part of 6 characters, so only the first 4 are kept,
        ' giving "YYYY-3-7".
        StrDateMMDDYYYYToStrDateYYYYMMDD = _
            IIf(Len(ArrStrDate(2)) > 4, (ArrStrDate(2).ToString.Substring(0, 4)), ArrStrDate(2)) & "-" & ArrStrDate(0) & "-" & ArrStrDate(1)
    End Function

    ''' <summary>
    ''' Overwrites the config file with a fixed skeleton: BackUp, Login, UserInfo, Key and DialUp
    ''' sections, with backup defaults 7 and 1, cboMDS 0 and TuDongLayIP 1. Sections such as IVAN or
    ''' KETXUAT are not in it; writeToFileConfig adds them when LoadApp seeds them.
    ''' </summary>
    Public Sub CreateEUCSConfig()
        Dim oXmlDoc As New XmlDocument
        Dim Temp As String
        Temp = ""
        Temp = Temp + "<Root>"
        Temp = Temp + "<BackUp>"
        Temp = Temp + "<KhoangThoiGianBackUp>7</KhoangThoiGianBackUp>"
        Temp = Temp + "<NhacNhoBackUp>1</NhacNhoBackUp>"
        Temp = Temp + "<Directory></Directory>"
        Temp = Temp + "<Date></Date>"
        Temp = Temp + "<DateStartUse></DateStartUse>"
        Temp = Temp + "</BackUp>"

        Temp = Temp + "<Login>"
        Temp = Temp + "<cboMDS>0</cboMDS>"
        Temp = Temp + "<DataBaseName></DataBaseName>"
        Temp = Temp + "<DBServerName></DBServerName>"
        Temp = Temp + "<gsUserName></gsUserName>"
        Temp = Temp + "<txtDatabasePassword></txtDatabasePassword>"
        Temp = Temp + " <txtFileAccess></txtFileAccess>"
        Temp = Temp + "<UserID></UserID>"
        Temp = Temp + "<VanUserName></VanUserName>"
        Temp = Temp + "</Login>"

        Temp = Temp + "<UserInfo>"
        Temp = Temp + " <DT_NLH></DT_NLH>"
        Temp = Temp + "<EMail></EMail>"
        Temp = Temp + "<Key_MADN></Key_MADN>"
        Temp = Temp + "<Key_MADNCurr></Key_MADNCurr>"
        Temp = Temp + "<Key_TenDN></Key_TenDN>"
        Temp = Temp + " <Key_TenDNCurr></Key_TenDNCurr>"
        Temp = Temp + "<LaDaiLy></LaDaiLy>"
        Temp = Temp + "<NguoiLH></NguoiLH>"
        Temp = Temp + "</UserInfo>"

        Temp = Temp + "<Key>"
        Temp = Temp + "<ProductKey></ProductKey>"
        Temp = Temp + "</Key>"

        Temp = Temp + "<DialUp>"
        Temp = Temp + "<IPServer></IPServer>"
        Temp = Temp + "<IPServer_Webservice></IPServer_Webservice>"
        Temp = Temp + "<IsProxy></IsProxy>"
        Temp = Temp + "<ProxyAdd></ProxyAdd>"
        Temp = Temp + "<ProxyPort></ProxyPort>"
        Temp = Temp + "<ProxyUser></ProxyUser>"
        Temp = Temp + "<ProxyPassWord></ProxyPassWord>"
        Temp = Temp + "<TuDongLayIP>1</TuDongLayIP>"
        Temp = Temp + "</DialUp>"

        Temp = Temp + "</Root>"

        oXmlDoc.LoadXml(Temp)
        oXmlDoc.Save(AppStartupPath & "\" & CONFIG_FILE)
    End Sub

    ''' <summary>
    ''' Sets the text of the element at path nameNode and saves straight to the config file,
    ''' whatever file oXml was loaded from. Any exception is swallowed, so a failed write leaves no
    ''' trace.
    ''' </summary>
    Public Sub writeToFileConfig(ByVal oXml As XmlDocument, ByVal nameNode As String, ByVal valueNode As String)
        Dim oXmlNode As XmlNode = Nothing
        Dim oXmlNodeRoot As XmlNode = Nothing
        Dim oXmlNodeParent As XmlNode = Nothing
        Try
            oXmlNode = oXml.SelectSingleNode(nameNode)
            Dim path As String
            Dim strArray() As String
            If (oXmlNode Is Nothing) Then
                path = nameNode
                strArray = Split(path, "/")
                ' The last path segment becomes the new element's name, and the rest of the path
                ' is its parent. For example, "Root/IVAN/MaIVAN" gives element "MaIVAN" under
                ' "Root/IVAN".
                nameNode = strArray(UBound(strArray))
                path = Replace(path, "/" & nameNode, "")
                oXmlNode = oXml.CreateNode(XmlNodeType.Element, nameNode, "")

                oXmlNode.InnerText = valueNode
                oXmlNodeParent = oXml.SelectSingleNode(path)
                ' A missing parent is created directly under Root, named by the path with "Root/"
                ' removed. This handles only one missing level below Root, such as creating IVAN
                ' for "Root/IVAN/MaIVAN".
                If (oXmlNodeParent Is Nothing) Then
                    oXmlNodeRoot = oXml.SelectSingleNode("Root")
                    oXmlNodeParent = oXml.CreateNode(XmlNodeType.Element, Replace(path, "Root/", ""), "")
                    oXmlNodeRoot.AppendChild(oXmlNodeParent)
                End If
                oXmlNodeParent.AppendChild(oXmlNode)
                oXml.Save(AppStartupPath & "\" & CONFIG_FILE)
            Else
                oXmlNode.InnerText = valueNode
                oXml.Save(AppStartupPath & "\" & CONFIG_FILE)
            End If
        Catch ex As Exception

        End Try
    End Sub

End Class
