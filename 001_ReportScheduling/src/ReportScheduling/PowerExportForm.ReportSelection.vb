Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports NTFSAuditorCommon
Namespace ReportScheduling
''' <summary>
''' Report pages of the Power Export wizard: the report trees' clicks, the Next button, the
''' reports and criteria saved with the task. Where its sibling ArchiveExportForm has the same
''' job (SaveScheduledReport, SaveReportCriteria, OnDomainNodeClick/OnServerNodeClick,
''' OnReportTreeNodeMouseClick, UpdateNextButtonState) the code is that, on this form's members.
''' </summary>
Partial Friend Class PowerExportForm
    ''' <summary>A domain report clicked: the grid shows the domains chosen for it, or the scan profile applied to it.</summary>
    Private Sub tvwDomainReports_NodeMouseClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwDomainReports.NodeMouseClick
        If eventArgs.Node Is Nothing Then Exit Sub
        tvwDomainReports.SelectedNode = eventArgs.Node
        LoadReportHostRows(grdDomains, eventArgs.Node.Name, _isStandardReport, NTFSAuditorCommon.mVariables.ReportHostTypeEnum.ReportHostTypeDomain)
    End Sub

    ''' <summary>A server report clicked: the grid shows the servers chosen for it, or the scan profile applied to it.</summary>
    Private Sub tvwServerReports_NodeMouseClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwServerReports.NodeMouseClick
        If eventArgs.Node Is Nothing Then Exit Sub
        tvwServerReports.SelectedNode = eventArgs.Node
        LoadReportHostRows(grdServers, eventArgs.Node.Name, _isStandardReport, NTFSAuditorCommon.mVariables.ReportHostTypeEnum.ReportHostTypeComputer)
    End Sub

    ''' <summary>
    ''' A report of the first page clicked (or ticked by LoadScheduledReports): a category ticks
    ''' or clears its reports, a report updates its category's tick; a report of the permission
    ''' list (image "Report") is selected. Next then follows the selection.
    ''' </summary>
    Private Sub tvwReports_NodeMouseClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwReports.NodeMouseClick
        Dim objNode As TreeNode = eventArgs.Node
        If objNode Is Nothing Then Exit Sub
        _isExportEnabled = True
        If objNode.ImageKey = "Report" OrElse Not tvwReports.CheckBoxes Then
            tvwReports.Focus()
            tvwReports.SelectedNode = objNode
        ElseIf objNode.GetNodeCount(False) = 0 Then
            If objNode.Parent IsNot Nothing Then DatabaseHelper.SetParentNodeCheckBox(objNode)
        Else
            DatabaseHelper.SetChildNodesCheckBox(objNode, objNode.Checked)
            If objNode.Parent IsNot Nothing Then DatabaseHelper.SetParentNodeCheckBox(objNode)
        End If
        DisplayNextButton()
    End Sub

    ''' <summary>Selects a report tree's first node and shows its hosts, as a click on it would.</summary>
    Private Sub SelectFirstTreeNode(ByVal objTree As TreeView)
        If objTree.Nodes.Count = 0 Then Exit Sub
        objTree.SelectedNode = objTree.Nodes(0)
        Dim args As New TreeNodeMouseClickEventArgs(objTree.Nodes(0), MouseButtons.None, 0, 0, 0)
        If objTree Is tvwDomainReports Then
            tvwDomainReports_NodeMouseClick(objTree, args)
        ElseIf objTree Is tvwServerReports Then
            tvwServerReports_NodeMouseClick(objTree, args)
        End If
    End Sub

    ''' <summary>
    ''' Next on the first page needs a report: a ticked report of the check list, or a selected
    ''' one of the permission list; on later pages it is always enabled.
    ''' </summary>
    Private Sub DisplayNextButton()
        If _currentStep2 <= 1 Then
            If tvwReports.CheckBoxes Then
                cmdNext.Enabled = AnyReportChecked(tvwReports.Nodes)
            Else
                cmdNext.Enabled = (tvwReports.SelectedNode IsNot Nothing AndAlso tvwReports.SelectedNode.GetNodeCount(False) = 0)
            End If
        Else
            cmdNext.Enabled = True
        End If
    End Sub

    Private Function AnyReportChecked(ByVal objNodes As TreeNodeCollection) As Boolean
        For Each objNode As TreeNode In objNodes
            If objNode.GetNodeCount(False) = 0 Then
                If objNode.Checked Then Return True
            ElseIf AnyReportChecked(objNode.Nodes) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>After a report category is chosen: Next as the report list allows (DisplayNextButton).</summary>
    Private Sub ShowNextStep()
        DisplayNextButton()
    End Sub

    ''' <summary>
    ''' The pages of a permission-report task, in the layout UpdateActionLabel2 names: the report,
    ''' (reports above 220) the accounts, the shared folders; then delivery, schedule, summary and
    ''' Finish, which are ShowStepPanels' steps 4 to 6 of a task with one kind of report.
    ''' </summary>
    Private Sub ShowPermissionStepPanels()
        If _currentStep2 = 2 And cmdNext.Text <> "&Finish" Then
            UpdatePermissionTitles()
            _clickActionsEnabled = True
            _totalSteps = IIf(IsUserGroupMode, 6S, 5S)
            lblInfo.Text = "Step " & CStr(_currentStep2) & " of " & CStr(_totalSteps)
        End If
        Dim intShift As Short = IIf(_currentStep2 = 1, 0S, 6 - _totalSteps)
        Dim strDbName As String = IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("TempScheduleInfo"), GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
        _folderValidationRequired = False
        If _currentStep2 + intShift = 6 And cmdNext.Text <> "&Finish" Then
            SaveSharedFolders(lvwFolders, tvwReports.SelectedNode.Name, Trim(TxtTaskName.Text), _sharedFolders, strDbName, GObj_DataHandler.GetTableResName("TempScheduleInfo"))
            DatabaseHelper.SaveFolderPermBuiltinReportLevelOptions(strDbName, tvwReports.SelectedNode.Name, chkHideIdenticalPermissions.Checked, GObj_DataHandler.GetTableResName("TempScheduleInfo"), chkIncludeMembership.Checked, chkIncludeSid.Checked)
            If IsUserGroupMode Then SaveAccountsAndSettings(Trim(TxtTaskName.Text), tvwReports.SelectedNode.Name, strDbName, GObj_DataHandler.GetTableResName("TempScheduleInfo"))
        End If
        If _currentStep2 = 1 Or _currentStep2 + intShift >= 4 Or cmdNext.Text = "&Finish" Then
            _currentStep2 += intShift : _totalSteps += intShift : _hasCriteriaStep = (_currentStep2 > 1)
            ShowStepPanels()
            _currentStep2 -= intShift : _totalSteps -= intShift : _hasCriteriaStep = False
            If _currentStep2 > 1 Then UpdateActionLabel2() : UpdateDescriptionLabel2()
            Exit Sub
        End If
        fraReports.Visible = False
        fraServerSelForShareList.Visible = False
        fraUserListSelection.Visible = False
        cmdBack.Enabled = True
        If _currentStep2 + intShift = 3 Then
            If _sharedFolders Is Nothing Then _sharedFolders = New Collection
            If lvwFolders.Items.Count = 0 Then LoadSharedFolders(lvwFolders, tvwReports.SelectedNode.Name, _sharedFolders)
            UpdateFolderControlsEnabled()
            fraServerSelForShareList.Visible = True
            _folderValidationRequired = True
        Else
            LoadSelectedAccountsFromDb(lvwSelectedAccounts, tvwReports.SelectedNode.Name, strDbName, GObj_DataHandler.GetTableResName("TempScheduleInfo"))
            fraUserListSelection.Visible = True
        End If
        UpdateActionLabel2()
        UpdateDescriptionLabel2()
    End Sub

    ''' <summary>Add (a typed share or folder path) is enabled while the path box holds text.</summary>
    Private Sub txtFolderPath_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtFolderPath.TextChanged
        cmdAddFolder.Enabled = (Len(Trim(txtFolderPath.Text)) <> 0)
    End Sub

    ''' <summary>
    ''' The criteria of the report tree's built-in reports (criteria apply up to Report200, as
    ''' OnCriteriaClick says), as the archive wizard's LoadReportCriteria keeps them: those saved
    ''' in TempScheduleInfo (the task being edited), else 005's defaults (only their first element,
    ''' ".." before a report above 100's Criteria2), written back through SaveReportCriteria, which
    ''' keeps each description by report for the criteria page (ShowReportCriteria). Finish keeps
    ''' those of the ticked reports (DeleteScheduleRows).
    ''' </summary>
    Private Sub LoadReportsListWithCriteriaEx()
        Dim objCon As Object = CreateObject("ADODB.Connection")
        Try
            If _criteriaDescriptions Is Nothing Then _criteriaDescriptions = New Collection
            If Not DatabaseHelper.OpenBackEndStore(objCon, "TempScheduleInfo") Then Exit Sub
            Dim strTable As String = DatabaseHelper.BackEndTablePrefix("TempScheduleInfo")
            Dim objReports As New NTFSAuditorManager.Reports
            objReports.GObj_DataHandler = StartupHelpers.GObj_DataHandler
            For Each strReportID As String In ReportIDs(tvwReports.Nodes)
                Dim intReport As Short = CShort(Replace(strReportID, "Report", ""))
                If intReport > 200 Then Continue For
                Dim Criteria1 As Object = Nothing
                Dim Criteria2 As Object = Nothing
                StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-" & strReportID
                DatabaseHelper.GetCriteriaSettings(strReportID, Criteria1, Criteria2, "")
                Dim blnDefault As Boolean = (Criteria1 Is Nothing)
                If blnDefault Then Criteria1 = VB6.CopyArray(objReports.GetCriteria1)
                If Not objReports.IsCriteria2Required(strReportID) Then
                    Criteria2 = Nothing
                ElseIf blnDefault Then
                    Criteria2 = VB6.CopyArray(objReports.GetCriteria2)
                    If intReport > 100 Then Criteria2(0) = ".." & Criteria2(0)
                End If
                SaveReportSettingsToDatabase(objCon, strReportID, Criteria1, blnDefault, objReports.GetCriteriaDescription(strReportID, Criteria1, Criteria2, blnDefault), strTable, Criteria2)
            Next
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "LoadReportsListWithCriteriaEx")
        Finally
            NTFSAuditorCommon.mGlob.CloseConnection(objCon)
        End Try
    End Sub

    ''' <summary>First visit of the report page: the criteria of the task's reports (LoadReportsListWithCriteriaEx).</summary>
    Private Sub InitializeReportList()
        LoadReportsListWithCriteriaEx()
    End Sub

    Private Function ReportIDs(ByVal objNodes As TreeNodeCollection) As List(Of String)
        Dim result As New List(Of String)
        For Each objNode As TreeNode In objNodes
            If objNode.GetNodeCount(False) = 0 Then
                If objNode.Name.StartsWith("Report") Then result.Add(objNode.Name)
            Else
                result.AddRange(ReportIDs(objNode.Nodes))
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Writes the reports of a report page (one per node) into tblScheduledReports with the
    ''' delivery options (SaveScheduledReport).
    ''' </summary>
    Private Sub ReplaceAllReportsInTask(ByVal objTree As TreeView, ByVal blnIsStandard As Boolean, ByVal blnIsBothReports As Boolean)
        For Each objNode As TreeNode In objTree.Nodes
            SaveScheduledReport(objNode.Name, blnIsStandard, blnIsBothReports, objNode.Text, objNode.Text)
        Next
    End Sub

    ''' <summary>Finish from the built-in report pages: the same as ReplaceAllReportsInTask.</summary>
    Private Sub RefreshReportTree(ByVal objTree As TreeView, ByVal blnIsStandard As Boolean, ByVal blnIsBothReports As Boolean)
        ReplaceAllReportsInTask(objTree, blnIsStandard, blnIsBothReports)
    End Sub

    Private Sub SaveScheduledReport(ByRef mszReportName As String, ByRef blnSend As Boolean, ByRef blnisBothReports As Boolean, Optional ByRef mszFileName As String = "", Optional ByRef mvTitle As Object = Nothing)
        DatabaseHelper.SaveScheduledReport(Me, _deliveryOptions, _defaultPrinter, mszReportName, blnSend, blnisBothReports, mszFileName, mvTitle)
    End Sub

    Private Sub SaveReportSettingsToDatabase(ByRef ConnectionObject As Object, ByRef ReportID As String, ByRef Criteria As Object, ByRef UseCriteria As Boolean, ByRef CriteriaDesc As String, ByVal table As String, Optional ByRef Criteria2 As Object = Nothing, Optional ByRef CustomList As Object = Nothing)
        DatabaseHelper.SaveReportCriteria(ConnectionObject, ReportID, Criteria, UseCriteria, CriteriaDesc, table, _criteriaDescriptions, Criteria2, CustomList)
    End Sub

    ''' <summary>
    ''' With KeepParentText True, NodeText and ParentText stay empty for every child. Otherwise both
    ''' take the child's own Text.
    ''' </summary>
End Class
End Namespace
