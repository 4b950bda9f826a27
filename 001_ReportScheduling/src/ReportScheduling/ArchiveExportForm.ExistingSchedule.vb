Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility

Namespace ReportScheduling
''' <summary>
''' Schedule page of the Archive Export wizard for an existing task: the task's schedule read
''' from the scheduler into the settings and the page's controls. Its sibling PowerExportForm
''' reads the scheduler (ReadTaskDetails, shared); LoadExistingSchedule is its LoadTaskIntoForm
''' on this form's controls (UDWeek, OnMonthlyCheckedChanged, OnDayCheckedChanged) with
''' LoadDefaultSchedule for the defaults. NextButton_Click is the Next button.
''' </summary>
Partial Friend Class ArchiveExportForm
	''' <summary>
	''' Next (and, from Load, the first step): the checks of the page being left, then one step
	''' on, shown as Back shows it. The same job as PowerExportForm's GoToNextStep, on this form's
	''' members: hosts for each report (ValidateFolderSelection), the delivery page into
	''' _exportOptions (SaveFormToSettings), the task name and schedule (ValidateTaskInput) and the
	''' run-as password.
	''' </summary>
	Private Sub NextButton_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cmdNext.Click
		If cmdNext.Text = "OK" Then
			cmdNext.Text = "&Next>"
			cmdBack.Visible = True
			cmdClose.Text = "C&lose"
		End If
		If _currentStep = 2 AndAlso (_categoryLocked Or _exportServerReports) Then
			Dim objTree As TreeView = IIf(_categoryLocked, tvwDomainReports, tvwServerReports)
			If Not ValidateFolderSelection(objTree, _isStandardReport) Then
				If _categoryLocked Then LoadDomainGrid(grdDomains, objTree.SelectedNode.Name, _isStandardReport) Else LoadServerRows(grdServers, objTree.SelectedNode.Name, _isStandardReport)
				MsgBox("Select " & IIf(_categoryLocked, "Domain", "Server") & "s for each report.", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
				Exit Sub
			End If
		ElseIf _currentStep = 3 AndAlso _categoryLocked AndAlso _exportServerReports Then
			If Not ValidateFolderSelection(tvwServerReports, _isStandardReport) Then
				LoadServerRows(grdServers, tvwServerReports.SelectedNode.Name, _isStandardReport)
				MsgBox("Select Servers for each report", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
				Exit Sub
			End If
		End If
		If _exportSettingsShown AndAlso fraExportSettings.Visible Then
			If ChkExport.CheckState = CheckState.Unchecked And ChkPrint.CheckState = CheckState.Unchecked And chkemail.CheckState = CheckState.Unchecked Then
				MsgBox("Please select Export or Print or E-mail", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
				Exit Sub
			End If
			SaveFormToSettings(_exportOptions)
		End If
		If _isProcessing Then
			If Not ValidateTaskInput(Trim(TxtTaskName.Text), gTaskSettings.Mode) Then Exit Sub
			If _scheduleInfo.m_strPassword = "." Or _scheduleInfo.m_strPassword = "" Then
				If txtRunas.Text <> "" Then
					OnPasswordClick(cmdSetpassword, New System.EventArgs())
					If _scheduleInfo.m_strPassword = "." Then Exit Sub
				Else
					_scheduleInfo.m_strPassword = ""
				End If
			End If
		End If
		If _currentStep < _totalSteps Then _currentStep = CShort(_currentStep + 1)
		lblInfo.Text = "Step " & _currentStep & " of " & _totalSteps
		If _currentStep > 1 Then cmdBack.Enabled = True
		If _isStandardReport Then
			ShowCurrentStep()
		ElseIf GetSelectedCategory() = ReportCategory.BuiltinReportCategory_DOMAIN_USER_RESOURCE_REPORTS Then
			ShowDomainUserResourceStep()
		ElseIf GetSelectedCategory() = ReportCategory.BuiltinReportCategory_PERMISSIONS_REPORTS Then
			HandleNextClick()
		End If
	End Sub

	''' <summary>
	''' Back on a domain/user/resource report task: the current step's page, as for standard
	''' reports (ShowCurrentStep shows the page of _currentStep for both).
	''' </summary>
	Private Sub ShowDomainUserResourceStep()
		ShowCurrentStep()
	End Sub

	''' <summary>Edit mode: the stored schedule of the task (LoadExistingSchedule).</summary>
	Private Function LoadScheduleForTask(ByRef taskName As String, ByRef taskInfo As ScheduledTaskSettings) As Boolean
		Return LoadExistingSchedule(taskName, taskInfo)
	End Function

	Private Function LoadExistingSchedule(ByRef taskName As String, ByRef taskInfo As ScheduledTaskSettings) As Boolean
		
		' Under Resume Next, a failing assignment is skipped and loading goes on, so the result
		' can still be True with some controls unfilled.
		On Error Resume Next
		
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
		' Each early exit restores the cursor, because the wait cursor stays until it is reset.
		LoadExistingSchedule = LoadDefaultSchedule(taskInfo)
		If LoadExistingSchedule = False Then
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
			Exit Function
		End If
		
		Err.Clear()
		' Existence is checked before the read. When the task is missing, only the name and run-as
		' fields are filled, and the task is marked for re-creation.
		Dim isExists As Boolean = DatabaseHelper.IsTaskExists(taskName)
		LoadExistingSchedule = PowerExportForm.ReadTaskDetails(taskName, taskInfo)
		If LoadExistingSchedule = False Then
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
			Exit Function
		End If
		taskInfo.m_blnIsReCreated = Not isExists
		
		
		TxtTaskName.Text = taskInfo.m_strTaskName
		
		txtRunas.Text = taskInfo.m_strRunAs
		If isExists Then
			' Types 0 to 2 map straight to list indexes. Monthly-by-date (2) and
			' monthly-by-weekday (3) share the single "Monthly" entry, so every type from 3 up
			' moves down one: 3 gives 2, 4 gives 3 (Once), 7 gives 6 (When idle).
			cboScheduleTask.SelectedIndex = IIf(taskInfo.m_lScheduleType < 3, taskInfo.m_lScheduleType, taskInfo.m_lScheduleType - 1)
			Select Case cboScheduleTask.Text
				Case "Daily"
					UDDay.Value = taskInfo.m_varvnInterval
				Case "Weekly"
					UDWeek.Value = taskInfo.m_varvnInterval
					' A box is checked when its caption, uppercased and without the access-key
					' ampersand, appears anywhere in the day string. For example, "&Mon" is looked
					' up as "MON".
					chkday0.CheckState = IIf(InStr(taskInfo.m_varvmsMax, UCase(Replace(chkday0.Text, "&", ""))) > 0, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
					chkday1.CheckState = IIf(InStr(taskInfo.m_varvmsMax, UCase(Replace(chkday1.Text, "&", ""))) > 0, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
					chkday2.CheckState = IIf(InStr(taskInfo.m_varvmsMax, UCase(Replace(chkday2.Text, "&", ""))) > 0, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
					chkday3.CheckState = IIf(InStr(taskInfo.m_varvmsMax, UCase(Replace(chkday3.Text, "&", ""))) > 0, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
					chkday4.CheckState = IIf(InStr(taskInfo.m_varvmsMax, UCase(Replace(chkday4.Text, "&", ""))) > 0, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
					chkday5.CheckState = IIf(InStr(taskInfo.m_varvmsMax, UCase(Replace(chkday5.Text, "&", ""))) > 0, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
					chkday6.CheckState = IIf(InStr(taskInfo.m_varvmsMax, UCase(Replace(chkday6.Text, "&", ""))) > 0, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
				Case "Monthly"
					If taskInfo.m_lScheduleType = 2 Then
						OptDay.Checked = True
						' The handler is called directly so the dependent controls update even if
						' the option was already checked and no change event fires.
						Call OnMonthlyCheckedChanged(OptDay, New System.EventArgs())
						UDMonthDay.Value = taskInfo.m_varvnInterval
					Else
						OptThe.Checked = True
						Call OnDayCheckedChanged(OptThe, New System.EventArgs())
						' The stored week number and weekday are used directly as list indexes.
						cboWeek.SelectedIndex = taskInfo.m_lRunWeek
						cboday.SelectedIndex = taskInfo.m_lWeekDays
					End If
				Case "Once"
					DtpOnce.Value = taskInfo.m_strStartDate
				Case "At System startup", "At Logon" 'start up logon
				Case "When idle" 'idle
					UDMin.Value = taskInfo.m_varvnInterval
			End Select
			
			' Indexes 0 to 3 are Daily, Weekly, Monthly and Once, the types that carry a start
			' date and time.
			Select Case cboScheduleTask.SelectedIndex
				Case 0, 1, 2, 3 'date
					dtpStartTime.Value = "#" & taskInfo.m_strStartDate & " " & taskInfo.m_strStartTime & "#"
			End Select
		End If
		
		LoadExistingSchedule = True
		
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
		
		
	End Function
	
	''' <summary>
	''' Controls shared by every type follow the flag. Only the controls belonging to the currently
	''' selected schedule type are changed beyond that.
	''' </summary>
End Class
End Namespace
