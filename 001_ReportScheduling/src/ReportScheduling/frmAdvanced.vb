Namespace ReportScheduling
''' <summary>
''' Advanced schedule options of a task: start date, optional end date and repetition (every N
''' minutes for a duration in minutes, optionally stopping a run still going at the end). OK writes
''' them into m_AdvTaskInfo; CreateScheduledTask hands them to the job scheduler.
''' </summary>
Friend Class frmAdvanced
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set by the caller before ShowDialog. Load reads it and OK writes it. When it is Nothing, the
    ''' dialog shows its defaults and still returns OK without storing anything.
    ''' </summary>
    Public m_AdvTaskInfo As ScheduledTaskSettings
    Friend WithEvents dtpStartDate As New DateTimePicker With {.Format = DateTimePickerFormat.Short}
    Friend WithEvents chkEndDate As New CheckBox With {.Text = "&End date:", .AutoSize = True}
    Friend WithEvents dtpEndDate As New DateTimePicker With {.Format = DateTimePickerFormat.Short}
    Friend WithEvents chkRepeat As New CheckBox With {.Text = "&Repeat task every", .AutoSize = True}
    Friend WithEvents udRepeatCnt As New NumericUpDown With {.Minimum = 1, .Maximum = 9999, .Value = 10}
    Friend WithEvents udRepeatDur As New NumericUpDown With {.Minimum = 1, .Maximum = 99999, .Value = 60}
    Friend WithEvents chkStopTask As New CheckBox With {.Text = "&Stop the task if it is still running at the end of the duration", .AutoSize = True}
    Friend WithEvents cmdOK As New Button With {.Text = "&OK"}
    Friend WithEvents cmdCancel As New Button With {.Text = "&Cancel", .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Me.Name = "frmAdvanced"
        Me.Text = "Advanced Schedule Options"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False : Me.MinimizeBox = False : Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(400, 190)
        Me.Controls.Add(New Label With {.Text = "Start &date:", .Location = New Point(12, 15), .AutoSize = True})
        dtpStartDate.SetBounds(110, 12, 130, 20)
        chkEndDate.Location = New Point(12, 44) : dtpEndDate.SetBounds(110, 42, 130, 20)
        chkRepeat.Location = New Point(12, 76) : udRepeatCnt.SetBounds(140, 74, 60, 20)
        Me.Controls.Add(New Label With {.Text = "minutes, for", .Location = New Point(205, 77), .AutoSize = True})
        udRepeatDur.SetBounds(280, 74, 60, 20)
        Me.Controls.Add(New Label With {.Text = "minutes", .Location = New Point(343, 77), .AutoSize = True})
        chkStopTask.Location = New Point(28, 104)
        cmdOK.SetBounds(232, 155, 75, 25) : cmdCancel.SetBounds(313, 155, 75, 25)
        Me.Controls.AddRange(New Control() {dtpStartDate, chkEndDate, dtpEndDate, chkRepeat, udRepeatCnt, udRepeatDur, chkStopTask, cmdOK, cmdCancel})
        Me.AcceptButton = cmdOK : Me.CancelButton = cmdCancel
    End Sub

    Private Sub frmAdvanced_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        If m_AdvTaskInfo Is Nothing Then Exit Sub
        With m_AdvTaskInfo
            ' IsDate guards the conversion, so an empty or unparsable stored date leaves the
            ' picker at its default value.
            If IsDate(.m_strStartDate) Then dtpStartDate.Value = CDate(.m_strStartDate)
            chkEndDate.Checked = .m_blnEndDate
            If IsDate(.m_strEndDate) Then dtpEndDate.Value = CDate(.m_strEndDate)
            chkRepeat.Checked = .m_blnRepeat
            ' NumericUpDown throws if Value is outside Minimum..Maximum, so the stored number is
            ' clamped first. For the interval, a stored 0 becomes 1 and 12000 becomes 9999.
            ' Non-numeric values keep the defaults of 10 and 60.
            If IsNumeric(.m_varRepeatCnt) Then udRepeatCnt.Value = Math.Max(udRepeatCnt.Minimum, Math.Min(udRepeatCnt.Maximum, CDec(.m_varRepeatCnt)))
            If IsNumeric(.m_varRepeatDur) Then udRepeatDur.Value = Math.Max(udRepeatDur.Minimum, Math.Min(udRepeatDur.Maximum, CDec(.m_varRepeatDur)))
            ' Any nonzero flag counts as stop-at-end, and OK writes it back as 1 or 0.
            chkStopTask.Checked = (.m_lRepeatFlag <> 0)
        End With
        ' Setting Checked fires CheckedChanged only when the value changes. Without this call, a
        ' task with both boxes unchecked would leave the dependent controls enabled.
        EnableControls()
    End Sub

    Private Sub EnableControls() Handles chkEndDate.CheckedChanged, chkRepeat.CheckedChanged
        dtpEndDate.Enabled = chkEndDate.Checked
        udRepeatCnt.Enabled = chkRepeat.Checked : udRepeatDur.Enabled = chkRepeat.Checked : chkStopTask.Enabled = chkRepeat.Checked
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        ' Only the date parts are compared, so equal start and end days pass whatever the pickers'
        ' times are.
        If chkEndDate.Checked AndAlso dtpEndDate.Value.Date < dtpStartDate.Value.Date Then
            MessageBox.Show("The end date must not be earlier than the start date.", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ' Both values are minutes: an interval of 10 with a duration of 5 is rejected, while 10
        ' with 10 passes.
        If chkRepeat.Checked AndAlso udRepeatDur.Value < udRepeatCnt.Value Then
            MessageBox.Show("The duration must be at least as long as the repeat interval.", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        If m_AdvTaskInfo IsNot Nothing Then
            With m_AdvTaskInfo
                ' .Date drops the time, so GeneralDate formatting yields just the short date
                ' string that Load parses back with CDate.
                .m_strStartDate = FormatDateTime(dtpStartDate.Value.Date, DateFormat.GeneralDate)
                .m_blnEndDate = chkEndDate.Checked
                ' With no end date the string is emptied, so a later Load leaves the end picker on
                ' its default.
                .m_strEndDate = IIf(chkEndDate.Checked, FormatDateTime(dtpEndDate.Value.Date, DateFormat.GeneralDate), "")
                .m_blnRepeat = chkRepeat.Checked
                .m_varRepeatCnt = CInt(udRepeatCnt.Value)
                .m_varRepeatDur = CInt(udRepeatDur.Value)
                .m_lRepeatFlag = IIf(chkStopTask.Checked, 1, 0)
            End With
        End If
        ' Setting DialogResult closes the modal dialog. The validation branches above exit without
        ' it, which keeps the dialog open for correction.
        Me.DialogResult = DialogResult.OK
    End Sub
End Class
End Namespace
