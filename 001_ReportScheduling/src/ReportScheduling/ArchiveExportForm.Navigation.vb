' Runs a multi-step wizard that creates or edits a scheduled report export task. ShowCurrentStep
' hides every page frame and then shows the one for _currentStep. Which pages exist depends on
' whether domain reports, server reports or both are checked (_categoryLocked and
' _exportServerReports); when both are checked, the export-settings, schedule and summary pages
' each move one step later. When the Next button reads "&Finish", the same method saves the
' schedule, inserts the task row through SaveTaskInDb, processes the checked report nodes and
' closes the form. Helpers copy checked nodes between trees, and the FormClosed handler clears
' per-session and shared mail state.
Namespace ReportScheduling
    Partial Friend Class ArchiveExportForm
        Inherits System.Windows.Forms.Form

#Region "Variable Declarations"

#End Region

        ''' <summary>
        ''' Called after _currentStep changes. The flags _isExportValid, _isCriteriaValid and
        ''' _isDeliveryValid make each tree reload happen once rather than on every visit to a page.
        ''' </summary>
        Private Sub ShowCurrentStep()
            If cmdNext.Text = "&Finish" Then
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            End If
            ' Cleared for every page; only the schedule page sets it back to True, so it is True
            ' only while that page is showing.
            _isProcessing = False
            Dim blnIsStandard, blnSaved As Boolean
            Dim intTreeIndex As Short
            Dim tvwSelected As TreeView
            ' Repainting is frozen while frames are swapped. The Finish branch and the step branch
            ' each release it with LockWindowUpdate(0).
            DatabaseHelper.LockWindowUpdate(Me.Handle.ToInt32())
            UpdateActionLabel2()
            UpdateDescriptionLabel()
            ' Every frame is hidden first, so only the frame chosen further down stays visible.
            fraReportType.Visible = False
            fraReports.Visible = False
            fraDomainReport.Visible = False
            fraServerReport.Visible = False
            fraExportSettings.Visible = False
            fraCriteria.Visible = False
            fraScheduleSettings.Visible = False
            fraSummary.Visible = False
            fraServerSelForUserList.Visible = False
            fraUserListSelection.Visible = False
            fraServerSelForShareList.Visible = False
            If cmdNext.Text = "&Finish" Then
                fraSummary.Visible = True
                gTaskSettings.IsDirty = True
                gTaskSettings.TaskName = Trim(TxtTaskName.Text)
                _scheduleInfo.m_strTaskName = Trim(TxtTaskName.Text)
                gTaskSettings.TaskType = IIf(_isStandardReport, NTFSAuditorCommon.mGlob.TaskTypeEnum.TaskTypeStandard, NTFSAuditorCommon.mGlob.TaskTypeEnum.TaskTypeBuiltin)
                _scheduleInfo.m_strTaskParameters = Trim(TxtTaskName.Text)
                My.Forms.MainForm.MessageLabel.Text = "Saving task details..."
                ' The save result is kept in TaskError. The success messages below appear only
                ' when SaveSchedule returned True and no save error was recorded.
                blnSaved = SaveSchedule(gTaskSettings.Mode)
                ' TaskError starts as the inverse of the schedule save. SaveTaskInDb can then set
                ' it to True on a database error, and only in Create mode is blnSaved recomputed
                ' from it.
                gTaskSettings.TaskError = Not blnSaved
                If gTaskSettings.Mode = "Create" Then
                    SaveTaskInDb(Trim(TxtTaskName.Text), _isStandardReport)
                    blnSaved = Not gTaskSettings.TaskError
                End If
                ' When editing, the task name is passed so that the task's earlier schedules are
                ' removed; in Create mode an empty name is passed instead.
                If gTaskSettings.Mode <> "Create" Then
                    DeleteOldSchedules(cboReports, _isStandardReport, Trim(TxtTaskName.Text), gTaskSettings.HasCustomData)
                Else
                    DeleteOldSchedules(cboReports, _isStandardReport, "", gTaskSettings.HasCustomData)
                End If
                ' Each results tree is processed only if it was in use for this task.
                If _categoryLocked Then
                    ProcessChildNodes(tvwDomainReports, _isStandardReport, False)
                End If
                If _exportServerReports Then
                    ProcessChildNodes(tvwServerReports, _isStandardReport, False)
                End If
                blnIsStandard = CBool(IIf(gTaskSettings.TaskType = NTFSAuditorCommon.mGlob.TaskTypeEnum.TaskTypeStandard, True, False))
                gTaskSettings.HasReportRequiringSharesListSelection = False
                gTaskSettings.HasReportRequiringUsersListSelection = False
                DatabaseHelper.MoveDataForTaskEx("Source", gTaskSettings)
                My.Forms.MainForm.MessageLabel.Text = ""
                ' The success messages and the settings entry depend on blnSaved. A failed save
                ' writes neither, but the form still closes below.
                If blnSaved Then
                    If gTaskSettings.Mode = "Create" Then
                        MsgBox("Task created successfully.", MsgBoxStyle.Information, "NTFS Security Auditor")
                    Else
                        MsgBox(NTFSAuditorCommon.mGlob.Quotes(Trim(TxtTaskName.Text)) & " has been updated.", MsgBoxStyle.Information, "NTFS Security Auditor")
                    End If
                    ' The schedule runner finds the task's back end in Schedules.XML, as Power Export writes it.
                    DatabaseHelper.CheckandCreateTaskSettings(NTFSAuditorCommon.mGlob.CurrentPath("Schedules.XML", True), Trim(TxtTaskName.Text), IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, "MDB", "SQL"))
                End If
                DatabaseHelper.LockWindowUpdate(0)
                ' Set before Close; reaching the last step in the branch below resets it to False.
                _finishPending = True
                Close()
            Else
                Select Case _currentStep
                    Case 1
                        ' The report tree is built once. OnReportTypeChanged clears _isExportValid
                        ' when the report type changes, which forces a reload on the next visit to
                        ' step 1.
                        If Not _isExportValid Then
                            ' A built-in task's tree is the built-in reports of its category (005's catalogue).
                            If _isStandardReport Then LoadReportCategories() Else LoadReportCategories(CShort(gTaskSettings.ScheduledReportCategory))
                            LoadScheduledReports("unchecked")
                            UpdateNextButtonState()
                            _isExportValid = True
                        End If
                        cmdBack.Enabled = False
                        fraReports.Visible = True
                        fraReports.BringToFront()
                    Case 2
                        ' The trees for step 2 are rebuilt only while _isCriteriaValid is set. It
                        ' is cleared at the end of this Case, so a later visit to step 2 keeps the
                        ' current trees and their checks.
                        If _isCriteriaValid Then
                            PopulateReportList()
                            ' The keys "Domains" and "Servers Reports" must match the root keys
                            ' added in LoadReportCategories.
                            ' A built-in tree has one root, its category: Domains reports go to the
                            ' domain page, the others to the server page.
                            If _isStandardReport Then
                                ' For standard tasks, the domain flag tests the first child under
                                ' the "Domains" root, while the server flag tests the whole
                                ' "Servers Reports" root.
                                _categoryLocked = IsNodeOrChildChecked(tvwReports.Nodes("Domains").FirstNode, 3)
                                _exportServerReports = IsNodeOrChildChecked(tvwReports.Nodes("Servers Reports"), 3)
                            Else
                                ' A built-in tree has a single root, so the category decides which
                                ' flag can be True, and at most one of the two is set.
                                _categoryLocked = _currentReportCategory = "Domains" AndAlso IsNodeOrChildChecked(tvwReports.Nodes(0), 3)
                                _exportServerReports = _currentReportCategory <> "Domains" AndAlso IsNodeOrChildChecked(tvwReports.Nodes(0), 3)
                                ' The category's reports get their default criteria (this form has no
                                ' criteria page); Finish keeps those of the checked reports.
                                LoadReportCriteria(tvwReports.Nodes(0))
                            End If
                            ' Example: with domain and server reports both checked, there are 6
                            ' steps (reports, domain page, server page, export settings, schedule,
                            ' summary). With only one kind checked, the second results page is
                            ' dropped and there are 5.
                            _totalSteps = CShort(IIf(_categoryLocked And _exportServerReports, 6, 5))
                            lblInfo.Text = "Step " & _currentStep & " of " & _totalSteps
                            UpdateActionLabel2()
                            UpdateDescriptionLabel()
                            If _categoryLocked Then
                                PopulateDomainTree(_isStandardReport)
                            End If
                            If _exportServerReports Then
                                LoadServerReportNodes(_isStandardReport)
                            End If
                        End If
                        ' Step 2 shows the domain page whenever any domain report is checked;
                        ' otherwise a server-only task goes straight to the server page here.
                        ' intTreeIndex records the tree, 0 for domain and 1 for server.
                        If _categoryLocked Then
                            fraDomainReport.Visible = True
                            tvwDomainReports.Focus()
                            tvwSelected = tvwDomainReports
                            intTreeIndex = 0
                        Else
                            fraServerReport.Visible = True
                            tvwServerReports.Focus()
                            tvwSelected = tvwServerReports
                            intTreeIndex = 1
                        End If
                        ' The grid is filled for the selected node only when
                        ' ValidateFolderSelection returns False, and it reads
                        ' tvwSelected.SelectedNode.Name.
                        If Not ValidateFolderSelection(tvwSelected, _isStandardReport) Then
                            If _categoryLocked Then
                                LoadDomainGrid(grdDomains, tvwSelected.SelectedNode.Name, _isStandardReport)
                            Else
                                LoadServerRows(grdServers, tvwSelected.SelectedNode.Name, _isStandardReport)
                            End If
                        End If
                        If _isCriteriaValid Then
                            _isCriteriaValid = False
                        End If
                    Case 3
                        ' With both kinds checked, step 3 is the server page; otherwise it is
                        ' already the export-settings page.
                        If _categoryLocked And _exportServerReports Then
                            fraServerReport.Visible = True
                            tvwServerReports.Focus()
                            tvwSelected = tvwServerReports
                            intTreeIndex = 1
                            ' AddServerReportNodes sets _isDeliveryValid when it copies a checked
                            ' node. The server grid is then loaded once and the flag is cleared.
                            If _isDeliveryValid Then
                                If Not ValidateFolderSelection(tvwSelected, _isStandardReport) Then
                                    LoadServerRows(grdServers, tvwSelected.SelectedNode.Name, _isStandardReport)
                                End If
                                _isDeliveryValid = False
                            End If
                        Else
                            ' _exportSettingsShown records that the settings page was displayed
                            ' and filled from _exportOptions.
                            LoadSettingsToForm(_exportOptions)
                            fraExportSettings.Visible = True
                            ChkExport.Focus()
                            _exportSettingsShown = True
                        End If
                    Case 4
                        If _categoryLocked And _exportServerReports Then
                            LoadSettingsToForm(_exportOptions)
                            fraExportSettings.Visible = True
                            ChkExport.Focus()
                            _exportSettingsShown = True
                        Else
                            ' A fresh schedule is built only when no existing schedule is selected
                            ' in the combo. Create mode takes the defaults, and edit mode loads
                            ' the stored schedule for the task name.
                            If cboScheduleTask.SelectedIndex = -1 Then
                                _scheduleInfo = New ScheduledTaskSettings
                                If gTaskSettings.Mode = "Create" Then
                                    LoadDefaultSchedule(_scheduleInfo)
                                Else
                                    LoadScheduleForTask(Trim(TxtTaskName.Text), _scheduleInfo)
                                End If
                                UpdateScheduleSummary()
                            End If
                            fraScheduleSettings.Visible = True
                            TxtTaskName.Focus()
                            _isProcessing = True
                        End If
                    Case 5
                        ' This is the schedule page when both kinds are checked, or the summary
                        ' page otherwise, which is the same shift seen at steps 3 and 4.
                        If _categoryLocked And _exportServerReports Then
                            If cboScheduleTask.SelectedIndex = -1 Then
                                _scheduleInfo = New ScheduledTaskSettings
                                If gTaskSettings.Mode = "Create" Then
                                    LoadDefaultSchedule(_scheduleInfo)
                                Else
                                    LoadScheduleForTask(Trim(TxtTaskName.Text), _scheduleInfo)
                                End If
                                UpdateScheduleSummary()
                            End If
                            fraScheduleSettings.Visible = True
                            TxtTaskName.Focus()
                            _isProcessing = True
                        Else
                            ' The report selections are gathered before the summary frame is
                            ' shown.
                            CollectReportSelections()
                            fraSummary.Visible = True
                            txtSchedule.Focus()
                        End If
                    Case 6
                        CollectReportSelections()
                        fraSummary.Visible = True
                        txtSchedule.Focus()
                End Select
                ' Example: with _totalSteps = 5, showing step 5 relabels Next to "&Finish", so the
                ' next call to this method takes the save branch above.
                If _currentStep = _totalSteps Then
                    cmdNext.Text = "&Finish"
                    _finishPending = False
                End If
                System.Windows.Forms.Cursor.Current = Cursors.Default
                DatabaseHelper.LockWindowUpdate(0)
            End If
        End Sub

        ''' <summary>
        ''' Inserts one row holding the task name and its type into the schedule main table.
        ''' CloseConnection is reached through ExitHandler on both the normal and the error paths.
        ''' </summary>
        Private Sub SaveTaskInDb(ByRef strTaskName As String, ByRef blnIsStandard As Boolean)
            ' Errors are logged and recorded in gTaskSettings.TaskError, so the caller can tell
            ' whether the insert failed.
            On Error GoTo ErrorHandler
            Dim objConn As Object = Nothing
            Dim objCmd As Object
            objConn = CreateObject("ADODB.Connection")
            ' The type is stored as the text "Standard" or "Built-in", not as the enum used for
            ' gTaskSettings.TaskType.
            Dim strTaskType As String = CStr(IIf(blnIsStandard, "Standard", "Built-in"))
            ' If the store cannot be opened, nothing is inserted and TaskError is left unchanged.
            If OpenBackEndStore(objConn, "Schedule") Then
                objCmd = CreateObject("ADODB.Command")
                objCmd.ActiveConnection = objConn
                ' With no column list, the two positional values fill the table's columns in
                ' order, name first and type second.
                objCmd.CommandText = "Insert Into [" & BackEndTablePrefix("Schedule") & "tblScheduleMain] Values (?, ?)"
                ' The size is at least 1, so an empty task name still gets a positive parameter
                ' size.
                objCmd.Parameters.Append(objCmd.CreateParameter("TaskName", 202, 1, Math.Max(1, Len(strTaskName)), strTaskName))
                objCmd.Parameters.Append(objCmd.CreateParameter("TaskType", 202, 1, Len(strTaskType), strTaskType))
                ' The insert returns no rows (adExecuteNoRecords).
                objCmd.Execute(, , adExecuteNoRecords)
                objCmd = Nothing
                NTFSAuditorCommon.mGlob.CloseConnection(objConn)
            End If
ExitHandler:
            NTFSAuditorCommon.mGlob.CloseConnection(objConn)
            Exit Sub
ErrorHandler:
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "frmArchiveExport", "SaveTaskInDB")
            gTaskSettings.TaskError = True
            Resume ExitHandler
        End Sub

        ''' <summary>
        ''' Rebuilds the given tree with up to two roots that mirror tvwDomainReports and
        ''' tvwServerReports, copying each node's key and text. It then selects the first child of
        ''' the first root and runs the criteria click handler.
        ''' </summary>
        Private Sub PopulateReportTree(ByRef objTree As Object)
            objTree.Nodes.Clear()
            Dim intIndex As Short
            Dim nodRoot As TreeNode
            If _categoryLocked Then
                nodRoot = objTree.Nodes.Add("Domains", "Domain Reports", "computers", "computers")
                For intIndex = 0 To tvwDomainReports.Nodes.Count - 1
                    nodRoot.Nodes.Add(tvwDomainReports.Nodes(intIndex).Name, tvwDomainReports.Nodes(intIndex).Text, "report", "report")
                Next intIndex
                nodRoot.Expand()
            End If
            If _exportServerReports Then
                nodRoot = objTree.Nodes.Add("Servers Reports", "Server Reports", "computer", "computer")
                For intIndex = 0 To tvwServerReports.Nodes.Count - 1
                    nodRoot.Nodes.Add(tvwServerReports.Nodes(intIndex).Name, tvwServerReports.Nodes(intIndex).Text, "report", "report")
                Next intIndex
                nodRoot.Expand()
            End If
            DatabaseHelper.EnableTreeviewTooltips(objTree)
            If objTree.Nodes.Count > 0 Then
                If objTree.Nodes(0).Nodes.Count > 0 Then
                    objTree.SelectedNode = objTree.Nodes(0).FirstNode
                    ' The event args carry tvwCriteriaSettings.SelectedNode, not the node just
                    ' selected in objTree.
                    OnCriteriaNodeClick(tvwCriteriaSettings, New TreeNodeMouseClickEventArgs(tvwCriteriaSettings.SelectedNode, MouseButtons.None, 0, 0, 0))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Example: Width 3000 and Cols 3 give 3000/3 − 1 − (15*3 − 1) = 955 for each column.
        ''' </summary>
        Private Sub AutoSizeGridColumns(ByRef grid As Object)
            'This sub reinitializes the grid column widths
            Dim intColCount As Short


            For intColCount = 0 To CShort(grid.Cols - 1)
                grid.set_ColWidth(intColCount, (grid.Width / grid.Cols) - 1 - (15 * (grid.Cols) - 1))

            Next intColCount


        End Sub

        ''' <summary>
        ''' Walks the sibling chain that starts at selectedNode. Because the parameter is ByRef, the
        ''' caller's variable is Nothing when the loop ends.
        ''' </summary>
        Private Sub AddCheckedReportNodes(ByRef grd As Object, ByRef selectedNode As TreeNode, ByRef blnIsDomainSelected As Boolean)
            '--- Add the checked reports to the list
            Do While Not selectedNode Is Nothing
                Dim NewRow As TreeNode
                Dim TabName As String
                Dim DisplayName As String
                With grd
                    ' For domain nodes the key is used for both lookup and key; otherwise the node
                    ' text is looked up and the key is kept.
                    If blnIsDomainSelected Then
                        TabName = selectedNode.Name
                        DisplayName = selectedNode.Name
                    Else
                        TabName = selectedNode.Text
                        DisplayName = selectedNode.Name
                    End If
                    If selectedNode.Checked = True Then
                        NewRow = Nothing
                        ' The internal tab name is turned into its display name before the node is
                        ' added, and only checked nodes are copied.
                        TabName = DatabaseHelper.GetDisplayTabNameFromInternalTabName(TabName)
                        NewRow = .Nodes.add(DisplayName, TabName, "report", "report")
                    End If
                    selectedNode = selectedNode.NextNode
                End With
            Loop
        End Sub

        ''' <summary>
        ''' Refreshes the three title boxes from the selected report and sets the two mode flags
        ''' from its numeric id.
        ''' </summary>
        Private Sub UpdateReportTitles()
            txtPermissionsReportTitle0.Text = ""
            txtPermissionsReportTitle1.Text = ""
            txtPermissionsReportTitle2.Text = ""
            ' Both flags are cleared first, so when no node is selected both stay off and the
            ' titles stay blank.
            _cellActionsEnabled = False
            _compactReportMode = False
            Dim intReportId As Short
            Dim nodSelected As TreeNode = tvwReports.SelectedNode
            If Not nodSelected Is Nothing Then
                Dim strReportKey As String
                Dim strReportName As String = nodSelected.Text
                strReportKey = nodSelected.Name
                ' The key must be "Report" followed by a number; for example, "Report205" gives
                ' 205.
                intReportId = CShort(Replace(strReportKey, "Report", ""))
                _cellActionsEnabled = False
                _compactReportMode = False
                If intReportId > 220 And intReportId Then
                    _cellActionsEnabled = True
                ElseIf intReportId > 200 And intReportId < 220 Then
                    _compactReportMode = True
                End If
                txtPermissionsReportTitle0.Text = nodSelected.Text
                txtPermissionsReportTitle1.Text = nodSelected.Text
                txtPermissionsReportTitle2.Text = nodSelected.Text
            End If
        End Sub

        ''' <summary>
        ''' Fills tvwServerReports from the checked reports in tvwReports. Standard tasks walk every
        ''' category under "Servers Reports". A built-in task starts at the single root, and a
        ''' Domains category leaves the tree empty.
        ''' </summary>
        Private Sub LoadServerReportNodes(ByRef blnLoadAll As Boolean)
            Dim nodCategory As TreeNode = Nothing
            tvwServerReports.Nodes.Clear()
            If blnLoadAll Then
                nodCategory = tvwReports.Nodes("Servers Reports").FirstNode
            ElseIf _currentReportCategory <> "Domains" Then
                nodCategory = tvwReports.Nodes(0)
            End If
            Do While Not nodCategory Is Nothing
                ' blnLoadAll is passed as blnIsDomainSelected, so standard tasks look up display
                ' names from node keys and built-in tasks from node text.
                AddServerReportNodes(tvwServerReports, nodCategory.FirstNode, blnLoadAll)
                nodCategory = nodCategory.NextNode
            Loop
        End Sub

        ''' <summary>
        ''' Copies checked siblings as AddCheckedReportNodes does, and also sets _isDeliveryValid.
        ''' It then selects the first copied node and runs the server click handler for it.
        ''' </summary>
        Private Sub AddServerReportNodes(ByRef objTree As Object, ByRef selectedNode As TreeNode, ByRef blnIsDomainSelected As Boolean)
            Dim NewRow As TreeNode
            Dim DisplayName As String
            Dim TabName As String
            Do While Not selectedNode Is Nothing
                With objTree
                    If blnIsDomainSelected Then
                        TabName = selectedNode.Name
                        DisplayName = selectedNode.Name
                    Else
                        TabName = selectedNode.Text
                        DisplayName = selectedNode.Name
                    End If
                    If selectedNode.Checked Then
                        TabName = DatabaseHelper.GetDisplayTabNameFromInternalTabName(TabName)
                        NewRow = .Nodes.Add(DisplayName, TabName, "report", "report")
                        _isDeliveryValid = True
                    End If
                    selectedNode = selectedNode.NextNode
                End With
            Loop
            DatabaseHelper.EnableTreeviewTooltips(objTree)
            If objTree.Nodes.Count > 0 Then
                objTree.SelectedNode = objTree.Nodes(0)
                OnServerNodeClick(tvwServerReports, New TreeNodeMouseClickEventArgs(tvwServerReports.SelectedNode, MouseButtons.None, 0, 0, 0))
            End If
        End Sub

#Region "Common code for Form"

        ''' <summary>
        ''' Runs when the form closes. On Error Resume Next lets each reset go ahead even if an
        ''' earlier one fails, and the shared mail fields in mGlob are blanked so the next form does
        ''' not inherit them.
        ''' </summary>
        Private Sub ResetSessionState(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
            On Error Resume Next
            _scheduleInfo = Nothing
            _currentReport = Nothing
            _exportOptions = Nothing
            _mailSettingsForm = Nothing
            NTFSAuditorCommon.mGlob.strfromaddress = String.Empty
            NTFSAuditorCommon.mGlob.strmailbody = String.Empty
            NTFSAuditorCommon.mGlob.strmailserver = String.Empty
            NTFSAuditorCommon.mGlob.strmailsubject = String.Empty
            Call ClearCollection(_folderCache)
            Call ClearCollection(_criteriaCache)

        End Sub

        ''' <summary>
        ''' VB Collections are 1-based, so removing index 1 repeatedly empties the collection.
        ''' Because Col is ByRef, the caller's field is then set to Nothing.
        ''' </summary>
        Private Sub ClearCollection(ByRef Col As Collection)
            If Col Is Nothing Then
                Exit Sub
            End If
            Do While Col.Count > 0
                Col.Remove(1)
            Loop
            Col = Nothing
        End Sub

#End Region

        ''' <summary>
        ''' Acts only once _isExportChanged is set and the button has become checked. It refreshes
        ''' the summary, disables the day and week combos, and enables the day-of-month spinner.
        ''' </summary>
        Private Sub OnMonthlyCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptDay.CheckedChanged
            If _isExportChanged AndAlso sender.Checked Then
                Call UpdateScheduleSummary()
                '
                cboday.Enabled = False
                cboday.BackColor = SystemColors.Control
                cboWeek.Enabled = False
                cboWeek.BackColor = SystemColors.Control
                UDMonthDay.Enabled = True
                '
            End If
        End Sub

        ''' <summary>
        ''' One handler serves both report-type buttons. Switching raises CheckedChanged twice, so
        ''' the event for the button being unchecked is ignored, and the buttons are told apart by
        ''' TabIndex.
        ''' </summary>
        Private Sub OnReportTypeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optReportType1.CheckedChanged, optReportType0.CheckedChanged
            If CBool(sender.Checked) = False Then
                Exit Sub
            End If
            Dim Index As Short
            Index = CShort(sender.TabIndex)
            If Index = 82 Then
                '--- Check if the earlier radio button clicked is also the same
                '--- If not, clear the loaded reports
                If optReportType0.Tag <> optReportType0.Text Then
                    optReportType0.Tag = optReportType0.Text
                    _isStandardReport = (Index = 82)
                    tvwDomainReports.Nodes.Clear()
                    tvwServerReports.Nodes.Clear()
                    _isExportValid = False
                End If
            ElseIf Index = 84 Then
                '--- Check if the earlier radio button clicked is also the same
                '--- If not, clear the loaded reports
                If optReportType0.Tag <> optReportType1.Text Then
                    optReportType0.Tag = optReportType1.Text
                    ' Index is 84 in this branch, so _isStandardReport becomes False.
                    _isStandardReport = (Index = 82)
                    tvwDomainReports.Nodes.Clear()
                    tvwServerReports.Nodes.Clear()
                    _isExportValid = False
                End If
            End If
            '
            cmdNext.Enabled = True
            ' This is a provisional step count; step 2 replaces it with 5 or 6 once the checked
            ' reports are known.
            _totalSteps = CShort(IIf(Index = 82, 6, 7))
            '
        End Sub

        ''' <summary>
        ''' Builds the two roots whose keys, "Domains" and "Servers Reports", are looked up later by
        ''' ShowCurrentStep and LoadServerReportNodes, then expands everything and selects the first
        ''' root.
        ''' </summary>
        Private Sub LoadReportCategories()
            tvwReports.Nodes.Clear()
            Dim nodX As TreeNode = Nothing
            nodX = tvwReports.Nodes.Add("Domains", "Domain Reports")
            Call DatabaseHelper.LoadCategoriesEx(tvwReports, nodX, True)
            nodX = tvwReports.Nodes.Add("Servers Reports", "Server Reports")
            Call DatabaseHelper.LoadCategoriesEx(tvwReports, nodX, False)
            tvwReports.ExpandAll()
            tvwReports.Nodes.Item(0).EnsureVisible()
            tvwReports.SelectedNode = tvwReports.Nodes.Item(0)
        End Sub

    End Class
End Namespace
