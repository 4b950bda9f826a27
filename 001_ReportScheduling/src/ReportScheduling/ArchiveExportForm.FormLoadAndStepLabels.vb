' Sets up the Archive Export wizard when its form loads and keeps the step caption and instruction
' text matched to the current step. The Load handler resets the wizard flags and frames and checks
' the schedule tables on the active back end. It then sets up the controls by task mode and task
' type and reads the task's saved delivery settings through LoadReportSettings. Last, it calls the
' Next handler once to move off step 0. UpdateActionLabel2 and UpdateDescriptionLabel both derive
' their text from _currentStep, _categoryLocked, _exportServerReports and _isStandardReport, so a
' change to the step order must be made in both. BackButton_Click lowers _currentStep and
' re-renders through them.
#Region "Imports"
Imports NTFSAuditorCommon
Imports Microsoft.VisualBasic.Compatibility
#End Region

Namespace ReportScheduling
Partial Friend Class ArchiveExportForm
	Inherits System.Windows.Forms.Form
#Region "Form Events"
	'*******************************************************************************
	' Procedure:            InitializeWizard()
	' Description:          This code will get called when the Archive Export window is loaded.
	'*******************************************************************************
	Private Sub InitializeWizard(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

		_isExportChanged = True
		' Each load starts with an empty criteria cache, so criteria from an earlier opening of
		' the form are not carried over.
		_criteriaCache = New Microsoft.VisualBasic.Collection

		cmdAddFolder.Enabled = False

		' MDB checks the schedule tables in the local database and SQL checks them in SQL Server;
		' any other value checks nothing.
		If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
			StartupHelpers.GObj_DataHandler.CheckDb("TempScheduleInfo")
			StartupHelpers.GObj_DataHandler.CheckDb("Enumerator")
		ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
			StartupHelpers.GObj_DataHandler.CheckSQLDBTables("TempScheduleInfo")
			StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Enumerator")
		End If

		' Only the report-type frame starts visible; the other frames stay hidden until the step
		' handlers show them.
		fraReports.Visible = True
		fraDomainReport.Visible = False
		fraServerReport.Visible = False
		fraCriteria.Visible = False
		fraExportSettings.Visible = False
		fraScheduleSettings.Visible = False
		fraSummary.Visible = False
		fraServerSelForUserList.Visible = False
		fraUserListSelection.Visible = False
		fraServerSelForShareList.Visible = False
		_isEditMode = False
		_isLoading = False
		_isClosing = False
		_defaultPrinter = ""
		' Printers are loaded before the printer controls are enabled, and the label and combo are
		' enabled only while ChkPrint is checked.
		LoadPrinters()
		lblPrinter.Enabled = ChkPrint.CheckState = System.Windows.Forms.CheckState.Checked
		cboPrinters.Enabled = ChkPrint.CheckState = System.Windows.Forms.CheckState.Checked

		' Gives the combo the Window colour when enabled and the Control colour when disabled. IIf
		' evaluates both colour conversions before choosing one.
		cboPrinters.BackColor = System.Drawing.ColorTranslator.FromOle(CInt(IIf(cboPrinters.Enabled, System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Window), System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Control))))

		EmailControls(chkemail.CheckState = System.Windows.Forms.CheckState.Checked)
		SetInitialEmailSettings()
		DomainTreeForms.DomainScanFunctions.LoadSavedProfiles(cboSavedProfiles, NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), NTFSAuditorCommon.mGlob.CurrentPathNew("", True))

		' Step 0 is the report-type prompt that UpdateActionLabel2 shows when _currentStep is 0,
		' before any numbered step.
		_currentStepIndex = -1
		Text = "Power Export"

		PrepareGridColumns(grdDomains, True, "")
		PrepareGridColumns(grdServers, False, "")
		tvwDomainReports.ImageList = My.Forms.MainForm.img16by16
		tvwServerReports.ImageList = My.Forms.MainForm.img16by16
		tvwCriteriaSettings.ImageList = My.Forms.MainForm.img16by16
		_hasRefreshed = False
		_isProcessing = False
		_exportSettingsShown = False
		_isDeliveryValid = False
		_currentStep = 0
		lblInfo.Text = "Step " & _currentStep & " of " & _totalSteps
		' Places lblAction 10 twips right of lblInfo's right edge. At 96 DPI (15 twips per pixel),
		' Left 8 and Width 100 give 120 + 1500 + 10 = 1630 twips, about 108.7 pixels, which CInt
		' rounds to 109.
		lblAction.Left = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(lblInfo.Left) + VB6.PixelsToTwipsX(lblInfo.Width) + 10))

		UpdateActionLabel2()
		UpdateDescriptionLabel()


		' At step 0 the Next button reads OK and starts disabled, and Back is hidden because there
		' is no earlier step.
		cmdBack.Text = "<&Back"
		cmdClose.Text = "Cancel"
		cmdNext.Text = "OK"
		cmdNext.Enabled = False
		cmdBack.Visible = False
		cmdBack.Enabled = False

		' Any Mode other than "Create" is treated as editing an existing task: the name is shown
		' read-only and the category cannot be changed.
		If Not gTaskSettings.Mode = "Create" Then
			TxtTaskName.ReadOnly = True
			TxtTaskName.Text = gTaskSettings.TaskName
			cboReportCategory.Enabled = False
			cboReportCategory.BackColor = System.Drawing.SystemColors.Control
		End If

		' Only TaskTypeStandard selects the first report-type option; every other task type
		' selects the second.
		If gTaskSettings.TaskType = NTFSAuditorCommon.mGlob.TaskTypeEnum.TaskTypeStandard Then
			optReportType0.Checked = True
		Else
			optReportType1.Checked = True
		End If

		_isTaskNameValid = False

		If gTaskSettings.TaskType = NTFSAuditorCommon.mGlob.TaskTypeEnum.TaskTypeBuiltin Then
			tvwReports.HideSelection = True
			cboReportCategory.Visible = False
			tvwReports.Top = cboReportCategory.Top
			' Stretches the report tree from its new top down to 1350 twips above FraBottomsep, in
			' the space freed by the hidden category combo. The Else branch applies the same
			' layout without loading categories.
			tvwReports.Height = CInt(VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(FraBottomsep.Top) - VB6.PixelsToTwipsY(tvwReports.Top) - 1350))
			LoadReportCategories(CShort(gTaskSettings.ScheduledReportCategory))
			' Hiding identical permissions is the default. An edited permissions-report task
			' replaces it below with the value read back into blnIdenticalCheck.
			chkHideIdenticalPermissions.CheckState = System.Windows.Forms.CheckState.Checked
			Dim blnIdenticalCheck As Boolean
			If Not gTaskSettings.Mode = "Create" Then
				If gTaskSettings.ScheduledReportCategory = PowerExportForm.ReportCategory.BuiltinReportCategory_PERMISSIONS_REPORTS Then
					cboReportCategory.Enabled = False
					cboReportCategory.BackColor = System.Drawing.SystemColors.Control
					tvwReports.Enabled = False
					DatabaseHelper.GetFolderPermBuiltinReportLevelOptions(BackEndDbName("TempScheduleInfo"), Nothing, blnIdenticalCheck, BackEndTablePrefix("TempScheduleInfo"), False, False, gTaskSettings.TaskName)
					' CheckState is set from an Integer produced by IIf, so the chosen enum value
					' is converted through CInt.
					chkHideIdenticalPermissions.CheckState = CInt(IIf(blnIdenticalCheck, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked))
				End If
			End If
			_cellActionsEnabled = False
			_compactReportMode = False
			_actionsEnabled = False
			txtUsersListServerName.Text = ""
			' Built-in tasks start with global groups, local groups and users all included before
			' the account and folder list views are set up.
			chkGlobalGroup.CheckState = System.Windows.Forms.CheckState.Checked
			chkLocalGroup.CheckState = System.Windows.Forms.CheckState.Checked
			chkUser.CheckState = System.Windows.Forms.CheckState.Checked
			InitializeAccountListViews()
			InitializeFolderListView(lvwFolders)
		Else
			tvwReports.HideSelection = True
			cboReportCategory.Visible = False
			tvwReports.Top = cboReportCategory.Top
			tvwReports.Height = CInt(VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(FraBottomsep.Top) - VB6.PixelsToTwipsY(tvwReports.Top) - 1350))
		End If

		' This title replaces the "Power Export" text set earlier. Edit mode then appends the task
		' name in parentheses.
		Text = "Archive Export - " & IIf(gTaskSettings.TaskType = NTFSAuditorCommon.mGlob.TaskTypeEnum.TaskTypeStandard, "Standard Reports", "Built-in Reports")

		If Not gTaskSettings.Mode = "Create" Then
			Text = Text & " (" & gTaskSettings.TaskName & ")"
		End If

		' In Create mode the name box may still be empty, so LoadReportSettings returns with only
		' the defaults set.
		LoadReportSettings(Trim(TxtTaskName.Text))
		_finishPending = False
		cbofileformat.SelectedIndex = 0
		' Runs the Next handler once at load so the wizard moves off step 0 by itself. It is
		' called only after the saved settings are loaded and cbofileformat has an index, so the
		' handler sees those values.
		NextButton_Click(cmdNext, New System.EventArgs())
		' Clears the main form's message label once the wizard has finished loading.
		My.Forms.MainForm.MessageLabel.Text = ""
	End Sub

	'Description:
	'This procedure loads the saved export, print and e-mail delivery settings of the given task.

	Private Sub LoadReportSettings(ByRef strTaskName As String)

		' The ADO connection and recordset are late-bound Objects created by ProgID, so their
		' members are resolved at run time.
		Dim db_cn As Object = Nothing
		Dim rsSchedule As Object = Nothing

		_exportOptions.Initialize()
		' An archive is always exported: the form's Export box is hidden and ticked.
		_exportOptions.ExportReport = True

		' A blank or all-space task name returns before any connection is opened, leaving the
		' initialized options with ExportReport on.
		If Len(Trim(strTaskName)) = 0 Then
			Return
		End If

		db_cn = CreateObject("ADODB.Connection")
		' If the back-end store cannot be opened, the defaults set above remain in effect.
		If OpenBackEndStore(db_cn, "TempScheduleInfo") = False Then Return

		rsSchedule = CreateObject("ADODB.Recordset")
		' Reads the delivery columns of the task's rows in tblscheduledreports with Distinct; only
		' the first returned row is used below. When the query fails, the connection is closed and
		' the defaults remain.
		If NTFSAuditorCommon.mGlob.OpenRecordSet(rsSchedule, "select Distinct [Export], [Export Path], [Export Format], [Print], [Printer], [Email], [Email Format], [To Address], [From Address],[Mail Subject], [Mail Body]," & " [SMTP Server], [Is Zip], [Display Name] from [" & BackEndTablePrefix("TempScheduleInfo") & "tblscheduledreports]" & " Where [TaskName] =  " & NTFSAuditorCommon.mGlob.Quotes(strTaskName), db_cn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenDynamic, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockPessimistic) = False Then
			NTFSAuditorCommon.mGlob.CloseConnection(db_cn)
			Return
		End If

		' With no matching row, every option keeps its default. The Y/N columns count as True only
		' for "Y", so a stored "N" turns ExportReport back off.
		If Not rsSchedule.EOF Then
			_exportOptions.ExportReport = rsSchedule("Export").Value = "Y"
			_exportOptions.PrintReport = rsSchedule("Print").Value = "Y"
			_exportOptions.ExportPath = rsSchedule("Export Path").Value
			_exportOptions.ExportFormat = rsSchedule("Export Format").Value
			' Only the printer name passes through Nvl, so a null there becomes an empty string;
			' the other text columns are assigned as read.
			_exportOptions.PrinterName = DatabaseHelper.Nvl(rsSchedule("Printer").Value, "")
			_exportOptions.EmailReport = rsSchedule("Email").Value = "Y"
			_exportOptions.EmailFormat = rsSchedule("Email Format").value
			_exportOptions.SentAddress = rsSchedule("To Address").value
			_exportOptions.FromAddress = rsSchedule("From Address").value
			_exportOptions.MailSubject = rsSchedule("Mail Subject").value
			_exportOptions.MailBody = rsSchedule("Mail Body").value
			_exportOptions.SMTPServer = rsSchedule("SMTP Server").value
			_exportOptions.IsZip = rsSchedule("Is Zip").Value = "Y"
			_exportOptions.DisplayName = rsSchedule("Display Name").value
			' The mail settings are also copied into shared mGlob fields, so code that reads those
			' fields afterwards sees this task's values.
			NTFSAuditorCommon.mGlob.strfromaddress = rsSchedule("From Address").value
			NTFSAuditorCommon.mGlob.strmailsubject = rsSchedule("Mail Subject").value
			NTFSAuditorCommon.mGlob.strmailbody = rsSchedule("Mail Body").value
			NTFSAuditorCommon.mGlob.strmailserver = rsSchedule("SMTP Server").value
		End If

		NTFSAuditorCommon.mGlob.CloseRecordset(rsSchedule, True)
	End Sub

	''' <summary>
	''' Returns True unless a tree node's Name has no row in tblSchedules under [STab]. At the first
	''' such node it selects that node and stops. An empty tree or a store that fails to open also
	''' returns True. The wait cursor shows during the check.
	''' </summary>
	Private Function ValidateFolderSelection(ByRef objFolderTree As Object, ByRef bValidate As Boolean) As Boolean

		Dim indx As Short
		Dim db_cn As Object = Nothing
		Dim rstemp As Object = Nothing
		Dim FieldName As String

		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
		ValidateFolderSelection = True
		FieldName = "[STab]"

		db_cn = CreateObject("ADODB.Connection")

		If OpenBackEndStore(db_cn, "TempScheduleInfo") Then

			rstemp = CreateObject("ADODB.Recordset")

			' The upper bound passes through CShort, so a tree with more than 32768 nodes raises
			' an overflow before the loop starts.
			For indx = 0 To CShort(objFolderTree.Nodes.Count - 1)

				' Runs one count query per node; Execute returns a new recordset that replaces the
				' one created above.
				rstemp = db_cn.Execute("Select count(*) as FldCount from [" & BackEndTablePrefix("TempScheduleInfo") & "tblSchedules] where " & FieldName & " = " & NTFSAuditorCommon.mGlob.Quotes(objFolderTree.Nodes(indx).Name))
				' A recordset whose state is closed (zero) skips the node, so that node does not
				' make the result False.
				If rstemp.state Then
					If rstemp("FldCount").Value = 0 Then
						ValidateFolderSelection = False
						objFolderTree.SelectedNode = objFolderTree.nodes(indx)
						Exit For
					End If
				End If
			Next indx
			NTFSAuditorCommon.mGlob.CloseConnection(db_cn)
		End If
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
	End Function
#End Region
#Region "Private Procedures"
	''' <summary>
	''' Maps the step number to the caption suffix. When _categoryLocked and _exportServerReports
	''' are both set, a Server Selection step is inserted at 3 and every later step moves up by one.
	''' Built-in tasks add Report Criteria before Delivery Options. For example, a locked built-in
	''' server export runs criteria 4, delivery 5, schedule 6 and summary 7. Steps that match no
	''' branch leave the caption unchanged.
	''' </summary>
	Private Sub UpdateActionLabel2()
		If _currentStep = 0 Then
			lblAction.Text = Nothing
			lblDescription.Text = Nothing
			lblInfo.Text = ReportTypePrompt
		ElseIf _currentStep = 1 Then
			lblAction.Text = ReportSelectionTitle
		ElseIf _currentStep = 2 Then
			If _categoryLocked Then
				lblAction.Text = _domainSelectionTitleSuffix
			Else
				lblAction.Text = ": Server Selection"
			End If
		ElseIf _currentStep = 3 Then
			If _categoryLocked And _exportServerReports Then
				lblAction.Text = ": Server Selection"
			ElseIf _isStandardReport Then
				lblAction.Text = ": Delivery Options"
			Else
				lblAction.Text = ": Report Criteria (Optional)"
			End If
		ElseIf _currentStep = 4 Then
			If _categoryLocked And _exportServerReports Then
				If _isStandardReport Then
					lblAction.Text = ": Delivery Options"
				Else
					lblAction.Text = ": Report Criteria (Optional)"
				End If
			ElseIf _isStandardReport Then
				lblAction.Text = ": Schedule Settings"
			Else
				lblAction.Text = ": Delivery Options"
			End If
		ElseIf _currentStep = 5 Then
			If _categoryLocked And _exportServerReports Then
				If _isStandardReport Then
					lblAction.Text = ": Schedule Settings"
				Else
					lblAction.Text = ": Delivery Options"
				End If
			ElseIf _isStandardReport Then
				lblAction.Text = ": Summary"
			Else
				lblAction.Text = ": Schedule Settings"
			End If
		ElseIf _currentStep = 6 Then
			If _categoryLocked And _exportServerReports Then
				If _isStandardReport Then
					lblAction.Text = ": Summary"
				Else
					lblAction.Text = ": Schedule Settings"
				End If
			ElseIf Not _isStandardReport Then
				lblAction.Text = ": Summary"
			End If
		ElseIf _currentStep = 7 AndAlso Not _isStandardReport Then
			lblAction.Text = ": Summary"
		End If
		' lblInfo's width can change with its text, such as the prompt set at step 0, so lblAction
		' is placed again after every update.
		lblAction.Left = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(lblInfo.Left) + VB6.PixelsToTwipsX(lblInfo.Width) + 10))
	End Sub

	Private Sub CancelButton_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
		Close()
	End Sub

	''' <summary>
	''' Follows the same step mapping as UpdateActionLabel2 for the instruction text. At step 1 only
	''' the domain-user-resource and unknown categories change the text. Step 0 is cleared by
	''' UpdateActionLabel2.
	''' </summary>
	Private Sub UpdateDescriptionLabel()
		If _currentStep = 1 Then
			Dim iReportCategory As ReportCategory = GetSelectedCategory()
			If iReportCategory = ReportCategory.BuiltinReportCategory_DOMAIN_USER_RESOURCE_REPORTS Then
				lblDescription.Text = "Select the desired report(s) using the checkboxes given below." & Space(1) & _multiReportText
			ElseIf iReportCategory = ReportCategory.BuiltinReportCategory_Unknown Then
				lblDescription.Text = "Select the desired report(s) using the checkboxes given below."
			End If
		ElseIf _currentStep = 2 Then
			If _categoryLocked Then
				lblDescription.Text = _domainInstructionsText
			Else
				lblDescription.Text = _serverInstructionsText
			End If
		ElseIf _currentStep = 3 Then
			If _categoryLocked And _exportServerReports Then
				lblDescription.Text = _serverInstructionsText
			ElseIf _isStandardReport Then
				lblDescription.Text = " Select the report delivery options. You can Export the reports using the options below. In case of export option, for each task, a sub-folder with the task name will be created under the specified export path. All selected reports will be exported to a time-stamped folder in the format ""yyyy-mm-dd hh.mm.ss"" under the task name folder."
			Else
				lblDescription.Text = "You may specify a criteria for each of the following reports to filter data. Click Next to keep the current criteria as described under Criteria Description or click Edit Criteria to modify it."
			End If
		ElseIf _currentStep = 4 Then
			If _categoryLocked And _exportServerReports Then
				If _isStandardReport Then
					lblDescription.Text = " Select the report delivery options. You can Export the reports using the options below. In case of export option, for each task, a sub-folder with the task name will be created under the specified export path. All selected reports will be exported to a time-stamped folder in the format ""yyyy-mm-dd hh.mm.ss"" under the task name folder."
				Else
					lblDescription.Text = "You may specify a criteria for each of the following reports to filter data. Click Next to keep the current criteria as described under Criteria Description or click Edit Criteria to modify it."
				End If
			ElseIf _isStandardReport Then
				lblDescription.Text = "Enter a unique task name and specify its schedule settings. "
			Else
				lblDescription.Text = "Specify export and/or print settings for the following reports (Optional). " & vbCrLf & "Double click on a report or click Edit."
				lblDescription.Text = " Select the report delivery options. You can Export the reports using the options below. In case of export option, for each task, a sub-folder with the task name will be created under the specified export path. All selected reports will be exported to a time-stamped folder in the format ""yyyy-mm-dd hh.mm.ss"" under the task name folder."
			End If
		ElseIf _currentStep = 5 Then
			If _categoryLocked And _exportServerReports Then
				If _isStandardReport Then
					lblDescription.Text = "Enter a unique task name and specify its schedule settings. "
				Else
					lblDescription.Text = " Select the report delivery options. You can Export the reports using the options below. In case of export option, for each task, a sub-folder with the task name will be created under the specified export path. All selected reports will be exported to a time-stamped folder in the format ""yyyy-mm-dd hh.mm.ss"" under the task name folder."
				End If
			ElseIf _isStandardReport Then
				lblDescription.Text = FinishPrompt
			Else
				lblDescription.Text = "Enter a unique task name and specify its schedule settings. "
			End If
		ElseIf _currentStep = 6 Then
			If _categoryLocked And _exportServerReports Then
				If _isStandardReport Then
					lblDescription.Text = FinishPrompt
				Else
					lblDescription.Text = "Enter a unique task name and specify its schedule settings. "
				End If
			ElseIf Not _isStandardReport Then
				lblDescription.Text = FinishPrompt
			End If
		ElseIf _currentStep = 7 AndAlso Not _isStandardReport Then
			lblDescription.Text = FinishPrompt
		End If
	End Sub

	Private Sub BackButton_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cmdBack.Click
		' Hides any tooltip still showing on the recipient box before the step changes.
		If ToolTip1.Active Then
			ToolTip1.Hide(txttoaddress)
		End If
		' Step 1 is the lowest step reachable with Back, so pressing it at step 1 only redraws
		' that step.
		If _currentStep > 1 Then
			_currentStep = CShort(_currentStep - 1)
		End If
		lblInfo.Text = "Step " & _currentStep & " of " & _totalSteps

		' Restores the Next caption, since Next can read OK at step 0 and may carry other text at
		' the last step.
		cmdNext.Text = "&Next>"
		UpdateNextButtonState()

		' Standard tasks redraw through ShowCurrentStep. Built-in tasks redraw by category: domain
		' user resource reports use their own step method and permissions reports go through
		' HandleNextClick. Any other category leaves the frames as they are.
		If _isStandardReport Then
			ShowCurrentStep()
		Else
			Dim iReportCategory As ReportCategory
			iReportCategory = GetSelectedCategory()
			If iReportCategory = ReportCategory.BuiltinReportCategory_DOMAIN_USER_RESOURCE_REPORTS Then
				ShowDomainUserResourceStep()
			ElseIf iReportCategory = ReportCategory.BuiltinReportCategory_PERMISSIONS_REPORTS Then
				HandleNextClick()
			End If
		End If

	End Sub

#End Region

End Class
End Namespace
