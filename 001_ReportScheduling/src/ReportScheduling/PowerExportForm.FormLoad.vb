' Implements the Power Export wizard's form load and several of its button and dialog handlers.
' OnFormLoad checks the backend tables, resets the wizard's state fields and lays out the form by
' task type. It then loads the saved task settings and calls GoToNextStep to show the first step.
' OpenReportDialog builds a SearchInfo from the selected report node and passes it to a selection
' dialog. When that dialog closes, it refreshes the pane that matches the report. The months and
' password dialogs both edit the shared _advancedTaskInfo object, so the schedule summary is
' rebuilt after the months dialog closes.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Convert
Imports Microsoft.VisualBasic.Compatibility

Namespace ReportScheduling
	Partial Friend Class PowerExportForm
		Inherits System.Windows.Forms.Form

		''' <summary>
		''' Picks the report kind from the clicked button's TabIndex: 7 is a domain report, 53 an
		''' enterprise report and 65 the built-in folder-permissions report; any other value is a
		''' server report. For example, the button with TabIndex 53 reads tvwReports and limits
		''' server selection to one host.
		''' </summary>
		Private Sub OpenReportDialog(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDomainList3.Click, cmdDomainList0.Click, cmdDomainList1.Click
			Dim i_Index As Short
			Dim obj_Option As Object
			Dim str_ReportName As String
			Dim str_ReportID As String
			Dim obj_CriteriaData As NTFSAuditorCommon.SearchInfo
			Dim bl_EnterpriseReports As Boolean
			Dim bl_FolderPermissionsBuiltInReport As Boolean
			' Late-bound access under Option Strict Off; any sender without a TabIndex fails here
			' at run time.
			i_Index = eventSender.TabIndex
			str_ReportName = ""
			str_ReportID = ""
			obj_CriteriaData = New NTFSAuditorCommon.SearchInfo
			' _isDomainReport is a field, so the kind chosen here stays set after this handler
			' returns.
			_isDomainReport = (i_Index = 7)
			bl_EnterpriseReports = (i_Index = 53)
			bl_FolderPermissionsBuiltInReport = (i_Index = 65)
			If _isDomainReport Then
				obj_Option = Me.tvwDomainReports
			ElseIf bl_EnterpriseReports Then
				obj_Option = Me.tvwReports
			ElseIf bl_FolderPermissionsBuiltInReport Then
				obj_Option = Me.tvwReports
			Else
				obj_Option = Me.tvwServerReports
			End If
			' With no selected node, ReportName and ReportID are sent as the empty strings set
			' above.
			If obj_Option.SelectedNode Is Nothing = False Then
				' A node with text "Shares" and name "12" gives a ReportName of "Shares|12" and a
				' ReportID of "12".
				str_ReportName = obj_Option.SelectedNode.Text & "|" & obj_Option.SelectedNode.Name
				str_ReportID = obj_Option.SelectedNode.Name
			End If
			obj_CriteriaData.IsStandardReport = _isStandardReport
			If _isDomainReport Then
				obj_CriteriaData.ReportsTreeview = Me.tvwDomainReports
				obj_CriteriaData.IsDomainReport = _isDomainReport
				obj_CriteriaData.ReportName = str_ReportName
				obj_CriteriaData.ReportID = str_ReportID
				' If the report is neither standard nor at step 2 with domain reports selected,
				' LoadOnlyDomain is not assigned and keeps whatever value SearchInfo gives it.
				If _isStandardReport Then
					obj_CriteriaData.LoadOnlyDomain = False
				ElseIf _currentStep2 = 2 And _domainReportsSelected Then
					obj_CriteriaData.LoadOnlyDomain = True
				End If
			Else
				obj_CriteriaData.IsDomainReport = _isDomainReport
				obj_CriteriaData.ReportName = str_ReportName
				obj_CriteriaData.ReportID = str_ReportID
				obj_CriteriaData.LoadOnlyDomain = False
				If bl_EnterpriseReports Then
					obj_CriteriaData.AllowDomainSelection = False
					' The enterprise branch allows one server and no domain selection; the generic
					' server branch below allows domain selection and passes -1.
					obj_CriteriaData.MaximumServerSelection = 1
					obj_CriteriaData.EnableApplyToOption = False
					obj_CriteriaData.EnumObjectType = "Reports-Enumeration-UserGroups"
					obj_CriteriaData.IsPermissionsReport = True
					obj_CriteriaData.Currentstep = _currentStep2
					obj_CriteriaData.HostSelectionDescriptionType = NTFSAuditorCommon.SearchInfo.PowerExportActionEnum.PowerExportActionUserAndGroupSelection
					obj_CriteriaData.ReportsTreeview = obj_Option
				ElseIf bl_FolderPermissionsBuiltInReport Then
					obj_CriteriaData.EnumObjectType = "Reports-Enumeration-Shares"
					obj_CriteriaData.EnableApplyToOption = False
					obj_CriteriaData.IsPermissionsReport = True
					obj_CriteriaData.HostSelectionDescriptionType = NTFSAuditorCommon.SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection
					obj_CriteriaData.ReportsTreeview = obj_Option
				Else
					obj_CriteriaData.ReportsTreeview = Me.tvwServerReports
					obj_CriteriaData.AllowDomainSelection = True
					obj_CriteriaData.MaximumServerSelection = -1
				End If
			End If
			' Built-in permissions tasks get a new DomainTreeForm and collect shares only when it
			' returns OK. All other tasks use the shared EnterpriseForm instance.
			If Me.gTaskSettings.TaskType = NTFSAuditorCommon.mGlob.TaskTypeEnum.TaskTypeBuiltin And Me.gTaskSettings.ScheduledReportCategory = ReportCategory.BuiltinReportCategory_PERMISSIONS_REPORTS Then
				Dim frmEnterpriseWithShares As New DomainTreeForms.DomainTreeForm
				frmEnterpriseWithShares.gobjReportInfo = obj_CriteriaData
				Dim i_DialogResult As System.Windows.Forms.DialogResult
				i_DialogResult = frmEnterpriseWithShares.ShowDialog()
				If i_DialogResult = System.Windows.Forms.DialogResult.OK = True Then
					Call CollectSelectedShares(frmEnterpriseWithShares.tvwEnterprise, False, True)
				End If
				frmEnterpriseWithShares = Nothing
			Else
				My.Forms.EnterpriseForm.gobjReportInfo = obj_CriteriaData
				My.Forms.EnterpriseForm.ShowDialog()
				' Setting a My.Forms instance to Nothing disposes it, so the next call builds a
				' fresh form instead of reusing the previous gobjReportInfo.
				My.Forms.EnterpriseForm = Nothing
			End If

			obj_CriteriaData = Nothing
			' After the dialog closes, the matching pane is reloaded by passing the selected node
			' to the click handler, with MouseButtons.None so the call is not treated as a real
			' click.
			If _isDomainReport Then
				If tvwDomainReports.SelectedNode Is Nothing = False Then
					Call tvwDomainReports_NodeMouseClick(tvwDomainReports, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwDomainReports.SelectedNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
				End If
			ElseIf bl_EnterpriseReports Then
			ElseIf bl_FolderPermissionsBuiltInReport Then
				' Repaints before the wait cursor is set, so the area behind the closed dialog is
				' redrawn before the slow database work starts.
				Call Me.Refresh()
				System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
				If tvwReports.SelectedNode IsNot Nothing Then
				' Accounts are reloaded only when AnyHostMissingStatus returns True. The database
				' name is taken from the MDB or SQL source, depending on the backend.
				If AnyHostMissingStatus(tvwReports.SelectedNode.Name, "Reports-Enumeration-Shares", IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), GObj_DataHandler.GetTableResName("Enumerator")) = True Then
					Call LoadAccountsForReport(tvwReports.SelectedNode.Name)
				End If
				Call LoadSharedFolders(lvwFolders, tvwReports.SelectedNode.Name, IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), _sharedFolders, GObj_DataHandler.GetTableResName("Enumerator"))
				End If
				Call UpdateFolderControlsEnabled()
				' Both Remove and Next stay disabled until the folder list has at least one item.
				cmdRemove.Enabled = lvwFolders.Items.Count > 0
				System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
				cmdNext.Enabled = lvwFolders.Items.Count > 0
			Else
				If tvwServerReports.SelectedNode Is Nothing = False Then
					Call tvwServerReports_NodeMouseClick(tvwServerReports, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwServerReports.SelectedNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
				End If
			End If
		End Sub
		''' <summary>
		''' frmMonths edits _advancedTaskInfo directly, so the summary is rebuilt from that object
		''' once the dialog closes.
		''' </summary>
		Private Sub ShowMonthsDialog(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdMonths.Click
			My.Forms.frmMonths.m_TaskMonthsSel = _advancedTaskInfo
			My.Forms.frmMonths.ShowDialog()
			Call UpdateScheduleSummary()
		End Sub
		Private Sub ShowPasswordDialog(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSetpassword.Click
			My.Forms.frmPassword.m_TaskPWD = _advancedTaskInfo

			With My.Forms.frmPassword
				' Converts to twips to place the dialog near lblScheduledTask inside the schedule
				' frame, offset by 15 twips down and 30 twips across, then converts back to
				' pixels.
				.Top = VB6.TwipsToPixelsY((VB6.PixelsToTwipsY(Me.Top) + (VB6.PixelsToTwipsY(Me.ClientRectangle.Height) - VB6.PixelsToTwipsY(fraScheduleSettings.Height))) + (VB6.PixelsToTwipsY(lblScheduledTask.Top) - VB6.PixelsToTwipsY(lblScheduledTask.Height)) + 15)
				.Left = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.Left) + VB6.PixelsToTwipsX(fraScheduleSettings.Left) + VB6.PixelsToTwipsX(lblScheduledTask.Left) + 30)
				.ShowDialog()
			End With

			My.Forms.frmPassword = Nothing
			Call Me.Refresh()
		End Sub
		''' <summary>
		''' Runs when the one-time date picker changes, despite its name, so the schedule summary
		''' follows the new date.
		''' </summary>
		Private Sub OnResetClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles DtpOnce.ValueChanged
			Call UpdateScheduleSummary()
		End Sub
		Private Sub OnReloadClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
			Call UpdateScheduleSummary()
		End Sub
		''' <summary>
		''' Fills the printer combo with the installed printers and selects the first. With no
		''' printers, the print options are disabled and greyed out.
		''' </summary>
		Private Sub LoadPrinterList()
			Dim objPrinter As Object
			' Any error while enumerating or adding printers is skipped, so a failing printer
			' subsystem leaves the combo partly filled or empty rather than stopping the load.
			On Error Resume Next

			Me.cboPrinters.Items.Clear()

			'' Code to populate cboPrinter withthe list of printers
			For Each objPrinter In System.Drawing.Printing.PrinterSettings.InstalledPrinters

				Me.cboPrinters.Items.Add(objPrinter)

			Next

			' A nonzero count converts to True under Option Strict Off.
			If Me.cboPrinters.Items.Count Then
				Me.cboPrinters.SelectedIndex = 0
			Else
				ChkPrint.Enabled = False
				ChkPrint.BackColor = System.Drawing.SystemColors.Control
				cboPrinters.Enabled = False
				cboPrinters.BackColor = System.Drawing.SystemColors.Control
				lblPrinter.Enabled = False
			End If

			'Save the Printer selection for future comparison
			If System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count >= 1 Then
				' Records the same first printer that SelectedIndex 0 selected above; it stays
				' empty when no printer is installed.
				_defaultPrinter = System.Drawing.Printing.PrinterSettings.InstalledPrinters.Item(0)
			End If
		End Sub
		''' <summary>
		''' Activated fires each time the form gains focus. The _hasRefreshed flag limits the
		''' refresh to the first activation, and OnFormLoad sets that flag to False.
		''' </summary>
		Private Sub OnFirstPaint(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated
			If _hasRefreshed = True Then Exit Sub
			_hasRefreshed = True

			Call Me.Refresh()

		End Sub
		Private Sub OnFormLoad(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
			Dim str_WarningMsg As String = String.Empty
			Dim bl_IncludeMembership As Boolean = False
			Dim bl_IncludeSid As Boolean = False

			' Marks the form as loading; nothing in this handler sets it back to False.
			_isFormLoading = True
			_criteriaDescriptions = New Collection
			Me.cmdAddFolder.Enabled = False

			' Checks the TempScheduleInfo and Enumerator stores for whichever backend is active,
			' before any later step reads them.
			If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
				Call GObj_DataHandler.CheckDb("TempScheduleInfo")
				Call GObj_DataHandler.CheckDb("Enumerator")
			ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
				Call GObj_DataHandler.CheckSQLDBTables("TempScheduleInfo")
				Call GObj_DataHandler.CheckSQLDBTables("Enumerator")
			End If

			' Only the report-selection frame starts visible; the step logic shows the other
			' frames later.
			Me.fraReports.Visible = True
			Me.fraDomainReport.Visible = False
			Me.fraServerReport.Visible = False
			Me.fraCriteria.Visible = False
			Me.fraExportSettings.Visible = False
			Me.fraScheduleSettings.Visible = False
			Me.fraSummary.Visible = False
			Me.fraServerSelForUserList.Visible = False
			Me.fraUserListSelection.Visible = False
			Me.fraServerSelForShareList.Visible = False

			_isScheduleStep = False
			_isDirty = False
			_isSaving = False
			' Cleared before LoadPrinterList, which sets it to the first installed printer, if
			' there is one.
			_defaultPrinter = ""


			Call LoadPrinterList()

			' The printer label and combo follow the print checkbox, and the combo's back color
			' follows whether it is enabled.
			Me.lblPrinter.Enabled = (Me.ChkPrint.CheckState = System.Windows.Forms.CheckState.Checked)
			Me.cboPrinters.Enabled = (Me.ChkPrint.CheckState = System.Windows.Forms.CheckState.Checked)
			Me.cboPrinters.BackColor = System.Drawing.ColorTranslator.FromOle(IIf(Me.cboPrinters.Enabled, System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Window), System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Control)))
			Call EmailControls(chkemail.CheckState = System.Windows.Forms.CheckState.Checked)
			Call SetInitialEmailSettings()

			Call DomainTreeForms.DomainScanFunctions.LoadSavedProfiles(cboSavedProfiles, NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), NTFSAuditorCommon.mGlob.CurrentPathNew("", True))
			Call LoadSavedAccountProfiles(cboSavedAccProfile)
			Call LoadSavedAccountProfiles(cboSavedUserProfiiles)
			Call LoadSavedShareProfiles(cboSavedShareProfiles)

			' _currentStep starts at -1 and _currentStep2 at 0, so the label below reads "Step 0
			' of" the total step count.
			_currentStep = -1
			Me.Text = "Power Export"

			If NTFSAuditorCommon.mGlob.GB_FullVersion = False Then
				str_WarningMsg = "Note: This evaluation version exports / prints / e-mails only the first 10 records."
				Me.lblEvalInfo.Visible = True
				lblEvalInfo.Text = str_WarningMsg
			Else
				Me.lblEvalInfo.Visible = False
			End If

			'Load the Grid
			Call SetGridColumns(Me.grdDomains, True, "")
			Call SetGridColumns(Me.grdServers, False, "")
			tvwDomainReports.ImageList = My.Forms.MainForm.img16by16
			tvwServerReports.ImageList = My.Forms.MainForm.img16by16
			tvwCriteriaSettings.ImageList = My.Forms.MainForm.img16by16
			_hasRefreshed = False
			_isInitialized = False
			_exportStepActive = False
			_isPrintEnabled = False

			'Initialize the steps
			_currentStep2 = 0

			lblInfo.Text = "Step " & _currentStep2 & " of " & _totalSteps
			lblAction.Left = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(lblInfo.Left) + VB6.PixelsToTwipsX(lblInfo.Width) + 10)
			Call UpdateActionLabel()
			Call UpdateDescriptionLabel()

			cmdBack.Text = "<&Back"

			cmdClose.Text = "Cancel"
			' Next starts labelled "OK" and disabled; it is enabled later, for example once the
			' folder list has items.
			cmdNext.Text = "OK"
			Me.cmdNext.Enabled = False

			Me.cmdBack.Visible = False
			Me.cmdBack.Enabled = False

			' When editing an existing task, its name and report category are fixed and cannot be
			' changed.
			If gTaskSettings.Mode <> "Create" Then
				Me.TxtTaskName.ReadOnly = True
				Me.TxtTaskName.Text = gTaskSettings.TaskName
				Me.cboReportCategory.Enabled = False
				cboReportCategory.BackColor = System.Drawing.SystemColors.Control
			End If

			If gTaskSettings.TaskType = NTFSAuditorCommon.mGlob.TaskTypeEnum.TaskTypeStandard Then
				Me.optReportType0.Checked = True
			Else
				Me.optReportType1.Checked = True
			End If

			_folderValidationRequired = False
			' Both branches hide the category combo and move the report tree into its place. The
			' tree's bottom is kept 1350 twips above the bottom separator.
			If gTaskSettings.TaskType = NTFSAuditorCommon.mGlob.TaskTypeEnum.TaskTypeBuiltin Then
				tvwReports.HideSelection = True
				cboReportCategory.Visible = False
				tvwReports.Top = cboReportCategory.Top
				tvwReports.Height = VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(Me.FraBottomsep.Top) - VB6.PixelsToTwipsY(tvwReports.Top) - 1350)
				Call PopulateReportCategories(gTaskSettings.ScheduledReportCategory)
				chkHideIdenticalPermissions.CheckState = System.Windows.Forms.CheckState.Checked

				If gTaskSettings.Mode <> "Create" Then
					If gTaskSettings.ScheduledReportCategory = ReportCategory.BuiltinReportCategory_PERMISSIONS_REPORTS Then
						Dim bl_HideIdenticalPermissions As Boolean

						Me.cboReportCategory.Enabled = False
						cboReportCategory.BackColor = System.Drawing.SystemColors.Control
						Me.tvwReports.Enabled = False


						' Reads the task's stored folder-permission options from TempScheduleInfo
						' by task name. The three checkboxes below are then set from the Boolean
						' locals passed in here.
						Call GetFolderPermBuiltinReportLevelOptions(IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("TempScheduleInfo"), GObj_DataHandler.SingleSQLDbName("TempScheduleInfo")), Nothing, bl_HideIdenticalPermissions, GObj_DataHandler.GetTableResName("TempScheduleInfo"), bl_IncludeMembership, bl_IncludeSid, gTaskSettings.TaskName)

						Me.chkHideIdenticalPermissions.CheckState = IIf(bl_HideIdenticalPermissions, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
						Me.chkIncludeMembership.CheckState = IIf(bl_IncludeMembership, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
						Me.chkIncludeSid.CheckState = IIf(bl_IncludeSid, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
					End If
				End If
				Me.IsUserGroupMode = False
				Me.IsSharedFolderMode = False
				Me._clickActionsEnabled = False

				Me.chkGlobalGroup.CheckState = System.Windows.Forms.CheckState.Checked
				Me.chkLocalGroup.CheckState = System.Windows.Forms.CheckState.Checked
				Me.chkUser.CheckState = System.Windows.Forms.CheckState.Checked

				' The "reuse enumeration" checkbox starts from the saved user setting.
				Me.chkUsethisEnum.Checked = My.Settings.ReuseEnumeration
				Call InitializeAccountColumns()
				Call InitializeFolderColumns(Me.lvwFolders)

				Call FillTreeWithDomains(Me.tvwUserListServers, False, False, "computers", False)
			Else
				tvwReports.HideSelection = True
				cboReportCategory.Visible = False
				tvwReports.Top = cboReportCategory.Top
				tvwReports.Height = VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(Me.FraBottomsep.Top) - VB6.PixelsToTwipsY(tvwReports.Top) - 1350)
			End If

			' For example, editing a built-in task named "Weekly" gives the title "Power Export -
			' Built-in Reports (Weekly)".
			Me.Text = "Power Export - " & IIf(gTaskSettings.TaskType = NTFSAuditorCommon.mGlob.TaskTypeEnum.TaskTypeStandard, "Standard Reports", "Built-in Reports")
			If gTaskSettings.Mode <> "Create" Then
				Me.Text = Me.Text & " (" & gTaskSettings.TaskName & ")"
			End If

			' Uses the trimmed task name. In create mode the textbox was not filled here, so the
			' name is whatever the textbox already holds.
			Call LoadTaskSettings(Trim(Me.TxtTaskName.Text))
			_closeConfirmed = False

			' cbofileformat must hold at least one item here, or setting SelectedIndex to 0
			' throws.
			Me.cbofileformat.SelectedIndex = 0

			' Calls the Next handler with cmdNext as the sender, so the wizard moves from step 0
			' into its first real step.
			Call GoToNextStep(Me.cmdNext, New System.EventArgs())
			My.Forms.MainForm.MessageLabel.Text = ""
		End Sub
	End Class
End Namespace
