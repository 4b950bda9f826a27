' Lists the saved searches from the database in a list view and lets the user run, edit, delete or
' inspect the selected one. Running a search reads its stored settings into the
' BuiltinReportSelectionInfo and AuditInfoSelection objects that the caller supplies through the
' MObjReportInfo and MobjAuditInfo properties. The form then closes with OK, or with Yes when the
' run follows an edit, so the caller can go on to build the report. Preparation sets
' DatabaseHelper.REPORT_ID, and ADConnectionManager.BackEndDatabase decides whether each read or
' delete goes to the MDB file or to SQL. ReloadReports rebuilds the list and then the button
' states. Errors are written to the log through WriteToLog and are not shown to the user.
Imports NTFSAuditorCommon.mGlob
Imports NTFSAuditorCommon
Imports NTFSAUDITOR
Imports ReportScheduling

Namespace NTFSAUDITOR
Public Class frmSearchMain

    ''' <summary>
    ''' Passed to every WriteToLog call and to the activity window, so their entries name this form.
    ''' </summary>
    Public Const MODULE_NAME As String = "NTFSAuditor-Main-frmSearchMain"
    ''' <summary>
    ''' Read and written only through IsSearchLoaded in this form; a delete sets it to False.
    ''' </summary>
    Private Mblnsearchload As Boolean = False
    ''' <summary>
    ''' Preparation writes into this object but never creates it, so the caller must supply the
    ''' instance through MObjReportInfo before a search is run or edited.
    ''' </summary>
    Private MObjSearchReportinfo As BuiltinReportSelectionInfo
    ''' <summary>
    ''' Reached through MobjAuditInfo; only SACL searches write audit settings into it.
    ''' </summary>
    Dim MobjAduitInfo As AuditInfoSelection
    ''' <summary>
    ''' Text of the placeholder row. The selection logic and the button logic compare the first row
    ''' against it, ignoring case, to tell a real search from an empty list.
    ''' </summary>
    Public Const NO_REPORT As String = "No saved search(s) found. "


#Region " Form Events "


    ''' <summary>
    ''' A failure here is only logged, so the form still opens with whatever the list holds at that
    ''' point.
    ''' </summary>
    Private Sub frmSearchMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ReloadReports()

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "frmSearchMain_Load")
        End Try
    End Sub

#End Region

#Region " Helper Methods "

    Public Sub AddReportsToListView(ByVal DctItems As List(Of PowerSearchInfo))

        Dim objPowerSearchInfo As PowerSearchInfo
        Dim itmReports As ListViewItem
        Dim lvsiReport As ListViewItem.ListViewSubItem
        Dim lvsiReporttype As ListViewItem.ListViewSubItem
        Try
            ' Clearing first makes each call rebuild the list from scratch, so a reload after a
            ' delete or an edit leaves no stale rows.
            Me.lstSavedReports.Items.Clear()
            ' Nothing produces the placeholder row. An empty list that is not Nothing leaves the
            ' view with no rows at all.
            If Not IsNothing(DctItems) Then
                For Each objPowerSearchInfo In DctItems
                    ' The unsaved-search entry and blank names are skipped, so every row left in
                    ' the list names a stored search that can be run.
                    If String.Equals(objPowerSearchInfo.SearchName, "<New search(unsaved)>", StringComparison.InvariantCultureIgnoreCase) = False AndAlso String.IsNullOrEmpty(objPowerSearchInfo.SearchName) = False Then
                        ' The search name is used as both key and text. Every handler reads the
                        ' name back from Text to find the stored search.
                        itmReports = Me.lstSavedReports.Items.Add(objPowerSearchInfo.SearchName, objPowerSearchInfo.SearchName, "report")
                        lvsiReport = New ListViewItem.ListViewSubItem()
                        lvsiReport.Text = objPowerSearchInfo.SearchDescription
                        lvsiReporttype = New ListViewItem.ListViewSubItem()
                        ' Example: SearchType "DACL" gives "Permissions (DACL)". Any other value,
                        ' such as "SACL", gives "Auditing (SACL)".
                        If objPowerSearchInfo.SearchType = "DACL" Then
                            lvsiReporttype.Text = "Permissions " + "(" + objPowerSearchInfo.SearchType + ")"
                        Else
                            lvsiReporttype.Text = "Auditing " + "(" + objPowerSearchInfo.SearchType + ")"
                        End If
                        ' Inserting at 1 and then at 2 places the description and the type right
                        ' after the item text, giving the column order name, description, type.
                        itmReports.SubItems.Insert(1, lvsiReport)
                        itmReports.SubItems.Insert(2, lvsiReporttype)
                    End If
                Next
            Else
                Dim objNoreportListviewitem As ListViewItem
                objNoreportListviewitem = New ListViewItem
                objNoreportListviewitem.Text = NO_REPORT
                Me.lstSavedReports.Items.Add(objNoreportListviewitem)
            End If
            ' Only a real search is pre-selected, so the handlers that read SelectedItems(0) have
            ' a target. The placeholder row stays unselected.
            If Me.lstSavedReports.Items.Count > 0 AndAlso String.Equals(Me.lstSavedReports.Items(0).Text, NO_REPORT, StringComparison.InvariantCultureIgnoreCase) = False Then
                Me.lstSavedReports.Items(0).Selected = True
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddReportsToListView")

        End Try
    End Sub

    ''' <summary>
    ''' The list must be rebuilt before EnableManipulationItems runs, because the button states are
    ''' worked out from the rebuilt list.
    ''' </summary>
    Public Sub ReloadReports()

        Dim Litems As New List(Of NTFSAuditorCommon.PowerSearchInfo)

        Try
            Litems = DatabaseHelper.LoadSavedSearchReports()
            Me.AddReportsToListView(Litems)
            Me.EnableManipulationItems()

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ReloadReports")

        End Try

    End Sub

    ''' <summary>
    ''' The placeholder row counts as an item, so a count above zero alone would enable the buttons
    ''' for an empty list. The first row's text is checked as well.
    ''' </summary>
    Public Sub EnableManipulationItems()

        Try
            If Me.lstSavedReports.Items.Count > 0 AndAlso String.Equals(Me.lstSavedReports.Items(0).Text, NO_REPORT, StringComparison.InvariantCultureIgnoreCase) = False Then
                Me.CmdEdit.Enabled = IIf(Me.lstSavedReports.Items.Count > 0, True, False)
                Me.CmdDelete.Enabled = IIf(Me.lstSavedReports.Items.Count > 0, True, False)
                Me.CmdDetails.Enabled = IIf(Me.lstSavedReports.Items.Count > 0, True, False)
                Me.CmdGenerate.Enabled = IIf(Me.lstSavedReports.Items.Count > 0, True, False)
            Else
                ' With no rows, or only the placeholder, all four buttons are turned off. The
                ' click handlers still check the selection on their own.
                Me.CmdEdit.Enabled = False
                Me.CmdDelete.Enabled = False
                Me.CmdDetails.Enabled = False
                Me.CmdGenerate.Enabled = False

            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "EnableManipulationItems")

        End Try
    End Sub


    ''' <summary>
    ''' Passed ByRef to PrepareFolderPermissionsReport. VB reads the getter and, when that call
    ''' returns normally, writes the value back through this setter.
    ''' </summary>
    Public Property MobjAuditInfo() As AuditInfoSelection
        Get
            Return MobjAduitInfo
        End Get
        Set(ByVal value As AuditInfoSelection)
            MobjAduitInfo = value
        End Set
    End Property

    Public Property IsSearchLoaded() As Boolean
        Get
            Return Mblnsearchload
        End Get
        Set(ByVal value As Boolean)
            Mblnsearchload = value
        End Set
    End Property


    ''' <summary>
    ''' Must hold an object before Generate or Edit runs, since those handlers set members on it
    ''' directly.
    ''' </summary>
    Public Property MObjReportInfo() As BuiltinReportSelectionInfo
        Get
            Return MObjSearchReportinfo
        End Get
        Set(ByVal value As BuiltinReportSelectionInfo)
            MObjSearchReportinfo = value
        End Set
    End Property

#End Region

#Region " Manipulation Buttons Click Procedures "


    ''' <summary>
    ''' Fills the two ByRef settings objects from the stored rows of the named search. Any error is
    ''' logged and cleanup still runs, then an exception is thrown so callers do not continue with
    ''' incomplete settings. BRSelectionInfoobject must be non-Nothing before the call.
    ''' </summary>
    Private Sub PrepareFolderPermissionsReport(ByRef Strtaskname As String, ByRef BRSelectionInfoobject As BuiltinReportSelectionInfo, ByRef PSearchpermissionselectioninfo As AuditInfoSelection)

        ' Any error jumps to L1, which logs it, marks the failure and resumes at the cleanup in
        ' L0.
        On Error GoTo L1
        Dim strPermission As String
        ' Filled by GetSavedShareFolderList; its length gives the folder counter below.
        Dim WhereClauseDictionary() As Object = Nothing
        Dim lstStrcollection As New List(Of String)
        Dim lstBasicpermcollection As New List(Of String)
        Dim lstAdvpermcollection As New List(Of String)
        Dim lstCommonpermcollection As New List(Of String)
        Dim blnHideIdenticalPermissions As Boolean = False
        Dim blnIncludeFiles As Boolean = False
        Dim blnExactpermissions As Boolean = False
        Dim blnAllLevels As Boolean = False

        Dim blnIsADAuditReport As Boolean = False
        Dim blnFailed As Boolean = False
        Dim intInheritanceMode As Integer
        Dim strPermissionType As String = Nothing
        Dim strTableName As String = String.Empty
        Dim strPermClause As String = String.Empty
        Dim strBasic As String = String.Empty
        Dim strReportCategory As String = String.Empty

        ' The form is repainted and pending messages are processed before the long database reads,
        ' so it is not left half drawn.
        Me.Refresh()
        Application.DoEvents()

        Cursor.Current = Cursors.WaitCursor
        ' Opened here and closed at L0 on both the success path and the failure path.
        Call openactivitywindow(MODULE_NAME, "Generating " & Strtaskname & "...")

        DatabaseHelper.GetReportDetails(Strtaskname, blnIsADAuditReport, intInheritanceMode, strPermClause, strPermissionType, blnHideIdenticalPermissions, blnIncludeFiles, blnExactpermissions, strBasic, strReportCategory)

        ' DACL and SACL each pick an ACE table and a report key. Any other value leaves the table
        ' name empty and leaves the shared DatabaseHelper.REPORT_ID at whatever an earlier run
        ' set.
        If strBasic = "DACL" Then
            strTableName = "tblSelectedAceTypes"
            DatabaseHelper.REPORT_ID = "Report255"
        ElseIf strBasic = "SACL" Then
            strTableName = "tblSelectedAuditTypes"
            DatabaseHelper.REPORT_ID = "Report256"
        End If

        ' Only a stored "Y" marks the report as basic.
        If strReportCategory = "Y" Then
            BRSelectionInfoobject.IsBasic = True
        Else
            BRSelectionInfoobject.IsBasic = False
        End If
  
        ' Backend MDB uses the local database name, any other value uses the SQL database name.
        GetSearchPermReportLevelOptions(CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Power Search"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))), Strtaskname, blnHideIdenticalPermissions, blnIncludeFiles, blnExactpermissions)
        ' Reading the folder list for the search type can also fill part of the audit settings
        ' object.
        DatabaseHelper.GetSavedShareFolderList(strBasic, Strtaskname, WhereClauseDictionary, PSearchpermissionselectioninfo)
        DatabaseHelper.GetSelectedAceList(strTableName, Strtaskname, lstStrcollection)
        DatabaseHelper.GetSelectedBasicPermissions(Strtaskname, lstBasicpermcollection)
        DatabaseHelper.GetSelectedAdvancedPermissions(Strtaskname, lstAdvpermcollection)
        DatabaseHelper.GetSelectedCommonPermissions(Strtaskname, lstCommonpermcollection)

        ' The counter is the highest index, not the count: three stored folders give Length 3 and
        ' a counter of 2. If the array is still Nothing here, reading Length raises an error,
        ' which is handled at L1.
        BRSelectionInfoobject.SharedFolderCounter = WhereClauseDictionary.Length - 1
        BRSelectionInfoobject.GroupsRequired = blnAllLevels
        BRSelectionInfoobject.SharedFolderList = WhereClauseDictionary
        BRSelectionInfoobject.IsDialogCancelled = False
        BRSelectionInfoobject.SelectedAceTypes = lstStrcollection
        BRSelectionInfoobject.BasicPermissions = lstBasicpermcollection
        ' Copies the key chosen above, so a DACL run carries "Report255" and a SACL run carries
        ' "Report256".
        BRSelectionInfoobject.ReportKey = DatabaseHelper.REPORT_ID
        BRSelectionInfoobject.AdvancedPermissions = lstAdvpermcollection
        BRSelectionInfoobject.CommonPermissions = lstCommonpermcollection
        BRSelectionInfoobject.SearchReportName = Strtaskname
        BRSelectionInfoobject.IncludeFiles = blnIncludeFiles
        BRSelectionInfoobject.ExactPermissions = blnExactpermissions
        BRSelectionInfoobject.InheritanceMode = intInheritanceMode
        BRSelectionInfoobject.IsSearchReport = True
        BRSelectionInfoobject.IsAuditReport = False
        ' Audit settings are filled only for SACL searches. A DACL run leaves
        ' PSearchpermissionselectioninfo untouched apart from the folder-list call.
        If strBasic = "SACL" Then

            BRSelectionInfoobject.IsAuditReport = True
            PSearchpermissionselectioninfo.Permissions = lstAdvpermcollection
            PSearchpermissionselectioninfo.IncludeFiles = blnIncludeFiles
            PSearchpermissionselectioninfo.IsExactPermissions = blnExactpermissions
            PSearchpermissionselectioninfo.InheritanceMode = intInheritanceMode
            PSearchpermissionselectioninfo.ReportName = Strtaskname
            PSearchpermissionselectioninfo.ReportID = DatabaseHelper.REPORT_ID
            ' Each stored type sets its own flag. The flags are only ever set to True here, so a
            ' flag already True on the passed object stays True. Example: "Success" and "Failure"
            ' set IsSuccess and IsFailure and leave IsAll unchanged.
            For Each strPermission In lstStrcollection
                If CStr(strPermission) = "Success" Then
                    PSearchpermissionselectioninfo.IsSuccess = True
                ElseIf CStr(strPermission) = "Failure" Then
                    PSearchpermissionselectioninfo.IsFailure = True
                ElseIf CStr(strPermission) = "Both Success and Failure" Then
                    PSearchpermissionselectioninfo.IsAll = True
                End If
            Next strPermission
        End If

        DatabaseHelper.LockWindowUpdate(0)
        ' The form closes before the cleanup; the success path then falls through into L0.
        Me.Close()

' Reached by falling through on success and by Resume L0 after an error. In both cases the cursor,
' the window lock and the activity window are restored.
L0:
        If Not IsNothing(WhereClauseDictionary) Then
            WhereClauseDictionary = Nothing
        End If
        Cursor.Current = Cursors.Default
        DatabaseHelper.LockWindowUpdate(0)
        Call closeactivitywindow()
        If blnFailed Then
            ' The error handler is turned off first. While it is active, the Throw would jump back
            ' to L1 and loop instead of reaching the caller.
            On Error GoTo 0
            Throw New ApplicationException("Search settings could not be read for " & Strtaskname & ".")
        End If
        Exit Sub

L1:
        WriteToLog(Err.Number, Err.Description, MODULE_NAME, "PrepareFolderPermissionsReport")
        blnFailed = True
        ' Resume clears the error and continues at the cleanup, where blnFailed makes the method
        ' throw.
        Resume L0
    End Sub


    Private Sub cmdGenerate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdGenerate.Click
        Dim strSearchName As String = String.Empty
        Try
            ' Running needs a selected row. Without one the user is told, and nothing is read.
            If Not Me.lstSavedReports.SelectedItems.Count > 0 Then
                MessageBox.Show("Select a search to run.", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            strSearchName = Me.lstSavedReports.SelectedItems(0).Text
            ' If preparation throws, the catch below logs the error, and the category flags and
            ' the dialog result are never set.
            PrepareFolderPermissionsReport(strSearchName, MObjReportInfo, MobjAuditInfo)
            ' Runs only when preparation succeeded, because errors there are logged and then
            ' thrown.
            MObjReportInfo.ReportCategory = "Power Search"
            MObjReportInfo.IspermissionReport = True
            MObjReportInfo.IsSearchReport = True
            MObjReportInfo.SearchReportName = strSearchName
            ' OK tells the caller that both settings objects are filled and the report can be
            ' built.
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdGenerate_Click")

        End Try
    End Sub

    ''' <summary>
    ''' Reads the three per-search display options for one task. Only a stored "Y" counts as True,
    ''' and only the first matching row is read. When no row is found, only
    ''' blnHideIdenticalPermissions is reset. The other two keep the caller's values. A backend
    ''' value other than MDB or SQL reads nothing.
    ''' </summary>
    Public Sub GetSearchPermReportLevelOptions(ByVal strDBFullPath As String, ByVal strReportID As String, ByRef blnHideIdenticalPermissions As Boolean, ByRef blnIncludeFiles As Boolean, ByRef blnExactpermissions As Boolean)

        On Error GoTo L1
        Dim objADODBConnection As Object
        Dim objrecordset As Object

        objADODBConnection = Nothing
        objrecordset = Nothing
        blnHideIdenticalPermissions = False

        ' The table name depends on the backend. MDB reads tblFolderPermReportLevelOptions, and
        ' SQL reads the same table with a PowerSearch prefix.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objADODBConnection = CreateObject("ADODB.Connection")
            objrecordset = CreateObject("ADODB.Recordset")

            If NTFSAuditorCommon.mGlob.OpenConnection(objADODBConnection, strDBFullPath) Then
                ' strReportID carries the task name and is matched against TaskName. Forward-only,
                ' read-only access is enough because only the first row is read.
                If NTFSAuditorCommon.mGlob.OpenRecordSet(objrecordset, "SELECT * FROM [tblFolderPermReportLevelOptions] WHERE [TaskName] = " & NTFSAuditorCommon.mGlob.Quotes(strReportID), objADODBConnection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly) Then
                    If Not objrecordset.EOF Then
                        ' Example: a row holding "Y", "N" and "Y" in the three fields gives True,
                        ' False and True.
                        blnHideIdenticalPermissions = IIf(objrecordset.Fields("Hide Identical Permissions").Value = "Y", True, False)
                        blnIncludeFiles = IIf(objrecordset.Fields("Include Files").Value = "Y", True, False)
                        blnExactpermissions = IIf(objrecordset.Fields("Show Exact Permissions").Value = "Y", True, False)
                    End If
                    NTFSAuditorCommon.mGlob.CloseRecordset(objrecordset, True)
                End If
                NTFSAuditorCommon.mGlob.CloseConnection(objADODBConnection)
            End If
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            If DatabaseHelper.OpenDBConnectionEx(objADODBConnection, strDBFullPath) Then
                If OpenRecordsetEx(objADODBConnection, objrecordset, "SELECT * FROM [PowerSearchtblFolderPermReportLevelOptions] WHERE [TaskName] = " & NTFSAuditorCommon.mGlob.Quotes(strReportID)) Then
                    If Not objrecordset.EOF Then
                        blnHideIdenticalPermissions = IIf(objrecordset.Fields("Hide Identical Permissions").Value = "Y", True, False)
                        blnIncludeFiles = IIf(objrecordset.Fields("Include Files").Value = "Y", True, False)
                        blnExactpermissions = IIf(objrecordset.Fields("Show Exact Permissions").Value = "Y", True, False)
                    End If
                    DatabaseHelper.CloseRecordsetEx(objrecordset)
                End If
                DatabaseHelper.CloseDBConnectionEx(objADODBConnection)
            End If
        End If

L0:
        ' Covers the error path, where the jump to L1 skips the normal close calls and can leave
        ' the recordset or connection open.
        If Not objrecordset Is Nothing AndAlso objrecordset.State Then
            objrecordset.Close()
        End If

        If Not objADODBConnection Is Nothing AndAlso objADODBConnection.State Then
            objADODBConnection.Close()
        End If

        objADODBConnection = Nothing
        objrecordset = Nothing
        Exit Sub

L1:
        WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetSearchPermReportLevelOptions")
        ' The error is logged but not raised. The caller therefore goes on with whatever flag
        ' values were set before the failure.
        GoTo L0
    End Sub

    ''' <summary>
    ''' Deletes only after the user confirms. Choosing No, or having no selection, does nothing.
    ''' </summary>
    Private Sub CmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdDelete.Click

        Dim strSearchName As String = String.Empty
        Dim objDialogResult As DialogResult
        Try
            objDialogResult = New DialogResult
            If Not Me.lstSavedReports.SelectedItems.Count > 0 Then
                Exit Sub
            End If
            strSearchName = Me.lstSavedReports.SelectedItems(0).Text
            objDialogResult = MessageBox.Show("Do you want to delete " & NTFSAuditorCommon.mGlob.Quotes(strSearchName) & "?", "NTFS Security Auditor", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If objDialogResult = DialogResult.Yes Then
                RemoveSearch(strSearchName)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CmdDelete_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every row of the named search from each listed table and then reloads the list.
    ''' Returns True only when all deletions and the reload finish without an exception. A failure
    ''' partway through leaves the earlier tables already cleared and skips the reload.
    ''' </summary>
    Public Function RemoveSearch(ByVal SearchName As String, Optional ByVal ParentWindow As IWin32Window = Nothing) As Boolean
        Dim strtable As String
        Dim strPreviewTables() As String
        Dim tablename As String
        Dim blnStatus As Boolean = False

        Try
            ' Names are stored without the prefix. MDB deletes from them as they are in
            ' PowerSearch.dat, and SQL prefixes and brackets them.
            strPreviewTables = New String() {"tblSharedFoldersList", "tblAccountsList", "tblFolderPermReportLevelOptions", "tblReportHostInputSettings", _
                "tblHostsListForObjectEnum", "tblStatus", "tblError", "tblSelectedAceTypes", "tblSelectedBasicPermissions", _
                "tblSelectedAdvancedPermissions", "tblSearchReports", "tblFolders-PowerSearch-Property ", "tblFolders-PowerSearch-Security"}



            For Each tablename In strPreviewTables
                strtable = String.Empty
                ' Example: "tblStatus" becomes "[PowerSearchtblStatus]". Only the SQL branch uses
                ' this value.
                strtable = "[" & "PowerSearch" & tablename & "]"
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    NTFSAuditorCommon.mGlob.Zap(tablename, CurrentPath("PowerSearch.dat", True), "[TaskName]=" & NTFSAuditorCommon.mGlob.Quotes(SearchName))
                Else
                    ' The SQL database name is built from the machine name, so rows are deleted in
                    ' that machine's database.
                    DatabaseHelper.ZapSQLTable(strtable, "NTFSSecurityAuditor-" & CStr(My.Computer.Name), "[TaskName]=" & NTFSAuditorCommon.mGlob.Quotes(SearchName))
                End If
            Next

            ReloadReports()
            ' Reset after the deletion, once the list has been rebuilt without the search.
            IsSearchLoaded = False
            blnStatus = True

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "RemoveSearch")

        End Try
        Return blnStatus

    End Function
    ''' <summary>
    ''' Opens the wizard on the selected search. If the wizard saves, the user is offered an
    ''' immediate run.
    ''' </summary>
    Private Sub cmdEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdEdit.Click
        Dim strSearchName As String = String.Empty
        Dim objEditSearch As frmPowerSearchWizard
        ' A fresh object is handed to the wizard. Its IsDialogCancelled flag, together with the
        ' dialog result, decides whether the edit counts as saved.
        Dim objBRSelectionInfo As New BuiltinReportSelectionInfo
        Dim editsearch As DialogResult
        Dim objresult As DialogResult
        editsearch = New DialogResult

        Try
            If Me.lstSavedReports.SelectedItems.Count > 0 Then
                strSearchName = Me.lstSavedReports.SelectedItems(0).Text

                objEditSearch = New frmPowerSearchWizard
                ' MObjReportInfo is written before the wizard opens, so it must already exist or
                ' the catch logs the error.
                MObjReportInfo.IsSearchReport = True
                MObjReportInfo.ReportKey = DatabaseHelper.REPORT_ID
                objEditSearch.BRSelectionInfoObject = objBRSelectionInfo
                objEditSearch.IsSearchLoaded = True
                objEditSearch.SearchReportName = strSearchName
                editsearch = objEditSearch.ShowDialog
                ' Disposed right after ShowDialog returns; the result is already held in
                ' editsearch.
                objEditSearch.Dispose()
                objEditSearch = Nothing
                ' A saved edit needs both a result other than Cancel and IsDialogCancelled False.
                If editsearch <> Windows.Forms.DialogResult.Cancel AndAlso objBRSelectionInfo.IsDialogCancelled = False Then
                    objresult = MessageBox.Show("Search '" & strSearchName & "' updated successfully. Do you want to run this search now?", "NTFS Security Auditor", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    If objresult = Windows.Forms.DialogResult.Yes Then
                        strSearchName = Me.lstSavedReports.SelectedItems(0).Text
                        ' The same steps as Generate follow, but the form closes with Yes rather
                        ' than OK.
                        PrepareFolderPermissionsReport(strSearchName, MObjReportInfo, MobjAuditInfo)
                        MObjReportInfo.ReportCategory = "Power Search"
                        MObjReportInfo.IspermissionReport = True
                        MObjReportInfo.IsSearchReport = True
                        MObjReportInfo.SearchReportName = strSearchName
                        Me.DialogResult = Windows.Forms.DialogResult.Yes
                        Me.Close()
                        Exit Sub
                    End If
                End If
            End If
            ' Reached when no row is selected, the wizard is cancelled or the user declines the
            ' run. The list is rebuilt so changed entries show.
            ReloadReports()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdEdit_Click")

        End Try


    End Sub

    ''' <summary>
    ''' Shows the stored settings of the selected search in a modal summary form. Errors are logged
    ''' under the name "cmdShowSummary_Click".
    ''' </summary>
    Private Sub CmdDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdDetails.Click
        Dim objSearchSummary As New SearchSettingsForm
        Dim strSearchName As String = String.Empty
        Try
            If Not Me.lstSavedReports.SelectedItems.Count > 0 Then
                Exit Sub
            End If
            strSearchName = Me.lstSavedReports.SelectedItems(0).Text
            ' The summary is loaded by search name before the form is shown.
            objSearchSummary.LoadSearchSummary(strSearchName)
            objSearchSummary.ShowDialog()
            objSearchSummary.Dispose()
            objSearchSummary = Nothing
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdShowSummary_Click")

        End Try
    End Sub

#End Region
   

End Class
End Namespace
