Imports System.Data.Common
Imports System.Xml
Imports Microsoft.Win32

''' <summary>
''' Shared state of clsMyApp: connections, login settings, config file paths, company and
''' customs office details and the other settings that LoadApp fills.
''' </summary>
Public Class clsMyApp_Parent
    'Kết nối CSDL
    Public glbConn As DbConnection
    Public glbCommand As DbCommand
    Public glbDataAdapter As DbDataAdapter
    Public glbBuilder As DbCommandBuilder
    Public glbIsConnnected As Boolean = False
    ''' <summary>
    ''' A second set of the same four connection objects and flag as above; nothing shown ties it to
    ''' the first set.
    ''' </summary>
    Public glbConnK3 As DbConnection
    Public glbCommandK3 As DbCommand
    Public glbDataAdapterK3 As DbDataAdapter
    Public glbBuilderK3 As DbCommandBuilder
    Public glbIsConnnectedK3 As Boolean = False
    ''' <summary>
    ''' LogUser picks its insert syntax from this flag. With the default False it uses N'' literals
    ''' and getdate(); True switches to plain literals and now.
    ''' </summary>
    Public isAccess As Boolean = False
    ''' <summary>
    ''' LogUser builds its insert statement in this shared field rather than in a local, so the text
    ''' stays here after the call.
    ''' </summary>
    Public strSQL As String = ""

    'Thông tin đăng nhập
    Public glbDatabaseServer As String = ""
    Public glbDatabaseName As String = ""
    Public glbDatabaseUser As String = ""
    Public glbDatabasePassword As String = ""
    Public glbDatabaseFile As String = "KBH.mdb"
    Public glbDatabaseServerK3 As String = ""
    Public glbDatabaseNameK3 As String = ""
    Public glbDatabaseUserK3 As String = ""
    Public glbDatabasePasswordK3 As String = ""
    Public glbDatabaseFileK3 As String = "KBH.mdb"
    Public glbDatabasePasswordAccessK3 As String = ""
    Public glbUser As String = ""
    Public glbVanUser As String = ""
    ''' <summary>
    ''' Read from Environment.MachineName once, at construction.
    ''' </summary>
    Public glbComputerName As String = Environment.MachineName
    ''' <summary>
    ''' Key for MaHoa/GiaiMa of the database password in the config file. Its characters stay
    ''' below "9", so each encoded character stays in the ASCII range.
    ''' </summary>
    Public Key_MaHoa As String = "3917"

    'File cấu hình
    Public AppStartupPath As String = Application.StartupPath
    ''' <summary>
    ''' SaveThongTinDN builds the path as AppStartupPath &amp; "\" &amp; CONFIG_FILE, so the file
    ''' sits in that folder.
    ''' </summary>
    Public CONFIG_FILE As String = "Config.xml"
    ''' <summary>
    ''' Every node path ends with "/" because callers append the key name directly, e.g.
    ''' "Root/UserInfo/" &amp; "Key_MADN" gives "Root/UserInfo/Key_MADN", the path SaveThongTinDN
    ''' passes to writeToFileConfig.
    ''' </summary>
    Public CONFIG_NODE_UserInfo As String = "Root/UserInfo/"
    Public CONFIG_NODE_Login As String = "Root/Login/"
    Public CONFIG_NODE_Backup As String = "Root/BackUp/"
    Public CONFIG_NODE_DialUp As String = "Root/DialUp/"
    Public CONFIG_NODE_Key As String = "Root/Key/"
    Public CONFIG_NODE_IVAN As String = "Root/IVAN/"
    Public CONFIG_NODE_KETXUAT As String = "Root/KETXUAT/"
    Public CONFIG_NODE_ECUSVAR As String = "Root/Var/"
    Public CONFIG_NODE_Haiquan As String = "Root/HaiQuan/"

    'Doanh nghiệp và hải quan
    Public Key_MaDN As String = ""
    Public Key_TenDN As String = ""
    ''' <summary>
    ''' The Curr fields are saved under their own keys, such as "Key_MADNCurr", apart from the
    ''' fields without the suffix.
    ''' </summary>
    Public Key_MADNCurr As String = ""
    Public Key_TenDNCurr As String = ""
    Public Key_DiaChiDNGC As String = ""
    Public Key_DTFAXDNGC As String = ""
    Public Key_DiaChiDNGCCurr As String = ""
    Public Key_DTFAXDNGCCurr As String = ""
    Public Key_EMail As String = ""
    Public Key_DT_NLH As String = ""
    Public Key_NguoiLH As String = ""
    Public Key_LaDaiLy As String = ""
    Public Key_MaDN_TRINH_KY As String = ""
    Public Key_TenDN_TRINH_KY As String = ""
    Public Key_MaHQ As String = ""
    Public Key_TenHQ As String = ""
    Public Key_MaHQCurr As String = ""
    Public Key_TenHQCurr As String = ""

    'Các thiết lập khác
    Public MaIVAN As String = ""
    Public TenIVAN As String = ""
    Public PhienBanIVAN As String = ""
    ''' <summary>
    ''' These on/off settings are kept as the strings "0" and "1", not as Boolean. isOffice2007
    ''' below is an Integer.
    ''' </summary>
    Public isOffic2003 As String = "0"
    Public isTK1_TS_Row As String = "0"
    Public Key_Start As String = ""
    Public Key_KhoangThoiGianBackup As String = "7"
    Public Key_NhacNhoBackup As String = "1"
    ''' <summary>
    ''' SaveThongTinDN calls Trim on this value, which throws if it is Nothing; the "" default
    ''' avoids that.
    ''' </summary>
    Public glbDateStartUse As String = ""
    Public glbIPServer As String = ""
    Public glbIPServer_Webservice As String = ""
    Public gsIsProxy As String = ""
    Public gsProxyAdd As String = ""
    Public gsProxyPort As String = ""
    Public gsProxyUser As String = ""
    Public gsProxyPassWord As String = ""
    Public glbTuDongLayIP As String = ""
    Public gsIsProxyDefault As String = ""
    Public gsIsProxy_VNACCS As String = ""
    Public gsProxyAdd_VNACCS As String = ""
    Public gsProxyPort_VNACCS As String = ""
    Public gsProxyUser_VNACCS As String = ""
    Public gsProxyPassWord_VNACCS As String = ""
    Public glbTuDongLayIP_VNACCS As String = ""
    Public gsIsProxyDefault_VNACCS As String = ""
    Public gsIsProxyDomain_VNACCS As String = ""
    Public gsIsProxyDomain As String = ""
    Public glbShowHuongDanToolTip As String = ""
    Public glbKey_log As String = ""
    Public isOffice2007 As Integer = 0
    Public glbKey_INSTALL_DLL_Update As String = ""
    Public ProductKey As String = ""

    'Font tiêu đề và tooltip
    Public glbIsFontUnicode_FormTitle As Boolean = True
    Public glbIsFontUnicodeTCVN3_FormTitle As Boolean = False
    Public glbIsFontUnicode_ToolTip As Boolean = True
    Public glbIsFontUnicodeTCVN3_ToolTip As Boolean = False

    'Khác
    Public IS_EVTARO As Boolean = True
    Public Reg_Key_Hive As RegistryHive = RegistryHive.CurrentUser
    Public Reg_Key_SendError As String = "SendError"
    Public APP_NAME As String = ""
    ''' <summary>
    ''' Taken once from the assembly version at construction.
    ''' </summary>
    Public glbVersion As String = My.Application.Info.Version.ToString()
    Public lastUpdate As String = ""
    ''' <summary>
    ''' A .NET custom format with the day first and a four-digit year.
    ''' </summary>
    Public MsgDateFormat As String = "dd/MM/yyyy"
    Public glbTemplateXML_Path As String = Application.StartupPath & "\TemplateXML"
    Public glbCHU_HOA As String = "0"
    Public glbTenNhomQuanTri As String = "Nhóm người quản trị"
    Public glbTenNhomSuDung As String = "Nhóm người sử dụng"
    Public glbTenNhomChiXem As String = "Nhóm người chỉ xem"

    ''' <summary>
    ''' Loads an EDI template file into an XmlDocument.
    ''' </summary>
    Public Function getContentFileXML(ByVal path As String) As XmlDocument
        Dim doc As New XmlDocument
        ' There is no Try here, unlike in the clsMyApp methods, so a missing file or malformed XML
        ' throws straight to the caller.
        doc.Load(path)
        Return doc
    End Function
End Class
