' Gathers the shared folders that a permissions report will scan into this wizard's lvwFolders
' list, and sets the wizard's step count from the report chosen in the tree. Folder paths arrive
' in three ways: imported from a text file (BrowseImportFile opens a processing dialog, and
' Prepare runs ImportUNCFolderPathListFromFile), picked in a domain tree dialog, or looked up from
' the report's stored host list. For the stored hosts, LoadReportHosts reads the host names,
' HasUnenumeratedHosts checks them against a status table, and AddSharesForServers adds their
' recorded shares. The numeric suffix of the key in _selectedReport sets the step count and picks
' the share-input routine.
Imports NTFSAuditorCommon
Imports ReportScheduling
Imports ReportScheduling.DatabaseHelper
Imports ReportScheduling.StartupHelpers

Namespace NTFSAUDITOR
Partial Public Class frmBRWizardForPermission
    Inherits System.Windows.Forms.Form

    Dim _isInitialized As Boolean = False
    ''' <summary>
    ''' ShowEnterpriseSelection fills this one instance again on each click and hands it to the
    ''' domain tree dialog, so values set on an earlier click carry over unless they are reassigned.
    ''' </summary>
    Private _searchCriteria As SearchInfo = New SearchInfo
    Dim _dcServers As New Dictionary(Of String, String)
    Dim _sharePathMap As New Dictionary(Of String, String)
    Dim _folderTextByIndex As New Dictionary(Of Integer, String)
    Private WithEvents objStatusUpdater As Pelvera.Office.Application.UI.ProcessStatusUpdater = New Pelvera.Office.Application.UI.ProcessStatusUpdater(True)
    Dim _progressCount As Integer = 0
    Dim _cancelRequested As Boolean = False

#Region "Event Handlers"

    ''' <summary>
    ''' Reuses the main form's OpenFileDialog, so FileName and Filter are reset first to clear
    ''' values left by earlier use. If the user cancels, nothing is imported.
    ''' </summary>
    Private Sub BrowseImportFile(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdImportFolderUNCPathFromFile.Click
        On Error GoTo ErrHandler
        My.Forms.MainForm.OpenFileDialog1.FileName = ""
        My.Forms.MainForm.OpenFileDialog1.Filter = "Text Documents (*.txt)|*.txt"
        If My.Forms.MainForm.OpenFileDialog1.ShowDialog() = DialogResult.OK Then
            _importFilePath = My.Forms.MainForm.OpenFileDialog1.FileName
        Else
            Exit Sub
        End If

        If Not ISEmpty(_importFilePath) Then
            ' The dialog gets this form as its data collector and is shown modally; the import
            ' runs through Prepare, which reads _importFilePath as set above.
            mobjProcessingDialog = New NTFSAuditorDomainScanner.ProcessingDialog
            mobjProcessingDialog.DialogCaption = "Importing..."
            mobjProcessingDialog.DataCollectorObject = Me
            mobjProcessingDialog.ProgressDialog = New NTFSAuditorDomainScanner.frmProgressDialog
            mobjProcessingDialog.ShowDialog()
        End If
        Exit Sub
ErrHandler:
        WriteToLog(Err.Number, Err.Description, "frmPowerExport", "cmdImportFolderUNCPathFromFile_Click")
    End Sub
#End Region

    ''' <summary>
    ''' Removes by position, so the index must lie within the current item count or the ListView
    ''' raises an out-of-range error.
    ''' </summary>
    Private Sub RemoveFolderItem(ByRef lvw As ListView, ByRef intItemIndexIn As Integer)
        lvw.Items.RemoveAt(intItemIndexIn)
    End Sub

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _isInitialLoad = True
    End Sub

    Private Sub OnReportNodeSelected(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwBuiltinReport.AfterSelect
        _selectedReport.ReportName = e.Node.Text
        _selectedReport.ReportKey = e.Node.Name
        ' _isInitialLoad is True only when the selected node differs from the last profile, so
        ' selecting the same report again keeps its earlier input.
        If _currentProfileName <> tvwBuiltinReport.SelectedNode.Name Then
            _isInitialLoad = True
            _currentProfileName = tvwBuiltinReport.SelectedNode.Name
        Else
            _isInitialLoad = False
        End If
        Dim sngReportNameEndingNumber As Integer
        ' The report number is the key with "Report" removed, converted to Integer: "Report215"
        ' gives 215. An empty key leaves the number at 0.
        If _selectedReport.ReportKey <> "" Then
            sngReportNameEndingNumber = Replace(_selectedReport.ReportKey, "Report", "")
        End If

        ' Ranges for the step count: 215 is between 200 and 300 and not above 220, so it gets 2
        ' steps. 45 gets 3, 150 gets 4, and 225 gets 3. Exactly 100, 200 and 300 or more fall to
        ' the final Else and get 2.
        If sngReportNameEndingNumber < 100 Then

            _initialStep = 3
        ElseIf sngReportNameEndingNumber > 100 And sngReportNameEndingNumber < 200 Then

            _initialStep = 4
        ElseIf sngReportNameEndingNumber > 200 And sngReportNameEndingNumber < 300 Then
            If sngReportNameEndingNumber > 220 Then
                _initialStep = 3
            Else
                _initialStep = 2
            End If
        Else
            _initialStep = 2
        End If
        lblInfo.Text = "Step " & _currentStep & " of " & _initialStep

        UpdateStepBanner()
        ' Only nodes whose image key is "Report" are treated as selectable reports. Any other node
        ' acts as a category: its header is indented by 13 spaces and cmdCancel is disabled until
        ' a child report is chosen.
        If e.Node.ImageKey = "Report" Then
            HeaderLabel.Text = "Select a report from the available Built-in Reports."
            txtDescription.Text = e.Node.Tag
            Me.Text = "Built-in Reports - " & e.Node.Text
            cmdCancel.Enabled = True
            _selectedReport.ReportName = e.Node.Text
            _selectedReport.ReportKey = e.Node.Name
        Else
            HeaderLabel.Text = Space(13) & e.Node.Text & vbCrLf & "        ......Select any of the child reports to proceed"
            cmdCancel.Enabled = False
            Me.Text = "Built-in Reports"
            txtDescription.Text = "Select a report from the available Built-in Reports."
        End If
    End Sub

    Private Sub SelectAllFoldersChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSelectAllFolders.CheckStateChanged
        ' Checks or unchecks every folder to match the box. cmdCancel is then enabled only while
        ' at least one shared folder remains selected.
        ModifyListItemCheckState(lvwFolders, chkSelectAllFolders.CheckState = CheckState.Checked)
        cmdCancel.Enabled = IsAnySharedFolderSelectedInListview(lvwFolders)
    End Sub

    Public Sub Prepare()
        Dim bImported As Boolean
        ' Without the processing dialog, no import is attempted, bImported stays False, and the
        ' failure message is shown.
        If Not (mobjProcessingDialog Is Nothing) Then
            mobjProcessingDialog.ShowCancelButton(False)
            mobjProcessingDialog.SetReportDescription("Processing """ & _importFilePath & """. Please wait...")
            ' The cancel button is hidden first, so the import cannot be stopped partway.
            bImported = ImportUNCFolderPathListFromFile(_importFilePath)
        End If

        mobjProcessingDialog.CloseDialog()
        UpdateControlStates()
        If bImported Then
            MsgBox("Imported successfully.", MsgBoxStyle.Information, "NTFS Security Auditor")
        Else
            MsgBox("Unable to import list of UNC paths to folders. The file is either invalid or does not contain valid entries.", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
        End If
    End Sub

    Public Function ImportUNCFolderPathListFromFile(ByVal strFilePathName As String) As Boolean
        ' On any error, control jumps to ErrHandler0, which logs the error, forces the result to
        ' False, and resumes at ErrHandler. That way the file is still closed and the cursor
        ' restored. The ErrHandler label is also where the normal path ends.
        On Error GoTo ErrHandler0
        Dim intFreefileId As Int16
        Dim bImported As Boolean
        Dim strUNCPath As String = ""
        If Not ISEmpty(strFilePathName) Then
            Cursor.Current = Cursors.WaitCursor
            intFreefileId = FreeFile()
            FileOpen(intFreefileId, strFilePathName, OpenMode.Input)
            Do While Not EOF(intFreefileId)
                ' Input reads one delimited field at a time, so a line holding comma-separated
                ' paths yields several entries.
                Input(intFreefileId, strUNCPath)
                strUNCPath = Trim(strUNCPath)
                ' A single trailing backslash is removed: "\\srv\share\" becomes "\\srv\share".
                ' Entries that fail IsValidUNCPath are skipped without stopping the loop.
                If Strings.Right(strUNCPath, 1) = "\" Then
                    strUNCPath = Mid(strUNCPath, 1, Len(strUNCPath) - 1)
                End If
                If IsValidUNCPath(Trim(strUNCPath)) Then
                    If Not mobjProcessingDialog Is Nothing Then
                        mobjProcessingDialog.SetReportItemDescription(strUNCPath)
                    End If
                    Dim strServerName As String = String.Empty
                    Dim strDomainName As String = String.Empty
                    Dim strMachineName As String = String.Empty
                    Dim strSharename As String = String.Empty
                    Dim strDomainDnsName As Object = Nothing
                    GetComputerNameFromUncPath(strUNCPath, strServerName)
                    ' Resolves the server taken from the path to its domain and machine name. A
                    ' domain is recorded with the folder only when both names come back non-empty;
                    ' otherwise an empty domain is passed.
                    GetComputerDomainName(strServerName, Nothing, Nothing, True, Me.Handle.ToInt32, strDomainName, strMachineName, strDomainDnsName)
                    If Not ISEmpty(strDomainName) And Not ISEmpty(strMachineName) Then
                        Dim strKey As String = String.Empty
                        strKey = "D" & strDomainName & "\" & strMachineName
                        AddFolderToListView(lvwFolders, strUNCPath, _selectedItems, strDomainName)
                    Else
                        AddFolderToListView(lvwFolders, strUNCPath, _selectedItems, "")
                    End If
                    ' Looks up the new row by the lowercased, trimmed path as its key and checks
                    ' it, so each imported folder starts selected.
                    lvwFolders.Items(LCase(Trim(strUNCPath))).Checked = True
                    ' One valid entry is enough for the import to count as successful.
                    bImported = True
                End If
            Loop
        End If
ErrHandler:
        ' A zero handle means the file was never opened, so there is nothing to close.
        If intFreefileId Then
            FileClose(intFreefileId)
        End If
        Cursor.Current = Cursors.Default
        ImportUNCFolderPathListFromFile = bImported
        Exit Function

ErrHandler0:
        WriteToLog(Err.Number, Err.Description, "frmPowerExport", "ImportUNCFolderPathListFromFile")
        bImported = False
        Resume ErrHandler

    End Function

    ''' <summary>
    ''' Appends to colTargetHost and does not clear it. Host names are added only when non-empty and
    ''' not already present, so repeated rows or repeated calls add no duplicates.
    ''' </summary>
    Private Sub LoadReportHosts(ByVal strReportKey As String, ByRef colTargetHost As List(Of String))
        Dim conBE As Object = Nothing
        Dim rsBE As Object = Nothing
        Dim bReturn As Boolean

        bReturn = False
        Dim bDoesTableExist As Boolean = False
        Dim strFromTable As String = String.Empty
        ' The backend decides how to connect. MDB uses an ADODB connection to the Reports
        ' database. SQL uses OpenDBConnectionEx and a table-name prefix that is placed before
        ' tblHostsListForObjectEnum in the query. With any other backend, bReturn stays False and
        ' nothing is read.
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            conBE = CreateObject("ADODB.Connection")
            bReturn = OpenConnection(conBE, GObj_DataHandler.DbName("Reports"))
        ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
            bReturn = OpenDBConnectionEx(conBE, GObj_DataHandler.SingleSQLDbName("Reports"))
            strFromTable = GObj_DataHandler.GetTableResName("Reports")
        End If
        If bReturn Then
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                rsBE = CreateObject("ADODB.Recordset")
                bDoesTableExist = OpenRecordSet(rsBE, "Select * from tblHostsListForObjectEnum where [Report Name] = " & Quotes(strReportKey), conBE, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                bDoesTableExist = mGlob.OpenRecordsetEx(conBE, rsBE, "Select * from [" & strFromTable & "tblHostsListForObjectEnum] where [Report Name] = " & Quotes(strReportKey))
            End If
            If bDoesTableExist Then
                Do While Not rsBE.eof
                    Dim strName As String = String.Empty
                    strName = rsBE("Host Name").Value
                    If Not ISEmpty(strName) AndAlso Not colTargetHost.Contains(strName) Then
                        colTargetHost.Add(strName)
                    End If
                    rsBE.MoveNext()
                Loop
                ' Each recordset and connection is closed with the helper that matches how it was
                ' opened.
                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    CloseRecordset(rsBE, True)
                Else
                    CloseRecordsetEx(rsBE)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                CloseConnection(conBE)
            Else
                CloseDBConnectionEx(conBE)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Returns True as soon as one host has no row in the status table for this report. It returns
    ''' False when every host has a row or the list is empty.
    ''' </summary>
    Private Function HasUnenumeratedHosts(ByRef colTargetHost As List(Of String), ByRef strEnumerationDbName As String, ByRef strDbtype As String) As Boolean
        Dim bIsMaxSizeReached As Boolean = False
        Dim strStatusQuery As String = String.Empty
        ' The report name is the text after the first hyphen: "Reports-Enumeration-Shares" gives
        ' "Enumeration-Shares".
        Dim strReportName As String = Mid(strEnumerationDbName, InStr(strEnumerationDbName, "-") + 1)
        Dim strHostName As String
        If colTargetHost.Count > 0 Then
            For Each strHostInfo As String In colTargetHost

                ' "DOM\SRV1" gives "SRV1". Without a backslash, the first character is dropped, so
                ' "DSRV1" also gives "SRV1". The status row is then matched on "\\SRV1".
                If InStr(strHostInfo, "\") <> 0 Then
                    strHostName = Mid(strHostInfo, InStr(strHostInfo, "\") + 1)
                Else
                    strHostName = Mid(strHostInfo, 2)
                End If

                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    strStatusQuery = "Select * from [tblStatus] where [Src] = " & Quotes("\\" & strHostName) & "  And [ReportName] = " & Quotes(strReportName)
                Else
                    strStatusQuery = "Select * from [BRtblStatus] where [Src] = " & Quotes("\\" & strHostName) & "  And [ReportName] = " & Quotes(strReportName)
                End If
                If Not HasData(strStatusQuery, strDbtype) Then
                    bIsMaxSizeReached = True
                    Exit For
                End If
            Next
        End If
        Return bIsMaxSizeReached
    End Function
    ''' <summary>
    ''' Adds every share recorded for the given hosts to lvwFolders, then selects the first row. On
    ''' Error Resume Next lets a failed query or a bad row be skipped rather than raised.
    ''' </summary>
    Private Sub AddSharesForServers(ByRef lvwFoldersIn As ListView, ByRef strEnumerationDbNameIN As String, ByRef colSelectedDomainsIn As Collection, ByVal colShareIn As List(Of String))
        On Error Resume Next
        Dim rsMachineAccounts As Object = Nothing
        Dim conAccount As Object = Nothing
        Dim strServerNameListInShareName As String
        Dim strFilterCondition As String = ""
        If Not colShareIn Is Nothing Then
            If colShareIn.Count > 0 Then
                ' Builds an SQL IN list. Hosts "DOM\A" and "B" become the quoted values "\\A" and
                ' "\\B", each followed by a comma; the trailing comma is then cut and the list
                ' wrapped in parentheses.
                For Each strServerName In colShareIn
                    strServerNameListInShareName = strServerName
                    If InStr(strServerNameListInShareName, "\") <> 0 Then
                        strServerNameListInShareName = Mid(strServerNameListInShareName, InStr(strServerNameListInShareName, "\") + 1)
                    End If
                    strFilterCondition = strFilterCondition & Quotes("\\" & strServerNameListInShareName) & ","
                Next
            End If
        End If

        ' When there are no hosts, the list stays empty and no query is run.
        If Len(strFilterCondition) Then
            strFilterCondition = "(" & Strings.Left(strFilterCondition, Len(strFilterCondition) - 1) & ")"
            ' MDB reads tblShares, and SQL reads EnumerationtblShares. Both pass each row's Share
            ' Path and DomainName to AddFolderToListView.
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                conAccount = CreateObject("ADODB.Connection")
                If OpenConnection(conAccount, strEnumerationDbNameIN) Then
                    rsMachineAccounts = CreateObject("ADODB.Recordset")
                    If OpenRecordSet(rsMachineAccounts, "Select * from [tblShares] where [ServerName] in " & strFilterCondition, conAccount, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly) Then
                        Do While Not rsMachineAccounts.EOF
                            Call AddFolderToListView(lvwFolders, rsMachineAccounts("Share Path").Value, _selectedItems, rsMachineAccounts("DomainName").value)
                            rsMachineAccounts.MoveNext()
                        Loop
                        CloseRecordset(rsMachineAccounts, True)
                    End If
                    CloseConnection(conAccount)
                End If

            ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                If OpenDBConnectionEx(conAccount, strEnumerationDbNameIN) Then
                    If mGlob.OpenRecordsetEx(conAccount, rsMachineAccounts, "Select * from [EnumerationtblShares] where [ServerName] in " & strFilterCondition) Then
                        Do While Not rsMachineAccounts.EOF
                            Call AddFolderToListView(lvwFolders, rsMachineAccounts("Share Path").Value, _selectedItems, rsMachineAccounts("DomainName").value)
                            rsMachineAccounts.MoveNext()
                        Loop
                        CloseRecordsetEx(rsMachineAccounts)
                    End If
                    CloseDBConnectionEx(conAccount)
                End If
            End If
        End If
        If lvwFolders.Items.Count > 0 Then
            lvwFolders.Items()(0).Selected = True
        End If
    End Sub

    Private Sub ShowEnterpriseSelection(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddServer.Click
        On Error Resume Next
        ' The report ID, name and enumeration type are set on the shared search criteria before
        ' the domain tree dialog opens, because the dialog reads them from gobjReportInfo.
        IsInputAlreadyGiven = True
        _searchCriteria.IsPermissionsReport = True
        _searchCriteria.ReportID = _selectedReport.ReportKey
        _searchCriteria.EnableApplyToOption = False
        _searchCriteria.OperationMode = True
        _searchCriteria.ReportName = _selectedReport.ReportKey
        _searchCriteria.HostSelectionDescriptionType = SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection
        ' Reports 211, 213, 214 and 222 use enumeration type 1; every other report uses type 2.
        If _selectedReport.ReportKey = "Report213" Or _selectedReport.ReportKey = "Report222" Or _selectedReport.ReportKey = "Report211" Or _selectedReport.ReportKey = "Report213" Or _selectedReport.ReportKey = "Report214" Then
            _searchCriteria.EnumObjectType = 1
        Else
            _searchCriteria.EnumObjectType = 2
        End If
        Dim frmEnterpriseWithShares As New DomainTreeForms.DomainTreeForm
        frmEnterpriseWithShares.gobjReportInfo = _searchCriteria
        Dim dlgRetValue As New DialogResult

        dlgRetValue = frmEnterpriseWithShares.ShowDialog()
        If dlgRetValue = DialogResult.OK Then
            ' Shares picked in the tree are collected only when the dialog returns OK. After a
            ' cancel, the stored-host lookup below still runs.
            CollectSelectedShares(frmEnterpriseWithShares.tvwEnterprise, False, True)
        End If
        frmEnterpriseWithShares = Nothing

        ' Reports 222 to 225 go to ProcessSpecicUserShareInput and the rest to
        ' ProcessServerShareInput. Each routine then checks the report number against 220 again.
        If Not IsInputFromProgram Then
            If _selectedReport.ReportKey = "Report222" Or _selectedReport.ReportKey = "Report223" Or _selectedReport.ReportKey = "Report224" Or _selectedReport.ReportKey = "Report225" Then
                ProcessSpecicUserShareInput()
            Else
                ProcessServerShareInput()
            End If
        End If
        RemoveFolderButton.Enabled = lvwFolders.Items.Count > 0

    End Sub
    ''' <summary>
    ''' Acts only for report numbers below 220. It loads the report's stored hosts, asks for domain
    ''' credentials when any host lacks a status row, adds the recorded shares, and enables
    ''' cmdCancel when some folder is selected.
    ''' </summary>
    Sub ProcessServerShareInput()
        Dim lngReportNameEndingNumber As Int16
        ' CShort needs the text after "Report" to be numeric and within Int16 range; otherwise the
        ' conversion raises an error.
        lngReportNameEndingNumber = CShort(Replace(_selectedReport.ReportKey, "Report", ""))
        If lngReportNameEndingNumber < 220 Then
            Dim strhostNamesFromTable As New List(Of String)
            LoadReportHosts(_selectedReport.ReportKey, strhostNamesFromTable)
            Cursor.Current = Cursors.WaitCursor
            ' The third argument is the Enumerator database name for the current backend, passed
            ' where HasUnenumeratedHosts expects its database type.
            If HasUnenumeratedHosts(strhostNamesFromTable, "Reports-Enumeration-Shares", IIf(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator"))) Then
                CollectDomainCredentials(strhostNamesFromTable)
            End If
            AddSharesForServers(lvwFolders, IIf(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), _selectedItems, strhostNamesFromTable)
            UpdateControlStates()
            cmdCancel.Enabled = IsAnySharedFolderSelectedInListview(lvwFolders)
            Cursor.Current = Cursors.Default
        End If
    End Sub
    ''' <summary>
    ''' Same sequence as ProcessServerShareInput, but it acts only for report numbers above 220.
    ''' This matches Reports 222 to 225 as dispatched from ShowEnterpriseSelection.
    ''' </summary>
    Sub ProcessSpecicUserShareInput()
        Dim lngReportNameEndingNumber As Int16
        lngReportNameEndingNumber = CShort(Replace(_selectedReport.ReportKey, "Report", ""))
        If lngReportNameEndingNumber > 220 Then
            Dim strhostNamesFromTable As New List(Of String)
            LoadReportHosts(_selectedReport.ReportKey, strhostNamesFromTable)
            Cursor.Current = Cursors.WaitCursor
            If HasUnenumeratedHosts(strhostNamesFromTable, "Reports-Enumeration-Shares", IIf(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator"))) Then
                CollectDomainCredentials(strhostNamesFromTable)
            End If
            AddSharesForServers(lvwFolders, IIf(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), _selectedItems, strhostNamesFromTable)
            UpdateControlStates()
            cmdCancel.Enabled = IsAnySharedFolderSelectedInListview(lvwFolders)
            Cursor.Current = Cursors.Default
        End If
    End Sub

End Class
End Namespace
