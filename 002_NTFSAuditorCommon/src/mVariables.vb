''' <summary>
''' Declares Public constants, module-level variables and enums, with no executable code. The
''' constants are file names, fixed message texts, column and key names, and limits such as
''' INVALID_SCAN_PROFILE_IETM (-1), which SearchInfo uses as its starting server-selection limit.
''' The Public fields are state shared by all code that uses them. gvarAppEvaluationDomainList and
''' gobjConnectionMGR are typed Object and stay Nothing until assigned, and
''' giAppEvaluationDomainCount starts at 0. The enums have Integer underlying values, so the CShort
''' values -1, 0 and 1 in ConMGRConnectionStatusEnum are widened.
''' </summary>
Public Module mVariables
#Region " Constant Declaration "

    Public Const MAX_EVALUATION_DOMAINS As Short = 1

#End Region
#Region "Global variable"
    Public gvarAppEvaluationDomainList As Object
    Public giAppEvaluationDomainCount As Short

    Public Const REPORT_FIELD_LEN As Short = 90

    Public Const NO_SCAN_PROFILE_APPLIED As String = "--Select a Profile--"
    Public Const INVALID_SCAN_PROFILE_IETM As Short = -1
    Public Const PRODUCT_VERSION_NUMBER As String = "2.0"
    Public Const ERROR_LOG_FILE_NAME As String = "NTFSSecurityAuditorErrorLog.Log"
    Public Const UNINSTALL_ERROR_LOG_FILE_NAME As String = "NTFSSecurityAuditorErrorLog.txt"
    Public Const HELP_FILE_NAME As String = "NTFS Security Auditor.chm"
    Public Const SYSTEM_INFO_REPORTS_NOTE As String = "Note: All System Info reports require WMI to be installed and enabled. Click here for more information..."

    Public gobjConnectionMGR As Object

    Public Const SETTINGS_FILE_NAME As String = "NTFSAUDITOREXPORTSETTINGS.XML"
    Public Const CONFIG_SETTINGS_HEADER_STEP1 As String = "Welcome to NTFS Security Auditor configuration settings"
    Public Const CONFIG_SETTINGS_SUBTITLE_STEP1 As String = "Select a setting from the list of settings to configure."
    Public Const CONFIG_SETTINGS_SUB_HEADER As String = "Welcome to NTFS Security Auditor configuration wizard. The wizard will guide you through the process of configuring NTFS Security Auditor."
    Public Const CONFIG_SETTINGS_HEADER_STEP2 As String = "E-mail Settings"
    Public Const CONFIG_SETTINGS_SUBTITLE_STEP2 As String = "Specify the SMTP Server name and Sender (From) e-mail address to send the generated reports through e-mail."
    Public Const COMPOSE_MAIL_HEADER As String = "Specify SMTP Server name, From Address, To address, Subject, Body of the e-mail message, attachment format and option to attach the report as zip file format."
    ''' <summary>
    ''' Profile Managment
    ''' </summary>
    ''' <remarks></remarks>
    Public Const PROFILE_MANAGER As String = "User Connection Profiles"
    Public Const PROFILE_MANAG_DESCRIP As String = "NTFS Security Auditor can store user credential information as user profiles for Directory Servers using Windows Stored User Name and Passwords applet. To add a user profile, click Add. To delete a user profile, click Remove."
    Public Const PROFILE_FOLDER As String = "Settings"


    Public Const SELECT_DOMAIN As String = "------SELECT A DOMAIN------"
    Public Const SELECT_FOREST As String = "------SELECT A FOREST------"
    Public Const CONNECTED As String = "Connected"
    Public Const DISCONNECTED As String = "Not Connected"
    Public Const CONNECTION_MANAGER_FILE As String = "ConnectionDetails.xml"
    Public Const FOREST_MANAGER_FILE As String = "ForestConnectionDetails.xml"

    Public Const DOM_ENUMERATION As String = "Computer Enumeration"
    Public Const DOM_ENUM_DECRIP As String = "Select an option for enumerating computers in your domain. In order to automatically enumerate computers in your network, the application may be configured to use either the Computer Browser Service (uses Windows Network APIs) or your Active Directory (queries your AD for Computer Accounts)."
    Public Const APPLICABLE_DESCRIPTION As String = "This option is applicable for enumerating computers in a domain using Active Directory Services."
    Public Const CONNECTION_MAN As String = "Domain Credentials"

    Public Const CONNECTION_MAN_HEADER As String = "Manage alternate credentials for Domain / Directory Servers. The application by default uses the currently logged on user context to enumerate computers and shares and to collect NTFS permissions data. If you want to specify alternate Domain Administrator credentials you may do so by clicking on the 'Add ' button below. Click 'Add domains from forest' option to enumerate domains from a different forest and then supply necessary credentials for the selected domain."
    Public Const DOMAIN_NAME As String = "Domain Name"
    Public Const FOREST_NAME As String = "Forest Name"
    Public Const DC_NAME As String = "DC Name"
    Public Const DC_NAME_TAB As String = "DCName"
    Public Const USER_NAME As String = "User Name"
    Public Const SERVER_NAME As String = "Server Name"

    Public Const PASSWORD_N As String = "Password"
    Public Const IS_LOCAL As String = "IsLocal"

    Public Const SQL_SERV_HEADER As String = "Database Settings"
    Public Const SQL_SERV_DESCRIPTION As String = "Select an option for storing the application data either in MS Access or SQL server. If you choose SQL server, enter a SQL server running SQL Server 2005 / 2008 (Enterprise / Standard / Express) edition and the user credential having sufficient privileges to connect, create and delete database in the specified SQL server."
    Public Const SQLSERVER As String = "SQLServerName"
    Public Const SQLSERVER_USER As String = "SQLUserName"
    Public Const SQLSERVER_ISWINDOWS As String = "SQLISWINDOWS"

    Public Const FOREST_SETTINGS_HEADER As String = "Domain Enumeration Manager"
    Public Const FOREST_SETTINGS_DESCRIPTION As String = "Use the Enumeration Manager to manage forest through the application. Click Add to add a new forest. Select a forest in the List to Edit/Delete and Connect to the forest."
    Public Const OPTION_SELECTED As String = "Option Selected"
    Public Const IS_LOGON_CONTEXT As String = "Is LogonContext"
    Public Const IS_CREDENTIAL_SAVED As String = "Is Credential Saved"
    Public Const CONNECTION_STATUS As String = "Connection Status"
    Public Const DATABASE_SETTINGS As String = "NTFSAuditorDatabase.xml"
    Public Const DOM_APPLICABLE_DESCRIPTION As String = "This option is applicable for enumerating domains in a forest using Active Directory Service Interfaces."
    Public Const DOMAIN_PROFILE_DB_NAME As String = "DomainProfiles.dat"

    Public Const RESOURCE_NAME_ENVIRONMENT_INFO As String = "EnvironmentInfos"
    Public Const RESOURCE_NAME_EVALUATION_SETTINGS As String = "EvalSettings"

    Public Const DB_NAME_ENUMERATION_DATABASE As String = "ARKMain.lst"
    Public Const DB_NAME_SETTINGS_DATABASE As String = "ARKInfo.src"
    Public Const DB_NAME_TEMP_SCHEDULE_DATABASE As String = "tmpSchduleInfo.ark"
    Public Const DB_NAME_EVAL_SETTINGS_DATABASE As String = "ARKevn.dat"
    Public Const DB_NAME_BUILTIN_REPORTS As String = "ARKBR.ark"

    Public Const PERM_REPORT_WARNING_MSG As String = "You have chosen to include files that have the same permissions as that of the parent folder for viewing. This may consume significantly high memory resources depending on the number of files processed." & vbCrLf & vbCrLf & "Do you wish to proceed?"
    Public Const OPTION_FILES As String = "&Do not display files that have the same permissions as the parent folder"
    Public Const OPTION_FOLDERS As String = "&Do not display folders that have the same permissions as the parent folder"

#End Region

#Region " Enums "

    Public Enum ConMGRConnectionStatusEnum
        ConMGRConnectionStatusUnknown = CShort(-1)
        ConMGRConnectionStatusNotConnected = CShort(0)
        ConMGRConnectionStatusConnected = CShort(1)
    End Enum

    Public Enum ConMGRPropertyEnum
        ConMGRPropertyDomainName = 0
        ConMGRPropertyHostName = 1
        ConMGRPropertyUserName = 2
        ConMGRPropertyPassword = 3
        ConMGRPropertyLoginCanceled = 4
        ConMGRPropertyConnectionID = 5
        ConMGRPropertyConnectionStatus = 6
    End Enum


    Public Enum ObjectTypeEnum
        ObjectTypeUnknown = 0
        ObjectTypeFolders = 1
        ObjectTypeFiles = 2
    End Enum
    Public Enum SourceControlEnum
        SourceControlNothing = 0
        SourceControlTreeView = 1
        SourceControlGrid = 2
    End Enum

    Public Enum ConversionEnum
        ToUnicode = 0
        FromUniCode = 1
        TOLowerCase = 2
        ToUpperCase = 3
    End Enum
#End Region

    Public Enum ScanProfileDialogStyleEnum
        spDialogStyleApplyCancel = 0
        spDialogStyleOKCancel = 1
        spDialogStyleClose = 2
    End Enum

    Public Enum ScanProfileCreationDispositionEnum
        spDispositionCreateNew = 1
        spDispositionEditExisting = 2
    End Enum

    Public Enum DialogButtonStyleEnum
        DialogButtonClose = 0
        DialogButtonStart = 1
    End Enum

    Public Enum ScanProfileTypeEnum
        spTypeUnknown = 0
        spTypeImportedComputerList = 1
        spTypeSelectedComputerList = 2
        spTypeGenericOSFilterWithDomains = 3
        spTypeGenericOSFilterWithoutDomains = 4
    End Enum

    Public Enum ScanProfileDialogResultEnum
        spDialogResultCancel = 0
        spDialogResultApply = 1
    End Enum

    Public Enum ReportHostTypeEnum
        ReportHostTypeDomain = 0
        ReportHostTypeComputer = 1
    End Enum

    Public Enum ReportHostInputOptionEnum
        HostInputOptionFromNetwork = 0
        HostInputOptionFromScanProfile = 1
    End Enum

    Public Enum ScanOptionEnum
        SCAN_OPTION_ALL = 0
        SCAN_OPTION_SELECTED = 1
        SCAN_OPTION_FROM_SCAN_PROFILE = 2
    End Enum

    Public Enum ReportViewerShowTypeEnum
        ShowExportDialog = 0
        ShowReportViewWindow = 1
    End Enum

    Public Enum ScanProfileFlagsEnum
        SP_FLAG_DONT_CHECK_COMPUTER_EXISTENCE = 0
        SP_FLAG_TEST_COMPUTER_EXISTENCE = 1
    End Enum

End Module
