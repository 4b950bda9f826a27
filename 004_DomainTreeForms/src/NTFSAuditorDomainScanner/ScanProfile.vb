' Manages saved scan profiles. A profile is a named list of target computers, an imported host or
' IP list, or an operating-system filter applied to domains. Profiles are stored either in a local
' MDB file or in a SQL database, chosen by ADConnectionManager.BackEndDatabase. Initialize must
' succeed first, because most public methods call IsObjInitialized and raise
' spErrorObjectNotInitialized otherwise. Create methods validate their arguments, write detail
' rows through SaveProfileDetailsInDB, and write the header row through SaveProfileInDB only for
' new profiles. Read methods look up the stored type and then either read detail rows or enumerate
' a domain live through a COM helper; dialog methods share state with their forms through this
' object's fields.
Imports System.Runtime.InteropServices
Imports DomainTreeForms
Imports NTFSAuditorCommon

Namespace NTFSAuditorDomainScanner
''' <summary>
''' Registers the class for COM clients under this ProgID, so late-bound callers can create it by
''' name. .NET callers construct it with New in the usual way.
''' </summary>
<ProgId("ScanProfile_NET.ScanProfile")> _
Public Class ScanProfile

    '
    ' Database filename for the saved profiles database.
    '
    Private Const SAVED_PROFILES_DATABASE_PATH_AND_NAME As String = "SavedProfiles.dat"

    '
    ' Name of this class, used as the error source.
    '
    Private Const MODULE_NAME As String = "ScanProfile"

    '
    ' Database name for network enumeration buffer database
    '
    Public Const DB_NAME_ENUMERATION_DATABASE As String = "ARKMain.lst"

    '
    ' Database name for Main Database in Generic profile
    '
    Public Const MAIN_DB = "MainDB"

    '
    ' Database name for Connected Database
    '
    Public Const CONNECTED = "Connected"

    '------------------
    ' Enumerated types
    '------------------

    Public Enum DatabaseOption
        ''' <summary>
        ''' Local copy of the backend choice, with the MDB file as 0 and the SQL database as 1. The
        ''' methods in this class test ADConnectionManager.BackEndDatabase against
        ''' mGlob.DatabaseOption, not against this enum.
        ''' </summary>
        MDB = 0
        SQL = 1
    End Enum

    ''' <summary>
    ''' Source used to enumerate domain servers. The field mForestEnumMode starts at BrowserService,
    ''' which is 0.
    ''' </summary>
    Public Enum ServerEnumeration
        BrowserService = 0
        ActiveDirectory = 1
    End Enum

    Public Enum ScanProfileErrorConstants
        ''' <summary>
        ''' Error numbers start at vbObjectError + 101, and each following member is one higher. So
        ''' spErrorInvalidArgument is vbObjectError + 102 and spErrorProfileTypeImmutable is
        ''' vbObjectError + 111. Inserting a member in the middle shifts every later number that
        ''' callers may test with Err.Number.
        ''' </summary>
        spErrorObjectNotInitialized = vbObjectError + 101
        spErrorInvalidArgument
        spErrorDatabaseCreationFailed
        spErrorProfileNotFound
        spErrorProfileSaveFailed
        spErrorImportFailed
        spErrorProfileAlreadyExists
        spErrorProfileComputerListReadFailed
        spErrorProfileDomainListReadFailed
        spErrorProfileOSVersionMaskReadFailed
        spErrorProfileTypeImmutable
    End Enum

    Public Enum ScanProfileCreationDispositionEnum
        ''' <summary>
        ''' Starts at 1, so EditExisting is 2 and 0 is outside the enum. IsValidDispCreation rejects
        ''' any value other than these two.
        ''' </summary>
        spDispositionCreateNew = 1
        spDispositionEditExisting
    End Enum

    Public Enum ScanProfileDialogResultEnum
        ''' <summary>
        ''' Cancel is 0 and Apply is 1. The dialog methods reset the shared result to Cancel before
        ''' showing a form, so Apply only comes back if something sets it while the form is open.
        ''' </summary>
        spDialogResultCancel = 0
        spDialogResultApply
    End Enum

    Public Enum ScanProfileDialogStyleEnum
        ''' <summary>
        ''' Button layouts for the profile manager dialog. ShowProfileMgrDialog falls back to
        ''' ApplyCancel (0) when the stored style is not one of these three values.
        ''' </summary>
        spDialogStyleApplyCancel = 0
        spDialogStyleOKCancel
        spDialogStyleClose
    End Enum


    Public Enum ScanProfileFlagsEnum
        ''' <summary>
        ''' The Flags setter accepts only these two values. The constructor defaults the flag to
        ''' testing computer existence.
        ''' </summary>
        SP_FLAG_DONT_CHECK_COMPUTER_EXISTENCE = 0
        SP_FLAG_TEST_COMPUTER_EXISTENCE = 1
    End Enum

    Public Enum ScanProfileTypeEnum
        ''' <summary>
        ''' Stored as an integer in the [Profile Type] column of both tables, so these numbers
        ''' (Unknown 0 through ImportedIPAddressList 5) decide how saved rows are read back.
        ''' Renumbering them would change the meaning of existing rows. Every create path rejects
        ''' Unknown, so it only marks "no profile chosen" in the shared state.
        ''' </summary>
        spTypeUnknown = 0
        spTypeImportedComputerList
        spTypeSelectedComputerList
        spTypeGenericOSFilterWithDomains
        spTypeGenericOSFilterWithoutDomains
        spTypeImportedIPAddressList
    End Enum

    Public Enum AuthenticationMode
        ''' <summary>
        ''' Authentication choice for the SQL backend: Windows authentication is 0 and SQL logins
        ''' are 1.
        ''' </summary>
        WindowsAuthentication = 0
        SQLAuthentication
    End Enum

    '-------------------
    ' User Defined Type
    '-------------------

    Private Structure SCAN_PROFILE_IMPORT_DATA
        ''' <summary>
        ''' Bundles a profile's name, type, database name and contents into one record. The contents
        ''' field is a late-bound Object, matching the variant-style arguments used throughout the
        ''' class.
        ''' </summary>
        Public ProfileName As String
        Public profileType As ScanProfileTypeEnum
        Public DatbaseName As String
        Public varProfileContents As Object
    End Structure

    '--------------------------
    ' Constant Data Declaration
    '--------------------------
    ' Maximum size of a host name
    '
    Private Const MAX_HOST_NAME_LEN As Short = 255

    '
    ' Error Messages.
    '
    Private Const ERROR_MSG_NOT_INITIALIZED As String = "Initialize has not been called."
    ''' <summary>
    ''' These texts become Err.Description for the matching Err.Raise calls. The not-found,
    ''' already-exists and list-read failures instead build their own messages containing the quoted
    ''' profile or domain name.
    ''' </summary>
    Private Const ERROR_MSG_INVALID_LOG_FILE_PATHNAME As String = "An invalid log file pathname was passed."
    Private Const ERROR_MSG_INVALID_APP_PATH As String = "An invalid app pathname was passed."
    Private Const ERROR_MSG_UNABLE_TO_CREATE_DB As String = "Unable to create profile database."
    Private Const ERROR_MSG_INVALID_PROFILE_NAME As String = "An invalid profile name was passed."
    Private Const ERROR_MSG_INVALID_DISPOSITION As String = "Invalid disposition value."
    Private Const ERROR_MSG_INVALID_PROFILE_TYPE As String = "Invalid Profile Type."
    Private Const ERROR_MSG_INVALID_ARGUMENT_COMPUTER_LIST As String = "Invalid argument. Expected computer list."
    Private Const ERROR_MSG_INVALID_INPUT_FILE_NAME As String = "Invalid input. Expected file name."
    Private Const ERROR_MSG_UNABLE_SAVE_PROFILE_DETAILS As String = "Unable to save profile details."
    Private Const ERROR_MSG_IMPORT_FAILED As String = "Unable to import computer list. The file is either invalid or does not contain valid entries."
    Private Const ERROR_MSG_INVALID_DOMAIN_NAME As String = "Invalid domain name."
    Private Const ERROR_MSG_INVALID_OS_MASK As String = "The Windows version mask is invalid."
    Private Const ERROR_MSG_PROFILE_TYPE_NOT_MUTABLE As String = "Profile type cannot be modified in edit operation."
    Private Const ERROR_MSG_INVALID_OSTYPE_MASK_VALUE As String = "An invalid OS version mask value was passed."
    Private Const ERROR_MSG_INVALID_DOMAIN_LIST As String = "An invalid domain list was passed."

    '-----------------------------------
    ' Class scope private data variables
    '-----------------------------------

    Private mstrAppPath As String
    ''' <summary>
    ''' Required by IsObjInitialized. Every error handler also checks that it is non-empty before
    ''' writing, so when it is blank, trapped errors are dropped without a log entry.
    ''' </summary>
    Private mstrErrorLogPathFileName As String
    ''' <summary>
    ''' Written into the [Version] column of each new header row. When Initialize receives a blank
    ''' version, this field stays unset and the column is not written.
    ''' </summary>
    Private mstrProductVersionNumber As String
    ''' <summary>
    ''' Name of the profile last applied in a dialog. Together with mintScanProfileType and
    ''' mblnDirtyFlag, it is copied into the ProfileInfo that the dialog methods return.
    ''' </summary>
    Private mstrProfileName As String
    ''' <summary>
    ''' Current profile type. It is spTypeUnknown until a profile is set, and the dialog methods
    ''' treat Unknown as "nothing selected".
    ''' </summary>
    Private mintScanProfileType As ScanProfileTypeEnum
    ''' <summary>
    ''' Holds -1 when the current profile has no OS filter; SetProfileInfo writes that sentinel for
    ''' every non-filter type.
    ''' </summary>
    Private mintWindowsVersionMask As Integer
    Private mblnDirtyFlag As Boolean
    ''' <summary>
    ''' Passed to both editing dialogs as their Flags. The setter keeps it within
    ''' ScanProfileFlagsEnum.
    ''' </summary>
    Private mintFlag As Integer
    Private mintDialogResult As ScanProfileDialogResultEnum
    Private mintDialogStyle As ScanProfileDialogStyleEnum
    ''' <summary>
    ''' True only while one of the dialogs is open. Each dialog method sets it before showing its
    ''' form and clears it again when it returns normally.
    ''' </summary>
    Private mblnInteractiveMode As Boolean
    Private mintSelectionLevel As Integer
    Private mstrSelectedDomainName As String
    Public iEnumerationMode As Integer = 0
    Private mForestEnumMode As Integer = ServerEnumeration.BrowserService
    Private mCurrentProfileName As String = String.Empty
    Private mCurrentHostName As String = String.Empty
    Private mCurrentImportMode As Integer = 0
    Private mRootDSEDistinguishedName As String = String.Empty

    '
    ' ADO Data Table
    '
    Private mConnectionTable As New DataTable("Profile Details")
    Private mTempProfileTable As New DataTable("ProfileTable")

    '
    ' Forest enumeration
    '
    Private mstrForestEnumUserName As String = String.Empty
    Private mstrForestEnumPassword As String = String.Empty
    ''' <summary>
    ''' Forest counterparts of the connection and profile tables. The property setters replace the
    ''' table objects outright, so a caller still holding the old table keeps an object this class
    ''' no longer refers to.
    ''' </summary>
    Private mForestConnectionTable As New DataTable("Profile Details")
    Private mForestTempProfileTable As New DataTable("ProfileTable")

    Public Property ForestEnumUserName() As String
        Get
            Return mstrForestEnumUserName
        End Get
        Set(ByVal Value As String)
            mstrForestEnumUserName = Value
        End Set
    End Property

    Public Property ForestEnumPassword() As String
        Get
            Return mstrForestEnumPassword
        End Get
        Set(ByVal value As String)
            mstrForestEnumPassword = value
        End Set
    End Property

    Public Property ForestConnectionTable() As DataTable
        Get
            Return mForestConnectionTable
        End Get
        Set(ByVal value As DataTable)
            mForestConnectionTable = value
        End Set
    End Property

    Public Property ForestTempProfileTable() As DataTable
        Get
            Return mForestTempProfileTable
        End Get
        Set(ByVal value As DataTable)
            mForestTempProfileTable = value
        End Set
    End Property

    ''' <summary>
    ''' Starts as a new empty table from the field initializer. The setter replaces it without
    ''' checks, so it can also be set to Nothing.
    ''' </summary>
    Public Property ConnectionTable() As DataTable
        Get
            Return mConnectionTable
        End Get
        Set(ByVal value As DataTable)
            mConnectionTable = value
        End Set
    End Property

    ''' <summary>
    ''' Stored without validation. ShowProfileMgrDialog checks the value only when the dialog opens
    ''' and falls back to Apply/Cancel if it is out of range.
    ''' </summary>
    Public Property ProfileDialogButtons() As ScanProfileDialogStyleEnum
        Get
            Return mintDialogStyle
        End Get
        Set(ByVal value As ScanProfileDialogStyleEnum)
            mintDialogStyle = value
        End Set
    End Property

    Public Property Flags() As Integer
        Get
            Return mintFlag
        End Get

        Set(ByVal Value As Integer)
            ' Values outside 0..1 are dropped silently instead of raising. For example, Flags = 2
            ' leaves the previous flag in place.
            If Value >= 0 And Value <= 1 Then
                mintFlag = Value
            End If
        End Set
    End Property

    '-------------------------------
    ' Class Internal Property Procs
    '-------------------------------

    Friend Property AppPath() As String
        Get
            Return mstrAppPath
        End Get
        Set(ByVal Value As String)
            ' Whitespace-only paths count as blank because of the Trim, but the stored value keeps
            ' its original spacing. A blank path raises spErrorInvalidArgument; Initialize does
            ' not trap it, so it reaches Initialize's caller.
            If DomainScanFunctions.ISEmpty(Trim(Value)) = False Then
                mstrAppPath = Value
            Else
                Err.Raise(ScanProfileErrorConstants.spErrorInvalidArgument, _
                    "ScanProfile", ERROR_MSG_INVALID_APP_PATH)
            End If
        End Set
    End Property

    Friend Property ErrorLogFileName() As String
        Get
            Return mstrErrorLogPathFileName
        End Get
        Set(ByVal Value As String)
            ' Same rule as AppPath: a blank log file name raises instead of being stored, and the
            ' raise reaches the caller of Initialize.
            If DomainScanFunctions.ISEmpty(Trim(Value)) = False Then
                mstrErrorLogPathFileName = Value
            Else
                Err.Raise(ScanProfileErrorConstants.spErrorInvalidArgument, _
                    "ScanProfile", ERROR_MSG_INVALID_LOG_FILE_PATHNAME)
            End If
        End Set
    End Property

    Friend Property ProductVersion() As String
        Get
            Return mstrProductVersionNumber
        End Get
        Set(ByVal Value As String)
            ' Unlike the two setters above, a blank version is ignored without error, and any
            ' earlier value is kept.
            If DomainScanFunctions.ISEmpty(Trim(Value)) = False Then
                mstrProductVersionNumber = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The forms receive this object and can set the result while they are open. The dialog methods
    ''' read it back after ShowDialog returns.
    ''' </summary>
    Friend Property DialogResult() As ScanProfileDialogResultEnum
        Get
            Return mintDialogResult
        End Get
        Set(ByVal Value As ScanProfileDialogResultEnum)
            mintDialogResult = Value
        End Set
    End Property

    Friend Property ScanProfileName() As String
        Get
            Return mstrProfileName
        End Get
        Set(ByVal Value As String)
            mstrProfileName = Value
        End Set
    End Property


    Friend Property ScanProfileType() As ScanProfileTypeEnum
        Get
            Return mintScanProfileType
        End Get
        Set(ByVal Value As ScanProfileTypeEnum)
            mintScanProfileType = Value
        End Set
    End Property


    Friend Property WindowsVersionMask() As Integer
        Get
            Return mintWindowsVersionMask
        End Get
        Set(ByVal Value As Integer)
            mintWindowsVersionMask = Value
        End Set
    End Property

    ''' <summary>
    ''' Copied to ProfileInfo.IsDirty when a dialog ends with Apply. It is also set through
    ''' SetProfileInfo.
    ''' </summary>
    Friend Property IsDirty() As Boolean
        Get
            Return mblnDirtyFlag
        End Get
        Set(ByVal Value As Boolean)
            mblnDirtyFlag = Value
        End Set
    End Property

    Friend Property InteractiveMode() As Boolean
        Get
            Return mblnInteractiveMode
        End Get
        Set(ByVal Value As Boolean)
            mblnInteractiveMode = Value
        End Set
    End Property

    '-------------------------------
    ' Class Public Method Interface
    '-------------------------------

    Public Function ShowProfileMgrDialog(ByRef varProfileInfo As Object) As ScanProfileDialogResultEnum
        ' Shows the profile manager dialog and reports what the user applied. The form receives
        ' this object together with the current paths, flags and button style. After it closes, a
        ' ProfileInfo is built only for an applied profile that has a name and a known type.
        Dim intDialogStyle As ScanProfileDialogStyleEnum
        Dim frmCaller As ScanProfileManagerForm

        ' Outputs are reset first, so every early exit leaves Cancel as the result and Nothing in
        ' the caller's variable. That includes the raise just below.
        ShowProfileMgrDialog = ScanProfileDialogResultEnum.spDialogResultCancel
        mintDialogResult = ScanProfileDialogResultEnum.spDialogResultCancel
        varProfileInfo = Nothing

        ' This check runs before On Error GoTo, so the raise goes straight to the caller. Errors
        ' raised later are logged and swallowed by the handler at the end of the method.
        If IsObjInitialized() = False Then
            Dim strErrMsg As String

            strErrMsg = ERROR_MSG_NOT_INITIALIZED
            Err.Raise(ScanProfileErrorConstants.spErrorObjectNotInitialized, "ScanProfile", ERROR_MSG_NOT_INITIALIZED)
        End If

        ' From here on, any error is logged and the function still returns the current dialog
        ' result through ErrorHandler_Exit.
        On Error GoTo ErrorHandler

        mblnInteractiveMode = True

        ' If the stored style is out of range, intDialogStyle keeps its default of 0, which is
        ' spDialogStyleApplyCancel.
        If IsValidDialogStyle(mintDialogStyle) = True Then
            intDialogStyle = mintDialogStyle
        End If

        frmCaller = New ScanProfileManagerForm
        frmCaller.AppPath = AppPath
        frmCaller.ErrorLogFileName = ErrorLogFileName
        frmCaller.DialogStyle = intDialogStyle
        ' Passing this object gives the form access to the Friend members that record the result
        ' and the chosen profile, such as DialogResult and SetProfileInfo.
        frmCaller.ProfileObject = Me
        frmCaller.Flags = Flags
        frmCaller.ShowDialog()

        ' Both a non-blank name and a known type are required. Apply with spTypeUnknown still
        ' returns Apply but leaves varProfileInfo as Nothing.
        If mintDialogResult = ScanProfileDialogResultEnum.spDialogResultApply Then
            If DomainScanFunctions.ISEmpty(Trim(mstrProfileName)) = False And _
               mintScanProfileType <> ScanProfileTypeEnum.spTypeUnknown Then

                ' varProfileInfo is typed Object, so the three members set below are resolved
                ' late-bound at run time.
                varProfileInfo = New ProfileInfo
                varProfileInfo.ProfileName = mstrProfileName
                varProfileInfo.profileType = mintScanProfileType
                varProfileInfo.IsDirty = mblnDirtyFlag

            End If

        End If

' Reached both on normal completion and after an error has been logged. On both paths the form is
' disposed and interactive mode is cleared.
ErrorHandler_Exit:
        ShowProfileMgrDialog = mintDialogResult
        If frmCaller IsNot Nothing Then frmCaller.Dispose()
        frmCaller = Nothing
        mblnInteractiveMode = False
        Exit Function

ErrorHandler:
        ' If no log file name is set, the error is not recorded anywhere and the caller only sees
        ' the returned result.
        If DomainScanFunctions.ISEmpty(mstrErrorLogPathFileName) = False Then
            DomainScanFunctions.WriteToLogFile(mstrErrorLogPathFileName, Err.Number, Err.Description, "ScanProfile", "ShowProfileMgrDialog", Nothing)
        End If

        Resume ErrorHandler_Exit
    End Function

    ''' <summary>
    ''' Opens the single-profile editor, either for a new profile or for an existing one. Arguments
    ''' are validated before the form is created, so a bad disposition, a blank name in edit mode or
    ''' an unknown profile raises to the caller. After the form closes, the outcome is read from the
    ''' shared fields in the same way as in ShowProfileMgrDialog.
    ''' </summary>
    Public Function InvokeDialog(ByVal creationDisposition As ScanProfileCreationDispositionEnum, ByVal strProfileName As String, _
                                    ByRef varProfileInfo As Object) As ScanProfileDialogResultEnum
        Dim blnProfileExists As Boolean
        Dim frmCaller As ScanProfileForm
        Dim strErrMsg As String

        Dim xlApp As Object = Nothing

        mintDialogResult = ScanProfileDialogResultEnum.spDialogResultCancel
        InvokeDialog = ScanProfileDialogResultEnum.spDialogResultCancel
        varProfileInfo = Nothing

        If IsObjInitialized() = False Then
            strErrMsg = ERROR_MSG_NOT_INITIALIZED
            Err.Raise(ScanProfileErrorConstants.spErrorObjectNotInitialized, "ScanProfile", ERROR_MSG_NOT_INITIALIZED)
        End If

        ' Anything other than 1 (create new) or 2 (edit existing) is rejected.
        If IsValidDispCreation(creationDisposition) = False Then
            strErrMsg = ERROR_MSG_INVALID_DISPOSITION
            Err.Raise(ScanProfileErrorConstants.spErrorInvalidArgument, "ScanProfile", strErrMsg)
        End If

        ' In create mode strProfileName is handed to the form without any checks, so it may be
        ' blank.
        If creationDisposition = ScanProfileCreationDispositionEnum.spDispositionEditExisting Then
            If DomainScanFunctions.ISEmpty(Trim(strProfileName)) = True Then
                strErrMsg = ERROR_MSG_INVALID_PROFILE_NAME
                Err.Raise(ScanProfileErrorConstants.spErrorInvalidArgument, "ScanProfile", strErrMsg)
            End If

            ' ScanProfileExists raises by itself when the object is not initialized, but that case
            ' has already been handled above.
            blnProfileExists = ScanProfileExists(strProfileName)
            If blnProfileExists = False Then
                strErrMsg = "The profile " & DomainScanFunctions.Quotes(strProfileName) & " was not found."
                Err.Raise(ScanProfileErrorConstants.spErrorProfileNotFound, "ScanProfile", strErrMsg)
            End If
        End If


        ' As in ShowProfileMgrDialog, only errors from this point on are trapped and logged; the
        ' validation raises above reach the caller.
        On Error GoTo ErrorHandler

        mblnInteractiveMode = True

        frmCaller = New ScanProfileForm
        frmCaller.AppPath = AppPath
        frmCaller.creationDisposition = creationDisposition
        frmCaller.ProfileName = strProfileName
        frmCaller.ErrorLogFileName = ErrorLogFileName
        frmCaller.Flags = Flags
        frmCaller.ProfileObject = Me
        frmCaller.ShowDialog()

        ' Same rule as the manager dialog: ProfileInfo is filled only when a named profile with a
        ' known type was applied.
        If mintDialogResult = ScanProfileDialogResultEnum.spDialogResultApply Then
            If DomainScanFunctions.ISEmpty(Trim(mstrProfileName)) = False And mintScanProfileType <> ScanProfileTypeEnum.spTypeUnknown Then
                varProfileInfo = New ProfileInfo
                varProfileInfo.ProfileName = mstrProfileName
                varProfileInfo.profileType = mintScanProfileType
                varProfileInfo.IsDirty = mblnDirtyFlag
            End If
        End If


' Shared exit for success and for trapped errors. The form is disposed, interactive mode is
' cleared and the last dialog result is returned.
ErrorHandler_Exit:
        If IsNothing(xlApp) = False Then
            xlApp = Nothing
        End If

        InvokeDialog = mintDialogResult
        If frmCaller IsNot Nothing Then frmCaller.Dispose()
        frmCaller = Nothing
        mblnInteractiveMode = False
        Exit Function

ErrorHandler:
        If DomainScanFunctions.ISEmpty(mstrErrorLogPathFileName) = False Then
            DomainScanFunctions.WriteToLogFile(mstrErrorLogPathFileName, Err.Number, Err.Description, "ScanProfile", "InvokeDialog", Nothing)
        End If

        Resume ErrorHandler_Exit
    End Function

    ''' <summary>
    ''' Stores the paths and the version, then makes sure two stores exist: the saved-profile store
    ''' and the host list store. The property setters raise on blank paths and nothing here traps
    ''' errors. Failures therefore reach the caller either as those raises or as
    ''' spErrorDatabaseCreationFailed.
    ''' </summary>
    Public Function Initialize(ByVal strAppPath As String, ByVal strLogFilePathName As String, Optional ByVal strProductVersionNumber As String = "") As Boolean
        Dim blnResult As Boolean
        Dim blnProfileTblAvailable As Boolean
        Dim blnServerTblAvailable As Boolean
        Dim strErrMsg As String

        blnResult = False
        blnProfileTblAvailable = False
        blnServerTblAvailable = False
        Initialize = False

        ' These assignments must come first, because IsObjInitialized and the logging in the
        ' create helpers read the fields they set.
        AppPath = strAppPath
        ErrorLogFileName = strLogFilePathName
        ProductVersion = strProductVersionNumber

        'Just checking for the ProfileTable
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            ' In MDB mode the store counts as present if Dir finds the file. The search includes
            ' hidden, read-only and system files, and Dir returns an empty string when nothing
            ' matches.
            If Len(Dir(mGlob.CurrentPath(SAVED_PROFILES_DATABASE_PATH_AND_NAME), FileAttribute.Hidden Or _
                FileAttribute.ReadOnly Or FileAttribute.System)) = 0 Then
                blnProfileTblAvailable = False
            Else
                blnProfileTblAvailable = True
            End If
        Else
            ' In SQL mode the check is for the header table inside the database named after this
            ' machine, so the database itself may exist without that table.
            blnProfileTblAvailable = DomainScanFunctions.CheckProfileTableExistence("NTFSSecurityAuditor-" & My.Computer.Name, mstrErrorLogPathFileName, "SCPRCOMPtblSavedProfiles")
        End If


        If blnProfileTblAvailable = False Then
            ' IIf evaluates both of its branches before choosing one, so mGlob.CurrentPath is
            ' called even in SQL mode. The chosen value is the MDB file path or the SQL database
            ' name.
            blnResult = CreateSavedProfilesDatabase(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, mGlob.CurrentPath(SAVED_PROFILES_DATABASE_PATH_AND_NAME), "NTFSSecurityAuditor-" & My.Computer.Name))
            If blnResult = False Then
                strErrMsg = ERROR_MSG_UNABLE_TO_CREATE_DB
                Err.Raise(ScanProfileErrorConstants.spErrorDatabaseCreationFailed, _
                    "ScanProfile", ERROR_MSG_UNABLE_TO_CREATE_DB)
            End If
        Else
            blnResult = True
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            ' The host list store is a separate Hosts.lst file in MDB mode. In SQL mode it lives
            ' in the same per-machine database as the profiles and is detected by its servers
            ' table.
            If Len(Dir(mGlob.CurrentPath("Hosts.lst"), FileAttribute.Hidden Or _
                FileAttribute.ReadOnly Or FileAttribute.System)) = 0 Then
                blnServerTblAvailable = False
            Else
                blnServerTblAvailable = True
            End If
        Else
            blnServerTblAvailable = DomainScanFunctions.CheckProfileTableExistence("NTFSSecurityAuditor-" & My.Computer.Name, mstrErrorLogPathFileName, "SCPRCOMPtblServers")
        End If


        ' In SQL mode the database already exists at this point, either found or created above, so
        ' CreateHostListDatabase takes its branch that only adds missing tables.
        If blnServerTblAvailable = False Then
            blnResult = CreateHostListDatabase(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, mGlob.CurrentPath("Hosts.lst"), "NTFSSecurityAuditor-" & My.Computer.Name))
            If blnResult = False Then
                strErrMsg = ERROR_MSG_UNABLE_TO_CREATE_DB
                Err.Raise(ScanProfileErrorConstants.spErrorDatabaseCreationFailed, _
                    "ScanProfile", ERROR_MSG_UNABLE_TO_CREATE_DB)
            End If
        Else
            blnResult = True
        End If


        ' Every path that reaches this line has blnResult True, because each failed create has
        ' already raised. Initialize therefore never returns False.
        Return blnResult

    End Function

    ''' <summary>
    ''' Saves a profile built from an explicit array of DOMAIN\HOST strings. Checks run in order:
    ''' initialization, a non-blank name, the type, then the array's variant type; a new profile
    ''' whose name already exists raises spErrorProfileAlreadyExists. Detail rows are written before
    ''' the header row, so a failed detail save raises before any header exists. In edit mode the
    ''' existing header is left as it was.
    ''' </summary>
    Public Function CreateProfileFromComputerList(ByVal strProfileName As String, ByVal profileType As ScanProfileTypeEnum, _
                        ByVal creationDisposition As ScanProfileCreationDispositionEnum, ByVal varComputerList As Object) As Boolean


        Dim blnResult As Boolean
        Dim blnValidArguments As Boolean
        Dim strErrMsg As String
        Dim errCreate As ScanProfileErrorConstants
        Dim strSavedProfilesDBPath As String
        Dim varRemarks As Object

        blnResult = False
        CreateProfileFromComputerList = False

        ' Check whether we have been initialized.
        If IsObjInitialized() = False Then
            strErrMsg = ERROR_MSG_NOT_INITIALIZED
            Err.Raise(ScanProfileErrorConstants.spErrorObjectNotInitialized, _
                "ScanProfile", strErrMsg)
        End If

        If DomainScanFunctions.ISEmpty(Trim(strProfileName)) Then
            strErrMsg = ERROR_MSG_INVALID_PROFILE_NAME
            Err.Raise(ScanProfileErrorConstants.spErrorInvalidArgument, _
                "ScanProfile", strErrMsg)
        End If

        ' Only the selected-list type is accepted here. The other types reach their own create
        ' methods through CreateProfileByType.
        If profileType <> ScanProfileTypeEnum.spTypeSelectedComputerList Then
            strErrMsg = ERROR_MSG_INVALID_PROFILE_TYPE
            Err.Raise(ScanProfileErrorConstants.spErrorInvalidArgument, _
                "ScanProfile", strErrMsg)
        End If

        ' Raises spErrorInvalidArgument unless varComputerList is an Object or String array, so
        ' blnValidArguments is True whenever execution continues past this line.
        blnValidArguments = IsValidProfileArguments(profileType, varComputerList)


        ' Same store selection as Initialize: the MDB file path, or the SQL database named after
        ' this machine.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            strSavedProfilesDBPath = mGlob.CurrentPath(SAVED_PROFILES_DATABASE_PATH_AND_NAME)
        Else
            strSavedProfilesDBPath = "NTFSSecurityAuditor-" & My.Computer.Name
        End If

        If blnValidArguments = True Then
            If creationDisposition = ScanProfileCreationDispositionEnum.spDispositionCreateNew Then
                If ScanProfileExists(strProfileName) = True Then
                    strErrMsg = "A Profile called " & DomainScanFunctions.Quotes(strProfileName) & " already exists."
                    Err.Raise(ScanProfileErrorConstants.spErrorProfileAlreadyExists, _
                    "ScanProfile", strErrMsg)
                End If

            End If

            ' SaveProfileDetailsInDB first deletes all detail rows with this profile name. That is
            ' why edit mode replaces the old list instead of adding to it.
            blnResult = SaveProfileDetailsInDB(strSavedProfilesDBPath, strProfileName, profileType, varComputerList, _
                                                                           Nothing, varRemarks)

            If blnResult = True Then
                If creationDisposition = ScanProfileCreationDispositionEnum.spDispositionCreateNew Then
                    ' Edit mode skips this step, so an edited profile keeps its original header
                    ' row, including the stored type and the version recorded when it was created.
                    blnResult = SaveProfileInDB(strSavedProfilesDBPath, strProfileName, profileType, _
                                    mstrProductVersionNumber, False)
                End If
            Else
                strErrMsg = ERROR_MSG_UNABLE_SAVE_PROFILE_DETAILS
                errCreate = ScanProfileErrorConstants.spErrorProfileSaveFailed
                Err.Raise(errCreate, _
                    "ScanProfile", strErrMsg)
            End If

        End If

        CreateProfileFromComputerList = blnResult
    End Function

    ''' <summary>
    ''' Saves an OS-filter profile. The with-domains type gets one detail row per selected domain,
    ''' and the without-domains type gets a single row with no domain; every row carries the OS
    ''' mask. Validation, the exists check and the details-before-header order are the same as in
    ''' CreateProfileFromComputerList.
    ''' </summary>
    Friend Function CreateProfileFromOsFilter(ByVal strProfileName As String, _
                                            ByVal profileType As ScanProfileTypeEnum, _
                                            ByVal creationDisposition As ScanProfileCreationDispositionEnum, _
                                            ByVal intOSVersionMask As Integer, _
                                            Optional ByVal varSelectedDomainList As Object = Nothing _
                                            ) As Boolean
        Dim blnResult As Boolean
        Dim blnValidArguments As Boolean
        Dim strErrMsg As String
        Dim errCreate As ScanProfileErrorConstants
        Dim strSavedProfilesDBPath As String
        Dim varRemarks As Object

        blnResult = False
        CreateProfileFromOsFilter = False

        ' Check whether we have been initialized.
        If IsObjInitialized() = False Then
            strErrMsg = ERROR_MSG_NOT_INITIALIZED
            Err.Raise(ScanProfileErrorConstants.spErrorObjectNotInitialized, _
                "ScanProfile", strErrMsg)
        End If

        If DomainScanFunctions.ISEmpty(Trim(strProfileName)) Then
            strErrMsg = ERROR_MSG_INVALID_PROFILE_NAME
            Err.Raise(ScanProfileErrorConstants.spErrorInvalidArgument, _
                "ScanProfile", strErrMsg)
        End If

        ' Both generic filter types pass this test. The mask, and for the with-domains type the
        ' domain list, are checked next.
        If (profileType <> ScanProfileTypeEnum.spTypeGenericOSFilterWithDomains) And _
           (profileType <> ScanProfileTypeEnum.spTypeGenericOSFilterWithoutDomains) Then
            strErrMsg = ERROR_MSG_INVALID_PROFILE_TYPE
            Err.Raise(ScanProfileErrorConstants.spErrorInvalidArgument, _
                "ScanProfile", strErrMsg)
        End If

        ' intOSVersionMask arrives here as an Integer variant, which IsValidProfileArguments
        ' accepts when it is zero or more; a negative mask raises spErrorInvalidArgument. For the
        ' with-domains type the domain list must also be a String or Object array with no
        ' backslash in any entry.
        blnValidArguments = IsValidProfileArguments(profileType, intOSVersionMask, varSelectedDomainList)

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            strSavedProfilesDBPath = mGlob.CurrentPath(SAVED_PROFILES_DATABASE_PATH_AND_NAME)
        Else
            strSavedProfilesDBPath = "NTFSSecurityAuditor-" & My.Computer.Name
        End If

        If blnValidArguments = True Then
            If creationDisposition = ScanProfileCreationDispositionEnum.spDispositionCreateNew Then
                If ScanProfileExists(strProfileName) = True Then
                    strErrMsg = "A Profile called " & DomainScanFunctions.Quotes(strProfileName) & " already exists."
                    Err.Raise(ScanProfileErrorConstants.spErrorProfileAlreadyExists, _
                              "ScanProfile", strErrMsg)
                End If
            End If

            ' The domain list travels in the additional argument. SaveProfileDetailsInDB forwards
            ' it to SaveOSTypeProfile only for the with-domains type.
            blnResult = SaveProfileDetailsInDB(strSavedProfilesDBPath, strProfileName, profileType, intOSVersionMask, _
                                               varSelectedDomainList, varRemarks)

            If blnResult = True Then
                If creationDisposition = ScanProfileCreationDispositionEnum.spDispositionCreateNew Then
                    blnResult = SaveProfileInDB(strSavedProfilesDBPath, strProfileName, profileType, _
                                    mstrProductVersionNumber, False)
                End If
            Else
                strErrMsg = ERROR_MSG_UNABLE_SAVE_PROFILE_DETAILS
                errCreate = ScanProfileErrorConstants.spErrorProfileSaveFailed
                Err.Raise(errCreate, _
                    "ScanProfile", strErrMsg)
            End If

        End If

        CreateProfileFromOsFilter = blnResult
    End Function

    ''' <summary>
    ''' Routes a create or edit to the method that handles the profile type. The same three variant
    ''' arguments mean different things depending on the type, as traced in the cases below.
    ''' </summary>
    Friend Function CreateProfileByType(ByVal strProfileName As String, ByVal profileType As ScanProfileTypeEnum, _
                       ByVal creationDisposition As ScanProfileCreationDispositionEnum, _
                       ByVal varComputerList As Object, _
                       ByVal varFilterInfo As Object, _
                       ByRef varRemark As Object) As Boolean
        Dim blnResult As Boolean = False
        Dim strErrMsg As String

        Select Case profileType
            ' Imported types pass varComputerList on as the data source string, stored with every
            ' row, and varRemark as the host collection whose entries are saved.
            Case ScanProfileTypeEnum.spTypeImportedComputerList
                blnResult = CreateImportedProfile(strProfileName, profileType, creationDisposition, varComputerList, _
                                                    varRemark)
            Case ScanProfileTypeEnum.spTypeSelectedComputerList
                blnResult = CreateProfileFromComputerList(strProfileName, profileType, _
                                creationDisposition, varComputerList)
            ' For the with-domains filter, varComputerList is handed over as the OS mask and
            ' varFilterInfo as the domain list. The without-domains case below passes only the
            ' mask.
            Case ScanProfileTypeEnum.spTypeGenericOSFilterWithDomains
                blnResult = CreateProfileFromOsFilter(strProfileName, profileType, _
                            creationDisposition, varComputerList, varFilterInfo)
            Case ScanProfileTypeEnum.spTypeGenericOSFilterWithoutDomains
                blnResult = CreateProfileFromOsFilter(strProfileName, profileType, creationDisposition, varComputerList)
            Case ScanProfileTypeEnum.spTypeImportedIPAddressList
                blnResult = CreateImportedProfile(strProfileName, profileType, creationDisposition, varComputerList, _
                                                    varRemark)
            ' spTypeUnknown and any value not listed raise here, so an unknown type never comes
            ' back as a plain False.
            Case Else
                strErrMsg = ERROR_MSG_INVALID_PROFILE_TYPE
                Err.Raise(ScanProfileErrorConstants.spErrorInvalidArgument, _
                    "ScanProfile", strErrMsg)

        End Select

        Return blnResult
    End Function

    ''' <summary>
    ''' Returns the computers a profile covers. List-based profiles read their stored rows.
    ''' OS-filter profiles enumerate the named domain live through the COM helper, filtered by the
    ''' stored OS mask. varEntriesRead receives the count, and most failures raise instead of
    ''' returning False.
    ''' </summary>
    Public Function GetProfileComputerList(ByVal strProfileName As String, _
                    ByVal strDomainName As String, _
                    ByRef varComputerList As Object, _
                    ByRef varEntriesRead As Object) As Boolean
        Dim blnResult As Boolean
        Dim strErrMsg As String
        Dim intOSMask As Integer
        Dim profileType As ScanProfileTypeEnum

        GetProfileComputerList = False
        blnResult = False
        ' Outputs are cleared first, so a raise further down leaves a count of zero and no stale
        ' list in the caller's variables.
        varEntriesRead = 0

        If Not (IsNothing(varComputerList)) Then varComputerList = Nothing

        ' Check whether we have been initialized.
        If IsObjInitialized() = False Then
            strErrMsg = ERROR_MSG_NOT_INITIALIZED
            Err.Raise(ScanProfileErrorConstants.spErrorObjectNotInitialized, _
                "ScanProfile", ERROR_MSG_NOT_INITIALIZED)
        End If

        If IsNothing(Trim(strProfileName)) Then
            strErrMsg = ERROR_MSG_INVALID_PROFILE_NAME
            Err.Raise(ScanProfileErrorConstants.spErrorInvalidArgument, _
                "ScanProfile", strErrMsg)
        End If


        ' Make sure that profile name exists. Note that an error will
        ' be raised if the profile name doesn't exist.
        If ScanProfileExists(strProfileName) = False Then
            strErrMsg = "The profile " & DomainScanFunctions.Quotes(strProfileName) & " was not found."
            Err.Raise(ScanProfileErrorConstants.spErrorProfileNotFound, _
                "ScanProfile", strErrMsg)
        End If

        '
        ' Get Profile Type
        '
        If GetProfileType(strProfileName, profileType) = True Then

            ' All three list-based types read the same detail columns. strDomainName narrows the
            ' rows to one domain; when it is Nothing, each entry is prefixed with its domain.
            If profileType = ScanProfileTypeEnum.spTypeSelectedComputerList Or _
               profileType = ScanProfileTypeEnum.spTypeImportedComputerList Or _
               profileType = ScanProfileTypeEnum.spTypeImportedIPAddressList Then

                blnResult = GetProfileSelectedComputerList(strProfileName, profileType, _
                             strDomainName, varComputerList, _
                             ScanConstants.ScanProfileAdditionalInfoTypeEnum.SP_ADDL_INFO_UNSPECIFIED)

                If blnResult = True Then
                    ' The list is zero-based, so UBound + 1 is the count. For example, three
                    ' computers give UBound 2 and report 3.
                    varEntriesRead = UBound(varComputerList) + 1
                Else
                    If IsNothing(Trim(strDomainName)) = True Then
                        strErrMsg = "Unable to retrieve computer list for" & _
                                    DomainScanFunctions.Quotes(strProfileName) & " profile."
                    Else
                        strErrMsg = "Unable to retrieve computer list for " & _
                                    DomainScanFunctions.Quotes(strDomainName) & " domain in " & _
                                    DomainScanFunctions.Quotes(strProfileName) & " profile."
                    End If
                    Err.Raise(ScanProfileErrorConstants.spErrorProfileComputerListReadFailed, _
                        "ScanProfile", strErrMsg)
                End If
            ElseIf profileType = ScanProfileTypeEnum.spTypeGenericOSFilterWithDomains Then

                ' Both OS-filter types need a domain name, because the live enumeration works on
                ' one domain at a time.
                If DomainScanFunctions.ISEmpty(strDomainName) = False Then

                    ' For the with-domains type the domain must be one of those saved in the
                    ' profile. The count query also matches the profile type, so rows stored under
                    ' another type do not count.
                    If IsDomainExistsInProfile(strProfileName, profileType, strDomainName) = True Then

                        If GetProfileOSVersionMaskFromDB(strProfileName, intOSMask) = True Then
                            ' A stored negative mask is refused before any enumeration. Zero and
                            ' above are passed to the helper unchanged.
                            If intOSMask >= 0 Then
                                blnResult = EnumerateDomain(strDomainName, varComputerList, _
                                                            varEntriesRead, intOSMask)
                            Else
                                strErrMsg = ERROR_MSG_INVALID_OS_MASK
                                Err.Raise(ScanProfileErrorConstants.spErrorInvalidArgument, _
                                    "ScanProfile", strErrMsg)
                            End If
                        Else
                            strErrMsg = "Unable to retrieve OS version mask for " & _
                                    DomainScanFunctions.Quotes(strProfileName) & " profile."
                            Err.Raise(ScanProfileErrorConstants.spErrorProfileOSVersionMaskReadFailed, _
                                    "ScanProfile", strErrMsg)
                        End If
                    Else

                        If IsNothing(Trim(strDomainName)) = True Then
                            strErrMsg = "Unable to retrieve computer list for" & _
                                        DomainScanFunctions.Quotes(strProfileName) & " profile."
                        Else
                            strErrMsg = "Unable to retrieve computer list for " & _
                                        DomainScanFunctions.Quotes(strDomainName) & " domain in " & _
                                        DomainScanFunctions.Quotes(strProfileName) & " profile."
                        End If
                        Err.Raise(ScanProfileErrorConstants.spErrorProfileComputerListReadFailed, _
                            "ScanProfile", strErrMsg)
                    End If
                Else
                    strErrMsg = ERROR_MSG_INVALID_DOMAIN_NAME
                    Err.Raise(ScanProfileErrorConstants.spErrorInvalidArgument, _
                        "ScanProfile", strErrMsg)
                End If

            ElseIf profileType = ScanProfileTypeEnum.spTypeGenericOSFilterWithoutDomains Then

                ' The without-domains type accepts any domain name, because its profile stores no
                ' domain list to check against.
                If DomainScanFunctions.ISEmpty(strDomainName) = False Then

                    If GetProfileOSVersionMaskFromDB(strProfileName, intOSMask) = True Then
                        If intOSMask >= 0 Then
                            blnResult = EnumerateDomain(strDomainName, varComputerList, _
                                                        varEntriesRead, intOSMask)
                        Else
                            strErrMsg = ERROR_MSG_INVALID_OS_MASK
                            Err.Raise(ScanProfileErrorConstants.spErrorInvalidArgument, _
                                "ScanProfile", strErrMsg)
                        End If
                    Else
                        strErrMsg = "Unable to retrieve OS version mask for " & _
                                DomainScanFunctions.Quotes(strProfileName) & " profile."
                        Err.Raise(ScanProfileErrorConstants.spErrorProfileOSVersionMaskReadFailed, _
                                "ScanProfile", strErrMsg)
                    End If
                Else
                    strErrMsg = ERROR_MSG_INVALID_DOMAIN_NAME
                    Err.Raise(ScanProfileErrorConstants.spErrorInvalidArgument, _
                        "ScanProfile", strErrMsg)
                End If

            End If
        End If

        ' False here means either that the profile type could not be read or that the live
        ' enumeration failed. The enumeration path returns False instead of raising.
        GetProfileComputerList = blnResult
    End Function

    ''' <summary>
    ''' Records the profile chosen in a dialog into the shared fields that the dialog methods later
    ''' turn into ProfileInfo. The mask is kept only for OS-filter types; every other type stores
    ''' -1. A caller can therefore tell a real mask (0 or more) from no mask at all.
    ''' </summary>
    Friend Sub SetProfileInfo(ByVal profileName As String, _
                ByVal profileType As ScanProfileTypeEnum, _
                ByVal isDirtyFlag As Boolean, ByVal intOSMask As Integer)
        mstrProfileName = profileName
        mintScanProfileType = profileType
        mintWindowsVersionMask = -1
        mblnDirtyFlag = isDirtyFlag

        If (profileType = ScanProfileTypeEnum.spTypeGenericOSFilterWithDomains) Or _
           (profileType = ScanProfileTypeEnum.spTypeGenericOSFilterWithoutDomains) Then
            mintWindowsVersionMask = intOSMask
        End If
    End Sub

    ''' <summary>
    ''' Copies the shared profile name to the caller's variable and reports the outcome through the
    ''' Boolean result.
    ''' </summary>
    Friend Function GetProfileName(ByRef strProfileName As String) As Boolean
        If Not (IsNothing(Trim(mstrProfileName))) Then
            strProfileName = mstrProfileName
            GetProfileName = True
        Else
            strProfileName = Nothing
            GetProfileName = False
        End If
    End Function

    ''' <summary>
    ''' Reads a profile's stored settings into loosely typed outputs whose meaning depends on the
    ''' type. varOSMask receives the mask for OS-filter types, the data source name for imported
    ''' types, or the DOMAIN\HOST array for a selected list. varDataSource receives the domain list,
    ''' but only for the with-domains type and only when the caller supplied it; its default is the
    ''' string "Nothing", which marks an omitted argument.
    ''' </summary>
    Friend Function GetProfileSettings(ByVal profileName As String, ByRef profileType As ScanProfileTypeEnum, _
                          ByRef varOSMask As Object, Optional ByRef varDataSource As Object = "Nothing") As Boolean
        Dim intTempOSMask As Integer

        ' Raises from GetProfileType, such as an unknown profile or an uninitialized object, are
        ' trapped here, logged and turned into a False result.
        On Error GoTo ErrorHandler

        Dim blnResult As Boolean
        Dim strTemp As String = ""

        blnResult = False

        If IsNothing(profileName) = False Then
            If GetProfileType(profileName, profileType) = True Then
                Select Case profileType
                    Case ScanProfileTypeEnum.spTypeGenericOSFilterWithDomains, _
                         ScanProfileTypeEnum.spTypeGenericOSFilterWithoutDomains

                        blnResult = GetProfileOSVersionMaskFromDB(profileName, intTempOSMask)
                        ' The mask is copied out even when the read failed. In that case it holds
                        ' the 0 that GetProfileOSVersionMaskFromDB sets before querying.
                        varOSMask = intTempOSMask

                        If profileType = ScanProfileTypeEnum.spTypeGenericOSFilterWithDomains Then
                            If blnResult = True Then
                                ' Comparing against the literal default value tells an omitted
                                ' argument apart from one the caller passed.
                                If Not ("Nothing".Equals(varDataSource)) Then
                                    blnResult = GetProfileSelectedDomainList(profileName, varDataSource)
                                End If
                            End If
                        End If

                    Case ScanProfileTypeEnum.spTypeImportedComputerList
                        If GetProfileDataSourceName(profileName, strTemp) = True Then
                            varOSMask = strTemp
                            blnResult = True
                        End If

                    Case ScanProfileTypeEnum.spTypeSelectedComputerList
                        ' Passing Nothing as the domain name makes each entry come back in the
                        ' DOMAIN\HOST form.
                        blnResult = GetProfileSelectedComputerList(profileName, profileType, _
                                        Nothing, varOSMask, ScanConstants.ScanProfileAdditionalInfoTypeEnum.SP_ADDL_INFO_UNSPECIFIED)

                    Case ScanProfileTypeEnum.spTypeImportedIPAddressList
                        If GetProfileDataSourceName(profileName, strTemp) = True Then
                            varOSMask = strTemp
                            blnResult = True
                        End If
                End Select
            End If
        End If

ErrorHandler_Exit:
        GetProfileSettings = blnResult
        Exit Function

ErrorHandler:
        If DomainScanFunctions.ISEmpty(mstrErrorLogPathFileName) = False Then
            DomainScanFunctions.WriteToLogFile(mstrErrorLogPathFileName, Err.Number, Err.Description, "ScanProfile", "GetProfileSettings", Nothing)
        End If

        Resume ErrorHandler_Exit
    End Function

    ''' <summary>
    ''' Asks the COM helper for the computers of one domain that match the OS mask. The helper fills
    ''' varComputerList and varEntriesRead directly. Any COM or late-binding error is logged and
    ''' reported as False, and varComputerList is cleared beforehand.
    ''' </summary>
    Friend Function EnumerateDomain(ByVal strDomainName As String, ByRef varComputerList As Object, ByRef varEntriesRead As Object, ByVal intOSMask As Integer) As Boolean

        On Error GoTo ErrorHandler

        Dim blnResult As Boolean = False
        Dim xlApp As Object

        If Not (IsNothing(varComputerList)) Then varComputerList = Nothing

        ' A helper instance is created by ProgID on each call and dropped at the exit label, so no
        ' instance is kept between calls.
        xlApp = CreateObject("NTFSSecurityAuditorDomainScannerHelper.ScanProfileHelper")

        If DomainScanFunctions.ISEmpty(mstrErrorLogPathFileName) = False Then
            xlApp.ErrorLogFileName = mstrErrorLogPathFileName
        End If

        xlApp.GetComputerList(strDomainName, varEntriesRead, varComputerList, intOSMask)

        ' Success is assumed once GetComputerList returns without raising; its own return value is
        ' not inspected.
        blnResult = True

ErrorHandler_Exit:
        xlApp = Nothing
        EnumerateDomain = blnResult
        Exit Function

ErrorHandler:
        If DomainScanFunctions.ISEmpty(mstrErrorLogPathFileName) = False Then
            DomainScanFunctions.WriteToLogFile(mstrErrorLogPathFileName, Err.Number, Err.Description, "ScanProfile", "EnumerateDomain", Nothing)
        End If

        blnResult = False
        Resume ErrorHandler_Exit
    End Function

    ''' <summary>
    ''' Lists domains through the same COM helper. Unlike EnumerateDomain, this method returns the
    ''' helper's own Boolean result, and any error is logged and returned as False.
    ''' </summary>
    Friend Function GetDomains(ByRef varDomainList As Object, ByRef varEntriesRead As Object) As Boolean

        On Error GoTo ErrorHandler

        Dim blnResult As Boolean = False
        Dim xlApp As Object

        xlApp = CreateObject("NTFSSecurityAuditorDomainScannerHelper.ScanProfileHelper")

        If DomainScanFunctions.ISEmpty(mstrErrorLogPathFileName) = False Then
            xlApp.ErrorLogFileName = mstrErrorLogPathFileName
        End If

        blnResult = xlApp.GetDomainList(varDomainList, varEntriesRead)

ErrorHandler_Exit:
        GetDomains = blnResult
        xlApp = Nothing
        Exit Function

ErrorHandler:
        If DomainScanFunctions.ISEmpty(mstrErrorLogPathFileName) = False Then
            DomainScanFunctions.WriteToLogFile(mstrErrorLogPathFileName, Err.Number, Err.Description, "ScanProfile", "GetDomains", Nothing)
        End If

        blnResult = False
        Resume ErrorHandler_Exit
    End Function

    ''' <summary>
    ''' Checked wrapper around GetProfileOSVersionMaskFromDB. It raises when the object is not
    ''' initialized or the profile is missing; otherwise it returns whether the mask was read.
    ''' </summary>
    Friend Function ReadProfileOsVersionMask(ByVal strProfileName As String, ByRef intOSVersionMask As Integer) As Boolean
        Dim blnResult As Boolean
        Dim strErrMsg As String

        blnResult = False

        If IsObjInitialized() = True Then
            If Not (IsNothing(Trim(strProfileName))) Then
                If ScanProfileExists(strProfileName) = True Then
                    blnResult = GetProfileOSVersionMaskFromDB(strProfileName, intOSVersionMask)
                Else
                    strErrMsg = "The " & DomainScanFunctions.Quotes(strProfileName) & " was not found."
                    Err.Raise(ScanProfileErrorConstants.spErrorProfileNotFound, _
                        "ScanProfile", strErrMsg)
                End If
            Else
                strErrMsg = ERROR_MSG_INVALID_PROFILE_NAME
                Err.Raise(ScanProfileErrorConstants.spErrorInvalidArgument, _
                    "ScanProfile", strErrMsg)
            End If
        Else
            'Object is not initialized
            strErrMsg = ERROR_MSG_NOT_INITIALIZED
            Err.Raise(ScanProfileErrorConstants.spErrorObjectNotInitialized, _
                        "ScanProfile", strErrMsg)
        End If

        ReadProfileOsVersionMask = blnResult
    End Function

    ''' <summary>
    ''' Reads a profile's OS mask from the detail table. Every detail row written by
    ''' SaveOSTypeProfile carries the same mask, so DISTINCT collapses them and only the first row
    ''' is used. A missing profile or a NULL mask leaves the mask at 0 and returns False.
    ''' </summary>
    Private Function GetProfileOSVersionMaskFromDB(ByVal strProfileName As String, ByRef intOSVersionMask As Integer) As Boolean
        On Error GoTo ErrorHandler
        Dim blnResult As Boolean
        Dim blnResult2 As Boolean
        Dim conn As Object = Nothing
        Dim rs As Object = Nothing
        Dim strDBPath As String

        blnResult2 = False
        Dim blnResult3 As Boolean = False
        blnResult = False
        intOSVersionMask = 0

        ' The MDB and SQL paths differ only in their connection helper, table prefix and recordset
        ' helper. The same branching repeats in each database method of this class.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            strDBPath = mGlob.CurrentPath(SAVED_PROFILES_DATABASE_PATH_AND_NAME)
            blnResult2 = mGlob.OpenConnection(conn, strDBPath)
        Else
            strDBPath = "NTFSSecurityAuditor-" & My.Computer.Name
            blnResult2 = mGlob.OpenDBConnectionEx(conn, strDBPath)
        End If

        If blnResult2 = True Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ' The profile name is embedded through SqlLiteral, so a name that contains a
                ' single quote still forms a valid string literal.
                blnResult3 = mGlob.OpenRecordSet(rs, "SELECT DISTINCT([OS Type Mask]) " & _
                        "FROM [tblSavedProfileDetails] WHERE [Profile Name]=" & SqlLiteral(strProfileName), _
                        conn, mGlob.CursorTypeEnum.adOpenForwardOnly, _
                        mGlob.LockTypeEnum.adLockReadOnly, mGlob.CursorLocationEnum.adUseClient)
            Else
                blnResult3 = mGlob.OpenRecordsetEx(conn, rs, "SELECT DISTINCT([OS Type Mask]) " & _
                        "FROM [SCPRCOMPtblSavedProfileDetails] WHERE [Profile Name]=" & SqlLiteral(strProfileName))

            End If

            If blnResult3 = True Then
                If Not rs.EOF Then
                    If Not (IsDBNull(rs("OS Type Mask").Value)) Then
                        intOSVersionMask = rs("OS Type Mask").Value
                        blnResult = True
                    End If
                End If

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mGlob.CloseRecordset(rs)
                Else
                    mGlob.CloseRecordsetEx(rs)
                End If

            End If

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(conn)
            Else
                mGlob.CloseDBConnectionEx(conn)
            End If

        End If

' On the normal path the recordset and connection were already closed above. This block repeats
' the closing for objects still set, which covers the error path where those lines were skipped.
ErrorHandler_Exit:
        GetProfileOSVersionMaskFromDB = blnResult
        If rs IsNot Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseRecordset(rs)
            Else
                mGlob.CloseRecordsetEx(rs)
            End If
        End If

        If conn IsNot Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(conn)
            Else
                mGlob.CloseDBConnectionEx(conn)
            End If
        End If

        Exit Function

ErrorHandler:

        If DomainScanFunctions.ISEmpty(mstrErrorLogPathFileName) = False Then
            ' The log entry is written under the name GetProfileOSVersionMask, so search the log
            ' for that name.
            DomainScanFunctions.WriteToLogFile(mstrErrorLogPathFileName, Err.Number, Err.Description, "ScanProfile", "GetProfileOSVersionMask", Nothing)
        End If

        Resume ErrorHandler_Exit

    End Function

    ''' <summary>
    ''' Returns the [Data Source] value from a profile's detail rows. For imported profiles,
    ''' SaveImportedComputerList writes the same source on every row, so any one row is enough.
    ''' </summary>
    Private Function GetProfileDataSourceName(ByVal strProfileName As String, ByRef strDataSourceName As String) As Boolean
        On Error GoTo ErrorHandler
        Dim blnResult As Boolean
        Dim blnResult2 As Boolean
        Dim conn As Object = Nothing
        Dim rs As Object = Nothing
        Dim strDBPath As String

        blnResult2 = False
        Dim blnResult3 As Boolean = False
        blnResult = False
        strDataSourceName = Nothing

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            strDBPath = mGlob.CurrentPath(SAVED_PROFILES_DATABASE_PATH_AND_NAME)
            blnResult2 = mGlob.OpenConnection(conn, strDBPath)
        Else
            strDBPath = "NTFSSecurityAuditor-" & My.Computer.Name
            blnResult2 = mGlob.OpenDBConnectionEx(conn, strDBPath)
        End If

        If blnResult2 = True Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                blnResult3 = mGlob.OpenRecordSet(rs, "SELECT [Data Source] " & _
                        "FROM [tblSavedProfileDetails] WHERE [Profile Name]=" & SqlLiteral(strProfileName), _
                        conn, mGlob.CursorTypeEnum.adOpenForwardOnly, _
                        mGlob.LockTypeEnum.adLockReadOnly, mGlob.CursorLocationEnum.adUseClient)
            Else
                blnResult3 = mGlob.OpenRecordsetEx(conn, rs, "SELECT [Data Source] " & _
                        "FROM [SCPRCOMPtblSavedProfileDetails] WHERE [Profile Name]=" & SqlLiteral(strProfileName))
            End If

            If blnResult3 = True Then
                If Not rs.EOF Then
                    ' The query has no ORDER BY, so whichever row comes first supplies the value;
                    ' this is only reliable because all rows hold the same source.
                    strDataSourceName = rs("Data Source").Value
                    blnResult = True
                End If

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mGlob.CloseRecordset(rs)
                Else
                    mGlob.CloseRecordsetEx(rs)
                End If
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(conn)
            Else
                mGlob.CloseDBConnectionEx(conn)
            End If

        End If

ErrorHandler_Exit:
        GetProfileDataSourceName = blnResult
        If rs IsNot Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseRecordset(rs)
            Else
                mGlob.CloseRecordsetEx(rs)
            End If
        End If

        If conn IsNot Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(conn)
            Else
                mGlob.CloseDBConnectionEx(conn)
            End If
        End If

        Exit Function

ErrorHandler:

        If DomainScanFunctions.ISEmpty(mstrErrorLogPathFileName) = False Then
            DomainScanFunctions.WriteToLogFile(mstrErrorLogPathFileName, Err.Number, Err.Description, "ScanProfile", "GetProfileDataSourceName", Nothing)
        End If

        Resume ErrorHandler_Exit

    End Function

    Private Function GetProfileSelectedComputerList(ByVal strProfileName As String, ByVal profileType As ScanProfileTypeEnum, _
                                            ByVal strDomainName As String, ByRef varComputerList As Object, _
                                            ByVal additionalInfo As ScanConstants.ScanProfileAdditionalInfoTypeEnum) As Boolean
        Dim blnAppendIPAddress As Boolean

        On Error GoTo ErrorHandler

        Dim blnNullDomainName As Boolean
        Dim blnResult As Boolean
        Dim blnResult2 As Boolean
        Dim intIndex As Integer
        Dim conn As Object = Nothing
        Dim rs As Object = Nothing

        blnResult = False
        Dim blnResult3 As Boolean = False
        Dim strTemp As String
        Dim strDBPath As String
        Dim strSQL As String
        Dim ProfileTblNme As String = String.Empty
        blnResult2 = False
        intIndex = 0

        ' Make sure the output buffer is cleared.
        If IsNothing(varComputerList) = False Then
            varComputerList = Nothing
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            strDBPath = mGlob.CurrentPath(SAVED_PROFILES_DATABASE_PATH_AND_NAME)
            ProfileTblNme = "[tblSavedProfileDetails]"
        Else
            strDBPath = "NTFSSecurityAuditor-" & My.Computer.Name
            ProfileTblNme = "[SCPRCOMPtblSavedProfileDetails]"
        End If

        strSQL = "SELECT [Domain Name], [Host Name], [IP Address] " & _
                 "FROM " & ProfileTblNme & " " & _
                 "WHERE [Profile Name]=" & SqlLiteral(strProfileName)

        ' Only Nothing switches the domain filter off. Any string, including a blank one, is added
        ' as an equality condition.
        If IsNothing(strDomainName) = False Then
            strSQL = strSQL & " AND [Domain Name] = " & SqlLiteral(strDomainName)
            blnNullDomainName = False
        Else
            blnNullDomainName = True
        End If

        ' The And mask isolates the SP_ADDL_INFO_IPADDRESS bit. For the other profile types the
        ' flag is never set, so no suffix is added.
        If profileType = ScanProfileTypeEnum.spTypeImportedIPAddressList Then
            If (additionalInfo And ScanConstants.ScanProfileAdditionalInfoTypeEnum.SP_ADDL_INFO_IPADDRESS) = ScanConstants.ScanProfileAdditionalInfoTypeEnum.SP_ADDL_INFO_IPADDRESS Then
                blnAppendIPAddress = True
            Else
                blnAppendIPAddress = False
            End If
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            blnResult = mGlob.OpenConnection(conn, strDBPath)
        Else
            blnResult = mGlob.OpenDBConnectionEx(conn, strDBPath)
        End If

        If blnResult = True Then

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                blnResult3 = mGlob.OpenRecordSet(rs, strSQL, conn, mGlob.CursorTypeEnum.adOpenForwardOnly, _
                            mGlob.LockTypeEnum.adLockReadOnly, mGlob.CursorLocationEnum.adUseClient)
            Else
                ' A client-side cursor is used on both backends so that RecordCount is known
                ' before the loop and can size the array.
                blnResult3 = mGlob.OpenRecordsetExWithLocation(conn, rs, strSQL, mGlob.CursorLocationEnum.adUseClient)
            End If


            If blnResult3 = True Then

                If Not rs.EOF Then
                    ' Sized from RecordCount; for example, three rows give indices 0 to 2, filled
                    ' in read order.
                    ReDim varComputerList(rs.RecordCount - 1)

                    Do While Not rs.EOF

                        If blnNullDomainName = True Then
                            strTemp = rs("Domain Name").Value & "\" & rs("Host Name").Value
                        Else
                            strTemp = rs("Host Name").Value
                        End If

                        If blnAppendIPAddress = True Then
                            strTemp = strTemp & " [" & rs("IP Address").Value & "]"
                        End If

                        varComputerList(intIndex) = strTemp
                        intIndex = intIndex + 1

                        rs.MoveNext()
                    Loop

                    ' Set only when rows were found, so an existing profile with no rows for the
                    ' requested domain returns False.
                    blnResult2 = True
                End If


                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mGlob.CloseRecordset(rs)
                Else
                    mGlob.CloseRecordsetEx(rs)
                End If
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(conn)
            Else
                mGlob.CloseDBConnectionEx(conn)
            End If
        End If


ErrorHandler_Exit:
        GetProfileSelectedComputerList = blnResult2

        If rs IsNot Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseRecordset(rs)
            Else
                mGlob.CloseRecordsetEx(rs)
            End If
        End If

        If conn IsNot Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(conn)
            Else
                mGlob.CloseDBConnectionEx(conn)
            End If
        End If


        Exit Function

ErrorHandler:

        If DomainScanFunctions.ISEmpty(mstrErrorLogPathFileName) = False Then
            DomainScanFunctions.WriteToLogFile(mstrErrorLogPathFileName, Err.Number, Err.Description, "ScanProfile", "GetProfileSelectedComputerList", Nothing)
        End If

        Resume ErrorHandler_Exit
    End Function

    ''' <summary>
    ''' Accepts exactly the two disposition values, 1 and 2.
    ''' </summary>
    Private Function IsValidDispCreation(ByVal intDisp As ScanProfileCreationDispositionEnum) As Boolean
        If (intDisp <> ScanProfileCreationDispositionEnum.spDispositionCreateNew) And _
            (intDisp <> ScanProfileCreationDispositionEnum.spDispositionEditExisting) Then
            IsValidDispCreation = False
        Else
            IsValidDispCreation = True
        End If
    End Function

    ''' <summary>
    ''' Accepts a domain array only if no entry contains a backslash, because a backslash marks the
    ''' DOMAIN\HOST form used for computers. Nothing fails; an empty array passes, because its
    ''' UBound of -1 skips the loop.
    ''' </summary>
    Private Function IsValidDomainList(ByRef varDomainList As Object) As Boolean
        On Error GoTo ErrorHandler
        Dim blnResult As Boolean
        Dim intIndex As Integer

        blnResult = False
        IsValidDomainList = False

        If IsNothing(varDomainList) Then
            Exit Function
        End If

        blnResult = True

        ' UBound works on the late-bound array here. A non-array value makes it raise, and the
        ' handler then logs the error and returns False.
        For intIndex = 0 To UBound(varDomainList)
            If InStr(varDomainList(intIndex), "\") > 0 Then
                blnResult = False
                Exit For
            End If
        Next

ErrorHandler_Exit:
        IsValidDomainList = blnResult
        Exit Function

ErrorHandler:
        If DomainScanFunctions.ISEmpty(mstrErrorLogPathFileName) = False Then
            DomainScanFunctions.WriteToLogFile(mstrErrorLogPathFileName, Err.Number, Err.Description, "ScanProfile", "IsValidDomainList", Nothing)
        End If

        blnResult = False

        Resume ErrorHandler_Exit
    End Function

    ''' <summary>
    ''' Mirror of IsValidDomainList: every entry must contain a backslash. "CORP\PC1" passes, while
    ''' a single "PC1" anywhere fails the whole list.
    ''' </summary>
    Private Function IsValidComputerList(ByRef varComputerList As Object) As Boolean
        On Error GoTo ErrorHandler
        Dim blnResult As Boolean
        Dim intIndex As Integer

        blnResult = False
        IsValidComputerList = False

        If IsNothing(varComputerList) = True Then
            Exit Function
        End If

        blnResult = True

        For intIndex = 0 To UBound(varComputerList)
            If InStr(varComputerList(intIndex), "\") = 0 Then
                blnResult = False
                Exit For
            End If
        Next

ErrorHandler_Exit:
        IsValidComputerList = blnResult
        Exit Function

ErrorHandler:
        If DomainScanFunctions.ISEmpty(mstrErrorLogPathFileName) = False Then
            DomainScanFunctions.WriteToLogFile(mstrErrorLogPathFileName, Err.Number, Err.Description, "ScanProfile", "IsValidComputerList", Nothing)
        End If
        blnResult = False

        Resume ErrorHandler_Exit
    End Function

    ''' <summary>
    ''' Accepts only the three defined dialog styles, 0 to 2.
    ''' </summary>
    Private Function IsValidDialogStyle(ByVal intDialogStyle As ScanProfileDialogStyleEnum) As Boolean
        If (intDialogStyle <> ScanProfileDialogStyleEnum.spDialogStyleApplyCancel) And _
            (intDialogStyle <> ScanProfileDialogStyleEnum.spDialogStyleClose) And _
            (intDialogStyle <> ScanProfileDialogStyleEnum.spDialogStyleOKCancel) Then
            IsValidDialogStyle = False
        Else
            IsValidDialogStyle = True
        End If
    End Function

    ''' <summary>
    ''' True for the five concrete profile types; spTypeUnknown and out-of-range values give False.
    ''' </summary>
    Private Function IsValidProfileType(ByVal profileType As ScanProfileTypeEnum) As Boolean
        Select Case profileType
            Case ScanProfileTypeEnum.spTypeGenericOSFilterWithDomains, _
                    ScanProfileTypeEnum.spTypeGenericOSFilterWithoutDomains, _
                    ScanProfileTypeEnum.spTypeImportedComputerList, _
                    ScanProfileTypeEnum.spTypeSelectedComputerList, _
                    ScanProfileTypeEnum.spTypeImportedIPAddressList

                IsValidProfileType = True

            Case Else
                IsValidProfileType = False
        End Select
    End Function

    ''' <summary>
    ''' Checks that the loosely typed argument fits the profile type, and raises
    ''' spErrorInvalidArgument with a specific message when it does not. It works on VarType codes.
    ''' An OS mask must be a Short or Integer of zero or more, a computer or domain list must be an
    ''' Object or String array, and an imported source must be a String or Object. Unlisted types,
    ''' such as spTypeUnknown and the IP-list type, fall through and return False without raising.
    ''' </summary>
    Private Function IsValidProfileArguments(ByRef intProfileType As ScanProfileTypeEnum, _
                ByRef varAdditional As Object, Optional ByRef varDomainList As Object = Nothing) As Boolean
        Dim blnResult As Boolean
        Dim varTypeCode As Microsoft.VisualBasic.VariantType
        Dim intVarAddInfoType As Microsoft.VisualBasic.VariantType

        IsValidProfileArguments = False
        intVarAddInfoType = VarType(varAdditional)

        If (intProfileType = ScanProfileTypeEnum.spTypeGenericOSFilterWithDomains) Or _
            (intProfileType = ScanProfileTypeEnum.spTypeGenericOSFilterWithoutDomains) Then
            '
            ' These are generic profiles. We should see the OS Version mask as a valid
            ' value in the varAdditional argument.
            '
            blnResult = False
            ' A Long or Double mask is refused even when its value is in range, because only the
            ' Short and Integer codes are accepted.
            If (intVarAddInfoType = VariantType.Short) Or (intVarAddInfoType = VariantType.Integer) Then

                If varAdditional >= 0 Then
                    blnResult = True
                End If

            End If

            If blnResult = False Then
                Err.Raise(ScanProfileErrorConstants.spErrorInvalidArgument, _
                            "ScanProfile", ERROR_MSG_INVALID_OSTYPE_MASK_VALUE)
            End If

            If intProfileType = ScanProfileTypeEnum.spTypeGenericOSFilterWithDomains Then
                If blnResult = True Then
                    '
                    ' OK. Now validate the domain list argument.
                    '

                    blnResult = False
                    varTypeCode = VarType(varDomainList)

                    ' An array's code is its element code plus VariantType.Array (8192), so a
                    ' String() reports 8200 and an Object() reports 8201.
                    If (varTypeCode = VariantType.Array + VariantType.Object) _
                            Or (varTypeCode = VariantType.Array + VariantType.String) Then
                        blnResult = IsValidDomainList(varDomainList)

                    End If

                End If

                If blnResult = False Then
                    Err.Raise(ScanProfileErrorConstants.spErrorInvalidArgument, _
                                "ScanProfile", ERROR_MSG_INVALID_DOMAIN_LIST)
                End If
            End If

        ElseIf intProfileType = ScanProfileTypeEnum.spTypeSelectedComputerList Then
            If (intVarAddInfoType = VariantType.Array + VariantType.Object) _
                Or (intVarAddInfoType = VariantType.Array + VariantType.String) Then
                blnResult = True
            Else
                blnResult = False

                Err.Raise(ScanProfileErrorConstants.spErrorInvalidArgument, _
                            "ScanProfile", ERROR_MSG_INVALID_ARGUMENT_COMPUTER_LIST)
            End If
        ElseIf intProfileType = ScanProfileTypeEnum.spTypeImportedComputerList Then
            ' For imported computer lists the argument is the source file name, expected as a
            ' String.
            If (intVarAddInfoType = VariantType.String) Or (intVarAddInfoType = VariantType.Object) Then
                blnResult = True
            Else
                blnResult = False

                Err.Raise(ScanProfileErrorConstants.spErrorInvalidArgument, _
                    "ScanProfile", ERROR_MSG_INVALID_INPUT_FILE_NAME)
            End If

        End If

        IsValidProfileArguments = blnResult
    End Function

    ''' <summary>
    ''' Public type lookup. Unlike GetProfileTypeFromDB, it raises when the object is not
    ''' initialized or the profile is missing. It returns spTypeUnknown with False only when the
    ''' header row cannot be read.
    ''' </summary>
    Public Function GetProfileType(ByVal strProfileName As String, ByRef profileType As ScanProfileTypeEnum) As Boolean
        Dim blnResult As Boolean
        Dim strErrMsg As String

        GetProfileType = False
        blnResult = False
        profileType = ScanProfileTypeEnum.spTypeUnknown

        ' Make sure that we are initialized.
        If IsObjInitialized() = False Then
            strErrMsg = ERROR_MSG_NOT_INITIALIZED
            Err.Raise(ScanProfileErrorConstants.spErrorObjectNotInitialized, _
                "ScanProfile", ERROR_MSG_NOT_INITIALIZED)
        End If

        If IsNothing(Trim(strProfileName)) Then
            strErrMsg = ERROR_MSG_INVALID_PROFILE_NAME
            Err.Raise(ScanProfileErrorConstants.spErrorInvalidArgument, _
                "ScanProfile", strErrMsg)
        End If

        ' Make sure that profile name exists. Note that an error will
        ' be raised if the profile name doesn't exist.
        If ScanProfileExists(strProfileName) = False Then
            strErrMsg = "The profile " & DomainScanFunctions.Quotes(strProfileName) & " was not found."
            Err.Raise(ScanProfileErrorConstants.spErrorProfileNotFound, _
                "ScanProfile", strErrMsg)
        End If

        blnResult = GetProfileTypeFromDB(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, mGlob.CurrentPath(SAVED_PROFILES_DATABASE_PATH_AND_NAME), "NTFSSecurityAuditor-" & My.Computer.Name), strProfileName, profileType)

        GetProfileType = blnResult
    End Function

    ''' <summary>
    ''' Reads the [Profile Type] value of one profile's header row from the given store. Errors are
    ''' logged and leave spTypeUnknown with a False result.
    ''' </summary>
    Private Function GetProfileTypeFromDB(ByVal strDBPath As String, ByVal strProfileName As String, ByRef profileType As ScanProfileTypeEnum) As Boolean
        On Error GoTo ErrorHandler
        Dim blnResult As Boolean
        Dim blnResult2 As Boolean
        Dim conn As Object = Nothing
        Dim rs As Object = Nothing

        blnResult2 = False
        Dim blnResult3 As Boolean = False
        GetProfileTypeFromDB = False
        blnResult = False
        profileType = ScanProfileTypeEnum.spTypeUnknown

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            blnResult2 = mGlob.OpenConnection(conn, strDBPath)
        Else
            blnResult2 = mGlob.OpenDBConnectionEx(conn, strDBPath)
        End If

        If blnResult2 = True Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                blnResult3 = mGlob.OpenRecordSet(rs, "SELECT [Profile Type] FROM [tblSavedProfiles] WHERE [Profile Name]=" & SqlLiteral(strProfileName), _
                                conn, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockPessimistic, _
                                mGlob.CursorLocationEnum.adUseClient)
            Else
                blnResult3 = mGlob.OpenRecordsetEx(conn, rs, "SELECT [Profile Type] FROM [SCPRCOMPtblSavedProfiles] WHERE [Profile Name]=" & SqlLiteral(strProfileName))
            End If

            If blnResult3 = True Then
                If Not rs.EOF Then
                    ' The column value is assigned straight to the enum, so a stored number
                    ' outside the enum passes through unchanged.
                    profileType = rs("Profile Type").Value
                    blnResult = True
                End If

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mGlob.CloseRecordset(rs)
                Else
                    mGlob.CloseRecordsetEx(rs)
                End If
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(conn)
            Else
                mGlob.CloseDBConnectionEx(conn)
            End If
        End If

ErrorHandler_Exit:
        GetProfileTypeFromDB = blnResult

        If rs IsNot Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseRecordset(rs)
            Else
                mGlob.CloseRecordsetEx(rs)
            End If
        End If

        If conn IsNot Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(conn)
            Else
                mGlob.CloseDBConnectionEx(conn)
            End If

        End If

        Exit Function

ErrorHandler:
        If DomainScanFunctions.ISEmpty(mstrErrorLogPathFileName) = False Then
            DomainScanFunctions.WriteToLogFile(mstrErrorLogPathFileName, Err.Number, Err.Description, "ScanProfile", "GetProfileTypeFromDB", Nothing)
        End If

        blnResult = False
        Resume ErrorHandler_Exit

    End Function

    ''' <summary>
    ''' Removes a profile's header and detail rows after checking initialization and existence. A
    ''' missing profile raises spErrorProfileNotFound instead of returning False.
    ''' </summary>
    Public Function DeleteProfile(ByVal strProfileName As String) As Boolean
        Dim strErrMsg As String
        Dim blnResult As Boolean

        blnResult = False

        If IsObjInitialized() = True Then
            If IsNothing(strProfileName) = False Then
                If ScanProfileExists(strProfileName) = True Then
                    blnResult = DeleteProfileFromDB(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, mGlob.CurrentPath(SAVED_PROFILES_DATABASE_PATH_AND_NAME), "NTFSSecurityAuditor-" & My.Computer.Name), strProfileName)
                Else
                    strErrMsg = "The profile " & DomainScanFunctions.Quotes(strProfileName) & " was not found."
                    Err.Raise(ScanProfileErrorConstants.spErrorProfileNotFound, _
                        "ScanProfile", strErrMsg)
                End If
            Else
                strErrMsg = ERROR_MSG_INVALID_PROFILE_NAME
                Err.Raise(ScanProfileErrorConstants.spErrorInvalidArgument, _
                        "ScanProfile", strErrMsg)
            End If
        Else
            strErrMsg = ERROR_MSG_NOT_INITIALIZED
            Err.Raise(ScanProfileErrorConstants.spErrorObjectNotInitialized, _
                "ScanProfile", strErrMsg)
        End If

        DeleteProfile = blnResult
    End Function

    ''' <summary>
    ''' Runs both deletes on one connection; adExecuteNoRecords tells ADO not to build a recordset
    ''' for them. A failure in either statement goes to the handler, which logs it and returns
    ''' False. No transaction spans the two statements, so if the second fails, the first stays
    ''' deleted.
    ''' </summary>
    Private Function DeleteProfileFromDB(ByVal strDBPath As String, ByVal strProfileName As String) As Boolean
        On Error GoTo ErrorHandler
        Dim blnResult As Boolean
        Dim blnResult2 As Boolean
        Dim conn As Object = Nothing

        blnResult2 = False
        blnResult = False

        Dim ProfileTblNme As String = String.Empty
        Dim ProfileDetTblNme As String = String.Empty

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            blnResult2 = mGlob.OpenConnection(conn, strDBPath)
            ProfileTblNme = "[tblSavedProfiles]"
            ProfileDetTblNme = "[tblSavedProfileDetails]"
        Else
            blnResult2 = mGlob.OpenDBConnectionEx(conn, strDBPath)
            ProfileTblNme = "[SCPRCOMPtblSavedProfiles]"
            ProfileDetTblNme = "[SCPRCOMPtblSavedProfileDetails]"
        End If

        If blnResult2 = True Then
            ' The header row goes first and the detail rows second.
            conn.Execute("DELETE FROM " & ProfileTblNme & " WHERE [Profile Name]=" & SqlLiteral(strProfileName), , mGlob.adExecuteNoRecords)
            conn.Execute("DELETE FROM " & ProfileDetTblNme & " WHERE [Profile Name]=" & SqlLiteral(strProfileName), , mGlob.adExecuteNoRecords)
            blnResult = True
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(conn)
            Else
                mGlob.CloseDBConnectionEx(conn)
            End If
        End If

ErrorHandler_Exit:
        DeleteProfileFromDB = blnResult
        If conn IsNot Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(conn)
            Else
                mGlob.CloseDBConnectionEx(conn)
            End If
        End If

        Exit Function

ErrorHandler:

        If DomainScanFunctions.ISEmpty(mstrErrorLogPathFileName) = False Then
            DomainScanFunctions.WriteToLogFile(mstrErrorLogPathFileName, Err.Number, Err.Description, "ScanProfile", "DeleteProfileFromDB", Nothing)
        End If

        blnResult = False
        Resume ErrorHandler_Exit

    End Function

    ''' <summary>
    ''' Appends one header row for a profile. Opening the query with "WHERE 1=2" returns an empty
    ''' but updatable recordset with the table's columns, so AddNew and Update insert a row without
    ''' reading any existing ones. This method only inserts; the callers check for duplicate names
    ''' first.
    ''' </summary>
    Private Function SaveProfileInDB(ByVal strDBPath As String, ByVal strProfileName As String, _
                                        ByVal profileType As ScanProfileTypeEnum, _
                                        ByVal strVersion As String, _
                                        Optional ByVal blnObsolete As Boolean = False) As Boolean
        On Error GoTo ErrorHandler
        Dim blnSaved As Boolean
        Dim blnResult As Boolean
        Dim conn As Object = Nothing
        Dim rs As Object = Nothing

        blnResult = False
        Dim blnResult2 As Boolean = False
        blnSaved = False

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            blnResult = mGlob.OpenConnection(conn, strDBPath)

            If blnResult = True Then
                blnResult2 = mGlob.OpenRecordSet(rs, "SELECT * FROM [tblSavedProfiles] WHERE 1=2", conn, mGlob.CursorTypeEnum.adOpenForwardOnly, _
                                mGlob.LockTypeEnum.adLockOptimistic, mGlob.CursorLocationEnum.adUseClient)
            End If
        Else
            blnResult = mGlob.OpenDBConnectionEx(conn, strDBPath)

            If blnResult = True Then
                blnResult2 = mGlob.OpenRecordsetEx(conn, rs, "SELECT * FROM [SCPRCOMPtblSavedProfiles] WHERE 1=2")

            End If
        End If

        If blnResult = True Then
            If blnResult2 = True Then
                rs.AddNew()
                rs("Profile Name") = strProfileName
                rs("Profile Type") = profileType
                rs("Obsolete") = blnObsolete

                ' A blank version leaves the [Version] column unset on the new row.
                If DomainScanFunctions.ISEmpty(strVersion) = False Then
                    rs("Version") = strVersion
                End If

                rs.Update()

                ' Set only after Update succeeds. An error in any earlier step jumps to the
                ' handler with blnSaved still False.
                blnSaved = True

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mGlob.CloseRecordset(rs)
                Else
                    mGlob.CloseRecordsetEx(rs)
                End If
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(conn)
            Else
                mGlob.CloseDBConnectionEx(conn)
            End If
        End If

ErrorHandler_Exit:
        SaveProfileInDB = blnSaved

        If rs IsNot Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseRecordset(rs)
            Else
                mGlob.CloseRecordsetEx(rs)
            End If
        End If

        If conn IsNot Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(conn)
            Else
                mGlob.CloseDBConnectionEx(conn)
            End If
        End If

        Exit Function

ErrorHandler:
        If DomainScanFunctions.ISEmpty(mstrErrorLogPathFileName) = False Then
            DomainScanFunctions.WriteToLogFile(mstrErrorLogPathFileName, Err.Number, Err.Description, "ScanProfile", "SaveProfileInDB", Nothing)
        End If

        blnSaved = False

        Resume ErrorHandler_Exit
    End Function

    ''' <summary>
    ''' Replaces a profile's detail rows and dispatches on type to the writer for that layout.
    ''' varDetails carries the type-specific payload: the computer array, the OS mask or the import
    ''' data source. varAdditional is the domain list for the with-domains filter, and varRemark is
    ''' the host collection for imported types.
    ''' </summary>
    Private Function SaveProfileDetailsInDB(ByVal strDBPath As String, ByVal strProfileName As String, _
                                                ByVal profileType As ScanProfileTypeEnum, ByVal varDetails As Object, _
                                                ByVal varAdditional As Object, ByRef varRemark As Object) As Boolean
        On Error GoTo ErrorHandler
        Dim blnResult As Boolean
        Dim conn As Object = Nothing

        blnResult = False

        ' For non-imported types the old rows are removed here. Imported types are cleared inside
        ' SaveImportedComputerList, on the connection it opens for its inserts.
        If (profileType <> ScanProfileTypeEnum.spTypeImportedComputerList) And _
            (profileType <> ScanProfileTypeEnum.spTypeImportedIPAddressList) Then

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ' Try to open the main DB/table
                If mGlob.OpenConnection(conn, strDBPath) = True Then
                    ' The MDB dialect accepts "DELETE * FROM"; the SQL branch below uses the plain
                    ' "DELETE FROM" form.
                    conn.Execute("DELETE * FROM [tblSavedProfileDetails] WHERE [Profile Name]=" & SqlLiteral(strProfileName))

                    mGlob.CloseConnection(conn)
                End If

            Else
                If mGlob.OpenDBConnectionEx(conn, strDBPath) = True Then
                    conn.Execute("DELETE FROM [SCPRCOMPtblSavedProfileDetails] WHERE [Profile Name]=" & SqlLiteral(strProfileName))

                    mGlob.CloseDBConnectionEx(conn)
                End If
            End If

        End If

        If profileType = ScanProfileTypeEnum.spTypeImportedComputerList Then
            blnResult = SaveImportedComputerList(strDBPath, strProfileName, profileType, varDetails, varRemark)

        ElseIf profileType = ScanProfileTypeEnum.spTypeGenericOSFilterWithDomains Then
            blnResult = SaveOSTypeProfile(strDBPath, strProfileName, profileType, varDetails, varAdditional)

        ElseIf profileType = ScanProfileTypeEnum.spTypeGenericOSFilterWithoutDomains Then
            blnResult = SaveOSTypeProfile(strDBPath, strProfileName, profileType, varDetails)

        ElseIf profileType = ScanProfileTypeEnum.spTypeSelectedComputerList Then
            blnResult = SaveSelectedComputerList(strDBPath, strProfileName, profileType, varDetails)

        ElseIf profileType = ScanProfileTypeEnum.spTypeImportedIPAddressList Then
            blnResult = SaveImportedComputerList(strDBPath, strProfileName, profileType, varDetails, varRemark)

        End If

ErrorHandler_Exit:
        SaveProfileDetailsInDB = blnResult
        If conn IsNot Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(conn)
            Else
                mGlob.CloseDBConnectionEx(conn)
            End If
        End If

        Exit Function

ErrorHandler:

        If DomainScanFunctions.ISEmpty(mstrErrorLogPathFileName) = False Then
            DomainScanFunctions.WriteToLogFile(mstrErrorLogPathFileName, Err.Number, Err.Description, "ScanProfile", "SaveProfileDetailsInDB", Nothing)
        End If

        blnResult = False

        Resume ErrorHandler_Exit

    End Function

    ''' <summary>
    ''' Counts header rows with this name through AuditDataUtility.GetRecordCount; any non-zero
    ''' count, duplicates included, means the profile exists. There is no error trap, so a raise
    ''' from the utility reaches the caller.
    ''' </summary>
    Private Function ProfileExistsInDB(ByVal strDBPath As String, ByVal strProfileName As String) As Boolean
        Dim blnResult As Boolean
        Dim objAuditData As AuditDataUtility
        Dim strCriteria As String
        Dim ProfileTblNme As String = String.Empty

        objAuditData = New AuditDataUtility
        objAuditData.AppPath = AppPath
        objAuditData.ErrorLogFileName = ErrorLogFileName
        objAuditData.ProfileObject = Me

        strCriteria = "[Profile Name]=" & SqlLiteral(strProfileName)

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            ProfileTblNme = "[tblSavedProfiles]"
        Else
            ProfileTblNme = "[SCPRCOMPtblSavedProfiles]"
        End If

        If objAuditData.GetRecordCount(ProfileTblNme, strDBPath, strCriteria) <> 0 Then
            blnResult = True
        Else
            blnResult = False
        End If

        ProfileExistsInDB = blnResult
    End Function

    ''' <summary>
    ''' Counts detail rows that match the profile, the type and the domain. For profile "Lab", type
    ''' 3 and domain CORP the criteria read [Profile Name] = 'Lab' AND [Profile Type] = 3 AND
    ''' [Domain Name] = 'CORP'. Errors are logged and treated as not found.
    ''' </summary>
    Private Function IsDomainExistsInProfile(ByVal strProfileName As String, ByVal profileType As ScanProfileTypeEnum, ByVal strDomainName As String) As Boolean
        On Error GoTo ErrorHandler
        Dim blnResult As Boolean
        Dim intRecordCount As Integer
        Dim objAuditData As AuditDataUtility
        Dim TblNme As String = String.Empty

        objAuditData = New AuditDataUtility
        objAuditData.AppPath = AppPath
        objAuditData.ErrorLogFileName = ErrorLogFileName
        objAuditData.ProfileObject = Me

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            TblNme = "[tblSavedProfileDetails]"
        Else
            TblNme = "[SCPRCOMPtblSavedProfileDetails]"
        End If

        intRecordCount = objAuditData.GetRecordCount(TblNme, _
                            IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, mGlob.CurrentPath(SAVED_PROFILES_DATABASE_PATH_AND_NAME), "NTFSSecurityAuditor-" & My.Computer.Name), _
                            "[Profile Name] = " & SqlLiteral(strProfileName) & " AND [Profile Type] = " & profileType & " AND [Domain Name] = " & SqlLiteral(strDomainName))

        If intRecordCount > 0 Then
            blnResult = True
        Else
            blnResult = False
        End If

ErrorHandler_Exit:
        objAuditData = Nothing
        IsDomainExistsInProfile = blnResult
        Exit Function

ErrorHandler:

        If DomainScanFunctions.ISEmpty(mstrErrorLogPathFileName) = False Then
            DomainScanFunctions.WriteToLogFile(mstrErrorLogPathFileName, Err.Number, Err.Description, "ScanProfile", "IsDomainExistsInProfile", Nothing)
        End If

        blnResult = False

        Resume ErrorHandler_Exit

    End Function

    ''' <summary>
    ''' Existence check used as a guard by most other public methods. It raises, instead of
    ''' returning False, when the object is not initialized.
    ''' </summary>
    Public Function ScanProfileExists(ByVal strProfileName As String) As Boolean
        Dim blnResult As Boolean
        Dim strErrMsg As String

        blnResult = False

        ' Check whether we have been initialized.
        If IsObjInitialized() = True Then

            If IsNothing(Trim(strProfileName)) = False Then
                blnResult = ProfileExistsInDB(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, mGlob.CurrentPath(SAVED_PROFILES_DATABASE_PATH_AND_NAME), "NTFSSecurityAuditor-" & My.Computer.Name), _
                            strProfileName)
            Else
                strErrMsg = ERROR_MSG_INVALID_PROFILE_NAME
                Err.Raise(ScanProfileErrorConstants.spErrorInvalidArgument, _
                    "ScanProfile", strErrMsg)
            End If
        Else
            'Object is not initialized
            strErrMsg = ERROR_MSG_NOT_INITIALIZED
            Err.Raise(ScanProfileErrorConstants.spErrorObjectNotInitialized, _
                        "ScanProfile", strErrMsg)
        End If

        ScanProfileExists = blnResult
    End Function

    ''' <summary>
    ''' Creates the saved-profile store. In MDB mode it creates a new file with both tables, but
    ''' only when the file is absent; if the file already exists it returns False and creates
    ''' nothing. In SQL mode it creates the per-machine database if it is missing, and both tables
    ''' when the header table is absent.
    ''' </summary>
    Private Function CreateSavedProfilesDatabase(ByVal strDBPath As String) As Boolean
        On Error GoTo ErrorHandler
        Dim blnResult As Boolean
        Dim lngErr As Integer
        Dim conn As Object = Nothing

        blnResult = False

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            If Len(Dir(strDBPath, FileAttribute.ReadOnly Or _
            FileAttribute.Hidden)) = 0 Then

                If DomainScanFunctions.CreateMDB(strDBPath, mstrErrorLogPathFileName) = True Then
                    If mGlob.OpenConnection(conn, strDBPath) = True Then
                        ' These column sizes limit what can be saved: profile names up to 150
                        ' characters, domain, host and data source values up to 255, IP addresses
                        ' up to 100, and versions up to 20.
                        conn.Execute("Create table [tblSavedProfiles] ([Profile Name] Text(150)" & _
                            ", [Profile Type] Number, [Version] Text(20), [Obsolete] YesNo)")
                        conn.Execute("Create table [tblSavedProfileDetails] ([Profile Name] Text(150)" & _
                            ", [Profile Type] Number, [OS Type Mask] Number, [Domain Name] Text(255), " & _
                            "[Host Name] Text(255), [IP Address] Text(100), [Data Source] Text(255))")

                        blnResult = True
                    End If
                End If
            End If
        Else
            If DomainScanFunctions.CheckSQLExistence(strDBPath, mstrErrorLogPathFileName) = False Then
                If DomainScanFunctions.CreateSQLDatabase(strDBPath, mstrErrorLogPathFileName) = True Then
                    If mGlob.OpenDBConnectionEx(conn, strDBPath) = True Then
                        conn.Execute("Create table [SCPRCOMPtblSavedProfiles] ([Profile Name] nvarchar(150)" & _
                            ", [Profile Type] Integer, [Version] nvarchar(20), [Obsolete] bit)")
                        conn.Execute("Create table [SCPRCOMPtblSavedProfileDetails] ([Profile Name] nvarchar(150)" & _
                            ", [Profile Type] Integer, [OS Type Mask] Integer, [Domain Name] nvarchar(255), " & _
                            "[Host Name] nvarchar(255), [IP Address] nvarchar(100), [Data Source] nvarchar(255))")

                        blnResult = True
                    End If

                End If
            Else
                If mGlob.OpenDBConnectionEx(conn, strDBPath) Then

                    ' Only the header table's presence is tested here; when it is missing, both
                    ' tables are created together.
                    If Not (DomainScanFunctions.ResourceTableExistsSQL(conn, "SCPRCOMPtblSavedProfiles", mstrErrorLogPathFileName)) Then
                        conn.Execute("Create table [SCPRCOMPtblSavedProfiles] ([Profile Name] nvarchar(150)" & _
                                    ", [Profile Type] Integer, [Version] nvarchar(20), [Obsolete] bit)")
                        conn.Execute("Create table [SCPRCOMPtblSavedProfileDetails] ([Profile Name] nvarchar(150)" & _
                            ", [Profile Type] Integer, [OS Type Mask] Integer, [Domain Name] nvarchar(255), " & _
                            "[Host Name] nvarchar(255), [IP Address] nvarchar(100), [Data Source] nvarchar(255))")
                    End If

                    ' An existing database that already has its tables counts as success. This is
                    ' the path Initialize takes when only the table check failed.
                    blnResult = True
                End If

            End If
        End If

ErrorHandler_Exit:
        CreateSavedProfilesDatabase = blnResult

        If conn IsNot Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(conn)
            Else
                mGlob.CloseDBConnectionEx(conn)
            End If
        End If

        Exit Function

ErrorHandler:
        Dim strDescrip As String

        ' The error number and text are copied into locals before the logging call, so the log
        ' records the original failure.
        lngErr = Err.Number
        strDescrip = Err.Description

        If DomainScanFunctions.ISEmpty(mstrErrorLogPathFileName) = False Then
            DomainScanFunctions.WriteToLogFile(mstrErrorLogPathFileName, lngErr, strDescrip, "ScanProfile", "CreateSavedProfilesDatabase", Nothing)
        End If

        blnResult = False
        Resume ErrorHandler_Exit

    End Function

    ''' <summary>
    ''' Same pattern as CreateSavedProfilesDatabase, applied to the host list store: a servers table
    ''' of domain and host names, plus a domains table. In SQL mode these tables share the
    ''' per-machine database with the profiles.
    ''' </summary>
    Private Function CreateHostListDatabase(ByVal strDBPath As String) As Boolean
        On Error GoTo ErrorHandler
        Dim blnResult As Boolean
        Dim lngErr As Integer
        Dim conn As Object = Nothing

        blnResult = False

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            If Len(Dir(strDBPath, FileAttribute.ReadOnly Or _
            FileAttribute.Hidden)) = 0 Then

                If DomainScanFunctions.CreateMDB(strDBPath, mstrErrorLogPathFileName) = True Then
                    If mGlob.OpenConnection(conn, strDBPath) = True Then

                        conn.Execute("Create table [tblServers] ([Domain Name] Text(255)" & _
                         ", [Host Name] Text(255))")
                        conn.Execute("Create table [tblDomains] ([Domain Name] Text(255))")
                        blnResult = True

                    End If
                End If
            End If
        Else
            If DomainScanFunctions.CheckSQLExistence(strDBPath, mstrErrorLogPathFileName) = False Then
                If DomainScanFunctions.CreateSQLDatabase(strDBPath, mstrErrorLogPathFileName) = True Then
                    If mGlob.OpenDBConnectionEx(conn, strDBPath) = True Then
                        conn.Execute("Create table [SCPRCOMPtblServers] ([Domain Name] nvarchar(255)" & _
                         ", [Host Name] nvarchar(255))")
                        conn.Execute("Create table [SCPRCOMPtblDomains] ([Domain Name] nvarchar(255))")
                        blnResult = True

                    End If

                End If
            Else
                If mGlob.OpenDBConnectionEx(conn, strDBPath) = True Then

                    ' Presence of the servers table alone decides whether both host tables are
                    ' created.
                    If Not (DomainScanFunctions.ResourceTableExistsSQL(conn, "SCPRCOMPtblServers", mstrErrorLogPathFileName)) Then

                        conn.Execute("Create table [SCPRCOMPtblServers] ([Domain Name] nvarchar(255)" & _
                         ", [Host Name] nvarchar(255))")
                        conn.Execute("Create table [SCPRCOMPtblDomains] ([Domain Name] nvarchar(255))")

                    End If

                    blnResult = True

                End If

            End If
        End If

ErrorHandler_Exit:
        CreateHostListDatabase = blnResult

        If conn IsNot Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(conn)
            Else
                mGlob.CloseDBConnectionEx(conn)
            End If
        End If

        Exit Function

ErrorHandler:
        Dim strDescrip As String

        lngErr = Err.Number
        strDescrip = Err.Description

        If DomainScanFunctions.ISEmpty(mstrErrorLogPathFileName) = False Then
            DomainScanFunctions.WriteToLogFile(mstrErrorLogPathFileName, lngErr, strDescrip, "ScanProfile", "CreateHostListDatabase", Nothing)
        End If

        blnResult = False
        Resume ErrorHandler_Exit

    End Function

    ''' <summary>
    ''' Puts the shared dialog state into its idle values: a Cancel result, not interactive, an
    ''' unknown type, and the computer-existence test enabled.
    ''' </summary>
    Private Sub InitializePrivateVars()
        mintDialogResult = ScanProfileDialogResultEnum.spDialogResultCancel
        mblnInteractiveMode = False
        mintScanProfileType = ScanProfileTypeEnum.spTypeUnknown
        mintFlag = ScanProfileFlagsEnum.SP_FLAG_TEST_COMPUTER_EXISTENCE
    End Sub

    ''' <summary>
    ''' Parameterless constructor, which also lets COM clients create the class. Initialize must
    ''' still be called before the other public methods.
    ''' </summary>
    Public Sub New()
        InitializePrivateVars()
    End Sub

    ''' <summary>
    ''' Reads DOMAIN\HOST entries from a text file and adds each well-formed one to the varRemark
    ''' host collection with a status code and a message. Each computer is resolved through
    ''' AuditDataUtility.GetComputerDomainName. The code is -1 when the computer reports another
    ''' domain or none, the helper's own code and message when the lookup fails, and 0 otherwise.
    ''' Returns True once at least one entry is added; malformed entries are skipped and never reach
    ''' the collection.
    ''' </summary>
    Private Function ImportComputerListFromFile(ByVal objInputVar As Object, ByRef varRemark As Object) As Boolean
        Dim intFile As Short

        On Error GoTo ErrorHandler

        Dim varInputArray() As String
        Dim blnResult As Boolean
        Dim intReturnValue As Integer
        Dim objAuditData As AuditDataUtility
        Dim strDomain As String, strMsg As String
        Dim strBuffer As String = ""
        varInputArray = Nothing
        Dim strComputerName As String
        Dim varRecdArray As Object = True
        Dim strSystemName As String = ""

        blnResult = False

        ' Requires a non-blank file name and a collection to fill. Otherwise the function returns
        ' False without opening the file.
        If (Len(Trim(objInputVar)) > 0) And Not (varRemark Is Nothing) Then

            objAuditData = New AuditDataUtility

            objAuditData.AppPath = AppPath
            objAuditData.ErrorLogFileName = ErrorLogFileName

            ' Clear existing elements of varRemark.
            varRemark.RemoveAll()

            ' intFile stays 0 until FreeFile runs, and the exit label tests it before closing the
            ' file.
            intFile = FreeFile()

            FileOpen(intFile, objInputVar, OpenMode.Input)

            Do While Not EOF(intFile)
                ' Input reads the next delimited field, so a line with several comma-separated
                ' entries yields one entry per field.
                Input(intFile, strBuffer)

                intReturnValue = 0
                strMsg = Nothing
                varInputArray = Split(strBuffer, "\")

                ' Exactly one backslash is required. "CORP\PC1" splits into two parts (UBound 1),
                ' while "PC1" (UBound 0) and "A\B\C" (UBound 2) are skipped.
                If UBound(varInputArray) = 1 Then
                    strDomain = Trim(varInputArray(0))
                    strComputerName = Trim(varInputArray(1))

                    If ISValidName(strDomain) = True Then
                        If ISValidName(strComputerName) = True Then
                            If objAuditData.GetComputerDomainName(strComputerName, False, "", "", strSystemName, varRecdArray) = True Then

                                If Not (DomainScanFunctions.ISEmpty(Trim(strSystemName))) Then
                                    ' The comparison ignores case, so a computer that reports
                                    ' "corp" matches the entry "CORP".
                                    If LCase(strSystemName) <> LCase(strDomain) Then
                                        intReturnValue = -1
                                        strMsg = "The computer " & DomainScanFunctions.Quotes(UCase(strComputerName)) & " does not belong to " & _
                                                        DomainScanFunctions.Quotes(UCase(strDomain)) & " domain."
                                    End If
                                Else
                                    intReturnValue = -1
                                    strMsg = "Unable to determine the domain name to which the computer belongs."

                                End If

                            Else

                                ' On a failed lookup, the helper's result array holds the error
                                ' code at index 0 and the message at index 1.
                                If IsNothing(varRecdArray) = False Then
                                    intReturnValue = varRecdArray(0)
                                    strMsg = varRecdArray(1)
                                End If

                            End If

                            'Pass the domain, computer, return value and remark to varRemark.
                            If varRemark.AddHost(strDomain, strComputerName, intReturnValue, strMsg) Then
                                blnResult = True
                            End If

                        End If
                    End If


                End If

                If Not (IsNothing(varInputArray)) Then
                    varInputArray = Nothing
                End If

                strBuffer = Nothing
            Loop


        End If

ErrorHandler_Exit:
        ImportComputerListFromFile = blnResult

        If intFile <> 0 Then
            FileClose(intFile)
        End If

        If IsNothing(varInputArray) = False Then
            varInputArray = Nothing
        End If

        Exit Function

ErrorHandler:
        If DomainScanFunctions.ISEmpty(mstrErrorLogPathFileName) = False Then
            DomainScanFunctions.WriteToLogFile(mstrErrorLogPathFileName, Err.Number, Err.Description, "ScanProfile", "ImportComputerListFromFile", Nothing)
        End If

        blnResult = False
        Resume ErrorHandler_Exit

    End Function

    ''' <summary>
    ''' Accepts a single name part: non-blank, with no space and no backslash. Both "PC 1" and
    ''' "CORP\PC1" fail.
    ''' </summary>
    Private Function ISValidName(ByVal strHostName As String) As Boolean
        Dim intPos As Short

        intPos = 0

        If DomainScanFunctions.ISEmpty(Trim(strHostName)) = True Then
            ISValidName = False
            Exit Function
        End If

        intPos = InStr(strHostName, " ")
        If intPos <> 0 Then
            ISValidName = False
            Exit Function
        End If

        intPos = 0

        intPos = InStr(strHostName, "\")
        If intPos <> 0 Then
            ISValidName = False
            Exit Function
        End If

        ISValidName = True
        Exit Function

    End Function

    ''' <summary>
    ''' Writes the detail rows of an OS-filter profile. The with-domains type gets one row per
    ''' domain, each holding the mask and that domain; the without-domains type gets a single row
    ''' with the mask and no domain. For example, domains CORP and LAB with mask 6 produce two rows,
    ''' both with [OS Type Mask] 6.
    ''' </summary>
    Private Function SaveOSTypeProfile(ByVal strDBPath As String, ByVal strProfileName As String, _
            ByVal profileType As ScanProfileTypeEnum, ByVal varOSVersionMask As Object, _
            Optional ByRef varDomainList As Object = Nothing) As Boolean
        On Error GoTo ErrorHandler
        Dim blnResult As Boolean
        Dim blnResult2 As Boolean
        Dim i As Integer
        Dim intIndex As Integer
        Dim conn As Object = Nothing
        Dim rs As Object = Nothing

        blnResult2 = False
        Dim blnResult3 As Boolean = False
        blnResult = False

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            blnResult2 = mGlob.OpenConnection(conn, strDBPath)
            If blnResult2 = True Then
                blnResult3 = mGlob.OpenRecordSet(rs, "SELECT * FROM [tblSavedProfileDetails]", conn, mGlob.CursorTypeEnum.adOpenForwardOnly, _
                                mGlob.LockTypeEnum.adLockOptimistic, mGlob.CursorLocationEnum.adUseClient)
            End If
        Else
            blnResult2 = mGlob.OpenDBConnectionEx(conn, strDBPath)
            If blnResult2 = True Then
                blnResult3 = mGlob.OpenRecordsetEx(conn, rs, "SELECT * FROM [SCPRCOMPtblSavedProfileDetails]")
            End If
        End If

        If blnResult2 = True Then
            If blnResult3 = True Then

                If (profileType = ScanProfileTypeEnum.spTypeGenericOSFilterWithDomains) Then
                    ' UBound of the domain list sets the last index, so n domains produce n rows.
                    ' The without-domains type uses 0 and writes exactly one row.
                    intIndex = UBound(varDomainList)
                Else
                    intIndex = 0
                End If

                For i = 0 To intIndex

                    rs.AddNew()
                    rs("Profile Name") = strProfileName
                    rs("Profile Type") = profileType
                    ' CInt converts the mask from its variant form. CreateProfileFromOsFilter has
                    ' already checked that it is a non-negative Short or Integer.
                    rs("OS Type Mask") = CInt(varOSVersionMask)

                    If profileType = ScanProfileTypeEnum.spTypeGenericOSFilterWithDomains Then
                        rs("Domain Name") = varDomainList(i)
                    End If

                    rs.Update()
                Next

                blnResult = True

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mGlob.CloseRecordset(rs)
                Else
                    mGlob.CloseRecordsetEx(rs)
                End If

            End If

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(conn)
            Else
                mGlob.CloseDBConnectionEx(conn)
            End If

        End If

ErrorHandler_Exit:
        SaveOSTypeProfile = blnResult

        If rs IsNot Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseRecordset(rs)
            Else
                mGlob.CloseRecordsetEx(rs)
            End If
        End If

        If conn IsNot Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(conn)
            Else
                mGlob.CloseDBConnectionEx(conn)
            End If

        End If

        Exit Function

ErrorHandler:
        If DomainScanFunctions.ISEmpty(mstrErrorLogPathFileName) = False Then
            DomainScanFunctions.WriteToLogFile(mstrErrorLogPathFileName, Err.Number, Err.Description, "ScanProfile", "SaveOSTypeProfile", Nothing)
        End If

        blnResult = False

        Resume ErrorHandler_Exit
    End Function


    ''' <summary>
    ''' Splits each DOMAIN\HOST entry at its first backslash and adds one detail row per entry. For
    ''' "CORP\PC1", InStr returns 5, so Mid(…,1,4) gives domain "CORP" and Mid(…,6) gives host
    ''' "PC1"; "A\B\C" gives domain "A" and host "B\C". Blank entries and entries without a
    ''' backslash are skipped. Returns True once any row is written, so a list of only unusable
    ''' entries returns False.
    ''' </summary>
    Private Function SaveSelectedComputerList(ByVal strDBPath As String, ByVal strProfileName As String, _
                ByVal profileType As ScanProfileTypeEnum, ByRef varComputerList As Object) As Boolean
        On Error GoTo ErrorHandler
        Dim blnResult As Boolean
        Dim blnResult2 As Boolean
        Dim intPos As Short
        Dim intIndex2 As Integer
        Dim intIndex As Integer
        Dim conn As Object = Nothing
        Dim rs As Object = Nothing

        blnResult2 = False
        Dim blnResult3 As Boolean = False
        blnResult = False
        intIndex = 0

        Dim strDomain As String
        Dim strHost As String

        If IsNothing(varComputerList) = False Then
            intIndex = UBound(varComputerList)
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                blnResult2 = mGlob.OpenConnection(conn, strDBPath)
                If blnResult2 = True Then
                    blnResult3 = mGlob.OpenRecordSet(rs, "SELECT * FROM [tblSavedProfileDetails] WHERE 1=2", conn, mGlob.CursorTypeEnum.adOpenForwardOnly, _
                                    mGlob.LockTypeEnum.adLockOptimistic, mGlob.CursorLocationEnum.adUseClient)
                End If
            Else
                blnResult2 = mGlob.OpenDBConnectionEx(conn, strDBPath)
                If blnResult2 = True Then
                    blnResult3 = mGlob.OpenRecordsetEx(conn, rs, "SELECT * FROM [SCPRCOMPtblSavedProfileDetails] WHERE 1=2")
                End If
            End If

            If blnResult2 = True Then
                If blnResult3 = True Then

                    For intIndex2 = 0 To intIndex
                        ' Trim is used only for the blank test; the stored domain and host keep
                        ' any surrounding spaces.
                        If Len(Trim(varComputerList(intIndex2))) > 0 Then
                            intPos = InStr(1, varComputerList(intIndex2), "\")
                            If intPos <> 0 Then
                                strDomain = Mid(varComputerList(intIndex2), 1, intPos - 1)
                                strHost = Mid(varComputerList(intIndex2), intPos + 1)
                                rs.AddNew()
                                rs("Profile Name") = strProfileName
                                rs("Profile Type") = profileType
                                rs("Domain Name") = strDomain
                                rs("Host Name") = strHost
                                rs.Update()
                                blnResult = True
                            End If
                        End If
                    Next

                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        mGlob.CloseRecordset(rs)
                    Else
                        mGlob.CloseRecordsetEx(rs)
                    End If

                End If

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mGlob.CloseConnection(conn)
                Else
                    mGlob.CloseDBConnectionEx(conn)
                End If
            End If
        End If

ErrorHandler_Exit:
        SaveSelectedComputerList = blnResult

        If rs IsNot Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseRecordset(rs)
            Else
                mGlob.CloseRecordsetEx(rs)
            End If
        End If

        If conn IsNot Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(conn)
            Else
                mGlob.CloseDBConnectionEx(conn)
            End If
        End If

        Exit Function

ErrorHandler:
        If DomainScanFunctions.ISEmpty(mstrErrorLogPathFileName) = False Then
            DomainScanFunctions.WriteToLogFile(mstrErrorLogPathFileName, Err.Number, Err.Description, "ScanProfile", "SaveSelectedComputerList", Nothing)
        End If

        blnResult = False

        Resume ErrorHandler_Exit

    End Function


    ''' <summary>
    ''' Returns the names of non-obsolete profiles in name order. It raises when the object is not
    ''' initialized and returns False when there are no such profiles.
    ''' </summary>
    Public Function GetSavedProfiles(ByRef varListOfProfiles As Object) As Boolean
        Dim strErrMsg As String
        Dim blnResult As Boolean

        blnResult = False

        If IsObjInitialized() = True Then
            blnResult = GetSavedProfileListFromDB(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, mGlob.CurrentPath(SAVED_PROFILES_DATABASE_PATH_AND_NAME), "NTFSSecurityAuditor-" & My.Computer.Name), varListOfProfiles)
        Else
            strErrMsg = ERROR_MSG_NOT_INITIALIZED
            Err.Raise(ScanProfileErrorConstants.spErrorObjectNotInitialized, _
                "ScanProfile", ERROR_MSG_NOT_INITIALIZED)
        End If

        GetSavedProfiles = blnResult
    End Function

    ''' <summary>
    ''' Fills a zero-based array with the [Profile Name] values of header rows whose [Obsolete] flag
    ''' is off. The array is sized from RecordCount, which the client-side cursor makes available
    ''' before the loop.
    ''' </summary>
    Private Function GetSavedProfileListFromDB(ByVal strDBPath As String, ByRef varArray As Object) As Boolean
        On Error GoTo ErrorHandler
        Dim blnResult As Boolean
        Dim blnResult2 As Boolean
        Dim intIndex As Integer
        Dim conn As Object = Nothing
        Dim rs As Object = Nothing

        blnResult2 = False
        Dim blnResult3 As Boolean = False
        intIndex = 0

        If Not (IsNothing(varArray)) Then
            varArray = Nothing
        End If

        blnResult = False

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            blnResult2 = mGlob.OpenConnection(conn, strDBPath)
        Else
            blnResult2 = mGlob.OpenDBConnectionEx(conn, strDBPath)
        End If

        If blnResult2 = True Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ' [Obsolete] is a YesNo column in the MDB store and a bit column in SQL, which is
                ' why this query compares with false and the SQL one with 0.
                blnResult3 = mGlob.OpenRecordSet(rs, "SELECT [Profile Name] FROM [tblSavedProfiles] WHERE " & _
                                                    "[Obsolete]=false ORDER BY [Profile Name]", conn, mGlob.CursorTypeEnum.adOpenForwardOnly, _
                                                mGlob.LockTypeEnum.adLockReadOnly, mGlob.CursorLocationEnum.adUseClient)
            Else
                blnResult3 = mGlob.OpenRecordsetExWithLocation(conn, rs, "SELECT [Profile Name] FROM [SCPRCOMPtblSavedProfiles] WHERE " & _
                                                "[Obsolete]=0 ORDER BY [Profile Name]", mGlob.CursorLocationEnum.adUseClient)

            End If

            If blnResult3 = True Then
                If Not rs.EOF Then
                    ReDim varArray(rs.RecordCount - 1)
                    blnResult = True
                End If

                ' With no rows, EOF is already True, so the loop body is skipped and varArray
                ' stays Nothing.
                Do While Not rs.EOF
                    varArray(intIndex) = rs("Profile Name").Value
                    intIndex = intIndex + 1
                    rs.MoveNext()
                Loop

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mGlob.CloseRecordset(rs)
                Else
                    mGlob.CloseRecordsetEx(rs)
                End If
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(conn)
            Else
                mGlob.CloseDBConnectionEx(conn)
            End If
        End If

ErrorHandler_Exit:
        GetSavedProfileListFromDB = blnResult

        If rs IsNot Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseRecordset(rs)
            Else
                mGlob.CloseRecordsetEx(rs)
            End If
        End If

        If conn IsNot Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(conn)
            Else
                mGlob.CloseDBConnectionEx(conn)
            End If
        End If

        Exit Function

ErrorHandler:
        If DomainScanFunctions.ISEmpty(mstrErrorLogPathFileName) = False Then
            DomainScanFunctions.WriteToLogFile(mstrErrorLogPathFileName, Err.Number, Err.Description, "ScanProfile", "GetSavedProfileListFromDB", Nothing)
        End If
        blnResult = False

        Resume ErrorHandler_Exit

    End Function

    ''' <summary>
    ''' Returns the distinct domain names found in a profile's detail rows, upper-cased before they
    ''' are stored in the array. The array is sized from RecordCount through the client-side cursor,
    ''' and True is returned only when at least one row exists.
    ''' </summary>
    Private Function GetProfileSelectedDomainList(ByVal strProfileName As Object, ByRef varDomainList As Object) As Boolean
        On Error GoTo ErrorHandler
        Dim blnResult As Boolean
        Dim blnResult2 As Boolean
        Dim intCount As Short
        Dim conn As Object = Nothing
        Dim rs As Object = Nothing
        Dim blnResult3 As Boolean
        Dim strTemp As String
        Dim dbPath As String
        Dim strSQL As String = String.Empty

        blnResult2 = False
        blnResult3 = False
        blnResult = False
        intCount = 0

        ' The output is cleared first, so a profile with no detail rows returns False together
        ' with Nothing.
        If Not (IsNothing(varDomainList)) Then
            varDomainList = Nothing
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            strSQL = "SELECT DISTINCT([Domain Name]) " & _
         "FROM [tblSavedProfileDetails] WHERE [Profile Name] = " & SqlLiteral(strProfileName)
        Else
            strSQL = "SELECT DISTINCT([Domain Name]) " & _
    "FROM [SCPRCOMPtblSavedProfileDetails] WHERE [Profile Name] = " & SqlLiteral(strProfileName)
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

            dbPath = mGlob.CurrentPath(SAVED_PROFILES_DATABASE_PATH_AND_NAME)

            blnResult2 = mGlob.OpenConnection(conn, dbPath)

            If blnResult2 = True Then
                blnResult3 = mGlob.OpenRecordSet(rs, strSQL, conn, mGlob.CursorTypeEnum.adOpenForwardOnly, _
                                                    mGlob.LockTypeEnum.adLockReadOnly, mGlob.CursorLocationEnum.adUseClient)
            End If

        Else

            dbPath = "NTFSSecurityAuditor-" & My.Computer.Name

            blnResult2 = mGlob.OpenDBConnectionEx(conn, dbPath)

            If blnResult2 = True Then
                blnResult3 = mGlob.OpenRecordsetExWithLocation(conn, rs, strSQL, mGlob.CursorLocationEnum.adUseClient)

            End If

        End If

        If blnResult2 = True Then
            If blnResult3 = True Then
                If Not rs.EOF Then
                    ReDim varDomainList(rs.RecordCount - 1)

                    Do While Not rs.EOF

                        strTemp = DomainScanFunctions.Nvl(UCase(rs("Domain Name").Value), Nothing)
                        varDomainList(intCount) = strTemp
                        intCount = intCount + 1

                        rs.MoveNext()

                    Loop

                    blnResult = True
                End If

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mGlob.CloseRecordset(rs)
                Else
                    mGlob.CloseRecordsetEx(rs)
                End If
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(conn)
            Else
                mGlob.CloseDBConnectionEx(conn)
            End If
        End If


ErrorHandler_Exit:
        GetProfileSelectedDomainList = blnResult

        If rs IsNot Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseRecordset(rs)
            Else
                mGlob.CloseRecordsetEx(rs)
            End If
        End If

        If conn IsNot Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(conn)
            Else
                mGlob.CloseDBConnectionEx(conn)
            End If
        End If

        Exit Function

ErrorHandler:
        If DomainScanFunctions.ISEmpty(mstrErrorLogPathFileName) = False Then
            DomainScanFunctions.WriteToLogFile(mstrErrorLogPathFileName, Err.Number, Err.Description, "ScanProfile", "GetProfileSelectedDomainList", Nothing)
        End If

        Resume ErrorHandler_Exit

    End Function

    ''' <summary>
    ''' Returns the domains a profile covers. Every type except the without-domains filter reads the
    ''' distinct domains stored in its rows. The without-domains filter asks the COM helper for the
    ''' full domain list, because such a profile stores no domains.
    ''' </summary>
    Public Function GetProfileDomainList(ByVal strProfileName As String, ByRef varDomainList As Object, ByRef varEntriesRead As Object) As Boolean
        Dim blnResult As Boolean
        Dim blnResult2 As Boolean
        Dim strErrMsg As String
        Dim profileType As ScanProfileTypeEnum

        GetProfileDomainList = False
        blnResult = False

        If Not (IsNothing(varDomainList)) Then
            varDomainList = Nothing
        End If

        If IsObjInitialized() = False Then
            strErrMsg = ERROR_MSG_NOT_INITIALIZED
            Err.Raise(ScanProfileErrorConstants.spErrorObjectNotInitialized, _
                "ScanProfile", strErrMsg)
        End If

        If IsNothing(Trim(strProfileName)) Then
            strErrMsg = ERROR_MSG_INVALID_PROFILE_NAME
            Err.Raise(ScanProfileErrorConstants.spErrorInvalidArgument, _
                "ScanProfile", strErrMsg)
        End If

        If ScanProfileExists(strProfileName) = False Then
            strErrMsg = "The profile " & DomainScanFunctions.Quotes(strProfileName) & " was not found."
            Err.Raise(ScanProfileErrorConstants.spErrorProfileNotFound, _
                "ScanProfile", strErrMsg)
        End If

        blnResult2 = GetProfileType(strProfileName, profileType)

        If blnResult2 = True Then
            Select Case profileType
                Case ScanProfileTypeEnum.spTypeImportedComputerList, _
                        ScanProfileTypeEnum.spTypeSelectedComputerList, _
                        ScanProfileTypeEnum.spTypeGenericOSFilterWithDomains, _
                        ScanProfileTypeEnum.spTypeImportedIPAddressList

                    ' A successful read sets varEntriesRead to UBound + 1. A failed read,
                    ' including a profile with no rows, raises spErrorProfileDomainListReadFailed.
                    If GetProfileSelectedDomainList(strProfileName, varDomainList) = True Then
                        If IsNothing(varDomainList) = False Then
                            varEntriesRead = UBound(varDomainList) + 1
                            blnResult = True
                        End If
                    Else
                        strErrMsg = "Unable to retrieve domain list for " & _
                                        DomainScanFunctions.Quotes(strProfileName) & " profile."
                        Err.Raise(ScanProfileErrorConstants.spErrorProfileDomainListReadFailed, _
                            "ScanProfile", strErrMsg)

                    End If
                Case ScanProfileTypeEnum.spTypeGenericOSFilterWithoutDomains
                    ' No stored rows are read for this type; both the list and varEntriesRead come
                    ' from the helper.
                    blnResult = GetDomains(varDomainList, varEntriesRead)

            End Select
        End If

        GetProfileDomainList = blnResult

    End Function

    ''' <summary>
    ''' Shows the modal preview dialog for an existing profile. Checks run before the form is
    ''' created and raise for an uninitialized object, a blank name or a missing profile. There is
    ''' no error trap, so errors from the form also reach the caller.
    ''' </summary>
    Public Function ShowPreview(ByVal strProfileName As String) As Boolean
        Dim blnResult As Boolean
        Dim blnResult2 As Boolean
        Dim strErrMsg As String
        Dim frmCaller As ProfilePreviewDialog

        blnResult = False
        ShowPreview = False

        If IsObjInitialized() = False Then
            strErrMsg = ERROR_MSG_NOT_INITIALIZED
            Err.Raise(ScanProfileErrorConstants.spErrorObjectNotInitialized, _
                "ScanProfile", ERROR_MSG_NOT_INITIALIZED)
        End If

        If DomainScanFunctions.ISEmpty(Trim(strProfileName)) = True Then
            strErrMsg = ERROR_MSG_INVALID_PROFILE_NAME
            Err.Raise(ScanProfileErrorConstants.spErrorInvalidArgument, _
                "ScanProfile", strErrMsg)
        End If

        blnResult2 = ScanProfileExists(strProfileName)
        If blnResult2 = True Then
            ' Interactive mode is on only while the dialog is open and is cleared after it closes.
            mblnInteractiveMode = True
            frmCaller = New ProfilePreviewDialog
            frmCaller.ProfileObject = Me
            frmCaller.ProfileName = strProfileName
            frmCaller.AppPath = AppPath
            frmCaller.ErrorLogFileName = ErrorLogFileName
            frmCaller.ShowDialog()

            blnResult = True
        Else
            strErrMsg = "The profile " & DomainScanFunctions.Quotes(strProfileName) & " was not found."
            Err.Raise(ScanProfileErrorConstants.spErrorProfileNotFound, _
                "ScanProfile", strErrMsg)
        End If

        ShowPreview = blnResult
        mblnInteractiveMode = False
        If frmCaller IsNot Nothing Then frmCaller.Dispose()
        frmCaller = Nothing

    End Function

    ''' <summary>
    ''' Fills varProfileContents, a host collection, for an imported profile. The data comes either
    ''' from a text file named by varAdditional or from the stored detail rows, in which case
    ''' varAdditional is the database path. Other profile types leave the collection untouched and
    ''' return False. The wait cursor is set first and restored at the exit label on both the
    ''' success and the error path.
    ''' </summary>
    Friend Function ImportData(ByVal profileName As String, _
                                    ByVal profileType As ScanProfileTypeEnum, _
                                    ByRef varProfileContents As Object, _
                                    ByVal importDataSource As ScanConstants.ImportDataSourceEnum, _
                                    ByVal varAdditional As Object) As Boolean
        On Error GoTo ErrorHandler
        Dim blnResult As Boolean
        Dim ProfileTblNme As String

        blnResult = False

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        Select Case profileType
            Case ScanProfileTypeEnum.spTypeImportedComputerList
                If importDataSource = ScanConstants.ImportDataSourceEnum.ImportDataFromTextFile Then
                    blnResult = ImportComputerListFromFile(varAdditional, varProfileContents)
                ElseIf importDataSource = ScanConstants.ImportDataSourceEnum.ImportDataFromDatabase Then
                    'Get Profile Details from Database

                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        ProfileTblNme = "[tblSavedProfileDetails]"
                    Else
                        ProfileTblNme = "[SCPRCOMPtblSavedProfileDetails]"
                    End If

                    ' varAdditional is passed in as the database path argument, while the table
                    ' name comes from the backend choice above.
                    blnResult = LoadImportedListFromDB(profileName, profileType, varAdditional, ProfileTblNme, varProfileContents)

                End If

            Case ScanProfileTypeEnum.spTypeImportedIPAddressList

                If importDataSource = ScanConstants.ImportDataSourceEnum.ImportDataFromTextFile Then
                    blnResult = ImportIPAddressListFromFile(varAdditional, varProfileContents)

                ElseIf importDataSource = ScanConstants.ImportDataSourceEnum.ImportDataFromDatabase Then
                    'Get Profile Details from Database

                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        ProfileTblNme = "[tblSavedProfileDetails]"
                    Else
                        ProfileTblNme = "[SCPRCOMPtblSavedProfileDetails]"
                    End If

                    blnResult = LoadImportedListFromDB(profileName, profileType, varAdditional, ProfileTblNme, varProfileContents)
                End If

        End Select


ErrorHandler_Exit:
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        ImportData = blnResult
        Exit Function

ErrorHandler:
        If DomainScanFunctions.ISEmpty(mstrErrorLogPathFileName) = False Then
            DomainScanFunctions.WriteToLogFile(mstrErrorLogPathFileName, Err.Number, Err.Description, "ScanProfile", "ImportData", Nothing)
        End If

        blnResult = False

        Resume ErrorHandler_Exit
    End Function

    ''' <summary>
    ''' Saves an imported computer-list or IP-address profile. strDataSource is stored in the [Data
    ''' Source] column of each row, and varRemark supplies the hosts. Only hosts with an ErrorNumber
    ''' of 0 are written. A failed save raises spErrorImportFailed, which covers a missing
    ''' collection as well as a database error.
    ''' </summary>
    Friend Function CreateImportedProfile(ByVal strProfileName As String, ByVal profileType As ScanProfileTypeEnum, _
                                                ByVal creationDisposition As ScanProfileCreationDispositionEnum, ByVal strDataSource As String, _
                                                ByRef varRemark As Object) As Boolean

        Dim blnResult As Boolean = False
        Dim strErrMsg As String
        Dim errCreate As ScanProfileErrorConstants
        Dim strSavedProfilesDBPath As String

        CreateImportedProfile = False

        ' Check whether we have been initialized.
        If IsObjInitialized() = False Then
            strErrMsg = ERROR_MSG_NOT_INITIALIZED
            Err.Raise(ScanProfileErrorConstants.spErrorObjectNotInitialized, _
                "ScanProfile", strErrMsg)
        End If

        If DomainScanFunctions.ISEmpty(Trim(strProfileName)) Then
            strErrMsg = ERROR_MSG_INVALID_PROFILE_NAME
            Err.Raise(ScanProfileErrorConstants.spErrorInvalidArgument, _
                "ScanProfile", strErrMsg)
        End If

        If (profileType <> ScanProfileTypeEnum.spTypeImportedIPAddressList) And _
            (profileType <> ScanProfileTypeEnum.spTypeImportedComputerList) Then
            strErrMsg = ERROR_MSG_INVALID_PROFILE_TYPE
            Err.Raise(ScanProfileErrorConstants.spErrorInvalidArgument, _
                "ScanProfile", strErrMsg)
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            strSavedProfilesDBPath = mGlob.CurrentPath(SAVED_PROFILES_DATABASE_PATH_AND_NAME)
        Else
            strSavedProfilesDBPath = "NTFSSecurityAuditor-" & My.Computer.Name
        End If

        If creationDisposition = ScanProfileCreationDispositionEnum.spDispositionCreateNew Then
            If ScanProfileExists(strProfileName) = True Then
                strErrMsg = "A Profile called " & DomainScanFunctions.Quotes(strProfileName) & " already exists."
                Err.Raise(ScanProfileErrorConstants.spErrorProfileAlreadyExists, _
                "ScanProfile", strErrMsg)
            End If
        End If

        blnResult = SaveProfileDetailsInDB(strSavedProfilesDBPath, strProfileName, profileType, strDataSource, _
                        Nothing, varRemark)

        If blnResult = True Then

            If creationDisposition = ScanProfileCreationDispositionEnum.spDispositionCreateNew Then
                ' As in the other create methods, the header row is written only for a new
                ' profile.
                blnResult = SaveProfileInDB(strSavedProfilesDBPath, strProfileName, profileType, _
                                mstrProductVersionNumber, False)
            End If

        Else
            strErrMsg = ERROR_MSG_IMPORT_FAILED
            errCreate = ScanProfileErrorConstants.spErrorImportFailed
            Err.Raise(errCreate, _
                "ScanProfile", strErrMsg)
        End If

        CreateImportedProfile = blnResult
    End Function

    ''' <summary>
    ''' Replaces an imported profile's detail rows with the hosts enumerated from varHostInfo. Every
    ''' row stores the same data source value. The IP address is written only for the IP-list type.
    ''' </summary>
    Private Function SaveImportedComputerList(ByVal strDBPath As String, ByVal strProfileName As String, _
                                                        ByVal profileType As ScanProfileTypeEnum, ByVal varDataSource As Object, _
                                                        ByRef varHostInfo As Object) As Boolean
        Dim blnResult As Boolean
        Dim intSectionLength As Short

        On Error GoTo ErrorHandler

        Dim blnResult2 As Boolean
        Dim conn As Object = Nothing
        Dim objHostInfo As HostInfoItem
        Dim rs As Object = Nothing

        blnResult2 = False
        Dim blnResult3 As Boolean = False
        Dim ProfileDetTblNme As String = String.Empty

        If varHostInfo IsNot Nothing Then

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ' Try to open the main DB/table
                blnResult2 = mGlob.OpenConnection(conn, strDBPath)
                ProfileDetTblNme = "[tblSavedProfileDetails]"
            Else
                blnResult2 = mGlob.OpenDBConnectionEx(conn, strDBPath)
                ProfileDetTblNme = "[SCPRCOMPtblSavedProfileDetails]"
            End If

            If blnResult2 = True Then
                ' The old detail rows are deleted first, on the same connection that the inserts
                ' below use.
                conn.Execute("DELETE FROM " & ProfileDetTblNme & "  WHERE [Profile Name] = " & SqlLiteral(strProfileName), , mGlob.adExecuteNoRecords)

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    blnResult3 = mGlob.OpenRecordSet(rs, "SELECT * FROM " & ProfileDetTblNme & " WHERE 1=2", _
                                    conn, mGlob.CursorTypeEnum.adOpenForwardOnly, _
                                        mGlob.LockTypeEnum.adLockOptimistic, mGlob.CursorLocationEnum.adUseClient)
                Else
                    blnResult3 = mGlob.OpenRecordsetEx(conn, rs, "SELECT * FROM " & ProfileDetTblNme & " WHERE 1=2")
                End If

                If blnResult3 = True Then

                    ' Now we are ready to read the list of computers.
                    If varHostInfo.OpenHostInfoEnum(intSectionLength) Then
                        ' The enumeration ends when the section length comes back as -1.
                        Do
                            objHostInfo = varHostInfo.GetNextHostInfoItem(intSectionLength)

                            If intSectionLength <> -1 Then
                                ' Items with a non-zero error number are left out of the saved
                                ' profile.
                                If objHostInfo.ErrorNumber = 0 Then
                                    rs.AddNew()

                                    rs("Profile Name") = strProfileName
                                    rs("Profile Type") = profileType
                                    rs("Domain Name") = objHostInfo.DomainName
                                    rs("Host Name") = objHostInfo.HostName
                                    rs("Data Source") = varDataSource
                                    If profileType = ScanProfileTypeEnum.spTypeImportedIPAddressList Then
                                        rs("IP Address") = objHostInfo.IPAddress
                                    End If
                                    rs.Update()
                                End If
                            End If
                            objHostInfo = Nothing
                        Loop While intSectionLength <> -1

                        ' Set once the enumeration has opened, even if every item was skipped. An
                        ' import with no usable hosts therefore succeeds and saves an empty list.
                        blnResult = True
                    End If
                End If

            End If
        End If

ErrorHandler_Exit:
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            mGlob.CloseRecordset(rs)
        Else
            mGlob.CloseRecordsetEx(rs)
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            mGlob.CloseConnection(conn)
        Else
            mGlob.CloseDBConnectionEx(conn)
        End If

        SaveImportedComputerList = blnResult
        Exit Function

ErrorHandler:
        If DomainScanFunctions.ISEmpty(mstrErrorLogPathFileName) = False Then
            ' The log entry is written under the name SaveProfileFromHostInfoMgrObject, so search
            ' the log for that name.
            DomainScanFunctions.WriteToLogFile(mstrErrorLogPathFileName, Err.Number, Err.Description, "ScanProfile", "SaveProfileFromHostInfoMgrObject", Nothing)
        End If

        blnResult = False
        Resume ErrorHandler_Exit
    End Function

    ''' <summary>
    ''' Rebuilds a host collection from a profile's detail rows. The collection is cleared, then
    ''' each row is added with its IP address (Nothing when NULL), domain and host, a status of 0
    ''' and no message. Returns True whenever the query ran, even when no rows came back.
    ''' </summary>
    Private Function LoadImportedListFromDB(ByVal strProfileName As String, ByVal profileType As ScanProfileTypeEnum, _
                                                            ByVal strDBPath As String, ByVal ProfileDetTblNme As String, _
                                                            ByRef varDetails As HostRegistry) As Boolean
        Dim blnResult As Boolean

        On Error GoTo ErrorHandler

        Dim blnResult2 As Boolean
        Dim conn As Object = Nothing
        Dim rs As Object = Nothing

        blnResult2 = False
        Dim blnResult3 As Boolean = False

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            blnResult2 = mGlob.OpenConnection(conn, strDBPath)
        Else
            blnResult2 = mGlob.OpenDBConnectionEx(conn, strDBPath)
        End If

        If blnResult2 = True Then
            Dim strDomainName As String
            Dim strHostName As String
            Dim strIPAddress As String
            Dim strSQL As String = "SELECT * FROM " & ProfileDetTblNme & " WHERE [Profile Name] = " & SqlLiteral(strProfileName)

            ' The collection is cleared only after the connection opens, so a failed connection
            ' leaves the caller's collection as it was.
            varDetails.RemoveAll()

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                blnResult3 = mGlob.OpenRecordSet(rs, strSQL, conn, mGlob.CursorTypeEnum.adOpenForwardOnly, _
                                mGlob.LockTypeEnum.adLockReadOnly, mGlob.CursorLocationEnum.adUseClient)
            Else
                blnResult3 = mGlob.OpenRecordsetEx(conn, rs, strSQL)
            End If

            If blnResult3 = True Then

                Do While Not rs.EOF

                    If Not IsDBNull(rs("IP Address").Value) Then
                        strIPAddress = rs("IP Address").Value
                    Else
                        strIPAddress = Nothing
                    End If

                    strDomainName = rs("Domain Name").Value
                    strHostName = rs("Host Name").Value

                    varDetails.AddIPAddress(strIPAddress, strDomainName, strHostName, 0, Nothing)

                    rs.MoveNext()
                Loop

                blnResult = True

            End If
        End If


ErrorHandler_Exit:
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            mGlob.CloseRecordset(rs)
        Else
            mGlob.CloseRecordsetEx(rs)
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            mGlob.CloseConnection(conn)
        Else
            mGlob.CloseDBConnectionEx(conn)
        End If

        LoadImportedListFromDB = blnResult
        Exit Function

ErrorHandler:
        If DomainScanFunctions.ISEmpty(mstrErrorLogPathFileName) = False Then
            DomainScanFunctions.WriteToLogFile(mstrErrorLogPathFileName, Err.Number, Err.Description, "ScanProfile", "LoadImportedListFromDB", Nothing)
        End If

        blnResult = False
        Resume ErrorHandler_Exit
    End Function

    ''' <summary>
    ''' Same as LoadImportedListFromDB, except that hosts are added through AddHost without IP
    ''' addresses.
    ''' </summary>
    Private Function LoadComputerListFromDB(ByVal strProfileName As String, ByVal profileType As ScanProfileTypeEnum, _
                                                            ByVal strDBPath As String, ByVal ProfileDetTblNme As String, _
                                                            ByRef varDetails As HostRegistry) As Boolean
        Dim blnResult As Boolean

        On Error GoTo ErrorHandler

        Dim blnResult2 As Boolean
        Dim conn As Object = Nothing
        Dim rs As Object = Nothing

        blnResult2 = False
        Dim blnResult3 As Boolean = False

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            blnResult2 = mGlob.OpenConnection(conn, strDBPath)
        Else
            blnResult2 = mGlob.OpenDBConnectionEx(conn, strDBPath)
        End If

        If blnResult2 = True Then
            Dim strDomainName As String
            Dim strHostName As String
            Dim strSQL As String = "SELECT * FROM " & ProfileDetTblNme & " WHERE [Profile Name] = " & SqlLiteral(strProfileName)

            varDetails.RemoveAll()

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                blnResult3 = mGlob.OpenRecordSet(rs, strSQL, conn, mGlob.CursorTypeEnum.adOpenForwardOnly, _
                                mGlob.LockTypeEnum.adLockReadOnly, mGlob.CursorLocationEnum.adUseClient)
            Else
                blnResult3 = mGlob.OpenRecordsetEx(conn, rs, strSQL)
            End If

            If blnResult3 = True Then

                Do While Not rs.EOF

                    strDomainName = rs("Domain Name").Value
                    strHostName = rs("Host Name").Value

                    varDetails.AddHost(strDomainName, strHostName, 0, Nothing)

                    rs.MoveNext()
                Loop

                blnResult = True

            End If
        End If


ErrorHandler_Exit:
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            mGlob.CloseRecordset(rs)
        Else
            mGlob.CloseRecordsetEx(rs)
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            mGlob.CloseConnection(conn)
        Else
            mGlob.CloseDBConnectionEx(conn)
        End If

        LoadComputerListFromDB = blnResult
        Exit Function

ErrorHandler:
        If DomainScanFunctions.ISEmpty(mstrErrorLogPathFileName) = False Then
            DomainScanFunctions.WriteToLogFile(mstrErrorLogPathFileName, Err.Number, Err.Description, "ScanProfile", "LoadComputerListFromDB", Nothing)
        End If

        blnResult = False
        Resume ErrorHandler_Exit
    End Function

    ''' <summary>
    ''' Reads IP addresses from a text file and adds each valid one to the varRemark collection,
    ''' together with the domain and host found by AuditDataUtility.LookupIPAddress. On a failed
    ''' lookup, the code at index 0 and the message at index 1 of the returned array are passed on.
    ''' Invalid addresses are skipped. Returns True once any address has been added.
    ''' </summary>
    Private Function ImportIPAddressListFromFile(ByVal objInputVar As Object, ByRef varRemark As Object) As Boolean
        Dim intFile As Short

        On Error GoTo ErrorHandler

        Dim blnResult As Boolean
        Dim intReturnValue As Integer
        Dim objAuditData As AuditDataUtility
        Dim strDomainName As String, strMsg As String, strHostName As String
        Dim strIPAddress As String = ""
        strDomainName = ""
        strHostName = ""
        Dim varRecdDomainName As Object = Nothing

        blnResult = False

        ' Same precondition as the computer-list import: a non-blank file name and a collection to
        ' fill; otherwise the result is False.
        If (Len(Trim(objInputVar)) > 0) And Not (varRemark Is Nothing) Then

            objAuditData = New AuditDataUtility

            objAuditData.AppPath = AppPath
            objAuditData.ErrorLogFileName = ErrorLogFileName


            ' Clear existing elements of varRemark.
            varRemark.RemoveAll()


            intFile = FreeFile()

            FileOpen(intFile, objInputVar, OpenMode.Input)

            Do While Not EOF(intFile)
                ' Each delimited field read by Input is treated as one address.
                Input(intFile, strIPAddress)

                intReturnValue = 0
                strMsg = Nothing

                If objAuditData.IsValidIPAddress(strIPAddress) = True Then
                    ' The domain and host passed to AddIPAddress are the variables handed to
                    ' LookupIPAddress. On failure, the result array supplies the code and the
                    ' message.
                    If Not objAuditData.LookupIPAddress(strIPAddress, False, strDomainName, strHostName, varRecdDomainName) Then
                        If IsNothing(varRecdDomainName) = False Then
                            intReturnValue = varRecdDomainName(0)
                            strMsg = varRecdDomainName(1)
                            varRecdDomainName = Nothing
                        End If
                    End If

                    If varRemark.AddIPAddress(strIPAddress, strDomainName, strHostName, intReturnValue, strMsg) Then
                        blnResult = True
                    End If
                End If

            Loop

        End If

ErrorHandler_Exit:
        ImportIPAddressListFromFile = blnResult
        objAuditData = Nothing

        If IsNothing(varRecdDomainName) = False Then
            varRecdDomainName = Nothing
        End If

        If intFile <> 0 Then
            FileClose(intFile)
        End If

        Exit Function

ErrorHandler:
        If DomainScanFunctions.ISEmpty(mstrErrorLogPathFileName) = False Then
            DomainScanFunctions.WriteToLogFile(mstrErrorLogPathFileName, Err.Number, Err.Description, "ScanProfile", "ImportIPAddressListFromFile", Nothing)
        End If

        blnResult = False
        Resume ErrorHandler_Exit

    End Function

    ''' <summary>
    ''' Returns the stored entries of an IP-list profile, optionally narrowed to one domain, with IP
    ''' suffixes controlled by additionalInfo. varNumHosts receives the entry count.
    ''' </summary>
    Friend Function GetImportedComputerList(ByVal strProfileName As String, _
                                    ByVal strDomainName As String, _
                                    ByRef varData As Object, _
                                    ByRef varNumHosts As Object, _
                                    ByVal additionalInfo As ScanConstants.ScanProfileAdditionalInfoTypeEnum) As Boolean

        Dim blnResult As Boolean
        Dim strErrMsg As String
        Dim profileType As ScanProfileTypeEnum

        GetImportedComputerList = False
        blnResult = False
        varNumHosts = 0

        If IsNothing(varData) = False Then
            varData = Nothing
        End If

        If GetProfileType(strProfileName, profileType) = True Then
            ' Only the IP-list type is handled here; any other type falls through with False and
            ' no error.
            If profileType = ScanProfileTypeEnum.spTypeImportedIPAddressList Then
                blnResult = GetProfileSelectedComputerList(strProfileName, profileType, _
                                             strDomainName, varData, additionalInfo)
                If blnResult = True Then
                    varNumHosts = UBound(varData) + 1
                Else
                    If IsNothing(Trim(strDomainName)) = True Then
                        strErrMsg = "Unable to retrieve computer list for" & _
                                    DomainScanFunctions.Quotes(strProfileName) & " profile."
                    Else
                        strErrMsg = "Unable to retrieve computer list for " & _
                                    DomainScanFunctions.Quotes(strDomainName) & " domain in " & _
                                    DomainScanFunctions.Quotes(strProfileName) & " profile."
                    End If
                    Err.Raise(ScanProfileErrorConstants.spErrorProfileComputerListReadFailed, _
                        "ScanProfile", strErrMsg)
                End If
            End If
        End If

        GetImportedComputerList = blnResult


    End Function


    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''                     Private Functions                          ''
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Function IsScanProfileStorageAvailable() As Boolean
        Dim blnResult As Boolean
        Dim strDBPath As String

        ' A presence check only: the MDB file must exist, or in SQL mode the per-machine database
        ' must exist. Tables are not checked here.
        strDBPath = IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, mGlob.CurrentPath(SAVED_PROFILES_DATABASE_PATH_AND_NAME), "NTFSSecurityAuditor-" & My.Computer.Name)

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            If Len(Dir(strDBPath, FileAttribute.Hidden Or _
                       FileAttribute.ReadOnly Or FileAttribute.System)) = 0 Then

                blnResult = False
            Else
                blnResult = True
            End If
        Else
            If DomainScanFunctions.CheckSQLExistence(strDBPath, mstrErrorLogPathFileName) = False Then
                blnResult = False
            Else
                blnResult = True
            End If
        End If

        IsScanProfileStorageAvailable = blnResult
    End Function

    ''' <summary>
    ''' Called at the start of most public methods, so every such call checks that the store exists
    ''' on disk or on the server. Each early Exit Function returns the default False.
    ''' </summary>
    Private Function IsObjInitialized() As Boolean
        '
        ' This method checks to see if the reqd. properties have been
        ' initialized.
        '
        Dim blnResult As Boolean

        blnResult = False
        If DomainScanFunctions.ISEmpty(Trim(mstrAppPath)) = True Then
            Exit Function
        End If

        If DomainScanFunctions.ISEmpty(Trim(mstrErrorLogPathFileName)) = True Then
            Exit Function
        End If

        ' This is the only requirement that goes beyond stored fields, so a store deleted after
        ' Initialize makes later calls raise spErrorObjectNotInitialized.
        If IsScanProfileStorageAvailable() = False Then
            Exit Function
        End If

        blnResult = True

        IsObjInitialized = blnResult
    End Function

    ''' <summary>
    ''' For example, O'Brien becomes 'O''Brien'. CStr turns the Object argument into text before the
    ''' quotes are doubled.
    ''' </summary>
    Private Function SqlLiteral(ByVal value As Object) As String
        '
        ' Returns the value as a single-quoted SQL string literal with
        ' embedded single quotes doubled.
        '
        Return "'" & Replace(CStr(value), "'", "''") & "'"
    End Function

End Class
End Namespace
