' Sets up the storage for saved account profiles and account enumeration, and opens the
' account-profile forms. Storage is either Access files or a SQL Server database named after the
' local machine. Each profile-related entry point first calls InitializeUserProfileDB, which
' checks for the profile store and the enumeration store and creates whichever is missing through
' the Create...Database helpers. The entry point then fills the shared objAuditSettings object
' with the application path, log file, a fixed version string, this instance and the database
' path, and hands it to frmUserProfiles or DomainScanFunctions. Domain and computer lists come
' from a late-bound ScanProfileHelper COM object. Errors inside the methods are caught and logged,
' not rethrown.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices.Marshal
Imports Microsoft.VisualBasic.ControlChars
Imports System.Runtime.InteropServices
Imports NTFSAuditorCommon
Imports DomainTreeForms
Imports System.Data.OleDb

Namespace NTFSAuditorDomainScanner
''' <summary>
''' Keeps the paths and modes that each entry point copies into objAuditSettings before opening a
''' profile form or reading the profile store.
''' </summary>
Public Class UserProfile

    ''' <summary>
    ''' Folder joined with ENTERPRISE_USER_PROFILE_DATABASE to build the Access profile path. It
    ''' stays Nothing until AppPath is assigned, and Path.Combine throws on a Nothing path, so
    ''' callers must set AppPath before using an entry point with the Access back end.
    ''' </summary>
    Private strAppPath As String
    ''' <summary>
    ''' Log file passed to every WriteToLogFile call and copied into objAuditSettings. GetDomains,
    ''' EnumerateDomain and the host-list and enumeration helpers skip logging when it is empty.
    ''' </summary>
    Private strErrorLogPath As String
    ''''''''''''''''''Saved Module Name'''''''''''''''''
    Public Const MODULE_NAME As String = "UserProfile"
    ''' <summary>
    ''' Filled only through ProductVersion. The entry points write the literal "2.0" into
    ''' objAuditSettings, not this field.
    ''' </summary>
    Private strProdVer As String


    ' File used to store the user profiles.
    Public Const ENTERPRISE_USER_PROFILE_DATABASE As String = "SavedUserProfile.dat"
    ''' <summary>
    ''' File name for the host-list store. CreateHostListDatabase takes its target as an argument
    ''' rather than reading this constant.
    ''' </summary>
    Public Const ENTERPRISE_USER_PROFILE_HOSTS_DB_NAME As String = "UserprofileHost.lst"
    ''' <summary>
    ''' Access file holding the accounts, shares, error, status and comparison tables.
    ''' InitializeUserProfileDB resolves its location through mGlob.CurrentPath.
    ''' </summary>
    Public Const ENTERPRISE_ENUMERATOR As String = "Enumeration.ark"
    ''' <summary>
    ''' Fixed message logged when either creation helper returns False, so the log alone does not
    ''' tell which store failed.
    ''' </summary>
    Private Const UNABLE_TO_CREATE_PROFILE_DATABASE As String = "Unable to create profile database."
    ''' <summary>
    ''' Single settings object created by the constructor and reused by every entry point. Each call
    ''' overwrites the same fields, so the form or helper always sees the values set by the latest
    ''' call.
    ''' </summary>
    Dim objAuditSettings As UserProfileInfo
    ''' <summary>
    ''' Public so callers can switch the enumeration source. It starts at the browser-service value.
    ''' </summary>
    Public iEnumerationMode As Integer
    Private intSelectionMode As Integer
    Private strDomainName As String
    Private strHostName As String
    Private intEntriesRead As Integer
    Private strProfileName As String

#Region "Constructor"
    ''' <summary>
    ''' Gives each instance its own settings object and clears the domain, host, profile and counter
    ''' fields. AppPath, ErrorLogFileName and ProductVersion stay Nothing here and must be set by
    ''' the caller.
    ''' </summary>
    Public Sub New()
        objAuditSettings = New UserProfileInfo()
        iEnumerationMode = mGlob.ServerEnumeration.BrowserService
        intSelectionMode = 0
        strDomainName = String.Empty
        strHostName = String.Empty
        intEntriesRead = 0
        strProfileName = String.Empty
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Application folder used to place the Access profile file.
    ''' </summary>
    Public Property AppPath() As String
        Get
            AppPath = strAppPath
        End Get
        Set(ByVal Value As String)
            ' Assignments whose trimmed text ISEmpty reports as empty are ignored, so the previous
            ' path stays in force instead of being cleared.
            If Not DomainScanFunctions.ISEmpty(Trim(Value)) Then strAppPath = Value
        End Set
    End Property

    ''' <summary>
    ''' Log file path. It follows the same rule as AppPath: empty-looking values leave the old value
    ''' unchanged.
    ''' </summary>
    Public Property ErrorLogFileName() As String
        Get
            ErrorLogFileName = strErrorLogPath
        End Get
        Set(ByVal Value As String)
            If Not DomainScanFunctions.ISEmpty(Trim(Value)) Then strErrorLogPath = Value
        End Set
    End Property

    ''' <summary>
    ''' Friend-only version string, guarded like AppPath.
    ''' </summary>
    Friend Property ProductVersion() As String
        Get
            ProductVersion = strProdVer
        End Get
        Set(ByVal Value As String)
            If Not DomainScanFunctions.ISEmpty(Trim(Value)) Then strProdVer = Value
        End Set
    End Property


#End Region

#Region "Methods"
    ''' <summary>
    ''' Makes sure both stores exist, points the shared settings at the profile store for the active
    ''' back end, and shows the profile form modally. The form is told to reload its list before it
    ''' appears, so existing profiles are visible at once.
    ''' </summary>
    Public Sub InvokeUserProfileDialog()

        Dim arrProfileList As List(Of String) = New List(Of String)
        Dim objUserProfile As frmUserProfiles

        Try
            'Initialize the profile DB. It uses ".\" directory
            InitializeUserProfileDB()

            ' Setting object values.
            With objAuditSettings

                ' Copied on every call so a change to AppPath between calls reaches the form.
                .AppPath = AppPath

                ' Setting the Scan Profile mode to 0 since the default 
                ' mode is Domain scan.
                .ScanProfileMode = 0

                ' The form receives the same log file, so its own errors land in this class's log.
                .ErrorLogFileName = ErrorLogFileName

                .ProductVersion = "2.0"

                ' Hands the form a reference back to this instance through the settings object.
                .ProfileObject = Me

                ' Set the path of the database used for this instance.
                If (ADConnectionManager.BackEndDatabase = DatabaseOption.MDB) Then
                    ' Access case: for example, AppPath "C:\Auditor" gives
                    ' "C:\Auditor\SavedUserProfile.dat". InitializeUserProfileDB locates the file
                    ' through mGlob.CurrentPath instead, so the created file and this path match
                    ' only when AppPath names the same folder.
                    .DatabasePath = System.IO.Path.Combine(AppPath, ENTERPRISE_USER_PROFILE_DATABASE)
                Else
                    ' SQL case: the value is a database name, not a path. For a machine named
                    ' AUDIT01 it is "NTFSSecurityAuditor-AUDIT01", the same name
                    ' InitializeUserProfileDB checks and creates.
                    .DatabasePath = "NTFSSecurityAuditor-" & My.Computer.Name
                End If

            End With

            ' The settings object is passed by reference to the form, so later changes to
            ' objAuditSettings are shared with any form still holding it.
            objUserProfile = New frmUserProfiles(objAuditSettings)
            ' Loads saved profiles before ShowDialog so the list is filled when the modal window
            ' opens.
            objUserProfile.ReLoadProfiles()
            ' Blocks until the user closes the form.
            objUserProfile.ShowDialog()
            ' A form shown with ShowDialog is only hidden on close, so it is disposed explicitly
            ' here.
            objUserProfile.Dispose()

        Catch ex As Exception
            ' Inside a Catch block the VB Err object carries the caught exception, which is why
            ' Err.Number and Err.Description are logged rather than ex.
            WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "InvokeUserProfileDialog", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True once the account-profile form has been shown and closed. Any exception leaves
    ''' the function's default False.
    ''' </summary>
    Public Function InvokeUserProfileManager() As Boolean

        Try
            'Initialize the profile DB. It uses ".\" directory
            InitializeUserProfileDB()
            ' This form is built without objAuditSettings, so it does not receive the paths set by
            ' the other entry points.
            Dim objAccProp As New frmAccountProfile
            objAccProp.ShowDialog()
            ' Disposed after the modal call returns, as in InvokeUserProfileDialog.
            objAccProp.Dispose()
            InvokeUserProfileManager = True

        Catch ex As Exception
            WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "InvokeUserProfileManager", Nothing)
        End Try

    End Function
    ''' <summary>
    ''' Create the profile database.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function InitializeUserProfileDB() As Boolean
        ' Holds the result of the last creation step that ran. The enumeration step assigns it
        ' after the profile step, so the returned value reflects the enumeration store. A
        ' profile-store failure shows up only in the log written just after it.
        Dim flgValue As Boolean = False
        Dim flgDBExists As Boolean = False
        Dim flgAccountEnum As Boolean = False

        Try
            If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then
                ' Dir returns the matching file name, or an empty string when nothing matches. The
                ' Hidden, ReadOnly and System flags make files with those attributes count too, so
                ' Len = 0 means the profile file is absent.
                If Len(Dir(mGlob.CurrentPath(ENTERPRISE_USER_PROFILE_DATABASE, True), FileAttribute.Hidden Or FileAttribute.ReadOnly Or FileAttribute.System)) = 0 Then
                    flgDBExists = False
                Else
                    flgDBExists = True
                End If
            Else
                ' On SQL there is no file to test. The store counts as present when the named
                ' table exists in the machine-named database.
                flgDBExists = CheckProfileTableExistence("NTFSSecurityAuditor-" & My.Computer.Name, ErrorLogFileName, "SCPRUSERtblSavedProfiles")
            End If
            If Not flgDBExists Then
                ' create user profile database
                flgValue = Me.CreateSavedProfilesDatabase(CStr(IIf(ADConnectionManager.BackEndDatabase = DatabaseOption.MDB, mGlob.CurrentPath(ENTERPRISE_USER_PROFILE_DATABASE, True), "NTFSSecurityAuditor-" & My.Computer.Name)))
                ' Logged here because creation failures inside the helper are not raised to this
                ' method.
                If Not flgValue Then WriteToLogFile(ErrorLogFileName, Err.Number, UNABLE_TO_CREATE_PROFILE_DATABASE, MODULE_NAME, CStr(InitializeUserProfileDB), String.Empty)
            Else
                ' An existing store counts as success without checking its tables.
                flgValue = True
            End If

            If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then
                ' Same attribute-tolerant Dir test, applied to the enumeration file.
                If Len(Dir(mGlob.CurrentPath(ENTERPRISE_ENUMERATOR, True), FileAttribute.Hidden Or FileAttribute.ReadOnly Or FileAttribute.System)) = 0 Then
                    flgAccountEnum = False
                Else
                    flgAccountEnum = True
                End If
            Else
                ' For SQL, the presence of EnumerationtblShares stands in for the whole
                ' enumeration store.
                flgAccountEnum = CheckProfileTableExistence("NTFSSecurityAuditor-" & My.Computer.Name, ErrorLogFileName, "EnumerationtblShares")
            End If

            If Not flgAccountEnum Then
                ' Reuses flgValue, replacing the profile-step result.
                flgValue = Me.CreateAccountEnumerationDatabase(CStr(IIf(ADConnectionManager.BackEndDatabase = DatabaseOption.MDB, mGlob.CurrentPath(ENTERPRISE_ENUMERATOR, True), "NTFSSecurityAuditor-" & My.Computer.Name)))
                If Not flgValue Then WriteToLogFile(ErrorLogFileName, Err.Number, UNABLE_TO_CREATE_PROFILE_DATABASE, MODULE_NAME, CStr(InitializeUserProfileDB), String.Empty)
            Else
                flgValue = True
            End If
            ' Without this assignment the function returns False, the default for Boolean, even
            ' when both stores were found.
            InitializeUserProfileDB = flgValue

        Catch ex As Exception
            ' An exception in either step ends the method here with the default False.
            WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, CStr(InitializeUserProfileDB), String.Empty)
        End Try
    End Function

    ''' <summary>
    ''' Returns True when the two profile tables were created, or when the Access file or SQL
    ''' database already existed. Returns False when creating the file or database, or opening it,
    ''' fails, or when an exception occurs. The header table and the detail table share Profile
    ''' Name, Profile Type and Scan Profile Name columns, which tie each selected account to its
    ''' profile.
    ''' </summary>
    Private Function CreateSavedProfilesDatabase(ByVal p_strDBPath As String) As Boolean

        '*======================================================
        '* METHOD NAME   : CreateSavedProfilesDatabase
        '* DESCRIPTION   : This function creates the tables in
        '* the specified database. It creates the tables tblUserSavedProfiles
        '* tblUserSavedProfileDetails
        '* PURPOSE       : To create the database.
        '* COMMENTS      : Creates the tables
        '* RETURNS       : It returns TRUE on success FALSE on failure.
        '*======================================================
        Dim lngErrorNumber As Integer
        Dim strErrorDescription As String
        ' Late-bound connection object. Execute is resolved at run time, which relies on Option
        ' Strict Off.
        Dim objDBConn As Object = Nothing

        ' Set first so that any early exit or exception returns False.
        CreateSavedProfilesDatabase = False
        Try

            ' The Access branch uses Jet types (Text, Number, YesNo). The SQL branch uses
            ' nvarchar, Integer and Bit for the same columns.
            If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then

                'If the database doesnot exist in the specified path 
                If Len(Dir(p_strDBPath, FileAttribute.ReadOnly Or FileAttribute.Hidden)) = 0 Then
                    'Then create the database
                    If CreateMDB(p_strDBPath, ErrorLogFileName) Then
                        'Create a connection
                        If OpenConnection(objDBConn, p_strDBPath) Then

                            ' Header row per profile: the flags record which account kinds the
                            ' profile covers, plus host and domain.
                            objDBConn.Execute("Create table [tblUserSavedProfiles] ([Profile Name] Text(255), [Profile Type] Number,[Scan Profile Name] Text(255), [Version] Text(20),[Is UserAccount] YesNo,[Is LocalGroup] YesNo ,[Is GlobalGroup] YesNo,[Host Name] Text(255),[Domain Name] Text(255))")

                            'Table to store the accounts selected in a profile
                            objDBConn.Execute("Create table [tblUserSavedProfileDetails] ([Profile Name] Text(150), [Profile Type] Number, [Scan Profile Name] Text(255), [Account Name] text(255) ,[Account Type] Text(150),[Host Name] Text(255))")

                            'Sets the value True if successful
                            CreateSavedProfilesDatabase = True
                        End If

                        'close the connection
                        CloseConnection(objDBConn)
                    End If
                Else
                    'if file is present then
                    CreateSavedProfilesDatabase = True
                End If
            Else

                ' A new SQL database is created and then given both tables. The SCPRUSER prefix
                ' keeps these tables apart from the Enumeration-prefixed ones in the same machine
                ' database.
                If Not DomainScanFunctions.CheckSQLExistence(p_strDBPath, ErrorLogFileName) Then
                    'Then create the database
                    If CreateSQLDatabase(p_strDBPath, ErrorLogFileName) Then
                        'Create a connection
                        If OpenDBConnectionEx(objDBConn, p_strDBPath) Then
                            ' Same column layout as the Access header table, with SQL Server
                            ' types.
                            objDBConn.Execute("Create table [SCPRUSERtblUserSavedProfiles] ([Profile Name] nvarchar(255), [Profile Type] Integer,[Scan Profile Name] nvarchar(255), [Version] nvarchar(20),[Is UserAccount] Bit,[Is LocalGroup] bit ,[Is GlobalGroup] bit,[Host Name] nvarchar(255),[Domain Name] nvarchar(255))")

                            'Table to store the accounts selected in a profile
                            objDBConn.Execute("Create table [SCPRUSERtblUserSavedProfileDetails] ([Profile Name] nvarchar(150), [Profile Type] Integer, [Scan Profile Name] nvarchar(255), [Account Name] nvarchar(255) ,[Account Type] nvarchar(150),[Host Name] nvarchar(255))")

                            'Sets the value True if successful
                            CreateSavedProfilesDatabase = True

                        End If 'objDBConn
                    End If ' CreateSQLDatabase
                Else
                    ' The database already exists: only the header table is checked, and both
                    ' tables are created when it is missing.
                    If OpenDBConnectionEx(objDBConn, p_strDBPath) Then
                        ' The detail table is assumed present whenever the header table exists.
                        If Not ResourceTableExistsSQL(objDBConn, "SCPRUSERtblUserSavedProfiles", ErrorLogFileName) Then
                            objDBConn.Execute("Create table [SCPRUSERtblUserSavedProfiles] ([Profile Name] nvarchar(255), [Profile Type] Integer,[Scan Profile Name] nvarchar(255), [Version] nvarchar(20),[Is UserAccount] Bit,[Is LocalGroup] bit ,[Is GlobalGroup] bit,[Host Name] nvarchar(255),[Domain Name] nvarchar(255))")

                            'Table to store the accounts selected in a profile
                            objDBConn.Execute("Create table [SCPRUSERtblUserSavedProfileDetails] ([Profile Name] nvarchar(150), [Profile Type] Integer, [Scan Profile Name] nvarchar(255), [Account Name] nvarchar(255) ,[Account Type] nvarchar(150),[Host Name] nvarchar(255))")

                            CreateSavedProfilesDatabase = True
                        End If
                    End If
                    ' Reached whenever the database already existed, so True is returned even if
                    ' the connection did not open.
                    CreateSavedProfilesDatabase = True
                End If 'CheckSQLExistence
            End If

        Catch ex As Exception
            ' Err is copied before WriteToLogFile runs so the logged values are the caught ones.
            lngErrorNumber = Err.Number
            strErrorDescription = Err.Description
            WriteToLogFile(ErrorLogFileName, lngErrorNumber, strErrorDescription, MODULE_NAME, "CreateSavedProfilesDatabase", Nothing)
        Finally
            ' Closes with the routine matching the back end. This runs after the in-branch close
            ' calls as well.
            If Not objDBConn Is Nothing Then
                If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then
                    CloseConnection(objDBConn)
                Else
                    CloseDBConnectionEx(objDBConn)
                End If
            End If
        End Try
    End Function

    ''' <summary>
    ''' Creates the server and domain tables used for a host list. On Access it returns False when
    ''' the file already exists, because only the create path sets True. On SQL every path without
    ''' an exception ends True.
    ''' </summary>
    Private Function CreateHostListDatabase(ByVal p_strDBPath As String) As Boolean

        '*======================================================
        '* METHOD NAME   : CreateHostListDatabase
        '* DESCRIPTION   : This function creates the tables in
        '* the specified database. It creates the tables tblServers
        '* and tblDomains
        '* PURPOSE       : To create the database.
        '* COMMENTS      : Creates the tables
        '* RETURNS       : It returns TRUE on success FALSE on failure.
        '*======================================================
        Dim lngErrorNumber As Integer
        Dim strErrorDescription As String
        ' Late-bound so both Access and SQL connection objects fit one variable.
        Dim objDBConn As Object = Nothing

        CreateHostListDatabase = False
        Try

            If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then
                'If the database doesnot exist in the specified path 
                If Len(Dir(p_strDBPath, FileAttribute.ReadOnly Or FileAttribute.Hidden)) = 0 Then
                    'Then create the database
                    If CreateMDB(p_strDBPath, ErrorLogFileName) Then

                        'Create a connection
                        If OpenConnection(objDBConn, p_strDBPath) Then

                            'Table to store the Servers
                            objDBConn.Execute("Create table [tblServers] ([Domain Name] Text(255), [Host Name] Text(255))")

                            ' Domains get their own table so a domain can be listed without any
                            ' servers.
                            objDBConn.Execute("Create table [tblDomains] ([Domain Name] Text(255))")

                            'Sets the value True if successful
                            CreateHostListDatabase = True
                        End If
                        'close the connection
                        CloseConnection(objDBConn)
                    End If
                End If
            Else
                If Not DomainScanFunctions.CheckSQLExistence(p_strDBPath, ErrorLogFileName) Then
                    'Then create the database
                    If CreateSQLDatabase(p_strDBPath, ErrorLogFileName) Then
                        'Create a connection
                        If OpenDBConnectionEx(objDBConn, p_strDBPath) Then
                            ' SCPRUSER-prefixed names share the machine database with the profile
                            ' tables.
                            objDBConn.Execute("Create table [SCPRUSERtblServers] ([Domain Name] nvarchar(255), [Host Name] nvarchar(255))")
                            objDBConn.Execute("Create table [SCPRUSERtblDomains] ([Domain Name] nvarchar(255))")
                            'Sets the value True if successful
                            CreateHostListDatabase = True
                            ' Closed inside the branch as soon as the tables exist; the Finally
                            ' block may still run its close step afterwards.
                            CloseDBConnectionEx(objDBConn)
                        End If 'objDBConn
                    End If
                Else

                    If OpenDBConnectionEx(objDBConn, p_strDBPath) Then
                        ' Only SCPRUSERtblServers is checked before both tables are created.
                        If Not ResourceTableExistsSQL(objDBConn, "SCPRUSERtblServers", ErrorLogFileName) Then
                            objDBConn.Execute("Create table [SCPRUSERtblServers] ([Domain Name] nvarchar(255), [Host Name] nvarchar(255))")
                            objDBConn.Execute("Create table [SCPRUSERtblDomains] ([Domain Name] nvarchar(255))")
                            'Sets the value True if successful
                            CreateHostListDatabase = True
                            CloseDBConnectionEx(objDBConn)
                        End If
                    End If
                End If 'CheckSQLExistence
                ' Set after either SQL path, so an existing database is reported as success.
                CreateHostListDatabase = True

            End If

        Catch ex As Exception
            lngErrorNumber = Err.Number
            strErrorDescription = Err.Description
            ' Logging is skipped when no log file is set, so an empty ErrorLogFileName is never
            ' passed to WriteToLogFile.
            If Not String.IsNullOrEmpty(ErrorLogFileName) Then WriteToLogFile(ErrorLogFileName, lngErrorNumber, strErrorDescription, MODULE_NAME, "CreateHostListDatabase", Nothing)
            ' The catch resets the result explicitly, since True may already have been assigned
            ' before the failure.
            CreateHostListDatabase = False
        Finally
            If Not objDBConn Is Nothing Then
                If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then
                    CloseConnection(objDBConn)
                Else
                    CloseDBConnectionEx(objDBConn)
                End If
            End If
        End Try
    End Function

    ''' <summary>
    ''' Creates the five enumeration tables: accounts with SID, shares with path, error log, report
    ''' status with date, and a comparison table with six value columns and an Sno ordinal.
    ''' InitializeUserProfileDB calls it only after its own check found the store missing. On
    ''' Access, a file that already exists ends with the default False.
    ''' </summary>
    Private Function CreateAccountEnumerationDatabase(ByVal p_strDBPath As String) As Boolean
        ' Holds Err.Number while logging.
        Dim lngErrorNumber As Integer
        Dim strErrorDescription As String
        Dim objDBConn As Object = Nothing

        ' Preset so that any failed step returns False.
        CreateAccountEnumerationDatabase = False
        Try

            ' Access uses Long and Memo. The SQL branches use Integer and nvarchar(max) in their
            ' place.
            If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then

                'If the database doesnot exist in the specified path 
                If Len(Dir(p_strDBPath, FileAttribute.ReadOnly Or FileAttribute.Hidden)) = 0 Then
                    'Then create the database
                    If CreateMDB(p_strDBPath, ErrorLogFileName) Then
                        'Create a connection
                        If OpenConnection(objDBConn, p_strDBPath) Then
                            'Table to store Enterprise users
                            objDBConn.execute("Create Table [tblAllAccounts] ([DomainName] Text(255),[ServerName] Text(255), [Account Name] Text(255), [Account Type] Text(25),[Account SID] Text(255))", , mGlob.adExecuteNoRecords)

                            'Table to store Shares
                            objDBConn.execute("Create Table [tblShares]      ([DomainName] Text(255), [ServerName] Text(255), [Share Name] Text(255), [Share Path] Text(255))", , mGlob.adExecuteNoRecords)

                            'Table to store the error log
                            objDBConn.execute("Create Table [tblError]  (Src Text(255), ReportName Text(255), ErrorNumber Long, ErrorItemName Text(255), ErrorMessage Memo)", , mGlob.adExecuteNoRecords)

                            'Table to store the status
                            objDBConn.execute("Create Table [tblStatus] (Src Text(255), ReportName Text(255), ReportStatus Text(2),[ReportDate] Text(100))", , mGlob.adExecuteNoRecords)

                            ' Memo columns take values longer than 255 characters, which the six
                            ' comparison values may need.
                            objDBConn.execute("Create Table [tblComparison] (Category Text(255), Property Text(255), Value1 Memo, Value2 Memo, Value3 Memo, Value4 Memo, Value5 Memo, Value6 Memo, Sno Integer)", , mGlob.adExecuteNoRecords)

                            'Sets the value True if successful
                            CreateAccountEnumerationDatabase = True
                        End If
                        'close the connection
                        CloseConnection(objDBConn)
                    End If
                End If
            Else
                ' A new SQL database gets all five Enumeration-prefixed tables, which keeps them
                ' apart from the profile tables.
                If Not DomainScanFunctions.CheckSQLExistence(p_strDBPath, ErrorLogFileName) Then
                    'Then create the database
                    If CreateSQLDatabase(p_strDBPath, ErrorLogFileName) Then
                        'Create a connection
                        If OpenDBConnectionEx(objDBConn, p_strDBPath) Then
                            'Table to store Enterprise users
                            objDBConn.execute("Create Table [EnumerationtblAllAccounts] ([DomainName] nvarchar(255),[ServerName] nvarchar(255), [Account Name] nvarchar(255), [Account Type] nvarchar(25),[Account SID] nvarchar(255))", , mGlob.adExecuteNoRecords)

                            'Table to store Shares
                            objDBConn.execute("Create Table [EnumerationtblShares]([DomainName] nvarchar(255), [ServerName] nvarchar(255), [Share Name] nvarchar(255), [Share Path] nvarchar(255))", , mGlob.adExecuteNoRecords)

                            'Table to store the error log
                            objDBConn.execute("Create Table [EnumerationtblError]  (Src nvarchar(255), ReportName nvarchar(255), ErrorNumber Integer, ErrorItemName nvarchar(255), ErrorMessage nvarchar(max))", , mGlob.adExecuteNoRecords)

                            'Table to store the status
                            objDBConn.execute("Create Table [EnumerationtblStatus] (Src nvarchar(255), ReportName nvarchar(255), ReportStatus nvarchar(2),[ReportDate] nvarchar(100))", , mGlob.adExecuteNoRecords)

                            ' nvarchar(max) is the SQL Server counterpart of the Access Memo
                            ' columns.
                            objDBConn.execute("Create Table [EnumerationtblComparison] (Category nvarchar(255), Property nvarchar(255), Value1 nvarchar(max), Value2 nvarchar(max), Value3 nvarchar(max), Value4 nvarchar(max), Value5 nvarchar(max), Value6 nvarchar(max), Sno Integer)", , mGlob.adExecuteNoRecords)

                            'Sets the value True if successful
                            CreateAccountEnumerationDatabase = True
                            ' Closed here once the tables are written; the Finally block also
                            ' checks the connection.
                            CloseDBConnectionEx(objDBConn)
                        End If 'objDBConn
                    End If
                Else
                    'If the database is present
                    If OpenDBConnectionEx(objDBConn, p_strDBPath) Then
                        ' Only EnumerationtblAllAccounts is checked; when it exists, the other
                        ' four are assumed present and nothing is created.
                        If Not ResourceTableExistsSQL(objDBConn, "EnumerationtblAllAccounts", ErrorLogFileName) Then
                            'Table to store Enterprise users
                            objDBConn.execute("Create Table [EnumerationtblAllAccounts] ([DomainName] nvarchar(255),[ServerName] nvarchar(255), [Account Name] nvarchar(255), [Account Type] nvarchar(25),[Account SID] nvarchar(255))", , mGlob.adExecuteNoRecords)

                            'Table to store Shares
                            objDBConn.execute("Create Table [EnumerationtblShares]([DomainName] nvarchar(255), [ServerName] nvarchar(255), [Share Name] nvarchar(255), [Share Path] nvarchar(255))", , mGlob.adExecuteNoRecords)

                            'Table to store the error log
                            objDBConn.execute("Create Table [EnumerationtblError]  (Src nvarchar(255), ReportName nvarchar(255), ErrorNumber Integer, ErrorItemName nvarchar(255), ErrorMessage nvarchar(max))", , mGlob.adExecuteNoRecords)

                            'Table to store the status
                            objDBConn.execute("Create Table [EnumerationtblStatus] (Src nvarchar(255), ReportName nvarchar(255), ReportStatus nvarchar(2),[ReportDate] nvarchar(100))", , mGlob.adExecuteNoRecords)

                            objDBConn.execute("Create Table [EnumerationtblComparison] (Category nvarchar(255), Property nvarchar(255), Value1 nvarchar(max), Value2 nvarchar(max), Value3 nvarchar(max), Value4 nvarchar(max), Value5 nvarchar(max), Value6 nvarchar(max), Sno Integer)", , mGlob.adExecuteNoRecords)

                            ' Closed before the result is set, inside the create branch only.
                            CloseDBConnectionEx(objDBConn)

                        End If
                        'Sets the value True if successful
                        CreateAccountEnumerationDatabase = True
                    End If
                    ' An existing database always counts as success, whether or not the connection
                    ' opened.
                    CreateAccountEnumerationDatabase = True
                End If
            End If

        Catch ex As Exception
            lngErrorNumber = Err.Number
            strErrorDescription = Err.Description
            ' Logs only when a log file has been set.
            If Not String.IsNullOrEmpty(ErrorLogFileName) Then WriteToLogFile(ErrorLogFileName, lngErrorNumber, strErrorDescription, MODULE_NAME, "CreateAccountEnumerationDatabase", Nothing)
            ' Overrides any True already assigned before the exception.
            CreateAccountEnumerationDatabase = False
        Finally
            If Not objDBConn Is Nothing Then
                If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then
                    CloseConnection(objDBConn)
                Else
                    CloseDBConnectionEx(objDBConn)
                End If
            End If
        End Try
    End Function
    ''' <summary>
    ''' Builds the same five enumeration tables as CreateAccountEnumerationDatabase, with the same
    ''' return rules for both back ends. The only difference is that its status table has no
    ''' ReportDate column.
    ''' </summary>
    Private Function CreateSQLEnumerationDatabase(ByVal p_strDBPath As String) As Boolean
        ' Keeps Err.Number before the Catch block logs it.
        Dim lngErrorNumber As Integer
        Dim strErrorDescription As String
        Dim objDBConn As Object = Nothing

        ' Any exception or failed step returns False.
        CreateSQLEnumerationDatabase = False
        Try

            ' The Access branch creates a new file only; an existing file ends with False.
            If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then

                'If the database doesnot exist in the specified path 
                If Len(Dir(p_strDBPath, FileAttribute.ReadOnly Or FileAttribute.Hidden)) = 0 Then
                    'Then create the database
                    If CreateMDB(p_strDBPath, ErrorLogFileName) Then
                        'Create a connection
                        If OpenConnection(objDBConn, p_strDBPath) Then
                            'Table to store Enterprise users
                            objDBConn.execute("Create Table [tblAllAccounts] ([DomainName] Text(255),[ServerName] Text(255), [Account Name] Text(255), [Account Type] Text(25),[Account SID] Text(255))", , mGlob.adExecuteNoRecords)

                            'Table to store Shares
                            objDBConn.execute("Create Table [tblShares]      ([DomainName] Text(255), [ServerName] Text(255), [Share Name] Text(255), [Share Path] Text(255))", , mGlob.adExecuteNoRecords)

                            'Table to store the error log
                            objDBConn.execute("Create Table [tblError]  (Src Text(255), ReportName Text(255), ErrorNumber Long, ErrorItemName Text(255), ErrorMessage Memo)", , mGlob.adExecuteNoRecords)

                            'Table to store the status
                            objDBConn.execute("Create Table [tblStatus] (Src Text(255), ReportName Text(255), ReportStatus Text(2))", , mGlob.adExecuteNoRecords)

                            ' Same comparison layout as the other enumeration builder.
                            objDBConn.execute("Create Table [tblComparison] (Category Text(255), Property Text(255), Value1 Memo, Value2 Memo, Value3 Memo, Value4 Memo, Value5 Memo, Value6 Memo, Sno Integer)", , mGlob.adExecuteNoRecords)

                            'Sets the value True if successful
                            CreateSQLEnumerationDatabase = True
                        End If
                        'close the connection
                        CloseConnection(objDBConn)
                    End If
                End If
            Else
                ' A new SQL database receives the prefixed tables in one pass.
                If Not DomainScanFunctions.CheckSQLExistence(p_strDBPath, ErrorLogFileName) Then
                    'Then create the database
                    If CreateSQLDatabase(p_strDBPath, ErrorLogFileName) Then
                        'Create a connection
                        If OpenDBConnectionEx(objDBConn, p_strDBPath) Then
                            'Table to store Enterprise users
                            objDBConn.execute("Create Table [EnumerationtblAllAccounts] ([DomainName] nvarchar(255),[ServerName] nvarchar(255), [Account Name] nvarchar(255), [Account Type] nvarchar(25),[Account SID] nvarchar(255))", , mGlob.adExecuteNoRecords)

                            'Table to store Shares
                            objDBConn.execute("Create Table [EnumerationtblShares]([DomainName] nvarchar(255), [ServerName] nvarchar(255), [Share Name] nvarchar(255), [Share Path] nvarchar(255))", , mGlob.adExecuteNoRecords)

                            'Table to store the error log
                            objDBConn.execute("Create Table [EnumerationtblError]  (Src nvarchar(255), ReportName nvarchar(255), ErrorNumber Integer, ErrorItemName nvarchar(255), ErrorMessage nvarchar(max))", , mGlob.adExecuteNoRecords)

                            'Table to store the status
                            objDBConn.execute("Create Table [EnumerationtblStatus] (Src nvarchar(255), ReportName nvarchar(255), ReportStatus nvarchar(2))", , mGlob.adExecuteNoRecords)

                            ' Sno is an Integer ordinal column alongside the six value columns.
                            objDBConn.execute("Create Table [EnumerationtblComparison] (Category nvarchar(255), Property nvarchar(255), Value1 nvarchar(max), Value2 nvarchar(max), Value3 nvarchar(max), Value4 nvarchar(max), Value5 nvarchar(max), Value6 nvarchar(max), Sno Integer)", , mGlob.adExecuteNoRecords)

                            'Sets the value True if successful
                            CreateSQLEnumerationDatabase = True
                            ' Closed once the create pass completes.
                            CloseDBConnectionEx(objDBConn)
                        End If 'objDBConn
                    End If
                Else
                    'If the database is present
                    If OpenDBConnectionEx(objDBConn, p_strDBPath) Then
                        ' As in the other builder, one table's presence decides whether all five
                        ' are created.
                        If Not ResourceTableExistsSQL(objDBConn, "EnumerationtblAllAccounts", ErrorLogFileName) Then
                            'Table to store Enterprise users
                            objDBConn.execute("Create Table [EnumerationtblAllAccounts] ([DomainName] nvarchar(255),[ServerName] nvarchar(255), [Account Name] nvarchar(255), [Account Type] nvarchar(25),[Account SID] nvarchar(255))", , mGlob.adExecuteNoRecords)

                            'Table to store Shares
                            objDBConn.execute("Create Table [EnumerationtblShares]([DomainName] nvarchar(255), [ServerName] nvarchar(255), [Share Name] nvarchar(255), [Share Path] nvarchar(255))", , mGlob.adExecuteNoRecords)

                            'Table to store the error log
                            objDBConn.execute("Create Table [EnumerationtblError]  (Src nvarchar(255), ReportName nvarchar(255), ErrorNumber Integer, ErrorItemName nvarchar(255), ErrorMessage nvarchar(max))", , mGlob.adExecuteNoRecords)

                            'Table to store the status
                            objDBConn.execute("Create Table [EnumerationtblStatus] (Src nvarchar(255), ReportName nvarchar(255), ReportStatus nvarchar(2))", , mGlob.adExecuteNoRecords)

                            ' Last of the five; the connection is closed right after.
                            objDBConn.execute("Create Table [EnumerationtblComparison] (Category nvarchar(255), Property nvarchar(255), Value1 nvarchar(max), Value2 nvarchar(max), Value3 nvarchar(max), Value4 nvarchar(max), Value5 nvarchar(max), Value6 nvarchar(max), Sno Integer)", , mGlob.adExecuteNoRecords)

                            ' Closing here leaves Finally to handle only connections still open.
                            CloseDBConnectionEx(objDBConn)

                        End If
                        'Sets the value True if successful
                        CreateSQLEnumerationDatabase = True
                    End If
                    ' An existing database is reported as success.
                    CreateSQLEnumerationDatabase = True
                End If
            End If

        Catch ex As Exception
            lngErrorNumber = Err.Number
            strErrorDescription = Err.Description
            ' Logging is skipped when ErrorLogFileName is empty.
            If Not String.IsNullOrEmpty(ErrorLogFileName) Then WriteToLogFile(ErrorLogFileName, lngErrorNumber, strErrorDescription, MODULE_NAME, "CreateHostListDatabase", Nothing)
            ' Clears any True set before the failure.
            CreateSQLEnumerationDatabase = False
        Finally
            If Not objDBConn Is Nothing Then
                If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then
                    CloseConnection(objDBConn)
                Else
                    CloseDBConnectionEx(objDBConn)
                End If
            End If
        End Try
    End Function

    ''' <summary>
    ''' Creates the ScanProfileHelper COM object by ProgID and asks it for the domain list. The
    ''' domains and their count come back through the two ByRef Object arguments, in whatever form
    ''' the helper fills. The helper's Boolean result is returned. If the ProgID is not registered,
    ''' CreateObject raises an error, which is routed to ErrHandler, and the function returns False.
    ''' </summary>
    Public Function GetDomains(ByRef varDomains As Object, ByRef varEntriesRead As Object) As Boolean

        ' Classic VB error handling: any runtime error jumps to ErrHandler, and Resume
        ' NormalReturn then clears it and continues at the cleanup label.
        On Error GoTo ErrHandler

        Dim Ret As Boolean = False
        Dim objNTFS As Object = CreateObject("NTFSSecurityAuditorDomainScannerHelper.ScanProfileHelper")

        ' The helper is given a log file only when one is set, so it keeps its own default
        ' otherwise.
        If Not DomainScanFunctions.ISEmpty(ErrorLogFileName) Then
            objNTFS.ErrorLogFileName = ErrorLogFileName
        End If

        ' Late-bound call; the helper writes its results straight into the caller's variables.
        Ret = objNTFS.GetDomainList(varDomains, varEntriesRead)

NormalReturn:
        ' The normal path and the error path both return through here, so the reference is always
        ' dropped.
        GetDomains = Ret
        objNTFS = Nothing
        Exit Function

ErrHandler:
        If Not DomainScanFunctions.ISEmpty(ErrorLogFileName) Then
            WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "GetDomains", Nothing)
        End If

        ' Forces False even if the helper returned True before a later error.
        Ret = False
        Resume NormalReturn
    End Function

    ''' <summary>
    ''' Asks the helper for the computers in one domain and returns True whenever the call raises no
    ''' error, whatever the helper itself returns. p_EntriesRead is passed ByVal, so a count written
    ''' by the helper stays local and never reaches this method's caller.
    ''' </summary>
    Friend Function EnumerateDomain(ByVal p_strDomainName As String, ByRef varComputersList As Object _
                                    , ByRef varComputers As Object, ByVal p_EntriesRead As Integer) As Boolean

        On Error GoTo ErrHandler
        EnumerateDomain = False

        ' Clears any previous result first, so stale entries are not mixed with the new list.
        If Not IsNothing(varComputers) Then
            varComputers = Nothing
        End If

        Dim objNTFS As Object = CreateObject("NTFSSecurityAuditorDomainScannerHelper.ScanProfileHelper")

        ' Passes the log file only when one is set.
        If Not DomainScanFunctions.ISEmpty(ErrorLogFileName) Then
            objNTFS.ErrorLogFileName = ErrorLogFileName
        End If
        ' Fills varComputersList and varComputers in place through their ByRef parameters.
        objNTFS.GetComputerList(p_strDomainName, varComputersList, varComputers, p_EntriesRead)
        EnumerateDomain = True

' Success falls through to this label with True already set; errors arrive via Resume.
NormalReturn:
        objNTFS = Nothing
        Exit Function

ErrHandler:
        ' The error is logged only when a log file exists, then False is returned.
        If Not DomainScanFunctions.ISEmpty(ErrorLogFileName) Then
            WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "EnumerateDomain", Nothing)
        End If
        EnumerateDomain = False

        Resume NormalReturn

    End Function
    ''' <summary>
    ''' Fills the caller's list with the saved profile names read from the profile store, after
    ''' making sure the stores exist and pointing the settings at the right database. The list is
    ''' filled in place, so the caller must pass an existing List.
    ''' </summary>
    Public Sub GetSavedUserProfile(ByRef lstProfileList As List(Of String))
        Dim arrProfileList As List(Of String) = New List(Of String)
        Dim objUserProfile As frmUserProfiles
        Try
            InitializeUserProfileDB()
            objAuditSettings.AppPath = AppPath
            objAuditSettings.ScanProfileMode = 0
            objAuditSettings.ErrorLogFileName = (ErrorLogFileName)
            objAuditSettings.ProductVersion = "2.0"
            objAuditSettings.ProfileObject = Me
            ' Same back-end choice as the dialog path: an Access file under AppPath, or the
            ' machine-named SQL database.
            If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then
                objAuditSettings.DatabasePath = System.IO.Path.Combine(AppPath, ENTERPRISE_USER_PROFILE_DATABASE)
            Else
                objAuditSettings.DatabasePath = "NTFSSecurityAuditor-" & My.Computer.Name
            End If
            objUserProfile = New frmUserProfiles(objAuditSettings)
            ' Reads using the path and log file just stored in the settings, so both stay in step
            ' with the dialog methods.
            DomainScanFunctions.GetUserSavedProfileListFromDB(objAuditSettings.DatabasePath, lstProfileList, objAuditSettings.ErrorLogFileName)
        Catch ex As Exception
            WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "GetSavedUserProfile", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Prepares the settings like the dialog path, then has the form run its new-profile routine
    ''' without showing the dialog. strNewProfileName is passed ByRef to the form, so a name the
    ''' form assigns is returned to the caller.
    ''' </summary>
    Public Sub CreateNewAccountProfile(ByRef strNewProfileName As String)
        Dim objfrmProfile As frmUserProfiles
        Try
            'Initialize the profile DB. It uses ".\" directory
            InitializeUserProfileDB()
            ' Setting object values.
            With objAuditSettings

                .AppPath = AppPath

                .ScanProfileMode = 0

                .ErrorLogFileName = ErrorLogFileName

                .ProductVersion = "2.0"

                .ProfileObject = Me
                ' Set the path of the database used for this instance.
                If (ADConnectionManager.BackEndDatabase = DatabaseOption.MDB) Then
                    .DatabasePath = System.IO.Path.Combine(AppPath, ENTERPRISE_USER_PROFILE_DATABASE)
                Else
                    .DatabasePath = "NTFSSecurityAuditor-" & My.Computer.Name
                End If

            End With
            objfrmProfile = New frmUserProfiles(objAuditSettings)
            ' The form works directly against the store named in objAuditSettings.
            objfrmProfile.CreateNewAccountProfile(strNewProfileName)
            ' Only the reference is dropped; the form is not disposed here.
            objfrmProfile = Nothing

        Catch ex As Exception
            WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "CreateNewAccountProfile", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Returns True only when the form's EditProfile reports True. A False result or an exception
    ''' leaves the default False.
    ''' </summary>
    Public Function EditExistingProfile(ByVal ProfileName As String) As Boolean
        Dim flgEditDone As Boolean = False
        Dim objfrmProfile As frmUserProfiles
        Try
            'Initialize the profile DB. It uses ".\" directory
            InitializeUserProfileDB()
            ' Setting object values.
            With objAuditSettings

                .AppPath = AppPath

                .ScanProfileMode = 0

                .ErrorLogFileName = ErrorLogFileName

                .ProductVersion = "2.0"

                .ProfileObject = Me
                ' Set the path of the database used for this instance.
                If (ADConnectionManager.BackEndDatabase = DatabaseOption.MDB) Then
                    ' Access path under AppPath, matching the other entry points.
                    .DatabasePath = System.IO.Path.Combine(AppPath, ENTERPRISE_USER_PROFILE_DATABASE)
                Else
                    .DatabasePath = "NTFSSecurityAuditor-" & My.Computer.Name
                End If

            End With
            objfrmProfile = New frmUserProfiles(objAuditSettings)
            ' The edit runs against the profile named by the caller, in the store configured just
            ' above.
            flgEditDone = objfrmProfile.EditProfile(ProfileName)
            If flgEditDone = True Then
                Return True
            End If

        Catch ex As Exception
            WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "InvokeUserProfileDialog", Nothing)
        End Try
    End Function
    ''' <summary>
    ''' Reads the accounts saved under one profile into dctAccount. It returns True only when the
    ''' read succeeds and at least one key was added, so an existing but empty profile also returns
    ''' False. If dctAccount is still Nothing when Keys is read, the resulting exception is logged
    ''' and False is returned.
    ''' </summary>
    Public Function GetProfileDetails(ByVal profilename As String, ByRef dctAccount As Dictionary(Of String, List(Of String))) As Boolean

        Dim flgGetProfileDone As Boolean = False
        Try

            InitializeUserProfileDB()
            objAuditSettings.AppPath = AppPath
            objAuditSettings.ScanProfileMode = 0
            objAuditSettings.ErrorLogFileName = ErrorLogFileName
            objAuditSettings.ProductVersion = "2.0"
            objAuditSettings.ProfileObject = Me
            ' Uses the same back-end path rule as the other profile methods.
            If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then
                objAuditSettings.DatabasePath = System.IO.Path.Combine(AppPath, ENTERPRISE_USER_PROFILE_DATABASE)
            Else
                objAuditSettings.DatabasePath = "NTFSSecurityAuditor-" & My.Computer.Name
            End If
            ' dctAccount is passed on ByRef, so the helper may fill it or replace it.
            flgGetProfileDone = DomainScanFunctions.GetUserProfileSavedAccounts(profilename, objAuditSettings.DatabasePath, dctAccount, objAuditSettings.ErrorLogFileName)
            If flgGetProfileDone Then
                ' An empty result is treated like a failed read.
                If dctAccount.Keys.Count > 0 Then
                    Return True
                End If
            End If

        Catch ex As Exception
            WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "InvokeUserProfileDialog", Nothing)
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Enumeration sources: 0 for the browser service, 1 for Active Directory.
    ''' </summary>
    Public Enum ServerEnumeration
        BrowserService = 0
        ActiveDirectory = 1
    End Enum


    ''' <summary>
    ''' Back-end choice. The code compares only against MDB, so any value other than MDB takes the
    ''' SQL branches.
    ''' </summary>
    Public Enum DatabaseOption
        MDB = 0
        SQL = 1
    End Enum

    ''' <summary>
    ''' Login modes for the SQL back end: integrated Windows login or a SQL Server login.
    ''' </summary>
    Public Enum AuthenticationMode
        WindowsAuthentication = 0
        SQLAuthentication = 1
    End Enum

End Class
End Namespace
