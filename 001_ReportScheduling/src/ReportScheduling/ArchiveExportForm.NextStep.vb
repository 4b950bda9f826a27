' Drives a multi-step wizard that builds a scheduled report task. Each Next click hides every
' frame, shows the frame for the current step, and relabels the button as Finish once the current
' step equals the step count. A Finish click saves the task, its schedule and its report settings,
' then closes the form. There are two step sequences: seven steps when _cellActionsEnabled is set
' and five when _compactReportMode is set. Both end in a step that writes folder, option and
' selection data to the TempScheduleInfo back end before Finish, relying on form fields such as
' _folderCache and _scheduleInfo that persist across clicks.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports NTFSAuditorCommon

Namespace ReportScheduling
    Partial Friend Class ArchiveExportForm
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' Handles one press of the Next/Finish button, branching on the button's caption rather
        ''' than on the step number. The Finish branch closes the form, while the Next branch leaves
        ''' the form open on the frame for _currentStep.
        ''' </summary>
        Private Sub HandleNextClick()

            Dim lStandardTask As Boolean

            Dim lReportId As Short

            Dim lngret As Integer

            Dim lMachineList As List(Of String) = New List(Of String)

            ' The caption test is repeated below; it appears here only so the wait cursor is shown
            ' before the long save work starts.
            If cmdNext.Text = "&Finish" Then

                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            End If

            ' Both flags are cleared on every click and are set again only by the step that needs
            ' them: _isProcessing by the schedule step and _isTaskNameValid by the shared-folder
            ' step.
            _isProcessing = False
            _isTaskNameValid = False

            Dim lngHandle As IntPtr = Me.Handle

            ' Passes the form handle to LockWindowUpdate so the form is not repainted while frames
            ' are swapped; both branches release the lock by passing 0.
            lngret = DatabaseHelper.LockWindowUpdate(lngHandle.ToInt32)

            Call UpdateActionLabel()
            Call UpdateDescriptionLabel2()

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

            ' The Finish path copies the trimmed task name into the global settings and into
            ' _scheduleInfo, then saves.
            If cmdNext.Text = "&Finish" Then
                fraSummary.Visible = True

                gTaskSettings.IsDirty = True
                gTaskSettings.TaskName = Trim(Me.TxtTaskName.Text)
                _scheduleInfo.m_strTaskName = Trim(Me.TxtTaskName.Text)
                ' HasCustomData is True when _currentStepIndex is 0 or more; a negative index
                ' marks the task as having no custom data.
                gTaskSettings.HasCustomData = CBool(_currentStepIndex >= 0)
                _scheduleInfo.m_strTaskParameters = Trim(Me.TxtTaskName.Text)

                My.Forms.MainForm.MessageLabel.Text = "Saving task details..."

                Dim lSaved As Boolean
                ' The result of SaveSchedule decides TaskError and whether the success message and
                ' the Schedules.XML entry below are produced; the other save calls run regardless
                ' of it.
                lSaved = Me.SaveSchedule((gTaskSettings.Mode))
                gTaskSettings.TaskError = Not lSaved

                If gTaskSettings.Mode = "Create" Then
                    SaveTaskInDb(Trim(Me.TxtTaskName.Text), _isStandardReport)
                End If

                ' In Edit mode, old schedules are removed for the named task. In Create mode, an
                ' empty name is passed because the task is new.
                If gTaskSettings.Mode <> "Create" Then

                    DeleteOldSchedules(cboReports, _isStandardReport, Trim(Me.TxtTaskName.Text), (gTaskSettings.HasCustomData))

                Else
                    DeleteOldSchedules(cboReports, _isStandardReport, "", (gTaskSettings.HasCustomData))

                End If

                ' _actionsEnabled is set to True when the wizard passes step 2, so a task finished
                ' without reaching that step skips saving the report selection.
                If _actionsEnabled = True Then
                    SaveScheduledReport(tvwReports.SelectedNode.Name, _isStandardReport, False, tvwReports.SelectedNode.Text, tvwReports.SelectedNode.Text)
                End If

                lStandardTask = CBool(IIf(gTaskSettings.TaskType = NTFSAuditorCommon.mGlob.TaskTypeEnum.TaskTypeStandard, True, False))

                If tvwReports.SelectedNode IsNot Nothing Then
                    ' The report id is the node name with "Report" removed; for example,
                    ' "Report215" gives 215. A remainder that is not numeric makes CShort raise.
                    lReportId = CShort(Replace(tvwReports.SelectedNode.Name, "Report", ""))
                    ' Ids above 220 need both user and share lists. Ids 201 to 219 need only the
                    ' share list. An id of exactly 220, or one of 200 or below, leaves both flags
                    ' as they were.
                    If lReportId > 220 Then
                        gTaskSettings.HasReportRequiringUsersListSelection = True
                        gTaskSettings.HasReportRequiringSharesListSelection = True
                    ElseIf lReportId > 200 And lReportId < 220 Then
                        gTaskSettings.HasReportRequiringUsersListSelection = False
                        gTaskSettings.HasReportRequiringSharesListSelection = True
                    End If
                End If

                ' Runs after all the settings above are filled, so the data move sees the final
                ' task name, mode and list-selection flags.
                DatabaseHelper.MoveDataForTaskEx("Source", gTaskSettings)

                My.Forms.MainForm.MessageLabel.Text = ""

                If lSaved = True Then

                    If gTaskSettings.Mode = "Create" Then

                        MsgBox("Task created successfully.", MsgBoxStyle.Information, "NTFS Security Auditor")

                    Else

                        MsgBox(NTFSAuditorCommon.mGlob.Quotes(Trim(Me.TxtTaskName.Text)) & " has been updated.", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "NTFS Security Auditor")

                    End If
                    ' The schedule runner finds the task's back end in Schedules.XML, as Power Export writes it.
                    DatabaseHelper.CheckandCreateTaskSettings(NTFSAuditorCommon.mGlob.CurrentPath("Schedules.XML", True), Trim(TxtTaskName.Text), IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, "MDB", "SQL"))

                End If

                ' Releases the redraw lock before Close, because the form is destroyed right
                ' after.
                lngret = DatabaseHelper.LockWindowUpdate(0)

                ' Set just before closing. The step path clears it when it shows the Finish
                ' caption, so it marks a completed finish.
                _finishPending = True

                Me.Close()

            Else
                ' Step 1 is common to both sequences. For later steps, _cellActionsEnabled (seven
                ' steps) takes priority over _compactReportMode (five steps), so the same step
                ' number can show different frames.
                Select Case _currentStep

                    Case 1
                        ' The scheduled reports are loaded only on the first visit; _isExportValid
                        ' stops later visits to step 1 from reloading them.
                        If Not _isExportValid = True Then
                            Call LoadScheduledReports("Report")
                            _isExportValid = True
                            Call UpdateNextButtonState()
                        End If

                        ' Step 1 is the first page, so Back is disabled there.
                        cmdBack.Enabled = False

                        fraReports.Visible = True
                        fraReports.BringToFront()

                    Case 2
                        ' Once the wizard leaves the report choice, the category combo is locked
                        ' and greyed so the category cannot change under later steps.
                        cboReportCategory.Enabled = False
                        cboReportCategory.BackColor = System.Drawing.SystemColors.Control

                        _categoryLocked = False
                        _isDeliveryValid = False

                        _actionsEnabled = True

                        ' The report list, titles and wording below are refreshed only when
                        ' _isCriteriaValid is set. The flag is cleared at the end of this step, so
                        ' it triggers a single refresh.
                        If _isCriteriaValid = True Then
                            PopulateReportList()
                            UpdateReportTitles()

                            ' The report's object type picks the wording of the
                            ' hide-identical-permissions option: folders or files. Any other type
                            ' keeps the current text.
                            Me._mailOptions = DatabaseHelper.GetPermReportObjectTypeForID(Me.tvwReports.SelectedNode.Name)

                            If Me._mailOptions = NTFSAuditorCommon.mVariables.ObjectTypeEnum.ObjectTypeFolders Then
                                Me.lblHideIdenticalPerm.Text = "&Do not display folders that have the same permissions as the parent folder"
                            ElseIf Me._mailOptions = NTFSAuditorCommon.mVariables.ObjectTypeEnum.ObjectTypeFiles Then
                                Me.lblHideIdenticalPerm.Text = "&Do not display files that have the same permissions as the parent folder"
                            End If

                        End If

                        ' Because the count was just reset to 0, the two tests below always assign
                        ' 7 or 5. If neither mode flag is set, it stays 0 and the label reads "of
                        ' 0".
                        _totalSteps = 0 ' resetting.

                        If _folderCache Is Nothing Then
                            _folderCache = New Collection
                        End If

                        If _cellActionsEnabled Then
                            If _totalSteps = 0 Then _totalSteps = 7
                        ElseIf _compactReportMode Then
                            If _totalSteps = 0 Then _totalSteps = 5
                        End If

                        ' For example, step 2 in the seven-step sequence reads "Step 2 of 7".
                        lblInfo.Text = "Step " & _currentStep & " of " & _totalSteps

                        UpdateActionLabel()
                        UpdateDescriptionLabel2()

                        ' The right edge of lblInfo is converted to twips, 10 twips are added, and
                        ' the sum is converted back to pixels. At 15 twips per pixel, Left 8 and
                        ' Width 60 give 1030 twips, or about 69 pixels.
                        lblAction.Left = VB6.TwipsToPixelsX((VB6.PixelsToTwipsX(lblInfo.Left) + VB6.PixelsToTwipsX(lblInfo.Width)) + 10)

                        If _cellActionsEnabled Then

                            fraServerSelForUserList.Visible = True

                            ' In Edit mode, the stored task type restores the earlier source
                            ' choice: 0 selects a server and reloads its host names, 2 selects a
                            ' saved scan profile. Any other value leaves both option buttons
                            ' unchanged. Create mode only loads host names.
                            If gTaskSettings.Mode = "Edit" Then

                                Dim lScanFile As String
                                Dim lTaskType As Integer
                                lScanFile = String.Empty

                                Call LoadProfileSettings(lTaskType, tvwReports.SelectedNode.Name, "Reports-Enumeration-UserGroups", lScanFile)

                                If lTaskType = 0 Then
                                    Me.optSelectServer.Checked = True
                                    Call LoadHostNames(Me.txtUsersListServerName, tvwReports.SelectedNode.Name, "Reports-Enumeration-UserGroups")

                                ElseIf lTaskType = 2 Then

                                    Me.optSelectScanProfile.Checked = True
                                    Call DatabaseHelper.LoadSelectedScanProfile(lScanFile, Me.cboSavedProfiles)
                                End If

                            Else

                                Call LoadHostNames(txtUsersListServerName, tvwReports.SelectedNode.Name, "Reports-Enumeration-UserGroups")

                            End If

                        ElseIf _compactReportMode = True Then
                            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

                            ' Hosts are reloaded only when some host for this report has no
                            ' recorded share-enumeration status in the Enumerator back end.
                            If AnyHostMissingStatus(tvwReports.SelectedNode.Name, "Reports-Enumeration-Shares", BackEndDbName("Enumerator")) Then
                                Call LoadHostsForReport(tvwReports.SelectedNode.Name)
                            End If

                            ' The folder list is filled from the Enumerator back end on every
                            ' visit. The second overload runs only on the first visit, guarded by
                            ' _folderListInitialized, and both share _folderCache.
                            Call Me.LoadSharedFolders(Me.lvwFolders, tvwReports.SelectedNode.Name, BackEndDbName("Enumerator"), _folderCache)

                            If _folderListInitialized = False Then
                                Call LoadSharedFolders(Me.lvwFolders, tvwReports.SelectedNode.Name, _folderCache)
                                _folderListInitialized = True
                            End If

                            Call UpdateFolderButtonStates()

                            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

                            fraServerSelForShareList.Visible = True
                            _isTaskNameValid = True

                            Me.txtFolderPath.Focus()

                            ' When no folders were found, the same handler as the cmdDomainList3
                            ' button runs, so the user is sent straight to choosing hosts.
                            If Me.lvwFolders.Items.Count = 0 Then
                                OnSelectReportClick(cmdDomainList3, New System.EventArgs())
                            End If

                        End If

                        ' Clears the one-shot refresh flag tested at the start of this step.
                        If _isCriteriaValid Then _isCriteriaValid = False

                    Case 3

                        If _cellActionsEnabled Then

                            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

                            ' With a server source, hosts missing user/group enumeration status
                            ' are enumerated first, and then accounts are loaded from the
                            ' Enumerator back end.
                            If optSelectServer.Checked Then
                                If AnyHostMissingStatus(tvwReports.SelectedNode.Name, "Reports-Enumeration-UserGroups", BackEndDbName("Enumerator")) Then
                                    Call EnumerateReportHosts(tvwReports.SelectedNode.Name, "Reports-Enumeration-UserGroups")
                                End If
                                Call LoadAccountsFromHosts(lvwAccountsList, tvwReports.SelectedNode.Name, BackEndDbName("Enumerator"))

                            ElseIf Me.optSelectScanProfile.Checked Then

                                ' The placeholder entry means no profile is chosen. lMachineList
                                ' then stays empty and RefreshAccountList receives no machines.
                                If Me.cboSavedProfiles.SelectedItem.ToString() <> "--Select a Profile--" Then
                                    Call DatabaseHelper.GetComputerListView(Me.cboSavedProfiles.SelectedItem.ToString(), lMachineList)

                                    Dim lListCollection As List(Of String) = New List(Of String)
                                    ' Only profile hosts not yet enumerated go into
                                    ' lListCollection. If there are any, the selected-accounts
                                    ' list is cleared and those hosts are collected for
                                    ' enumeration.
                                    Call Me.FilterNewHosts(lMachineList, "Reports-Enumeration-UserGroups", BackEndDbName("Enumerator"), lListCollection)
                                    If lListCollection.Count > 0 Then
                                        lvwSelectedAccounts.Items.Clear()
                                        CollectEnumerationHosts(lListCollection)
                                    End If

                                End If

                                Call RefreshAccountList(lvwAccountsList, lMachineList, BackEndDbName("Enumerator"))

                            End If

                            If lvwAccountsList.Items.Count > 0 Then

                                lvwAccountsList.Items(0).Selected = True

                            End If

                            ' Previously chosen accounts for this report are reloaded from the
                            ' TempScheduleInfo back end, so revisiting the step keeps the
                            ' selection.
                            Call LoadAccountsList(lvwSelectedAccounts, tvwReports.SelectedNode.Name, BackEndDbName("TempScheduleInfo"))

                            If lvwAccountsList.Items.Count > 0 Then
                                lvwAccountsList.Items(0).Selected = True

                            End If

                            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

                            fraUserListSelection.Visible = True

                        ElseIf _compactReportMode Then

                            ' Fills the export-settings frame from _exportOptions.
                            ' _exportSettingsShown records that this frame was displayed.
                            LoadSettingsToForm(_exportOptions)
                            fraExportSettings.Visible = True
                            ChkExport.Focus()

                            _exportSettingsShown = True

                        End If

                    Case 4

                        If _cellActionsEnabled = True Then

                            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

                            If AnyHostMissingStatus(tvwReports.SelectedNode.Name, "Reports-Enumeration-Shares", BackEndDbName("Enumerator")) Then
                                Call LoadHostsForReport(tvwReports.SelectedNode.Name)
                            End If

                            Call Me.LoadSharedFolders(Me.lvwFolders, tvwReports.SelectedNode.Name, BackEndDbName("Enumerator"), _folderCache)


                            If _folderListInitialized = False Then
                                Call LoadSharedFolders(Me.lvwFolders, tvwReports.SelectedNode.Name, _folderCache)
                                _folderListInitialized = True
                            End If

                            Call UpdateFolderButtonStates()

                            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

                            fraServerSelForShareList.Visible = True
                            _isTaskNameValid = True

                            If Me.lvwFolders.Items.Count = 0 Then
                                OnSelectReportClick(cmdDomainList3, New System.EventArgs())
                            End If

                        ElseIf _compactReportMode Then

                            ' A new schedule object is built only when no schedule is chosen in
                            ' cboScheduleTask: defaults in Create mode, the stored schedule for
                            ' the named task in Edit mode. Otherwise _scheduleInfo is kept.
                            If Me.cboScheduleTask.SelectedIndex = -1 Then

                                _scheduleInfo = New ScheduledTaskSettings()

                                If gTaskSettings.Mode = "Create" Then

                                    Call LoadDefaultSchedule(_scheduleInfo)

                                Else

                                    Call LoadExistingSchedule(Trim(Me.TxtTaskName.Text), _scheduleInfo)

                                End If

                                Call UpdateScheduleSummary()

                            End If

                            fraScheduleSettings.Visible = True
                            ' Marks the schedule step as active. It is reset on the next click by
                            ' the clearing at the top of the method.
                            _isProcessing = True

                            TxtTaskName.Focus()
                        End If

                    Case 5

                        If _cellActionsEnabled Then

                            LoadSettingsToForm(_exportOptions)
                            fraExportSettings.Visible = True
                            ChkExport.Focus()

                            _exportSettingsShown = True

                        ElseIf _compactReportMode Then

                            ' The final compact step writes the folder list and the hide-identical
                            ' option to the TempScheduleInfo back end, with no report-level flags,
                            ' before gathering the selections for the summary.
                            SaveSharedFolders(Me.lvwFolders, tvwReports.SelectedNode.Name, Trim(Me.TxtTaskName.Text), Me._folderCache, BackEndDbName("TempScheduleInfo"))

                            DatabaseHelper.SaveFolderPermBuiltinReportLevelOptions(BackEndDbName("TempScheduleInfo"), tvwReports.SelectedNode.Name, (chkHideIdenticalPermissions.CheckState = System.Windows.Forms.CheckState.Checked), BackEndTablePrefix("TempScheduleInfo"), False, False)
                            Call CollectReportSelections()

                            fraSummary.Visible = True
                            txtSchedule.Focus()


                        End If

                    Case 6

                        If _cellActionsEnabled Then

                            If Me.cboScheduleTask.SelectedIndex = -1 Then

                                _scheduleInfo = New ScheduledTaskSettings()

                                If gTaskSettings.Mode = "Create" Then

                                    Call LoadDefaultSchedule(_scheduleInfo)

                                Else

                                    Call LoadExistingSchedule(Trim(Me.TxtTaskName.Text), _scheduleInfo)

                                End If

                                Call UpdateScheduleSummary()

                            End If

                            fraScheduleSettings.Visible = True
                            _isProcessing = True

                            TxtTaskName.Focus()
                        End If

                    Case 7

                        If _cellActionsEnabled Then

                            ' The final seven-step page saves the same folder data and
                            ' hide-identical option as the compact path. It also saves the chosen
                            ' accounts under the task name, which only the user-list sequence
                            ' collects.
                            SaveSharedFolders(Me.lvwFolders, tvwReports.SelectedNode.Name, Trim(Me.TxtTaskName.Text), Me._folderCache, BackEndDbName("TempScheduleInfo"))

                            DatabaseHelper.SaveFolderPermBuiltinReportLevelOptions(BackEndDbName("TempScheduleInfo"), tvwReports.SelectedNode.Name, (chkHideIdenticalPermissions.CheckState = System.Windows.Forms.CheckState.Checked), BackEndTablePrefix("TempScheduleInfo"), False, False)
                            Call SaveSelectedAccounts(Trim(Me.TxtTaskName.Text), tvwReports.SelectedNode.Name, BackEndDbName("TempScheduleInfo"))

                            Call CollectReportSelections()

                            fraSummary.Visible = True
                            txtSchedule.Focus()

                        End If

                End Select

                ' Reaching the last step (7 or 5) turns the button into Finish, so the next click
                ' takes the save branch. _finishPending is cleared until that save completes.
                If _currentStep = _totalSteps Then

                    cmdNext.Text = "&Finish"

                    _finishPending = False

                End If

                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                ' Releases the redraw lock taken at the start of this click.
                lngret = DatabaseHelper.LockWindowUpdate(0)

            End If

        End Sub

        Private Function GetUniqueTempTaskName(ByRef taskName As String) As Boolean

            On Error Resume Next

            Dim lSchedObj As Object
            Dim i As Short
            Dim lAvailable As Boolean

            ' The result and taskName are cleared first, so every early exit returns False with an
            ' empty name.
            GetUniqueTempTaskName = False
            taskName = ""

            Err.Clear()

            ' The schedule component is created only as a check that it can be loaded. A creation
            ' error shows a message, logs it, and ends the function with False.
            lSchedObj = CreateObject("NTFSSecAudScheduleMgr.JobScheduler")

            If Err.Number Then

                MsgBox("Unable to load the schedule component. NTFSSecurityAuditor may not work properly.", MsgBoxStyle.Critical, "NTFS Security Auditor")
                Call mGlob.WriteToLog(Err.Number, Err.Description, "PowerExport", "GetUniqueTempTaskName")
                Err.Clear()
                Exit Function
            End If


            ' lAvailable starts True so the loop runs at least once. Within the loop it holds
            ' whether the candidate name already exists.
            lAvailable = True

            ' The loop ends when IsTaskExists reports the candidate name as free, or returns
            ' False with an empty name if the lookup or the counter fails.
            While lAvailable
                ' i starts at 0, so the first candidate is "__@ARKVolatileTask0@__". If tasks 0
                ' and 1 exist, the name returned is "__@ARKVolatileTask2@__".
                taskName = "__@ARKVolatileTask" & i & "@__"
                Err.Clear()
                lAvailable = DatabaseHelper.IsTaskExists(taskName)
                If lAvailable = False Then
                    Exit While
                End If
                ' i is a Short, so incrementing past 32767 raises an overflow. Under Resume Next,
                ' that error is caught by the check below.
                i = i + 1
                If Err.Number Then
                    Call mGlob.WriteToLog(Err.Number, Err.Description, "PowerExport", "GetUniqueTempTaskName")
                    Err.Clear()
                    taskName = ""
                    Exit Function
                End If
            End While

            GetUniqueTempTaskName = True

        End Function
    End Class
End Namespace
