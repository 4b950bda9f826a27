' Collects NTFS and share permission and audit data for built-in reports. Callers first set the
' criteria through properties. The share loops then pass each share root, with its level,
' subfolder and domain entries, to a per-share collector. The recursive walkers visit the folders
' and files beneath a path, write each item's name to the report text and hand the item to a
' permission, search or audit collector. Criteria, table names, the cached server, domain and
' controller names, and the cancel flag are instance fields shared by these methods and the rest
' of this partial class. Prepare closes the processing dialog and saves the report status, derived
' from the cancel flag.
Imports System.Data.OleDb
Imports Microsoft.Win32
Imports System.Security.AccessControl
Imports System.IO
Imports System.DirectoryServices
Imports System.Security.Principal
Imports System.Runtime.InteropServices

Imports NTFSAuditorCommon.mGlob

Partial Public Class BuiltinReports

#Region "=== BUILT-IN REPORT LOCAL CONSTANTS ==="

    ''' <summary>
    ''' Passed as the module name to every WriteToLog call in this part of the class, so logged
    ''' errors can be traced here.
    ''' </summary>
    Private Const BUILTIN_REPORTS As String = "Built-in Reports"

    ''' <summary>
    ''' Each value with a leading $ is a different string from its plain counterpart (ALLOW versus
    ''' ALLOW_ONLY, SUCCESS versus SUCCESS_ONLY, ALL versus ALL_ONLY). A comparison matches only
    ''' when it uses the same constant that produced the value.
    ''' </summary>
    Public Const ALLOW As String = "$Allow"
    Public Const DENY As String = "$Deny"
    Public Const SUCCESS As String = "$Success"
    Public Const ALL As String = "$ALL"
    Public Const ALL_ONLY As String = "All"
    Public Const FAILURE As String = "$Failure"
    Public Const SUCCESS_ONLY As String = "Success"
    Public Const FAILURE_ONLY As String = "Failure"
    Public Const NOTINHERITED As String = "NI"
    Public Const INHERITED As String = "I"
    ''' <summary>
    ''' A five-character separator spelled as declared. Splitting text on it needs a string-based
    ''' split, because a single-character split would break on its individual characters.
    ''' </summary>
    Public Const SEPERATOR As String = "*$^&@"
    Public Const SAME_AS_PARENT As String = "Same as parent"
    Public Const YES As String = "Yes"
    Public Const NO As String = "No"
    Public Const SPECIAL As String = "Special"
    Public Const PERM_SEPERATOR As String = "#"
    Public Const UNKNOWN_ACCOUNT As String = "Unknown Account"
    Public Const TYPE_FOLDER As String = "Folder"
    Public Const TYPE_FILE As String = "File"
    Public Const READ_AND_WRITE As String = "Read and Write"
    Public Const READ As String = "Read"
    Public Const WRITE As String = "Write"
    Public Const ALLOW_ONLY As String = "Allow"
    Public Const DENY_ONLY As String = "Deny"

    Private Const DS_FORCE_REDISCOVERY As Long = 1

#End Region

#Region "=== Module Level Collection ==="
    ''' <summary>
    ''' Shared by every instance and filled by the constructor. Access is wrapped in SyncLock, so
    ''' constructors running on different threads do not add to the ArrayList at the same time.
    ''' </summary>
    Private Shared mInstances As New ArrayList
#End Region

    'Path where Application is executing
    Private strAppPath As String

    ''' <summary>
    ''' These two controller names are cleared, together with the assigned server, domain and
    ''' controller, whenever a share loop moves to a path on a different server.
    ''' </summary>
    Private LastDomainControllerName As String
    Private rslastacceptedDomController As String

    'Stores the domain for which report is prepared
    Private strUserdomainname As String

    'Stores the server name
    Private strServerName As String

    'Stores the path of the error log file
    Private strErrorLogFileName As String

    'Stores the share folder path
    Private strShareFolderPath As String

    'Stores when report has been prepared
    Private strReportDate As String

    ''' <summary>
    ''' Counter fields kept alongside the report state. Their values are maintained outside this
    ''' section.
    ''' </summary>
    Private shtReportCount As Short
    Private intStartCount As Integer

    'Indicates whether report collection has been canceled
    Private fCancelled As Boolean

    'Indicates whether report collection has been completed
    Private blnReportCollectionCompleted As Boolean

    'Stores the name of the table used for displaying report
    Private strTableName As String

    'Stores the share folder name
    Private strShareFolder As String

    'Stores Connection Manager Class Object
    Private objConnectionManager As NTFSAuditorCommon.ConnectionManager

    'Store handle to this application main window
    Private objAppWindowHandle As Object

    ''' <summary>
    ''' Names of the two tables the collected rows go to. CollectPermissions, both share loops and
    ''' the MainTable and FolderSecurityTable properties all write these same fields, so the last
    ''' writer wins.
    ''' </summary>
    Private strMainTableName As String
    Private strFolderSecTableName As String

    Private ReportCannotBeProcessed As Boolean = False

    'Indicates whether the report is being prepared by user clicking the Preview button
    Private blnIsInteractive As String = String.Empty

    Private lngItemCounter As Long = 0

    'Stores the report Id
    Private strReportID As String = String.Empty

    ''' <summary>
    ''' Parallel arrays stored by CollectPermissions. They hold, per share, the share path, its
    ''' enumeration setting and its subfolder level.
    ''' </summary>
    Private strBaseLevelFolderPermissions() As Object
    Private strSubFolderLevelList() As Object
    Private strBaseEnumSubfolderlevel() As Object

    ''' <summary>
    ''' Set from the caller's hide-identical flag in CollectPermissions.
    ''' </summary>
    Private blnHideIdenticalPermissions As Boolean
    Private blnIsFileReport As Boolean = False
    ''' <summary>
    ''' Replaced by a fresh result of strSetBasicPermissions for every share the share loops visit.
    ''' A value built for one share does not carry over to the next.
    ''' </summary>
    Private strBasicPermissionsList As New Dictionary(Of String, List(Of String))
    ''' <summary>
    ''' These getters return the stored list itself, not a copy, so a caller that adds to the
    ''' returned list changes this collector's criteria directly. The setters swap in the caller's
    ''' list object.
    ''' </summary>
    Private strSelectedAceTypes As New List(Of String)
    Private lstBasicPermissions As New List(Of String)
    Private lstAdvancedPermissions As New List(Of String)
    Private lstCommonPermissions As New List(Of String)

#Region "==== New Properties Added ===="

    ''' <summary>
    ''' Public fields that are also exposed through the Assigned* properties. Both routes read and
    ''' write the same storage, and the share loops clear them when the server changes.
    ''' </summary>
    Public _ServerName As String = String.Empty
    Public _Userdomainname As String = String.Empty
    Public _DomainController As String = String.Empty

    'Stores the current report name
    Private strReportName As String = String.Empty

    Private blnIsSearchReport As Boolean = False
    Private blnExactPermissions As Boolean = False

    Public Property ReportName() As String
        Get
            Return strReportName
        End Get
        Set(ByVal value As String)
            strReportName = value
        End Set
    End Property

    'This property indicates whether report is to be prepared for exact permissions
    Public Property ExactPermissions() As Boolean
        Get
            Return blnExactPermissions
        End Get
        Set(ByVal value As Boolean)
            blnExactPermissions = value
        End Set
    End Property

    'This property indicates whether search report is to be prepared or not
    Public Property IsSearchReport() As Boolean
        Get
            Return blnIsSearchReport
        End Get
        Set(ByVal value As Boolean)
            blnIsSearchReport = value
        End Set
    End Property

    Public Property SelectedAceTypes() As List(Of String)
        Get
            Return strSelectedAceTypes
        End Get
        Set(ByVal value As List(Of String))
            strSelectedAceTypes = value
        End Set
    End Property

    Public Property BasicPermissions() As List(Of String)
        Get
            Return lstBasicPermissions
        End Get
        Set(ByVal value As List(Of String))
            lstBasicPermissions = value
        End Set
    End Property

    Public Property CommonPermissions() As List(Of String)
        Get
            Return lstCommonPermissions
        End Get
        Set(ByVal value As List(Of String))
            lstCommonPermissions = value
        End Set
    End Property

    Public Property AdvancedPermissions() As List(Of String)
        Get
            Return lstAdvancedPermissions
        End Get
        Set(ByVal value As List(Of String))
            lstAdvancedPermissions = value
        End Set
    End Property


    Public Property AssignedServerName() As String
        Get
            Return _ServerName
        End Get
        Set(ByVal value As String)
            _ServerName = value
        End Set
    End Property

    Public Property AssignedDomainName() As String
        Get
            Return _Userdomainname
        End Get
        Set(ByVal value As String)
            _Userdomainname = value
        End Set
    End Property

    Public Property AssignedDomainController() As String
        Get
            Return _DomainController
        End Get
        Set(ByVal value As String)
            _DomainController = value
        End Set
    End Property

#End Region

#Region "==== Handle to Show/Hide Folders Processing dialog when the report is being collected ===="

    ''' <summary>
    ''' Created fresh in CollectPermissions. Prepare uses it without a null check, so Prepare
    ''' depends on CollectPermissions having run first on this instance.
    ''' </summary>
    Private WithEvents objProcessingDlg As ProcessingDialog

#End Region

#Region "==== Properties of Built-in Reports ===="

    Private Property ShareFolder() As String
        Get
            Return strShareFolder
        End Get
        Set(ByVal value As String)
            strShareFolder = value
        End Set
    End Property

    Public Property MainTable() As String
        Get
            Return strMainTableName
        End Get
        Set(ByVal value As String)
            strMainTableName = value
        End Set
    End Property

    Public Property FolderSecurityTable() As String
        Get
            Return strFolderSecTableName
        End Get
        Set(ByVal value As String)
            strFolderSecTableName = value
        End Set
    End Property

    Public WriteOnly Property ConnectionMGRObject() As Object
        Set(ByVal value As Object)
            ' The value arrives as Object and is converted implicitly to ConnectionManager here.
            ' Passing an object of another type raises a cast error at this line, before the other
            ' three fields are set.
            objConnectionManager = value
            ' the halves read the connection manager under these names
            objConnMgr = value
            ConManager = value
            DCConnectionManager = value
        End Set
    End Property

    '---------------------------------------------------------------------------------------
    ' Property  : AppPath
    ' Purpose   : Set/Get path to Application
    '---------------------------------------------------------------------------------------
    '
    Public Property AppPath() As String
        Get
            Return strAppPath
        End Get
        Set(ByVal value As String)
            strAppPath = value

            'Set application path in the global module
            modGlobal.gstrAppPath = value
        End Set
    End Property

    '---------------------------------------------------------------------------------------
    ' Property  : MainWindowHandle
    ' Purpose   : Set/Get Handle to Application's main window
    '---------------------------------------------------------------------------------------
    '
    Public Property MainWindowHandle() As Integer
        Get
            ' The handle is kept in an Object field and converted back to Integer on read.
            Return objAppWindowHandle
        End Get
        Set(ByVal value As Integer)
            objAppWindowHandle = value
        End Set
    End Property

    '---------------------------------------------------------------------------------------
    ' Property  : IsInteractive 
    ' Purpose   : Set/Get value that indicates whether Module is being used in interactive
    '             mode or not
    '---------------------------------------------------------------------------------------
    '
    Public Property IsInteractive() As String
        Get
            Return blnIsInteractive
        End Get
        Set(ByVal value As String)
            blnIsInteractive = value
        End Set
    End Property

    '---------------------------------------------------------------------------------------
    ' Property  : ErrorLogFileName
    ' Purpose   : Set the path the error log file
    '---------------------------------------------------------------------------------------
    '
    Public WriteOnly Property ErrorLogFileName() As String
        Set(ByVal value As String)
            strErrorLogFileName = value
        End Set
    End Property

    '---------------------------------------------------------------------------------------
    ' Property  : PermissionReportFolderTexbox
    ' Purpose   : Set the textbox that will contain the permission report
    '---------------------------------------------------------------------------------------
    '
    Public Property PermissionReportFolderTexboxORG() As RichTextBox = New RichTextBox

    Public Property PermissionReportFolderProcessingTexboxORG() As RichTextBox = New RichTextBox

    Public Property PermissionReportFolderTexboxORG_PowerExport() As TextBox = New TextBox

    Public Property PermissionReportFolderProcessingTexboxORG_PowerExport() As TextBox = New TextBox

    ''' <summary>
    ''' Non-empty text in this box is the cancel signal the walkers poll. Most checks trim the text
    ''' first, so spaces alone do not cancel. The subdirectory loops of the two file walkers compare
    ''' against "" without trimming, so there a box holding only spaces does cancel.
    ''' </summary>
    Public Property PermissionReportCancel() As TextBox = New TextBox

#End Region

#Region "=== PROPERTY DEFINITIONS ==="

    '---------------------------------------------------------------------------------------
    ' Property  : DomainName
    ' Purpose   : Set the name of domain for which report is being prepared
    '---------------------------------------------------------------------------------------
    '
    Public WriteOnly Property DomainName() As String
        Set(ByVal value As String)
            strUserdomainname = value
        End Set
    End Property

    '---------------------------------------------------------------------------------------
    ' Procedure : CurrentPath
    ' Purpose   : Return application path
    '---------------------------------------------------------------------------------------
    '
    Public Function CurrentPath(ByRef strFileName As String) As String
        ' Adds a backslash only when the application path does not already end in one. For
        ' example, "C:\App" with "a.log" gives "C:\App\a.log", and "C:\App\" with "a.log" gives
        ' the same result. The ByRef file name is not changed.
        CurrentPath = strAppPath & IIf(Right$(strAppPath, 1) <> "\", "\", "") & strFileName
    End Function

    '---------------------------------------------------------------------------------------
    ' Property  : ReportId
    ' Purpose   : Set report ID
    '---------------------------------------------------------------------------------------
    '
    Public Property ReportId() As String
        Get
            Return strReportID
        End Get
        Set(ByVal value As String)
            strReportID = value
        End Set
    End Property
#End Region

#Region "=== BUILT-IN REPORT PRIVATE VARIABLES ==="


#End Region

#Region "=== Module Level Collection ==="
    Public Sub New()
        ' Add ourself to the list
        SyncLock mInstances
            ' Stores a weak reference, so being in the shared list does not by itself keep the
            ' instance from being garbage collected.
            mInstances.Add(New WeakReference(Me))
        End SyncLock

    End Sub
#End Region


#Region "=== Audit Report Criteria ==="
    Private _AuditReportInfoSelection As NTFSAuditorCommon.AuditInfoSelection
    Public Property AuditReportInfoSelection() As NTFSAuditorCommon.AuditInfoSelection
        Get
            Return _AuditReportInfoSelection
        End Get
        Set(ByVal value As NTFSAuditorCommon.AuditInfoSelection)
            _AuditReportInfoSelection = value
        End Set
    End Property
#End Region

#Region "======== BUILT-IN REPORT ENHANCEMENTS ========"

    ' Do we Include original permission for inherited permissions
    Private _IsBasic As Boolean
    Public Property IsBasic() As Boolean
        Get
            Return _IsBasic
        End Get
        Set(ByVal value As Boolean)
            _IsBasic = value
        End Set
    End Property
    'Includes SID if true
    Private _Includesid As Boolean
    Public Property IncludeSID() As Boolean
        Get
            Return _Includesid
        End Get
        Set(ByVal value As Boolean)
            _Includesid = value
        End Set
    End Property
    'Includes membership if true
    Private _Membership As Boolean
    Public Property IncludeMembership() As Boolean
        Get
            Return _Membership
        End Get
        Set(ByVal value As Boolean)
            _Membership = value
        End Set
    End Property

    'Specifiy the resolution mode for inheritance
    'Included variable because the default value should 0
    Private _Inheritancemode As Integer = 0
    Public Property InheritanceMode() As Integer
        Get
            Return _Inheritancemode
        End Get
        Set(ByVal value As Integer)
            _Inheritancemode = value
        End Set
    End Property

    'Specifiy the structure name selected for the structure
    Private _TimeStampName As String = String.Empty
    Public Property TimeStampName() As String
        Get
            Return _TimeStampName
        End Get
        Set(ByVal value As String)
            _TimeStampName = value
        End Set
    End Property

#End Region

#Region "=== RECEIVES CRITERIA FOR COLLECTING BUILT-IN REPORTS ==="
    '---------------------------------------------------------------------------------------
    ' Property  : ReportAdvacedOptionCriterias
    ' Purpose   : Receives criteria and stores it into corresponding Module Level Variables
    '---------------------------------------------------------------------------------------
    '
    'It was written separately as we cannot use byRef if any predefined parameter is specifically mentioned in Report engine
    Public Sub CollectPermissions(ByVal varShareFoldersList() As Object, _
                                  ByVal varEnumShareFolderslevel() As Object, _
                                    ByVal varSubFolderlevelList() As Object, _
                                    ByVal strTableName1 As String, _
                                    ByVal strTableName2 As String, _
                                    ByVal blnHideIdenticalPermissons As Boolean)
        ' Any failure from here on, including creating or showing the dialog, is logged under
        ' "CollectPermissions" and the sub returns without rethrowing.
        On Error GoTo CollectPermissions_err

        ' These parameters are only stored here. Other members of the class read them later
        ' through the fields.
        Me.strBaseLevelFolderPermissions = varShareFoldersList
        Me.strSubFolderLevelList = varSubFolderlevelList
        Me.strBaseEnumSubfolderlevel = varEnumShareFolderslevel

        strMainTableName = strTableName1
        strFolderSecTableName = strTableName2

        'Sets the value that specifies whether identical ACE for inherited folder are to be hidden
        blnHideIdenticalPermissions = blnHideIdenticalPermissons

        'Create Processing Dialog
        objProcessingDlg = New ProcessingDialog
        ' A new progress window is built for every call. The window is attached to the processing
        ' dialog rather than shown directly.
        Dim frmProgress As New frmProgressDialog
        frmProgress.Text = "Working"

        'Assign the progress window to the Processing Dialog
        objProcessingDlg.ProgressDialog = frmProgress

        'Hide progress bar initially
        objProcessingDlg.ShowProgressBar(False)

        'Assign this object to the Processing Dialog
        objProcessingDlg.DataCollectorObject = Me

        'Hide cancel button initially
        objProcessingDlg.ShowCancelButton(False)
        ' The cancel button starts hidden and disabled. Prepare disables it again at its start.
        objProcessingDlg.CancelButtonEnabled = False

        'Show Processing Dialog
        objProcessingDlg.ShowDialog()

        Exit Sub

CollectPermissions_err:
        WriteToLog(Err.Number, _
                     Err.Description, _
                     BUILTIN_REPORTS, "CollectPermissions")
    End Sub
#End Region

#Region "=== PREPARE & DRAW REPORT ==="

    '---------------------------------------------------------------------------------------
    ' Procedure : PrepareReport
    ' Purpose   : Collect report data
    '---------------------------------------------------------------------------------------
    '
    Public Sub Prepare()

        ' Holds the status code saved at the end: "D" when collection completed and "C" otherwise.
        Dim strStatus As String

        ' Errors jump to PrepareReport_Err, which logs them and resumes at PrepareReport_Exit, so
        ' a failure still restores the wait cursor.
        On Error GoTo PrepareReport_Err

        'Disable cancel button until preparation starts
        objProcessingDlg.EnableCancelButton(False)

        'Hide progress bar when collecting top-level report data
        objProcessingDlg.ShowProgressBar(False)

        'Set initial description
        objProcessingDlg.SetReportDescription("Preparing to collect report...")

        'Set cursor to arrow cursor
        Cursor.Current = Cursors.Arrow

        Select Case ReportId
            Case "Report214"

            Case "Report215"

        End Select

        'Hide Processing Dialog
        Call objProcessingDlg.CloseDialog()

        ' A run that was not cancelled is marked completed. A cancelled run leaves the completed
        ' flag at whatever value it already had.
        If Not fCancelled Then
            blnReportCollectionCompleted = True
        End If

        'Save the report status
        strStatus = "D"
        ' Example: fCancelled is True and the completed flag was never set, so strStatus goes from
        ' "D" to "C" before it is saved.
        If Not blnReportCollectionCompleted Then
            strStatus = "C"
        End If
        ' Uses the fields, not locals: the server name gets a "\\" prefix, so "FS01" becomes
        ' "\\FS01". The share folder path is passed in both path positions.
        Call modReportStatus.SetReportStatus("\\" & strServerName, strShareFolderPath, strShareFolderPath, strReportDate, strStatus)

' The normal path falls through this label as well, so both success and error end by setting the
' wait cursor.
PrepareReport_Exit:
        'Set wait cursor
        Cursor.Current = Cursors.WaitCursor

        Exit Sub

PrepareReport_Err:

        WriteToLog(Err.Number, Err.Description, BUILTIN_REPORTS, "PrepareReport")
        Resume PrepareReport_Exit
    End Sub

#End Region

#Region "=== COLLECT NTFS/SHARE FOLDERS PERMISSIONS ==="
    '---------------------------------------------------------------------------------------
    ' Procedure : GetShareFoldersPermissions
    ' Purpose   : Collects NTFS/Share Folders permissions in a sequence to avoid duplicate
    '               permissions
    '---------------------------------------------------------------------------------------
    '
    Public Sub GetShareFolderPermissions(ByVal varShareFoldersList() As Object, _
        ByVal varEnumShareFolderslevel() As Object, _
        ByVal varSubFolderlevelList() As Object, _
      ByVal strTableName1 As String, _
      ByVal strTableName2 As String, _
      ByVal blnHideIdenticalPermissons As Boolean, _
      ByVal varShareDomainList() As Object)

        ' This local strServerName hides the field of the same name. The server found for each
        ' share never reaches the field that Prepare reports.
        Dim intCount As Integer  'Stores count
        Dim strServerName As String = String.Empty

        ' The loop runs from index 0 through GetUpperBound(0) - 1, reading the same index from all
        ' four arrays. For arrays with bounds 0 to 3, entries 0, 1 and 2 are visited. Any
        ' exception ends the loop, so shares after a failing one are not processed.
        Try

            ' Sets the arrow cursor before the loop.
            Cursor.Current = Cursors.Arrow
            strMainTableName = strTableName1
            strFolderSecTableName = strTableName2


            'Collect permissions for folders
            For intCount = 0 To varShareFoldersList.GetUpperBound(0) - 1
                'Stop collecting permissions if report collection is canceled
                If Not fCancelled Then

                    ' String.Compare is case-sensitive here. A path on "fs01" after "FS01" counts
                    ' as a server change and clears the cached names.
                    strServerName = GetServerNameFromUNCPath(varShareFoldersList(intCount))
                    If Not (String.Compare(strServerName, AssignedServerName) = 0) Then
                        ' Clears the cached controller, server and domain names so nothing
                        ' resolved for the previous server is reused. The assigned server is
                        ' cleared too, so a later share matches it only if something sets it again
                        ' before the next iteration.
                        AssignedDomainController = String.Empty
                        AssignedServerName = String.Empty
                        AssignedDomainName = String.Empty
                        LastDomainControllerName = String.Empty
                        rslastacceptedDomController = String.Empty

                    End If
                    ' Rebuilt for every share, not once per call, before the per-share collector
                    ' runs.
                    strBasicPermissionsList = strSetBasicPermissions()
                    'Collect only the permissions that do not exists
                    GetShareFolderPermissions_Withexe(strServerName, _
                                                                                                varShareFoldersList(intCount), _
                                                                                                varEnumShareFolderslevel(intCount), _
                                                                                                 varSubFolderlevelList(intCount), _
                                                                                                blnHideIdenticalPermissons, _
                                                                                                varShareDomainList(intCount))
                Else
                    ' Once cancelled, the remaining shares are skipped entirely.
                    Exit For
                End If

            Next

        Catch Ex As Exception

            ' In a Catch block, Err reflects the caught exception, so its number and description
            ' are what get logged.
            WriteToLog(Err.Number, Err.Description, BUILTIN_REPORTS, "GetShareFoldersPermissions")

        End Try

    End Sub

    '---------------------------------------------------------------------------------------
    ' Procedure : GetShareFilePermissions
    ' Purpose   : Collects NTFS/Share Files permissions in a sequence to avoid duplicate
    '               permissions
    '---------------------------------------------------------------------------------------
    '
    Public Sub GetShareFilePermissions(ByVal varShareFoldersList() As Object, ByVal varEnumShareFolderslevel() As Object, ByVal varSubFolderlevelList() As Object, ByVal strTableName1 As String, ByVal strTableName2 As String, ByVal blnHideIdenticalPermissons As Boolean, ByVal varShareDomainList() As Object)
        ' Same per-share flow as GetShareFolderPermissions, but this loop has no cancel check of
        ' its own. Every listed share up to GetUpperBound(0) - 1 is handed to the file collector
        ' unless an exception ends the loop.
        Dim intCount As Integer  'Stores count
        Dim strServerName As String = String.Empty

        Try

            strMainTableName = strTableName1
            strFolderSecTableName = strTableName2
            'Collect permissions for folders
            For intCount = 0 To varShareFoldersList.GetUpperBound(0) - 1
                strServerName = GetServerNameFromUNCPath(varShareFoldersList(intCount))
                ' Same case-sensitive server comparison and cache reset as the folder loop.
                If Not (String.Compare(strServerName, AssignedServerName) = 0) Then
                    AssignedDomainController = String.Empty
                    AssignedServerName = String.Empty
                    AssignedDomainName = String.Empty
                    LastDomainControllerName = String.Empty
                    rslastacceptedDomController = String.Empty

                End If
                ' The basic permission map is rebuilt per share here as well.
                strBasicPermissionsList = strSetBasicPermissions()
                'Collect only the permissions that do not exists
                GetShareFilePermissions_Withexe(strServerName, _
                                                                                            varShareFoldersList(intCount), _
                                                                                            varEnumShareFolderslevel(intCount), _
                                                                                             varSubFolderlevelList(intCount), _
                                                                                            blnHideIdenticalPermissons, _
                                                                                            varShareDomainList(intCount))
            Next

        Catch Ex As Exception

            WriteToLog(Err.Number, Err.Description, BUILTIN_REPORTS, "GetShareFilePermissions")

        End Try

    End Sub
#End Region

#Region "BuiltInReports addition Functions"

    ''' <summary>
    ''' Appends the full path of each immediate subfolder to the caller's list. If listing fails,
    ''' the error is logged under the name "CollectLevelFolderPath" and the list keeps whatever it
    ''' already held.
    ''' </summary>
    Private Sub subCollectFolders(ByVal strFolderpath As String, ByRef tmpcolln As List(Of String))

        Try
            Dim Ls_path As String
            For Each Ls_path In NetworkHost.GetDirectories(strFolderpath)
                tmpcolln.Add(Ls_path)
            Next Ls_path
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, BUILTIN_REPORTS, "CollectLevelFolderPath")
        End Try

    End Sub


    '---------------------------------------------------------------------------------------
    ' Procedure : ProcessDirectory
    ' Purpose   : A Recursive method that prints out the all folder names
    '---------------------------------------------------------------------------------------
    '
    Public Sub ProcessDirectory(ByVal blnEnumSubFolder As Boolean, ByVal targetDirectory As String, ByVal StrServerName As String, ByVal lbhidesamperm As Boolean)
        ' Errors are resumed past statement by statement. If GetDirectories fails,
        ' subdirectoryEntries stays Nothing and the loop below is skipped.
        On Error Resume Next
        Dim strSubDir As String

        'Process the list of files found in the directory.
        Dim subdirectoryEntries() As String = Nothing

        subdirectoryEntries = NetworkHost.GetDirectories(targetDirectory)
        ' Cancellation is checked once per folder, before any of its subfolders are handled.
        ' Non-blank text sets fCancelled and returns at once.
        If Me.PermissionReportCancel IsNot Nothing Then
            If Not String.IsNullOrEmpty(PermissionReportCancel.Text.Trim()) Then fCancelled = True : Exit Sub
        End If

        If subdirectoryEntries IsNot Nothing Then
            ' Walks depth-first in pre-order. Each subfolder is written and its permissions
            ' collected before its own subfolders are visited, and only then does the walk move to
            ' the next sibling.
            For Each strSubDir In subdirectoryEntries

                If Not String.IsNullOrEmpty(strSubDir) Then
                    'Stop collecting permissions if report collection is canceled
                    If Not fCancelled Then
                        'Add second level folder name to temporary table
                        Call SetReportsRichTextInfo(strShareFolder, System.IO.Path.GetFileName(strSubDir), String.Empty)

                        'Collect permissions
                        If Not IsSearchReport Then
                            'Collect the permissions for the folder object
                            Call GetFolderObjectEffectivePermission(StrServerName, strSubDir, lbhidesamperm)
                        Else
                            'Collect the permissions for the folder object
                            Call ProcessFolderLevelPermissions(StrServerName, strSubDir, lbhidesamperm)
                        End If

                        ' When subfolder enumeration is off, only the immediate subfolders of
                        ' targetDirectory are processed. Recursion depth equals the folder depth
                        ' below the root.
                        If blnEnumSubFolder Then
                            ProcessDirectory(blnEnumSubFolder, strSubDir, StrServerName, lbhidesamperm)
                        End If
                    Else
                        ' After cancellation each level stops at its next subfolder, so the whole
                        ' recursion unwinds without processing more folders.
                        Exit For
                    End If
                End If

                ' Checked once per subfolder after its processing. An error from any statement in
                ' that iteration is logged under "ProcessDirectory" and the walk continues.
                If Err.Number <> 0 Then

                    WriteToLog(Err.Number, Err.Description, BUILTIN_REPORTS, "ProcessDirectory")

                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same traversal as ProcessDirectory, with the same cancel checks and error logging. Every
    ''' folder goes to the audit collector, and IsSearchReport is not consulted.
    ''' </summary>
    Public Sub ProcessDirectoryForAudit(ByVal blnEnumSubFolder As Boolean, ByVal targetDirectory As String, ByVal StrServerName As String, ByVal lbhidesamperm As Boolean)
        On Error Resume Next
        Dim strSubDir As String

        'Process the list of files found in the directory.
        Dim subdirectoryEntries() As String = Nothing

        subdirectoryEntries = NetworkHost.GetDirectories(targetDirectory)
        If Me.PermissionReportCancel IsNot Nothing Then
            If Not String.IsNullOrEmpty(PermissionReportCancel.Text.Trim()) Then fCancelled = True : Exit Sub
        End If

        If subdirectoryEntries IsNot Nothing Then
            For Each strSubDir In subdirectoryEntries

                If Not String.IsNullOrEmpty(strSubDir) Then
                    'Stop collecting permissions if report collection is canceled
                    If Not fCancelled Then

                        'Add second level folder name to temporary table
                        Call SetReportsRichTextInfo(strShareFolder, System.IO.Path.GetFileName(strSubDir), String.Empty)

                        'Collect the permissions for the folder object
                        Call CheckFolderAuditPermissionsForReport(StrServerName, strSubDir, lbhidesamperm)

                        If blnEnumSubFolder Then
                            ' Recursion passes the same enumeration flag down, so a True value
                            ' walks the full depth below the starting folder.
                            ProcessDirectoryForAudit(blnEnumSubFolder, strSubDir, StrServerName, lbhidesamperm)
                        End If

                    Else
                        Exit For
                    End If
                End If

                ' Errors in an iteration are logged under "ProcessDirectoryForAudit" and the walk
                ' continues with the next subfolder.
                If Err.Number <> 0 Then

                    WriteToLog(Err.Number, Err.Description, BUILTIN_REPORTS, "ProcessDirectoryForAudit")

                End If

            Next
        End If

    End Sub

    ''' <summary>
    ''' Reports the files of targetDirectory first and then each subfolder, sending the subfolder
    ''' path itself to the file collectors. Example: a share holds f1.txt and folder A, and A holds
    ''' a.txt and folder B. With enumeration off, the order is f1.txt, A, a.txt, and B is never
    ''' reported. With it on, the recursion into A gives f1.txt, A, a.txt, B, then B's contents.
    ''' </summary>
    Public Sub ProcessDirectoryWithFile(ByVal targetDirectory As String, ByVal StrServerName As String, ByVal lbhidesamperm As Boolean, ByVal blnEnumSubFolders As Boolean)
        On Error Resume Next
        ' This check reads PermissionReportCancel without a null test, unlike ProcessDirectory.
        ' Errors are resumed past, and nothing is logged in this method.
        If Not String.IsNullOrEmpty(PermissionReportCancel.Text.Trim()) Then fCancelled = True : Exit Sub
        'Process the list of files found in the directory.
        Dim fileEntries() As String = NetworkHost.GetFiles(targetDirectory)
        Dim fileName As String
        Dim subdirectoryEntries() As String
        Dim subdirectoryName As String

        If fileEntries IsNot Nothing Then
            For Each fileName In fileEntries
                ' Setting the flag does not leave the loop. The remaining files are still
                ' iterated, but the fCancelled test below skips them.
                If Not String.IsNullOrEmpty(PermissionReportCancel.Text.Trim()) Then fCancelled = True
                If Not String.IsNullOrEmpty(fileName) Then
                    'Stop collecting permissions if report collection is canceled
                    If Not fCancelled Then

                        'Add the file name to temporary table
                        Call SetReportsRichTextInfo(strShareFolder, System.IO.Path.GetFileName(fileName), "")

                        'Collect permissions
                        If Not IsSearchReport Then
                            'Collect the permissions for the file object
                            Call GetFileObjectEffectivePermission(StrServerName, fileName, lbhidesamperm)
                        Else
                            ' Search reports send every file through SearchFileObjectPermission
                            ' instead of the effective-permission collector.
                            Call SearchFileObjectPermission(StrServerName, fileName, lbhidesamperm)
                        End If
                    End If
                End If
            Next fileName
        End If
        'Here Start again with File Permisions of the Folders
        subdirectoryEntries = NetworkHost.GetDirectories(targetDirectory)
        ' Subfolders are listed in a second call after the files are done, so files always come
        ' before folders at each level.
        If subdirectoryEntries IsNot Nothing Then
            For Each subdirectoryName In subdirectoryEntries

                If PermissionReportCancel IsNot Nothing Then
                    ' This check does not trim, so text consisting only of spaces also cancels at
                    ' this point.
                    If Not PermissionReportCancel.Text = "" Then
                        fCancelled = True
                    End If
                End If

                If subdirectoryName <> "" Then
                    If Not fCancelled = True Then
                        'Add the file name to temporary table
                        Call SetReportsRichTextInfo(strShareFolder, System.IO.Path.GetFileName(subdirectoryName), "")
                        'Collect permissions
                        If Not IsSearchReport Then
                            'Collect the permissions for the file object
                            Call GetFileObjectEffectivePermission(StrServerName, subdirectoryName, lbhidesamperm)
                        Else
                            Call SearchFileObjectPermission(StrServerName, subdirectoryName, lbhidesamperm)
                        End If
                        If blnEnumSubFolders Then
                            ' The recursive call lists the subfolder's files and its subfolders,
                            ' so the subfolder's files are not handled in this frame.
                            ProcessDirectoryWithFile(subdirectoryName, StrServerName, lbhidesamperm, blnEnumSubFolders)
                        Else
                            If Not String.IsNullOrEmpty(PermissionReportCancel.Text.Trim()) Then fCancelled = True : Exit Sub
                            ' With enumeration off, the subfolder's direct files are reported
                            ' here, one level down, and the walk goes no deeper.
                            Dim fileEntries1() As String = NetworkHost.GetFiles(subdirectoryName)
                            Dim fileName1 As String
                            If fileEntries1 IsNot Nothing Then
                                For Each fileName1 In fileEntries1
                                    ' Cancel is re-polled for every file, and once set the
                                    ' remaining files in this subfolder are skipped.
                                    If Not String.IsNullOrEmpty(PermissionReportCancel.Text.Trim()) Then fCancelled = True
                                    If Not String.IsNullOrEmpty(fileName1) Then
                                        'Stop collecting permissions if report collection is canceled
                                        If Not fCancelled Then

                                            'Add the file name to temporary table
                                            Call SetReportsRichTextInfo(strShareFolder, System.IO.Path.GetFileName(fileName1), "")

                                            'Collect permissions
                                            If Not IsSearchReport Then
                                                'Collect the permissions for the file object
                                                Call GetFileObjectEffectivePermission(StrServerName, fileName1, lbhidesamperm)
                                            Else
                                                Call SearchFileObjectPermission(StrServerName, fileName1, lbhidesamperm)
                                            End If
                                        End If
                                    End If
                                Next fileName1
                            End If
                        End If
                    End If
                End If

            Next subdirectoryName
        End If

    End Sub

    ''' <summary>
    ''' Same files-first traversal and cancel handling as ProcessDirectoryWithFile. Every file and
    ''' folder goes to the three-argument GetSharefolderPermissions collector instead, not the
    ''' seven-argument share loop, and IsSearchReport is not consulted.
    ''' </summary>
    Public Sub ProcessDirectoryWithFileForAudit(ByVal targetDirectory As String, ByVal StrServerName As String, ByVal lbhidesamperm As Boolean, ByVal blnEnumSubfolders As Boolean)
        On Error Resume Next
        If Not String.IsNullOrEmpty(PermissionReportCancel.Text.Trim()) Then fCancelled = True : Exit Sub
        'Process the list of files found in the directory.
        Dim fileEntries() As String = NetworkHost.GetFiles(targetDirectory)
        Dim fileName As String
        Dim subdirectoryEntries() As String
        Dim subdirectoryName As String
        If fileEntries IsNot Nothing Then
            For Each fileName In fileEntries
                ' Marks cancellation but keeps iterating. The fCancelled test skips each remaining
                ' file.
                If Not String.IsNullOrEmpty(PermissionReportCancel.Text.Trim()) Then fCancelled = True
                If Not String.IsNullOrEmpty(fileName) Then
                    'Stop collecting permissions if report collection is canceled
                    If Not fCancelled Then

                        'Add the file name to temporary table
                        Call SetReportsRichTextInfo(strShareFolder, System.IO.Path.GetFileName(fileName), "")

                        'Collect the permissions of files object
                        Call GetSharefolderPermissions(StrServerName, fileName, lbhidesamperm)

                    End If
                End If
            Next fileName
        End If
        'Here Start again with File Permisions of the Folders
        subdirectoryEntries = NetworkHost.GetDirectories(targetDirectory)
        ' Subfolders are handled only after all files of targetDirectory.
        If subdirectoryEntries IsNot Nothing Then
            For Each subdirectoryName In subdirectoryEntries

                If PermissionReportCancel IsNot Nothing Then
                    ' An untrimmed comparison, so spaces alone count as a cancel request here.
                    If Not PermissionReportCancel.Text = "" Then
                        fCancelled = True
                    End If
                End If

                If subdirectoryName <> "" Then
                    If Not fCancelled = True Then

                        'Add the file name to temporary table
                        Call SetReportsRichTextInfo(strShareFolder, System.IO.Path.GetFileName(subdirectoryName), "")

                        'Collect the permissions of files object
                        Call GetSharefolderPermissions(StrServerName, subdirectoryName, lbhidesamperm)

                        If blnEnumSubfolders Then
                            ' Recursion handles the subfolder's files and deeper folders itself.
                            ProcessDirectoryWithFileForAudit(subdirectoryName, StrServerName, lbhidesamperm, blnEnumSubfolders)

                        Else

                            If Not String.IsNullOrEmpty(PermissionReportCancel.Text.Trim()) Then fCancelled = True : Exit Sub

                            ' With enumeration off, only the direct files of each subfolder are
                            ' added, one level below targetDirectory.
                            Dim fileEntries1() As String = NetworkHost.GetFiles(subdirectoryName)
                            Dim fileName1 As String
                            If fileEntries1 IsNot Nothing Then
                                For Each fileName1 In fileEntries1
                                    If Not String.IsNullOrEmpty(PermissionReportCancel.Text.Trim()) Then fCancelled = True
                                    If Not String.IsNullOrEmpty(fileName1) Then
                                        'Stop collecting permissions if report collection is canceled
                                        If Not fCancelled Then

                                            'Add the file name to temporary table
                                            Call SetReportsRichTextInfo(strShareFolder, System.IO.Path.GetFileName(fileName1), "")

                                            'Collect the permissions of files object
                                            Call GetSharefolderPermissions(StrServerName, fileName1, lbhidesamperm)

                                        End If
                                    End If
                                Next fileName1

                            End If

                        End If

                    End If
                End If
            Next subdirectoryName
        End If

    End Sub


#End Region

#Region "NTFS migration New Report - Import"
    ''' <summary>
    ''' Walks the folder tree breadth-first, one level per pass, down to strDirectoryLevel levels
    ''' below strFolderPath. With a level of 2, pass 0 gathers the children of the root and pass 1
    ''' the grandchildren. Zero or a negative value runs no pass. Any failure is logged under
    ''' "TraverseSubFoldersLevel" and ends the walk.
    ''' </summary>
    Private Sub TraverseSubFoldersLevel(ByVal strFolderPath As String, ByVal strDirectoryLevel As Long, ByVal tmpBaseDirectory As String, ByVal lbhidesamperm As Boolean)
        Dim BaseLevel As New List(Of String)
        Dim Folderlevel As New List(Of String)
        Dim FolderLevel2 As List(Of String)
        Dim i As Integer
        Try
            BaseLevel.Add(strFolderPath)
            ' For the first pass the current level is the same list object as BaseLevel, holding
            ' only the root. The list created at declaration is discarded.
            Folderlevel = BaseLevel
            For i = 0 To strDirectoryLevel - 1
                ' A new list per pass collects every child of every folder in the current level.
                FolderLevel2 = New List(Of String)
                For Each tmpstr As String In Folderlevel
                    subCollectFolders(tmpstr, FolderLevel2)
                Next tmpstr
                ' BaseLevel is changed only after the pass has finished iterating the current
                ' level. On the first pass that level is BaseLevel itself, and changing it
                ' mid-iteration would raise an error.
                CopyItems(FolderLevel2, BaseLevel)
                ' The folders just found become the level expanded on the next pass.
                Folderlevel = FolderLevel2
            Next i
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, BUILTIN_REPORTS, "TraverseSubFoldersLevel")
        End Try

    End Sub
#End Region

End Class
