' Reads one job from a COM job scheduler into a ScheduledTaskSettings object, shows its trigger in
' the form's schedule controls, and can lock or unlock those controls. LoadTaskIntoForm calls
' InitializeTaskInfo, then the DatabaseHelper.IsTaskExists check, then ReadTaskDetails, and fills
' the schedule controls only when that check returned True. ReadTaskDetails uses
' ConvertScheduleDate for one-time triggers. Each function runs under On Error Resume Next, so a
' failing call is skipped and the next step still runs.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility

Namespace ReportScheduling
Partial Friend Class PowerExportForm
	Inherits System.Windows.Forms.Form

	Private Function LoadTaskIntoForm(ByRef taskName As String, ByRef taskInfo As ScheduledTaskSettings) As Boolean
		
		' Any failing control assignment below is skipped, and the function still reaches the
		' final True assignment.
		On Error Resume Next
		
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
		LoadTaskIntoForm = InitializeTaskInfo(taskInfo)
		If LoadTaskIntoForm = False Then
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
			Exit Function
		End If
		
		Err.Clear()
		Dim isExists As Boolean = DatabaseHelper.IsTaskExists(taskName)
		LoadTaskIntoForm = ReadTaskDetails(taskName, taskInfo)
		If LoadTaskIntoForm = False Then
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
			Exit Function
		End If
		' The settings are flagged as re-created exactly when the database check returned False.
		taskInfo.m_blnIsReCreated = Not isExists
		
		
		TxtTaskName.Text = taskInfo.m_strTaskName
		
		txtRunas.Text = taskInfo.m_strRunAs
		If isExists Then
			' Schedule types 2 and 3 share the single "Monthly" entry, so types above 2 shift down
			' one index: type 3 gives index 2, type 4 gives 3, and type 7 gives 6.
			cboScheduleTask.SelectedIndex = IIf(taskInfo.m_lScheduleType < 3, taskInfo.m_lScheduleType, taskInfo.m_lScheduleType - 1)
			Select Case cboScheduleTask.Text
				Case "Daily"
					UDDay.Value = taskInfo.m_varvnInterval
				Case "Weekly"
					UDWeek.Value = taskInfo.m_varvnInterval
					' A day box is ticked when its caption, upper-cased and stripped of the "&"
					' accelerator, appears anywhere in m_varvmsMax; InStr matches substrings, not
					' whole tokens.
					chkday0.CheckState = IIf(InStr(taskInfo.m_varvmsMax, UCase(Replace(chkday0.Text, "&", ""))) > 0, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
					chkday1.CheckState = IIf(InStr(taskInfo.m_varvmsMax, UCase(Replace(chkday1.Text, "&", ""))) > 0, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
					chkday2.CheckState = IIf(InStr(taskInfo.m_varvmsMax, UCase(Replace(chkday2.Text, "&", ""))) > 0, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
					chkday3.CheckState = IIf(InStr(taskInfo.m_varvmsMax, UCase(Replace(chkday3.Text, "&", ""))) > 0, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
					chkday4.CheckState = IIf(InStr(taskInfo.m_varvmsMax, UCase(Replace(chkday4.Text, "&", ""))) > 0, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
					chkday5.CheckState = IIf(InStr(taskInfo.m_varvmsMax, UCase(Replace(chkday5.Text, "&", ""))) > 0, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
					chkday6.CheckState = IIf(InStr(taskInfo.m_varvmsMax, UCase(Replace(chkday6.Text, "&", ""))) > 0, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
				Case "Monthly"
					' Type 2 is the by-date variant; the Else branch covers type 3, by day of
					' week.
					If taskInfo.m_lScheduleType = 2 Then
						OptDay.Checked = True
						' The change handler is called directly so the monthly controls it affects
						' are updated before the day value is written.
						Call OnScheduleDayChecked(OptDay, New System.EventArgs())
						UDMonthDay.Value = taskInfo.m_varvnInterval
					Else
						OptThe.Checked = True
						Call OnMonthlyOptionChanged(OptThe, New System.EventArgs())
						cboWeek.SelectedIndex = taskInfo.m_lRunWeek
						cboday.SelectedIndex = taskInfo.m_lWeekDays
					End If
				Case "Once"
					DtpOnce.Value = taskInfo.m_strStartDate
				Case "At System startup", "At Logon" 'start up logon
				Case "When idle" 'idle
					UDMin.Value = taskInfo.m_varvnInterval
			End Select
			
			' By the mapping above, indices 0 to 3 are the Daily, Weekly, Monthly and Once
			' entries, the only ones that carry a start date and time.
			Select Case cboScheduleTask.SelectedIndex
				Case 0, 1, 2, 3 'date
					dtpStartTime.Value = "#" & taskInfo.m_strStartDate & " " & taskInfo.m_strStartTime & "#"
			End Select
		End If
		
		LoadTaskIntoForm = True
		
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
		
		
	End Function
	
	''' <summary>
	''' Returns False when taskInfo is Nothing, or when creating or configuring the scheduler object
	''' raises an error. After that error the function does not exit, so the later calls on oTask
	''' also fail and are skipped.
	''' </summary>
	Friend Shared Function ReadTaskDetails(ByRef taskName As String, ByRef taskInfo As ScheduledTaskSettings) As Boolean
		
		Dim oTask As Object
		Dim oExec As Object
		Dim vntEndDate, varTaskTrigger As Object
		Dim varRunWeek, varWeek, varMonths As Object
		Dim varRepeatCnt, varRepeatDur As Object
		
		
		On Error Resume Next
		
		ReadTaskDetails = True
		
		If taskInfo Is Nothing Then
			ReadTaskDetails = False
			Exit Function
		End If
		
		Err.Clear()
		oTask = CreateObject("NTFSSecAudScheduleMgr.JobScheduler", "")
		oTask.ScheduleHandle = "NTFSSecAudScheduleMgrLIB_1286"
		
		If (Err.Number <> 0) Then
			NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "ModGlob", "GetTaskDetails")
			Err.Clear()
			ReadTaskDetails = False
		End If
		
		taskInfo.m_strTaskName = taskName
		
		oExec = oTask.Job(taskName)
		
		' Only the first schedule (index 1) of the job is read.
		varTaskTrigger = oExec.Schedule(1)
		
		taskInfo.m_strRunAs = oExec.Account
		
		taskInfo.m_lScheduleType = varTaskTrigger.ScheduleType
		Select Case varTaskTrigger.ScheduleType
			Case 0 'daily
				Call varTaskTrigger.GetDaysInterval(taskInfo.m_varvnInterval)
			Case 1 'weekly
				Call varTaskTrigger.GetWeekInfo(varWeek, varMonths)
				taskInfo.m_varvnInterval = varWeek
				taskInfo.m_varvmsMax = varMonths
			Case 2 'monthly, by date
				Call varTaskTrigger.GetMonthlyDateInfo(varWeek, varMonths)
				taskInfo.m_varvnInterval = varWeek
				taskInfo.m_varMonthsSel = varMonths
			Case 3 'monthly, by day of week
				Call varTaskTrigger.GetMonthlyDOWInfo(varRunWeek, varWeek, varMonths)
				taskInfo.m_lRunWeek = varRunWeek
				taskInfo.m_lWeekDays = varWeek
				taskInfo.m_varMonthsSel = varMonths
			Case 4 'once
				' One-time triggers store their date in converted form. The condition in the next
				' Select keeps this value from being overwritten with the MM/dd/yyyy form.
				taskInfo.m_strStartDate = ConvertScheduleDate(varTaskTrigger.StartDate)
			Case 5, 6 'start up logon
			Case 7 'idle
				Call oExec.GetTaskIdleTime(varWeek, varMonths)
				taskInfo.m_varvnInterval = varWeek
				taskInfo.m_varvmsMax = varMonths
		End Select
		
		Select Case varTaskTrigger.ScheduleType
			Case 0, 1, 2, 3, 4
				
				If varTaskTrigger.ScheduleType <> 4 Then taskInfo.m_strStartDate = VB6.Format(varTaskTrigger.StartDate, "MM/dd/yyyy")
				taskInfo.m_strEndDate = VB6.Format(varTaskTrigger.EndDate, "MM/dd/yyyy")
				taskInfo.m_strStartTime = varTaskTrigger.StartTime
				
				' An empty EndDate string means the trigger has no end date.
				taskInfo.m_blnEndDate = (varTaskTrigger.EndDate <> "")
				
				' The three out slots are cleared so that a slot GetRepeatTask leaves unfilled
				' converts to 0 through CInt.
				varRepeatCnt = Nothing
				varRepeatDur = Nothing
				vntEndDate = Nothing
				varTaskTrigger.GetRepeatTask(varRepeatCnt, varRepeatDur, vntEndDate)
				taskInfo.m_varRepeatCnt = CInt(varRepeatCnt)
				taskInfo.m_varRepeatDur = CInt(varRepeatDur)
				' The third value is the flag SaveTask gave SetRepeatTask (stop at the end of the duration).
				taskInfo.m_lRepeatFlag = CInt(vntEndDate)
				
				' Repetition counts as enabled only when both the count and the duration are
				' non-zero.
				taskInfo.m_blnRepeat = ((taskInfo.m_varRepeatCnt <> 0) And (taskInfo.m_varRepeatDur <> 0))
			' Startup, logon and idle triggers carry no end date or repetition.
			Case Else
				taskInfo.m_blnEndDate = False
				taskInfo.m_blnRepeat = False
		End Select
		
		varTaskTrigger = Nothing
		oExec = Nothing
		oTask = Nothing
		oTask = Nothing
		
	End Function
	
	''' <summary>
	''' Parses a month/day/year string split by "/", and falls back to "-" when the "/" parse raises
	''' an error. It returns day-MonthName-year, so "03/07/2024" gives "7-March-2024" and
	''' "12-25-2023" gives "25-December-2023".
	''' </summary>
	Friend Shared Function ConvertScheduleDate(ByVal strDate As String) As String
		
		Dim mth As Short
		Dim dy As Short
		Dim yr As Short
		
		On Error Resume Next
		
		Err.Clear()
		' With no "/" present, InStr returns 0 and Mid gets a length of -1, which raises the error
		' that selects the "-" branch.
		mth = CShort(Mid(strDate, 1, InStr(strDate, "/") - 1))
		
		If Err.Number <> 0 Then
			Err.Clear()
			mth = CShort(Mid(strDate, 1, InStr(strDate, "-") - 1))
			If Err.Number = 0 Then
				strDate = Mid(strDate, InStr(strDate, "-") + 1)
				dy = CShort(Mid(strDate, 1, InStr(strDate, "-") - 1))
				strDate = Mid(strDate, InStr(strDate, "-") + 1)
				yr = CShort(strDate)
			End If
		Else
			strDate = Mid(strDate, InStr(strDate, "/") + 1)
			dy = CShort(Mid(strDate, 1, InStr(strDate, "/") - 1))
			strDate = Mid(strDate, InStr(strDate, "/") + 1)
			yr = CShort(strDate)
		End If
		
		ConvertScheduleDate = CStr(dy) & "-" & MonthName(mth, False) & "-" & CStr(yr)
		
	End Function
	
	''' <summary>
	''' With no argument the controls are enabled. Text boxes and combos also switch between the
	''' Window and Control system colours, so disabled fields look greyed.
	''' </summary>
	Private Sub SetControlsEnabled(Optional ByVal blnTemp As Boolean = True)
		
		TxtTaskName.Enabled = blnTemp
		TxtTaskName.BackColor = System.Drawing.ColorTranslator.FromOle(CInt(IIf(TxtTaskName.Enabled, System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Window), System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Control))))
		cboScheduleTask.Enabled = blnTemp
		cboScheduleTask.BackColor = System.Drawing.ColorTranslator.FromOle(CInt(IIf(cboScheduleTask.Enabled, System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Window), System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Control))))
		cmdAdvanced.Enabled = blnTemp
		dtpStartTime.Enabled = blnTemp
		FrmScheduleInfo0.Enabled = blnTemp
		FrmScheduleInfo1.Enabled = blnTemp
		FrmScheduleInfo2.Enabled = blnTemp
		FrmScheduleInfo3.Enabled = blnTemp
		FrmScheduleInfo4.Enabled = blnTemp
		
		' Only the controls for the currently selected schedule type are toggled, so switching
		' type afterwards leaves the other groups in their earlier state.
		Select Case cboScheduleTask.Text
			Case "Daily"
				UDDay.Enabled = blnTemp
			Case "Weekly"
				UDWeek.Enabled = blnTemp
				chkday0.Enabled = blnTemp
				chkday1.Enabled = blnTemp
				chkday2.Enabled = blnTemp
				chkday3.Enabled = blnTemp
				chkday4.Enabled = blnTemp
				chkday5.Enabled = blnTemp
				chkday6.Enabled = blnTemp
			Case "When idle" 'idle
				UDMin.Enabled = blnTemp
			Case "Monthly" 'monthly
				OptDay.Enabled = blnTemp
				OptThe.Enabled = blnTemp
				UDMonthDay.Enabled = blnTemp
				cboWeek.Enabled = blnTemp
				' The colour is copied from cboScheduleTask, so it relies on that combo's colour
				' being set above first.
				cboWeek.BackColor = cboScheduleTask.BackColor
				cboday.Enabled = blnTemp
				cboday.BackColor = cboScheduleTask.BackColor
				cmdMonths.Enabled = blnTemp
			Case "Once" 'Once
				DtpOnce.Enabled = blnTemp
		End Select
		
	End Sub
End Class
End Namespace
