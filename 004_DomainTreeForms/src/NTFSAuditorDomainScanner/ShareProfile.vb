' Prepares two stores and hands a configured ShareProfileInfo to the share profile forms: saved
' share profiles, and enumeration results (accounts, shares, errors, status, comparison). Each
' store is either an Access-style file or a SQL Server database, chosen by
' ADConnectionManager.BackEndDatabase. Callers set AppPath and ErrorLogFileName first, because
' every profile entry point copies them into the profile info and logs to that file. Each of those
' entry points first runs InitializeShareProfileDB to create whatever store is missing, then sets
' the path, mode, log file and database location. Domain and computer lists come from a late-bound
' COM helper created by ProgID, and failures are logged and turned into False or empty results
' rather than raised.
Imports NTFSAuditorCommon
Imports DomainTreeForms

Namespace NTFSAuditorDomainScanner
Public Class ShareProfile
    ''' <summary>
    ''' Passed as the module argument to every WriteToLogFile call here, so log lines from this
    ''' class can be told apart.
    ''' </summary>
    Public Const MODULE_NAME As String = "ShareProfile"
    Private mstrAppPath As String
    Private mstrErrorLogFileName As String
    Private mstrProductVersion As String


    ''' <summary>
    ''' In MDB mode the dialog methods join this name to AppPath, while the existence check and
    ''' creation resolve it through mGlob.CurrentPath.
    ''' </summary>
    Public Const ENTERPRISE_SHARE_PROFILE_DATABASE As String = "SavedShareProfile.dat"
    Public Const ENTERPRISE_SHARE_PROFILE_HOSTS_DB_NAME As String = "ShareprofileHost.lst"
    ''' <summary>
    ''' Only used in MDB mode; in SQL mode both stores live in the one database named
    ''' "NTFSSecurityAuditor-" plus the machine name.
    ''' </summary>
    Public Const ENTERPRISE_ENUMERATOR As String = "Enumeration.ark"


    ''' <summary>
    ''' Logged by InitializeShareProfileDB whenever creating either store reports failure, not only
    ''' for a missing profile name.
    ''' </summary>
    Private Const MSG_PROFILENAME_EMPTY As String = "Unable to create profile database."
    ''' <summary>
    ''' Shared by most methods: each one rewrites AppPath, mode, log file and DatabasePath on it
    ''' before use. InvokeShareProfileManager declares its own local instance instead.
    ''' </summary>
    Private mobjProfileInfo As New ShareProfileInfo

    Public iEnumerationMode As Integer = 0


    ''' <summary>
    ''' Only MDB is tested directly: BackEndDatabase equal to 0 takes the file branches, and any
    ''' other value takes the SQL branches.
    ''' </summary>
    Public Enum DatabaseOption
        MDB = 0
        SQL = 1
    End Enum

    Public Enum ServerEnumeration
        BrowserService
        ActiveDirectory
    End Enum

    Public Enum AuthenticationMode
        WindowsAuthentication
        SQLAuthentication
    End Enum

    Public Property AppPath() As String
        Get
            AppPath = mstrAppPath
        End Get
        Set(ByVal Value As String)
            ' A value that ISEmpty reports as empty after trimming is ignored, so the previous
            ' path stays in place instead of being cleared.
            If Not DomainScanFunctions.ISEmpty(Trim(Value)) Then
                mstrAppPath = Value
            End If
        End Set
    End Property


    Public Property ErrorLogFileName() As String
        Get
            ErrorLogFileName = mstrErrorLogFileName
        End Get
        Set(ByVal Value As String)
            ' Same rule as AppPath: an empty or blank value leaves the current log file name
            ' unchanged.
            If Not DomainScanFunctions.ISEmpty(Trim(Value)) Then
                mstrErrorLogFileName = Value
            End If
        End Set
    End Property

    Friend Property ProductVersion() As String
        Get
            ProductVersion = mstrProductVersion
        End Get
        Set(ByVal Value As String)
            ' Blank values are dropped here as well, keeping whatever version was set before.
            If Not DomainScanFunctions.ISEmpty(Trim(Value)) Then
                mstrProductVersion = Value
            End If
        End Set
    End Property


    ''' <summary>
    ''' Opens the create-profile form modally, after making sure both stores exist and the shared
    ''' profile info points at the right store.
    ''' </summary>
    Public Sub InvokeShareProfileDialog()
        Dim lstProfileShareList As New List(Of String)

        Try

            ' Runs before the profile info is filled so that the form opens against a store whose
            ' tables have been created.
            InitializeShareProfileDB()

            mobjProfileInfo.AppPath = AppPath
            mobjProfileInfo.ScanProfileMode = ShareProfileInfo.Modes.Create
            mobjProfileInfo.ErrorLogFile = ErrorLogFileName


            ' The location depends on the backend: for example, with AppPath "C:\App" the MDB path
            ' is "C:\App\SavedShareProfile.dat", and on machine WS01 the SQL value is the database
            ' name "NTFSSecurityAuditor-WS01".
            If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then
                mobjProfileInfo.DatabasePath() = System.IO.Path.Combine(AppPath, ENTERPRISE_SHARE_PROFILE_DATABASE)
            Else
                mobjProfileInfo.DatabasePath() = "NTFSSecurityAuditor-" & My.Computer.Name
            End If

            Dim objProfileFrm As New frmShareProfile(mobjProfileInfo)
            ' ShowDialog blocks until the form closes; the form works on the same mobjProfileInfo
            ' instance.
            objProfileFrm.ShowDialog()

        Catch ex As Exception
            ' In a Catch block the Err object carries the exception's number and description,
            ' which is what gets logged.
            Call DomainScanFunctions.WriteToLogFile(mstrErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "InvokeUserProfileDialog", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Same preparation as InvokeShareProfileDialog, but it uses a local ShareProfileInfo that
    ''' hides the field. The manager form therefore gets a fresh object with no ScanProfileMode set,
    ''' and the shared field is left as it was.
    ''' </summary>
    Public Function InvokeShareProfileManager() As Boolean

        Dim mobjProfileInfo As New ShareProfileInfo
        Try
            InitializeShareProfileDB()

            mobjProfileInfo.ErrorLogFile = ErrorLogFileName
            mobjProfileInfo.AppPath = AppPath

            If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then
                mobjProfileInfo.DatabasePath() = System.IO.Path.Combine(AppPath, ENTERPRISE_SHARE_PROFILE_DATABASE)
            Else
                mobjProfileInfo.DatabasePath() = "NTFSSecurityAuditor-" & My.Computer.Name
            End If


            Dim objProfileFrm As New frmShareProfileManager(mobjProfileInfo)
            objProfileFrm.ShowDialog()
        Catch ex As Exception
            Call DomainScanFunctions.WriteToLogFile(mstrErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "InvokeUserProfileManager", Nothing)
        End Try

    End Function

    ''' <summary>
    ''' Checks each store separately and creates only the missing ones, in a fixed order: profile
    ''' store first, then enumeration store. In MDB mode a store counts as present when its file
    ''' exists; in SQL mode it counts as present when a marker table is found in the machine-named
    ''' database.
    ''' </summary>
    Public Function InitializeShareProfileDB() As Boolean
        Dim bProfileDBExists As Boolean = False
        Dim bEnumerationDBExists As Boolean = False
        Dim bCreated As Boolean = False
        Try
            If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then
                ' Dir returns an empty string when nothing matches, so a length of 0 means the
                ' file is absent. The attribute flags let hidden, read-only or system files count
                ' as present too.
                bProfileDBExists = Not (Len(Dir(mGlob.CurrentPath(ENTERPRISE_SHARE_PROFILE_DATABASE, True), FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System)) = 0)
            Else
                bProfileDBExists = DomainScanFunctions.CheckProfileTableExistence("NTFSSecurityAuditor-" & My.Computer.Name, mstrErrorLogFileName, "SCPRUSERtblSavedProfiles")
            End If

            If bProfileDBExists = False Then
                ' IIf evaluates both of its arguments, so mGlob.CurrentPath is called even in SQL
                ' mode. The result is passed on as either the file path or the database name.
                bCreated = CreateSavedShareProfilesDatabase(IIf(ADConnectionManager.BackEndDatabase = DatabaseOption.MDB, mGlob.CurrentPath(ENTERPRISE_SHARE_PROFILE_DATABASE, True), "NTFSSecurityAuditor-" & My.Computer.Name))
                If Not bCreated Then
                    Call DomainScanFunctions.WriteToLogFile(mstrErrorLogFileName, Err.Number, MSG_PROFILENAME_EMPTY, MODULE_NAME, InitializeShareProfileDB, "")
                End If

            Else
                bCreated = True
            End If

            ' This check does not depend on the first one, so a missing enumeration store is still
            ' created when the profile store already exists.
            If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then
                bEnumerationDBExists = Not (Len(Dir(mGlob.CurrentPath(ENTERPRISE_ENUMERATOR, True), FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System)) = 0)
            Else
                bEnumerationDBExists = DomainScanFunctions.CheckProfileTableExistence("NTFSSecurityAuditor-" & My.Computer.Name, mstrErrorLogFileName, "EnumerationtblShares")
            End If

            If bEnumerationDBExists = False Then
                bCreated = CreateEnumerationDatabase(IIf(ADConnectionManager.BackEndDatabase = DatabaseOption.MDB, mGlob.CurrentPath(ENTERPRISE_ENUMERATOR, True), "NTFSSecurityAuditor-" & My.Computer.Name))
                If Not bCreated Then
                    Call DomainScanFunctions.WriteToLogFile(mstrErrorLogFileName, Err.Number, MSG_PROFILENAME_EMPTY, MODULE_NAME, InitializeShareProfileDB, "")
                End If

            Else
                bCreated = True
            End If
        Catch ex As Exception
            Call DomainScanFunctions.WriteToLogFile(mstrErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, InitializeShareProfileDB, "")
        End Try
    End Function

    ''' <summary>
    ''' Creates the table that holds profile name, share path and domain rows. It returns True when
    ''' the table was made, or when the MDB file or the SQL database already exists.
    ''' </summary>
    Private Function CreateSavedShareProfilesDatabase(ByVal strDBPath As String) As Boolean
        Dim lngErrorNumber As Integer
        Dim oConnection As Object = Nothing
        CreateSavedShareProfilesDatabase = False

        Try
            If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then
                ' The create step runs only when no file is found at the path; an existing file is
                ' treated as already set up.
                If Len(Dir(strDBPath, FileAttribute.Hidden Or FileAttribute.ReadOnly)) = 0 Then
                    If DomainScanFunctions.CreateMDB(strDBPath, mstrErrorLogFileName) Then
                        If mGlob.OpenConnection(oConnection, strDBPath) Then
                            oConnection.Execute("Create table [tblShareSavedProfileDetails] ([Profile Name] Text(150), [Share Path] Text(255), [Domain Name] text(255))")
                            CreateSavedShareProfilesDatabase = True
                        End If
                        ' Closes the connection right after the create step, whether or not
                        ' opening succeeded; the Finally block may then attempt another close.
                        mGlob.CloseConnection(oConnection)
                    End If
                Else
                    CreateSavedShareProfilesDatabase = True
                End If
            Else
                ' In SQL mode a new database is created first, and the table is then added through
                ' a fresh connection to it.
                If Not DomainScanFunctions.CheckSQLExistence(strDBPath, mstrErrorLogFileName) Then
                    If DomainScanFunctions.CreateSQLDatabase(strDBPath, mstrErrorLogFileName) Then
                        If mGlob.OpenDBConnectionEx(oConnection, strDBPath) Then
                            oConnection.Execute("Create table [SCPRSHAREtblShareSavedProfileDetails] ([Profile Name] nvarchar(150), [Share Path] nvarchar(255), [Domain Name] nvarchar(255))")
                            CreateSavedShareProfilesDatabase = True
                        End If
                    End If
                Else
                    ' For an existing database, the table is added only if ResourceTableExistsSQL
                    ' does not find it.
                    If mGlob.OpenDBConnectionEx(oConnection, strDBPath) Then
                        If Not DomainScanFunctions.ResourceTableExistsSQL(oConnection, "SCPRSHAREtblShareSavedProfileDetails", mstrErrorLogFileName) Then
                            oConnection.Execute("Create table [SCPRSHAREtblShareSavedProfileDetails] ([Profile Name] nvarchar(150), [Share Path] nvarchar(255), [Domain Name] nvarchar(255))")
                            CreateSavedShareProfilesDatabase = True
                        End If

                    End If
                    ' This assignment makes any existing SQL database report success, even if
                    ' opening the connection failed.
                    CreateSavedShareProfilesDatabase = True
                End If
            End If
        Catch ex As Exception
            lngErrorNumber = Err.Number
            Dim strErrorDescription As String
            strErrorDescription = Err.Description
            Call DomainScanFunctions.WriteToLogFile(mstrErrorLogFileName, lngErrorNumber, strErrorDescription, MODULE_NAME, "CreateSavedShareProfilesDatabase", Nothing)
        Finally
            If Not oConnection Is Nothing Then
                If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then
                    mGlob.CloseConnection(oConnection)
                Else
                    mGlob.CloseDBConnectionEx(oConnection)
                End If
            End If
        End Try
    End Function

    ''' <summary>
    ''' Builds the five enumeration tables: accounts, shares, errors, status and comparison. In SQL
    ''' mode their names carry the "Enumeration" prefix and nvarchar types; in MDB mode they use
    ''' Text and Memo.
    ''' </summary>
    Private Function CreateEnumerationDatabase(ByVal strDBPath As String) As Boolean
        Dim lngErrorNumber As Integer
        Dim oConnection As Object = Nothing
        CreateEnumerationDatabase = False
        Try
            If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then
                ' When the file already exists nothing is done and the result keeps the False set
                ' above.
                If Len(Dir(strDBPath, FileAttribute.Hidden Or FileAttribute.ReadOnly)) = 0 Then
                    If DomainScanFunctions.CreateMDB(strDBPath, mstrErrorLogFileName) Then
                        If mGlob.OpenConnection(oConnection, strDBPath) Then
                            ' Column names match the SQL Server branch; only the table
                            ' prefixes and the types differ.
                            oConnection.execute(("Create Table [tblAllAccounts] ([DomainName] Text(255),[ServerName] Text(255), [Account Name] Text(255), [Account Type] Text(25),[Account SID] Text(255))"), , mGlob.adExecuteNoRecords)
                            oConnection.execute(("Create Table [tblShares]      ([DomainName] Text(255), [ServerName] Text(255), [Share Name] Text(255), [Share Path] Text(255))"), , mGlob.adExecuteNoRecords)
                            oConnection.execute(("Create Table [tblError]  (Src Text(255), ReportName Text(255), ErrorNumber Long, ErrorItemName Text(255), ErrorMessage Memo)"), , mGlob.adExecuteNoRecords)
                            oConnection.execute(("Create Table [tblStatus] (Src Text(255), ReportName Text(255), ReportStatus Text(2),[ReportDate] Text(100))"), , mGlob.adExecuteNoRecords)
                            oConnection.execute(("Create Table [tblComparison] (Category Text(255), Property Text(255), Value1 Memo, Value2 Memo, Value3 Memo, Value4 Memo, Value5 Memo, Value6 Memo, Sno Integer)"), , mGlob.adExecuteNoRecords)
                            CreateEnumerationDatabase = True
                        End If
                        mGlob.CloseConnection(oConnection)
                    End If
                End If
            Else
                If Not DomainScanFunctions.CheckSQLExistence(strDBPath, mstrErrorLogFileName) Then
                    If DomainScanFunctions.CreateSQLDatabase(strDBPath, mstrErrorLogFileName) Then
                        If mGlob.OpenDBConnectionEx(oConnection, strDBPath) Then
                            oConnection.execute(("Create Table [EnumerationtblAllAccounts] ([DomainName] nvarchar(255),[ServerName] nvarchar(255), [Account Name] nvarchar(255), [Account Type] nvarchar(25),[Account SID] nvarchar(255))"), , mGlob.adExecuteNoRecords)
                            oConnection.execute(("Create Table [EnumerationtblShares]([DomainName] nvarchar(255), [ServerName] nvarchar(255), [Share Name] nvarchar(255), [Share Path] nvarchar(255))"), , mGlob.adExecuteNoRecords)
                            oConnection.execute(("Create Table [EnumerationtblError]  (Src nvarchar(255), ReportName nvarchar(255), ErrorNumber Integer, ErrorItemName nvarchar(255), ErrorMessage nvarchar(max))"), , mGlob.adExecuteNoRecords)
                            oConnection.execute(("Create Table [EnumerationtblStatus] (Src nvarchar(255), ReportName nvarchar(255), ReportStatus nvarchar(2),[ReportDate] nvarchar(100))"), , mGlob.adExecuteNoRecords)
                            oConnection.execute(("Create Table [EnumerationtblComparison] (Category nvarchar(255), Property nvarchar(255), Value1 nvarchar(max), Value2 nvarchar(max), Value3 nvarchar(max), Value4 nvarchar(max), Value5 nvarchar(max), Value6 nvarchar(max), Sno Integer)"), , mGlob.adExecuteNoRecords)
                            CreateEnumerationDatabase = True
                            mGlob.CloseDBConnectionEx(oConnection)

                        End If
                    End If
                Else
                    If mGlob.OpenDBConnectionEx(oConnection, strDBPath) Then
                        ' EnumerationtblAllAccounts is the only table checked; if it exists, none
                        ' of the five are created, and if it is missing, all five are attempted.
                        If Not DomainScanFunctions.ResourceTableExistsSQL(oConnection, "EnumerationtblAllAccounts", mstrErrorLogFileName) Then
                            oConnection.execute(("Create Table [EnumerationtblAllAccounts] ([DomainName] nvarchar(255),[ServerName] nvarchar(255), [Account Name] nvarchar(255), [Account Type] nvarchar(25),[Account SID] nvarchar(255))"), , mGlob.adExecuteNoRecords)
                            oConnection.execute(("Create Table [EnumerationtblShares]([DomainName] nvarchar(255), [ServerName] nvarchar(255), [Share Name] nvarchar(255), [Share Path] nvarchar(255))"), , mGlob.adExecuteNoRecords)
                            oConnection.execute(("Create Table [EnumerationtblError]  (Src nvarchar(255), ReportName nvarchar(255), ErrorNumber Integer, ErrorItemName nvarchar(255), ErrorMessage nvarchar(max))"), , mGlob.adExecuteNoRecords)
                            oConnection.execute(("Create Table [EnumerationtblStatus] (Src nvarchar(255), ReportName nvarchar(255), ReportStatus nvarchar(2),[ReportDate] nvarchar(100))"), , mGlob.adExecuteNoRecords)
                            oConnection.execute(("Create Table [EnumerationtblComparison] (Category nvarchar(255), Property nvarchar(255), Value1 nvarchar(max), Value2 nvarchar(max), Value3 nvarchar(max), Value4 nvarchar(max), Value5 nvarchar(max), Value6 nvarchar(max), Sno Integer)"), , mGlob.adExecuteNoRecords)
                            mGlob.CloseDBConnectionEx(oConnection)
                        End If
                        CreateEnumerationDatabase = True
                    End If
                    ' An existing SQL database reports True here whether or not a connection could
                    ' be opened.
                    CreateEnumerationDatabase = True
                End If
            End If

        Catch ex As Exception
            lngErrorNumber = Err.Number
            Dim strErrorDescription As String
            strErrorDescription = Err.Description
            ' Errors are logged only when a log file name is set; the result is forced back to
            ' False whatever step failed.
            If Not String.IsNullOrEmpty(mstrErrorLogFileName) Then
                Call DomainScanFunctions.WriteToLogFile(mstrErrorLogFileName, lngErrorNumber, strErrorDescription, MODULE_NAME, "CreateHostListDatabase", Nothing)
            End If
            CreateEnumerationDatabase = False
        Finally
            If Not oConnection Is Nothing Then
                If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then
                    mGlob.CloseConnection(oConnection)
                Else
                    mGlob.CloseDBConnectionEx(oConnection)
                End If
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns the domain list through the two ByRef arguments, which the COM helper fills, and
    ''' returns the helper's own Boolean result. On error the result is False.
    ''' </summary>
    Public Function GetDomains(ByRef varDomains As Object, ByRef varEntriesRead As Object) As Boolean
        On Error GoTo ErrHandler
        Dim bReturnValue As Boolean = False
        Dim objComponent As Object

        ' CreateObject resolves the ProgID at run time, so a missing registration raises an error
        ' that is handled at ErrHandler.
        objComponent = CreateObject("NTFSSecurityAuditorDomainScannerHelper.ScanProfileHelper")

        ' The helper is given the log file only when one is set, so it can log on its own.
        If Not DomainScanFunctions.ISEmpty(mstrErrorLogFileName) Then
            objComponent.ErrorLogFileName = mstrErrorLogFileName
        End If
        ' The calls on objComponent are late-bound; the member names are resolved on the COM
        ' object at run time.
        bReturnValue = objComponent.GetDomainList(varDomains, varEntriesRead)

60:     GetDomains = bReturnValue
        ' Label 60 is also where ErrHandler resumes, so on error the function returns the
        ' bReturnValue of False set there.
        objComponent = Nothing

        Exit Function
ErrHandler:
        If Not DomainScanFunctions.ISEmpty(mstrErrorLogFileName) Then
            Call DomainScanFunctions.WriteToLogFile(mstrErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "GetDomains", Nothing)
        End If
        bReturnValue = False
        ' Resume 60 clears the error and continues at the return assignment, so the caller gets
        ' False rather than an exception.
        Resume 60
    End Function


    ''' <summary>
    ''' Asks the COM helper for the computers of one domain, using the given enumeration mode. The
    ''' results come back through the ByRef lstedComputer and oComputerCollection.
    ''' </summary>
    Friend Function EnumerateDomain(ByVal strDomainName As String, ByRef lstedComputer As Object, ByRef oComputerCollection As Object, ByVal intEnumerationMode As Integer) As Boolean
        On Error GoTo ErrHandler

        Dim bReturnValue As Boolean = False

        ' Clears the caller's list first, so a failed call does not leave an earlier list behind.
        If Not IsNothing(lstedComputer) Then lstedComputer = Nothing

        Dim objComponent As Object

        objComponent = CreateObject("NTFSSecurityAuditorDomainScannerHelper.ScanProfileHelper")

        If Not DomainScanFunctions.ISEmpty(mstrErrorLogFileName) Then
            objComponent.ErrorLogFileName = mstrErrorLogFileName
        End If
        ' The helper's return value is ignored; success here means only that no error was raised.
        objComponent.GetComputerList(strDomainName, oComputerCollection, lstedComputer, intEnumerationMode)

        bReturnValue = True
60:     objComponent = Nothing
        ' On the error path, execution resumes just above at label 60, so this returns False.
        EnumerateDomain = bReturnValue
        Exit Function
ErrHandler:
        If Not DomainScanFunctions.ISEmpty(mstrErrorLogFileName) Then
            Call DomainScanFunctions.WriteToLogFile(mstrErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "EnumerateDomain", Nothing)
        End If
        bReturnValue = False
        Resume 60
    End Function

    ''' <summary>
    ''' Fills lstProfileList with the names of the saved profiles. It prepares the stores and the
    ''' shared profile info in the same way as the dialog, but shows no form.
    ''' </summary>
    Public Sub GetSavedShareProfile(ByRef lstProfileList As List(Of String))
        Dim lstProfileShareList As New List(Of String)

        Try

            InitializeShareProfileDB()

            mobjProfileInfo.AppPath = AppPath
            mobjProfileInfo.ScanProfileMode = ShareProfileInfo.Modes.Create
            mobjProfileInfo.ErrorLogFile = ErrorLogFileName


            If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then
                mobjProfileInfo.DatabasePath() = System.IO.Path.Combine(AppPath, ENTERPRISE_SHARE_PROFILE_DATABASE)
            Else
                mobjProfileInfo.DatabasePath() = "NTFSSecurityAuditor-" & My.Computer.Name
            End If

            Dim objProfileFrm As New frmShareProfile(mobjProfileInfo)
            ' The list is filled by DomainScanFunctions from the store chosen above, and errors go
            ' to the profile's log file.
            DomainScanFunctions.GetShareSavedProfileListFromDB(mobjProfileInfo.DatabasePath, lstProfileList, mobjProfileInfo.ErrorLogFile)

        Catch ex As Exception
            Call DomainScanFunctions.WriteToLogFile(mstrErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "GetSavedUserProfile", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Makes sure both stores exist and points the shared profile info at the current backend. The
    ''' form built here is released without being shown.
    ''' </summary>
    Public Sub CreateNewAccountProfile(ByRef strNewProfileName As String)
        Try
            InitializeShareProfileDB()


            mobjProfileInfo.AppPath = AppPath
            mobjProfileInfo.ScanProfileMode = ShareProfileInfo.Modes.Create
            mobjProfileInfo.ErrorLogFile = ErrorLogFileName


            If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then
                mobjProfileInfo.DatabasePath() = System.IO.Path.Combine(AppPath, ENTERPRISE_SHARE_PROFILE_DATABASE)
            Else
                mobjProfileInfo.DatabasePath() = "NTFSSecurityAuditor-" & My.Computer.Name
            End If


            Dim objProfileFrm As New frmShareProfile(mobjProfileInfo)
            objProfileFrm = Nothing


        Catch ex As Exception
            Call DomainScanFunctions.WriteToLogFile(mstrErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "CreateNewAccountProfile", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the same store and profile-info preparation as the other entry points and builds the
    ''' profile form without showing it. Errors are logged under the dialog's label.
    ''' </summary>
    Public Function EditExistingProfile(ByVal ProfileName As String) As Boolean
        Dim bReturnValue As Boolean = False
        Try

            InitializeShareProfileDB()


            mobjProfileInfo.AppPath = AppPath
            mobjProfileInfo.ScanProfileMode = ShareProfileInfo.Modes.Create
            mobjProfileInfo.ErrorLogFile = ErrorLogFileName


            If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then
                mobjProfileInfo.DatabasePath() = System.IO.Path.Combine(AppPath, ENTERPRISE_SHARE_PROFILE_DATABASE)
            Else
                mobjProfileInfo.DatabasePath() = "NTFSSecurityAuditor-" & My.Computer.Name
            End If

            Dim objProfileFrm As New frmShareProfile(mobjProfileInfo)

        Catch ex As Exception
            Call DomainScanFunctions.WriteToLogFile(mstrErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "InvokeUserProfileDialog", Nothing)
        End Try
        Return bReturnValue
    End Function

    ''' <summary>
    ''' Loads the saved shares of one profile into dctAccount from the current backend. It returns
    ''' True only when at least one share comes back.
    ''' </summary>
    Public Function GetProfileDetails(ByVal profilename As String, ByRef dctAccount As List(Of ShareDomainWrapper)) As Boolean
        GetProfileDetails = False
        Try
            InitializeShareProfileDB()


            mobjProfileInfo.AppPath = AppPath
            mobjProfileInfo.ScanProfileMode = ShareProfileInfo.Modes.Create
            mobjProfileInfo.ErrorLogFile = ErrorLogFileName

            If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then
                mobjProfileInfo.DatabasePath() = System.IO.Path.Combine(AppPath, ENTERPRISE_SHARE_PROFILE_DATABASE)
            Else
                mobjProfileInfo.DatabasePath() = "NTFSSecurityAuditor-" & My.Computer.Name
            End If

            ' The ByRef argument is replaced by the list returned from the store, so any list the
            ' caller passed in is discarded.
            dctAccount = DomainScanFunctions.GetShareProfileSavedShares(profilename, mobjProfileInfo.DatabasePath)
            ' If the lookup returns Nothing, reading Count raises an error; it is caught and
            ' logged, and the result stays False.
            If (dctAccount.Count > 0) Then
                GetProfileDetails = True
            End If
        Catch ex As Exception
            Call DomainScanFunctions.WriteToLogFile(mstrErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "InvokeUserProfileDialog", Nothing)
        End Try

    End Function

End Class
End Namespace
