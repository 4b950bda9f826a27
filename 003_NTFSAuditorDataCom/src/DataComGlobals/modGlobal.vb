' Collects shared constants, enums and a single global path for the data-collection assembly.
' These cover operating-system version strings and captions, registry paths, WMI flag values,
' error codes, report status letters, database file and key names, and ADO-style cursor, lock and
' location enums. The module also declares one user32 function. Nothing here runs; gstrAppPath is
' the only mutable value, and because the module is Friend, the whole assembly shares it.
Option Strict On
Imports NTFSAuditorDataCom
Imports NTFSSecurityAuditorCommon.NTFSSecurityAuditorCommon

Namespace Global.DataComGlobals
Friend Module modGlobal

#Region "Supported Operating systems..."
    ''' <summary>
    ''' Version strings are in major.minor text form, so they are compared as strings, not as
    ''' numbers.
    ''' </summary>
    Public Const OS_VERSION_WINDOWS_NT As String = "4.0"
    Public Const OS_VERSION_WINDOWS_2000 As String = "5.0"
    Public Const OS_VERSION_WINDOWS_XP As String = "5.1"
    Public Const OS_VERSION_WINDOWS_SERVER_2003 As String = "5.2"
    Public Const OS_VERSION_WINDOWS_VISTA As String = "6.0"
#End Region

#Region "Constants..."

    Public Const DONT_EXPIRE_PASSWORD As Short = 16
    Public Const PASSWORD_EXPIRED As Short = 23

    ''' <summary>
    ''' The value of the predefined Win32 HKEY_LOCAL_MACHINE root handle, in the form registry API
    ''' calls expect.
    ''' </summary>
    Public Const HKEY_LOCAL_MACHINE As Integer = &H80000002

    Public Const REGISTRY_KEY_UPDATES As String = "SOFTWARE\Microsoft\Updates"
    Public Const REGISTRY_KEY_LOCALE_ID_INFO As String = "SOFTWARE\Classes\MIME\Database\Rfc1766"
    Public Const REGISTRY_KEY_WINDOWS_2000 As String = "Windows 2000"
    Public Const REGISTRY_KEY_WINDOWS_XP As String = "Windows XP"
    Public Const REGISTRY_KEY_WINDOWS_2003 As String = "Windows Server 2003"

    ''' <summary>
    ''' Captions are lower case, so any OS caption compared with them needs to be lower-cased first.
    ''' The 2003 form includes the "(r)" mark.
    ''' </summary>
    Public Const OS_CAPTION_WINDOWS_2000 As String = "windows 2000"
    Public Const OS_CAPTION_WINDOWS_XP As String = "windows xp"
    Public Const OS_CAPTION_WINDOWS_2003 As String = "windows(r) server 2003"
    'Specifies the relative path to the uninstall registry subkey.
    Public Const DEFAULT_REGISTRY_PATH As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall"

    Public Const POWER_SEARCH As String = "Power search"
    Public Const POWER_SEARCH_DB As String = "PowerSearch.dat"

    'following constants are used by wmi classes:
    Public Const wbemFlagForwardOnly As Short = &H20S
    Public Const wbemFlagBidirectional As Short = &H0S
    ''' <summary>
    ''' These match the WMI scripting flag values and can be combined with Or; for example,
    ''' forward-only (&amp;H20) Or return-immediately (&amp;H10) gives &amp;H30.
    ''' </summary>
    Public Const wbemFlagReturnImmediately As Short = &H10S
    Public Const wbemFlagReturnWhenComplete As Short = &H0S
    Public Const wbemQueryFlagPrototype As Short = &H2S
    Public Const wbemFlagUseAmendedQualifiers As Integer = &H20000

    ''' <summary>
    ''' Hex literals above &amp;H7FFFFFFF become negative Integer values, so an HRESULT compared
    ''' with these must also be held as a signed Integer.
    ''' </summary>
    Public Const ERROR_ACCESS_DENIED As Integer = &H80070000
    Public Const ERROR_ACCESS_IS_DENIED As Integer = &H80041003
    ''' <summary>
    ''' 1223 is the same value as &amp;H4C7, which CredUIReturnCodes.ERROR_CANCELLED uses.
    ''' </summary>
    Public Const ERROR_CANCELLED As Short = 1223S
    Public Const ERROR_INVALID_NAMESPACE As Integer = &H8004100E
    Public Const ERROR_CLASS_NOT_REGISTERED As Integer = &H80040154

    Public Const DESC_ERROR_CANCELLED As String = "The operation was canceled by the user."

    ''' <summary>
    ''' Single-letter report status codes stored in the database: D for collected and C for
    ''' cancelled.
    ''' </summary>
    Public Const DB_REPORT_STATUS_COLLECTED As String = "D"
    Public Const DB_REPORT_STATUS_CANCELLED As String = "C"

    'used in others projects..

    Public Const DISK_TYPE_LOCAL_DISK As Short = 3
    Public Const LOGON_TYPE_INTERACTIVE As Short = 2
    Public Const LOGON_TYPE_REMOTE_INTERACTIVE As Short = 10
    Public Const DISK_TYPE_NETWORK_DRIVE As Short = 4

    Public Const DB_NAME_ENUMERATION_DATABASE As String = "ARKMain.lst"
    Public Const DB_NAME_SETTINGS_DATABASE As String = "ARKInfo.src"
    Public Const DB_NAME_BUILTIN_REPORTS As String = "ARKBR.ark"

    Public Const VersionNumber As String = "2.0"
    Public Const NTFS_AUDITOR As String = "NTFSSecurityAuditor"
    Public Const MAIN_DB As String = "MainDB"
    Public Const INFO_DB As String = "Info"
    Public Const DOM_DB As String = "Dom"
    Public Const RES_DB As String = "Resource"
    Public Const BR_DB As String = "BR"
    ''' <summary>
    ''' Holds the same "Info" text as INFO_DB, so both names refer to one database key.
    ''' </summary>
    Public Const TEMPSCH_DB As String = "Info"
    Public Const ENUMERATOR_DB As String = "Enumeration"
    Public Const EVAL_DB As String = "Eval"
    Public Const POWER_DB As String = "PowerSearch"
    ''' <summary>
    ''' Matches the ADO option value for running a command that returns no rows.
    ''' </summary>
    Public Const adExecuteNoRecords As Short = 128
    Public Const REPORT_FIELD_LEN As Short = 90

#End Region

#Region "Enums..."
#End Region

#Region "Declarations..."

    ''' <summary>
    ''' Returns nonzero when mouse or keyboard input is waiting in the calling thread's message
    ''' queue.
    ''' </summary>
    Declare Function GetInputState Lib "user32" () As Integer
#End Region
    Public Enum ScanOptions As Integer
        SCAN_OPTION_ALL = 0
        SCAN_OPTION_SELECTED = 1
        SCAN_OPTION_FROM_SCAN_PROFILE = 2
    End Enum

    ''' <summary>
    ''' The values here and in CursorTypeEnum and CursorLocationEnum match ADO's numbering, so they
    ''' can be passed straight to ADO calls.
    ''' </summary>
    Public Enum LockTypeEnum As Integer
        adLockReadOnly = 1
        adLockPessimistic = 2
        adLockOptimistic = 3
        adLockBatchOptimistic = 4
    End Enum

    ''' <summary>
    ''' The value -1 marks a status that hasn't been determined yet, as distinct from 0, not
    ''' connected.
    ''' </summary>
    Public Enum ConMGRConnectionStatus As Integer
        ConMGRConnectionStatusUnknown = -1
        ConMGRConnectionStatusNotConnected = 0
        ConMGRConnectionStatusConnected = 1
        ConMGRConnectionStatusCancelled = 2
    End Enum

    Public Enum CursorTypeEnum As Integer
        adOpenForwardOnly = 0
        adOpenKeyset = 1
        adOpenDynamic = 2
        adOpenStatic = 3
    End Enum

    Public Enum ConMGRProperty As Integer
        ConMGRPropertyDomainName = 0
        ConMGRPropertyHostName = 1
        ConMGRPropertyUserName = 2
        ConMGRPropertyPassword = 3
        ConMGRPropertyLoginCanceled = 4
        ConMgrPropertyConnectionID = 5
        ConMGRPropertyConnectionStatus = 6
        ConMgrPropertyLastConnectionError = 7
        ConMgrPropertyLastConnectionErrorDesc = 8
    End Enum

    Public Enum AuthenticationMode As Integer
        WindowsAuthentication = 0
        SQLAuthentication = 1
    End Enum

    Public Enum CursorLocationEnum As Integer
        adUseNone = 1
        adUseServer = 2
        adUseClient = 3
    End Enum

    Public Enum DatabaseType As Integer
        MDB = 0
        SQL = 1
    End Enum

    ''' <summary>
    ''' Not assigned in this module; it stays Nothing until other code sets it.
    ''' </summary>
    Public gstrAppPath As String


End Module


End Namespace
