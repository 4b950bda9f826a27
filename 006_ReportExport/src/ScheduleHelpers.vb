' Helpers for a scheduled report-export process. They keep encrypted logon profiles in the Windows
' credential store and open and close ADO or ADO.NET connections to either a Jet MDB file or SQL
' Server. They also read report host settings, save scan-profile computer lists, write CSV files,
' zip attachments and mail reports. Nearly every data routine branches on the module-level
' BackEndDatabase value, so callers set it, with the SQL server name, user, password and
' CurrentAuthMode, before opening anything. Errors are mostly caught and written through
' WriteToLogFile, and functions then report failure with False, an empty string or a default
' instead of throwing. ZipFilesAndFolders shares the RootFolderPath field with its recursive
' helpers, and log paths depend on ReportExportPath being set first.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Runtime.InteropServices.Marshal
Imports System.Text.RegularExpressions
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports System.Runtime.InteropServices
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports System.Collections.Generic
Imports System.Linq
Imports System.IO
Imports System.IO.Packaging
Imports System.Net.Mime
Imports System.ComponentModel
Imports Pelvera.DirectoryServices
Imports System.Net.Mail
Imports System.Threading


''' <summary>
''' The module-level fields below (backend kind, SQL server details, export path, zip root) exist
''' once per process and are shared by every procedure in the module.
''' </summary>
Friend Module ScheduleHelpers

    ''' <summary>
    ''' Values equal ADO's LockTypeEnum constants, so they can be assigned directly to a late-bound
    ''' ADODB.Recordset's LockType property or passed to its Open call.
    ''' </summary>
    Public Enum LockType
        adLockReadOnly = 1
        adLockPessimistic = 2
        adLockOptimistic = 3
        adLockBatchOptimistic = 4
    End Enum
    ''' <summary>
    ''' Values equal ADO's CursorTypeEnum constants; OpenRecordSet assigns them to CursorType and
    ''' OpenRecordsetEx passes adOpenKeyset to Open.
    ''' </summary>
    Public Enum CursorType
        adOpenForwardOnly = 0
        adOpenKeyset = 1
        adOpenDynamic = 2
        adOpenStatic = 3
    End Enum

    ''' <summary>
    ''' Stored in the Profile Type column: GetReportHostInputOption reads it back from
    ''' tblReportHostInputSettings and SaveComputerListForScanProfile writes it to
    ''' tblProfileComputerList.
    ''' </summary>
    Public Enum ProfileType2
        spUnknownProfile = 0
        spExternalDataSourceProfile = 1
        spBrowsedComputerListProfile = 2
        spOSVersionProfile = 3
    End Enum
    Public Enum ScanOption
        SCAN_OPTION_ALL = 0
        SCAN_OPTION_SELECTED = 1
        SCAN_OPTION_FROM_SCAN_PROFILE = 2
    End Enum

    ''' <summary>
    ''' Values equal ADO's CursorLocationEnum constants and are assigned to a recordset's
    ''' CursorLocation before it is opened.
    ''' </summary>
    Public Enum CursorLocation
        adUseServer = 2
        adUseClient = 3
    End Enum
    'NTFSSecurityAuditorDBConvert.CDBConvert.CnnProviders 
    Public Enum DatabaseKind
        ''' <summary>
        ''' Zero is also the initial value of mBackEndDatabase, so until BackEndDatabase is assigned
        ''' every helper takes the Jet MDB path.
        ''' </summary>
        MDB = 0
        SQL = 1
    End Enum
    ''' <summary>
    ''' Zero matches the host input option that GetReportHostInputOption returns when no settings
    ''' row is found or the lookup fails.
    ''' </summary>
    Public Enum HostInputOption
        HostInputOptionFromNetwork = 0
        HostInputOptionFromScanProfile = 1
    End Enum

    ''' <summary>
    ''' Compared with CurrentAuthMode by OpenDBConnectionEx: 0 selects integrated SSPI security, and
    ''' 1 puts SQLServerUserName and SQLServerUserPassword into the connection string.
    ''' </summary>
    Public Enum AuthenticationMode
        WindowsAuthentication = 0
        SQLAuthentication = 1
    End Enum

    ''' <summary>
    ''' Logon profiles are kept as domain-password entries in the Windows credential store. An entry
    ''' counts as this application's only when its description equals SC_DESCRIPTION. Its secret is
    ''' the Rijndael-encrypted password, so AddProfile and GetNetworkCredential must use the same
    ''' key constants.
    ''' </summary>
    Public Class ProfileStore
        ' This class contains the common functionality required across screens.

#Region "Data Members"

        ' Constants
        Public Const MODULE_NAME As String = "NTFSAUDITOR-Main-ProfileManagment"

        ' Stored credential related constants
        Private Const ENCRYPTION_KEY As String = "<ENCRYPTION_KEY>"
        ''' <summary>
        ''' SALT_VALUE, KEY_STRENGTH, INIT_VECTOR and BLOCK_SIZE are passed unchanged to both
        ''' RijndaelEncrypt and RijndaelDecrypt. If any of them changes, passwords saved under the
        ''' old values will no longer decrypt to their original text.
        ''' </summary>
        Private Const SALT_VALUE As String = "<SALT_VALUE>"
        Private Const KEY_STRENGTH As Integer = 1000
        Private Const INIT_VECTOR As String = "<INIT-VECTOR-16>"
        Private Const BLOCK_SIZE As Integer = 256
        ''' <summary>
        ''' Marker written into each saved credential's description; IsProfileExists and GetProfiles
        ''' compare it case-insensitively to tell this application's entries apart from others with
        ''' the same target name.
        ''' </summary>
        Private Const SC_DESCRIPTION As String = "Pelvera Stored Profile"


#End Region

#Region "Profile Management"

        ''' <summary>
        ''' Get credential for the given user name.
        ''' </summary>
        ''' <param name="profileName">[in] Profile name.</param>
        ''' <returns>Network credential.</returns>
        ''' <remarks>None</remarks>
        Public Shared Function GetNetworkCredential(ByRef profileName As String) As Net.ICredentials
            ' The result starts as the process's default credentials. A missing profile, or any
            ' failure while loading or decrypting, leaves that default in place instead of
            ' throwing.
            GetNetworkCredential = System.Net.CredentialCache.DefaultCredentials

            Dim sCredential As Pelvera.Office.Application.WindowsManagement.StoredCredential = Nothing
            Dim userName As String
            ' IsProfileExists also checks the description marker, so an entry created by another
            ' program under the same name is ignored and the default credentials are returned.
            If (IsProfileExists(profileName) = True) Then
                Try
                    ' Get details from profile.
                    sCredential = New Pelvera.Office.Application.WindowsManagement.StoredCredential(profileName, Pelvera.Office.Application.WindowsManagement.StoredCredentialType.DomainPassword)
                    sCredential.Load()

                    Dim strPassword As String
                    ' The SecureString is copied into an unmanaged BSTR to obtain a managed
                    ' string. That string is the ciphertext AddProfile stored, and it is decrypted
                    ' on the next line. The inner Finally frees the BSTR even when decryption
                    ' throws.
                    Dim ptr As IntPtr = System.Runtime.InteropServices.Marshal.SecureStringToBSTR(sCredential.Password)
                    Try
                        strPassword = System.Runtime.InteropServices.Marshal.PtrToStringBSTR(ptr)
                        strPassword = Pelvera.Office.Application.Text.Cryptographer.RijndaelDecrypt(strPassword, ENCRYPTION_KEY, SALT_VALUE, KEY_STRENGTH, INIT_VECTOR, BLOCK_SIZE)
                    Finally
                        System.Runtime.InteropServices.Marshal.FreeBSTR(ptr)
                    End Try

                    ' The user name comes from the stored entry rather than from profileName;
                    ' AddProfile saves both as the same value, so they normally agree.
                    userName = sCredential.UserName
                    ' Create credential.
                    GetNetworkCredential = New Net.NetworkCredential(userName, strPassword)
                Catch ex As Exception
                Finally
                    ' The credential wrapper is disposed on success and on failure; an exception
                    ' caught just above is swallowed, so the caller receives the default
                    ' credentials.
                    If (sCredential IsNot Nothing) Then
                        sCredential.Dispose()
                        sCredential = Nothing
                    End If
                End Try
            End If

        End Function

        ''' <summary>
        ''' Checks whether profile is exists in the windows credential store.
        ''' </summary>
        ''' <param name="profileName">[in] Profile name to be checked for existence.</param>
        ''' <returns>true- if profile exist otherwise false.</returns>
        ''' <remarks>Method uses description field of profile to determine the ownership.</remarks>
        Public Shared Function IsProfileExists(ByRef profileName As String) As Boolean
            ' False is kept when the entry is absent, belongs to another program, or cannot be
            ' loaded.
            IsProfileExists = False

            ' The existence check runs first, so Load is attempted only for entries that are
            ' present in the store.
            If (Pelvera.Office.Application.WindowsManagement.StoredCredential.Exists(profileName, _
                        Pelvera.Office.Application.WindowsManagement.StoredCredentialType.DomainPassword) = True) Then
                Dim sCredential As Pelvera.Office.Application.WindowsManagement.StoredCredential = Nothing
                ' Any failure while loading is swallowed, and the function then returns False.
                Try
                    sCredential = New Pelvera.Office.Application.WindowsManagement.StoredCredential(profileName, Pelvera.Office.Application.WindowsManagement.StoredCredentialType.DomainPassword)
                    sCredential.Load()
                    ' Check whether this credential is created by this application.
                    IsProfileExists = String.Equals(sCredential.Description, SC_DESCRIPTION, System.StringComparison.InvariantCultureIgnoreCase)
                Catch ex As Exception

                Finally
                    If (sCredential IsNot Nothing) Then
                        sCredential.Dispose()
                        sCredential = Nothing
                    End If
                End Try
            End If
        End Function

        ''' <summary>
        ''' Adds updates the user profile in hosting application credential store.
        ''' </summary>
        ''' <param name="userName">[in] User name.</param>
        ''' <param name="password">[in] Password.</param>
        ''' <returns>true - success, false - otherwise.</returns>
        ''' <remarks>Client application using this function while initializing program.</remarks>
        Public Shared Function AddProfile(ByRef userName As String, ByRef password As String) As Boolean
            Dim stringSecure As Security.SecureString = Nothing
            Dim stringCredential As Pelvera.Office.Application.WindowsManagement.StoredCredential = Nothing

            AddProfile = False
            Try
                ' Deleting an existing entry first turns the call into add-or-replace, so a second
                ' call with the same user name overwrites the earlier password.
                If (Pelvera.Office.Application.WindowsManagement.StoredCredential.Exists(userName, _
                    Pelvera.Office.Application.WindowsManagement.StoredCredentialType.DomainPassword) = True) Then
                    ' Remove the credential if it alreay exist.
                    Pelvera.Office.Application.WindowsManagement.StoredCredential.Delete(userName, _
                        Pelvera.Office.Application.WindowsManagement.StoredCredentialType.DomainPassword)
                End If

                ' Re-checked after the delete; if the entry is still present, nothing is saved and
                ' the function returns False.
                If (Pelvera.Office.Application.WindowsManagement.StoredCredential.Exists(userName, _
                    Pelvera.Office.Application.WindowsManagement.StoredCredentialType.DomainPassword) = False) Then
                    ' Convert password as security string.
                    stringSecure = New Security.SecureString()

                    ' Encrypt the password.
                    password = Pelvera.Office.Application.Text.Cryptographer.RijndaelEncrypt(password, ENCRYPTION_KEY, SALT_VALUE, KEY_STRENGTH, INIT_VECTOR, BLOCK_SIZE)

                    ' password is ByRef, so after the encryption above the caller's own variable
                    ' holds the encrypted text. That text is copied into the SecureString one
                    ' character at a time with AppendChar.
                    Dim index As Integer
                    For index = 0 To password.Length - 1
                        stringSecure.AppendChar(password(index))
                    Next index

                    ' Create stored credential.
                    stringCredential = New Pelvera.Office.Application.WindowsManagement.StoredCredential(userName, _
                        Pelvera.Office.Application.WindowsManagement.StoredCredentialType.DomainPassword, userName, stringSecure, _
                        Pelvera.Office.Application.WindowsManagement.StoredCredentialPersistence.LocalComputer, SC_DESCRIPTION)

                    ' Save credential to windows credential store.
                    stringCredential.Save()
                    ' True is set only after Save returns. The entry is persisted for the local
                    ' computer, with target name and user name both equal to userName and the
                    ' SC_DESCRIPTION marker as its description.
                    AddProfile = True
                End If
            Catch e As Exception

                ' Any exception, including one from the encryption or from Save, makes the result
                ' False.
                AddProfile = False
            Finally
                ' The credential wrapper and the SecureString are both disposed on every path,
                ' including failure.
                If (stringCredential IsNot Nothing) Then
                    stringCredential.Dispose()
                    stringCredential = Nothing
                End If

                If (stringSecure IsNot Nothing) Then
                    stringSecure.Dispose()
                    stringSecure = Nothing
                End If
            End Try
        End Function

        ''' <summary>
        ''' Get the Created profile list.
        ''' </summary>
        ''' <remarks>List of profiles created by the product</remarks>

        Public Shared Function GetProfiles() As List(Of String)
            ' Enumerates the credentials visible through a cache opened with the wildcard filter
            ' and keeps the domain-password entries that carry SC_DESCRIPTION. The collected
            ' target names are the names AddProfile used, so they can be passed back to
            ' GetNetworkCredential.
            Dim userName As List(Of String) = New List(Of String)()
            ' An exception during enumeration is swallowed and the entries gathered before it are
            ' still returned. An empty list therefore means either that no profiles exist or that
            ' the enumeration failed at once.
            Try
                Using credentialCache As Pelvera.Office.Application.WindowsManagement.StoredCredentialCache = New Pelvera.Office.Application.WindowsManagement.StoredCredentialCache("*")
                    For Each credential As Pelvera.Office.Application.WindowsManagement.StoredCredential In credentialCache
                        If (credential.Type = Pelvera.Office.Application.WindowsManagement.StoredCredentialType.DomainPassword And String.Equals(credential.Description, SC_DESCRIPTION, _
                            System.StringComparison.InvariantCultureIgnoreCase)) Then
                            userName.Add(credential.TargetName)
                        End If
                    Next credential
                End Using
            Catch ex As Exception

            End Try
            userName.TrimExcess()

            Return userName
        End Function

        ''' <summary>
        ''' This function returns the password for the given profile name.
        ''' </summary>
        ''' <param name="strUserName">[in] Profile name.</param>
        ''' <returns>Passward for the given profile name.</returns>
        ''' <remarks>This is for verification purpose only.</remarks>
        Public Shared Function GetPasswordForProfile(ByVal strUserName As String) As String
            ' Returns an empty string when the cast or the read throws; the error is written to
            ' the common error log under this method's name.
            Dim password As String = String.Empty
            Try
                ' GetNetworkCredential returns ICredentials, so the result is cast to
                ' NetworkCredential to reach Password. When no stored profile matches, the object
                ' being cast is the process's default credentials rather than a stored one.
                Dim networkCredential As System.Net.NetworkCredential = CType(GetNetworkCredential(strUserName), Net.NetworkCredential)
                password = networkCredential.Password
            Catch ex As Exception
                WriteToLogFile(NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), Err.Number, Err.Description, MODULE_NAME, "GetPasswordForProfile", "")
            End Try

            GetPasswordForProfile = password
        End Function

#End Region

    End Class
    ''' <summary>
    ''' Passed as the version argument to each Mailer the mail functions create.
    ''' </summary>
    Public Const VersionNumber As String = "2.0"
    ''' <summary>
    ''' Printed into the banner that InitializeLogFile writes at the top of every new log file.
    ''' </summary>
    Public Const CopyRight = "Copyright © 2011 Example Corp. All Rights Reserved."
    Public Const GStr_MsgCap As String = "NTFSSecurityAuditor - Schedule"
    Public gblnFullVersion As Boolean '- Full Version of Powersearch
    Public Const SCHEDULE_DETAILS = "Schedules.XML"
    Public Const SCHEDULE_PROFILE = "Schedules"
    Public Const SCHEDULES = "Database Details"
    Public Const POWER_SEARCH = "Power search"
    Public Const POWER_SEARCH_DB = "PowerSearch.dat"
    ''' <summary>
    ''' Besides being handed to each Mailer, this value is used by GetExportDateandTime as the
    ''' length of the date prefix taken from an archive file name, which is 10 characters.
    ''' </summary>
    Public Const EVAL_RECORD_COUNT As Integer = 10
    ''' <summary>
    ''' Backing field of ReportExportPath. ReportExportFolderPath prefixes it to log and export file
    ''' names, so it must be set before any error is logged through that path.
    ''' </summary>
    Private STR_REPORT_EXPORT_PATH As String
    ''' <summary>
    ''' Written as the module column of log entries by most error handlers in this module.
    ''' </summary>
    Public Const MODULE_NAME = "Schedule"
    'Report Column Length
    Public Const REPORT_FIELD_LEN As Short = 90
    ''' <summary>
    ''' Root directory of the item currently being zipped. ZipFilesAndFolders sets it, and
    ''' AddFilesAndFolder strips it from each file path to form the entry name.
    ''' </summary>
    Private RootFolderPath As String

    Public Const PERMS_FILE_FOR_SPECIFIC_ACCOUNT As String = "Report223"
    Public Const PERMS_FILE_FOR_FILES As String = "Report212"
    Public Const PERMS_FOLDER_FOR_FOLDERS_ALLUSERS As String = "Report213"
    Public Const PERMS_FOLDER_FOR_SPECIFIC_ACCOUNT As String = "Report222"
    Public Const PERMS_FOLDER_FOR_FOLDERS As String = "Report211"
    Public Const PERMS_FOLDER_FOR_EFFECTIVE As String = "Report214"
    Public Const PERMS_FILE_FOR_EFFECTIVE As String = "Report215"
    Public Const PERMS_FOLDER_SPECIFIC_EFEFCTIVE As String = "Report224"
    Public Const SETTINGS_FILE_NAME As String = "NTFSAUDITOREXPORTSETTINGS.XML"
    Public Const SQL_SERVER_SETTINGS As String = "SQLServerDetails.xml"

    Public Const SCHEDULER_NAME As String = "NTFSSecurityAuditorSchedule.exe"
    Public Const NTFS_AUDITOR As String = "NTFSSecurityAuditor"
    Public Const COMMA = ","


    Public Const DATABASE_PROFILE As String = "DATABASEPROFILE"
    Public Const DATABASE_PROFILE_FILE = "DATABASEPROFILE.XML"
    Public Const DATABASE_DETAILS As String = "Database Details"

    Public Const DB_NAME_ENUMERATION_DATABASE As String = "ArkMain.lst"
    ''' <summary>
    ''' Resolved under the ProgramData install folder by ApplicationPath; InsertExportedDetails
    ''' opens this file through the Jet provider.
    ''' </summary>
    Public Const DB_NAME_SETTINGS_DATABASE As String = "ARKInfo.src"


    'Database Tables Names
    Public Const MAIN_DB As String = "MainDB"


    ''' <summary>
    ''' Table-name prefix used on SQL Server: GetReportHostInputOption builds
    ''' [InfotblReportHostInputSettings] there, while the Jet file holds plain
    ''' [tblReportHostInputSettings].
    ''' </summary>
    Public Const INFO_DB As String = "Info"


    Public Const DOM_DB As String = "Dom"
    ''' <summary>
    ''' Also matched as a class name by CreateObjectForARKManager, where the value Resource selects
    ''' the Resource object.
    ''' </summary>
    Public Const RES_DB As String = "Resource"
    Public Const BR_DB As String = "BR"
    Public Const TEMPSCH_DB As String = "Info"

    Public Const ENUMERATOR_DB As String = "Enumeration"
    Public Const EVAL_DB As String = "Eval"
    Public Const POWER_DB As String = "PowerSearch"

    ''' <summary>
    ''' Read by the three mail functions. When it is False they pass True as the Mailer's status
    ''' flag, together with EVAL_RECORD_COUNT.
    ''' </summary>
    Public GB_FullVersion As Boolean
    Public Const MAX_EVALUATION_COMPUTERS As Short = 3 ' User can audit up to 3 computers.
    Public giAppEvaluationComputerCount As Short ' To track the number of computers audited.

    ''' <summary>
    ''' Same value as ADO's adExecuteNoRecords execute option.
    ''' </summary>
    Public Const adExecuteNoRecords As Short = &H80
    ''' <summary>
    ''' Starts at 0, which is DatabaseKind.MDB, so the Jet path is used until BackEndDatabase is
    ''' assigned.
    ''' </summary>
    Private mBackEndDatabase As Integer = 0 ' Rectified for Access Database Issue   
    Private mSQLServerName As String = String.Empty
    Private mSQLServerUserName As String = String.Empty
    ''' <summary>
    ''' 0 is AuthenticationMode.WindowsAuthentication, so integrated security is the default until
    ''' CurrentAuthMode is set.
    ''' </summary>
    Private mCurrentAuthMode As Integer = 0
    Private mSQLServerUserPassword As String = String.Empty


#Region "Access Database Enabling Properties"

    ' Back End for Schedule process.
    Public Property BackEndDatabase() As Integer
        Get
            ' Read by nearly every open, query and close helper below. Changing it between an open
            ' and the matching close sends the close to the other backend's helper, which does
            ' nothing with the object.
            BackEndDatabase = mBackEndDatabase
        End Get
        Set(ByVal value As Integer)
            mBackEndDatabase = value
        End Set
    End Property

    'SQL Server Name for schedule process.
    Public Property SQLServerName() As String
        Get
            ' Used as the Data Source by OpenDBConnectionEx and copied into ADConnectionManager by
            ' GetComputerListForScanProfile.
            SQLServerName = mSQLServerName
        End Get
        Set(ByVal value As String)
            mSQLServerName = value
        End Set
    End Property
    'SQL server Password  for schedule process.

    Public Property SQLServerUserPassword() As String
        Get
            ' Inserted into the connection string only when CurrentAuthMode selects SQL
            ' authentication; it is also copied into ADConnectionManager before scanner calls.
            SQLServerUserPassword = mSQLServerUserPassword
        End Get
        Set(ByVal value As String)
            mSQLServerUserPassword = value
        End Set
    End Property

    'SQL server user Name for schedule process.

    Public Property SQLServerUserName() As String
        Get
            SQLServerUserName = mSQLServerUserName
        End Get
        Set(ByVal value As String)
            mSQLServerUserName = value
        End Set
    End Property
    'Current Authentication Mode 0 - Windows , 1 - SQL Authentication.

    Public Property CurrentAuthMode() As Integer
        Get
            CurrentAuthMode = mCurrentAuthMode
        End Get
        Set(ByVal value As Integer)
            mCurrentAuthMode = value
        End Set
    End Property

#End Region


#Region "Common Functions for Database(Connection,Recordsets etc...)"


    'Checks the value returned by the database field.
    Public Function Nvl(ByVal AData As Object, ByVal varDefault As Object) As Object
        ' IsDBNull is true only for DBNull.Value, so Nothing is returned unchanged. For example,
        ' Nvl(DBNull.Value, "") gives "", which ExportAsCSV then writes as an empty quoted field.
        If IsDBNull(AData) Then
            Nvl = varDefault
        Else
            Nvl = AData
        End If

    End Function

    'This function opens the ADO Connection with Corresponding Database Sources.
    Public Function OpenConnection(ByRef objConnection As Object, ByVal strDatabaseName As String) As Boolean

        ' Errors from CreateObject or Open jump to Error_Handler, which is empty. The function
        ' then returns the False assigned next, even though a connection object may already exist.
        On Error GoTo Error_Handler

        OpenConnection = False

        ' Create require objects

        If objConnection Is Nothing Then
            ' A caller may pass an existing connection; a new late-bound one is created only when
            ' the reference is empty. Because the parameter is ByRef, the caller owns the object
            ' and must close it with CloseConnection.
            objConnection = CreateObject("ADODB.Connection")
        End If


        If Not (objConnection Is Nothing) Then
            ' Open connection with the database.
            With objConnection
                ' The Jet 4.0 provider is fixed here, so strDatabaseName must be an MDB file path;
                ' SQL Server connections go through OpenDBConnectionEx instead.
                .Provider = "Microsoft.Jet.OLEDB.4.0"
                .Open(strDatabaseName)
            End With

            OpenConnection = True

        End If

        Exit Function

Error_Handler:

    End Function
    'This Function Opens the Recordset for querying or Updating the recordset in the ADO. 
    Public Function OpenRecordSet(ByRef objRecordset As Object, ByVal strQuery As String, ByVal objConnection As Object, Optional ByVal CursorType As CursorType = CursorType.adOpenDynamic, Optional ByVal LockType As LockType = LockType.adLockPessimistic, Optional ByVal CurorLocation As CursorLocation = CursorLocation.adUseServer) As Boolean

        On Error GoTo Error_Handler

        ' Starts as True and only the error handler sets False, so a True result means that
        ' creating and opening the recordset raised no error.
        OpenRecordSet = True

        ' Create require objects

        If objRecordset Is Nothing Then
            objRecordset = CreateObject("ADODB.Recordset")
        End If


        If Not (objRecordset Is Nothing) Then
            ' Open connection with the database.
            With objRecordset
                ' Cursor, lock and location settings must be set before Open. The defaults
                ' (dynamic, pessimistic, server-side) allow updates, while read-only callers pass
                ' forward-only and read-only.
                .LockType = LockType '- Use this, if you intend to change from 1
                ' to some other value.
                .CursorType = CursorType
                .CursorLocation = CurorLocation
                ' Binds the recordset to an already open connection; a closed or empty connection
                ' makes Open fail, and the function then returns False.
                .ActiveConnection = objConnection

                'To Clear the recordset to hold default details.
                .Open(strQuery)
            End With

        End If

        Exit Function

Error_Handler:
        OpenRecordSet = False
    End Function
    'This function closes the ADO Connection.
    Public Sub CloseConnection(ByRef objConnection As Object)

        On Error GoTo Error_Handler

        If objConnection Is Nothing Then Exit Sub

        ' State 1 is ADO's adStateOpen, so only an open connection is closed. Resume Next in the
        ' handler means the reference is still cleared when Close fails.
        If objConnection.State = 1 Then ' adStateOpen
            objConnection.Close()
        End If

        ' Clearing the ByRef reference makes a repeat call return at once, which lets
        ' GetReportHostInputOption close the same connection again at its Error_Handler label.
        objConnection = Nothing
        Exit Sub

Error_Handler:
        Resume Next
    End Sub

    'This Function Closes the ADO recordset after finishing the records querying or Updating.
    Public Sub CloseRecordset(ByRef objRecordset As Object, Optional ByRef blnSetNothing As Boolean = True)

        On Error GoTo Error_Handler

        If objRecordset Is Nothing Then Exit Sub

        'To Find the state of the recordset,whether it is opened or closed.
        If objRecordset.State = 1 Then ' adStateOpen
            objRecordset.Close()
            If Err.Number Then objRecordset.CancelUpdate()
        End If

        ' Passing False keeps the reference after closing, so the same recordset object can be
        ' reopened by the caller.
        If blnSetNothing = True Then
            objRecordset = Nothing
        End If
        Exit Sub

Error_Handler:
        Resume Next
    End Sub

    ' MerrorLogs the Tabname Stored in the Reportsettings.MDB to the Display format for Listbox.
    Public Function GetDisplayTabNameFromInternalTabName(ByVal strTabName As String) As String
        '------------------------------------------------------------------------------------------
        ' PURPOSE:Used to create the Tab Name suitable for display
        ' Inputs: ByVal strTabName As String - actual form name
        ' Outputs:      None
        '------------------------------------------------------------------------------------------

        On Error GoTo Error_Handler

        'Declare variables
        Dim Group_Name As String
        Dim tabName As String
        Dim pos As Short
        ' The input is returned unchanged for blank names, names without a hyphen, unknown groups,
        ' and any error.
        GetDisplayTabNameFromInternalTabName = strTabName

        If Not ISEmpty(Trim(strTabName)) Then
            'Get the position of hyphen in tab name
            pos = InStr(strTabName, "-")

            'Separate the group name and tab name
            If pos Then
                ' The name splits at the first hyphen only. "SystemInfos-Hardware" gives group
                ' SystemInfos and tab Hardware, returned as "System Info-Hardware";
                ' "Registrys-Run" becomes "Registry-Run".
                Group_Name = Mid(strTabName, 1, pos - 1)
                tabName = Mid(strTabName, pos + 1)

                Select Case Group_Name
                    Case "SystemInfos"
                        GetDisplayTabNameFromInternalTabName = "System Info" & "-" & tabName
                    Case Is = "Registrys"
                        GetDisplayTabNameFromInternalTabName = "Registry" & "-" & tabName

                    Case Else
                        ' This part is not required.  This code is kept
                        ' for backwards compatibility only.
                        GetDisplayTabNameFromInternalTabName = strTabName
                End Select
            Else
                GetDisplayTabNameFromInternalTabName = strTabName
            End If
        End If

Error_Exit:
        Exit Function

Error_Handler:
        GetDisplayTabNameFromInternalTabName = strTabName
        Resume Error_Exit
    End Function


    'Based on the inputs Report need to be Exported....
    Public Function GetReportHostInputOption(ByVal strDatabaseName As String, ByVal strReportName As String, ByVal strTaskName As String, ByRef strProfileName As String, ByRef ProfileType As ProfileType2) As Short

        ' Every error resumes at Error_Handler. That label is also reached on the normal path, so
        ' the return value and the final cleanup are set in one place.
        On Error GoTo Error_Resume

        ' VARIABLES
        ' con               ADO Connection              Connection to database
        ' strQuery          String                      Query variable
        Dim con As Object
        Dim rs As Object

        Dim blnIsConnectionOpened, blnIsRecordsetOpened As Boolean

        Dim strTableName As String
        Dim strQueryCondition As String
        Dim iHostInputOption As Short

        blnIsConnectionOpened = False
        blnIsRecordsetOpened = False


        ' Outputs are reset first, so a missing row or a failure yields Nothing, spUnknownProfile
        ' and host input option 0.
        strProfileName = Nothing
        ProfileType = ProfileType2.spUnknownProfile

        Dim DBname As String
        DBname = String.Empty
        ' On SQL Server the table name is prefixed with INFO_DB; the Jet file holds the unprefixed
        ' table.
        If BackEndDatabase = DatabaseKind.SQL Then
            DBname = INFO_DB
        End If
        strTableName = "[" & DBname & "tblReportHostInputSettings" & "]"

        ' Quotes doubles apostrophes and wraps the value in single quotes, so "it's" becomes
        ' 'it''s'. The task filter is added only for a non-blank task name; otherwise the first
        ' row for the report name is used.
        strQueryCondition = " WHERE [Report Name] = " & Quotes(strReportName)
        If Not ISEmpty(strTaskName) Then
            strQueryCondition = strQueryCondition & " And [TaskName] = " & Quotes(strTaskName)
        End If

        'Setting the Host Input options to First option
        iHostInputOption = 0
        ' Open connection

        If BackEndDatabase = DatabaseKind.MDB Then  ' Access
            ' The Jet path creates the connection here and opens it with OpenConnection; on SQL
            ' Server, OpenDBConnectionEx creates its own connection object.
            con = CreateObject("ADODB.Connection")
            blnIsConnectionOpened = OpenConnection(con, strDatabaseName)
        Else
            'SQL Server
            blnIsConnectionOpened = OpenDBConnectionEx(con, strDatabaseName)
        End If


        If blnIsConnectionOpened = True Then
            If BackEndDatabase = DatabaseKind.MDB Then  ' Access
                rs = CreateObject("ADODB.Recordset")
                ' A forward-only, read-only recordset is enough because only the first row is
                ' read.
                blnIsRecordsetOpened = OpenRecordSet(rs, "SELECT [Host Input Option], [Profile Name], [Profile Type] FROM " & strTableName & strQueryCondition, con, CursorType.adOpenForwardOnly, LockType.adLockReadOnly, CursorLocation.adUseServer)
            Else
                'SQL Server
                blnIsRecordsetOpened = OpenRecordsetEx(con, rs, "SELECT [Host Input Option], [Profile Name], [Profile Type] FROM " & strTableName & strQueryCondition)
            End If

            If blnIsRecordsetOpened = True Then
                ' Only the first matching row is used. A DBNull in any of the three columns makes
                ' the conversion throw, which jumps to cleanup with the values assigned so far.
                If Not rs.EOF Then
                    iHostInputOption = CShort(rs("Host Input Option").Value)
                    strProfileName = CStr(rs("Profile Name").Value)
                    ' Option Strict Off lets the Integer be assigned to the enum parameter without
                    ' an explicit conversion.
                    ProfileType = CInt(rs("Profile Type").Value)
                End If

                'Close the ADO Recordset.
                If BackEndDatabase = DatabaseKind.MDB Then  ' Access
                    CloseRecordset(rs)
                Else
                    'SQL Server
                    CloseRecordsetEx(rs)
                End If

            End If

            'Close the ADO Connection.
            If BackEndDatabase = DatabaseKind.MDB Then  ' Access
                CloseConnection(con)
            Else
                'SQL Server
                CloseDBConnectionEx(con)
            End If
        End If

Error_Handler:

        ' Reached after normal completion and after errors. The close calls are repeated because
        ' an error may have skipped those above, and they return at once for references already
        ' cleared.
        GetReportHostInputOption = iHostInputOption

        'Close the ADO Recordset.
        If BackEndDatabase = DatabaseKind.MDB Then  ' Access
            CloseRecordset(rs)
        Else
            'SQL Server
            CloseRecordsetEx(rs)
        End If

        'Close the ADO Connection.
        If BackEndDatabase = DatabaseKind.MDB Then  ' Access
            CloseConnection(con)
        Else
            'SQL Server
            CloseDBConnectionEx(con)
        End If
        Exit Function

Error_Resume:
        Resume Error_Handler
    End Function
    'Handles the Single Quotes in the where clause of data.
    Public Function Quotes(ByVal Data As Object) As String
        '------------------------------------------------------------------------------------------
        'Purpose - To Handle Single Quotes in a String to execute as Criteria in WHERE clause of Sql statement.
        ' Inputs - Data To be Changed to Proper form.
        ' Output - Data that are corrected by adding quotes to that of Actual Data.
        '------------------------------------------------------------------------------------------
        Quotes = "'" & Replace(Data, "'", "''") & "'"
    End Function
    'Get the list of computers that matches the given scan profile.
    Public Function GetComputerListForScanProfile(ByVal strProfileName As String, ByVal strDomainName As String, ByRef varComputerList As Object, ByRef varEntriesRead As Object) As Boolean
        ' Writes the details about error occurred to
        ' the central log file.

        On Error GoTo Error_Resume

        ' The scanner object is created fresh for each call and released at Error_Handler.
        Dim objDomainMgr As New NTFSAuditorDomainScanner.ScanProfile

        GetComputerListForScanProfile = False

        With objDomainMgr
            ' The scanner reads its database settings from ADConnectionManager, so the module's
            ' backend, server, credentials and auth mode are copied there before Initialize.
            NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = BackEndDatabase
            NTFSAuditorCommon.ADConnectionManager.SQLServerName = SQLServerName
            NTFSAuditorCommon.ADConnectionManager.SQLServerUserName = SQLServerUserName
            NTFSAuditorCommon.ADConnectionManager.SQLServerUserPassword = SQLServerUserPassword
            NTFSAuditorCommon.ADConnectionManager.CurrentAuthMode = CurrentAuthMode

            ' Initialize gets the ProgramData folder (ApplicationPath with no file name yields the
            ' folder with a trailing backslash) and the export-folder log path. The list is
            ' fetched only if Initialize succeeds, and both ByRef outputs are filled by the
            ' scanner.
            If .Initialize(ApplicationPath(Nothing), ReportExportFolderPath("NTFSSecurityAuditorErrorLog.Log"), "") Then
                GetComputerListForScanProfile = .GetProfileComputerList(strProfileName, strDomainName, varComputerList, varEntriesRead)
            End If
        End With

Error_Handler:

        objDomainMgr = Nothing
        Exit Function

Error_Resume:
        ' Write the error information to log file.
        WriteToLogFile(ReportExportFolderPath("NTFSSecurityAuditorErrorLog.Log"), Err.Number, Err.Description, MODULE_NAME, "GetComputerListForScanProfile", Nothing)

        Resume Error_Handler
    End Function
    'Get the list of Domains that matches the given scan profile.
    Public Function GetDomainListForScanProfile(ByVal strProfileName As String, ByRef varDomainList As Object, ByRef varEntriesRead As Object, ByVal strReportName As String) As Boolean
        ' Writes the details about error occurred to
        ' the central log file.

        On Error GoTo Error_Resume

        Dim objDomainMgr As New NTFSAuditorDomainScanner.ScanProfile

        GetDomainListForScanProfile = False

        With objDomainMgr
            ' Initialized the same way as the computer-list call. If an error occurs, the report
            ' name is written to the host column of the log entry and the function returns False.
            If .Initialize(ApplicationPath(Nothing), ReportExportFolderPath("NTFSSecurityAuditorErrorLog.Log"), "") = True Then
                GetDomainListForScanProfile = .GetProfileDomainList(strProfileName, varDomainList, varEntriesRead)
            End If
        End With

Error_Handler:

        objDomainMgr = Nothing
        Exit Function

Error_Resume:
        ' Write the error information to log file.
        WriteToLogFile(ReportExportFolderPath("NTFSSecurityAuditorErrorLog.Log"), Err.Number, Err.Description, MODULE_NAME, "GetDomainListForScanProfile", strReportName)

        Resume Error_Handler
    End Function


    'Save the list of computers that matches the given scan profile
    'to the SQL table.
    Public Function SaveComputerListForScanProfile(ByVal strDatabaseName As String, ByVal strProfileName As String, ByVal ProfileType As ProfileType2, ByVal strDomainName As String, ByVal strTimeStampName As String) As Boolean
        ' Writes the details about error occurred to
        ' the central log file.

        On Error GoTo Error_Resume

        Dim i As Integer
        Dim varComputerList As Object
        Dim varEntriesRead As Object
        Dim con As Object
        Dim rs As Object
        Dim blnIsConnectionOpened, blnIsRecordsetOpened As Boolean

        ' Outputs and objects are cleared first, so the cleanup at Error_Handler can tell from
        ' Nothing whether anything was opened.
        varComputerList = Nothing '- Setting the Computer List to Blank.
        varEntriesRead = Nothing
        con = Nothing
        rs = Nothing
        SaveComputerListForScanProfile = False
        blnIsConnectionOpened = False '- Setting the Connection Open Status to flase.
        blnIsRecordsetOpened = False '-Setting the Recordset Open Status to flase.

        'Using the Profile Scan Name the Computers Lists are retrived from the Function. 
        If Not ISEmpty(Trim(strProfileName)) Then
            If GetComputerListForScanProfile(strProfileName, strDomainName, varComputerList, varEntriesRead) = True Then
                If Not IsNothing(varComputerList) Then

                    'The Computers List are Stored to the Temporary Tables 
                    ' Open connection

                    If BackEndDatabase = DatabaseKind.MDB Then  ' Access
                        con = CreateObject("ADODB.Connection")
                        blnIsConnectionOpened = OpenConnection(con, strDatabaseName)
                    Else
                        'SQL Server
                        blnIsConnectionOpened = OpenDBConnectionEx(con, strDatabaseName)
                    End If

                    If blnIsConnectionOpened = True Then
                        ' Open recordset


                        If BackEndDatabase = DatabaseKind.MDB Then  ' Access
                            rs = CreateObject("ADODB.Recordset")
                            ' WHERE 1=2 matches no rows, so the recordset opens empty but with the
                            ' table's columns, ready for AddNew. On SQL Server the table name is
                            ' prefixed with strTimeStampName; a prefix X gives
                            ' [XtblProfileComputerList].
                            blnIsRecordsetOpened = OpenRecordSet(rs, "SELECT * FROM tblProfileComputerList WHERE 1=2", con, CursorType.adOpenForwardOnly, LockType.adLockOptimistic, CursorLocation.adUseServer)
                        Else
                            'SQL Server
                            blnIsRecordsetOpened = OpenRecordsetEx(con, rs, "SELECT * FROM " & "[" & strTimeStampName & "tblProfileComputerList" & "]" & " WHERE 1=2")
                        End If

                        If blnIsRecordsetOpened = True Then
                            ' Save list of computers to table.
                            For i = 0 To UBound(varComputerList)
                                ' Adds one row per list entry from index 0 to UBound, each
                                ' carrying the profile name, type and domain. An error midway
                                ' leaves the rows already updated in place and returns False.
                                rs.AddNew()
                                rs("Profile Name") = strProfileName
                                rs("Profile Type") = ProfileType
                                rs("Domain Name") = strDomainName
                                rs("Host Name") = varComputerList(i)
                                rs.Update()
                            Next

                            ' True is set only after every entry has been written, and before the
                            ' close calls run.
                            SaveComputerListForScanProfile = True

                            If BackEndDatabase = DatabaseKind.MDB Then  ' Access
                                CloseRecordset(rs)
                            Else
                                'SQL Server
                                CloseRecordsetEx(rs)
                            End If
                        End If
                        'Close the ADO Connection.
                        If BackEndDatabase = DatabaseKind.MDB Then  ' Access
                            CloseConnection(con)
                        Else
                            'SQL Server
                            CloseDBConnectionEx(con)
                        End If
                    End If

                End If
            End If
        End If

' Both objects are closed here only when still set; the close helpers clear them, so those already
' closed above are skipped.
Error_Handler:
        'Close the ADO Recordset.
        If Not rs Is Nothing Then
            If BackEndDatabase = DatabaseKind.MDB Then  ' Access
                CloseRecordset(rs)
            Else
                'SQL Server
                CloseRecordsetEx(rs)
            End If
        End If

        'Close the ADO Connection.
        If Not con Is Nothing Then
            If BackEndDatabase = DatabaseKind.MDB Then  ' Access
                CloseConnection(con)
            Else
                'SQL Server
                CloseDBConnectionEx(con)
            End If

        End If

        Exit Function

Error_Resume:
        ' Write the error information to log file.
        WriteToLogFile(ReportExportFolderPath("NTFSSecurityAuditorErrorLog.Log"), Err.Number, Err.Description, MODULE_NAME, "SaveComputerListForScanProfile", Nothing)

        Resume Error_Handler
    End Function

    'Handles the Error Logging Process.
    Public Function ApplicationPath(ByRef strFileName As String) As String
        '------------------------------------------------------------------------------------------
        ' Puropse - To add LogFile Name to the Application Path.
        ' Inputs        Ptr File Name that Needs to be added to IT.
        ' Output        Application Path with the Corresponding File Name added to it.
        '------------------------------------------------------------------------------------------

        ApplicationPath = NTFSAuditorCommon.mGlob.RetrieveDataFromInstallState("ProgramData") & IIf(Not Right(NTFSAuditorCommon.mGlob.RetrieveDataFromInstallState("ProgramData"), 1) = "\", "\", "") & strFileName

    End Function
    ''' <summary>
    ''' Sets the folder that ReportExportFolderPath, and therefore every log call that uses it,
    ''' writes under.
    ''' </summary>
    Public Property ReportExportPath() As String
        Get
            ReportExportPath = STR_REPORT_EXPORT_PATH
        End Get
        Set(ByVal Value As String)
            STR_REPORT_EXPORT_PATH = Value
        End Set
    End Property

    ''' <summary>
    ''' A backslash is appended only when the stored path lacks one, so "D:\Out" or "D:\Out\" with
    ''' "a.log" both give "D:\Out\a.log". If ReportExportPath was never set, the folder part is
    ''' empty and the result is "\a.log".
    ''' </summary>
    Public Function ReportExportFolderPath(ByRef strFileName As String) As String
        '------------------------------------------------------------------------------------------
        ' Puropse - To add LogFile Name to the Application Path.
        ' Inputs        Ptr File Name that Needs to be added to IT.
        ' Output        Application Path with the Corresponding File Name added to it.
        '------------------------------------------------------------------------------------------

        ReportExportFolderPath = STR_REPORT_EXPORT_PATH & IIf(Not Right(STR_REPORT_EXPORT_PATH, 1) = "\", "\", "") & strFileName

    End Function

    Public Function CreateFolder(ByVal strFolderPathName As String) As Boolean
        '------------------------------------------------------------------------------------------
        'Purpose        To Create the Folder in the passed path.
        'Inputs         strFolderPathName     - Path name provided by the user.
        'outputs        True or False.
        '------------------------------------------------------------------------------------------
        On Error GoTo Error_Handler
        ' Any error raised by MkDir is logged to the current-path error log, and the function
        ' returns False.
        MkDir(strFolderPathName)
        CreateFolder = True
Error_Exit:
        Exit Function
Error_Handler:
        WriteToLogFile(NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), Err.Number, Err.Description, MODULE_NAME, "CreateFolder", Nothing)
        CreateFolder = False
        Resume Error_Exit
    End Function
    'Check whether the given file is exist, 
    Public Function DeleteFile(ByVal strPathName As String) As Boolean
        ' Returns True when the file was deleted or, for a plain path, when it did not exist. It
        ' returns False only when an error is raised.
        On Error GoTo Error_Resume
        Dim blnIsWildCard As Boolean
        DeleteFile = True
        ' A path containing * goes straight to Kill, which expands wildcards. Kill raises an error
        ' when nothing matches, so a wildcard with no matches returns False.
        If InStr(strPathName, "*") > 0 Then
            blnIsWildCard = True
        Else
            blnIsWildCard = False
        End If
        If blnIsWildCard = False Then
            ' For a plain path, Dir is asked with the read-only, hidden, system and archive
            ' attributes so that such files are found too; Kill runs only when Dir returns a name.
            If Len(Dir(strPathName, FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System Or FileAttribute.Archive)) Then
                Kill(strPathName)
            End If
        Else
            Kill(strPathName)
        End If

Error_Handler:
        Exit Function

Error_Resume:
        DeleteFile = False
        Resume Error_Handler
    End Function

    'Check whether a given name is resource or Domain
    Public Function IsDomainResourceName(ByVal strResourceName As String) As Boolean
        'LSITING LOWER FIRST
        Select Case strResourceName
            'Status Summary
            Case "Domains", "EnvironmentInfos"
                ' Exact, case-sensitive match against two names only; any other value, including
                ' differently cased ones, returns False.
                IsDomainResourceName = True
            Case Else
                IsDomainResourceName = False
        End Select

    End Function
    'Write the Errr log in the file
    Public Sub WriteToLogFile(ByVal strLogFilePathName As String, ByVal lngErrorNumber As Integer, ByVal strErrorMessage As String, ByVal strModuleName As String, ByVal strFunctionName As String, ByVal strHostName As String)
        '------------------------------------------------------------------------------------------
        'PURPOSE            To write the Error log in the text file
        ' Inputs            strLogFilePathName         -   Log file name with path
        '                   lngErrorNumber             -   Err.Number property
        '                   strErrorMessage            -   Err.Description property
        '                   strModuleName              -   Module to be used
        '                   strFunctionName            -   Function name to be used
        '                   strHostName                -   Current Host Name
        ' Output        None
        '------------------------------------------------------------------------------------------
        Dim iFileNum As Short

        On Error GoTo Error_Resume
        ' A blank path skips logging entirely. InitializeLogFile runs first so that a new file
        ' gets its banner before the first entry.
        If Not ISEmpty(strLogFilePathName) Then
            InitializeLogFile(strLogFilePathName)

            ' FreeFile picks an unused file number. The handler closes it whenever it is non-zero,
            ' so the file is released even if a Print fails.
            iFileNum = FreeFile()
            FileOpen(iFileNum, strLogFilePathName, OpenMode.Append)

            Dim lngLen As Short

            lngLen = REPORT_FIELD_LEN - Len(strModuleName & "-" & strFunctionName)

            ' Writes the timestamp as MM-dd-yyyy, then a space and HH:mm:ss, on the same line. The
            ' "0#" format pads to two digits, so month 5 prints 05 and hour 9 prints 09.
            Print(iFileNum, New Object() {Format(Month(Now), "0#") & "-" & Format(VB.Day(Now), "0#") & "-" & Format(Year(Now), "####")})
            Print(iFileNum, New Object() {" " & Format(Hour(Now), "0#") & ":" & Format(Minute(Now), "0#") & ":" & Format(Second(Now), "0#")})
            'Writes the Error Description in the Row.
            PrintLine(iFileNum, New Object() {Space(3) & strModuleName & "-" & strFunctionName & vbTab & strHostName & vbTab & lngErrorNumber & vbTab & strErrorMessage})
        End If

Error_Handler:
        ' Any error while writing lands here through Error_Resume, so logging never raises an
        ' error to its caller.
        If iFileNum Then
            FileClose(iFileNum)
        End If
        Exit Sub

Error_Resume:
        Resume Error_Handler
    End Sub

    Public Sub InitializeLogFile(ByRef strLogFilePathName As String)
        '----------------------------------------------------------------
        On Error Resume Next

        Dim iFileNum As Short
        Dim blnIsFileNew As Boolean

        iFileNum = FreeFile()

        ' Absence is tested before opening because Append mode creates the file. An empty Dir
        ' result marks the file as new.
        blnIsFileNew = (Len(Dir(strLogFilePathName, FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System))) = 0

        FileOpen(iFileNum, strLogFilePathName, OpenMode.Append)

        If blnIsFileNew = True Then
            PrintLine(iFileNum, New Object() {Space(24) & "NTFS Security Auditor v2.0" & Space(1)})
            PrintLine(iFileNum, New Object() {"-----------------------------------------------------------------------------------------------------------"})
            PrintLine(iFileNum, New Object() {CopyRight})
            PrintLine(iFileNum, New Object() {"-----------------------------------------------------------------------------------------------------------"})
            PrintLine(iFileNum, New Object() {"Current Server   : " & Environ("COMPUTERNAME")})
            PrintLine(iFileNum, New Object() {"Operating System : " & My.Computer.Info.OSFullName})
            PrintLine(iFileNum, New Object() {"-----------------------------------------------------------------------------------------------------------"})
            PrintLine(iFileNum, New Object() {})
        End If

        ' With On Error Resume Next any failure above is skipped and the file number is still
        ' closed.
        FileClose(iFileNum)

    End Sub
    'Check whether given string is Empty
    Public Function ISEmpty(ByVal strName As String) As Boolean
        ' Trim maps Nothing to an empty string, so Nothing, "" and all-space strings all count as
        ' empty.
        If Trim(strName) = "" Then
            ISEmpty = True
        Else
            ISEmpty = False
        End If
    End Function

    Public Function CreateObjectForARKManager(ByVal strClassName As String) As Object

        'Create Object for classes.

        Try
            ' Exact, case-sensitive class names. Any other name returns Nothing, as does a
            ' constructor failure, which is also logged.
            Select Case (strClassName)
                Case "DataHandler"
                    CreateObjectForARKManager = New NTFSAuditorManager.DataHandler
                Case "Domain"
                    CreateObjectForARKManager = New NTFSAuditorManager.Domain
                Case "Enumerator"
                    CreateObjectForARKManager = New NTFSAuditorManager.Enumerator
                Case "Reports"
                    CreateObjectForARKManager = New NTFSAuditorManager.Reports
                Case RES_DB
                    CreateObjectForARKManager = New NTFSAuditorManager.Resource
                Case Else
                    CreateObjectForARKManager = Nothing
            End Select
        Catch ex As Exception
            WriteToLogFile(NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), Err.Number, Err.Description, "Main", "CreateObjectForManager", "")
            CreateObjectForARKManager = Nothing
        End Try
    End Function

    Public Function ExportAsCSVBuiltinReport(ByVal ExportPath As String, ByVal ExportFilename As String, ByVal ExportFormat As String, ByVal Dgrid As DataGridView, ByVal ABlnFullVersion As Boolean) As Boolean
        'CSV Files 
        On Error Resume Next
        Dim TMPSTR As String = String.Empty
        Dim iFileNum As Short
        Dim j As Integer
        Dim strTmpString As String
        Dim strTemporaryString As String = ""
        ExportAsCSVBuiltinReport = False
        ' The target is ExportPath\ExportFilename.ExportFormat opened for Append. Exporting twice
        ' to the same name adds a second header and rows to the end of the file rather than
        ' replacing it.
        Dim exportFilePath As String = ExportPath & "\" & ExportFilename & "." & ExportFormat

        iFileNum = FreeFile()
        Err.Clear()
        FileOpen(iFileNum, exportFilePath, OpenMode.Append)

        ' Under On Error Resume Next only the open failure is checked, and it returns False. Later
        ' errors are skipped statement by statement, and the function still returns True.
        If Err.Number Then
            Exit Function
        End If
        Dim columnName As DataGridViewColumn
        ' A grid with exactly one row writes nothing; the file is still opened, closed and True
        ' returned.
        If (Dgrid.Rows.Count = 1) Then

        Else
            Dim intRowCount As Integer = Dgrid.Rows.Count

            For Each columnName In Dgrid.Columns
                ' Header cells are each wrapped by DoubleQuotes and joined with commas, and the
                ' trailing comma is then removed. Columns Name and Size give "Name","Size".
                TMPSTR = TMPSTR + DoubleQuotes(columnName.HeaderText) & ","
            Next
            If TMPSTR.EndsWith(",") Then
                TMPSTR = TMPSTR.Remove(TMPSTR.Length - 1, 1)
            End If
            'Print Header to the xls
            Print(iFileNum, New Object() {TMPSTR & vbCrLf})
            Dim col As Short
            'Print Contents to xls
            For j = 0 To intRowCount - 1
                For col = 0 To Dgrid.Columns.Count - 1
                    ' Inside a cell, CRLF becomes a space and commas become semicolons before
                    ' quoting, so a,b is written as "a;b",. Every field, including the last, is
                    ' followed by a comma, and PrintLine ends the row.
                    strTmpString = Replace(CStr(Dgrid.Rows(j).Cells(col).Value), vbCrLf, " ")
                    strTmpString = Replace(strTmpString, ",", ";")
                    Print(iFileNum, DoubleQuotes(strTmpString) & ",")
                Next
                PrintLine(iFileNum, "")
            Next j

        End If
        FileClose(iFileNum)
        ExportAsCSVBuiltinReport = True
    End Function

    Public Function ExportAsCSV(ByVal ExportPath As String, ByVal ExportFilename As String, ByVal ExportFormat As String, ByVal Dgrid As System.Data.DataTable, ByVal ABlnFullVersion As Boolean) As Boolean
        'CSV Files 
        On Error Resume Next
        Dim TMPSTR As String = String.Empty
        Dim iFileNum As Short
        Dim j As Integer
        Dim strTmpString As String = String.Empty
        Dim strTemporaryString As String = ""
        ExportAsCSV = False
        Dim exportFilePath As String = ExportPath & "\" & ExportFilename & "." & ExportFormat

        iFileNum = FreeFile()
        Err.Clear()
        FileOpen(iFileNum, exportFilePath, OpenMode.Append)

        If Err.Number Then
            Exit Function
        End If
        Dim columnName As DataColumn
        ' Same layout as ExportAsCSVBuiltinReport, but output is skipped only when the table has
        ' no columns. A table with columns and no rows writes just the header.
        If (Dgrid.Columns.Count = 0) Then

        Else
            Dim intRowCount As Integer = Dgrid.Rows.Count

            For Each columnName In Dgrid.Columns
                TMPSTR = TMPSTR + DoubleQuotes(columnName.ColumnName) & ","
            Next
            If TMPSTR.EndsWith(",") Then
                TMPSTR = TMPSTR.Remove(TMPSTR.Length - 1, 1)
            End If

            'Print Header to the xls
            Print(iFileNum, New Object() {TMPSTR & vbCrLf})

            Dim col As Short
            'Print Contents to xls
            For j = 0 To intRowCount - 1
                For col = 0 To Dgrid.Columns.Count - 1
                    ' Nvl turns DBNull into an empty field before the same CRLF and comma
                    ' replacements are applied.
                    strTmpString = Replace(CStr(Nvl(Dgrid.Rows(j)(col), "")), vbCrLf, " ")
                    strTmpString = Replace(strTmpString, ",", ";")
                    Print(iFileNum, DoubleQuotes(strTmpString) & ",")
                Next
                PrintLine(iFileNum, "")
            Next j

        End If
        FileClose(iFileNum)
        ExportAsCSV = True
    End Function
    ''' <summary>
    ''' CSV quoting: inner double quotes are doubled and the whole value is wrapped, so say "hi"
    ''' becomes "say ""hi""". An empty value becomes two quote characters.
    ''' </summary>
    Public Function DoubleQuotes(ByVal Data As Object) As String
        '------------------------------------------------------------------------------------------
        ' Purpose: To Handle Double Quotes in a String for a CSV field. 
        ' Inputs:  Data To be Changed to Proper form.
        ' Output: Data that are corrected by adding quotes to that of Actual Data.
        '------------------------------------------------------------------------------------------
        DoubleQuotes = """" & Replace(Data, """", """""") & """"
    End Function
    Public Sub GetRootCategory_For_StandardReports(ByVal ReportName As String, ByRef Rootname As String)
        ' Because And evaluates both operands, a Nothing ReportName still reaches Contains and
        ' throws. The catch logs it and leaves Rootname as the caller passed it.
        Try

            ' Split with a limit of 2 divides at the first hyphen and keeps the rest.
            ' "Domains-Trust" gives Trust, "A-B-C" gives B-C, and an empty name or one without a
            ' hyphen is returned unchanged.
            If ReportName <> "" And ReportName.Contains("-") Then
                Dim DisplaytabName = Split(ReportName, "-", 2)
                Rootname = DisplaytabName(1)
            Else
                Rootname = ReportName
            End If

        Catch ex As Exception
            WriteToLogFile(NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), Err.Number, Err.Description, "Main", "GetRootCategory_For_StandardReports", "")

        End Try

    End Sub

    Public Sub GetCategoryForReports(ByVal ReportName As String, ByRef Category As String)
        Try

            ' Exact, case-sensitive report titles map to three categories; several separate lists
            ' all map to Builtin-reports.
            Select Case ReportName
                Case "List of permissions for specific users and groups on folders", "List of permissions for folders", "List of permissions for specific users and groups on files", "List of all permissions for folders (Inherited & Explicit)", "List of effective permissions for users and groups on folders", "List of effective permissions for users and groups on files"
                    'Add the report name to this group if new reports are added to the Builtin Report Group.
                    Category = "Builtin-reports"
                Case "List of trusted and trusting domains", "List of machines with their OS and service pack", "List of Windows Servers", "List of Domain Controllers", "List of Application Servers (IIS, Exchange Server, SQL Server etc.)", "List of machines that run TCPIP services (FTP, telnet etc.)", "List of machines that have auditing enabled (or disabled)"
                    'Add the report name to this group if new reports are added to the Builtin Report Group.
                    Category = "Builtin-reports"
                Case "List of Shares", "List of Shares with permissions", "List of printers", "List of machines with their logical drives and their size", "List of scheduled tasks", "List of applications installed in a machine"
                    'Add the report name to this group if new reports are added to the Builtin Report Group.
                    Category = "Builtin-reports"
                Case "List of Users and Groups", "List of User accounts", "List of Local and Global groups", "List of disabled user accounts", "List of locked-out user accounts", "Password settings of all user accounts (Password never expires etc.)", "Members of Local Administrators group", "Log on rights assigned for all accounts (Log on locally etc.)", "List of currently logged on users", "Privileges assigned for all accounts"
                    'Add the report name to this group if new reports are added to the Builtin Report Group.
                    Category = "Builtin-reports"
                Case "Domains-Trust", "Current Status-Summary", "Display Configuration-Monitor Info", "Display Configuration-Video Adapter Info", "Domains-Applications", "Domains-Shares", "Domains-Summary", "Environment Info-Summary", "Hardware Info-BIOS Info", "Hardware Info-Disk Drives", "Hardware Info-Physical Memory", "Hardware Info-Processors", "Hardware Info-Summary", "Internet Explorer Configuration-Summary", "Network Configuration-IP Configuration", "Network Configuration-Login Profiles", "Network Configuration-Network Adapters", "Network Configuration-Network Protocols", "Operating System & Hot Fixes-Hot Fixes", "Operating System & Hot Fixes-Operating System Configuration", "Printer Info-Printers"
                    'Add the report name to this group if new reports are added to the Domain Reports Group.
                    Category = "Domain reports"
                Case "Events-Application", "Events-Security", "Events-System", "Policies-Account Lockout", "Policies-Audit", "Policies-IP Security", "Policies-Password", "Policies-Security Options", "Policies-User Rights Assignment", "Services-Control", "Services-Dependency", "Services-General", "Shares and Resources-Current Sessions", "Shares and Resources-Data Sources", "Shares and Resources-Disks", "Shares and Resources-Open Files", "Shares and Resources-Others", "Shares and Resources-Printers", "Shares and Resources-Replication", "Shares and Resources-Scheduled Tasks", "Shares and Resources-Shares", "Users and Groups-General", "Users and Groups-Group-Members", "Users and Groups-Logon", "Users and Groups-Privileges", "Users and Groups-Status", "Users and Groups-User-Groups"
                    'Add the report name to this group if new reports are added to the Sever Reports Group.
                    Category = "Server reports"
            End Select
            ' Category is ByRef and is untouched by an unmatched name. Unknown is therefore set
            ' only when the caller passed it in empty, and a non-empty starting value survives
            ' unmatched names.
            If Category = "" Then Category = "Unknown"


        Catch ex As Exception
        End Try

    End Sub
    Public Sub InsertExportedDetails()
        Try
            Dim DBconnection, Archivelist As Object
            Dim sql, archivedetails As String
            archivedetails = String.Empty
            DBconnection = CreateObject("ADODB.Connection")
            Archivelist = CreateObject("ADODB.Recordset")


            ' Opens the settings database under the ProgramData folder through Jet. tblArchiveList
            ' is opened with an updatable forward-only recordset; EOF and BOF both true means the
            ' table has no rows.
            Dim connection As Boolean = OpenConnection(DBconnection, ApplicationPath(DB_NAME_SETTINGS_DATABASE))
            If connection Then
                sql = "Select * from [tblArchiveList]"
                Dim rs As Boolean = OpenRecordSet(Archivelist, sql, DBconnection, CursorType.adOpenForwardOnly, LockType.adLockOptimistic, CursorLocation.adUseServer)
                If rs Then
                    If Archivelist.EOF And Archivelist.bof Then

                    Else

                    End If
                End If
                ' The recordset is closed before its connection; both helpers tolerate objects
                ' that never opened.
                CloseRecordset(Archivelist)
                CloseConnection(DBconnection)
            End If
        Catch ex As Exception


        End Try
    End Sub
    Public Function ShowReportViewer_Email(ByVal strReportTitle As String, ByVal StrQuery As String, ByVal strDBFullPath As String, ByVal strTimeStampFolderPath As String, ByVal strExportFormat As String, ByVal strDomainORServerName As String, ByVal strPrintOption As String, ByVal strPrinterName As String, ByVal ToAddress As String, ByVal senderaddress As String, ByVal smtpServerName As String, ByVal Subject As String, ByVal body As String, ByVal IsZipNeed As Boolean, Optional ByVal reportname As String = "") As Boolean

        Dim oAdapter As OleDbDataAdapter = Nothing
        Dim oDataSet As DataSet = Nothing
        Dim ConnStatus As Boolean = False
        Dim ShowStatus As Boolean = False
        Dim oDataAdapter As SqlClient.SqlDataAdapter = Nothing
        Dim Strconn As OleDbConnection = Nothing
        Dim sqlConnection As SqlClient.SqlConnection = Nothing
        Dim mailer As Pelvera.DirectoryServices.Mailer
        Dim mailstatus As Boolean = False
        ' The result is overwritten by the Finally with ShowStatus, so it is True only after the
        ' mail call returned without an exception.
        ShowReportViewer_Email = Nothing
        Try
            ' A blank query exits at once. The Finally still runs, returning False and calling the
            ' close helper for the current backend with a connection that was never opened.
            If (ISEmpty(StrQuery)) Then Exit Function
            ' Outside the full version the Mailer receives True for its status flag, along with
            ' EVAL_RECORD_COUNT; the full version passes False.
            If GB_FullVersion Then
                mailstatus = False
            Else
                mailstatus = True
            End If
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            ' Colons, slashes and equals signs become hyphens, so "Perms: A/B=1" turns into
            ' "Perms- A-B-1". The cleaned title goes to the Mailer and into the Report Name
            ' header.
            strReportTitle = strReportTitle.Replace(":", "-")
            strReportTitle = strReportTitle.Replace("/", "-")
            strReportTitle = strReportTitle.Replace("=", "-")

            ' Jet uses an OleDbConnection to strDBFullPath, while SQL Server uses
            ' ReportExportForm.OpenSQLConnection with the same argument. If the connection fails,
            ' no mail is sent and False is returned.
            If BackEndDatabase = DatabaseKind.MDB Then  ' Access
                ConnStatus = OpenOLEDBConnection(Strconn, strDBFullPath)
            Else
                'SQL Server
                ConnStatus = ReportExportForm.OpenSQLConnection(sqlConnection, strDBFullPath)
            End If

            If (ConnStatus) Then
                If BackEndDatabase = DatabaseKind.MDB Then  ' Access
                    oAdapter = New OleDbDataAdapter(StrQuery, Strconn)
                    oDataSet = New DataSet
                    ' The whole result set is loaded into a DataSet table named ResultTable, and
                    ' that table is what SendMailInScheduleMode receives.
                    oAdapter.Fill(oDataSet, "ResultTable")
                Else
                    'SQL Server
                    oDataAdapter = New SqlClient.SqlDataAdapter(StrQuery, sqlConnection)
                    oDataSet = New DataSet
                    oDataAdapter.Fill(oDataSet, "ResultTable")

                End If
                ' A new Mailer is built for each call. It receives the product name, version,
                ' cleaned title, timestamp folder path, error log path, evaluation flag and record
                ' count, SMTP server and sender address.
                mailer = New Pelvera.DirectoryServices.Mailer("NTFS Security Auditor", _
                                                       NTFS_AUDITOR, _
                                                       VersionNumber, _
                                                       strReportTitle, _
                                                       strTimeStampFolderPath, _
                                                       ReportExportFolderPath("NTFSSecurityAuditorErrorLog.Log"), _
                                                       mailstatus, _
                                                       EVAL_RECORD_COUNT, smtpServerName, senderaddress)

                mailer.AddReportHeader("Report Name", strReportTitle)
                mailer.SendMailInScheduleMode(oDataSet.Tables("ResultTable"), ToAddress, Subject, body, strExportFormat, IsZipNeed)
                ShowStatus = True

            End If


        Catch ex As Exception
            WriteToLogFile(ReportExportFolderPath("NTFSSecurityAuditorErrorLog.Log"), Err.Number, Err.Description, "Main", "ShowReportViewer_Email", "")
            ShowStatus = False
        Finally
            ' Closes whichever connection type matches the backend, even when nothing was opened
            ' because the query was blank or the open failed.
            If BackEndDatabase = DatabaseKind.MDB Then  ' Access
                CloseOLEDBConnection(Strconn)
            Else
                'SQL Server
                ReportExportForm.CloseSQLConnection(sqlConnection, False)
            End If
            ShowReportViewer_Email = ShowStatus
            mailer = Nothing
        End Try
    End Function
    Public Function ShowReportViewerPermissionEmail(ByVal strReportTitle As String, ByVal dtResultTable As DataTable, ByVal strTimeStampFolderPath As String, ByVal strExportFormat As String, ByVal strDomainORServerName As String, ByVal strPrintOption As String, ByVal strPrinterName As String, ByVal ToAddress As String, ByVal senderaddress As String, ByVal smtpServerName As String, ByVal Subject As String, ByVal body As String, ByVal IsZipNeed As Boolean, Optional ByVal reportname As String = "") As Boolean
        Dim ShowStatus As Boolean = False
        Dim mailstatus As Boolean = False
        Dim mailer As Pelvera.DirectoryServices.Mailer
        ShowReportViewerPermissionEmail = Nothing
        ' Same mailing sequence as ShowReportViewer_Email, but the rows come from a dtResultTable
        ' built by the caller, so no database is opened here.
        Try
            If GB_FullVersion Then
                mailstatus = False
            Else
                mailstatus = True
            End If
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            strReportTitle = strReportTitle.Replace(":", "-")
            strReportTitle = strReportTitle.Replace("/", "-")
            strReportTitle = strReportTitle.Replace("=", "-")
            mailer = New Pelvera.DirectoryServices.Mailer("NTFS Security Auditor", _
                                                  NTFS_AUDITOR, _
                                                  VersionNumber, _
                                                  strReportTitle, _
                                                  strTimeStampFolderPath, _
                                                  ReportExportFolderPath("NTFSSecurityAuditorErrorLog.Log"), _
                                                  mailstatus, _
                                                  EVAL_RECORD_COUNT, smtpServerName, senderaddress)

            mailer.AddReportHeader("Report Name", strReportTitle)
            ' True is recorded only if sending returned without an exception; any error is logged
            ' and the result is False.
            mailer.SendMailInScheduleMode(dtResultTable, ToAddress, Subject, body, strExportFormat, IsZipNeed)
            ShowStatus = True

        Catch ex As Exception
            WriteToLogFile(ReportExportFolderPath("NTFSSecurityAuditorErrorLog.Log"), Err.Number, Err.Description, "Main", "ShowReportViewerPermissionEmail", "")
            ShowStatus = False
        Finally
            ShowReportViewerPermissionEmail = ShowStatus
            mailer = Nothing
        End Try
    End Function
    Public Sub SendPowerMail(ByVal Reportexportpath As String, ByVal ToAddress As String, ByVal senderaddress As String, ByVal smtpServerName As String, ByVal Subject As String, ByVal body As String, ByVal AttachmentFormat As String, ByVal IsZipNeed As Boolean, ByVal DomainOrServerName As String, ByVal Reportname As String, ByVal SQLQUERY As String, ByVal DBName As String, ByVal istablexport As Boolean, ByVal displayheader As String, Optional ByVal IsPermissionReport As Boolean = False, Optional ByVal dtResulttable As DataTable = Nothing)
        Dim ToAddresses(-1) As String
        Dim ad As ActiveDirectory
        Dim mailstatus As Boolean = False
        Dim _displayformat As String = ""
        Dim senderDisplayName As String = String.Empty
        Try
            ad = New ActiveDirectory("NTFS Security Auditor", String.Empty, ReportExportFolderPath("NTFSSecurityAuditorErrorLog.Log"))

            ' Nothing is sent or logged unless the SMTP server, the sender and the recipient are
            ' all non-empty.
            If Not String.IsNullOrEmpty(smtpServerName) AndAlso Not String.IsNullOrEmpty(senderaddress) And Not String.IsNullOrEmpty(ToAddress) Then

                Dim strReportExportPath As String = String.Empty
                Dim strDomainName As String = String.Empty

                strReportExportPath = Reportexportpath


                If Not String.IsNullOrEmpty(DomainOrServerName) Then
                    strDomainName = DomainOrServerName
                Else
                    strDomainName = DomainOrServerName
                End If


                ' Characters not allowed in file names are replaced with underscores, so "A/B:C?"
                ' becomes "A_B_C_". The sequence <> is replaced only as a pair, so a lone < or >
                ' stays.
                If Reportname.Contains("/") Or Reportname.Contains("\") Or Reportname.Contains("|") Or Reportname.Contains("<>") Or Reportname.Contains("*") Or Reportname.Contains("?") Or Reportname.Contains(":") Or Reportname.Contains("""") Then
                    Reportname = Reportname.Replace("/", "_")
                    Reportname = Reportname.Replace("\", "_")
                    Reportname = Reportname.Replace("|", "_")
                    Reportname = Reportname.Replace("<>", "_")
                    Reportname = Reportname.Replace("*", "_")
                    Reportname = Reportname.Replace("?", "_")
                    Reportname = Reportname.Replace(":", "_")
                    Reportname = Reportname.Replace("""", "_")
                End If

                ' Table exports go to ShowReportViewerEX_Email with displayheader as the column
                ' titles. Other reports run SQLQUERY through ShowReportViewer_Email, unless
                ' IsPermissionReport is set, in which case dtResulttable is mailed directly.
                If istablexport = True Then
                    ShowReportViewerEX_Email(Reportname, SQLQUERY, DBName, strReportExportPath, AttachmentFormat, ToAddress, senderaddress, smtpServerName, Subject, body, IsZipNeed, displayheader, "", strDomainName)
                Else
                    If IsPermissionReport = False Then
                        ShowReportViewer_Email(Reportname, SQLQUERY, DBName, strReportExportPath, AttachmentFormat, strDomainName, "", "", ToAddress, senderaddress, smtpServerName, Subject, body, IsZipNeed, "")

                    Else
                        ShowReportViewerPermissionEmail(Reportname, dtResulttable, strReportExportPath, AttachmentFormat, strDomainName, "", "", ToAddress, senderaddress, smtpServerName, Subject, body, IsZipNeed, "")

                    End If
                End If

            End If

        Catch ex As Exception
            WriteToLogFile(ReportExportFolderPath("NTFSSecurityAuditorErrorLog.Log"), Err.Number, Err.Description, "Mglob", "SendPowerMail", "")
        Finally
            ad = Nothing
        End Try
    End Sub
    Public Function SendEmail(ByVal sender As String, ByVal recipients As String, ByVal subject As String, ByVal body As String, ByVal attachmentFormat As String, ByVal smtpServerName As String, ByVal attachmentPath As String, ByVal IsZipNeeded As Boolean, ByVal ZipfilePathName As String, Optional ByRef ReportStatus As String = "", Optional ByVal SenderDisplayName As String = "") As Boolean
        Dim EmailStatus As String = ""
        Dim Mailstatus As Boolean = False
        Dim Failures As String = ""
        Dim delim As Char = ";"
        Dim ErrorMessage As String = ""
        Try
            Dim compressedFile As Boolean = False
            ' A Nothing server name is normalized to empty, so the check below routes the call to
            ' the error branch instead of throwing.
            If String.IsNullOrEmpty(smtpServerName) Then smtpServerName = String.Empty

            EmailStatus = smtpServerName
            If Not String.IsNullOrEmpty(EmailStatus) Then
                Dim _MailMessage As New MailMessage()


                If Not String.IsNullOrEmpty(SenderDisplayName) Then
                    _MailMessage.From = New MailAddress(sender, SenderDisplayName)
                Else
                    ' Without a display name, the sender address is reused as its own display
                    ' name.
                    _MailMessage.From = New MailAddress(sender, sender)
                End If

                ' Recipients are separated by semicolons and empty pieces, for example from a
                ' trailing semicolon, are skipped; any spaces around addresses are kept as given.
                Dim RecipientfromArray = recipients.Split(delim)
                For Each recep In RecipientfromArray
                    If Not String.IsNullOrEmpty(recep) Then
                        _MailMessage.To.Add(recep)
                    End If
                Next
                _MailMessage.Subject = subject
                _MailMessage.Body = body

                Dim att As Attachment
                ' Zipping is attempted only when requested. If ZipFilesAndFolders returns False,
                ' the original attachmentPath is attached instead of the zip.
                If IsZipNeeded Then
                    compressedFile = ZipFilesAndFolders(attachmentPath, ZipfilePathName)
                End If
                If compressedFile Then
                    att = New Attachment(ZipfilePathName)
                Else
                    att = New Attachment(attachmentPath)
                End If
                _MailMessage.Attachments.Add(att)

                Try
                    ' SmtpClient is given only a host name; no port or credentials are set here.
                    Dim _smpt As New SmtpClient(EmailStatus)
                    _smpt.Send(_MailMessage)
                    Mailstatus = True
                    _MailMessage.Attachments.Clear()
                    _smpt = Nothing
                    att.Dispose()
                Catch smtpFailure As SmtpFailedRecipientsException
                    Mailstatus = False
                    WriteToLogFile(ReportExportFolderPath("NTFSSecurityAuditorErrorLog.Log"), Err.Number, Err.Description, "Mglob", "SendEmail" & "-" & "SMTPException", "")
                    ErrorMessage = "Failed to deliver message to following recipients."
                    For intCount As Integer = 0 To smtpFailure.InnerExceptions.Length - 1
                        WriteToLogFile(ReportExportFolderPath("NTFSSecurityAuditorErrorLog.Log"), Err.Number, Err.Description, "Mglob", "SendEmail - Failed to deliver message to " & smtpFailure.InnerExceptions(intCount).FailedRecipient, "")
                        ErrorMessage &= vbNewLine & smtpFailure.InnerExceptions(intCount).FailedRecipient
                    Next
                Catch smtpEx As SmtpException
                    Mailstatus = False
                    ErrorMessage &= smtpEx.Message
                    WriteToLogFile(ReportExportFolderPath("NTFSSecurityAuditorErrorLog.Log"), Err.Number, Err.Description, "Mglob", "SendEmail" & "-" & "SMTPException", "")

                Catch ex As Exception
                    Mailstatus = False
                    ErrorMessage &= ex.Message
                    WriteToLogFile(ReportExportFolderPath("NTFSSecurityAuditorErrorLog.Log"), Err.Number, Err.Description, "Mglob", "SendEmail", "")

                Finally
                    ' The attachment and the message are disposed whatever happened, releasing the
                    ' handle on the attached file.
                    att.Dispose()
                    _MailMessage.Dispose()
                End Try
            Else
                ' When no server is configured, the message is stored for ReportStatus and logged,
                ' and the function returns False.
                ErrorMessage &= "SMTP Server name is not set. Go to Tools menu and click E-mail Settings to Enter SMTP Server name."
                WriteToLogFile(ReportExportFolderPath("NTFSSecurityAuditorErrorLog.Log"), Err.Number, "SMTP Server name is not set. Go to Tools menu and click E-mail Settings to Enter SMTP Server name.", "Mglob", "SendEmail", "")
                Mailstatus = False
            End If
        Catch ex As Exception
            Mailstatus = False
            ErrorMessage &= ex.Message
            WriteToLogFile(ReportExportFolderPath("NTFSSecurityAuditorErrorLog.Log"), Err.Number, Err.Description, "Mglob", "SendEmail", "")
        Finally
            ' ReportStatus receives the accumulated error text, which stays empty on success.
            ReportStatus = ErrorMessage
        End Try
        ' Any accumulated error text is written once more as one combined entry after the Try, in
        ' addition to the entries logged inside it.
        If Not String.IsNullOrEmpty(ErrorMessage) Then WriteToLogFile(ReportExportFolderPath("NTFSSecurityAuditorErrorLog.Log"), Err.Number, ErrorMessage, "Mglob", "SendEmail" & "-" & "SMTPException", "")
        Return Mailstatus
    End Function

    Private Sub AddFilesAndFolder(ByVal item As String, ByVal zip As Package)
        Dim partName As String = ""

        Try
            ' If the item is a directory, add all its files and then add 
            ' all its subdirectories.
            If Directory.Exists(item) Then
                ' A folder's files are added before its subfolders are recursed. The entry name is
                ' the path with RootFolderPath and the following separator removed, so root C:\R
                ' and file C:\R\sub\a.txt give sub\a.txt.
                If Directory.GetFiles(item).Length > 0 Then
                    Dim filePath As String
                    For Each filePath In Directory.GetFiles(item)
                        partName = filePath.Substring(RootFolderPath.Length + 1, filePath.Length - RootFolderPath.Length - 1)
                        AddFileToZip(partName, filePath, zip)
                    Next filePath
                End If

                If Directory.GetDirectories(item).Length > 0 Then
                    Dim folder As String
                    For Each folder In Directory.GetDirectories(item)
                        AddFilesAndFolder(folder, zip)
                    Next folder
                End If
                'if the item is a file, archive the file.
            ElseIf File.Exists(item) Then
                ' For a single file, RootFolderPath is its own folder, so only the file name
                ' remains: C:\R\a.txt gives a.txt.
                partName = item.Substring(RootFolderPath.Length + 1, item.Length - RootFolderPath.Length - 1)
                AddFileToZip(partName, item, zip)
            End If
        Catch ex As Exception
            ' An error is logged and stops the loop at this level, so the remaining items of that
            ' folder are skipped while the caller continues.
            WriteToLogFile(ReportExportFolderPath("NTFSSecurityAuditorErrorLog.Log"), Err.Number, Err.Description, "Mglob", "AddFilesAndFolder", "")
        End Try
    End Sub
    Private Sub AddFileToZip(ByVal fileName As String, ByVal fileToAdd As String, ByVal zip As Package)
        Dim zipPackagePartName As String = ""
        Dim mime As String = ""
        Dim fileBytes As Byte()

        Try
            ' Contains("") is true for every string, so spaces in the name are always replaced
            ' with underscores: sub\my file.txt becomes sub\my_file.txt.
            If (fileName.Contains("")) Then
                zipPackagePartName = fileName.Replace(" ", "_")
            Else
                zipPackagePartName = fileName
            End If
            Dim zipUri As Uri
            ' The relative name becomes a package part URI. An existing part with that URI is
            ' deleted first, so a later file with the same name replaces the earlier one.
            zipUri = System.IO.Packaging.PackUriHelper.CreatePartUri(New Uri(zipPackagePartName, UriKind.Relative))
            ' If the PackagePart already exists, delete it.
            If zip.PartExists(zipUri) = True Then
                zip.DeletePart(zipUri)
            End If
            ' Append a file to the zip package

            Dim zipPackagePart As PackagePart

            ' Determine the MIME type based on 
            ' the file extension.

            ' Default MIME type is set to application/zip.
            mime = MediaTypeNames.Application.Zip

            ' The MIME type is chosen by lower-cased extension. .doc, .docx and .ppt have no
            ' assignment and keep the zip type set above, and unlisted extensions get
            ' application/octet-stream.
            Select Case Path.GetExtension(fileToAdd).ToLower()
                Case ".xml"
                    mime = "text/xml"
                Case ".txt"
                    mime = "text/plain"
                Case ".rtf"
                    mime = "application/rtf"
                Case ".gif"
                    mime = "image/gif"
                Case ".jpeg"
                    mime = "image/jpeg"
                Case ".tiff"
                    mime = "image/tiff"
                Case ".pdf"
                    mime = "application/pdf"
                Case ".doc", ".docx", ".ppt"
                Case ".xls"
                    mime = "text/richtext"
                Case Else
                    mime = MediaTypeNames.Application.Octet
            End Select

            ' Add the file to the package part.
            zipPackagePart = zip.CreatePart(zipUri, mime, CompressionOption.Normal)
            ' Read the file to a stream
            fileBytes = File.ReadAllBytes(fileToAdd)

            ' The whole file is read into memory and written to the part stream in one call; the
            ' caller's Flush and Close complete the zip file.
            zipPackagePart.GetStream().Write(fileBytes, 0, fileBytes.Length)
        Catch ex As Exception

            WriteToLogFile(ReportExportFolderPath("NTFSSecurityAuditorErrorLog.Log"), Err.Number, Err.Description, "Mglob", "AddFileToZip", "")
        End Try
    End Sub
    Public Function ZipFilesAndFolders(ByVal itemToZip As String, ByVal zipFilePath As String) As Boolean
        Dim fileInfo As System.IO.FileInfo
        Dim zip As Package
        Dim result As Boolean
        Dim seporater As Char
        seporater = ";"
        Try

            result = False

            ' Delete the zip file if one exists already.
            If Not String.IsNullOrEmpty(zipFilePath) Then
                ' An existing zip is deleted first. If the delete fails, the error is logged and
                ' the run continues, and OpenOrCreate then opens the old file.
                Try
                    If System.IO.File.Exists(zipFilePath) Then System.IO.File.Delete(zipFilePath)

                Catch ex As Exception

                    WriteToLogFile(ReportExportFolderPath("NTFSSecurityAuditorErrorLog.Log"), Err.Number, Err.Description, "Mglob", "ZipFilesAndFolders", "")
                End Try
            End If

            ' Create a zip file for a package.       
            zip = System.IO.Packaging.Package.Open(zipFilePath, FileMode.OpenOrCreate,
                       FileAccess.ReadWrite)

            Dim folderOrFile As String()
            ' itemToZip may list several folders and files separated by semicolons; paths that
            ' exist as neither are skipped without logging.
            folderOrFile = itemToZip.Split(seporater)
            For Each value In folderOrFile
                If System.IO.Directory.Exists(value) Then
                    ' For a folder, the root is the folder itself, so entries are relative to it
                    ' and the folder's own name is not stored. For a file, the root is its parent
                    ' folder. RootFolderPath must be set before AddFilesAndFolder runs.
                    RootFolderPath = value
                    AddFilesAndFolder(value, zip)
                ElseIf System.IO.File.Exists(value) Then
                    fileInfo = New System.IO.FileInfo(value)
                    RootFolderPath = fileInfo.Directory.FullName
                    AddFilesAndFolder(value, zip)
                End If
            Next
            ' result is set before Flush and Close, and an exception from either still resets it
            ' to False. Errors on single files are handled inside the helpers, so True can come
            ' back with some entries missing; a blank zipFilePath makes Package.Open throw and
            ' returns False.
            result = True
            ' Close the handle explicitly.
            zip.Flush()
            zip.Close()
        Catch ex As Exception
            result = False

            WriteToLogFile(ReportExportFolderPath("NTFSSecurityAuditorErrorLog.Log"), Err.Number, Err.Description, "Mglob", "ZipFilesAndFolders", "")
        End Try

        ZipFilesAndFolders = result
    End Function
    Public Function ShowReportViewerEX_Email(ByVal strReportTitle As String, ByVal strQuery As String, ByVal strDBFullPath As String, ByVal strTimeStampFolderPath As String, ByVal strExportFormat As String, ByVal ToAddress As String, ByVal senderaddress As String, ByVal smtpServerName As String, ByVal Subject As String, ByVal body As String, ByVal IsZipNeed As Boolean, Optional ByVal FieldDisplayName As String = "", Optional ByVal strDomainName As String = "Nothing", Optional ByVal strHostName As String = "Nothing") As Boolean
        '------------------------------------------------------------------------------------------
        ' Purpose: To Display the Exported Reports in Appropriate Query 
        ' Inputs:  Data To be Changed to Proper form.
        '------------------------------------------------------------------------------------------
        Dim oAdapter As OleDbDataAdapter = Nothing
        Dim Strconn As OleDbConnection = Nothing
        Dim oDataSet As DataSet = Nothing
        Dim ConnStatus As Boolean
        Dim i As Integer
        Dim oField As Object = New Object
        Dim ovisibility As New Object
        Dim strDisplayfieldName() As String = Nothing
        Dim strTemporaryString As String = ""
        Dim iMsgReturn As Short = 0
        Dim mailer As Pelvera.DirectoryServices.Mailer
        Dim oDataAdapter As SqlClient.SqlDataAdapter = Nothing
        Dim sqlConnection As SqlClient.SqlConnection = Nothing
        Dim mailstatus As Boolean = False
        Try
            ' The raw title goes to the Mailer; a copy cleaned of colons, slashes and equals signs
            ' is used for the Report Name header.
            strTemporaryString = strReportTitle
            If GB_FullVersion Then
                mailstatus = False
            Else
                mailstatus = True
            End If

            ' A blank query exits inside the Try. The Finally then closes the unopened connection
            ' and returns False, because iMsgReturn is still 0.
            If ISEmpty(strQuery) Then Exit Function
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            If BackEndDatabase = DatabaseKind.MDB Then  ' Access
                ConnStatus = OpenOLEDBConnection(Strconn, strDBFullPath)
            Else
                'SQL Server
                ConnStatus = ReportExportForm.OpenSQLConnection(sqlConnection, strDBFullPath)
            End If


            If (ConnStatus) Then

                If BackEndDatabase = DatabaseKind.MDB Then  ' Access
                    oAdapter = New OleDbDataAdapter(strQuery, Strconn)
                    oDataSet = New DataSet
                    oAdapter.Fill(oDataSet, "ResultTable")
                Else
                    'SQL Server
                    oDataAdapter = New SqlClient.SqlDataAdapter(strQuery, sqlConnection)
                    oDataSet = New DataSet
                    oDataAdapter.Fill(oDataSet, "ResultTable")

                End If

                Err.Clear()

                If Not (ISEmpty(FieldDisplayName)) Then
                    ' FieldDisplayName is tab-separated and its first element is skipped: element
                    ' i renames column i-1. A tab-led string with Name and Size renames the first
                    ' two columns. More names than columns raise an error, which is logged and
                    ' returns False.
                    strDisplayfieldName = FieldDisplayName.Split(vbTab)

                    For i = 1 To strDisplayfieldName.GetLength(0) - 1
                        oDataSet.Tables("ResultTable").Columns(i - 1).ColumnName = strDisplayfieldName(i)
                    Next
                End If
                strTemporaryString = strTemporaryString.Replace(":", "-")
                strTemporaryString = strTemporaryString.Replace("/", "-")
                strTemporaryString = strTemporaryString.Replace("=", "-")


                mailer = New Pelvera.DirectoryServices.Mailer("NTFS Security Auditor", _
                                                        NTFS_AUDITOR, _
                                                        VersionNumber, _
                                                        strReportTitle, _
                                                        strTimeStampFolderPath, _
                                                        ReportExportFolderPath("NTFSSecurityAuditorErrorLog.Log"), _
                                                        mailstatus, _
                                                        EVAL_RECORD_COUNT, smtpServerName, senderaddress)

                mailer.AddReportHeader("Report Name", strTemporaryString)

                mailer.SendMailInScheduleMode(oDataSet.Tables("ResultTable"), ToAddress, Subject, body, strExportFormat, IsZipNeed)
                ' Set only after sending returns without an exception; the Finally converts it
                ' into the Boolean result.
                iMsgReturn = 1
            End If

        Catch ex As Exception

            WriteToLogFile(ReportExportFolderPath("NTFSSecurityAuditorErrorLog.Log"), Err.Number, Err.Description, "Main", "ShowReportViewerEx_Email", "")
            iMsgReturn = 0
        Finally
            If BackEndDatabase = DatabaseKind.MDB Then  ' Access
                CloseOLEDBConnection(Strconn)
            Else
                'SQL Server
                ReportExportForm.CloseSQLConnection(sqlConnection, False)
            End If
            mailer = Nothing
            ShowReportViewerEX_Email = iMsgReturn <> 0

        End Try
    End Function

    Public Function OpenOLEDBConnection(ByRef dbConnection As OleDbConnection, ByVal DataSource As String) As Boolean
        '------------------------------------------------------------------------------------------
        'PURPOSE    This function is used to open the Connection to the Access File
        'INPUT     Strconn :- OleDbConnection, DataSource - Database Path
        'OUTPUT     Boolean - True, if Connection Success   otherwise False
        '------------------------------------------------------------------------------------------
        Dim ConnStatus As Boolean = False
        Dim bRet As Boolean
        Try

            ' Opens a Jet 4.0 connection to the given MDB path. The ByRef object is created before
            ' Open, so after a failure the caller may hold an unopened connection, which
            ' CloseOLEDBConnection still disposes.
            dbConnection = New OleDbConnection("Provider = Microsoft.jet.oledb.4.0; data source = " & DataSource)
            dbConnection.Open()
            ConnStatus = True


        Catch ex As Exception
            ConnStatus = False
        End Try
        bRet = ConnStatus
        OpenOLEDBConnection = bRet
    End Function

    Public Sub CloseOLEDBConnection(ByRef dbConnection As OleDbConnection)
        '------------------------------------------------------------------------------------------
        'PURPOSE    This function is used to Close the Connection to the Access File
        'INPUT     Strconn :- OleDbConnection
        'OUTPUT     None
        '------------------------------------------------------------------------------------------

        Try
            ' An open connection is closed, disposed and cleared. The second test then handles one
            ' that exists but was never opened. Passing Nothing throws at State, and the Catch
            ' ignores it.
            If dbConnection.State = ConnectionState.Open Then
                dbConnection.Close()
                dbConnection.Dispose()
                dbConnection = Nothing
            End If
            If Not dbConnection Is Nothing Then
                dbConnection.Close()
                dbConnection.Dispose()
                dbConnection = Nothing
            End If
        Catch ex As Exception
            'Ignore it.
        End Try
    End Sub
    Public Function GetArchive_FormatDetails(ByVal inputpath As String) As String
        Dim outputstring, ldate, times As String
        outputstring = String.Empty
        ldate = String.Empty
        times = String.Empty
        Try
            ' Works on the file name only: its first 10 characters become the date and everything
            ' after the 11th the time. FormatDateTime renders the date in the current culture's
            ' long format, then two spaces and the time are appended.
            GetExportDateandTime(Path.GetFileName(inputpath), ldate, times)
            outputstring = FormatDateTime(ldate, DateFormat.LongDate)
            outputstring = outputstring & Space(2) & times

        Catch ex As Exception
            WriteToLogFile(NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), Err.Number, Err.Description, MODULE_NAME, "GetExportDateandTime", "")
        End Try
        GetArchive_FormatDetails = outputstring
    End Function
    Public Sub GetExportDateandTime(ByVal inputstring As String, ByRef outputstring As String, ByRef times As String)
        Try
            If inputstring <> "" Then
                ' EVAL_RECORD_COUNT (10) serves as the date length, and position 11 skips one
                ' separator: ABCDEFGHIJ_KLM gives ABCDEFGHIJ and KLM. A 10-character name sets the
                ' date but throws on the time, shorter names throw before either is set, and empty
                ' input leaves both untouched.
                outputstring = inputstring.Substring(0, EVAL_RECORD_COUNT)
                times = inputstring.Substring(11)
            End If
        Catch ex As Exception
            WriteToLogFile(NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), Err.Number, Err.Description, MODULE_NAME, "", "GetExportDateandTime")
        End Try
    End Sub

#End Region
    ' This function finds the database details stored in the given settings file.
    Public Function FindDatabase(ByVal FilePath As String, ByRef blnIsWindows As Boolean, ByRef strSQLServerName As String, ByRef strSQlServerUserName As String) As String
        Dim strData As String = String.Empty
        Dim adsDSet As New DataSet(DATABASE_PROFILE)
        Dim iDs() As DataRow
        Try
            ' A missing file returns an empty string and leaves the ByRef outputs as the caller
            ' passed them.
            If System.IO.File.Exists(FilePath) Then
                adsDSet.ReadXml(FilePath)
                If adsDSet.Tables.Count > 0 Then
                    ' The filter keeps rows of the Database Details table with a non-empty
                    ' DATABASE value, and only the first is read. If the file has tables but not
                    ' this one, the lookup throws and the error is logged.
                    iDs = adsDSet.Tables(DATABASE_DETAILS).Select("[DATABASE]<>" & Quotes(""))
                    For Each iD As DataRow In iDs
                        strData = iD("DATABASE").ToString()
                        ' Iswindows is stored as True or False text by CreateDatabaseXMLFile and
                        ' converted back here with CBool.
                        blnIsWindows = CBool(iD("Iswindows").ToString())
                        strSQLServerName = iD("SQLServerName").ToString()
                        strSQlServerUserName = iD("SQLServerUserName").ToString()
                        Exit For
                    Next
                End If
            End If
        Catch ex As Exception
            WriteToLogFile(NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), Err.Number, Err.Description, MODULE_NAME, "FindDescription", "")
        End Try

        FindDatabase = strData
    End Function
    'To open Connection in DB Connection in DB Access or MSSQL.
    Public Function OpenDBConnectionEx(ByRef objCnSrc As Object, ByVal strDestDBId As String) As Boolean

        Dim strDBUserID As String = String.Empty
        Dim strDBUserPassword As String = String.Empty
        Dim strConName As String = ""
        OpenDBConnectionEx = False
        ' The reference is cleared first. On the Jet backend nothing is created and False is
        ' returned, so Jet callers open connections with OpenConnection instead.
        objCnSrc = Nothing

        Try
            If BackEndDatabase = DatabaseKind.SQL Then  ' SQL server Backend
                objCnSrc = CreateObject("ADODB.Connection")
                ' SQL authentication embeds the server user name and password; Windows
                ' authentication uses SSPI. With any other CurrentAuthMode no connection string is
                ' set, so Open fails and the failure is logged with a False result.
                If CurrentAuthMode = AuthenticationMode.SQLAuthentication Then ' SQL server Authentication.
                    'Connection String for SQL Authentication.
                    objCnSrc.ConnectionString = "Provider=sqloledb;Data Source=" & SQLServerName & ";Initial Catalog=" & strDestDBId & ";User ID=" & SQLServerUserName & ";Password=" & SQLServerUserPassword

                ElseIf CurrentAuthMode = AuthenticationMode.WindowsAuthentication Then '. Windows Authentication
                    'Connection String for Windows Authentication.
                    objCnSrc.ConnectionString = "Provider=sqloledb;Data Source=" & SQLServerName & ";Initial Catalog=" & strDestDBId & ";Integrated Security=SSPI"
                End If
                ' Initial Catalog is strDestDBId, so callers pass a database name rather than a
                ' file path on this backend.
                objCnSrc.open()
                OpenDBConnectionEx = True
            End If
        Catch ex As Exception
            Dim lngErrorNumber As Integer
            Dim strErrorMessage As String
            lngErrorNumber = Err.Number
            strErrorMessage = Err.Description
            OpenDBConnectionEx = False
            WriteToLogFile(NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), Err.Number, Err.Description, MODULE_NAME, "OpenDBConnectionEx", "")
        End Try

    End Function
    'Close Database Connection Connected in SQL
    Public Sub CloseDBConnectionEx(ByRef objCnSrc As Object)
        On Error GoTo Error_Handler
        ' Acts only on the SQL backend; on Jet the reference is left untouched, so Jet callers
        ' must use CloseConnection. Errors are logged and execution resumes, so the reference is
        ' still cleared.
        If BackEndDatabase = DatabaseKind.SQL Then ' SQL Database
            Err.Clear()
            If Not (objCnSrc) Is Nothing Then
                Err.Clear()
                If objCnSrc.state = 1 Then ' adStateOpen
                    objCnSrc.Close()
                End If
                Err.Clear()
                objCnSrc = Nothing
            End If
        End If
        Exit Sub
Error_Handler:
        WriteToLogFile(NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), Err.Number, Err.Description, MODULE_NAME, "CloseDBConnectionEx", "")
        Resume Next
    End Sub

    Public Sub CloseRecordsetEx(ByRef objRsSrc As Object)

        On Error GoTo Error_Handler
        ' Mirrors CloseDBConnectionEx for recordsets: only on the SQL backend, closing when the
        ' state is adStateOpen (1) and always clearing the reference.
        If BackEndDatabase = DatabaseKind.SQL Then ' SQL Database
            Err.Clear()
            If Not (objRsSrc) Is Nothing Then
                Err.Clear()
                If objRsSrc.state = 1 Then ' adStateOpen
                    objRsSrc.Close()
                End If
                Err.Clear()
                objRsSrc = Nothing
            End If
        End If

        Exit Sub
Error_Handler:

        WriteToLogFile(NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), Err.Number, Err.Description, MODULE_NAME, "CloseRecordsetEx", "")
        Resume Next
    End Sub
    'To open Recordset in Access or MSSQL
    Public Function OpenRecordsetEx(ByRef objCnSrc As Object, ByRef objRsSrc As Object, ByVal strQuery As String) As Boolean
        OpenRecordsetEx = False
        Try
            If BackEndDatabase = DatabaseKind.SQL Then  ' SQL Database
                ' The caller's recordset is reused, after closing it if still open, or a new one
                ' is created. It is opened keyset and optimistic, so rows can be added as
                ' SaveComputerListForScanProfile does. On Jet nothing happens and False is
                ' returned.
                If objRsSrc Is Nothing Then
                    objRsSrc = CreateObject("ADODB.Recordset")
                End If
                If objRsSrc.state = 1 Then ' adStateOpen
                    objRsSrc.Close()
                End If
                Err.Clear()
                objRsSrc.open(strQuery, objCnSrc, CursorType.adOpenKeyset, LockType.adLockOptimistic)
                OpenRecordsetEx = True
            End If
        Catch ex As Exception
            OpenRecordsetEx = False
            WriteToLogFile(NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), Err.Number, Err.Description, MODULE_NAME, "OpenRecordsetEx", "")
        End Try

    End Function

    Public Function OpenRecordsetEx_WithLocation(ByRef objCnSrc As Object, ByRef objRsSrc As Object, ByVal strQuery As String, ByVal Location As CursorLocation) As Boolean
        OpenRecordsetEx_WithLocation = False
        Try
            If BackEndDatabase = DatabaseKind.SQL Then  ' SQL Database
                If objRsSrc Is Nothing Then
                    objRsSrc = CreateObject("ADODB.Recordset")
                    ' Location is applied only to a recordset created here; an object passed in
                    ' keeps whatever cursor location it already had.
                    objRsSrc.CursorLocation = Location
                End If
                If objRsSrc.state = 1 Then ' adStateOpen
                    objRsSrc.Close()
                End If
                Err.Clear()
                objRsSrc.open(strQuery, objCnSrc, CursorType.adOpenKeyset, LockType.adLockOptimistic)
                OpenRecordsetEx_WithLocation = True
            End If
        Catch ex As Exception
            OpenRecordsetEx_WithLocation = False

            WriteToLogFile(NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), Err.Number, Err.Description, MODULE_NAME, "OpenRecordsetExWithLocation", "")
        End Try

    End Function
    ' This function creates the settings file.
    Public Sub CheckandCreateDatabaseSettings(ByVal SettingsFileName As String, ByVal Database As String, Optional ByVal IsWindows As Boolean = False, Optional ByVal SQLServerName As String = "", Optional ByVal SQLServerUserName As String = "")
        ' Initilaizes DataSet
        Dim adsDSet As New DataSet(DATABASE_PROFILE)
        Try

            ' A missing file is first written from an empty data set so that CreateDatabaseXMLFile
            ' can read it; that call then writes the details whether or not the file existed
            ' before.
            If Not System.IO.File.Exists(SettingsFileName) Then
                adsDSet.WriteXml(SettingsFileName)
            End If
            CreateDatabaseXMLFile(SettingsFileName, Database, IsWindows, SQLServerName, SQLServerUserName)
        Catch ex As Exception
            WriteToLogFile(NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), Err.Number, Err.Description, MODULE_NAME, "CheckandCreateDatabaseSettings", "")
        Finally
            adsDSet = Nothing
        End Try
    End Sub
    'This function ADd ImportDetails Tag in the corresponding xmlDataBase folder. 
    Public Sub CreateDatabaseXMLFile(ByVal FilePath As String, ByVal Database As String, Optional ByVal IsWindows As Boolean = False, Optional ByVal SQLServerName As String = Nothing, Optional ByVal SQLServerUserName As String = Nothing)
        Dim adsDSet As New DataSet(DATABASE_PROFILE)
        Try
            adsDSet.ReadXml(FilePath)
            ' A file with no tables gets a new Database Details table with the four named columns
            ' and one row.
            If adsDSet.Tables.Count <= 0 Then
                Dim adsDTable As New DataTable(DATABASE_DETAILS)
                adsDTable.Columns.Add("DATABASE")
                adsDTable.Columns.Add("Iswindows")
                adsDTable.Columns.Add("SQLServerName")
                adsDTable.Columns.Add("SQLServerUserName")
                Dim adsDRow As DataRow = adsDTable.NewRow
                adsDRow(0) = Database
                adsDRow(1) = IsWindows
                adsDRow(2) = SQLServerName
                adsDRow(3) = SQLServerUserName
                adsDTable.Rows.Add(adsDRow)
                adsDRow = Nothing
                If Not adsDSet.Tables.Contains(adsDTable.TableName) Then
                    adsDSet.Tables.Add(adsDTable)
                End If
                adsDTable = Nothing
            Else
                ' Otherwise the first table is emptied and one row is written by column position
                ' 0-3. An existing file must therefore keep DATABASE, Iswindows, SQLServerName and
                ' SQLServerUserName in that order, and on success it holds a single settings row.
                adsDSet.Tables(0).Rows.Clear()
                Dim adsRow As DataRow = adsDSet.Tables(0).NewRow
                adsRow(0) = Database
                adsRow(1) = IsWindows
                adsRow(2) = SQLServerName
                adsRow(3) = SQLServerUserName
                adsDSet.Tables(0).Rows.Add(adsRow)
                adsRow = Nothing
            End If
            adsDSet.AcceptChanges()
            ' AcceptChanges and then WriteXml overwrite the file with the whole data set.
            adsDSet.WriteXml(FilePath)
        Catch ex As Exception
            WriteToLogFile(NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), Err.Number, Err.Description, MODULE_NAME, "CreateDatabaseXMLFile", "")
        Finally
            adsDSet = Nothing
        End Try
    End Sub
    ' This function finds the Task under what database was being created for the Back End Database Type . 
    Public Function FindTaskBackEndDB(ByVal FilePath As String, ByVal TaskName As String) As String
        Dim strBackEndDBName As String = String.Empty
        Dim adsDSet As New DataSet(SCHEDULE_PROFILE)
        Dim iDs() As DataRow
        Try
            If System.IO.File.Exists(FilePath) Then
                adsDSet.ReadXml(FilePath)
                If adsDSet.Tables.Count > 0 Then
                    ' Searches the Database Details table of the schedule XML for the TaskName and
                    ' returns the BackEnd value of the first match. It returns an empty string
                    ' when the file or task is missing; a missing table throws and is logged.
                    iDs = adsDSet.Tables(DATABASE_DETAILS).Select("[TaskName]=" & Quotes(TaskName))
                    For Each iD As DataRow In iDs
                        strBackEndDBName = iD("BackEnd").ToString()
                        Exit For
                    Next
                End If
            End If
        Catch ex As Exception
            WriteToLogFile(NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), Err.Number, Err.Description, MODULE_NAME, "FindDescription", "")
        End Try

        FindTaskBackEndDB = strBackEndDBName
    End Function
    Public Function IsValidDBInputs(ByVal Servername As String, ByVal IsWindows As Boolean, ByVal Username As String, password As String) As Boolean
        Dim blnValid As Boolean = False
        Try
            ' A server name is always required. For SQL authentication (IsWindows False) both user
            ' name and password must be non-empty, and the GoTo skips setting True. So ("srv",
            ' True, "", "") is valid, while ("srv", False, "user", "") is not.
            If Not String.IsNullOrEmpty(Servername) Then
                If (Not IsWindows) Then
                    If String.IsNullOrEmpty(Username) Then GoTo Errorhandler
                    If String.IsNullOrEmpty(password) Then GoTo Errorhandler

                End If
                blnValid = True
            End If
        Catch ex As Exception
            WriteToLogFile(NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), Err.Number, Err.Description, MODULE_NAME, "IsValidDBInputs", "")
        End Try
Errorhandler:
        IsValidDBInputs = blnValid
    End Function
End Module
