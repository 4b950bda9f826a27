' Fills the schedule page from the default schedule, checks it, and turns it into the task
' settings that are saved. InitializeTaskInfo loads DatabaseHelper.GetDefaultSchedule into the
' settings and resets the controls. ValidateTaskName checks the task name and the chosen schedule.
' CreateScheduledTask then reads the controls into the shared _advancedTaskInfo and passes it to
' DatabaseHelper.SaveTask. It writes only the fields of the chosen schedule type, so the other
' fields of _advancedTaskInfo keep whatever they held before.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports NTFSAuditorCommon
Namespace ReportScheduling
''' <summary>
''' Schedule page of the Power Export wizard: default schedule, validation and saving of the
''' task. Its sibling ArchiveExportForm holds the same procedures as LoadDefaultSchedule,
''' ValidateTaskInput and SaveSchedule; these are those, on this form's controls
''' and its _advancedTaskInfo.
''' </summary>
Partial Friend Class PowerExportForm
    ''' <summary>
    ''' The default schedule (DatabaseHelper.GetDefaultSchedule) into the task settings, and the
    ''' schedule controls reset to a daily task; the result is GetDefaultSchedule's.
    ''' </summary>
    Private Function InitializeTaskInfo(ByRef o As ScheduledTaskSettings) As Boolean
        Dim blnDefaults As Boolean
        ' The caller gets this result back; any later failure while resetting the controls does
        ' not change it.
        blnDefaults = DatabaseHelper.GetDefaultSchedule(o)
        txtRunas.Text = o.m_strRunAs
        ' The start time shown comes from the default settings, not from the current clock.
        dtpStartTime.Value = o.m_strStartTime
        cboScheduleTask.SelectedIndex = 0
        UDDay.Value = 1
        UDWeek.Value = 1
        ' Day 0 is the only weekday ticked by default, so a switch to Weekly is valid at once.
        chkday0.CheckState = System.Windows.Forms.CheckState.Checked
        chkday1.CheckState = System.Windows.Forms.CheckState.Unchecked
        chkday2.CheckState = System.Windows.Forms.CheckState.Unchecked
        chkday3.CheckState = System.Windows.Forms.CheckState.Unchecked
        chkday4.CheckState = System.Windows.Forms.CheckState.Unchecked
        chkday5.CheckState = System.Windows.Forms.CheckState.Unchecked
        chkday6.CheckState = System.Windows.Forms.CheckState.Unchecked
        OptDay.Checked = True
        ' Calling the handler directly makes the day option's dependent controls follow the reset
        ' state without waiting for an event.
        OnScheduleDayChecked(OptDay, New System.EventArgs())
        UDMonthDay.Value = 1
        cboWeek.SelectedIndex = 0
        cboday.SelectedIndex = 0
        DtpOnce.Value = Now
        ' The idle wait used by a "When idle" task starts at 10 minutes.
        UDMin.Value = 10
        Return blnDefaults
    End Function

    ''' <summary>New task: the default schedule (InitializeTaskInfo).</summary>
    Private Sub InitDefaultSchedule(ByRef o As ScheduledTaskSettings)
        ' The True or False from GetDefaultSchedule is dropped here, so a new task opens with the
        ' reset controls either way.
        InitializeTaskInfo(o)
    End Sub

    Private Function CreateScheduledTask(ByRef MSZTaskName As String) As Boolean

' From here on, a failing statement is skipped and the next one runs. The result stays False
' unless SaveTask is reached and returns True.
On Error Resume Next

        Dim sWeekDay As String
        Dim sVarTemp As Object
        Err.Clear()
        CreateScheduledTask = False
        ' An empty Run As box keeps the account already held in _advancedTaskInfo.
        If txtRunas.Text <> "" Then
            _advancedTaskInfo.m_strRunAs = Trim(txtRunas.Text)
        End If
        ' The schedule is chosen by the combo's visible text, so these strings must match the list
        ' items exactly. The numbers stored are the SCHEDULE_TYPE values.
        Select Case cboScheduleTask.Text
            Case "Daily"
                _advancedTaskInfo.m_lScheduleType = 0
                _advancedTaskInfo.m_varvnInterval = UDDay.Value
            Case "Weekly"
                sWeekDay = ""
                sVarTemp = DatabaseHelper.GetWeekDayNames()
                If Not IsNothing(sVarTemp) Then
                    ' The index of each day box matches the index of the name taken from
                    ' GetWeekDayNames. Each ticked day adds its name followed by " | ".
                    If chkday0.CheckState = System.Windows.Forms.CheckState.Checked Then sWeekDay = sWeekDay & sVarTemp(0) & " | "
                    If chkday1.CheckState = System.Windows.Forms.CheckState.Checked Then sWeekDay = sWeekDay & sVarTemp(1) & " | "
                    If chkday2.CheckState = System.Windows.Forms.CheckState.Checked Then sWeekDay = sWeekDay & sVarTemp(2) & " | "
                    If chkday3.CheckState = System.Windows.Forms.CheckState.Checked Then sWeekDay = sWeekDay & sVarTemp(3) & " | "
                    If chkday4.CheckState = System.Windows.Forms.CheckState.Checked Then sWeekDay = sWeekDay & sVarTemp(4) & " | "
                    If chkday5.CheckState = System.Windows.Forms.CheckState.Checked Then sWeekDay = sWeekDay & sVarTemp(5) & " | "
                    If chkday6.CheckState = System.Windows.Forms.CheckState.Checked Then sWeekDay = sWeekDay & sVarTemp(6) & " | "
                    sVarTemp = Nothing
                End If
                ' Cutting the last three characters removes the final " | ". For example, with two
                ' days ticked the text "X | Y | " becomes "X | Y", which is then upper-cased.
                ' ValidateTaskName rejects a weekly task with no day ticked.
                sWeekDay = UCase(VB.Left(sWeekDay, Len(sWeekDay) - 3))
                _advancedTaskInfo.m_lScheduleType = 1
                _advancedTaskInfo.m_varvnInterval = UDWeek.Value
                _advancedTaskInfo.m_varvmsMax = sWeekDay
            Case "Monthly"
                ' The day option keeps a fixed day of the month (type 2). The other option keeps
                ' an nth weekday (type 3), using the two combo indexes.
                If OptDay.Checked Then
                    _advancedTaskInfo.m_lScheduleType = 2
                    _advancedTaskInfo.m_varvnInterval = UDMonthDay.Value
                Else
                    _advancedTaskInfo.m_lScheduleType = 3
                    _advancedTaskInfo.m_lRunWeek = cboWeek.SelectedIndex
                    _advancedTaskInfo.m_lWeekDays = cboday.SelectedIndex
                End If
            Case "Once"
                _advancedTaskInfo.m_lScheduleType = 4
                _advancedTaskInfo.m_strStartDate = DtpOnce.Value
            Case "At System startup"
                _advancedTaskInfo.m_lScheduleType = 5
            Case "At Logon"
                _advancedTaskInfo.m_lScheduleType = 6
            Case "When idle"
                _advancedTaskInfo.m_lScheduleType = 7
                _advancedTaskInfo.m_varvnInterval = UDMin.Value
        End Select
        ' This relies on the list order Daily, Weekly, Monthly, Once for indexes 0 to 3. Startup,
        ' logon and idle tasks keep whatever start time _advancedTaskInfo already held.
        Select Case cboScheduleTask.SelectedIndex
            Case 0, 1, 2, 3
                _advancedTaskInfo.m_strStartTime = VB6.Format(dtpStartTime.Value, "hh:mm")
        End Select
        CreateScheduledTask = DatabaseHelper.SaveTask(MSZTaskName, _advancedTaskInfo)
    End Function
    Private Function ValidateTaskName(ByVal MSZTaskName As String, ByVal mszModetoCheck As String) As Boolean
        Dim mszDays As String
        ValidateTaskName = False
        ' The name is checked only when a task is being created. An edited task keeps its name.
        If mszModetoCheck = "Create" Then
            If Not DatabaseHelper.IsTaskNameValid(MSZTaskName, mszModetoCheck) Then
                ' Focus is moved only to a text box the user can actually reach.
                If TxtTaskName.Enabled And TxtTaskName.Visible Then
                    TxtTaskName.Focus()
                End If
                Exit Function
            End If
        End If
        Select Case cboScheduleTask.Text
            Case "Monthly"
                If OptDay.Checked Then
                    ' The day is validated against the months held in _advancedTaskInfo, not against
                    ' any control on this form.
                    If Not DatabaseHelper.ValidDayofMonth(CStr(_advancedTaskInfo.m_varMonthsSel), UDMonthDay.Value) Then Exit Function
                End If
            Case "Weekly"
                mszDays = ""
                ' The day list is built from the first three letters of each ticked box's caption.
                ' The check below fails only when no box is ticked.
                If chkday0.CheckState = System.Windows.Forms.CheckState.Checked Then mszDays = mszDays & VB.Left(chkday0.Text, 3) & ", "
                If chkday1.CheckState = System.Windows.Forms.CheckState.Checked Then mszDays = mszDays & VB.Left(chkday1.Text, 3) & ", "
                If chkday2.CheckState = System.Windows.Forms.CheckState.Checked Then mszDays = mszDays & VB.Left(chkday2.Text, 3) & ", "
                If chkday3.CheckState = System.Windows.Forms.CheckState.Checked Then mszDays = mszDays & VB.Left(chkday3.Text, 3) & ", "
                If chkday4.CheckState = System.Windows.Forms.CheckState.Checked Then mszDays = mszDays & VB.Left(chkday4.Text, 3) & ", "
                If chkday5.CheckState = System.Windows.Forms.CheckState.Checked Then mszDays = mszDays & VB.Left(chkday5.Text, 3) & ", "
                If chkday6.CheckState = System.Windows.Forms.CheckState.Checked Then mszDays = mszDays & VB.Left(chkday6.Text, 3) & ", "
                If mszDays = "" Then
                    MsgBox("Invalid weekly task. Ensure one or more days are checked", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                    Exit Function
                End If
        End Select
        ' True is reached only after every check for the chosen schedule has passed. Schedule
        ' types other than Monthly and Weekly have no checks here.
        ValidateTaskName = True
    End Function
End Class
End Namespace
