' Runs a multi-step wizard in which reports are chosen for domains and servers, export and
' schedule options are set, and the result is saved as a scheduled task. NavigateWizard handles
' Next and Finish. On each step it hides every frame, shows the one for _currentStep2, and loads
' trees and grids only when flags such as _isDomainSelected, _isExportEnabled and _isPrintEnabled
' call for it. Once the step equals _totalSteps the button becomes Finish, and the next call saves
' the task and closes the form. The tree helpers copy checked nodes from tvwReports, found through
' the "Domains" and "Servers Reports" roots that LoadReportTree builds, into the per-perspective
' trees. SaveTaskInDB inserts the task row through late-bound ADO on the MDB or SQL back end, and
' the FormClosed handler releases the form's session data.
Imports NTFSAuditorCommon

Namespace ReportScheduling
    Partial Friend Class PowerExportForm
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' Handles each press of Next or Finish. Redraw of the form is frozen with LockWindowUpdate
        ''' while frames are swapped, and the lock is released on both the Finish path and the step
        ''' path. On Finish it creates the task, saves its rows and closes the form. Otherwise it
        ''' shows the frame for _currentStep2, and what steps 3 to 5 show depends on whether both
        ''' domain and server reports were chosen.
        ''' </summary>
        Private Sub NavigateWizard()
            '**********************************************
            'Purpose            :   Next(>>) button is clicked
            '**********************************************

            Dim bnlsuccess As Boolean
            Dim i As Short
            Dim tmpTreeView As TreeView
            Dim lngExitCode As Long
            Dim strBackEndDatabase As String

            ' The button text is the only signal that the last step has been reached; it is set
            ' near the end of this method when _currentStep2 equals _totalSteps.
            If cmdNext.Text = "&Finish" Then
                Cursor.Current = Cursors.WaitCursor
            End If
            ' Cleared on every pass and set again only when the schedule settings frame is shown,
            ' so it is True only while that frame is the current step.
            _isInitialized = False


            ' LockWindowUpdate stops drawing in this window until it is called again with 0, which
            ' avoids flicker while the frames below are hidden and one is shown.
            lngExitCode = LockWindowUpdate(Me.Handle.ToInt32)

            Call UpdateActionLabel()
            Call UpdateDescriptionLabel()

            ' Every wizard frame is hidden first so that only the frame chosen below is visible
            ' afterwards.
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

                ' The task is marked dirty before saving; TaskError later records whether creating
                ' the scheduled task succeeded.
                gTaskSettings.IsDirty = True

                gTaskSettings.TaskName = Trim(TxtTaskName.Text)
                _advancedTaskInfo.m_strTaskName = Trim(TxtTaskName.Text)
                ' The task type follows the report type radio buttons: standard reports give
                ' TaskTypeStandard, otherwise TaskTypeBuiltin.
                gTaskSettings.TaskType = IIf(_isStandardReport, NTFSAuditorCommon.mGlob.TaskTypeEnum.TaskTypeStandard, NTFSAuditorCommon.mGlob.TaskTypeEnum.TaskTypeBuiltin)
                _advancedTaskInfo.m_strTaskParameters = Trim(TxtTaskName.Text)

                My.Forms.MainForm.MessageLabel.Text = "Saving task details..."
                ' The result of CreateScheduledTask only decides TaskError and whether the success
                ' message and the XML settings follow; the database rows below are written either
                ' way.
                bnlsuccess = CreateScheduledTask(gTaskSettings.Mode)

                gTaskSettings.TaskError = Not bnlsuccess

                ''****************Saving Report Details***************
                If gTaskSettings.Mode = "Create" Then
                    ' Only a new task gets a row inserted into tblScheduleMain here; an edited
                    ' task gets no new row.
                    SaveTaskInDB(Trim(TxtTaskName.Text), _isStandardReport)
                End If

                ' Schedule rows are cleared before the reports are written again: by task name
                ' when editing, and with an empty name when creating.
                If gTaskSettings.Mode <> "Create" Then
                    DeleteScheduleRows(cboReports, _isStandardReport, Trim(TxtTaskName.Text), gTaskSettings.HasCustomData)
                Else
                    DeleteScheduleRows(cboReports, _isStandardReport, "", gTaskSettings.HasCustomData)
                End If

                ''****************** Save Domain Reports
                If _domainReportsSelected Then
                    ' Domain and server report trees are saved separately, and each is written
                    ' only if that perspective was chosen at step 2.
                    ReplaceAllReportsInTask(tvwDomainReports, _isStandardReport, False)
                End If

                ''****************** Save Server Reports
                If _hasCriteriaStep Then
                    ReplaceAllReportsInTask(tvwServerReports, _isStandardReport, False)
                End If

                ''************ This is a hack if the user had lauched and created a '***********
                ''************ Task from a domain or server perspective then go this route *****
                ''************ Both manual and scheduled creations have to follow the same path *****
                Dim blnHasServerAccess As Boolean

                blnHasServerAccess = IIf(gTaskSettings.TaskType = NTFSAuditorCommon.mGlob.TaskTypeEnum.TaskTypeStandard, True, False)
                ' Both list-selection flags are reset before MoveDataForTaskEx is called with
                ' "Source" and the task settings.
                gTaskSettings.HasReportRequiringSharesListSelection = False
                gTaskSettings.HasReportRequiringUsersListSelection = False
                MoveDataForTaskEx("Source", gTaskSettings)

                My.Forms.MainForm.MessageLabel.Text = ""
                If bnlsuccess = True Then

                    ' The back-end label stays empty when the database option is neither MDB nor
                    ' SQL; it is passed with the task name to CheckandCreateTaskSettings for
                    ' Schedules.XML.
                    strBackEndDatabase = String.Empty
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        strBackEndDatabase = "MDB"
                    ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        strBackEndDatabase = "SQL"
                    End If

                    If gTaskSettings.Mode = "Create" Then
                        MsgBox("Task created successfully.", MsgBoxStyle.Information, "NTFS Security Auditor")
                    Else
                        MsgBox(Quotes(Trim(TxtTaskName.Text)) & " has been updated.", MsgBoxStyle.Information, "NTFS Security Auditor")
                    End If
                    CheckandCreateTaskSettings(CurrentPath("Schedules.XML", True), Trim(TxtTaskName.Text), strBackEndDatabase)
                End If

                Dim lngRetVal As Integer
                ' The redraw lock taken at the start is released before the form closes;
                ' _closeConfirmed is set True here and was reset to False when Finish became
                ' available.
                lngRetVal = LockWindowUpdate(0)
                _closeConfirmed = True

                Me.Close()
                '*******************************************************
            Else
                ' The step layout depends on the choices made at step 2. With both domain and
                ' server reports there are 6 steps: 1 report tree, 2 domain reports, 3 server
                ' reports, 4 export, 5 schedule, 6 summary. With only one kind there are 5 steps,
                ' and export, schedule and summary move to steps 3, 4 and 5.
                Select Case _currentStep2

                    Case 1
                        ' The report tree is loaded once per report type; OnReportTypeChanged
                        ' resets _isDomainSelected when the type changes, so the tree is rebuilt.
                        If _isDomainSelected = False Then
                            LoadReportTree()
                            LoadScheduledReports("unchecked")
                            LoadReportsListWithCriteriaEx()
                            _isDomainSelected = True
                        End If

                        ' Back is disabled because this is the first step.
                        cmdBack.Enabled = False
                        fraReports.Visible = True
                        fraReports.BringToFront()

                    Case 2
                        ' _isExportEnabled gates the rebuild from the checked report tree and is
                        ' cleared at the end of this case, so returning to step 2 reuses the
                        ' earlier lists unless the flag is set again.
                        If _isExportEnabled Then
                            LoadReportList()

                            _domainReportsSelected = IsNodeOrChildChecked(tvwReports.Nodes("Domains").FirstNode, 3)
                            Me._hasCriteriaStep = IsNodeOrChildChecked(tvwReports.Nodes("Servers Reports"), 3)
                            ' Replaces the provisional count set by OnReportTypeChanged: 6 when
                            ' both domain and server reports are checked, otherwise 5.
                            _totalSteps = IIf(_domainReportsSelected And Me._hasCriteriaStep, 6S, 5)
                            Me.lblInfo.Text = "Step " & _currentStep2 & " of " & _totalSteps

                            UpdateActionLabel()
                            UpdateDescriptionLabel()

                            If _domainReportsSelected Then
                                LoadDomainReports(True)
                            End If
                            If _hasCriteriaStep Then
                                LoadServerReportNodes(True)
                            End If
                        End If

                        ' Domain reports take precedence at this step; the server list is shown
                        ' here only when no domain report was chosen, and otherwise it appears at
                        ' step 3.
                        If _domainReportsSelected Then
                            fraDomainReport.Visible = True
                            tvwDomainReports.Focus()
                            tmpTreeView = tvwDomainReports
                            i = 0
                        Else
                            fraServerReport.Visible = True
                            tvwServerReports.Focus()
                            tmpTreeView = tvwServerReports
                            i = 1
                        End If
                        ' When CheckTaskNameAvailable returns False the grid is filled for the
                        ' selected report node, so a node must be selected in the chosen tree;
                        ' LoadServerReportNodes selects the first server report whenever any were
                        ' added.
                        If CheckTaskNameAvailable(tmpTreeView, _isStandardReport) = False Then

                            ''****** If already the domain is added to the control just update it with the new values
                            If _domainReportsSelected Then
                                Call LoadDomainsIntoGrid(grdDomains, tmpTreeView.SelectedNode.Name, _isStandardReport)
                            Else
                                Call LoadComputerRows(grdServers, tmpTreeView.SelectedNode.Name, _isStandardReport)
                            End If
                        End If

                        If _isExportEnabled Then
                            _isExportEnabled = False
                        End If
                    Case 3
                        ''********** If domain is there then show server
                        ''********** else select export settings directly
                        If _domainReportsSelected And Me._hasCriteriaStep Then
                            ' With both kinds chosen, step 3 shows the server reports;
                            ' _isPrintEnabled, set when a checked server report was copied, limits
                            ' the grid load to the first visit after the list was rebuilt.
                            fraServerReport.Visible = True
                            tvwServerReports.Focus()
                            tmpTreeView = tvwServerReports
                            i = 1
                            If _isPrintEnabled Then
                                If CheckTaskNameAvailable(tmpTreeView, _isStandardReport) = False Then

                                    Call LoadComputerRows(grdServers, tmpTreeView.SelectedNode.Name, _isStandardReport)
                                End If

                                ' Cleared so that revisiting step 3 does not reload the server
                                ' grid.
                                _isPrintEnabled = False
                            End If
                        Else
                            ' In the single-perspective layout step 3 is export settings, loaded
                            ' from _deliveryOptions; _exportStepActive is set to show this step
                            ' has been reached.
                            LoadFromSettings(_deliveryOptions)

                            fraExportSettings.Visible = True
                            ChkExport.Focus()
                            _exportStepActive = True

                        End If
                    Case 4
                        ''*********** If server is there then send to export settings
                        ''*********** else  schedule settings
                        If _domainReportsSelected And Me._hasCriteriaStep Then
                            LoadFromSettings(_deliveryOptions)

                            fraExportSettings.Visible = True

                            ChkExport.Focus()
                            _exportStepActive = True
                        Else
                            ' A fresh ScheduledTaskSettings is built only when no existing
                            ' schedule is selected in cboScheduleTask. It starts from defaults in
                            ' Create mode or is read back by task name when editing, and the
                            ' schedule summary is then refreshed.
                            If cboScheduleTask.SelectedIndex = -1 Then
                                _advancedTaskInfo = New ScheduledTaskSettings
                                If gTaskSettings.Mode = "Create" Then
                                    InitializeTaskInfo(_advancedTaskInfo)
                                Else
                                    LoadTaskIntoForm(Trim(TxtTaskName.Text), _advancedTaskInfo)
                                End If
                                UpdateScheduleSummary()
                            End If

                            fraScheduleSettings.Visible = True
                            TxtTaskName.Focus()
                            _isInitialized = True

                        End If
                    Case 5
                        ''**************** If server report is there then look for schedule settings
                        ''**************** else summary
                        If _domainReportsSelected And Me._hasCriteriaStep Then
                            ' Same schedule setup as step 4 of the single-perspective layout,
                            ' reached one step later because the server reports occupy step 3.
                            If cboScheduleTask.SelectedIndex = -1 Then
                                _advancedTaskInfo = New ScheduledTaskSettings
                                If gTaskSettings.Mode = "Create" Then
                                    InitializeTaskInfo(_advancedTaskInfo)
                                Else
                                    LoadTaskIntoForm(Trim(TxtTaskName.Text), _advancedTaskInfo)
                                End If
                                UpdateScheduleSummary()
                            End If

                            fraScheduleSettings.Visible = True

                            TxtTaskName.Focus()
                            'enable the tabscontrol to accept it has focus
                            _isInitialized = True
                        Else
                            ' In the single-perspective layout step 5 is the last step: the
                            ' selections are applied and the summary frame is shown.
                            ApplyTaskSelections()

                            fraSummary.Visible = True
                            txtSchedule.Focus()

                        End If
                    Case 6
                        ' Final step of the six-step layout.
                        ApplyTaskSelections()

                        fraSummary.Visible = True
                        txtSchedule.Focus()

                End Select

                ' Reaching the last step turns Next into Finish, so the next call takes the save
                ' path at the top of this method.
                If _currentStep2 = _totalSteps Then
                    cmdNext.Text = "&Finish"
                    _closeConfirmed = False
                End If

                Cursor.Current = Cursors.Default
                ' Releases the redraw lock taken at the start of this step.
                lngExitCode = LockWindowUpdate(0)
            End If
        End Sub

        ''' <summary>
        ''' Inserts one row holding the task name and category into tblScheduleMain. The connection
        ''' depends on the back end: with MDB the table name gets no prefix, while with SQL it gets
        ''' the prefix from GetTableResName. Any runtime error is logged with the module and method
        ''' name, and control resumes at ExitProc.
        ''' </summary>
        Private Sub SaveTaskInDB(ByRef strTaskName As String, ByRef blnIsStandard As Boolean)


            ''*************************************************************************
            '' Purpose       :   Saves the task name and its category in the
            ''                   schedule table
            ''*************************************************************************

            On Error GoTo ErrorHandler
            Const ADODB_CONNECTION As String = "ADODB.Connection"
            Const ADODB_COMMAND As String = "ADODB.Command"
            ' 202 and 1 are the ADO values adVarWChar and adParamInput; they are spelled out
            ' because the ADO objects are created late-bound through CreateObject.
            Const AD_VAR_WCHAR As Integer = 202
            Const AD_PARAM_INPUT As Integer = 1
            Dim ado As Object
            Dim cmd As Object
            Dim ret As Boolean
            ado = Nothing
            ret = False
            Dim strTableResName As String
            strTableResName = String.Empty

            Dim strCategory As String


            ' If the back end is neither MDB nor SQL, ret stays False and no insert is made.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ado = CreateObject(ADODB_CONNECTION)
                ret = OpenConnection(ado, GObj_DataHandler.DbName("Schedule"))
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ret = OpenDBConnectionEx(ado, GObj_DataHandler.SingleSQLDbName("Schedule"))
                strTableResName = GObj_DataHandler.GetTableResName("Schedule")
            End If

            strCategory = IIf(blnIsStandard, "Standard", "Built-in")

            If ret = True Then

                'Execute Query
                cmd = CreateObject(ADODB_COMMAND)
                cmd.ActiveConnection = ado
                ' The insert has no column list, so it relies on tblScheduleMain having exactly
                ' two columns in the order task name, category. The values are bound as
                ' parameters, not concatenated into the SQL.
                cmd.CommandText = "Insert Into [" & strTableResName & "tblScheduleMain] Values (?, ?)"
                ' Math.Max keeps the declared size at least 1, so an empty name can still be
                ' bound; both category values, "Standard" and "Built-in", give a size of 8.
                cmd.Parameters.Append(cmd.CreateParameter("TaskName", AD_VAR_WCHAR, AD_PARAM_INPUT, Math.Max(1, Len(strTaskName)), strTaskName))
                cmd.Parameters.Append(cmd.CreateParameter("Category", AD_VAR_WCHAR, AD_PARAM_INPUT, Math.Max(1, Len(strCategory)), strCategory))
                cmd.Execute(, , adExecuteNoRecords)
                cmd = Nothing
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(ado)
                Else
                    CloseDBConnectionEx(ado)
                End If
            End If


' Reached both after a normal run and from ErrorHandler, so the connection is closed on the error
' path as well.
ExitProc:

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(ado)
            Else
                CloseDBConnectionEx(ado)
            End If


            Exit Sub
ErrorHandler:
            WriteToLog(Err.Number, Err.Description, "frmPowerExport", "SaveTaskInDB")
            Resume ExitProc
        End Sub

        ''' <summary>
        ''' Rebuilds tvwTarget with a "Domains" root and a "Servers Reports" root, each holding
        ''' copies (same Name and Text) of the top-level nodes of tvwDomainReports or
        ''' tvwServerReports. A root is added only for a perspective chosen at step 2. When the
        ''' first root has children, its first child is selected and OnReportNodeClick is raised for
        ''' tvwCriteriaSettings with that tree's selected node.
        ''' </summary>
        Private Sub PopulateTreeNodes(ByRef tvwTarget As Object)
            '*******************************************************************************
            '**Purpose       :   This subroutine is used to loaded the TreeView with 
            ''                   Reports list
            '*******************************************************************************
            Dim report As TreeNode
            Dim i As Short

            tvwTarget.Nodes.Clear()

            If _domainReportsSelected Then
                report = tvwTarget.Nodes.Add("Domains", "Domain Reports", "computers", "computers")

                For i = 0 To tvwDomainReports.Nodes.Count - 1

                    report.Nodes.Add(tvwDomainReports.Nodes(i).Name, tvwDomainReports.Nodes(i).Text, "report", "report")

                Next
                report.Expand()
            End If

            If Me._hasCriteriaStep Then
                report = tvwTarget.Nodes.Add("Servers Reports", "Server Reports", "computer", "computer")
                For i = 0 To tvwServerReports.Nodes.Count - 1

                    report.Nodes.Add(tvwServerReports.Nodes(i).Name, tvwServerReports.Nodes(i).Text, "report", "report")

                Next
                report.Expand()
            End If

            EnableTreeviewTooltips(tvwTarget)

            If tvwTarget.Nodes.Count > 0 Then
                ''*********** Check if the first node has got any child if so select the first child as the selected node
                ''*********** else select the first node

                If tvwTarget.Nodes(0).Nodes.Count > 0 Then
                    tvwTarget.SelectedNode = tvwTarget.Nodes(0).FirstNode
                    OnReportNodeClick(tvwCriteriaSettings, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwCriteriaSettings.SelectedNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
                End If

            End If

        End Sub

        ''' <summary>
        ''' Gives every column the same width, computed from the grid width and column count. For
        ''' example, Width 3000 with 3 columns gives 3000/3 - 1 = 999, minus 15*3 - 1 = 44, so each
        ''' column is 955.
        ''' </summary>
        Private Sub ResizeGridColumns(ByRef grid As Object)
            Dim iCount As Short
            For iCount = 0 To grid.Cols - 1

                grid.set_ColWidth(iCount, (grid.Width / grid.Cols - 1) - ((15 * grid.Cols) - 1))

            Next
        End Sub

        ''' <summary>
        ''' Walks node and its following siblings, not their children, and adds each checked one to
        ''' tvwTarget keyed by node.Name. The display text comes from Name when blnUseName is True
        ''' and from Text otherwise, and is passed through GetDisplayTabNameFromInternalTabName.
        ''' Passing Nothing adds nothing.
        ''' </summary>
        Private Sub AddCheckedNodesToTree(ByRef tvwTarget As Object, ByRef node As TreeNode, ByRef blnUseName As Boolean)
            '*******************************************************************************
            '**Purpose       :   This subroutine is used to loaded the TreeView with 
            ''                   report list which checked on report tree view
            '*******************************************************************************
            Dim tempNode As TreeNode
            Dim report As String
            Dim strName As String
            Dim tmpControl As Object

            Do While Not node Is Nothing
                tmpControl = tvwTarget

                If blnUseName Then
                    strName = node.Name
                    report = node.Name

                Else
                    strName = node.Text
                    report = node.Name
                End If

                If node.Checked Then
                    tempNode = Nothing
                    strName = GetDisplayTabNameFromInternalTabName(strName)
                    tempNode = tmpControl.Nodes.add(report, strName, "report", "report")
                End If
                node = node.NextNode
                tmpControl = Nothing
            Loop

        End Sub

        ''' <summary>
        ''' Clears the three permission title boxes and both mode flags. If a report is selected in
        ''' tvwReports, it then derives the mode from the report number and copies the node text
        ''' into all three boxes. The selected node's Name must be "Report" followed by a number
        ''' that fits a Short, otherwise CShort raises an error.
        ''' </summary>
        Private Sub UpdatePermissionTitles()
            Dim intReportNo As Short
            txtPermissionsReportTitle0.Text = ""
            txtPermissionsReportTitle1.Text = ""
            txtPermissionsReportTitle2.Text = ""

            IsUserGroupMode = False
            IsSharedFolderMode = False

            Dim node As TreeNode
            Dim strName As String
            '------------ Report Number
            Dim strReportName As String
            node = tvwReports.SelectedNode
            If Not node Is Nothing Then

                strName = node.Text

                strReportName = node.Name

                ' Example: Name "Report210" becomes "210" and then the Short 210.
                intReportNo = CShort(Replace(strReportName, "Report", ""))

                IsUserGroupMode = False
                IsSharedFolderMode = False

                If ((intReportNo > 220) And intReportNo) Then
                    IsUserGroupMode = True
                ElseIf intReportNo > 200 And intReportNo < 220 Then
                    IsSharedFolderMode = True
                End If

                txtPermissionsReportTitle0.Text = node.Text
                txtPermissionsReportTitle1.Text = node.Text
                txtPermissionsReportTitle2.Text = node.Text
            End If

        End Sub

        ''' <summary>
        ''' Refills tvwServerReports from the checked reports in tvwReports. With blnUseName it
        ''' starts at the first category under the "Servers Reports" root. Otherwise it starts at
        ''' the first root, unless ReportNameFilter is "Domains", in which case nothing is added.
        ''' Each node in the sibling chain passes its first child to AddCheckedReportNodes, which
        ''' appends to the cleared tree.
        ''' </summary>
        Private Sub LoadServerReportNodes(ByRef blnUseName As Boolean)
            '*******************************************************************************
            '**Purpose       :   This subroutine is used to loaded the TreeView with 
            ''                   report list which checked on report tree view
            '*******************************************************************************
            Dim node As TreeNode

            node = Nothing
            tvwServerReports.Nodes.Clear()
            If blnUseName Then
                node = tvwReports.Nodes("Servers Reports").FirstNode
            Else
                If ReportNameFilter <> "Domains" Then
                    node = tvwReports.Nodes(0)
                End If
            End If

            Do While Not node Is Nothing
                AddCheckedReportNodes(tvwServerReports, node.FirstNode, blnUseName)
                node = node.NextNode
            Loop
        End Sub

        ''' <summary>
        ''' Same sibling walk as AddCheckedNodesToTree, but each checked node that is added also
        ''' sets _isPrintEnabled, which step 3 of NavigateWizard consumes. After the walk the first
        ''' node of tvwTarget is selected and tvwServerReports_NodeMouseClick is raised. Because
        ''' LoadServerReportNodes calls this once per category, that selection and click run after
        ''' every category.
        ''' </summary>
        Private Sub AddCheckedReportNodes(ByRef tvwTarget As Object, ByRef node As TreeNode, ByRef blnUseName As Boolean)
            '*******************************************************************************
            '**Purpose       :   This subroutine is used to loaded the TreeView with 
            ''                   report list which checked on report tree view
            '*******************************************************************************
            Dim tempNode As TreeNode
            Dim report As String
            Dim strName As String
            Dim tmpControl As Object

            Do While Not node Is Nothing
                tmpControl = tvwTarget
                If blnUseName Then
                    strName = node.Name
                    report = node.Name
                Else
                    strName = node.Text
                    report = node.Name
                End If
                If node.Checked Then
                    strName = GetDisplayTabNameFromInternalTabName(strName)
                    tempNode = tmpControl.Nodes.Add(report, strName, "report", "report")

                    _isPrintEnabled = True

                End If
                node = node.NextNode

                tmpControl = Nothing
            Loop

            EnableTreeviewTooltips(tvwTarget)

            If tvwTarget.Nodes.Count > 0 Then
                tvwTarget.SelectedNode = tvwTarget.Nodes(0)
                tvwServerReports_NodeMouseClick(tvwServerReports, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwServerReports.SelectedNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
            End If

        End Sub

        ''' <summary>
        ''' Runs on FormClosed and drops the settings objects, the mail strings and both
        ''' collections; On Error Resume Next lets the remaining steps run if one of them fails.
        ''' </summary>
        Private Sub ResetSessionData(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
            '********************************************************************************
            'Purpose            :   Releases the session data when the form is closed
            '********************************************************************************

            On Error Resume Next

            _advancedTaskInfo = Nothing
            _accountCache = Nothing
            _deliveryOptions = Nothing
            _additionalMailSettings = Nothing
            strfromaddress = String.Empty
            strmailbody = String.Empty
            strmailserver = String.Empty
            strmailsubject = String.Empty
            ClearCollection(_sharedFolders)
            ClearCollection(_criteriaDescriptions)
        End Sub

        ''' <summary>
        ''' Removes the item at index 1, the first item in a 1-based VB Collection, until none
        ''' remain, then sets the caller's variable to Nothing through ByRef. A collection that is
        ''' already Nothing is left as is.
        ''' </summary>
        Private Sub ClearCollection(ByRef colItems As Collection)
            If Not colItems Is Nothing Then
                Do While colItems.Count > 0
                    colItems.Remove(1)
                Loop
                colItems = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Acts only while _isFormLoading is True and this option has just become checked. It
        ''' refreshes the schedule summary, disables and greys the day and week combos, and enables
        ''' the month-day control.
        ''' </summary>
        Private Sub OnScheduleDayChecked(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OptDay.CheckedChanged
            If _isFormLoading Then
                If eventSender.Checked Then

                    UpdateScheduleSummary()
                    cboday.Enabled = False
                    cboday.BackColor = System.Drawing.SystemColors.Control
                    cboWeek.Enabled = False
                    cboWeek.BackColor = System.Drawing.SystemColors.Control

                    UDMonthDay.Enabled = True
                End If
            End If
        End Sub

        ''' <summary>
        ''' Shared by both report-type radio buttons. The button being unchecked also raises
        ''' CheckedChanged and is ignored by the Checked test, and the two buttons are told apart by
        ''' TabIndex, 82 or 84.
        ''' </summary>
        Private Sub OnReportTypeChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optReportType1.CheckedChanged, optReportType0.CheckedChanged
            If eventSender.Checked Then
                Dim Index As Short = eventSender.TabIndex

                If Index = 82 Then
                    ' optReportType0.Tag holds the text of the last chosen type for both buttons.
                    ' The trees are therefore cleared only when the type really changes, and
                    ' re-checking the same type keeps the loaded trees.
                    If optReportType0.Tag <> optReportType0.Text Then

                        optReportType0.Tag = optReportType0.Text
                        _isStandardReport = (Index = 82)

                        ''****************** Set the global variables holding the domain size report and server size report status
                        tvwDomainReports.Nodes.Clear()
                        tvwServerReports.Nodes.Clear()

                        ' Resetting this makes step 1 of NavigateWizard reload the report tree for
                        ' the new type.
                        _isDomainSelected = False

                    End If
                ElseIf Index = 84 Then

                    If optReportType0.Tag <> optReportType1.Text Then

                        optReportType0.Tag = optReportType1.Text
                        ' Same expression as in the 82 branch, so here it sets _isStandardReport
                        ' to False.
                        _isStandardReport = (Index = 82)

                        ''****************** Set the global variables holding the domain size report and server size report status
                        tvwDomainReports.Nodes.Clear()
                        tvwServerReports.Nodes.Clear()
                        _isDomainSelected = False
                    End If
                End If

                cmdNext.Enabled = True
                ' Provisional count: 6 for TabIndex 82 and 7 for 84. Step 2 of NavigateWizard
                ' replaces it with 6 or 5 when it rebuilds the report lists.
                _totalSteps = IIf(Index = 82, _
                6S, _
                7S)
            End If
        End Sub

        ''' <summary>
        ''' Rebuilds tvwReports with two roots keyed "Domains" and "Servers Reports"; those keys are
        ''' what NavigateWizard and LoadServerReportNodes look up. LoadCategoriesEx is called with
        ''' True for the domain root and False for the server root. The whole tree is then expanded
        ''' and the first root selected.
        ''' </summary>
        Private Sub LoadReportTree()
            '*******************************************************************************
            '**Purpose       :   This subroutine is used to loaded the TreeView with 
            ''                   Reports list
            '*******************************************************************************
            Dim MainNode As TreeNode
            tvwReports.Nodes.Clear()

            MainNode = tvwReports.Nodes.Add("Domains", "Domain Reports")
            LoadCategoriesEx(tvwReports, MainNode, True)

            MainNode = tvwReports.Nodes.Add("Servers Reports", "Server Reports")
            LoadCategoriesEx(tvwReports, MainNode, False)
            tvwReports.ExpandAll()
            tvwReports.Nodes(0).EnsureVisible()
            tvwReports.SelectedNode = tvwReports.Nodes(0)

        End Sub
    End Class
End Namespace
