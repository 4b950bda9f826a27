Imports VB = Microsoft.VisualBasic
Imports System.Text
Imports System.IO
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.Marshal
Imports System.Security.Cryptography
Imports System.Security.Principal
Imports System.Drawing
Imports System.Windows.Forms

Public Module mGlob
    ''' <summary>
    ''' Object name written into the log by several handlers in this module; other handlers pass
    ''' literal names such as "mGlob" or "Common", so searching the log by this value finds only
    ''' part of the entries.
    ''' </summary>
    Private Const MODULE_NAME As String = "NTFSAUDITOR-Main-mGlob"

    ''' <summary>
    ''' These values are handed straight to late-bound ADODB properties, so they must keep ADO's
    ''' numeric codes; 3 is the client-side cursor used by most calls here.
    ''' </summary>
    Public Enum CursorLocationEnum
        adUseServer = 2
        adUseClient = 3
    End Enum

    ''' <summary>
    ''' ADO cursor-type codes; OpenRecordsetEx and OpenRecordsetExWithLocation always ask for
    ''' adOpenKeyset, while callers of OpenRecordSet usually pass adOpenForwardOnly.
    ''' </summary>
    Public Enum CursorTypeEnum
        adOpenForwardOnly = 0
        adOpenKeyset = 1
        adOpenDynamic = 2
        adOpenStatic = 3
    End Enum

    ''' <summary>
    ''' The mode chooses the tables: BrowserService reads and clears tblDomains/tblServers (or their
    ''' MainDB-prefixed SQL names), and ActiveDirectory uses the tblAD tables instead.
    ''' BrowserService is 0, so it is also the default of an unset field.
    ''' </summary>
    Public Enum ServerEnumeration
        ActiveDirectory = 1
        BrowserService = 0
    End Enum

    ''' <summary>
    ''' Passed as the Options argument of Connection.Execute in Zap and ZapSQLTable, so ADO runs the
    ''' DELETE without building a recordset.
    ''' </summary>
    Public Const adExecuteNoRecords As Short = &H80S

    Public Const ABM_GETTASKBARPOS As Short = &H5S
    Public Const MAX_PATH As Short = 260
    Public Const EVAL_RECORD_COUNT As Long = 10

    ''' <summary>
    ''' Compared with ADConnectionManager.BackEndDatabase throughout. With MDB a "database" argument
    ''' is a Jet file path built by CurrentPath, and with SQL it is a database name on the
    ''' configured server.
    ''' </summary>
    Public Enum DatabaseOption 'Selecting database options
        MDB = 0
        SQL = 1
    End Enum

    ''' <summary>
    ''' ADO lock-type codes; OpenRecordSet defaults to adLockPessimistic, and the Ex helpers always
    ''' use adLockOptimistic so their recordsets can be updated.
    ''' </summary>
    Public Enum LockTypeEnum
        adLockReadOnly = &H1S
        adLockPessimistic = &H2S
        adLockOptimistic = &H3S
        adLockBatchOptimistic = &H4S
    End Enum

    Public Enum ObjectType
        [User] = 1
        [Group] = 2
        WellKnownSid = 3
    End Enum

    Public Enum TaskTypeEnum
        TaskTypeUnknown = -1
        TaskTypeStandard = 0
        TaskTypeBuiltin = 1
    End Enum

    ''' <summary>
    ''' TV_FIRST is &amp;H1100 (4352), so TVM_GETTOOLTIPS works out to 4352 + 25 = 4377
    ''' (&amp;H1119), the tree-view message that returns the tooltip window handle.
    ''' </summary>
    Public Const TV_FIRST As Short = &H1100S
    Public Const TVM_GETTOOLTIPS As Integer = (TV_FIRST + 25)
    ''' <summary>
    ''' Index for GetWindowLong that returns the window style; And-ing that result with WS_DISABLED
    ''' is nonzero when the window is disabled.
    ''' </summary>
    Public Const GWL_STYLE As Short = (-16)
    Public Const WS_DISABLED As Integer = &H8000000
    Public Const SHARES_ENUMERATION_TABNAME As String = "Reports-Enumeration-Shares"
    Public Const USERGROUP_ENUMERATION_TABNAME As String = "Reports-Enumeration-UserGroups"
    Public Const ALL_SUBFOLDERS As String = "All" 'All sub-folders-Changes
    Public Const NOT_APPLICABLE As String = "Not Applicable"

    ''' <summary>
    ''' Field order must match the native RECT layout (left, top, right, bottom), because the
    ''' structure is embedded in APPBARDATA and passed by reference to native code.
    ''' </summary>
    Public Structure RECT
        Dim Left_Renamed As Integer
        Dim Top As Integer
        Dim Right_Renamed As Integer
        Dim Bottom As Integer
    End Structure

    ''' <summary>
    ''' Passed ByRef to SHAppBarMessage; Windows reads cbSize to know the structure size, so a
    ''' caller must set it before the call and then reads the result from rc.
    ''' </summary>
    Public Structure APPBARDATA
        Dim cbSize As Integer
        Dim hwnd As Integer
        Dim uCallbackMessage As Integer
        Dim uEdge As Integer
        Dim rc As RECT
        Dim lParam As Integer
    End Structure

    ''' <summary>
    ''' ShowAboutDialog converts gVssEvalType to this enum by number. Both enums start Expired = 0,
    ''' Eval = 1, Full = 2, but the fourth value is NFR here and VssEvalTypeFullFeature there, so
    ''' the mapping holds by position only.
    ''' </summary>
    Public Enum EvalTypeEnum
        Expired
        Eval
        Full
        NFR
        Corporate
    End Enum

    ''' <summary>
    ''' Single-bit account flags that can be combined with Or and tested with And; for example a
    ''' normal account that is disabled carries &amp;H200 Or &amp;H2 = &amp;H202 (514).
    ''' </summary>
    Public Enum UserFlagEnum
        ADS_UF_SCRIPT = &H1
        ADS_UF_ACCOUNTDISABLE = &H2
        ADS_UF_HOMEDIR_REQUIRED = &H8
        ADS_UF_LOCKOUT = &H10
        ADS_UF_PASSWD_NOTREQD = &H20
        ADS_UF_PASSWD_CANT_CHANGE = &H40
        ADS_UF_ENCRYPTED_TEXT_PASSWORD_ALLOWED = &H80
        ADS_UF_TEMP_DUPLICATE_ACCOUNT = &H100
        ADS_UF_NORMAL_ACCOUNT = &H200
        ADS_UF_INTERDOMAIN_TRUST_ACCOUNT = &H800
        ADS_UF_WORKSTATION_TRUST_ACCOUNT = &H1000
        ADS_UF_SERVER_TRUST_ACCOUNT = &H2000
        ADS_UF_DONT_EXPIRE_PASSWD = &H10000
        ADS_UF_MNS_LOGON_ACCOUNT = &H20000
        ADS_UF_SMARTCARD_REQUIRED = &H40000
        ADS_UF_TRUSTED_FOR_DELEGATION = &H80000
        ADS_UF_NOT_DELEGATED = &H100000
        ADS_UF_USE_DES_KEY_ONLY = &H200000
        ADS_UF_DONT_REQUIRE_PREAUTH = &H400000
        ADS_UF_PASSWORD_EXPIRED = &H800000
        ADS_UF_TRUSTED_TO_AUTHENTICATE_FOR_DELEGATION = &H1000000
        ADS_UF_PARTIAL_SECRETS_ACCOUNT = &H4000000
    End Enum

    ''' <summary>
    ''' Set in ActivateDlg so the folder browser accepts only file-system folders and not virtual
    ''' shell items.
    ''' </summary>
    Public Const BIF_RETURNONLYFSDIRS As Short = &H1S

    ''' <summary>
    ''' ActivateDlg sets only hWndOwner and ulFlags and leaves every other field at zero, so the
    ''' dialog starts at the desktop with no title, no callback and no display-name buffer.
    ''' </summary>
    Public Structure BrowseInfo
        Dim hWndOwner As Integer
        Dim pIDLRoot As Integer
        Dim pszDisplayName As Integer
        Dim lpszTitle As Integer
        Dim ulFlags As Integer
        Dim lpfnCallback As Integer
        Dim lParam As Integer
        Dim iImage As Integer
    End Structure

    ''' <summary>
    ''' Passed as ProductVersion to the licence manager and as VersionNumber to the AR20 component,
    ''' so both read the same version text.
    ''' </summary>
    Public Const VersionNumber As String = "2.0"
    Public Const DefaultCaption As String = "NTFS Security Auditor v2.0"
    Public Const CopyRight As String = "Copyright © 2011 Pelvera Software Systems Private Limited. All Rights Reserved."
    Public Const SEPERATOR As String = "*$^&@"
    ''' <summary>
    ''' A Public field rather than a Const, so any code can change the product name at run time.
    ''' </summary>
    Public PRODUCT_NAME As String = "NTFS Security Auditor"

    Public Const PROFILE_SETTINGS As String = "ProfileDetails.xml"
    Public Const SQL_SERVER_SETTINGS As String = "SQLServerDetails.xml"
    ''' <summary>
    ''' Combined with CommonAppDataPath by ConfigurationFilePath; RetrieveDataFromConfiguration
    ''' tests for this file to decide whether a configured data folder exists.
    ''' </summary>
    Public Const CONFIG_FILE As String = "NTFSAuditorConfiguration.xml"
    Public Const SCHEDULER_NAME As String = "NTFSSecurityAuditorSchedule.exe"
    ''' <summary>
    ''' Process name searched by EnsureApplicationInstanceRunning and the name passed to
    ''' ShowLicenseActivationDialog.
    ''' </summary>
    Public Const NTFS_AUDITOR As String = "NTFSSecurityAuditor"

    Public Const MAIN_DB As String = "MainDB"
    Public Const INFO_DB As String = "Info"
    Public Const DOM_DB As String = "Dom"
    Public Const RES_DB As String = "Resource"
    Public Const BR_DB As String = "BR"
    ''' <summary>
    ''' TEMPSCH_DB holds the same text as INFO_DB, so both names refer to the same database key.
    ''' </summary>
    Public Const TEMPSCH_DB As String = "Info"
    Public Const ENUMERATOR_DB As String = "Enumeration"
    Public Const EVAL_DB As String = "Eval"
    Public Const POWER_DB As String = "PowerSearch"

    Public Const SELECT_SERVER As String = "--SELECT A WORKSTATION--"
    Public Const SELECT_DC As String = "--SELECT A DC--"
    Public Const COMMA As String = ","
    Public Const DATABASE_PROFILE As String = "DATABASEPROFILE"
    Public Const DATABASE_PROFILE_FILE As String = "DATABASEPROFILE.XML"
    Public Const DATABASE_DETAILS As String = "Database Details"
    Public Const SQL_DATABASE As String = "SQL"
    Public Const MDB_DATABASE As String = "MDB"
    Public Const SCHEDULE_DETAILS As String = "Schedules.XML"
    Public Const SCHEDULE_PROFILE As String = "Schedules"
    ''' <summary>
    ''' SCHEDULES holds the same text as DATABASE_DETAILS.
    ''' </summary>
    Public Const SCHEDULES As String = "Database Details"

    Public Const REPORT_ID As String = "Report255"

    Public Const ENTERPRISE_PROFILE_DB_NAME As String = "SavedProfiles.dat"
    Public Const ENTERPRISE_PROFILE_HOSTS_DB_NAME As String = "Hosts.lst"
    Public Const ENTERPRISE_USER_PROFILE_DATABASE As String = "SavedUserProfile.dat"
    Public Const ENTERPRISE_USER_PROFILE_HOSTS_DB_NAME As String = "UserprofileHost.lst"
    Public Const POWER_SEARCH As String = "Power Search"
    Public Const POWER_SEARCH_DB As String = "PowerSearch.dat"
    Public Const APPDATA_FOLDER As String = "NTFS Security Auditor 2.x"
    Public Const NTFS_AUDITOR_APP_PATH As String = "NTFS Security Auditor 2.x"
    Public Const UNSAVED_SEARCH As String = "<New search(unsaved)>"
    Public Const CONTACT As String = "Email: support@company.example   Web: www.company.example"

    ''' <summary>
    ''' AddNodes uses DC_KEY and WK_KEY as the keys and tags of the two grouping nodes under a
    ''' domain. DC_KEY is also the value of the "Server Type" column that sends a host to the
    ''' domain-controller group; any other value goes to the WK_KEY group.
    ''' </summary>
    Public Const DC_KEY As String = "DC"
    Public Const WK_KEY As String = "WKC"
    Public Const DC_TEXT As String = "Domain Controllers"
    Public Const WK_TEXT As String = "Servers/Workstations"

    Public Const SHARE_TAG As String = "#SHARE#"
    Public Const USER_TAG As String = "#USER_NAME#"

    Public Const SCANPROFILE_ROOT As String = "SCANROOT"
    Public Const SCANPROFILE_USER_ROOT As String = "SCANUSERROOT"
    Public Const ROOT_SCAN As String = "rootscan"
    Public gSource As String
    Public ReportName As String

    Public TreeLastRefreshed As Date

    Public Const EMPTY_PROFILE As String = "<No Profile found.>"

    Public Const SCANPROF_COMPUTER As String = "SCPRCOMP"
    Public Const SCANPROF_USER As String = "SCPRUSER"
    Public Const DACL As String = "DACL"
    Public Const SACL As String = "SACL"
    Public Const SUCCESS As String = "Success"
    Public Const FAILURE As String = "Failure"
    Public Const BOTH As String = "Both Success and Failure"

    Public GI_ActiveWindows As Short
    Public Const GStr_MsgCap As String = "NTFS Security Auditor"
    Public Const gstrMsgCap As String = "NTFS Security Auditor"
    Public Const gstrProductLongName As String = "NTFS Security Auditor"
    Public Const gstrProductShortName As String = "NTFSSecurityAuditor"

    Public Processing As Boolean
    Public glNumLicenses As Integer
    'Report cancel option
    Public isReportCancelled As Boolean
    Public IsFirstTimeLoad As Boolean = False
    Private strStatusMessage As String = String.Empty

    Public Const BYDATE As String = "By Date"
    Public Const ByREPORT As String = "By reports"
    Public Const STEP1 As String = "This is testing process"
    Public Const STEP2 As String = Nothing
    Public Const STEP3 As String = Nothing
    Public Const STEP4 As String = Nothing
    Public Const STEP5 As String = Nothing
    Public Const DESCSTEP1 As String = Nothing
    Public Const DESCSTEP2 As String = Nothing
    Public Const DESCSTEP3 As String = Nothing
    Public Const DESCSTEP4 As String = Nothing
    Public Const DESCSTEP5 As String = Nothing

    Public strmailsubject As String = String.Empty
    Public strfromaddress As String = String.Empty
    Public strmailbody As String = String.Empty
    Public strmailserver As String = String.Empty

    ''' <summary>
    ''' Backing fields for the IsInputAlreadyGiven and StopMerge properties; being module-level, one
    ''' value is shared by every form that reads them.
    ''' </summary>
    Private iIsInputAlreadyGiven As Boolean
    Private iStopMerge As Boolean

    ''' <summary>
    ''' GetComputersInDomainOnlyDC appends its own " where [Domain Name]=..." to the computer query,
    ''' so that query must stay a plain SELECT with no WHERE clause of its own.
    ''' </summary>
    Public Const NTFS_MDB_DOMAIN_QUERY = "Select * from [tblDomains]"
    Public Const NTFS_MDB_COMPUTER_QUERY = "Select * from [tblServers]"

    ''' <summary>
    ''' CheckEval assigns only VSSEvalTypeExpired, VssEvalTypeEval and VssEvalTypeFull; the other
    ''' two values are never set in this module.
    ''' </summary>
    Public Enum VSSEvalType
        VSSEvalTypeExpired
        VssEvalTypeEval
        VssEvalTypeFull
        VssEvalTypeFullFeature
        VssEvalTypeCorporate
    End Enum

    ''' <summary>
    ''' Until CheckEval runs, this holds 0, which is VSSEvalTypeExpired, so a licence check that has
    ''' not run yet counts as expired.
    ''' </summary>
    Public gVssEvalType As VSSEvalType
    ''' <summary>
    ''' Set by CheckEval to True only when gVssEvalType is VssEvalTypeFull.
    ''' </summary>
    Public GB_FullVersion As Boolean

    Public gStr_EvalMesg As String
    Public gstrCustomerName As String
    Public gstrLicenseDescription As String
    Public gstrLicenseDisplayName As String
    Public gstrLicenseType As String
    Public Const gStr_EvalRequest As String = " Please purchase the product to activate all features. Thank you for evaluating NTFSSecurityAuditor."
    Public GStr_EvalExpMesg As String

    ''' <summary>
    ''' Both are Short and are filled from the licence manager by CheckEval. A count above 32767
    ''' cannot be stored; the conversion fails, CheckEval's handler logs it, and any fields later in
    ''' CheckEval keep their old values.
    ''' </summary>
    Public giMaxEvalDays As Short
    Public giNthEvalDay As Short
    Public gblnEvalExpired As Boolean
    ''' <summary>
    ''' Set to True by SettingsCopierFolderChanged as soon as the copy dialog has been shown,
    ''' whether the user confirms or cancels; nothing in this module resets it.
    ''' </summary>
    Public blnIsPathChanged As Boolean = False
    Public GB_IsCorporate As Boolean
    'Enumeration mode
    Public iEnumerationMode As Integer = ServerEnumeration.BrowserService

    ''' <summary>
    ''' Cached results for the path properties. An empty or Nothing value means "not resolved yet",
    ''' so setting a property to an empty string makes its next Get resolve the folder again.
    ''' </summary>
    Private strCommonAppDataPath As String
    Private strCommonUserDataPath As String
    Private strCommonApplicationPath As String
    Private strConfigurationFilePath As String
    ''' <summary>
    ''' Delegates handed to the AR20 component in ShowAboutDialog; SettingsCopierFolderChanged and
    ''' OnLicenseActivated have no direct callers in this module.
    ''' </summary>
    Private settingsFolderCopyCallback As New Pelvera.Office.Application.AR20.ConfirmSettingsFolderCopy(AddressOf SettingsCopierFolderChanged)
    Private licenseActivatedCallback As New Pelvera.Office.Application.AR20.LicenseActivated(AddressOf OnLicenseActivated)
    ''' <summary>
    ''' Set by SettingsCopierFolderChanged to the full path of the folder that settings were copied
    ''' or moved from.
    ''' </summary>
    Private OldPath As String = String.Empty

    Public Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hwnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer
    ''' <summary>
    ''' With ABM_GETTASKBARPOS (5), Windows fills pData.rc with the taskbar's screen rectangle.
    ''' </summary>
    Private Declare Function SHAppBarMessage Lib "shell32.dll" (ByVal dwMessage As Integer, ByRef pData As APPBARDATA) As Integer
    Public Declare Function SHBrowseForFolder Lib "shell32" (ByRef lpbi As BrowseInfo) As Integer
    Public Declare Sub CoTaskMemFree Lib "ole32.dll" (ByVal hMem As Integer)
    Public Declare Function SHGetPathFromIDList Lib "shell32" (ByVal pidList As Integer, ByVal lpBuffer As String) As Integer

    ''' <summary>
    ''' Forwards to the native call; passing 0 releases the lock, and Windows allows only one locked
    ''' window at a time.
    ''' </summary>
    Public Function LockWindowUpdate(ByVal hwndLock As Int32) As Int32
        Return WindowsNetwork.User32.LockWindowUpdate(hwndLock)
    End Function
    Public Declare Function SetParent Lib "user32" (ByVal hWndChild As Int32, ByVal hWndNewParent As Int32) As Int32
    ''' <summary>
    ''' Two overloads share the native entry point; the compiler picks one from the lParam argument
    ''' type. The String form marshals lParam as an ANSI BSTR, and the Int64 form passes a 64-bit
    ''' value by reference.
    ''' </summary>
    Public Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As Int32, ByVal wMsg As Int32, ByVal wParam As Int32, <MarshalAs(UnmanagedType.AnsiBStr)> ByRef lParam As String) As Int32
    Public Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As Int32, ByVal wMsg As Int32, ByVal wParam As Int32, ByRef lParam As Int64) As Int32
    Public Declare Function GetWindowLong Lib "user32" Alias "GetWindowLongA" (ByVal hwnd As Int32, ByVal nIndex As Int32) As Int32
    ''' <summary>
    ''' A nonzero fEnable enables the window and zero disables it; the return value reports the
    ''' previous disabled state rather than success.
    ''' </summary>
    Public Declare Function EnableWindow Lib "user32" (ByVal hwnd As Int32, ByVal fEnable As Int32) As Int32
    Public Declare Function ReleaseCapture Lib "user32" () As Int32
    Public Declare Function HideCaret Lib "user32" (ByVal hwnd As Int32) As Int32
    Public Declare Function ShowCaret Lib "user32" (ByVal hwnd As Int32) As Int32
    Public Event test()


#Region "Declare for common folders"

    ''' <summary>
    ''' shell32 cannot be loaded here, so the folder comes from .NET: the common application data
    ''' folder (or the folder that the setting SECURITY_COMMON_APPDATA names) where it can be
    ''' written, else the user's application data folder. Like Windows, it makes no data folder.
    ''' </summary>
    Private Function SHGetFolderPath(ByVal hwndOwner As IntPtr, ByVal nFolder As Integer, ByVal hToken As IntPtr, ByVal dwFlags As Integer, ByVal lpszPath As StringBuilder) As Integer
        Dim folder As String = If(Environment.GetEnvironmentVariable("SECURITY_COMMON_APPDATA"), Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData))
        Try
            Directory.CreateDirectory(folder)
            ' Creating a randomly named file with DeleteOnClose and disposing it at once proves
            ' the folder is writable without leaving a file behind; any failure here or in
            ' CreateDirectory switches to the per-user folder.
            File.Create(Path.Combine(folder, Path.GetRandomFileName()), 1, FileOptions.DeleteOnClose).Dispose()
        Catch ex As Exception
            folder = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
        End Try
        lpszPath.Append(folder)
        ' Always returns 0 and never reads nFolder, hToken or dwFlags, so the CSIDL value that
        ' RetrieveDataFromConfiguration passes does not affect the folder chosen.
        Return 0
    End Function

    ''' <summary>
    ''' GetPDCName sets its blnIsDNS output from this value: True only for DS_INET_ADDRESS, the
    ''' address kind Windows reports when the controller's address is an IP address.
    ''' </summary>
    Private Enum DsAddressType As UInteger
        DS_INET_ADDRESS = 1
        DS_NETBIOS_ADDRESS = 2
    End Enum

    ''' <summary>
    ''' GetPDCName passes only DS_FLAGS_NONE; the other flags are the values DsGetDcName accepts.
    ''' </summary>
    Private Enum DsGetDcFlags
        DS_FLAGS_NONE = &H0
        DS_FORCE_REDISCOVERY = &H1
        DS_DIRECTORY_SERVICE_REQUIRED = &H10
        DS_DIRECTORY_SERVICE_PREFERRED = &H20
        DS_GC_SERVER_REQUIRED = &H40
        DS_PDC_REQUIRED = &H80
        DS_BACKGROUND_ONLY = &H100
        DS_IP_REQUIRED = &H200
        DS_KDC_REQUIRED = &H400
        DS_TIMESERV_REQUIRED = &H800
        DS_WRITABLE_REQUIRED = &H1000
        DS_GOOD_TIMESERV_PREFERRED = &H2000
        DS_AVOID_SELF = &H4000
        DS_ONLY_LDAP_NEEDED = &H8000
        DS_IS_FLAT_NAME = &H10000
        DS_IS_DNS_NAME = &H20000
        DS_RETURN_DNS_NAME = &H40000000
        DS_RETURN_FLAT_NAME = &H80000000
    End Enum

    ''' <summary>
    ''' Field order and marshalling mirror the native DOMAIN_CONTROLLER_INFO so PtrToStructure can
    ''' read the buffer that DsGetDcName returns. PtrToStructure copies the LPWStr strings into
    ''' managed strings, which is why GetPDCName can free the native buffer right after the copy.
    ''' </summary>
    Private Structure DomainControllerInfo
        <MarshalAs(UnmanagedType.LPWStr)> Public DomainControllerName As String
        <MarshalAs(UnmanagedType.LPWStr)> Public DomainControllerAddress As String
        <MarshalAs(UnmanagedType.U4)> Public DomainControllerAddressType As DsAddressType
        Public DomainGuid As Guid
        <MarshalAs(UnmanagedType.LPWStr)> Public DomainName As String
        <MarshalAs(UnmanagedType.LPWStr)> Public DnsForestName As String
        <MarshalAs(UnmanagedType.U4)> Public Flags As DsGetDcFlags
        <MarshalAs(UnmanagedType.LPWStr)> Public DcSiteName As String
        <MarshalAs(UnmanagedType.LPWStr)> Public ClientSiteName As String
    End Structure

#End Region

    Public Property StopMerge() As Boolean
#Region "StopMerge conditions for the merge"
        Get
            StopMerge = iStopMerge
        End Get
        Set(ByVal Value As Boolean)
            iStopMerge = Value
        End Set
#End Region
    End Property

    Public Property IsInputAlreadyGiven() As Boolean
#Region "IsInputAlreadyGiven conditions for the merge"
        Get
            IsInputAlreadyGiven = iIsInputAlreadyGiven
        End Get
        Set(ByVal Value As Boolean)
            iIsInputAlreadyGiven = Value
        End Set
#End Region
    End Property

#Region "SQL Server Related Code Begin"
    ''' <summary>
    ''' WindowsAuthentication is 0, the default iAuthMode of CheckSQLExistence. The connection
    ''' helpers compare Integer settings with these members, so the numeric values must not change.
    ''' </summary>
    Public Enum AuthenticationMode
        WindowsAuthentication
        SQLAuthentication
    End Enum

#End Region

#Region "Common Function"

    ''' <summary>
    ''' Returns True when the name contains any of the 15 listed characters. A backslash is not in
    ''' the list, so "CORP\jsmith" passes and "CORP\a@b" fails. The result is set to False before
    ''' the test, so an exception, such as a Nothing name reaching IndexOfAny, is logged and yields
    ''' False.
    ''' </summary>
    Public Function HasInvalidAccountNameChars(ByVal strAccountName As String) As Boolean
        Dim strCheckList As String
        Try
            HasInvalidAccountNameChars = False
            strCheckList = strAccountName
            If (strCheckList.IndexOfAny(New Char() {"/"c, """"c, "["c, "]"c, ":"c, "|"c, "<"c, ">"c, "+"c, "="c, ";"c, ","c, "?"c, "*"c, "@"c}) = -1) Then
                HasInvalidAccountNameChars = False
                Exit Function
            End If
            HasInvalidAccountNameChars = True
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "HasInvalidAccountNameChars")
        End Try
    End Function

    Public Function IsValidAccountName(ByVal strAccountName As String) As Boolean
        Try
            Dim iPosition As Int16
            Dim strUserName, strDomainName As String
            IsValidAccountName = False
            strUserName = Trim(strAccountName)
            iPosition = strUserName.IndexOf("\")
            ' The position test needs the backslash after the first character and before the last,
            ' so both halves are non-empty before Substring runs.
            If (Not String.IsNullOrEmpty(strUserName) AndAlso iPosition > 0 AndAlso iPosition <> strUserName.Length - 1) Then
                strDomainName = strUserName.Substring(0, iPosition)
                strUserName = strUserName.Substring(iPosition + 1)
                'Check for domain name start with space and end with space
                If Not strDomainName.EndsWith(Space(1)) AndAlso Not strUserName.StartsWith(Space(1)) Then
                    ' Rebuilding with Trim on each half drops spaces at the outer ends ("
                    ' CORP\jsmith  " becomes "CORP\jsmith"), while spaces next to the backslash
                    ' have already been rejected.
                    strUserName = Trim(strDomainName) & "\" & Trim(strUserName)
                    'Checks whether there are 2 occurrences of "CHR(92)" in the supplied account string
                    If strUserName.IndexOf("\") = strUserName.LastIndexOf("\") Then
                        If (strUserName.Substring(strUserName.IndexOf("\") + 1) <> ".") Then
                            If HasInvalidAccountNameChars(strUserName) = False Then
                                'Check for Builtin\Administrator,Builtin\Administrator
                                'If the left part and the right part is same,then the user name should not be valid
                                If Mid(strUserName, 1, InStr(1, strUserName, "\") - 1) = Mid(strUserName, InStrRev(strUserName, "\") + 1) Then
                                Else
                                    IsValidAccountName = True
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "IsValidAccountNamer")
            IsValidAccountName = False
        End Try
    End Function

    ''' <summary>
    ''' Shows msg as a balloon tip over wnd with the given icon and title. With ShowAlways False the
    ''' tip appears only while the owning form is active, and any failure, for example a disposed
    ''' window, is only logged.
    ''' </summary>
    Public Sub ShowTip(ByVal infotip As ToolTip, ByVal msg As String, ByVal wnd As IWin32Window, ByVal title As String, ByVal icon As ToolTipIcon)
        Try
            With infotip
                .OwnerDraw = False
                .ToolTipIcon = icon
                .ToolTipTitle = title
                .ShowAlways = False
                .IsBalloon = True
                .BackColor = Color.AliceBlue
                .Show(msg, wnd)
            End With
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ShowTip")
        End Try

    End Sub

    ''' <summary>
    ''' The getter rebuilds the path from CommonAppDataPath on every call and overwrites the stored
    ''' value, so a path assigned through the setter is not what the next Get returns.
    ''' </summary>
    Public Property ConfigurationFilePath() As String
        Get
            strConfigurationFilePath = Path.Combine(CommonAppDataPath, CONFIG_FILE)
            Return strConfigurationFilePath
        End Get
        Set(ByVal value As String)
            strConfigurationFilePath = value
        End Set
    End Property

    ''' <summary>
    ''' Resolved once and cached: the "ProgramData" value from the installer state file, else the
    ''' default subfolder of the common application data folder. If that value is empty or cannot be
    ''' created, CreateDirectory throws and the per-user folder is used; a failure to create the
    ''' per-user folder escapes the getter.
    ''' </summary>
    Public Property CommonAppDataPath() As String
        Get
            If String.IsNullOrEmpty(strCommonAppDataPath) Then
                strCommonAppDataPath = RetrieveDataFromInstallState("ProgramData")
                ' Created when missing; where the common folder can't be written, the user's is used.
                Try
                    Directory.CreateDirectory(strCommonAppDataPath)
                Catch ex As Exception
                    strCommonAppDataPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Pelvera\" & APPDATA_FOLDER)
                    Directory.CreateDirectory(strCommonAppDataPath)
                End Try
            End If
            Return strCommonAppDataPath
        End Get
        Set(ByVal value As String)
            strCommonAppDataPath = value
        End Set
    End Property

    ''' <summary>
    ''' Both CommonUserDataPath and CommonApplicationPath resolve through
    ''' RetrieveDataFromConfiguration, so on first use they hold the same folder; they differ only
    ''' after one is set. RefreshConfigurationData updates only CommonUserDataPath.
    ''' </summary>
    Public Property CommonUserDataPath() As String
        Get
            If String.IsNullOrEmpty(strCommonUserDataPath) Then
                strCommonUserDataPath = RetrieveDataFromConfiguration()
            End If
            Return strCommonUserDataPath
        End Get
        Set(ByVal value As String)
            strCommonUserDataPath = value
        End Set
    End Property

    Public Property CommonApplicationPath() As String
        Get
            If String.IsNullOrEmpty(strCommonApplicationPath) Then
                strCommonApplicationPath = RetrieveDataFromConfiguration()
            End If
            Return strCommonApplicationPath
        End Get
        Set(ByVal value As String)
            strCommonApplicationPath = value
        End Set
    End Property

    ''' <summary>
    ''' Not cached: RetrieveDataFromConfiguration runs up to twice per call, and each run may
    ''' deserialize the configuration file, so the result follows the folder saved on disk at that
    ''' moment. For folder "D:\Audit\X" and name "ARKMain.lst" the result is
    ''' "D:\Audit\X\ARKMain.lst"; with IncludeBackSlash False the caller must supply the separator.
    ''' </summary>
    Public Function CurrentPath(ByRef AStr_FileName As String, Optional ByVal IncludeBackSlash As Boolean = True) As String
        If IncludeBackSlash = True Then
            Return RetrieveDataFromConfiguration() & IIf(Right(RetrieveDataFromConfiguration(), 1) <> "\", "\", "") & AStr_FileName
        Else
            Return RetrieveDataFromConfiguration() & AStr_FileName
        End If
    End Function

    ''' <summary>
    ''' Same joining rule as CurrentPath but rooted at the executable's folder; ProgramFilePath("")
    ''' returns that folder with exactly one trailing backslash, as ShowAboutDialog relies on.
    ''' </summary>
    Public Function ProgramFilePath(ByRef AStr_FileName As String, Optional ByVal IncludeBackSlash As Boolean = True) As String
        If IncludeBackSlash = True Then
            Return Application.StartupPath & IIf(Right(Application.StartupPath, 1) <> "\", "\", "") & AStr_FileName
        Else
            Return Application.StartupPath & AStr_FileName
        End If
    End Function

    ''' <summary>
    ''' Only DBNull is replaced by the default; Nothing and every other value are returned
    ''' unchanged.
    ''' </summary>
    Public Function Nvl(ByVal AData As Object, ByRef AStr_Default As String) As Object
        If IsDBNull(AData) Then
            Return AStr_Default
        Else
            Return AData
        End If
    End Function

    ''' <summary>
    ''' Wraps the value in single quotes and doubles any embedded quote so it can sit in a SQL
    ''' literal: O'Brien becomes 'O''Brien'. A DBNull value fails in CStr.
    ''' </summary>
    Public Function Quotes(ByVal Data As Object) As String
        Return "'" & Replace(CStr(Data), "'", "''") & "'"
    End Function

    Public Function ToAscii(ByRef strIn As String) As String
        Return ConvertString(strIn, mVariables.ConversionEnum.FromUniCode)
    End Function

    Public Function ToUnicode(ByRef strIn As String) As String
        Return ConvertString(strIn, mVariables.ConversionEnum.ToUnicode)
    End Function

    ''' <summary>
    ''' The loop runs from the current length up to the width inclusive, adding one character too
    ''' many, and Left trims the result back. "ab" with width 5 gets four spaces ("ab    ") and is
    ''' cut to "ab   "; "abcdefg" with width 5 adds nothing and is cut to "abcde".
    ''' </summary>
    Public Function Pad(ByVal aInfo As Object, ByVal aiResultWidth As Short, Optional ByVal astrAddCharacter As String = " ") As String
        Dim iCounter, iLength As Short
        Dim strResult As String = CStr(aInfo)
        iLength = Len(strResult)
        For iCounter = iLength To aiResultWidth
            strResult = strResult & astrAddCharacter
        Next
        Return Left(strResult, aiResultWidth)
    End Function

    ''' <summary>
    ''' Compares the bracketed header text, so strFieldName must include the brackets: "[Host Name]"
    ''' matches a column headed "Host Name". The first match is returned, and -1 means none. The
    ''' grid is late-bound and must expose ColumnCount and Columns(i).HeaderText.
    ''' </summary>
    Public Function IsFieldPresentInGrid(ByRef objGrid As Object, ByVal strFieldName As String) As Short
        Dim iCounter As Short
        Dim iPosition As Short = -1
        For iCounter = 0 To objGrid.ColumnCount - 1
            If "[" & objGrid.Columns(iCounter).HeaderText & "]" = strFieldName Then
                iPosition = iCounter
                Exit For
            End If
        Next
        Return iPosition
    End Function

    ''' <summary>
    ''' Case-insensitive through UCase, stopping at the first match. The index is written only when
    ''' the caller passes a varIndex that is not Nothing, so a variable holding Nothing gets no
    ''' index even though it is passed by reference.
    ''' </summary>
    Public Function IsItemPresentInList(ByRef SourceControl As Object, ByVal strItem As String, Optional ByRef varIndex As Object = Nothing) As Boolean
        Dim iCounter As Short
        IsItemPresentInList = True
        For iCounter = 0 To SourceControl.Items.Count - 1
            If UCase(SourceControl.Items(iCounter).ToString()) = UCase(strItem) Then
                If Not IsNothing(varIndex) Then varIndex = iCounter
                Exit Function
            End If
        Next
        IsItemPresentInList = False
    End Function

    ''' <summary>
    ''' Matches exactly and case-sensitively against three names. A blank or Nothing name skips the
    ''' test, and the function then returns its default False.
    ''' </summary>
    Public Function IsDomainResourceName(ByVal strResourceName As String) As Boolean
        If Not ISEmpty(Trim(strResourceName)) Then
            If strResourceName = "Domains" Or strResourceName = "Registrys" Or strResourceName = "EnvironmentInfos" Then
                IsDomainResourceName = True
            Else
                IsDomainResourceName = False
            End If
        End If
    End Function

    ''' <summary>
    ''' Trim turns Nothing into an empty string, so Nothing, "" and all-space text all count as
    ''' empty.
    ''' </summary>
    Public Function ISEmpty(ByVal strName As String) As Boolean
        If Trim(strName) = "" Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' The two encoding branches reinterpret bytes rather than transcode text. In ToUnicode, the
    ''' UTF-16 bytes of "A" (41 00) are read as ANSI bytes, giving "A" followed by a NUL. In
    ''' FromUniCode, the code-page 1252 bytes of "AB" (41 42) are read as one UTF-16 unit, giving a
    ''' single character U+4241. Any other conversion type returns Nothing.
    ''' </summary>
    Private Function ConvertString(ByVal strText As String, ByVal conversionType As mVariables.ConversionEnum) As String
        Dim convertedBytes, sourceBytes As Byte()
        If conversionType = mVariables.ConversionEnum.TOLowerCase Then
            Return strText.ToLower()
        ElseIf conversionType = mVariables.ConversionEnum.ToUpperCase Then
            Return strText.ToUpper()
        ElseIf conversionType = mVariables.ConversionEnum.ToUnicode Then
            sourceBytes = Encoding.Unicode.GetBytes(strText)
            convertedBytes = Encoding.Convert(Encoding.Default, Encoding.Unicode, sourceBytes)
            Return Encoding.Unicode.GetString(convertedBytes)
        ElseIf conversionType = mVariables.ConversionEnum.FromUniCode Then
            convertedBytes = Encoding.GetEncoding(1252).GetBytes(strText)
            Return Encoding.Unicode.GetString(convertedBytes)
        Else
            Return Nothing
        End If
    End Function

    Private Sub SettingsCopierFolderChanged(ByVal existingPath As String, ByVal newPath As String)
        ' The new path is saved and serialized before anything else, so a later failure, reported
        ' by the message box below, still leaves the new folder in the configuration.
        Try
            'save the newpath
            ProductConfiguration.ConfigurationManager.ProductConfig.CommonAppPath = newPath
            ProductConfiguration.ConfigurationManager.Serialize()

            'refresh the common user data
            RefreshConfigurationData()

            If Not Directory.Exists(CommonUserDataPath) Then
                Directory.CreateDirectory(CommonUserDataPath)
            End If

            ' Relative file names used later in the process resolve against the new folder from
            ' here on.
            Environment.CurrentDirectory = CommonUserDataPath

            'determine whether to copy or move
            Dim newDir As DirectoryInfo = New DirectoryInfo(CommonUserDataPath)
            Dim existingDir As DirectoryInfo = New DirectoryInfo(existingPath)
            Dim isNewDirSubPathOfExistingDirPath As Boolean = newDir.FullName.StartsWith(existingDir.FullName + Path.DirectorySeparatorChar)

            ' Settings are moved or copied only when the folders really differ
            ' (case-insensitive) and the old path ends with a separator plus APPDATA_FOLDER. For any
            ' other folder nothing is copied and only a log line is written.
            If String.Compare(existingDir.FullName, newDir.FullName, StringComparison.InvariantCultureIgnoreCase) <> 0 AndAlso
                existingPath.EndsWith(Path.DirectorySeparatorChar & APPDATA_FOLDER, StringComparison.InvariantCultureIgnoreCase) Then
                'get whether the user wants to move or copy the settings
                Dim dlgCopierConfirmation As New Dialogs.SettingsCopierConfirmationDialog()
                Dim dlgDialogResult As New System.Windows.Forms.DialogResult()
                dlgDialogResult = dlgCopierConfirmation.ShowDialog()
                blnIsPathChanged = True
                If dlgDialogResult = Windows.Forms.DialogResult.OK Then
                    ' OK with the move option moves the files and deletes emptied source folders;
                    ' OK with the copy option leaves the originals in place.
                    Dim moveFiles As Boolean = (dlgCopierConfirmation.SettingsCopierConfirmationDialogResult = Dialogs.SettingsCopierConfirmationType.MoveSettings)
                    OldPath = existingDir.FullName
                    'Copy the files from the old directory to the new directory
                    CopyDirectoryRecursively(existingDir, newDir, moveFiles)
                Else
                    ' On cancel nothing is copied; only an empty Settings subfolder is created in
                    ' the new location.
                    Directory.CreateDirectory(CommonUserDataPath + "\Settings")
                End If
            Else
                WriteToLog(0, "Move or Copy operation not triggered", "Common", "onappdatafolderchange")
            End If

        Catch ex As Exception
            MessageBox.Show("The following error has occurred on changing Application Data Folder: " + ControlChars.NewLine + ControlChars.NewLine + ex.Message, "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' The Select handles Eval, NFR and Corporate with an empty case and has no case for Expired or
    ''' Full, so every value leaves program state unchanged; only an exception would be logged.
    ''' </summary>
    Private Sub OnLicenseActivated(ByVal EvalType As EvalTypeEnum)
        Try
            Select Case EvalType
                Case EvalTypeEnum.Eval, EvalTypeEnum.NFR, EvalTypeEnum.Corporate
                    'Do nothing here. Specific product should handle this event.
            End Select

        Catch ex As Exception
            WriteToLog(0, ex.Message, "Common", "OnLicenseActivated")
        End Try
    End Sub

    ''' <summary>
    ''' Handles the top-level files first, then recurses into each subfolder, creating it in the
    ''' target; CreateSubdirectory succeeds if it already exists. Each file is tried on its own, so
    ''' a failure, such as a target file that already exists, is logged and the rest continue. A
    ''' failure in listing the folder itself shows a message box and logs.
    ''' </summary>
    Private Sub CopyDirectoryRecursively(ByVal existingDirectory As DirectoryInfo, ByVal newDirectory As DirectoryInfo, Optional ByVal moveFiles As Boolean = False)
        Try

            Dim files As FileInfo()
            If moveFiles Then
                files = existingDirectory.GetFiles()
                For Each file As FileInfo In files
                    Try
                        file.MoveTo(Path.Combine(newDirectory.FullName, file.Name))
                    Catch ex As Exception
                        WriteToLog(Err.Number, Err.Description, "Common-CopyDirectoryRecursively", "MoveFiles")
                    End Try
                Next file
            Else
                files = existingDirectory.GetFiles()
                For Each file As FileInfo In files
                    Try
                        file.CopyTo(Path.Combine(newDirectory.FullName, file.Name))
                    Catch ex As Exception
                        WriteToLog(Err.Number, Err.Description, "Common", "CopyDirectoryRecursively-CopyFiles")
                    End Try
                Next file
            End If

            Dim direcotories As DirectoryInfo() = existingDirectory.GetDirectories()
            For Each dir As DirectoryInfo In direcotories
                Try
                    ' Skips the subfolder that is the new data folder, so a target nested inside
                    ' the source is not copied into itself. With source "C:\S" and target
                    ' "C:\S\Sub\" & APPDATA_FOLDER, "Sub" is entered but its APPDATA_FOLDER child
                    ' is skipped. TrimEnd makes both paths end without a separator before the
                    ' case-insensitive compare.
                    If String.Compare(dir.FullName, New DirectoryInfo(CommonUserDataPath).FullName.TrimEnd("\"c), StringComparison.InvariantCultureIgnoreCase) = 0 Then Continue For
                    CopyDirectoryRecursively(dir, newDirectory.CreateSubdirectory(dir.Name), moveFiles)
                Catch ex As Exception
                    WriteToLog(Err.Number, Err.Description, "Common", "CopyDirectoryRecursively -Recursive")
                End Try
            Next dir

            ' After a move the source folder is deleted only when it holds no files and no
            ' subfolders; otherwise the folder stays and a log line is written.
            If moveFiles Then
                Try

                    Dim strDirectories As String() = Directory.GetDirectories(existingDirectory.FullName)
                    If strDirectories.Length = 0 Then
                        Dim strFiles As String() = Directory.GetFiles(existingDirectory.FullName)
                        If strFiles.Length = 0 Then
                            existingDirectory.Delete()
                        Else
                            WriteToLog(Err.Number, Err.Description, "Common", "CopyDirectoryRecursively-Delete empty directory")
                        End If
                    Else
                        WriteToLog(Err.Number, Err.Description, "Common", "CopyDirectoryRecursively-Delete empty directory-The directory still contains some sub-directories")
                    End If

                Catch ex As Exception
                    WriteToLog(Err.Number, Err.Description, "Common", "CopyDirectoryRecursively-Delete empty directory")
                End Try
            End If
        Catch ex As Exception
            MessageBox.Show("Unable to copy existing settings to the new location due to the following error" + ControlChars.NewLine + ControlChars.NewLine + ex.Message, "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            WriteToLog(Err.Number, Err.Description, "Common", "CopyDirectoryRecursively")
        End Try


    End Sub

    ''' <summary>
    ''' Returns True when any process with the NTFS_AUDITOR name exists, which includes the calling
    ''' process if it runs under that name. An empty first lookup is repeated once, and any
    ''' exception also yields True, so False means both lookups found nothing.
    ''' </summary>
    Public Function EnsureApplicationInstanceRunning() As Boolean
        EnsureApplicationInstanceRunning = False
        Dim CurrentProcesses As Process() = Nothing
        Try
            ' Try to find the current instance running..
            CurrentProcesses = Process.GetProcessesByName(NTFS_AUDITOR)
            If CurrentProcesses IsNot Nothing AndAlso CurrentProcesses.Length > 0 Then
                EnsureApplicationInstanceRunning = True
            Else
                CurrentProcesses = Nothing
                CurrentProcesses = Process.GetProcessesByName(NTFS_AUDITOR)
                If CurrentProcesses IsNot Nothing AndAlso CurrentProcesses.Length > 0 Then
                    EnsureApplicationInstanceRunning = True
                End If
            End If
        Catch exAppInstance As InvalidOperationException
            EnsureApplicationInstanceRunning = True
            WriteToLog(Err.Number, Err.Description, "Common", "EnsureApplicationInstanceRunning")
        Catch ex As Exception
            EnsureApplicationInstanceRunning = True
            WriteToLog(Err.Number, Err.Description, "Common", "EnsureApplicationInstanceRunning")
        End Try
        Return EnsureApplicationInstanceRunning
    End Function

    ''' <summary>
    ''' Fills the AR20 component with product details and the current paths, then shows its
    ''' activation dialog with the two callbacks. Once ShowLicenseActivationDialog returns,
    ''' CheckEval(False) rereads the licence so any activation made in the dialog reaches the global
    ''' flags. Any exception shows one error box and leaves the licence globals unchanged.
    ''' </summary>
    Public Sub ShowAboutDialog(ByVal parent As System.Windows.Forms.Form, ByVal productLogo As Bitmap, Optional ByVal loadAtStartup As Boolean = False)
        Dim EvalType As EvalTypeEnum
        Dim EvalComp As Pelvera.Office.Application.AR20 = Nothing
        Try
            'create an instance of the evaluation component
            EvalComp = New Pelvera.Office.Application.AR20
            If Not EvalComp Is Nothing Then

                EvalComp.CommonAppDataPath = CommonApplicationPath
                EvalComp.CustomerName = gstrProductLongName
                EvalComp.ProductKey = gstrProductShortName
                EvalComp.VersionNumber = VersionNumber
                EvalComp.Copyright = CopyRight
                EvalComp.DisplayFullCaption(DefaultCaption) = False

                EvalType = CType(gVssEvalType, EvalTypeEnum)

                'use the ShowLicenseActivationDialog method to display the license activation dialog
                EvalComp.ShowLicenseActivationDialog(parent,
                                                     loadAtStartup,
                                                     productLogo,
                                                     ProgramFilePath(""),
                                                     CommonAppDataPath,
                                                     CommonUserDataPath,
                                                     NTFS_AUDITOR,
                                                     False,
                                                     settingsFolderCopyCallback,
                                                     licenseActivatedCallback)

                CheckEval(False)
                EvalComp = Nothing
            Else
                MessageBox.Show("Unable to create evaluation component", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
            MessageBox.Show("Unable to create evaluation component", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the licence state from 008's LicenseManager into gVssEvalType, gblnEvalExpired,
    ''' GB_FullVersion, gstrLicenseType and the evaluation day counts; with showDialog the licence
    ''' key dialog is shown first. A copy without a licence or evaluation counts as expired.
    ''' </summary>
    Public Sub CheckEval(ByVal showDialog As Boolean)
        Try
            Dim licenser As New Activation.LicenseManager
            licenser.ApplicationTitle = gstrProductLongName
            licenser.ProductCode = gstrProductShortName
            licenser.ProductVersion = VersionNumber
            licenser.SetLicenseFolder(CommonAppDataPath)
            ' ConfigureLicense runs only when the caller asks for the dialog; ShowAboutDialog
            ' passes False because its own dialog has already handled activation.
            If showDialog Then licenser.ConfigureLicense()
            ' None becomes expired, Trial becomes evaluation, and every other kind becomes full,
            ' so two of the VSSEvalType values are never produced here.
            Select Case licenser.CheckLicense(gstrProductLongName, gstrProductShortName, 1)
                Case Activation.LicenseManager.LicenseKind.None
                    gVssEvalType = VSSEvalType.VSSEvalTypeExpired
                Case Activation.LicenseManager.LicenseKind.Trial
                    gVssEvalType = VSSEvalType.VssEvalTypeEval
                Case Else
                    gVssEvalType = VSSEvalType.VssEvalTypeFull
            End Select
            ' Both flags are derived from the value just set; if a call after this point fails,
            ' they are already updated while the later fields keep their old values.
            gblnEvalExpired = (gVssEvalType = VSSEvalType.VSSEvalTypeExpired)
            GB_FullVersion = (gVssEvalType = VSSEvalType.VssEvalTypeFull)
            gstrLicenseType = licenser.LicenseType
            giMaxEvalDays = licenser.GetEvaluationDays()
            giNthEvalDay = licenser.GetUsageCount()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Common", "CheckEval")
        End Try
    End Sub

    ''' <summary>
    ''' Fills the combo with saved profiles and makes sure the current Windows user (My.User.Name,
    ''' e.g. "CORP\jsmith") is listed and selected. FindStringExact ignores case, so a saved
    ''' "corp\jsmith" counts as present, gets selected, and no duplicate is added. The list is never
    ''' empty after the first block, so the selection step always runs.
    ''' </summary>
    Public Sub LoadExistingProfiles(ByRef cboUserName As System.Windows.Forms.ComboBox)
        'function to load the existing profiles
        Dim listProfiles As List(Of String) = New List(Of String)
        Dim iProfileToBeSelected As Integer = 0
        Try
            cboUserName.Items.Clear()
            listProfiles = ProfileManagment.GetProfiles
            cboUserName.Items.AddRange(listProfiles.ToArray)
            If cboUserName.Items.Count > 0 Then
                iProfileToBeSelected = cboUserName.FindStringExact(My.User.Name)
                If iProfileToBeSelected = -1 Then
                    cboUserName.Items.Add(My.User.Name)
                End If
            Else
                cboUserName.Items.Add(My.User.Name)
            End If
            If cboUserName.Items.Count > 0 Then
                Dim iIndex As Integer = 0
                iIndex = cboUserName.FindStringExact(My.User.Name)
                cboUserName.SelectedIndex = iIndex
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "LoadExistingProfiles")
        End Try
    End Sub

    ''' <summary>
    ''' Returns False for Enter (13) and Space (32) and True for every other key code.
    ''' </summary>
    Public Function IgnoreKeyboardInputForNodeSelection(ByRef KeyCode As Short) As Boolean
        Dim blnSetNothing As Boolean
        Select Case KeyCode
            Case 13, 32
                blnSetNothing = True
            Case Else
                blnSetNothing = False
        End Select
        If blnSetNothing = True Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Counts checked direct children only; grandchildren are not visited. The node must have at
    ''' least one child: with none, FirstNode is Nothing and reading Checked throws, and there is no
    ''' handler here.
    ''' </summary>
    Public Function GetChildSelCount(ByRef ANode As System.Windows.Forms.TreeNode) As Short
        Dim node As System.Windows.Forms.TreeNode
        Dim ChildSelCount As Short
        node = ANode.FirstNode
        Do
            If node.Checked Then ChildSelCount = ChildSelCount + 1
            node = node.NextNode
        Loop While node IsNot Nothing
        GetChildSelCount = ChildSelCount
    End Function

    ''' <summary>
    ''' Get PDC name from the inputted domain
    ''' </summary>
    ''' <param name="strInputtedDomainName">Domain name to get the PDC name</param>
    ''' <param name="blnIsDNS">If the inputted domain is DNS or Flat domain name</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetPDCName(ByVal strInputtedDomainName As String, Optional ByRef blnIsDNS As Boolean = False) As String
        Dim pBuf As IntPtr = IntPtr.Zero
        Dim d As New DomainControllerInfo
        Dim iResult As Integer
        Try
            If Not String.IsNullOrEmpty(strInputtedDomainName) Then
                iResult = WindowsNetwork.Netapi32.DsGetDcName("", strInputtedDomainName, 0, "", DsGetDcFlags.DS_FLAGS_NONE, pBuf)
                If iResult = 0 Then
                    ' PtrToStructure copies the strings into managed memory, so freeing the buffer
                    ' on the next line does not affect d.
                    d = CType(System.Runtime.InteropServices.Marshal.PtrToStructure(pBuf, GetType(DomainControllerInfo)), DomainControllerInfo)
                    WindowsNetwork.Netapi32.NetApiBufferFree(pBuf)
                    If d.DomainControllerAddressType = DsAddressType.DS_INET_ADDRESS Then
                        blnIsDNS = True
                    Else
                        blnIsDNS = False
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetPDCName")
        End Try
        Return d.DomainControllerName
    End Function

    ''' <summary>
    ''' Opens ARKMain.lst (MDB) or the per-machine SQL database, reads tblADServers rows for the
    ''' domain, and adds one tree node per host. Node keys are "D" + domain + "\" + host, e.g.
    ''' "DCORP\SRV1", and ContainsKey on that key stops repeated calls from adding duplicates under
    ''' a domain node. Errors are not logged; the Catch only closes the recordset and connection.
    ''' </summary>
    Public Sub AddNodes(ByRef ATree As System.Windows.Forms.TreeView, ByRef ANodeDomain As System.Windows.Forms.TreeNode, ByRef ABWithSelectedPicture As Boolean, ByRef AStr_SelPict As String, Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True)
        Dim AObjCN As Object = New Object
        Dim AObjRS As Object = Nothing
        Dim _treeNode As System.Windows.Forms.TreeNode
        Dim ObjRsSRC As Object = Nothing
        Dim StrDomain As String = String.Empty
        Dim strDatabasePath As String
        Dim blnOpenReturn As Boolean = False
        Dim blnOpenRecordSet As Boolean = False

        Try
            ' In rooted mode the domain is read from the node text; otherwise AStr_DomainName is
            ' used, which may also be the default empty string.
            If (ABWithRoot And (Not ANodeDomain Is Nothing)) Then
                StrDomain = ANodeDomain.Text
            Else
                StrDomain = AStr_DomainName
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ObjRsSRC = CreateObject("ADODB.Connection")
                AObjRS = CreateObject("ADODB.Recordset")
                strDatabasePath = CurrentPath("ARKMain.lst")
                blnOpenReturn = OpenConnection(ObjRsSRC, strDatabasePath)
            Else
                blnOpenReturn = OpenDBConnectionEx(ObjRsSRC, "NTFSSecurityAuditor-" & My.Computer.Name)
            End If
            If blnOpenReturn = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    blnOpenRecordSet = OpenRecordSet(AObjRS, "Select distinct * from tblADServers where [Domain Name]=" & Quotes(StrDomain), ObjRsSRC, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly, mGlob.CursorLocationEnum.adUseClient)
                Else
                    blnOpenRecordSet = OpenRecordsetEx(ObjRsSRC, AObjRS, "Select distinct * from [MainDBtblADServers] where [Domain Name]=" & Quotes(StrDomain))
                End If
                If blnOpenRecordSet = True Then
                    If (ABWithRoot And (Not ANodeDomain Is Nothing)) Then
                        ' Rooted mode expects ANodeDomain to hold a placeholder first child. With
                        ' no rows, the placeholder is turned into an error message; otherwise it
                        ' is removed before any grouping node is added, so index 0 is still the
                        ' placeholder.
                        If AObjRS.EOF = True Then
                            ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                            ANodeDomain.ImageKey = "domainerror"
                            ANodeDomain.FirstNode.ImageKey = "computererror" 'ComputersError
                            ANodeDomain.FirstNode.SelectedImageKey = "computererror"
                        Else
                            ANodeDomain.Nodes(0).Remove()
                        End If
                        Do While AObjRS.EOF = False
                            ' Rows whose "Server Type" equals DC_KEY go under the "Domain
                            ' Controllers" group and all others under the WK_KEY group; each group
                            ' node is created the first time a host needs it.
                            If CType(AObjRS("Server Type").value, String) = DC_KEY Then
                                If Not ANodeDomain Is Nothing Then
                                    If Not ANodeDomain.Nodes.ContainsKey(DC_KEY) Then
                                        Dim node As TreeNode = ANodeDomain.Nodes.Add(DC_KEY, DC_TEXT)
                                        node.Tag = DC_KEY
                                    End If
                                End If
                                If (Not ANodeDomain Is Nothing) And _
                                (Not ANodeDomain.Nodes(DC_KEY).Nodes.ContainsKey("D" + ANodeDomain.Text + "\" & AObjRS("Host Name").value)) Then
                                    _treeNode = ANodeDomain.Nodes(DC_KEY).Nodes.Add("D" + ANodeDomain.Text + "\" & AObjRS("Host Name").value, AObjRS("Host Name").value, AStr_SelPict, AStr_SelPict)
                                    _treeNode.Tag = "server"
                                    If (ABWithSelectedPicture = True) Then
                                        _treeNode.SelectedImageKey = "greencomputersel"
                                    End If
                                End If
                            Else
                                If (Not ANodeDomain Is Nothing) Then
                                    If Not ANodeDomain.Nodes.ContainsKey(WK_KEY) Then
                                        Dim node As TreeNode = ANodeDomain.Nodes.Add(WK_KEY, WK_TEXT)
                                        node.Tag = WK_KEY
                                    End If
                                    If (Not ANodeDomain.Nodes(WK_KEY).Nodes.ContainsKey("D" + ANodeDomain.Text + "\" & AObjRS("Host Name").value)) Then
                                        _treeNode = ANodeDomain.Nodes(WK_KEY).Nodes.Add("D" + ANodeDomain.Text + "\" & AObjRS("Host Name").value, AObjRS("Host Name").value, AStr_SelPict, AStr_SelPict)
                                        _treeNode.Tag = "server"
                                        If (ABWithSelectedPicture = True) Then
                                            _treeNode.SelectedImageKey = "greencomputersel"
                                        End If
                                    End If
                                Else
                                    ATree.Nodes.Add("D" + StrDomain + "\" & AObjRS("Host Name").value, AObjRS("Host Name").value, AStr_SelPict, AStr_SelPict).Tag = "server"
                                End If

                            End If
                            AObjRS.MoveNext()
                        Loop
                    Else
                        ' In unrooted mode the whole tree is cleared first. With ANodeDomain
                        ' Nothing, hosts are added flat at the tree root using StrDomain in the
                        ' key, with no grouping nodes and no duplicate check.
                        ATree.Nodes.Clear()
                        If AObjRS.EOF Then
                            ' An empty result leaves a single root node with an empty key and the
                            ' domainerror image.
                            ATree.Nodes.Add("", "No Servers/Workstations found", "domainerror")
                        Else
                            Do While AObjRS.EOF = False
                                If CType(AObjRS("Server Type").value, String) = DC_KEY Then
                                    If Not ANodeDomain Is Nothing Then
                                        If Not ANodeDomain.Nodes.ContainsKey(DC_KEY) Then
                                            Dim node As TreeNode = ANodeDomain.Nodes.Add(DC_KEY, DC_TEXT)
                                            node.Tag = DC_KEY
                                        End If
                                    End If
                                    If (Not ANodeDomain Is Nothing) Then
                                        If (Not ANodeDomain.Nodes(DC_KEY).Nodes.ContainsKey("D" + ANodeDomain.Text + "\" & AObjRS("Host Name").value)) Then
                                            Dim node As TreeNode = ANodeDomain.Nodes(DC_KEY).Nodes.Add("D" + ANodeDomain.Text + "\" & AObjRS("Host Name").value, AObjRS("Host Name").value, AStr_SelPict, AStr_SelPict)
                                            node.Tag = "server"
                                            If (ABWithSelectedPicture = True) Then
                                                node.SelectedImageKey = "greencomputersel"
                                            End If
                                        End If
                                    Else
                                        ATree.Nodes.Add("D" + StrDomain + "\" & AObjRS("Host Name").value, AObjRS("Host Name").value, AStr_SelPict, AStr_SelPict).Tag = "server"
                                    End If
                                Else
                                    If (Not ANodeDomain Is Nothing) Then
                                        If (Not ANodeDomain.Nodes.ContainsKey(WK_KEY)) Then
                                            Dim node As TreeNode = ANodeDomain.Nodes.Add(WK_KEY, WK_TEXT)
                                            node.Tag = WK_KEY
                                        End If

                                        If (Not ANodeDomain.Nodes(WK_KEY).Nodes.ContainsKey("D" + ANodeDomain.Text + "\" & AObjRS("Host Name").value)) Then
                                            _treeNode = ANodeDomain.Nodes(WK_KEY).Nodes.Add("D" + ANodeDomain.Text + "\" & AObjRS("Host Name").value, AObjRS("Host Name").value, AStr_SelPict, AStr_SelPict)
                                            _treeNode.Tag = "server"
                                            If (ABWithSelectedPicture = True) Then
                                                _treeNode.SelectedImageKey = "greencomputersel"
                                            End If
                                        End If
                                    Else
                                        ATree.Nodes.Add("D" + StrDomain + "\" & AObjRS("Host Name").value, AObjRS("Host Name").value, AStr_SelPict, AStr_SelPict).Tag = "server"
                                    End If

                                End If
                                AObjRS.MoveNext()
                            Loop
                        End If
                    End If
                End If
                ' The database is closed here only after a successful open. On an exception
                ' the Catch block closes them.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(AObjRS)
                    CloseConnection(ObjRsSRC)
                Else
                    CloseRecordsetEx(AObjRS)
                    CloseDBConnectionEx(ObjRsSRC)
                End If
            End If
        Catch ex As Exception
            CloseRecordsetAndConnection(AObjRS, ObjRsSRC)
            If Not (ObjRsSRC Is Nothing) Then
                ObjRsSRC = Nothing
            End If
            If Not (AObjRS Is Nothing) Then
                AObjRS = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The first cell becomes both the item key and text, the second cell the text of the next
    ''' subitem, and the third that subitem's Tag. A freshly added item has exactly one subitem (its
    ''' own text), so the insert at index 1 is the path normally taken. A Nothing cell value throws,
    ''' and there is no handler here.
    ''' </summary>
    Public Sub AddSelectedRowsToListView(ByRef objlistview As ListView, ByRef row As DataGridViewRow)
        Dim lstViewItem As ListViewItem = objlistview.Items.Add(row.Cells(0).Value.ToString(),
                row.Cells(0).Value.ToString(), "")
        If lstViewItem.SubItems.Count > 1 Then
            lstViewItem.SubItems(0).Text = row.Cells(1).Value.ToString()
            lstViewItem.SubItems(0).Tag = row.Cells(2).Value.ToString()
        Else
            Dim ls As ListViewItem.ListViewSubItem = New ListViewItem.ListViewSubItem
            ls.Text = row.Cells(1).Value.ToString()
            ls.Tag = row.Cells(2).Value.ToString()
            lstViewItem.SubItems.Insert(1, ls)
        End If
    End Sub

    ''' <summary>
    ''' Appends a three-line entry: a dash rule, a date-and-time line, and the object-function name
    ''' with the error number and message separated by tabs. The rule is 90 minus the length of
    ''' "object-function", so "mGlob-HasData" (13 characters) gets 77 dashes. Any failure ends the
    ''' call silently, and the path is resolved again on each call, so entries follow the current
    ''' data folder.
    ''' </summary>
    Public Sub WriteToLog(ByVal aErrorNumber As Integer, _
                         ByVal aErrorMessage As String, _
                        ByVal aObjectName As String, _
                        ByVal aFunctionName As String)
        On Error GoTo ErrHandler
        Dim iFNo As Int16
        Dim iFillLen As Int16
        ' Runs first so a missing log file gets its header before the entry; InitLog opens and
        ' closes the file itself, so each entry opens the file twice.
        InitLog()
        iFNo = FreeFile()

        FileOpen(iFNo, CurrentPath("NTFSSecurityAuditorErrorLog.Log"), OpenMode.Append)
        ' A name longer than 90 characters makes this negative, StrDup then throws, and the
        ' handler ends the call with no entry written.
        iFillLen = (90 - Len(aObjectName & "-" & aFunctionName))

        PrintLine(iFNo, VB.Right("  ", 2) & VB.StrDup(iFillLen, "-") & VB.Right("  ", 2))

        ' Writes the date as MM-dd-yyyy and the time as HH:mm:ss on one line, separated by 43
        ' spaces.
        PrintLine(iFNo, VB.Right("  ", 2) & Format(Month(Now), "0#") & "-" & Format(VB.Day(Now), "0#") & "-" & Format(VB.Year(Now), "####") & VB.Space(43) & " " & Format(VB.Hour(Now), "0#") & ":" & Format(VB.Minute(Now), "0#") & ":" & Format(VB.Second(Now), "0#"))
        PrintLine(iFNo, VB.Right("  ", 2) & Space(3) & aObjectName & "-" & aFunctionName & Chr(9) & aErrorNumber & Chr(9) & aErrorMessage)

EndFunction:
        ' iFNo stays 0 if FreeFile itself failed, so nothing is closed then.
        If iFNo Then
            FileClose(iFNo)
        End If
        Exit Sub
ErrHandler:
        Resume EndFunction
    End Sub

    ''' <summary>
    ''' Dir returns an empty string when the log file is missing, which marks it as new; opening in
    ''' Append mode creates the file, and only then is the header written. On Error Resume Next
    ''' skips any failing line, so a missing folder simply produces no log.
    ''' </summary>
    Public Sub InitLog()
        Dim iFNo As Int16
        Dim blnFileCreate As Boolean

        On Error Resume Next
        iFNo = FreeFile()
        blnFileCreate = (Len(Dir(CurrentPath("NTFSSecurityAuditorErrorLog.Log"))) = 0)
        'Creates the error file
        FileOpen(iFNo, CurrentPath("NTFSSecurityAuditorErrorLog.Log"), OpenMode.Append)
        If blnFileCreate Then
            PrintLine(iFNo, VB.Space(24) & DefaultCaption & VB.Space(1))

            PrintLine(iFNo, "-----------------------------------------------------------------------------------------------------------")
            PrintLine(iFNo, CopyRight)
            PrintLine(iFNo, "-----------------------------------------------------------------------------------------------------------")
            PrintLine(iFNo, "Current Server   : " & Environ("COMPUTERNAME"))
            PrintLine(iFNo, "Operating System : " & My.Computer.Info.OSFullName)

            PrintLine(iFNo, VB.StrDup(110, "-"))
        End If
        FileClose(iFNo)
    End Sub

    ''' <summary>
    ''' Runs "Select distinct count(*) as Field1 from &lt;table&gt; [Where &lt;condition&gt;]" with
    ''' both strings inserted as given, so the caller supplies any brackets and quoting. Example:
    ''' ("tblServers", path, "[Server Type]='DC'"). Returns the count, 0 when the connection fails
    ''' or no row comes back, and -1 after a logged error.
    ''' </summary>
    Public Function GetRecordCount(ByVal strTableName As String, _
                                ByVal strDatabase As String, _
                                ByVal strCondition As String) As Integer

        On Error GoTo ErrHandler
        Dim ObjCn As Object = Nothing
        Dim ObjRs As Object = Nothing
        Dim x As Integer = 0
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            ObjCn = CreateObject("ADODB.Connection")
            ObjRs = CreateObject("ADODB.RecordSet")
            If OpenConnection(ObjCn, strDatabase) Then
                ' Execute returns a new recordset, which replaces the one created above; a nonzero
                ' State means it is open.
                ObjRs = ObjCn.Execute("Select distinct count(*) as Field1 from " & strTableName & IIf(Len(strCondition) > 0, " Where " & strCondition, ""))
                If Not (ObjRs Is Nothing) Then
                    If ObjRs.State Then
                        If Not ObjRs.eof Then
                            x = ObjRs("Field1").Value
                        End If
                        CloseRecordset(ObjRs)
                    End If
                End If
                CloseConnection(ObjCn)
            End If
        Else
            If OpenDBConnectionEx(ObjCn, strDatabase) Then
                ObjRs = ObjCn.Execute("Select distinct count(*) as Field1 from " & strTableName & IIf(Len(strCondition) > 0, " Where " & strCondition, ""))
                If Not (ObjRs Is Nothing) Then
                    If ObjRs.State Then
                        If Not ObjRs.eof Then
                            x = ObjRs("Field1").Value
                        End If
                        CloseRecordsetEx(ObjRs)
                    End If
                End If
                CloseDBConnectionEx(ObjCn)
            End If
        End If

' The close helpers set the variables to Nothing after closing, so these second calls are skipped
' on the normal path and only matter after an error jumped here.
final:
        GetRecordCount = x
        If Not (ObjCn Is Nothing) Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(ObjCn)
            Else
                CloseDBConnectionEx(ObjCn)
            End If
        End If
        If Not (ObjRs Is Nothing) Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseRecordset(ObjRs)
            Else
                CloseRecordsetEx(ObjRs)
            End If
        End If
        Exit Function
ErrHandler:
        WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "GetRecordCount")
        x = -1
        Resume final
    End Function

#End Region

#Region "Application Path Management"

    ''' <summary>
    ''' Reads the SOAP-serialized installer state file from the executable's folder and returns
    ''' propertyName from the first nested saved state that holds it. If the file is missing or
    ''' unreadable, or the key is absent, it returns the default subfolder under the common
    ''' application data folder. It never writes to the log, so WriteToLog can use it without
    ''' recursing.
    ''' </summary>
    Public Function RetrieveDataFromInstallState(ByVal propertyName As String) As String
        Dim ex As Exception
        Dim errMessage As String
        Dim strCommonApplicationDataFolder As String = String.Empty
        Dim strInstallStatePath As String
        Dim hasReadPropertyValue As Boolean
        Dim formatter As Runtime.Serialization.Formatters.Soap.SoapFormatter
        Dim objStream As Stream
        Dim ht As Hashtable
        Dim savedStateList As IDictionary()
        Dim savedState As IDictionary
        Try
            errMessage = String.Empty
            strCommonApplicationDataFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Pelvera\" & APPDATA_FOLDER)

            ' Start with the assumption that INSTALLSTATE file will be in the same folder as the assembly
            strInstallStatePath = Path.Combine(Application.StartupPath, "NTFSAUDITORInstaller.InstallState")
            If File.Exists(strInstallStatePath) Then
                ' INSTALLSTATE file exists in the setup folder
                objStream = Nothing
                hasReadPropertyValue = False

                Try
                    'Format the contents of the stream into a hashtable
                    objStream = New FileStream(strInstallStatePath, FileMode.Open, FileAccess.Read, FileShare.None)
                    formatter = New Runtime.Serialization.Formatters.Soap.SoapFormatter()
                    ht = CType(formatter.Deserialize(objStream), Hashtable)


                    'Read the needed value from the hashtable
                    If Not ht Is Nothing And ht.ContainsKey("_reserved_nestedSavedStates") Then
                        savedStateList = CType(ht("_reserved_nestedSavedStates"), IDictionary())
                        If savedStateList IsNot Nothing Then
                            For Each savedState In savedStateList
                                If savedState.Contains(propertyName) Then
                                    ' The value is used as stored; an empty string passes through,
                                    ' and CommonAppDataPath then falls back to the per-user folder
                                    ' when it cannot create it.
                                    strCommonApplicationDataFolder = savedState(propertyName).ToString()
                                    hasReadPropertyValue = True
                                    Exit For
                                End If
                            Next
                        End If
                    End If

                    ' Report failure if information was not read
                    If Not hasReadPropertyValue Then
                        errMessage = String.Format("The INSTALLSTATE file '{0}' does not contain '{1}' information.", strInstallStatePath, propertyName)
                    End If
                Catch ex
                    ' Return the error message
                    errMessage = ex.Message
                    strCommonApplicationDataFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Pelvera\" & APPDATA_FOLDER)
                Finally
                    ' Close the stream
                    If objStream IsNot Nothing Then
                        objStream.Flush()
                        objStream.Close()
                        objStream = Nothing
                    End If

                    ' Clean up
                    formatter = Nothing
                    ht = Nothing
                End Try
            Else
                errMessage = String.Format("The INSTALLSTATE file '{0}' is not found in the installation folder.", strInstallStatePath)
                strCommonApplicationDataFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Pelvera\" & APPDATA_FOLDER)
            End If

        Catch ex
            ' Return the error message
            errMessage = ex.Message
            strCommonApplicationDataFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Pelvera\" & APPDATA_FOLDER)
        End Try

        Return strCommonApplicationDataFolder
    End Function

#End Region

#Region "SQLESSENTIALS"

    ''' <summary>
    ''' Check for SQL Server existence
    ''' </summary>
    ''' <param name="strServerName">SQL Server name</param>
    ''' <param name="DatabaseName">Database name</param>
    ''' <param name="iAuthMode">Authentication mode</param>
    ''' <param name="strUserName">SQL User name</param>
    ''' <param name="strPassword">SQL Password</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CheckSQLExistence(ByVal strServerName As String, ByVal DatabaseName As String, Optional ByVal iAuthMode As Integer = 0, Optional ByVal strUserName As String = Nothing, Optional ByVal strPassword As String = Nothing) As Boolean
        Dim objConnectionObject As Object
        Dim strCriteria As String = String.Empty
        Dim strConnectionString As String = String.Empty
        CheckSQLExistence = False
        objConnectionObject = Nothing
        Try
            objConnectionObject = CreateObject("ADODB.Connection")
            If iAuthMode = AuthenticationMode.SQLAuthentication Then
                objConnectionObject.ConnectionString = "Provider=sqloledb;Data Source=" & strServerName & ";Initial Catalog=Master;User ID=" & strUserName & ";Password=" & strPassword
            ElseIf iAuthMode = AuthenticationMode.WindowsAuthentication Then
                objConnectionObject.ConnectionString = "Provider=sqloledb;Data Source=" & strServerName & ";Initial Catalog=Master;Integrated Security=SSPI"
            End If
            objConnectionObject.open()
            CheckSQLExistence = True
        Catch exp As Exception
            Dim ErrNumber As Integer = Err.Number
            Dim errSource As String = Err.Description
            CheckSQLExistence = False
            Call WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "CheckSQLExistence")
            MessageBox.Show("Error occured while opening connection " & vbCrLf & ErrNumber & vbCrLf & errSource, "NTFSSecurityAuditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            If CheckSQLExistence Then
                objConnectionObject.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Builds a SqlClient connection string from ADConnectionManager's server, credentials and
    ''' authentication mode, and opens it on the given database. The caller's variable is replaced
    ''' with the new connection. With the MDB back end it returns False and leaves the variable
    ''' untouched.
    ''' </summary>
    Public Function OpenSQLConnection(ByRef objConnectionObject As SqlClient.SqlConnection, Optional ByVal strDatabaseName As String = "Master") As Boolean
        OpenSQLConnection = False
        Dim strConnectionString As String = String.Empty
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                If ADConnectionManager.CurrentAuthMode = AuthenticationMode.SQLAuthentication Then
                    strConnectionString = "Data Source=" & ADConnectionManager.SQLServerName & ";Initial Catalog=" & strDatabaseName & ";User ID=" & ADConnectionManager.SQLServerUserName & ";Password=" & ADConnectionManager.SQLServerUserPassword
                ElseIf ADConnectionManager.CurrentAuthMode = AuthenticationMode.WindowsAuthentication Then
                    strConnectionString = "Data Source=" & ADConnectionManager.SQLServerName & ";Initial Catalog=" & strDatabaseName & ";Integrated Security=SSPI"
                End If
                objConnectionObject = New SqlConnection(strConnectionString)
                objConnectionObject.Open()
                OpenSQLConnection = True
            End If
        Catch sqlExp As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "OpenSQLConnection")
            OpenSQLConnection = False
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Returns True only if it closed a connection that was open; Nothing or an already closed
    ''' connection gives False. With SetNothing, the caller's variable is cleared in Finally even
    ''' when Close failed.
    ''' </summary>
    Public Function CloseSQLConnection(ByRef objConnectionObject As SqlClient.SqlConnection, Optional ByVal SetNothing As Boolean = False) As Boolean
        CloseSQLConnection = False
        Try
            If Not objConnectionObject Is Nothing Then
                If objConnectionObject.State = ConnectionState.Open Then
                    objConnectionObject.Close()
                    CloseSQLConnection = True
                End If
            End If
        Catch sqlExp As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "CloseSQLConnection")
            CloseSQLConnection = False
        Finally
            If SetNothing = True Then
                objConnectionObject = Nothing
            End If
        End Try
    End Function
#End Region

#Region "Common Database Actions"

    ''' <summary>
    ''' True only when the query returns at least one row; a failed open or a logged error leaves
    ''' the default False. AStr_DbFullName is a Jet file path for MDB and a database name for SQL,
    ''' as with the other branching helpers.
    ''' </summary>
    Public Function HasData(ByRef AStr_Query As String, ByRef AStr_DbFullName As String) As Boolean
        On Error GoTo ErrHandler
        Dim objCn As Object = Nothing
        Dim objRs As Object = Nothing
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objCn = CreateObject("ADODB.Connection")
            objRs = CreateObject("ADODB.Recordset")
            If OpenConnection(objCn, AStr_DbFullName) Then
                If OpenRecordSet(objRs, AStr_Query, objCn, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly, mGlob.CursorLocationEnum.adUseClient) Then
                    HasData = Not objRs.EOF
                    CloseRecordset(objRs, True)
                End If
                CloseConnection(objCn)
            End If
        Else
            If OpenDBConnectionEx(objCn, AStr_DbFullName) Then
                If OpenRecordsetEx(objCn, objRs, AStr_Query) Then
                    HasData = Not objRs.EOF
                    CloseRecordsetEx(objRs)
                End If
                CloseDBConnectionEx(objCn)
            End If
        End If
final:
        If Not objRs Is Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseRecordset(objRs, True)
            Else
                CloseRecordsetEx(objRs)
            End If
        End If
        If Not objCn Is Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(objCn)
            Else
                CloseDBConnectionEx(objCn)
            End If
        End If
        Exit Function
ErrHandler:
        WriteToLog(Err.Number, Err.Description, "mGlob", "HasData")
        Resume final
    End Function

    ''' <summary>
    ''' Uses the Jet helpers only, so it serves the MDB back end; ZapSQLTable is the SQL form. The
    ''' result of OpenConnection is not tested: if the open fails, Execute raises, and the handler
    ''' closes and returns False without logging. An empty condition deletes every row of the table.
    ''' </summary>
    Public Function Zap(ByVal Astr_TableName As String, ByVal Astr_DbName As String, Optional ByVal astrCondition As String = "") As Boolean
        On Error GoTo ErrHandler
        Dim objCn As Object = CreateObject("ADODB.Connection")
        OpenConnection(objCn, Astr_DbName)
        objCn.Execute("Delete from " & Astr_TableName & IIf(Len(astrCondition) > 0, " Where " & astrCondition, ""), , adExecuteNoRecords)
        CloseConnection(objCn)
        Return True
ErrHandler:
        CloseConnection(objCn)
        Return False
    End Function

    ''' <summary>
    ''' Creates the connection when the caller passes Nothing and opens the file path with the Jet
    ''' 4.0 OLE DB provider, e.g. OpenConnection(cn, CurrentPath("ARKMain.lst")). Failures are
    ''' logged and return False.
    ''' </summary>
    Public Function OpenConnection(ByRef objConnection As Object, ByVal strDatabaseName As String) As Boolean
        On Error GoTo ErrHandler
        OpenConnection = False
        If objConnection Is Nothing Then
            objConnection = CreateObject("ADODB.Connection")
        End If
        If Not objConnection Is Nothing Then
            With objConnection
                .Provider = "Microsoft.Jet.OLEDB.4.0"
                .Open(strDatabaseName)
            End With
            OpenConnection = True
        End If
final:
        Exit Function
ErrHandler:
        OpenConnection = False
        WriteToLog(Err.Number, Err.Description, "mGlob", "ArkMain-OpenConnection")
        Resume final
    End Function

    ''' <summary>
    ''' The result starts as True and only the error handler changes it. Lock type, cursor type and
    ''' location are set before Open because ADO reads them when the recordset opens; with
    ''' adUseClient, ADO supplies a static cursor whatever CursorType asks for.
    ''' </summary>
    Public Function OpenRecordSet(ByRef aObjRs As Object, ByVal AStr_Query As String, ByVal aObjCn As Object, Optional ByVal AE_CursorType As CursorTypeEnum = CursorTypeEnum.adOpenDynamic, Optional ByVal AE_LockType As LockTypeEnum = LockTypeEnum.adLockPessimistic, Optional ByVal AE_CursorLocation As CursorLocationEnum = CursorLocationEnum.adUseClient) As Boolean
        On Error GoTo ErrHandler
        OpenRecordSet = True
        If aObjRs Is Nothing Then
            aObjRs = CreateObject("ADODB.Recordset")
        End If
        If Not aObjRs Is Nothing Then
            With aObjRs
                .LockType = AE_LockType
                .CursorType = AE_CursorType
                .CursorLocation = AE_CursorLocation
                .ActiveConnection = aObjCn
                .Open(AStr_Query)
            End With
        End If
        Exit Function
ErrHandler:
        OpenRecordSet = False
        WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "OpenRecordset")
    End Function

    ''' <summary>
    ''' State 1 is ADO's adStateOpen, so only an open connection is closed; the caller's variable is
    ''' cleared in either case, and an error is logged before execution continues at the next line.
    ''' </summary>
    Public Sub CloseConnection(ByRef aObjCn As Object)
        On Error GoTo ErrHandler
        If aObjCn Is Nothing Then
            Exit Sub
        End If
        If aObjCn.state = 1 Then aObjCn.Close()
        aObjCn = Nothing
        Exit Sub
ErrHandler:
        WriteToLog(Err.Number, Err.Description, "mGlob", "CloseConnection")
        Resume Next
    End Sub

    ''' <summary>
    ''' abSetNothing defaults to True, so the caller's variable is cleared unless it explicitly asks
    ''' to keep the object.
    ''' </summary>
    Public Sub CloseRecordset(ByRef aObjRs As Object, Optional ByRef abSetNothing As Boolean = True)
        On Error GoTo ErrHandler
        If aObjRs Is Nothing Then
            Exit Sub
        End If
        If aObjRs.state = 1 Then
            aObjRs.Close()
            If Err.Number <> 0 Then
                aObjRs.CancelUpdate()
            End If
        End If
        If abSetNothing Then
            aObjRs = Nothing
        End If
        Exit Sub
ErrHandler:
        WriteToLog(Err.Number, Err.Description, "mGlob", "CloseRecordset")
        Resume Next
    End Sub

    ''' <summary>
    ''' Closes a recordset and then its connection with the close helpers of the back end in use.
    ''' </summary>
    Public Sub CloseRecordsetAndConnection(ByRef aObjRs As Object, ByRef aObjCn As Object)
        If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then
            CloseRecordset(aObjRs, True)
            CloseConnection(aObjCn)
        Else
            CloseRecordsetEx(aObjRs)
            CloseDBConnectionEx(aObjCn)
        End If
    End Sub

    ''' <summary>
    ''' Zap SQL database tables
    ''' </summary>
    ''' <param name="Astr_TableName">Table name to zap</param>
    ''' <param name="Astr_DbName">Database name</param>
    ''' <param name="astrCondition">Condition if any</param>
    ''' <returns>Boolean value. True if it is successully zapped, false otherwise</returns>
    ''' <remarks></remarks>
    Public Function ZapSQLTable(ByVal Astr_TableName As String, _
                             ByVal Astr_DbName As String, Optional ByVal astrCondition As String = "") As Boolean
        Dim strFileName As String = String.Empty
        Dim objCN As Object = Nothing
        ZapSQLTable = False
        Try
            If OpenDBConnectionEx(objCN, Astr_DbName) Then
                objCN.Execute("Delete from " & Astr_TableName & IIf(Len(astrCondition) > 0, " Where " & astrCondition, ""), , adExecuteNoRecords)
                ZapSQLTable = True
            End If
            CloseDBConnectionEx(objCN)
        Catch exp As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "ZapSQLTable")
            CloseDBConnectionEx(objCN)
        End Try
    End Function

    ''' <summary>
    ''' The caller's variable is set to Nothing first, so a connection passed in is dropped without
    ''' being closed. Only the SQL back end opens anything; strDestDBId is a database name such as
    ''' the per-machine name used by AddNodes. An authentication mode that is neither value leaves
    ''' the string empty and the open fails, which is logged.
    ''' </summary>
    Public Function OpenDBConnectionEx(ByRef objCnSrc As Object, ByVal strDestDBId As String) As Boolean
        Dim strConnectionString As String = String.Empty
        Dim ErrNumber As Integer
        Dim ErrDescription As String = String.Empty
        Dim errSource As String = String.Empty
        OpenDBConnectionEx = False
        objCnSrc = Nothing
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                objCnSrc = CreateObject("ADODB.Connection")


                If ADConnectionManager.CurrentAuthMode = AuthenticationMode.SQLAuthentication Then
                    objCnSrc.ConnectionString = "Provider=sqloledb;Data Source=" & ADConnectionManager.SQLServerName & ";Initial Catalog=" & strDestDBId & ";User ID=" & ADConnectionManager.SQLServerUserName & ";Password=" & ADConnectionManager.SQLServerUserPassword
                ElseIf ADConnectionManager.CurrentAuthMode = AuthenticationMode.WindowsAuthentication Then
                    objCnSrc.ConnectionString = "Provider=sqloledb;Data Source=" & ADConnectionManager.SQLServerName & ";Initial Catalog=" & strDestDBId & ";Integrated Security=SSPI"
                End If
                objCnSrc.open()
                OpenDBConnectionEx = True
            End If
        Catch exp As Exception
            ErrNumber = Err.Number
            ErrDescription = Err.Description
            OpenDBConnectionEx = False
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "OpenDBConnectionEx")
        End Try
    End Function

    ''' <summary>
    ''' Does nothing under the MDB back end, so a Jet connection passed here stays open and
    ''' referenced; MDB code must use CloseConnection instead.
    ''' </summary>
    Public Sub CloseDBConnectionEx(ByRef objCnSrc As Object)
        On Error GoTo ErrHandler
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            Err.Clear()
            If Not (objCnSrc Is Nothing) Then
                Err.Clear()
                If objCnSrc.state = 1 Then objCnSrc.Close()
                Err.Clear()
                objCnSrc = Nothing
            End If
        End If
        Exit Sub
ErrHandler:
        WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "CloseDBConnectionEx")
        Resume Next
    End Sub

    ''' <summary>
    ''' Same rule as CloseDBConnectionEx: only the SQL back end closes and clears the recordset, so
    ''' MDB recordsets need CloseRecordset.
    ''' </summary>
    Public Sub CloseRecordsetEx(ByRef objRsSrc As Object)
        On Error GoTo ErrHandler
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            Err.Clear()
            If Not (objRsSrc Is Nothing) Then
                Err.Clear()
                If objRsSrc.state = 1 Then objRsSrc.Close()
                Err.Clear()
                objRsSrc = Nothing
            End If
        End If
        Exit Sub
ErrHandler:
        WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "CloseRecordsetEx")
        Resume Next
    End Sub

    ''' <summary>
    ''' Reuses the caller's recordset, closing it first if it is open, and opens a keyset,
    ''' optimistic-lock cursor, so rows can be added or changed. The cursor location stays whatever
    ''' the recordset already has. Under the MDB back end it returns False without opening anything.
    ''' </summary>
    Public Function OpenRecordsetEx(ByRef objCnSrc As Object, ByRef objRsSrc As Object, ByVal strQuery As String) As Boolean
        OpenRecordsetEx = False
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                If objRsSrc Is Nothing Then
                    objRsSrc = CreateObject("ADODB.Recordset")
                End If
                If objRsSrc.state = 1 Then objRsSrc.Close()
                Err.Clear()
                objRsSrc.open(strQuery, objCnSrc, mGlob.CursorTypeEnum.adOpenKeyset, mGlob.LockTypeEnum.adLockOptimistic)
                OpenRecordsetEx = True
            End If
        Catch ex As Exception
            OpenRecordsetEx = False
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "OpenRecordsetEx")
        End Try
    End Function

    ''' <summary>
    ''' The location is applied only when a new recordset is created here; a recordset passed in
    ''' keeps its own location.
    ''' </summary>
    Public Function OpenRecordsetExWithLocation(ByRef objCnSrc As Object, ByRef objRsSrc As Object, ByVal strQuery As String, ByVal Location As mGlob.CursorLocationEnum) As Boolean
        OpenRecordsetExWithLocation = False
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                If objRsSrc Is Nothing Then
                    objRsSrc = CreateObject("ADODB.Recordset")
                    objRsSrc.CursorLocation = Location
                End If
                If objRsSrc.state = 1 Then objRsSrc.Close()
                Err.Clear()
                objRsSrc.open(strQuery, objCnSrc, mGlob.CursorTypeEnum.adOpenKeyset, mGlob.LockTypeEnum.adLockOptimistic)
                OpenRecordsetExWithLocation = True
            End If
        Catch ex As Exception
            OpenRecordsetExWithLocation = False
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "OpenRecordsetExWithLocation")
        End Try
    End Function

    ''' <summary>
    ''' The caller owns both objects and must close them with CloseRecordsetEx and
    ''' CloseDBConnectionEx; when the recordset fails to open, the connection is left open in
    ''' objCnSRC.
    ''' </summary>
    Public Function GetSQLRecordSet(ByRef objCnSRC As Object, _
    ByRef objSQLRS As Object, _
    ByVal strSQLDatabaseName As String, _
    ByVal strQuery As String) As Boolean
        GetSQLRecordSet = False
        Try
            ' True only when both the connection and the recordset opened.
            If OpenDBConnectionEx(objCnSRC, strSQLDatabaseName) Then
                GetSQLRecordSet = OpenRecordsetEx(objCnSRC, objSQLRS, strQuery)
            End If
        Catch exp As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "GetSQLRecordSet")
        End Try
    End Function

#End Region

#Region "Evaluation Domains"

    ''' <summary>
    ''' Asks the ARKInfo COM object for the NetBIOS computer and domain names, which it writes into
    ''' the two ByRef strings. A nonzero result is a failure: -1 is given a fixed message, and an
    ''' empty message becomes "An unknown error occurred." varErrorInfo then becomes a two-element
    ''' array {code, message}, which an exception also produces.
    ''' </summary>
    Public Function GetComputerDomainName(ByVal strComputerName As String, ByVal strUserName As String, ByVal strPassword As String, ByVal blnShowConnectAsDlg As Boolean, ByVal lngHandletoWindow As Integer, ByRef strNetbiosDomainName As String, ByRef strNetbiosComputerName As String, ByRef varErrorInfo As Object) As Boolean
        On Error GoTo ErrHandler
        Dim lngResult As Integer
        Dim objArkInfo As Object
        Dim strErrorMessage As String = ""
        objArkInfo = CreateObject("NTFSSecurityAuditorSupport.ARKInfo")
        objArkInfo.ErrorLogFileName = CurrentPath("NTFSSecurityAuditorErrorLog.Log")
        objArkInfo.WindowHWND = lngHandletoWindow
        lngResult = objArkInfo.GetNETBIOSName(strComputerName, strUserName, strPassword, blnShowConnectAsDlg, strNetbiosComputerName, strNetbiosDomainName, strErrorMessage)
        If lngResult <> 0 Then
            If lngResult = -1 Then
                strErrorMessage = "An exception occurred."
            End If
            ReDim varErrorInfo(1)
            varErrorInfo(0) = lngResult
            If ISEmpty(strErrorMessage) Then
                strErrorMessage = "An unknown error occurred."
            End If
            varErrorInfo(1) = strErrorMessage
            GetComputerDomainName = False
            WriteToLog(lngResult, strErrorMessage, "NTFSAUDITOR-Main-mGlob", "GetComputerDomainName")
        Else
            GetComputerDomainName = True
        End If
final:
        objArkInfo = Nothing
        Exit Function
ErrHandler:
        lngResult = Err.Number
        strErrorMessage = Err.Description
        ReDim varErrorInfo(1)
        varErrorInfo(0) = lngResult
        varErrorInfo(1) = strErrorMessage
        GetComputerDomainName = False
        WriteToLog(lngResult, strErrorMessage, "NTFSAUDITOR-Main-mGlob", "GetComputerDomainName")
        Resume final
    End Function

    ''' <summary>
    ''' Case-insensitive match through LCase, scanning the whole array. A blank name or a Nothing
    ''' list returns False, and a list that is not an array fails in UBound, which is logged and
    ''' also gives False. Example: "corp" against {"CORP"} is True.
    ''' </summary>
    Public Function LookupEvaluationDomainList(ByVal strDomainName As String, ByRef varEvalDomainList As Object) As Boolean
        On Error GoTo ErrHandler
        Dim iCounter As Short
        LookupEvaluationDomainList = False
        If Not ISEmpty(Trim(strDomainName)) Then
            If Not IsNothing(varEvalDomainList) Then
                For iCounter = 0 To UBound(varEvalDomainList)
                    If LCase(strDomainName) = LCase(varEvalDomainList(iCounter)) Then
                        LookupEvaluationDomainList = True
                    End If
                Next
            End If
        End If
final:
        Exit Function
ErrHandler:
        WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "LookupEvaluationDomainList")
        Resume final
    End Function

    ''' <summary>
    ''' Appends the name by growing the array by one with ReDim Preserve, without checking for
    ''' duplicates, then stores the new length as the global domain count. Example: a list with
    ''' UBound 1 (two names) becomes three names, and the count becomes 3. A blank name changes
    ''' nothing.
    ''' </summary>
    Public Function UpdateAppEvalDomainList(ByRef varAppEvaluationDomainList As Object, ByVal strDomainName As String) As Boolean
        Dim iUpperBound As Short
        If Not ISEmpty(Trim(strDomainName)) Then
            If IsNothing(varAppEvaluationDomainList) Then
                iUpperBound = 0
                ReDim varAppEvaluationDomainList(iUpperBound)
                varAppEvaluationDomainList(iUpperBound) = strDomainName
            Else
                iUpperBound = UBound(varAppEvaluationDomainList)
                ReDim Preserve varAppEvaluationDomainList(iUpperBound + 1)
                varAppEvaluationDomainList(iUpperBound + 1) = strDomainName
            End If
            If Not IsNothing(varAppEvaluationDomainList) Then
                SetAppEvalDomainCount(UBound(varAppEvaluationDomainList) + 1)
            End If
        End If
    End Function

    ''' <summary>
    ''' Only a positive count is stored; 0 or a negative value leaves the global unchanged and
    ''' returns False.
    ''' </summary>
    Public Function SetAppEvalDomainCount(ByVal iDomainCount As Short) As Boolean
        If iDomainCount > 0 Then
            mVariables.giAppEvaluationDomainCount = iDomainCount
            SetAppEvalDomainCount = True
        Else
            SetAppEvalDomainCount = False
        End If
    End Function

    ''' <summary>
    ''' Always opens ARKevn.dat through Jet, whatever the back end. The "WHERE 1=2" query returns no
    ''' rows but carries the table schema, so AddNew can add one row without reading existing data.
    ''' </summary>
    Public Function SaveEvaluationDomainName(ByVal strFlatDomainName As String) As Boolean
        On Error GoTo ErrHandler
        Dim blnConnectionOpened As Boolean
        Dim objCn As Object = Nothing
        Dim objRs As Object = Nothing
        blnConnectionOpened = False
        Dim blnRecordsetOpened As Boolean = False
        If Not ISEmpty(Trim(strFlatDomainName)) Then
            objCn = CreateObject("ADODB.Connection")
            blnConnectionOpened = OpenConnection(objCn, CurrentPath("ARKevn.dat"))
            If blnConnectionOpened Then
                objRs = CreateObject("ADODB.Recordset")
                blnRecordsetOpened = OpenRecordSet(objRs, "SELECT * FROM [tblEvalInfo] WHERE 1=2", objCn, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockOptimistic, mGlob.CursorLocationEnum.adUseClient)
                If blnRecordsetOpened Then
                    objRs.AddNew()
                    objRs("Domain Name") = strFlatDomainName
                    objRs.Update()
                    SaveEvaluationDomainName = True
                End If
            End If
        End If
final:
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseRecordset(objRs, True)
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseConnection(objCn)
        End If
        Exit Function
ErrHandler:
        WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "SaveEvaluationDomainName")
        SaveEvaluationDomainName = False
        Resume final
    End Function

    ''' <summary>
    ''' Clears the output, then fills a one-element array only when the table has rows. The loop
    ''' condition iCounter &lt; 1 stops after the first row, so the list holds at most one domain.
    ''' An empty table returns True with the list left Nothing, and a DBNull name becomes Nothing
    ''' through Nvl.
    ''' </summary>
    Public Function GetAppEvalDomainList(ByRef varEvaluationDomainList As Object) As Boolean
        On Error GoTo ErrHandler
        Dim blnConnectionOpened As Boolean
        Dim iCounter As Short
        Dim objCn As Object = Nothing
        Dim objRs As Object = Nothing
        blnConnectionOpened = False
        Dim blnRecordsetOpened As Boolean = False
        GetAppEvalDomainList = False
        If Not IsNothing(varEvaluationDomainList) Then
            varEvaluationDomainList = Nothing
        End If
        objCn = CreateObject("ADODB.Connection")
        blnConnectionOpened = OpenConnection(objCn, CurrentPath("ARKevn.dat"))
        If blnConnectionOpened Then
            objRs = CreateObject("ADODB.Recordset")
            objRs.CursorLocation = 3
            blnRecordsetOpened = OpenRecordSet(objRs, "SELECT * FROM [tblEvalInfo]", objCn, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly, mGlob.CursorLocationEnum.adUseClient)
            If blnRecordsetOpened Then
                If Not objRs.EOF And Not objRs.Bof Then
                    ReDim varEvaluationDomainList(0)
                End If
                iCounter = 0
                Do While Not objRs.EOF And iCounter < 1
                    varEvaluationDomainList(iCounter) = Nvl(objRs("Domain Name").Value, Nothing)
                    iCounter = iCounter + 1
                    objRs.MoveNext()
                Loop
                GetAppEvalDomainList = True
            End If
        End If
final:
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseRecordset(objRs, True)
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseConnection(objCn)
        End If
        Exit Function
ErrHandler:
        WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "GetAppEvalDomainList")
        GetAppEvalDomainList = False
        Resume final
    End Function

    ''' <summary>
    ''' The domain comes from the node text when its image is "computers", or from its parent's text
    ''' when the image is "greencomputer"; any other image, or a Nothing node, returns False without
    ''' a lookup.
    ''' </summary>
    Public Function IsValidHostSelection(ByRef objTreeNode As System.Windows.Forms.TreeNode) As Boolean
        Dim strDomainName As String = ""
        If Not objTreeNode Is Nothing Then
            If objTreeNode.ImageKey = "computers" Then
                strDomainName = objTreeNode.Text
            ElseIf objTreeNode.ImageKey = "greencomputer" Then
                If Not objTreeNode.Parent Is Nothing Then
                    strDomainName = objTreeNode.Parent.Text
                End If
            End If
        End If
        If Not ISEmpty(strDomainName) Then
            IsValidHostSelection = LookupEvaluationDomainList(strDomainName, mVariables.gvarAppEvaluationDomainList)
        End If
    End Function

    ''' <summary>
    ''' A blank name returns the default False; otherwise the result is the lookup in the global
    ''' evaluation domain list.
    ''' </summary>
    Public Function IsValidComboHostSelection(ByRef strDomainName As String) As Boolean
        If Not ISEmpty(strDomainName) Then
            IsValidComboHostSelection = LookupEvaluationDomainList(strDomainName, mVariables.gvarAppEvaluationDomainList)
        End If
    End Function

#End Region

#Region "Domain-Server"

    ''' <summary>
    ''' With blnRefreshList, it first empties the domain and server tables for the current back end
    ''' and enumeration mode. If the domain table is then empty, it starts enumeration:
    ''' ARKInfo.GetDomainList in browser mode, or ADConnectionManager.ShowStatusForDomainEnumeration
    ''' in Active Directory mode. True means enumeration was started; False means data was already
    ''' present, the SQL recordset could not be opened, or an error was logged.
    ''' </summary>
    Public Function GetDomainList(ByVal strDatabasePathName As String, ByVal blnRefreshList As Boolean) As Boolean
        On Error GoTo ErrHandler
        Dim blnResult As Boolean
        Dim objArkInfo, objCn, objRs As Object
        Dim strQuery As String = String.Empty
        blnResult = False
        objCn = Nothing
        objRs = Nothing
        If Not ISEmpty(strDatabasePathName) Then
            If blnRefreshList Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    If ADConnectionManager.EnumerationMode = ServerEnumeration.BrowserService Then
                        Zap("tblDomains", strDatabasePathName)
                        Zap("tblServers", strDatabasePathName)
                    Else
                        Zap("tblADDomains", strDatabasePathName)
                        Zap("tblADServers", strDatabasePathName)
                    End If
                Else
                    If ADConnectionManager.EnumerationMode = ServerEnumeration.BrowserService Then
                        ZapSQLTable("[MainDBtblDomains]", strDatabasePathName)
                        ZapSQLTable("[MainDBtblServers]", strDatabasePathName)
                    Else
                        ZapSQLTable("[MainDBtblADDomains]", strDatabasePathName)
                        ZapSQLTable("[MainDBtblADServers]", strDatabasePathName)
                    End If
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                If ADConnectionManager.EnumerationMode = ServerEnumeration.BrowserService Then
                    strQuery = NTFS_MDB_DOMAIN_QUERY
                Else
                    strQuery = "Select * from [tblADDomains]"
                End If
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                If ADConnectionManager.EnumerationMode = ServerEnumeration.BrowserService Then
                    strQuery = "Select * from [MainDBtblDomains]"
                Else
                    strQuery = "Select * from [MainDBtblADDomains]"
                End If
            End If
            If Not HasData(strQuery, strDatabasePathName) Then
                objArkInfo = CreateObject("NTFSSecurityAuditorSupport.ARKInfo")
                objArkInfo.ErrorLogFileName = CurrentPath("NTFSSecurityAuditorErrorLog.Log")
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    objArkInfo.IsMDB = True
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    objArkInfo.IsMDB = False
                    If ADConnectionManager.EnumerationMode = ServerEnumeration.BrowserService Then
                        ' In SQL browser mode ARKInfo receives an empty updatable recordset on
                        ' MainDBtblDomains ("where 1=2" loads only the schema) through
                        ' rsSQLConnct, and this code closes it afterwards. In Active Directory
                        ' mode no recordset is prepared.
                        If GetSQLRecordSet(objCn, objRs, "NTFSSecurityAuditor-" & My.Computer.Name, "Select * from [MainDBtblDomains] where 1=2") = False Then
                            Exit Function
                        End If
                        objArkInfo.rsSQLConnct = objRs
                    End If
                End If
                If ADConnectionManager.EnumerationMode = ServerEnumeration.BrowserService Then
                    objArkInfo.GetDomainList(strDatabasePathName)
                Else
                    ADConnectionManager.ShowStatusForDomainEnumeration()
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    If ADConnectionManager.EnumerationMode = ServerEnumeration.BrowserService Then
                        CloseRecordsetEx(objRs)
                        CloseDBConnectionEx(objCn)
                    End If
                End If
                blnResult = True
            End If
        End If
final:
        objArkInfo = Nothing
        GetDomainList = blnResult
        Exit Function
ErrHandler:
        WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "GetDomainList")
        Resume final
    End Function

    ''' <summary>
    ''' The search for a backslash starts at the third character, past the leading "\\".
    ''' "\\SRV1\share\dir" finds it at 7, and Mid(3, 4) gives "SRV1". "\\SRV1" with nothing after it
    ''' gives 0, returns False and leaves strComputerName unchanged.
    ''' </summary>
    Public Function GetComputerNameFromUncPath(ByVal strUncpath As String, ByRef strComputerName As String) As Boolean
        On Error GoTo ErrHandler
        Dim iPosition As Short
        iPosition = InStr(3, strUncpath, "\")
        If iPosition > 0 Then
            strComputerName = Mid(strUncpath, 3, iPosition - 3)
            GetComputerNameFromUncPath = True
        End If
final:
        Exit Function
ErrHandler:
        WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "GetServerNameFromUncPath")
        GetComputerNameFromUncPath = False
        Resume final
    End Function

    ''' <summary>
    ''' Makes sure tblServers has rows for the domain, running ARKInfo.GetComputersInDomain when it
    ''' has none, then adds only the rows of type 'DC' as direct children, with no grouping nodes
    ''' and keys like those in AddNodes. It returns True unless an error is logged. If the SQL
    ''' recordset fails to open, reading EOF on Nothing raises, and the call returns False.
    ''' </summary>
    Public Function GetComputersInDomainOnlyDC(ByRef ATree As System.Windows.Forms.TreeView, ByRef ANodeDomain As System.Windows.Forms.TreeNode, ByRef ABWithSelectedPicture As Boolean, ByRef AStr_SelPict As String, Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True) As Boolean
        On Error GoTo ErrHandler
        Dim blnExecuteQuery As Boolean
        Dim counter As Short
        Dim objArkInfo As Object
        Dim objCnSrc As Object = Nothing
        Dim _treeNode As System.Windows.Forms.TreeNode
        Dim objRsSrc As Object = Nothing
        Dim objCn, objRs As Object
        Dim blnSet As Boolean
        Dim StrDomain As String
        Dim strQuery As String = String.Empty

        objCn = Nothing
        objRs = Nothing
        blnExecuteQuery = False
        blnSet = False

        If (ABWithRoot And (Not ANodeDomain Is Nothing)) Then
            StrDomain = ANodeDomain.Text
        Else
            StrDomain = AStr_DomainName
        End If

        GetComputersInDomainOnlyDC = True

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            strQuery = mGlob.NTFS_MDB_COMPUTER_QUERY
        Else
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                strQuery = "Select * from [MainDBtblServers]"
            End If
        End If

        strQuery = strQuery & " where [Domain Name]=" & Quotes(StrDomain)
        ' Example: domain "CORP" under MDB checks "Select * from [tblServers] where [Domain
        ' Name]='CORP'" in ARKMain.lst; under SQL, the same condition runs against
        ' MainDBtblServers in the per-machine database.
        If (HasData(strQuery, IIf(ADConnectionManager.BackEndDatabase = DatabaseOption.MDB, CurrentPath("ARKMain.lst"), "NTFSSecurityAuditor-" & My.Computer.Name))) = False Then
            objArkInfo = CreateObject("NTFSSecurityAuditorSupport.ARKInfo")
            objArkInfo.ErrorLogFileName = CurrentPath("NTFSSecurityAuditorErrorLog.Log")
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objArkInfo.IsMDB = True
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                objArkInfo.IsMDB = False
                If GetSQLRecordSet(objCn, objRs, "NTFSSecurityAuditor-" & My.Computer.Name, "Select * from [MainDBtblServers] where 1=2") = False Then
                    Exit Function
                End If
                objArkInfo.rsSQLConnct = objRs
            End If

            objArkInfo.GetComputersInDomain(StrDomain, CurrentPath("ARKMain.lst"), 0)

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                CloseRecordsetEx(objRs)
                CloseDBConnectionEx(objCn)
            End If

            objArkInfo = Nothing
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objCnSrc = CreateObject("ADODB.Connection")
            objRsSrc = CreateObject("ADODB.Recordset")
            OpenConnection(objCnSrc, CurrentPath("ARKMain.lst"))
            OpenRecordSet(objRsSrc, "Select * from tblServers where [Domain Name]=" & Quotes(StrDomain) & " and [Server Type]='DC'", objCnSrc, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly, mGlob.CursorLocationEnum.adUseClient)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            If OpenDBConnectionEx(objCnSrc, "NTFSSecurityAuditor-" & My.Computer.Name) Then
                OpenRecordsetEx(objCnSrc, objRsSrc, "Select * from [MainDBtblServers] where [Domain Name]=" & Quotes(StrDomain) & " and [Server Type]='DC'")
            End If
        End If
        counter = 0
        ' Same two layouts as AddNodes: in rooted mode the placeholder first child is reused for
        ' the empty message or removed, and otherwise the tree is cleared and hosts are added at
        ' its root.
        If (ABWithRoot And (Not ANodeDomain Is Nothing)) Then
            If objRsSrc.EOF Then
                ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                ANodeDomain.ImageKey = "domainerror"
                ANodeDomain.FirstNode.ImageKey = "computererror" 'ComputersError
                ANodeDomain.FirstNode.SelectedImageKey = "computererror"
            Else
                ANodeDomain.Nodes(0).Remove()
                Do While Not objRsSrc.EOF
                    _treeNode = ANodeDomain.Nodes.Add("D" + ANodeDomain.Text + "\" & objRsSrc("Host Name").value, objRsSrc("Host Name").value, AStr_SelPict, AStr_SelPict)
                    If (ABWithSelectedPicture = True) Then
                        _treeNode.SelectedImageKey = "greencomputersel"
                    End If
                    objRsSrc.MoveNext()
                Loop
            End If
        Else
            ATree.Nodes.Clear()
            If objRsSrc.EOF Then
                ATree.Nodes.Add("", "No Servers/Workstations found", "domainerror")
            Else
                Do While Not objRsSrc.EOF
                    _treeNode = ATree.Nodes.Add("D" + StrDomain + "\" & objRsSrc("Host Name").Value, objRsSrc("Host Name").Value, AStr_SelPict, AStr_SelPict)
                    If (ABWithSelectedPicture = True) Then
                        _treeNode.SelectedImageKey = "greencomputersel"
                    End If
                    objRsSrc.MoveNext()
                Loop
            End If
        End If
final:
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseRecordset(objRsSrc)
            CloseConnection(objCnSrc)
        Else
            CloseRecordsetEx(objRsSrc)
            CloseDBConnectionEx(objCnSrc)
        End If
        Exit Function
ErrHandler:
        WriteToLog(Err.Number, Err.Description, "mGlob", "GetComputersInDomainOnlyDC")
        GetComputersInDomainOnlyDC = False
        Resume final
    End Function

#End Region

#Region "Check for Current Path"

    ''' <summary>
    ''' When the configuration file exists, returns its CommonAppPath with APPDATA_FOLDER appended
    ''' unless the text already ends with it: "D:\Audit" becomes "D:\Audit\" &amp; APPDATA_FOLDER.
    ''' The ending test has no separator check, so a folder whose own name merely ends in those
    ''' words is taken as is. Without the file, it uses the folder from SHGetFolderPath plus
    ''' APPDATA_FOLDER; on any exception, the APPDATA_FOLDER subfolder of My Documents.
    ''' </summary>
    Public Function RetrieveDataFromConfiguration() As String
        Dim folderPath As StringBuilder
        Dim value As String = String.Empty
        Dim ex As Exception
        Try
            ' The configuration file is looked up through CommonAppDataPath (the installer-state
            ' folder), so the settings file and the data folder it names can be in different
            ' places.
            If File.Exists(ConfigurationFilePath) Then
                ProductConfiguration.ConfigurationManager.Deserialize()
                If ProductConfiguration.ConfigurationManager.ProductConfig.CommonAppPath.EndsWith(APPDATA_FOLDER, StringComparison.InvariantCultureIgnoreCase) Then
                    value = ProductConfiguration.ConfigurationManager.ProductConfig.CommonAppPath
                Else
                    value = Path.Combine(ProductConfiguration.ConfigurationManager.ProductConfig.CommonAppPath, APPDATA_FOLDER)
                End If
            Else
                folderPath = New StringBuilder(300)
                Dim CSIDL_COMMON_APPDATA As Integer = &H2E
                SHGetFolderPath(IntPtr.Zero, CSIDL_COMMON_APPDATA, IntPtr.Zero, 0, folderPath)
                value = Path.Combine(folderPath.ToString(), APPDATA_FOLDER)
            End If
        Catch ex
            RetrieveDataFromConfiguration = ex.Message
            value = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), APPDATA_FOLDER)
        End Try
        Return value
    End Function

    ''' <summary>
    ''' Like CurrentPath but rooted at the installer-state folder; it is not cached, so the state
    ''' file may be read up to twice per call.
    ''' </summary>
    Public Function CurrentPathNew(ByRef AStr_FileName As String, Optional ByVal IncludeBackSlash As Boolean = True) As String
        If IncludeBackSlash = True Then
            Return RetrieveDataFromInstallState("ProgramData") & IIf(Right(RetrieveDataFromInstallState("ProgramData"), 1) <> "\", "\", "") & AStr_FileName
        Else
            Return RetrieveDataFromInstallState("ProgramData") & AStr_FileName
        End If
    End Function


    ''' <summary>
    ''' Must run after the configuration is saved, as SettingsCopierFolderChanged does, so the
    ''' cached user data path picks up the new folder; CommonApplicationPath keeps its earlier
    ''' cached value.
    ''' </summary>
    Public Sub RefreshConfigurationData()
        CommonUserDataPath = RetrieveDataFromConfiguration()
    End Sub

#End Region

#Region "Open Dialog"
    ''' <summary>
    ''' Shows the shell folder browser owned by hWindow and returns the chosen path, or an empty
    ''' string on cancel. The path is read into a buffer of MAX_PATH (260) NUL characters and cut at
    ''' the first NUL: choosing "C:\Temp" leaves the NUL at position 8, and Left keeps 7 characters.
    ''' The function has no declared type, so it returns an Object holding a String.
    ''' </summary>
    Public Function ActivateDlg(ByRef hWindow As Integer)
        Dim Lx As Short
        Dim ID As Integer
        Dim Str As String = ""
        Dim ri As BrowseInfo

        ri.hWndOwner = hWindow
        ri.ulFlags = BIF_RETURNONLYFSDIRS
        ID = WindowsNetwork.Shell32.SHBrowseForFolder(ri)

        If ID Then
            Str = New String(Chr(0), MAX_PATH)
            WindowsNetwork.Shell32.SHGetPathFromIDList(ID, Str)
            ' The item list returned by SHBrowseForFolder belongs to the caller, so it is released
            ' here once the path has been copied out.
            WindowsNetwork.Shell32.CoTaskMemFree(ID)
            Lx = InStr(Str, Chr(0))

            If Lx Then
                Str = Left(Str, Lx - 1)
            End If
        End If
        ActivateDlg = Str
    End Function
#End Region

End Module
