' Runs the report-scheduling wizard's Next and Finish actions. GoToNextStep checks the current
' step's input, saves delivery options and task validation state, moves _currentStep2 forward by
' one up to _totalSteps, and then hands off to the panel routine for the chosen report kind.
' ShowStepPanels hides every frame and shows the one for the new step, or, once the button reads
' Finish, creates the scheduled task and writes its reports, shares and settings before closing
' the form. The two methods share state through flags: _domainReportsSelected and _hasCriteriaStep
' set the step count, _exportStepActive switches on delivery checks, and _isInitialized switches
' on task-name and run-as checks.
Imports NTFSAuditorCommon
Imports Microsoft.VisualBasic.Compatibility

Namespace ReportScheduling
Partial Friend Class PowerExportForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Click handler for Next and Finish. Each check below can leave with Exit Sub before
    ''' _currentStep2 is incremented, so a failed check keeps the wizard on the same step.
    ''' </summary>
    Private Sub GoToNextStep(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNext.Click
        Dim blnContinue As Boolean
        Dim objTreeView As System.Windows.Forms.TreeView = Nothing

        Dim strType As String = ""

        ' When the Next button reads OK, the normal wizard captions are restored before any
        ' validation runs.
        If cmdNext.Text = "OK" Then
            cmdNext.Text = "&Next>"
            cmdBack.Visible = True
            cmdClose.Text = "C&lose"
        End If

        Dim strMailIds As String
        Dim dlgResult As System.Windows.Forms.DialogResult

        ' Step 2 validates the first report-selection tree: the domain tree if domain reports were
        ' picked, otherwise the server tree. strType only builds the prompt text, for example
        ' "Select Domains for each report."
        If _currentStep2 = 2 Then
            If (_domainReportsSelected = True) Then
                objTreeView = tvwDomainReports
                strType = "Domain"
            ElseIf (_hasCriteriaStep = True) Then
                objTreeView = tvwServerReports
                strType = "Server"
            End If

            If (_domainReportsSelected = True Or _hasCriteriaStep = True) Then
                If CheckTaskNameAvailable(objTreeView, _isStandardReport) = False Then
                    If _domainReportsSelected Then
                        ' Before the warning is shown, the grid is reloaded for the tree's
                        ' selected node so the user can make the missing selection there.
                        LoadDomainsIntoGrid(grdDomains, objTreeView.SelectedNode.Name, _isStandardReport)
                    ElseIf _hasCriteriaStep Then
                        LoadComputerRows(grdServers, objTreeView.SelectedNode.Name, _isStandardReport)
                    End If
                    MsgBox("Select " & strType & "s" & " for each report.", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                    Exit Sub
                End If
            End If

            ' Permission reports in user/group mode also need at least one account in
            ' lvwSelectedAccounts before leaving step 2.
            If (_clickActionsEnabled = True And IsUserGroupMode = True) Then
                If lvwSelectedAccounts.Items.Count = 0 Then
                    MsgBox("Select at least one user/group account.", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                    Exit Sub
                End If
            End If
        End If
        ' With both domain and server reports, step 3 is the server-selection step, so its tree
        ' gets the same check that step 2 applied to the domain tree.
        If (_currentStep2 = 3) Then
            If (_domainReportsSelected = True And _hasCriteriaStep = True) Then
                If CheckTaskNameAvailable(tvwServerReports, _isStandardReport) = False Then
                    LoadComputerRows(grdServers, tvwServerReports.SelectedNode.Name, _isStandardReport)
                    MsgBox("Select Servers" & " for each report", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                    Exit Sub
                End If
            End If
        End If
        If (_folderValidationRequired = True) Then
            blnContinue = True
            If Not Me.ActiveControl Is Nothing Then
                ' If the folder-path box has focus and holds text, Next acts as Add Folder and the
                ' wizard does not move. Only on a later click is the shared-folder selection
                ' checked.
                If LCase(Me.ActiveControl.Name) = "txtfolderpath" Then
                    If Len(Trim(txtFolderPath.Text)) <> 0 Then
                        OnAddFolderClick(cmdAddFolder, New System.EventArgs())
                        blnContinue = False
                        Exit Sub
                    End If
                End If
            End If
            If blnContinue = True Then
                If DatabaseHelper.IsAnySharedFolderSelectedInListview(lvwFolders) = False Then
                    MsgBox("Select at least one shared folder.", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                    Exit Sub
                End If
            End If
        End If
        ' This code sets _exportStepActive when the export panel is shown and never clears it, so
        ' delivery options are checked again on every later Next.
        If _exportStepActive = True Then
            If Not ValidateDeliveryOptions(_clickActionsEnabled, IsUserGroupMode, _domainReportsSelected, _hasCriteriaStep, _isStandardReport) Then Exit Sub
            ' The e-mail checks are limited to steps 3 to 6, the range in which the export panel
            ' can appear across the step layouts.
            If _currentStep2 >= 3 And _currentStep2 <= 6 Then
                If chkemail.CheckState = CheckState.Checked Then
                    If txttoaddress.Text = "" Then
                        DatabaseHelper.ShowTip(ToolTip1, "Enter a value for To address.", txttoaddress, "E-mail Feature", ToolTipIcon.Info)
                        DatabaseHelper.ShowTip(ToolTip1, "Enter a value for To address.", txttoaddress, "E-mail Feature", ToolTipIcon.Info)
                        Exit Sub
                    Else
                        strMailIds = String.Empty
                        ' The To address is passed to TryGetFromAddressText, which has strMailIds
                        ' as an out argument. A False result stops the advance.
                        If TryGetFromAddressText(txttoaddress, strMailIds) = False Then Exit Sub
                    End If

                    ' In Create mode, previous settings are loaded only when both dialog fields
                    ' and both global values are empty. If only one dialog field is empty, both
                    ' fields are overwritten from the globals.
                    If gTaskSettings.Mode = "Create" Then
                        If _additionalMailSettings.txtMailServer.Text = "" And _additionalMailSettings.txtFromAddress.Text = "" And NTFSAuditorCommon.mGlob.strmailserver = "" And NTFSAuditorCommon.mGlob.strfromaddress = "" Then
                            DatabaseHelper.GetPreviousSettings(_additionalMailSettings.txtMailServer.Text, _
                                    _additionalMailSettings.txtFromAddress.Text)
                        Else
                            If _additionalMailSettings.txtMailServer.Text = "" Or _additionalMailSettings.txtFromAddress.Text = "" Then
                                _additionalMailSettings.txtMailServer.Text = NTFSAuditorCommon.mGlob.strmailserver
                                _additionalMailSettings.txtFromAddress.Text = NTFSAuditorCommon.mGlob.strfromaddress
                            End If
                        End If
                    End If
                    ' If the server or From address is still blank, the mail-settings dialog opens
                    ' with the To address already filled in. OK copies its body, subject, From
                    ' address and server into the shared globals.
                    If _additionalMailSettings.txtMailServer.Text = "" Or _additionalMailSettings.txtFromAddress.Text = "" Then
                        _additionalMailSettings.txtToAddress.Text = txttoaddress.Text.Trim
                        dlgResult = System.Windows.Forms.DialogResult.None
                        dlgResult = _additionalMailSettings.ShowDialog
                        If dlgResult = Windows.Forms.DialogResult.OK Then
                            NTFSAuditorCommon.mGlob.strmailbody = _additionalMailSettings.txtMailBody.Text
                            NTFSAuditorCommon.mGlob.strmailsubject = _additionalMailSettings.txtSubject.Text
                            NTFSAuditorCommon.mGlob.strfromaddress = _additionalMailSettings.txtFromAddress.Text
                            NTFSAuditorCommon.mGlob.strmailserver = _additionalMailSettings.txtMailServer.Text
                        ElseIf dlgResult = Windows.Forms.DialogResult.Cancel Then
                            ' On Cancel the step drops by one, and the increment further down adds
                            ' it back. For example, step 4 goes to 3 and then to 4 again, so the
                            ' same panel is rebuilt and the wizard does not advance.
                            _currentStep2 = _currentStep2 - 1
                        End If
                    End If
                End If
            End If
            ' Delivery options are saved on every Next while the export step is active, whether or
            ' not e-mail is used.
            SaveToSettings(_deliveryOptions)

            If _currentStep2 >= 3 And _currentStep2 <= 6 Then
                ' In this code _isSaving is only ever set, and it is set before the question is
                ' asked. The print warning can therefore appear at most once, even if the user
                ' answers No.
                If _isSaving = False Then
                    _isSaving = True
                    If ChkPrint.CheckState = System.Windows.Forms.CheckState.Checked Then
                        If MsgBox("Selecting the Print option will send all pages of the reports directly to the printer using default print settings." & vbNewLine & vbNewLine & _
                        "Continue?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "NTFS Security Auditor") = MsgBoxResult.No Then
                            Exit Sub
                        End If
                    End If
                End If
            End If
        End If
        ' _isInitialized is true only while the schedule panel is showing. It is reset each time
        ' panels change, so task-name, run-as and password checks apply only when leaving that
        ' step.
        If _isInitialized = True Then
            If Not ValidateTaskName(Trim(TxtTaskName.Text), gTaskSettings.Mode) Then Exit Sub
            If IsValidRunAsName(txtRunas.Text) = False Then Exit Sub
            ' With a run-as name and no stored password, the password dialog opens. If the
            ' password is still "." afterwards, the advance stops. With no run-as name, the
            ' password is cleared.
            If _advancedTaskInfo.m_strPassword = "." Or _advancedTaskInfo.m_strPassword = "" Then
                If txtRunas.Text <> "" Then
                    ShowPasswordDialog(cmdSetpassword, New System.EventArgs())
                    If _advancedTaskInfo.m_strPassword = "." Then Exit Sub
                Else
                    _advancedTaskInfo.m_strPassword = ""
                End If
            End If
        End If

        ' The step is capped at _totalSteps. Clicking Finish on the last step leaves the value
        ' unchanged, and ShowStepPanels then sees the Finish caption and saves the task.
        If _currentStep2 < _totalSteps Then _currentStep2 = _currentStep2 + 1

        lblInfo.Text = "Step " & CStr(_currentStep2) & " of " & CStr(_totalSteps)
        If _currentStep2 > 1 Then cmdBack.Enabled = True
        ' Standard reports use the shared NavigateWizard path. Custom reports choose between a
        ' checkbox tree and an image tree according to the selected report category.
        If _isStandardReport = True Then
            tvwReports.ImageList = Nothing
            tvwReports.CheckBoxes = True
            Call NavigateWizard()
        Else
            Select Case GetSelectedCategory()
                Case ReportCategory.BuiltinReportCategory_DOMAIN_USER_RESOURCE_REPORTS
                    tvwReports.ImageList = Nothing
                    tvwReports.CheckBoxes = True
                    ShowStepPanels()
                Case ReportCategory.BuiltinReportCategory_PERMISSIONS_REPORTS
                    tvwReports.ImageList = ImgListTvw
                    tvwReports.CheckBoxes = False
                    ShowPermissionStepPanels()
                ' If no known category is selected, the step label shows the category prompt and
                ' the combo is set from the stored category: item 1 for domain-user-resource
                ' reports, item 2 for any other.
                Case Else
                    lblInfo.Text = ReportCategoryPrompt
                    If gTaskSettings.ScheduledReportCategory = ReportCategory.BuiltinReportCategory_DOMAIN_USER_RESOURCE_REPORTS Then
                        cboReportCategory.SelectedItem = cboReportCategory.Items(1)
                    Else
                        cboReportCategory.SelectedItem = cboReportCategory.Items(2)
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Shows the panel for _currentStep2 in the domain-user-resource layouts, or saves the task
    ''' when the Next button reads Finish.
    ''' </summary>
    Private Sub ShowStepPanels()
        Dim blnSuccess As Boolean

        Dim objNode As System.Windows.Forms.TreeNode
        Dim objTreeView As System.Windows.Forms.TreeView

        objNode = Nothing
        objTreeView = Nothing
        If cmdNext.Text = "&Finish" Then System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        ' Reset so that only the schedule-settings cases can switch the task validation in
        ' GoToNextStep back on.
        _isInitialized = False
        ' Window redraw is frozen while frames are hidden and shown. Both branches release it with
        ' LockWindowUpdate(0), before closing or at the end.
        DatabaseHelper.LockWindowUpdate(Me.Handle.ToInt32)
        UpdateActionLabel()
        UpdateDescriptionLabel()
        fraReportType.Visible = False
        fraReports.Visible = False
        fraDomainReport.Visible = False
        fraServerReport.Visible = False
        fraExportSettings.Visible = False
        fraCriteria.Visible = False
        fraServerSelForUserList.Visible = False
        fraUserListSelection.Visible = False
        fraServerSelForShareList.Visible = False
        fraScheduleSettings.Visible = False
        fraSummary.Visible = False
        ' The Finish path saves the task. It runs after GoToNextStep's checks have passed on the
        ' last step.
        If cmdNext.Text = "&Finish" Then
            fraSummary.Visible = True
            gTaskSettings.IsDirty = True
            gTaskSettings.TaskName = Trim(TxtTaskName.Text)

            _advancedTaskInfo.m_strTaskName = Trim(TxtTaskName.Text)
            ' HasCustomData is true whenever _currentStep is zero or more. The same flag is then
            ' passed to DeleteScheduleRows.
            gTaskSettings.HasCustomData = _currentStep >= 0
            _advancedTaskInfo.m_strTaskParameters = Trim(TxtTaskName.Text)

            My.Forms.MainForm.MessageLabel.Text = "Saving task details..."

            ' The task is created first. Its result is kept in TaskError, but the database writes
            ' below still run when creation fails, and only the success message depends on it.
            blnSuccess = CreateScheduledTask(gTaskSettings.Mode)

            gTaskSettings.TaskError = Not blnSuccess
            If gTaskSettings.Mode = "Create" Then SaveTaskInDB(Trim(TxtTaskName.Text), _isStandardReport)
            If gTaskSettings.Mode <> "Create" Then
                ' When editing, schedule rows are deleted using the task name. In Create mode an
                ' empty name is passed.
                DeleteScheduleRows(cboReports, _isStandardReport, Trim(TxtTaskName.Text), gTaskSettings.HasCustomData)
            Else
                DeleteScheduleRows(cboReports, _isStandardReport, "", gTaskSettings.HasCustomData)
            End If

            If _domainReportsSelected = True Then
                RefreshReportTree(tvwDomainReports, _isStandardReport, False)
            End If
            If _hasCriteriaStep Then RefreshReportTree(tvwServerReports, _isStandardReport, False)
            ' For permission reports, the selected node of tvwReports gives the report's name, and
            ' its text is passed twice.
            If _clickActionsEnabled Then SaveScheduledReport(tvwReports.SelectedNode.Name, _isStandardReport, False, tvwReports.SelectedNode.Text, tvwReports.SelectedNode.Text)

            ' A permission report's shared folders (and, above 220, accounts) go with the task.
            gTaskSettings.HasReportRequiringSharesListSelection = _clickActionsEnabled
            ' The accounts flag needs both click actions and user/group mode, the same condition
            ' as the account check on step 2.
            gTaskSettings.HasReportRequiringUsersListSelection = _clickActionsEnabled And IsUserGroupMode

            ' Called after both selection flags are set on gTaskSettings, so the moved task data
            ' includes them.
            DatabaseHelper.MoveDataForTaskEx("Source", gTaskSettings)

            My.Forms.MainForm.MessageLabel.Text = ""

            If blnSuccess = True Then
                'Check for recorded(existing data). Do it for both create and overwrite.

                Dim dbType As String
                dbType = String.Empty
                ' dbType stays empty when the back end is neither MDB nor SQL.
                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    dbType = "MDB"
                ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                    dbType = "SQL"
                End If
                If gTaskSettings.Mode = "Create" Then
                    ' Create and update make the same settings-file call. They differ only in the
                    ' confirmation message.
                    DatabaseHelper.CheckandCreateTaskSettings(mGlob.CurrentPath("Schedules.XML", True), Trim(TxtTaskName.Text), dbType)
                    MsgBox("Task created successfully.", MsgBoxStyle.Information, "NTFS Security Auditor")
                Else
                    DatabaseHelper.CheckandCreateTaskSettings(mGlob.CurrentPath("Schedules.XML", True), Trim(TxtTaskName.Text), dbType)
                    MsgBox(NTFSAuditorCommon.mGlob.Quotes(Trim(TxtTaskName.Text)) & " has been updated.", MsgBoxStyle.Information, "NTFS Security Auditor")
                End If
            End If

            DatabaseHelper.LockWindowUpdate(0)
            ' Set just before Close. It is cleared again each time the last step is reached.
            _closeConfirmed = True
            Me.Close()
        Else
            Select Case _currentStep2
                Case 1
                    ' Scheduled reports are loaded and the report list is built only on the first
                    ' visit to step 1. _isDomainSelected guards against reloading when the user
                    ' comes back.
                    If _isDomainSelected = False Then
                        Call LoadScheduledReports("unchecked")
                        _isDomainSelected = True
                        InitializeReportList()
                    End If
                    cmdBack.Enabled = False
                    fraReports.Visible = True
                    fraReports.BringToFront()
                Case 2
                    cboReportCategory.Enabled = False
                    cboReportCategory.BackColor = System.Drawing.SystemColors.Control
                    _clickActionsEnabled = False
                    ' _isExportEnabled is cleared at the end of this case, so the report list and
                    ' trees are rebuilt only on the first arrival at step 2, not after Back.
                    If _isExportEnabled Then
                        LoadReportList()
                        If ReportNameFilter = "Domains" Then
                            _domainReportsSelected = IsNodeOrChildChecked(tvwReports.Nodes("Domains").FirstNode, 3)
                        Else
                            _domainReportsSelected = False
                        End If

                        _hasCriteriaStep = False
                        If ReportNameFilter <> "Domains" Then objNode = tvwReports.Nodes.Item(0)
                        ' The loop walks top-level report nodes and stops at the first one with a
                        ' checked node. When the filter is "Domains", objNode stays Nothing, the
                        ' loop never runs, and _hasCriteriaStep stays False.
                        Do Until (objNode Is Nothing) Or (_hasCriteriaStep = True)
                            _hasCriteriaStep = IsNodeOrChildChecked(objNode, 3)
                            objNode = objNode.NextNode
                        Loop

                        If _domainReportsSelected = True Then
                            LoadDomainReports(False)
                            SelectFirstTreeNode(tvwDomainReports)
                        End If
                        If _hasCriteriaStep = True Then
                            LoadServerReportNodes(False)
                            SelectFirstTreeNode(tvwServerReports)
                        End If
                    End If
                    ' The step count follows the selection: domain and server reports give 7
                    ' steps, either one alone gives 6, and neither gives 0.
                    _totalSteps = 0
                    If _domainReportsSelected And _hasCriteriaStep Then
                        _totalSteps = 7
                    ElseIf _domainReportsSelected Or _hasCriteriaStep Then
                        _totalSteps = 6
                    End If
                    lblInfo.Text = "Step " & CStr(_currentStep2) & " of " & CStr(_totalSteps)
                    UpdateActionLabel()
                    UpdateDescriptionLabel()
                    ' The label's position is worked out in twips. At 15 twips per pixel, lblInfo
                    ' at Left 8 and Width 100 gives 120 + 1500 + 10 = 1630 twips, about 108.7
                    ' pixels, so lblAction sits just right of lblInfo.
                    lblAction.Left = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(lblInfo.Left) + VB6.PixelsToTwipsX(lblInfo.Width) + 10)
                    If _domainReportsSelected = True Then
                        fraDomainReport.Visible = True
                        tvwDomainReports.Focus()
                        objTreeView = tvwDomainReports
                    ElseIf _hasCriteriaStep Then
                        fraServerReport.Visible = True
                        tvwServerReports.Focus()
                        objTreeView = tvwServerReports
                    End If
                    If _isExportEnabled = True Then
                        If _domainReportsSelected Or _hasCriteriaStep Then
                            ' On the first pass, the grid for the selected report is preloaded
                            ' when CheckTaskNameAvailable returns False, so the user sees the
                            ' selection that is still missing.
                            If CheckTaskNameAvailable(objTreeView, _isStandardReport) = False Then
                                If _domainReportsSelected Then
                                    LoadDomainsIntoGrid(grdDomains, objTreeView.SelectedNode.Name, _isStandardReport)
                                ElseIf _hasCriteriaStep Then
                                    LoadComputerRows(grdServers, objTreeView.SelectedNode.Name, _isStandardReport)
                                End If
                            End If
                        End If
                    End If
                    If _isExportEnabled Then _isExportEnabled = False

                Case 3
                    PopulateTreeNodes(tvwCriteriaSettings)

                    ' With both kinds selected, step 3 is server selection and its grid is
                    ' preloaded once, guarded by _isPrintEnabled. With one kind, step 3 goes
                    ' straight to criteria.
                    If _domainReportsSelected And _hasCriteriaStep Then
                        fraServerReport.Visible = True
                        tvwServerReports.Focus()
                        objTreeView = tvwServerReports
                        If _isPrintEnabled = True Then
                            If CheckTaskNameAvailable(objTreeView, _isStandardReport) = False Then
                                LoadComputerRows(grdServers, tvwServerReports.SelectedNode.Name, _isStandardReport)
                            End If
                            _isPrintEnabled = False
                        End If
                    ElseIf _domainReportsSelected Or _hasCriteriaStep Then
                        fraCriteria.Visible = True
                        tvwCriteriaSettings.Focus()
                    End If
                ' In the two-kind layout step 4 is criteria. In the one-kind layout it is export
                ' settings. For permission reports it is the share-list server selection in
                ' user/group mode, or export settings in shared-folder mode.
                Case 4
                    If _domainReportsSelected = True And _hasCriteriaStep = True Then
                        fraCriteria.Visible = True
                        tvwCriteriaSettings.Focus()
                    ElseIf _domainReportsSelected Or _hasCriteriaStep Then
                        Call LoadFromSettings(_deliveryOptions)
                        fraExportSettings.Visible = True
                        _exportStepActive = True
                        ChkExport.Focus()
                    ElseIf (_clickActionsEnabled = True) Then
                        If (IsUserGroupMode = True) Then
                            fraServerSelForShareList.Visible = True
                        ElseIf IsSharedFolderMode = True Then
                            fraExportSettings.Visible = True
                        End If
                    End If
                Case 5
                    If _domainReportsSelected = True And _hasCriteriaStep = True Then
                        Call LoadFromSettings(_deliveryOptions)
                        fraExportSettings.Visible = True
                        _exportStepActive = True
                        ChkExport.Focus()
                    ElseIf _domainReportsSelected Or _hasCriteriaStep Then
                        ' A SelectedIndex of -1 means no existing task was picked. A new settings
                        ' object is then built, with defaults in Create mode or loaded by task
                        ' name otherwise.
                        If cboScheduleTask.SelectedIndex = -1 Then
                            _advancedTaskInfo = New ScheduledTaskSettings
                            If gTaskSettings.Mode = "Create" Then
                                InitDefaultSchedule(_advancedTaskInfo)
                            Else
                                LoadTaskIntoForm(Trim(TxtTaskName.Text), _advancedTaskInfo)
                            End If
                            UpdateScheduleSummary()
                        End If
                        fraScheduleSettings.Visible = True
                        ' Turns on the task-name, run-as and password checks that GoToNextStep
                        ' applies when leaving the schedule step.
                        _isInitialized = True
                        TxtTaskName.Focus()
                    End If
                Case 6
                    If _domainReportsSelected = True And _hasCriteriaStep = True Then
                        If cboScheduleTask.SelectedIndex = -1 Then
                            _advancedTaskInfo = New ScheduledTaskSettings
                            If gTaskSettings.Mode = "Create" Then
                                InitDefaultSchedule(_advancedTaskInfo)
                            Else
                                LoadTaskIntoForm(Trim(TxtTaskName.Text), _advancedTaskInfo)
                            End If
                            UpdateScheduleSummary()
                        End If
                        fraScheduleSettings.Visible = True
                        _isInitialized = True
                        TxtTaskName.Focus()
                    ElseIf _domainReportsSelected Or _hasCriteriaStep Then
                        ' The summary step applies the task selections before showing the summary
                        ' frame.
                        ApplyTaskSelections()
                        fraSummary.Visible = True
                        txtSchedule.Focus()
                    ElseIf (_clickActionsEnabled = True) Then
                        If (IsUserGroupMode = True) Then
                            fraExportSettings.Visible = True
                            ChkExport.Focus()
                            _exportStepActive = True
                        ElseIf IsSharedFolderMode = True Then
                            ApplyTaskSelections()
                            fraSummary.Visible = True
                            txtSchedule.Focus()
                        End If
                    End If
                ' Step 7 is the summary for report layouts and the schedule step for user/group
                ' permission reports. Step 8 exists only for the latter.
                Case 7
                    If _domainReportsSelected Or _hasCriteriaStep Then
                        ApplyTaskSelections()
                        fraSummary.Visible = True
                        txtSchedule.Focus()
                    ElseIf (_clickActionsEnabled = True) Then
                        If (IsUserGroupMode = True) Then
                            If cboScheduleTask.SelectedIndex = -1 Then
                                _advancedTaskInfo = New ScheduledTaskSettings
                                If gTaskSettings.Mode = "Create" Then
                                    InitDefaultSchedule(_advancedTaskInfo)
                                Else
                                    LoadTaskIntoForm(Trim(TxtTaskName.Text), _advancedTaskInfo)
                                End If
                                UpdateScheduleSummary()
                            End If
                            fraScheduleSettings.Visible = True
                            _isInitialized = True
                            TxtTaskName.Focus()
                        End If
                    End If
                Case 8
                    If (_clickActionsEnabled = True) Then
                        If (IsUserGroupMode = True) Then
                            ApplyTaskSelections()
                            fraSummary.Visible = True
                            txtSchedule.Focus()
                        End If
                    End If
            End Select
            ' Reaching the last step, for example 7 of 7, turns Next into Finish, so the next
            ' click takes the save branch above.
            If _currentStep2 = _totalSteps Then
                cmdNext.Text = "&Finish"
                _closeConfirmed = False
            End If
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            DatabaseHelper.LockWindowUpdate(0)
        End If

    End Sub

End Class
End Namespace
