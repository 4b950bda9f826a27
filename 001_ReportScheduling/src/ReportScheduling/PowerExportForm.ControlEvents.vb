' Event handlers for the Power Export wizard form. They fill the report tree for the chosen
' category, turn export, print and schedule controls on or off, and record the chosen export
' format in _exportFormat, which SaveToSettings copies into a ReportExportSettings record.
' LoadFromSettings does the reverse, and the check-state and option-button changes it makes fire
' the same handlers. Criteria edits go through a dialog and are written to the MDB or SQL backend.
' The close handler uses _currentStep2 and _totalSteps to decide whether to ask before closing.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Imports VB = Microsoft.VisualBasic
Imports Microsoft.Win32
Imports Pelvera.Office.Application
Imports Pelvera.ReportViewer.Manager
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports Microsoft.Office.Interop
Namespace ReportScheduling
Partial Friend Class PowerExportForm
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Denominator of the "Step x of y" label and upper bound of the step range in which closing
    ''' asks for confirmation; it is not assigned here.
    ''' </summary>
    Dim _totalSteps As Short

    ''' <summary>
    ''' Category 1 and 2 rebuild the report tree and step labels, and any other value replaces the
    ''' tree with a single placeholder node and disables Next. In every case Back is disabled before
    ''' ShowNextStep runs.
    ''' </summary>
    Private Sub OnReportCategoryChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboReportCategory.SelectedIndexChanged

        lblAction.Text = ""
        lblDescription.Text = ""
        lblInfo.Text = ""
        Dim Category As Short
        ' The category comes from the item data stored with the combo entry, not from its text or
        ' position.
        Category = CShort(VB6.GetItemData(cboReportCategory, cboReportCategory.SelectedIndex))
        Select Case Category
            Case 1
                lblInfo.Text = "Step " & _currentStep2 & " of " & _totalSteps
                UpdateActionLabel()
                UpdateDescriptionLabel()
                PopulateReportTree(Category, True, "unchecked")

                If Not DatabaseHelper.ISEmpty(SelectedBuiltinReportName) Then
                    Dim NodeItem As TreeNode

                    ' Expects a node keyed by SelectedBuiltinReportName to exist somewhere in the
                    ' tree, because index 0 of an empty Find result would raise.
                    NodeItem = tvwReports.Nodes.Find(SelectedBuiltinReportName, True)(0)
                    tvwReports.SelectedNode = NodeItem
                End If
                ' Category 1 hides the selection highlight when the tree loses focus, while
                ' category 2 keeps it visible.
                tvwReports.HideSelection = True
            Case 2
                lblInfo.Text = "Step " & _currentStep2 & " of " & _totalSteps
                UpdateActionLabel2()
                UpdateDescriptionLabel2()
                PopulateReportTree(Category, False, "Report")
                tvwReports.HideSelection = False
            Case Else
                lblAction.Text = vbNullString
                lblDescription.Text = "Note: The reports have been categorized based on the steps that " & "the wizard follows for certain reports. " & "Reports for which the steps are similar have been grouped together."
                lblInfo.Text = ReportCategoryPrompt
                cmdNext.Enabled = False
                ' The paired calls bracket the clear and add so the tree is not repainted in
                ' between, and passing 0 ends the lock.
                DatabaseHelper.LockWindowUpdate(tvwReports.Handle.ToInt32)
                tvwReports.Nodes.Clear()
                tvwReports.Nodes.Add("No report category selected")
                DatabaseHelper.LockWindowUpdate(0)
        End Select
        cmdBack.Enabled = False
        ShowNextStep()

    End Sub


    ''' <summary>
    ''' Every export-related control follows the check box, so unchecking it greys out the path,
    ''' Browse and all six format buttons together.
    ''' </summary>
    Private Sub OnExportCheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ChkExport.CheckStateChanged
        If ToolTip1.Active Then
            ToolTip1.Hide(txttoaddress)
        End If

        Dim bChecked As Boolean = ChkExport.CheckState = CheckState.Checked
        lblExportPath.Enabled = bChecked
        lblExportType.Enabled = bChecked
        CmdBrowse.Enabled = bChecked
        txtExportPath.Enabled = bChecked
        ' IIf returns an Object, and Option Strict Off lets it pass to FromOle, giving the path
        ' box the window colour when enabled and the control colour when disabled.
        txtExportPath.BackColor = System.Drawing.ColorTranslator.FromOle(VB.IIf(bChecked, System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Window), System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Control)))
        OptExportType0.Enabled = bChecked
        OptExportType1.Enabled = bChecked
        OptExportType2.Enabled = bChecked
        OptExportType3.Enabled = bChecked
        OptExportType4.Enabled = bChecked
        OptExportType5.Enabled = bChecked
    End Sub

    Private Sub OnPrintCheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ChkPrint.CheckStateChanged

        ' A set _isScheduleStep swallows exactly one change. The flag is cleared and the printer
        ' controls are left in their current state.
        If _isScheduleStep = True Then
            _isScheduleStep = False
            Exit Sub
        End If
        If ToolTip1.Active Then
            ToolTip1.Hide(txttoaddress)
        End If


        Dim bChecked As Boolean = ChkPrint.CheckState = CheckState.Checked
        lblPrinter.Enabled = bChecked
        cboPrinters.Enabled = bChecked
        cboPrinters.BackColor = System.Drawing.ColorTranslator.FromOle(VB.IIf(bChecked, System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Window), System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Control)))


    End Sub


    ''' <summary>
    ''' Checks or unchecks every folder in lvwFolders to match the header check box.
    ''' </summary>
    Private Sub OnSelectAllFoldersChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkSelectAllFolders.CheckStateChanged
        DatabaseHelper.ModifyListItemCheckState(lvwFolders, chkSelectAllFolders.CheckState = CheckState.Checked)
    End Sub


    Private Sub OnBrowseClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdBrowse.Click
        ' Any error from the dialog call is skipped, leaving fp empty, so the path box keeps its
        ' old text.
        On Error Resume Next

        Dim fp As String
        fp = NTFSAuditorCommon.mGlob.ActivateDlg(Me.Handle.ToInt32)
        If fp <> "" Then
            txtExportPath.Text = fp
        End If


    End Sub

    ''' <summary>
    ''' Checks every folder no matter what chkSelectAllFolders shows.
    ''' </summary>
    Private Sub SelectAllFolders()

        DatabaseHelper.ModifyListItemCheckState(lvwFolders, True)

    End Sub
    ''' <summary>
    ''' Loads accounts for either the server selected in tvwReports or the computers of a saved scan
    ''' profile. At least one account type must be ticked first.
    ''' </summary>
    Private Sub OnAddAccountsClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdShowAccounts.Click

        Dim Profiles As New List(Of String)
        If chkUser.CheckState = CheckState.Unchecked And chkGlobalGroup.CheckState = CheckState.Unchecked And chkLocalGroup.CheckState = CheckState.Unchecked Then
            MsgBox("Select an account type", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
            Exit Sub
        End If

        Dim GroupAccounts As List(Of String)
        If optSelectServer.Checked Then
            ' Get the group accounts
            LoadHostNamesForEnumeration(Me.tvwReports.SelectedNode.Name, "Reports-Enumeration-UserGroups")


            ' Backend MDB uses DbName for the enumerator database, every other backend
            ' uses SingleSQLDbName. The same choice is repeated below.
            LoadAccountTypeFilter(Me.lvwAccountsList, Me.tvwReports.SelectedNode.Name, CStr(IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator"))))


        ElseIf Me.optSelectScanProfile.Checked Then

            ' The "--Select a Profile--" placeholder entry loads nothing.
            If Me.cboSavedProfiles.SelectedItem.ToString <> "--Select a Profile--" Then

                DatabaseHelper.GetComputerListView(Me.cboSavedProfiles.SelectedItem.ToString, Profiles)

                GroupAccounts = New List(Of String)
                Me.HostSelectionChangedForObjectEnum(Profiles, "Reports-Enumeration-UserGroups", CStr(IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator"))), GroupAccounts, StartupHelpers.GObj_DataHandler.GetTableResName("Enumerator"))
                ' An empty result keeps the accounts already in lvwSelectedAccounts instead of
                ' clearing them.
                If GroupAccounts.Count > 0 Then
                    Me.lvwSelectedAccounts.Items.Clear()
                    Me.InitializeHostList(GroupAccounts)
                End If

                Me.BuildAccountTypeFilter(Me.lvwAccountsList, Profiles, CStr(IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator"))))

            End If

        End If

        ' Preselects the first account so a following add or double-click has a target.
        If Me.lvwAccountsList.Items.Count > 0 Then
            Me.lvwAccountsList.Items(0).Selected = True
        End If

    End Sub

    ''' <summary>
    ''' Decides whether closing needs a Yes/No prompt. Steps 2 through _totalSteps always prompt.
    ''' Step 1 prompts unless the mode is "Create" and tvwDomainReports is empty. Any other step
    ''' closes without asking; for example, with _totalSteps = 5 and _currentStep2 = 7 no prompt
    ''' appears.
    ''' </summary>
    Private Sub OnFormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim FRet As Boolean
        Dim Cancel As Boolean = e.Cancel
        Dim nResult As MsgBoxResult
        Dim Prompt As String
        Dim UnloadMode As System.Windows.Forms.CloseReason = e.CloseReason
        ' Errors in the checks below are skipped and do not stop the close.
        On Error Resume Next
        FRet = False
        nResult = MsgBoxResult.Yes

        ' Once _closeConfirmed is set, the handler returns without touching e.Cancel, so the close
        ' goes ahead.
        If _closeConfirmed = True Then
            Exit Sub
        End If

        Prompt = "Are you sure you want to close the Power Export Wizard?"


        If _currentStep2 >= 2 And _currentStep2 <= _totalSteps Then
            FRet = True
        ElseIf _currentStep2 = 1 Then
            FRet = True
            If gTaskSettings.Mode = "Create" Then
                If tvwDomainReports.Nodes.Count = 0 Then FRet = False
            End If
        End If

        If FRet = True Then
            ' DefaultButton2 makes No the default answer, so pressing Enter keeps the wizard open.
            nResult = MsgBox(Prompt, MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "NTFS Security Auditor")
            If nResult = MsgBoxResult.Yes Then
                ' Answering Yes clears the task's dirty flag before the form closes.
                gTaskSettings.IsDirty = False

            Else
                Cancel = True
            End If
        End If

        ' Cancel started as the incoming e.Cancel, so a cancel set earlier in the chain is kept
        ' when no prompt is shown.
        e.Cancel = Cancel
    End Sub

    ''' <summary>
    ''' Clicking the label toggles the check box, and an Indeterminate state moves to Checked.
    ''' </summary>
    Private Sub OnHideIdenticalToggle(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lblHideIdenticalPerm.Click
        If chkHideIdenticalPermissions.CheckState = CheckState.Checked Then
            chkHideIdenticalPermissions.CheckState = CheckState.Unchecked
        Else
            chkHideIdenticalPermissions.CheckState = CheckState.Checked
        End If
    End Sub

    ''' <summary>
    ''' Each click reverses the order and sorts on the clicked column. When Sorting is None, neither
    ''' branch runs and nothing changes.
    ''' </summary>
    Private Sub lvwAccountsList_ColumnClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.ColumnClickEventArgs) Handles lvwAccountsList.ColumnClick

        Dim ColHead As System.Windows.Forms.ColumnHeader = lvwAccountsList.Columns(eventArgs.Column)

        If lvwAccountsList.Sorting = SortOrder.Ascending Then
            Me.lvwAccountsList.Sorting = SortOrder.Descending
            lvwAccountsList.ListViewItemSorter = New NTFSAUDITOR.ListViewItemComparer(eventArgs.Column, SortOrder.Descending)
        ElseIf lvwAccountsList.Sorting = SortOrder.Descending Then
            lvwAccountsList.Sorting = SortOrder.Ascending
            lvwAccountsList.ListViewItemSorter = New NTFSAUDITOR.ListViewItemComparer(eventArgs.Column, SortOrder.Ascending)
        End If

    End Sub

    ''' <summary>
    ''' A double-click reuses the handler of the add-account button, passing that button as the
    ''' sender.
    ''' </summary>
    Private Sub OnAddAccountRequested(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lvwAccountsList.DoubleClick
        OnReloadClicked(cmdAddAccntToList, New System.EventArgs())
    End Sub

    ''' <summary>
    ''' Same ascending/descending toggle as the accounts list, applied to the folder list.
    ''' </summary>
    Private Sub OnFoldersColumnClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.ColumnClickEventArgs) Handles lvwFolders.ColumnClick

        Dim ColHead As System.Windows.Forms.ColumnHeader = lvwFolders.Columns(eventArgs.Column)

        If lvwFolders.Sorting = SortOrder.Ascending Then
            Me.lvwFolders.Sorting = SortOrder.Descending
            lvwFolders.ListViewItemSorter = New NTFSAUDITOR.ListViewItemComparer(eventArgs.Column, SortOrder.Descending)
        ElseIf lvwFolders.Sorting = SortOrder.Descending Then
            lvwFolders.Sorting = SortOrder.Ascending
            lvwFolders.ListViewItemSorter = New NTFSAUDITOR.ListViewItemComparer(eventArgs.Column, SortOrder.Ascending)
        End If

    End Sub

    ''' <summary>
    ''' Same toggle again, for the list of selected accounts.
    ''' </summary>
    Private Sub OnSelectedAccountsColumnClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.ColumnClickEventArgs) Handles lvwSelectedAccounts.ColumnClick

        Dim ColHead As System.Windows.Forms.ColumnHeader = lvwSelectedAccounts.Columns(eventArgs.Column)

        If lvwSelectedAccounts.Sorting = SortOrder.Ascending Then
            Me.lvwSelectedAccounts.Sorting = SortOrder.Descending
            lvwSelectedAccounts.ListViewItemSorter = New NTFSAUDITOR.ListViewItemComparer(eventArgs.Column, SortOrder.Descending)
        ElseIf lvwSelectedAccounts.Sorting = SortOrder.Descending Then
            lvwSelectedAccounts.Sorting = SortOrder.Ascending
            lvwSelectedAccounts.ListViewItemSorter = New NTFSAUDITOR.ListViewItemComparer(eventArgs.Column, SortOrder.Ascending)
        End If

    End Sub

    ''' <summary>
    ''' Picks the format from the sender's TabIndex (20 to 25) through late binding. Only the button
    ''' that becomes checked acts, so the unchecked partner's event leaves _exportFormat alone, and
    ''' any other TabIndex changes nothing.
    ''' </summary>
    Private Sub UpdateExportFormat(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OptExportType1.CheckedChanged, OptExportType0.CheckedChanged, OptExportType2.CheckedChanged, OptExportType3.CheckedChanged, OptExportType5.CheckedChanged, OptExportType4.CheckedChanged

        If eventSender.Checked Then
            If eventSender.TabIndex = 20 Then
                _exportFormat = "HTML"
            ElseIf eventSender.TabIndex = 21 Then
                _exportFormat = "CSV"
            ElseIf eventSender.TabIndex = 22 Then
                _exportFormat = "PDF"
            ElseIf eventSender.TabIndex = 23 Then
                _exportFormat = "MDB"
            ElseIf eventSender.TabIndex = 24 Then
                _exportFormat = "XLS"
            ElseIf eventSender.TabIndex = 25 Then
                _exportFormat = "TIFF"
            End If
        End If
    End Sub


    ''' <summary>
    ''' Copies the form state into SCInfo, which is passed ByRef so the caller receives the filled
    ''' values.
    ''' </summary>
    Private Sub SaveToSettings(ByRef SCInfo As ReportExportSettings)


        SCInfo.ExportReport = ChkExport.CheckState = CheckState.Checked
        SCInfo.PrintReport = ChkPrint.CheckState = CheckState.Checked
        SCInfo.ExportPath = txtExportPath.Text.Trim
        ' Takes the last format recorded by UpdateExportFormat rather than reading the option
        ' buttons.
        SCInfo.ExportFormat = _exportFormat
        ' Reads the printer name at the current SelectedIndex of cboPrinters.
        SCInfo.PrinterName = VB6.GetItemString(cboPrinters, cboPrinters.SelectedIndex)
        SCInfo.EmailReport = chkemail.CheckState = CheckState.Checked
        SCInfo.SentAddress = txttoaddress.Text.Trim
        ' The sent address and the display name both receive the same trimmed text.
        SCInfo.DisplayName = txttoaddress.Text.Trim

        ' Requires an item selected in cbofileformat, because SelectedItem.ToString is called
        ' directly.
        SCInfo.EmailFormat = Me.cbofileformat.SelectedItem.ToString

        ' The SMTP server and sender address are passed to GetPreviousSettings rather than read
        ' from controls on this form, and the body and subject come from mGlob.
        DatabaseHelper.GetPreviousSettings(SCInfo.SMTPServer, SCInfo.FromAddress)
        SCInfo.MailBody = NTFSAuditorCommon.mGlob.strmailbody
        SCInfo.MailSubject = NTFSAuditorCommon.mGlob.strmailsubject
        If Me.chkcompress.Checked = True Then
            SCInfo.IsZip = True
        Else
            SCInfo.IsZip = False
        End If
    End Sub


    ''' <summary>
    ''' Restores the form from SCInfo. The mail fields, including those on _additionalMailSettings,
    ''' are only filled when e-mail is enabled.
    ''' </summary>
    Private Sub LoadFromSettings(ByRef SCInfo As ReportExportSettings)


        ' Changing these check states fires their CheckStateChanged handlers, so the dependent
        ' export and print controls are enabled or disabled too. The print handler can still be
        ' swallowed by _isScheduleStep.
        ChkExport.CheckState = IIf(SCInfo.ExportReport = True, CheckState.Checked, CheckState.Unchecked)
        ChkPrint.CheckState = IIf(SCInfo.PrintReport = True, CheckState.Checked, CheckState.Unchecked)
        chkemail.CheckState = IIf(SCInfo.EmailReport = True, CheckState.Checked, CheckState.Unchecked)
        If chkemail.CheckState = CheckState.Checked Then

            txttoaddress.Text = SCInfo.DisplayName
            cbofileformat.SelectedItem = SCInfo.EmailFormat
            chkcompress.CheckState = IIf(SCInfo.IsZip = True, CheckState.Checked, CheckState.Unchecked)

            _additionalMailSettings.txtMailServer.Text = SCInfo.SMTPServer
            _additionalMailSettings.txtFromAddress.Text = SCInfo.FromAddress
            _additionalMailSettings.txtSubject.Text = SCInfo.MailSubject
            ' Copies the to-address from the text box just set above, trimmed.
            _additionalMailSettings.txtToAddress.Text = txttoaddress.Text.Trim
            _additionalMailSettings.txtMailBody.Text = SCInfo.MailBody
        End If
        txtExportPath.Text = SCInfo.ExportPath

        ' Checking a button fires UpdateExportFormat, which sets _exportFormat from that button's
        ' TabIndex. A format not listed here leaves the buttons and _exportFormat unchanged.
        Select Case SCInfo.ExportFormat

            Case "HTML"
                OptExportType0.Checked = True
            Case "MDB"
                OptExportType1.Checked = True
            Case "CSV"
                OptExportType2.Checked = True
            Case "PDF"
                OptExportType3.Checked = True
            Case "XLS"
                OptExportType4.Checked = True
            Case "TIFF"
                OptExportType5.Checked = True
        End Select


    End Sub

    ''' <summary>
    ''' Indexes 0 to 3 show frames 0 to 3, index 6 shows frame 4, and indexes 4 and 5 show no frame.
    ''' The start time and Advanced button are enabled only for 0 to 3, and any other index leaves
    ''' their enabled state as it was.
    ''' </summary>
    Private Sub OnScheduleTaskChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboScheduleTask.SelectedIndexChanged

        FrmScheduleInfo0.Visible = IIf(cboScheduleTask.SelectedIndex = 0, True, False)
        Me.FrmScheduleInfo1.Visible = IIf(cboScheduleTask.SelectedIndex = 1, True, False)
        Me.FrmScheduleInfo2.Visible = IIf(cboScheduleTask.SelectedIndex = 2, True, False)
        FrmScheduleInfo3.Visible = IIf(cboScheduleTask.SelectedIndex = 3, True, False)
        FrmScheduleInfo4.Visible = IIf(cboScheduleTask.SelectedIndex = 6, True, False)

        Select Case cboScheduleTask.SelectedIndex
            Case 0, 1, 2, 3
                dtpStartTime.Enabled = True
                cmdAdvanced.Enabled = True
            Case 4, 5, 6
                dtpStartTime.Enabled = False
                cmdAdvanced.Enabled = False
        End Select


        UpdateScheduleSummary()

    End Sub

    ''' <summary>
    ''' Any of the seven day boxes refreshes the summary, but only while _isFormLoading is True.
    ''' </summary>
    Private Sub OnSettingsRefresh(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkday1.CheckStateChanged, chkday2.CheckStateChanged, chkday3.CheckStateChanged, chkday4.CheckStateChanged, chkday5.CheckStateChanged, chkday6.CheckStateChanged, chkday0.CheckStateChanged

        If _isFormLoading = True Then
            UpdateScheduleSummary()
        End If


    End Sub

    ''' <summary>
    ''' Hands _advancedTaskInfo to the dialog. Setting the default instance to Nothing afterward
    ''' disposes it, so the next use creates a fresh form.
    ''' </summary>
    Private Sub OnAdvancedClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAdvanced.Click
        My.Forms.frmAdvanced.m_AdvTaskInfo = _advancedTaskInfo
        My.Forms.frmAdvanced.ShowDialog()
        My.Forms.frmAdvanced = Nothing

        UpdateScheduleSummary()
    End Sub


    ''' <summary>
    ''' Edits the criteria of the report in _accountCache and, if the dialog marks it dirty, saves
    ''' them to the backend. It then refreshes the view by re-running the node click handler.
    ''' </summary>
    Private Sub OnCriteriaClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCriteriaSettings.Click

        Dim Dbs As Object = Nothing
        Dim table As String = ""
        Dim DBOpen As Boolean
        Dim Criteria1() As String
        Dim Criteria2() As String
        Dim NoOfSettingsCount As Short
        Dim Execute As Boolean
        Dim sReport1 As String
        Dim Report As Object = Nothing
        Dim CustomGroups() As String
        Dim CriteriaDescription As String = String.Empty


        ' A selected node that has child nodes is a grouping node, so there is nothing to edit.
        If Not Me.tvwCriteriaSettings.SelectedNode Is Nothing Then
            If Me.tvwCriteriaSettings.SelectedNode.GetNodeCount(False) > 0 Then
                Exit Sub
            End If
        End If



        ' The report number is the name minus "Report", converted to Short; for example,
        ' "Report150" gives 150. A name that does not leave a number would fail the conversion.
        NoOfSettingsCount = VB.Replace(_accountCache.ReportName, "Report", "")

        ' Reports numbered above 200 have no criteria settings.
        If (NoOfSettingsCount > 200) Then
            MsgBox("Criteria settings do not apply to this report", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
            Exit Sub
        End If

        My.Forms.CriteriaSettingsForm.gReportSettings = _accountCache
        My.Forms.CriteriaSettingsForm.ShowDialog()
        My.Forms.CriteriaSettingsForm = Nothing

        If _accountCache.IsDirty = True Then

            ' Backend MDB opens an ADODB connection and leaves the table name empty. Backend SQL
            ' opens the SQL connection and resolves its table name. Any other backend value leaves
            ' DBOpen False.
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Dbs = CreateObject("ADODB.Connection")
                DBOpen = NTFSAuditorCommon.mGlob.OpenConnection(Dbs, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))
            ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then


                DBOpen = DatabaseHelper.OpenDBConnectionEx(Dbs, StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
                table = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")

            End If
            ' If the connection fails, or the backend is neither MDB nor SQL, the method exits
            ' silently and the edited criteria are not saved.
            If DBOpen = True Then

            Else
                Exit Sub
            End If



            sReport1 = _accountCache.ReportName
            Report = New NTFSAuditorManager.Reports
            Report.GObj_DataHandler = StartupHelpers.GObj_DataHandler
            ' GStr_Tab is set before the Reports calls below run.
            StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-" & sReport1

            Execute = Report.IsCriteria2Required(sReport1)

            ' Criteria are stored as "|"-separated strings and split into arrays for the save.
            Criteria1 = VB.Split(_accountCache.Criteria1, "|")


            If Execute = False Then
                CriteriaDescription = Report.GetCriteriaDescription(sReport1, Criteria1, , False)

                SaveReportSettingsToDatabase(Dbs, sReport1, Criteria1, False, CriteriaDescription, table)
            Else

                Criteria2 = VB.Split(_accountCache.Criteria2, "|")
                CriteriaDescription = Report.GetCriteriaDescription(sReport1, Criteria1, Criteria2, False)

                NoOfSettingsCount = VB.Replace(sReport1, "Report", "")

                ' Reports numbered below 100 save both criteria sets. Numbers 101 to 299 also
                ' split CustomGroupsList on commas; with the earlier check, that means 101 to 200
                ' here. Report 100 saves nothing in this branch.
                If NoOfSettingsCount < 100 Then
                    SaveReportSettingsToDatabase(Dbs, sReport1, Criteria1, False, CriteriaDescription, table, Criteria2)

                ElseIf (NoOfSettingsCount > 100 And NoOfSettingsCount < 300) Then
                    CustomGroups = VB.Split(_accountCache.CustomGroupsList, ",")
                    SaveReportSettingsToDatabase(Dbs, sReport1, Criteria1, False, CriteriaDescription, table, Criteria2, CustomGroups)
                End If
            End If
            Criteria1 = Nothing
            Criteria2 = Nothing
            CustomGroups = Nothing
            ' Closes the connection with the helper that matches how it was opened.
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                NTFSAuditorCommon.mGlob.CloseConnection(Dbs)
            Else
                DatabaseHelper.CloseDBConnectionEx(Dbs)
            End If

            Report = Nothing
            ' Simulates a click on the currently selected node so the criteria view shows the
            ' saved values.
            OnReportNodeClick(CType(tvwCriteriaSettings, Object), New System.Windows.Forms.TreeNodeMouseClickEventArgs(Me.tvwCriteriaSettings.SelectedNode, MouseButtons.None, 0, 0, 0))
        End If
    End Sub


    ''' <summary>
    ''' Rebuilds cboReports from every checked leaf of tvwReports, depth-first. _currentStep is
    ''' first reset to -1 so it stays -1 when no custom-numbered report is found.
    ''' </summary>
    Private Sub LoadReportList()

        _currentStep = -1

        cboReports.Items.Clear()

        Dim objNode As TreeNode
        For Each objNode In tvwReports.Nodes

            AddReportNodesToCombo(objNode)

        Next objNode

    End Sub

    ''' <summary>
    ''' Every visited node, not just the leaves, has its colours reset to the window defaults.
    ''' </summary>
    Private Sub AddReportNodesToCombo(ByRef objNode As System.Windows.Forms.TreeNode)
        Dim i As Integer
        Dim TempName As Short
        objNode.BackColor = System.Drawing.SystemColors.Window
        objNode.ForeColor = System.Drawing.SystemColors.WindowText



        ' Only checked nodes without children are added, so checked group nodes never appear in
        ' the combo.
        If objNode.GetNodeCount(False) = 0 And objNode.Checked = True Then

            i = cboReports.Items.Add(objNode.Name)
            If _isStandardReport = False Then
                ' For non-standard reports, a number from 101 to 299 records the combo index, and
                ' the last such leaf wins. For example, with checked leaves Report5 and then
                ' Report150, their indexes are 0 and 1, so _currentStep ends as 1.
                TempName = VB.Replace(objNode.Name, "Report", "")
                If TempName > 100 And TempName < 300 Then
                    _currentStep = CShort(i)
                End If
            End If

        End If
        Dim objSubNode As TreeNode
        ' Recursion walks the whole subtree, so a combo entry's position follows the tree's
        ' depth-first order.
        For Each objSubNode In objNode.Nodes
            AddReportNodesToCombo(objSubNode)
        Next objSubNode

    End Sub

End Class
End Namespace
