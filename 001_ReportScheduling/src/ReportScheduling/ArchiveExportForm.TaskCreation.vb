' Handles the scheduling side of the archive export form. It fills the schedule controls from
' stored defaults and fixed starting values, validates the task name and chosen schedule, and
' turns the control state into fields of the shared _scheduleInfo object before DatabaseHelper
' saves it as a task. _scheduleInfo is written by SaveSchedule and by the Run As text handler, and
' its selected months are read during validation. Key handlers restrict task-name characters and
' let Enter add a folder.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports NTFSAuditorCommon
Namespace ReportScheduling
Partial Friend Class ArchiveExportForm
    Inherits System.Windows.Forms.Form

    Private Sub SaveScheduledReport(ByRef mszReportName As String, ByRef blnSend As Boolean, ByRef blnisBothReports As Boolean, Optional ByRef mszFileName As String = "", Optional ByRef mvTitle As Object = Nothing)
        ' Passes the form together with its _exportOptions and _defaultPrinter on to
        ' DatabaseHelper, along with every caller argument by reference.
        DatabaseHelper.SaveScheduledReport(Me, _exportOptions, _defaultPrinter, mszReportName, blnSend, blnisBothReports, mszFileName, mvTitle)
    End Sub
    Private Function LoadDefaultSchedule(ByRef o As ScheduledTaskSettings) As Boolean
        Dim blnDefaults As Boolean
        ' The helper fills o, and its Boolean is what this function returns. The result does not
        ' report whether the controls loaded.
        blnDefaults = DatabaseHelper.GetDefaultSchedule(o)
        'Setup
        txtRunas.Text = o.m_strRunAs
        dtpStartTime.Value = o.m_strStartTime
        'Schedule
        cboScheduleTask.SelectedIndex = 0
        UDDay.Value = 1
        UDWeek.Value = 1
        ClearDayChecks()
        chkday0.CheckState = System.Windows.Forms.CheckState.Checked
        OptDay.Checked = True
        ' Runs the monthly option handler directly with OptDay as sender, so its work happens
        ' during loading.
        OnMonthlyCheckedChanged(OptDay, New System.EventArgs())
        UDMonthDay.Value = 1
        cboWeek.SelectedIndex = 0
        cboday.SelectedIndex = 0
        DtpOnce.Value = Now
        UDMin.Value = 10
        LoadDefaultSchedule = blnDefaults
    End Function
    Private Function SaveSchedule(ByRef MSZTaskName As String) As Boolean

' Any failing statement is skipped. If SaveTask itself raises, the assignment is skipped and the
' False set below is returned.
On Error Resume Next

        Dim sWeekDay As String
        Dim sVarTemp As Object
        Err.Clear()
        SaveSchedule = False
        ' Empty Run As text leaves the previous account in _scheduleInfo.
        If txtRunas.Text <> "" Then
            _scheduleInfo.m_strRunAs = Trim(txtRunas.Text)
        End If
        ' Chooses by displayed text and maps each entry to a type code from 0 to 7. Text outside
        ' these cases leaves the type unchanged.
        Select Case cboScheduleTask.Text
            Case "Daily"
                _scheduleInfo.m_lScheduleType = 0
                _scheduleInfo.m_varvnInterval = UDDay.Value
            Case "Weekly"
                sWeekDay = ""
                sVarTemp = DatabaseHelper.GetWeekDayNames()
                If Not IsNothing(sVarTemp) Then
                    ' Appends the helper's name at the same index as each checked box, each
                    ' followed by " | ".
                    If chkday0.CheckState = System.Windows.Forms.CheckState.Checked Then sWeekDay = sWeekDay & sVarTemp(0) & " | "
                    If chkday1.CheckState = System.Windows.Forms.CheckState.Checked Then sWeekDay = sWeekDay & sVarTemp(1) & " | "
                    If chkday2.CheckState = System.Windows.Forms.CheckState.Checked Then sWeekDay = sWeekDay & sVarTemp(2) & " | "
                    If chkday3.CheckState = System.Windows.Forms.CheckState.Checked Then sWeekDay = sWeekDay & sVarTemp(3) & " | "
                    If chkday4.CheckState = System.Windows.Forms.CheckState.Checked Then sWeekDay = sWeekDay & sVarTemp(4) & " | "
                    If chkday5.CheckState = System.Windows.Forms.CheckState.Checked Then sWeekDay = sWeekDay & sVarTemp(5) & " | "
                    If chkday6.CheckState = System.Windows.Forms.CheckState.Checked Then sWeekDay = sWeekDay & sVarTemp(6) & " | "
                    sVarTemp = Nothing
                End If
                ' Drops the final " | " and upper-cases the result, so "a | b | " becomes "A | B".
                ' With nothing appended the length is -3, Left raises, and the skipped assignment
                ' leaves an empty string.
                sWeekDay = UCase(VB.Left(sWeekDay, Len(sWeekDay) - 3))
                _scheduleInfo.m_lScheduleType = 1
                _scheduleInfo.m_varvnInterval = UDWeek.Value
                _scheduleInfo.m_varvmsMax = sWeekDay
            Case "Monthly"
                ' Day-of-month mode stores type 2 with the day as interval. Otherwise type 3
                ' stores the week and weekday as combo positions.
                If OptDay.Checked Then
                    _scheduleInfo.m_lScheduleType = 2
                    _scheduleInfo.m_varvnInterval = UDMonthDay.Value
                Else
                    _scheduleInfo.m_lScheduleType = 3
                    _scheduleInfo.m_lRunWeek = cboWeek.SelectedIndex
                    _scheduleInfo.m_lWeekDays = cboday.SelectedIndex
                End If
            Case "Once"
                _scheduleInfo.m_lScheduleType = 4
                _scheduleInfo.m_strStartDate = DtpOnce.Value
            Case "At System startup"
                _scheduleInfo.m_lScheduleType = 5
            Case "At Logon"
                _scheduleInfo.m_lScheduleType = 6
            Case "When idle"
                _scheduleInfo.m_lScheduleType = 7
                _scheduleInfo.m_varvnInterval = UDMin.Value
        End Select
        ' Chooses by position, not text. Entries 0 to 3 store the start time as "hh:mm"; for
        ' example 9:05 gives "09:05".
        Select Case cboScheduleTask.SelectedIndex
            Case 0, 1, 2, 3
                _scheduleInfo.m_strStartTime = VB6.Format(dtpStartTime.Value, "hh:mm")
        End Select
        SaveSchedule = DatabaseHelper.SaveTask(MSZTaskName, _scheduleInfo)
    End Function
    Private Function ValidateTaskInput(ByVal MSZTaskName As String, ByVal mszModetoCheck As String) As Boolean
        Dim mszDays As String
        ValidateTaskInput = False
        ' The name is checked only in Create mode. A rejected name moves focus to the name box
        ' when it can take focus.
        If mszModetoCheck = "Create" Then
            If Not DatabaseHelper.IsTaskNameValid(MSZTaskName, mszModetoCheck) Then
                If TxtTaskName.Enabled And TxtTaskName.Visible Then
                    TxtTaskName.Focus()
                End If
                Exit Function
            End If
        End If
        Select Case cboScheduleTask.Text
            Case "Monthly"
                If OptDay.Checked Then
                    ' For monthly by day, the day must suit the months already held in
                    ' _scheduleInfo.
                    If Not DatabaseHelper.ValidDayofMonth(CStr(_scheduleInfo.m_varMonthsSel), UDMonthDay.Value) Then Exit Function
                End If
            Case "Weekly"
                mszDays = ""
                If chkday0.CheckState = System.Windows.Forms.CheckState.Checked Then mszDays = mszDays & VB.Left(chkday0.Text, 3) & ", "
                If chkday1.CheckState = System.Windows.Forms.CheckState.Checked Then mszDays = mszDays & VB.Left(chkday1.Text, 3) & ", "
                If chkday2.CheckState = System.Windows.Forms.CheckState.Checked Then mszDays = mszDays & VB.Left(chkday2.Text, 3) & ", "
                If chkday3.CheckState = System.Windows.Forms.CheckState.Checked Then mszDays = mszDays & VB.Left(chkday3.Text, 3) & ", "
                If chkday4.CheckState = System.Windows.Forms.CheckState.Checked Then mszDays = mszDays & VB.Left(chkday4.Text, 3) & ", "
                If chkday5.CheckState = System.Windows.Forms.CheckState.Checked Then mszDays = mszDays & VB.Left(chkday5.Text, 3) & ", "
                If chkday6.CheckState = System.Windows.Forms.CheckState.Checked Then mszDays = mszDays & VB.Left(chkday6.Text, 3) & ", "
                ' The built day list only matters for emptiness. A weekly task needs at least one
                ' checked day.
                If mszDays = "" Then
                    MsgBox("Invalid weekly task. Ensure one or more days are checked", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                    Exit Function
                End If
        End Select
        ValidateTaskInput = True
    End Function
    Private Sub HandleTreeNodeSelect(ByRef bTab As Short, ByVal mNode As System.Windows.Forms.TreeNode)
        ' Node events are ignored while the form is loading.
        If _isLoading = True Then
            Exit Sub
        End If
        If bTab = 0 Then
        ElseIf bTab = 1 Then
        End If
    End Sub
    Private Sub HandleTreeNodeCheck(ByRef bTab As Short, ByVal mNode As System.Windows.Forms.TreeNode)
        If _isLoading = True Then
            Exit Sub
        End If
        If bTab = 0 Then
        End If
    End Sub
    Private Sub UpdateAddFolderButton(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtFolderPath.TextChanged
        ' Add Folder is enabled only when the path holds something besides spaces.
        cmdAddFolder.Enabled = (VB.Len(VB.Trim(txtFolderPath.Text)) <> 0)
    End Sub
    Private Sub HandleFolderPathKeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtFolderPath.KeyPress
        Dim KeyAscii As Short = VB.Asc(eventArgs.KeyChar)
        ' Enter runs the Add Folder action as a button click would. The key itself is not
        ' suppressed.
        If KeyAscii = 13 Then
            AddFolderFromPath(cmdAddFolder, New System.EventArgs())
        End If
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then eventArgs.Handled = True
    End Sub
    Private Sub MaskPasswordOnChange(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtRunas.TextChanged
        ' Any edit to the account overwrites the stored password with ".", so an earlier password
        ' does not stay in _scheduleInfo for the changed text.
        If Not _scheduleInfo Is Nothing Then
            _scheduleInfo.m_strPassword = "."
        End If
    End Sub
    Private Sub FilterTaskNameKeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles TxtTaskName.KeyPress
        Dim KeyAscii As Short = VB.Asc(eventArgs.KeyChar)
        Dim i As String
        i = UCase(Chr(KeyAscii))
        ' Backspace (8) and space (32) always pass. Other keys pass only as letters of either
        ' case, digits or underscore. For example "-" becomes 0 and is marked handled, so it never
        ' reaches the box, while "a" passes unchanged because only the test uses the upper-cased
        ' copy.
        Select Case KeyAscii
            Case 8
            Case 32
            Case Else
                If (i < "A" Or i > "Z") Then
                    If (i < "0" Or i > "9") Then
                        If i <> "_" Then
                            KeyAscii = 0
                        End If
                    End If
                End If
        End Select
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then eventArgs.Handled = True
    End Sub
End Class
End Namespace
