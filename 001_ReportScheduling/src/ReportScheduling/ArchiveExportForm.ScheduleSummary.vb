' Builds the human-readable summary of a report schedule, fills the summary grid with the chosen
' reports and their delivery targets, and deletes stored schedule data for reports that are no
' longer selected. UpdateScheduleSummary composes the schedule sentence in lblSelected from the
' schedule combo, the day and week controls and the fields of _scheduleInfo, using FormatTimeOfDay
' for clock times. CollectReportSelections then copies that sentence into txtSchedule, so the
' summary must be refreshed before it runs for the copy to be current. It also adds grid rows
' through AddReportRows for each report tree whose flag is set. DeleteOldSchedules opens a
' back-end connection and runs delete statements against several tables, keeping only rows whose
' report keys appear in a list or combo box.
#Region "Imports"

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility

#End Region
Namespace ReportScheduling
Partial Friend Class ArchiveExportForm
    Inherits System.Windows.Forms.Form

#Region "Form Veriables"

  'Schedule Info Class

#End Region

#Region "Controls"

#End Region

#Region "Form Methods"

  ''' <summary>
  ''' Rebuilds lblSelected only when _isExportChanged is True. The text is built in three stages: a
  ''' time prefix, then a recurrence phrase chosen by the combo text, then the start and end dates.
  ''' The Once, startup, logon and idle cases return early, so they never get the date suffix.
  ''' </summary>
  Private Sub UpdateScheduleSummary()
    'Purpose    :To  Refresh the Report Schedule Summary
    'Inputs :None
    'Output :None
    'Date   :11 Aug 2007

    If _isExportChanged = False Then Exit Sub
    With _scheduleInfo
      Dim shCnt As Short
      Dim arrTempVar() As String
      Dim SubscriptionInformation As String


      lblSelected.Text = ""
      ' Only the first four combo entries get a time prefix. The startup, logon and idle cases
      ' below replace the label outright.
      If cboScheduleTask.SelectedIndex < 4 Then
        If .m_blnRepeat = True Then
          lblSelected.Text = "Every "
          ' Repeat counts are in minutes, and whole hours are shown as hours. For example, 120
          ' gives "Every 2 hour(s)" and 90 gives "Every 90 minute(s)".
          If (.m_varRepeatCnt Mod 60) = 0 Then
            lblSelected.Text = lblSelected.Text & .m_varRepeatCnt / 60 & " hour(s)"
          Else
            lblSelected.Text = lblSelected.Text & .m_varRepeatCnt & " minute(s)"
          End If
          lblSelected.Text = lblSelected.Text & " from "
          lblSelected.Text = lblSelected.Text & FormatTimeOfDay(dtpStartTime.Value) & " for "
          ' The duration uses the same rule, so 180 becomes "for 3 hour(s)" and 45 stays "for 45
          ' minute(s)".
          If (.m_varRepeatDur Mod 60) = 0 Then
            lblSelected.Text = lblSelected.Text & .m_varRepeatDur / 60 & " hour(s)"
          Else
            lblSelected.Text = lblSelected.Text & .m_varRepeatDur & " minute(s)"
          End If
        Else

          lblSelected.Text = "At "
          lblSelected.Text = lblSelected.Text & FormatTimeOfDay(dtpStartTime.Value)
        End If
      End If

      Select Case cboScheduleTask.Text
        Case "Daily"
          'Daily
          lblSelected.Text = lblSelected.Text & " every "
          If UDDay.Value = 1 Then
            lblSelected.Text = lblSelected.Text & "day"
          Else
            lblSelected.Text = lblSelected.Text & UDDay.Value & " days"
          End If

        Case "Weekly"
          'Weekly
          SubscriptionInformation = ""

          ' Each checked day adds the first three characters of its caption plus ", ". The seven
          ' checks run in a fixed order, so days are listed in checkbox order.
          If chkday0.CheckState = CheckState.Checked Then _
              SubscriptionInformation = SubscriptionInformation & VB.Left(chkday0.Text, 3) & ", "

          If chkday1.CheckState = CheckState.Checked Then _
              SubscriptionInformation = SubscriptionInformation & VB.Left(chkday1.Text, 3) & ", "

          If chkday2.CheckState = CheckState.Checked Then _
              SubscriptionInformation = SubscriptionInformation & VB.Left(chkday2.Text, 3) & ", "

          If chkday3.CheckState = CheckState.Checked Then _
              SubscriptionInformation = SubscriptionInformation & VB.Left(chkday3.Text, 3) & ", "

          If chkday4.CheckState = CheckState.Checked Then _
              SubscriptionInformation = SubscriptionInformation & VB.Left(chkday4.Text, 3) & ", "

          If chkday5.CheckState = CheckState.Checked Then _
              SubscriptionInformation = SubscriptionInformation & VB.Left(chkday5.Text, 3) & ", "

          If chkday6.CheckState = CheckState.Checked Then _
              SubscriptionInformation = SubscriptionInformation & VB.Left(chkday6.Text, 3) & ", "

          ' If no day is checked, nothing is appended for Weekly and the label keeps only its time
          ' prefix. Otherwise the trailing ", " is cut, so Monday and Friday give " every Mon, Fri
          ' of every week".
          If SubscriptionInformation <> "" Then
            SubscriptionInformation = VB.Left(SubscriptionInformation, Len(SubscriptionInformation) - 2)

            lblSelected.Text = lblSelected.Text & " every " & SubscriptionInformation & " of every "

            If UDWeek.Value = 1 Then
              lblSelected.Text = lblSelected.Text & "week"
            Else
              lblSelected.Text = lblSelected.Text & UDWeek.Value & " weeks"
            End If
          End If

        Case "Monthly"
          'Monthly
          lblSelected.Text = lblSelected.Text & " on "
          ' If neither option is checked, only " on " is appended before the month list.
          If OptDay.Checked Then
            lblSelected.Text = lblSelected.Text & "day " & UDMonthDay.Value
          ElseIf OptThe.Checked Then
            lblSelected.Text = lblSelected.Text & "the " & LCase(cboWeek.Text) & " " & VB.Left(cboday.Text, 3)
          End If

          SubscriptionInformation = "every month"
          ' m_varMonthsSel is pipe-separated, and exactly twelve entries (UBound 11) is shown as
          ' "every month". Any other count lists each entry trimmed, with its first letter upper
          ' case and the next two lower case. For example, " JANUARY|march" gives "Jan, Mar".
          arrTempVar = Split(.m_varMonthsSel, "|")
          If UBound(arrTempVar) <> 11 Then
            SubscriptionInformation = ""
            For shCnt = 0 To UBound(arrTempVar)
              arrTempVar(shCnt) = Trim(arrTempVar(shCnt))
              SubscriptionInformation = SubscriptionInformation & UCase(VB.Left(arrTempVar(shCnt), 1)) & LCase(Mid(arrTempVar(shCnt), 2, 2)) & ", "
            Next
            If Len(SubscriptionInformation) <> 0 Then _
              SubscriptionInformation = VB.Left(SubscriptionInformation, Len(SubscriptionInformation) - 2)
          End If

          lblSelected.Text = lblSelected.Text & " of " & SubscriptionInformation

          'Monthly

        Case "Once"
          'Once
          lblSelected.Text = lblSelected.Text & " on " & DtpOnce.Value.Date
          ' Leaves before the start and end dates are added; the label ends with the one-off date.
          Exit Sub
          'Once

        Case "At System startup"
          'At System startup
          lblSelected.Text = "Run at system startup"
          Exit Sub
          'At System startup

        Case "At Logon"
          'At Logon
          lblSelected.Text = "Run at user logon"
          Exit Sub
          'At Logon

        Case "When idle"
          'When idle
          lblSelected.Text = "Run When idle"
          Exit Sub
          'When idle

      End Select

      ' The start date is appended only when set, in general date format. The end date needs both
      ' m_blnEndDate and a non-empty m_strEndDate.
      If .m_strStartDate <> "" Then
        lblSelected.Text = lblSelected.Text & ", starting " & FormatDateTime(.m_strStartDate, DateFormat.GeneralDate)
      End If

      If .m_blnEndDate = True Then
        If DatabaseHelper.ISEmpty(.m_strEndDate) = False Then
          lblSelected.Text = lblSelected.Text & " and ending " & FormatDateTime(.m_strEndDate, DateFormat.GeneralDate)
        End If
      End If
    End With
  End Sub


  ''' <summary>
  ''' Converts 24-hour time to 12-hour time. Hours 13 to 23 lose 12, so 14:05 shows as 02 and 05
  ''' with PM. Hour 12 stays 12 with PM, and hour 0 shows as 12 with AM.
  ''' </summary>
  Private Function FormatTimeOfDay(ByVal p_dtDateTime As Date) As String
    'Assign Hour to intHour
    Dim intHour As Short = Hour(p_dtDateTime)
    'Assign MIN to intMin
    Dim intMin As Short = Minute(p_dtDateTime)
    Dim AMPM As String
    ' Hours 0 to 11 are AM and 12 to 23 are PM. The suffix is decided before the hour is changed
    ' to the 12-hour form.
    AMPM = IIf(intHour <= 11, " AM", " PM")
    If intHour > 12 Then intHour = intHour - 12
    If intHour = 0 Then intHour = 12
    ' The "0#" format pads each part to two digits, so 9:05 gives "09:05" followed by the suffix.
    FormatTimeOfDay = VB6.Format(intHour, "0#") & ":" & VB6.Format(intMin, "0#") & " " & AMPM
  End Function
  ''' <summary>
  ''' Fills the summary page with the task name, the run-as account, the report type and the
  ''' schedule text, then appends report rows to grdSummary.
  ''' </summary>
  Private Sub CollectReportSelections()
    'Purpose    : To Print TaskName,report type,Schedule,Run As,Standad Reports
    'Inputs :None
    'Output :None
    'Date   :11 Aug 2007

    InitSummaryColumns()


    'Display Task Name and Run as Info
    lblTaskName.Text = Trim(TxtTaskName.Text)
    lblRunAs.Text = Trim(txtRunas.Text)

    lblReportType.Text = IIf(_isStandardReport = True, "Standard Report", "Built-in Report")
    ' Copies whatever UpdateScheduleSummary last wrote. It is not rebuilt here.
    txtSchedule.Text = lblSelected.Text

    ' Each of the three flags adds rows on its own, in this order. Domain tree rows come first,
    ' then server tree rows, then one row for the node selected in tvwReports.
    If _categoryLocked Then AddReportRows(grdSummary, tvwDomainReports, _isStandardReport)

    If _exportServerReports Then AddReportRows(grdSummary, tvwServerReports, _isStandardReport)

    If _actionsEnabled Then AddSummaryRow(grdSummary, tvwReports.SelectedNode)

  End Sub

  ''' <summary>
  ''' Appends one grid row per node in p_tvwReports.Nodes, which is reached late-bound. Column 0
  ''' holds the display name and column 1 a link caption. Columns 2 and 3 hold the export format and
  ''' file, column 4 the printer and column 5 the email recipients. Delivery columns are filled only
  ''' for the options enabled in _exportOptions.
  ''' </summary>
  Private Sub AddReportRows(ByRef p_grdSummary As DataGridView, ByRef p_tvwReports As Object, ByRef p_ChkboolStdReport As Boolean)
    'Date   :11 Aug 2007

    Dim I As Short
    Dim J As Single
    Dim strReportName As String
    Dim ExportFileName As String = ""
    ' Ensures exactly one backslash between the export path and the task name. For example,
    ' "C:\Out" with task "Weekly" gives "C:\Out\Weekly", as does "C:\Out\".
    If VB.Right(_exportOptions.ExportPath, 1) <> "\" Then
      ExportFileName = _exportOptions.ExportPath & "\" & Trim(TxtTaskName.Text)
    Else
      ExportFileName = _exportOptions.ExportPath & Trim(TxtTaskName.Text)
    End If
    For I = 0 To p_tvwReports.Nodes.Count - 1
      J = 0
      ' Grows the grid by one row. Every write below targets that new last row at RowCount - 1.
      p_grdSummary.RowCount = p_grdSummary.RowCount + 1
      lblCaption.Height = 15
      lblCaption.Width = p_grdSummary.Columns(0).Width
      lblCaption.Text = p_tvwReports.Nodes(I).Text
      strReportName = p_tvwReports.Nodes(I).Text
      ' The grid shows the display name mapped from the node's internal name, not the node text
      ' itself.
      strReportName = DatabaseHelper.GetDisplayTabNameFromInternalTabName(strReportName)
      p_grdSummary.Rows(p_grdSummary.RowCount - 1).Cells(0).Value = strReportName
      p_grdSummary.Rows(p_grdSummary.RowCount - 1).Cells(1).Value = "Click here to view"
      p_grdSummary.Rows(p_grdSummary.RowCount - 1).Cells(1).Style.ForeColor = System.Drawing.Color.Blue
      p_grdSummary.Rows(p_grdSummary.RowCount - 1).Cells(1).Style.Font = New Font(Control.DefaultFont, FontStyle.Underline)
      If _exportOptions.ExportReport = True Then
        lblCaption.Height = 15
        lblCaption.Width = p_grdSummary.Columns(3).Width
        lblCaption.Text = ExportFileName
        p_grdSummary.Rows(p_grdSummary.RowCount - 1).Cells(3).Value = ExportFileName
        p_grdSummary.Rows(p_grdSummary.RowCount - 1).Cells(2).Value = _exportOptions.ExportFormat
      End If
      If _exportOptions.PrintReport = True Then
        lblCaption.Height = 15
        lblCaption.Width = p_grdSummary.Columns(4).Width
        lblCaption.Text = _exportOptions.PrinterName
        p_grdSummary.Rows(p_grdSummary.RowCount - 1).Cells(4).Value = _exportOptions.PrinterName


      End If
      If _exportOptions.EmailReport = True Then

        lblCaption.Height = 15
        lblCaption.Width = p_grdSummary.Columns(4).Width

        Dim recipients As String = String.Empty
        Dim objList As New List(Of String)()
        Dim address As String
        ' Each address is added with a leading ";", and the first ";" is removed afterward. So the
        ' list ["a", "b"] becomes "a;b".
        objList = GetEmailAddress(_exportOptions.SentAddress)

        If objList.Count > 0 Then
          For Each address In objList
            recipients &= ";" & address
          Next

          If recipients.EndsWith(";") Then
            recipients = recipients.Remove(recipients.Length - 1, 1)
          End If

          If recipients.StartsWith(";") Then
            recipients = recipients.Remove(0, 1)
          End If

        Else

          ' When GetEmailAddress returns no entries, the stored SentAddress is shown as is.
          recipients = _exportOptions.SentAddress


        End If

        p_grdSummary.Rows(p_grdSummary.RowCount - 1).Cells(5).Value = recipients

      End If


      ' For non-standard reports, the row Tag holds the node Name with every "Report" removed. For
      ' example, "Report12" becomes "12".
      If p_ChkboolStdReport = False Then
        p_grdSummary.Rows(p_grdSummary.RowCount - 1).Tag = Replace(p_tvwReports.Nodes(I).Name, "Report", "")

      End If

    Next I
  End Sub

  ''' <summary>
  ''' e must expose Items, such as a list or combo box. Its items are the report keys to keep, and
  ''' stored rows for any other key are deleted. A task name limits every delete to that task;
  ''' without one, the deletes cover all tasks.
  ''' </summary>
  Private Sub DeleteOldSchedules(ByRef e As Object, ByRef p_blnStdReport As Boolean, Optional ByRef strTaskName As String = "", Optional ByRef p_IsScanTabDelete As Boolean = False)
    Dim I As Short
    Dim strTabIds As String = ""
    Dim objDBConnection As Object = Nothing
    ' Every table name below is built from this back-end prefix.
    Dim strTable As String = BackEndTablePrefix("TempScheduleInfo")

    'Check item count for Listbox/ combo box
    If e.Items.Count = 0 Then Exit Sub
    ' Each item is quoted with Quotes and followed by a comma. The final comma is dropped next,
    ' giving the value list for the NOT IN clauses. The earlier return on an empty list means this
    ' list always holds at least one key.
    For I = 0 To e.Items.Count - 1
      strTabIds = strTabIds & NTFSAuditorCommon.mGlob.Quotes(e.Items(I)) & ","
    Next
    strTabIds = VB.Left(strTabIds, Len(strTabIds) - 1)
    'Create Object of database connection
    objDBConnection = CreateObject("ADODB.Connection")
    'Open database connection to delete the unchecked report information
    If OpenBackEndStore(objDBConnection, "TempScheduleInfo") = True Then
      ' With a task name, deletes are limited to that task. Without one, rows for all tasks that
      ' are not in the list are deleted.
      If DatabaseHelper.ISEmpty(strTaskName) = False Then
        ' Delete unchecked reports in report info table
        objDBConnection.Execute("Delete from [" & strTable & "tblScheduledReports] where [TaskName] = " & NTFSAuditorCommon.mGlob.Quotes(strTaskName) & " and  [Report Name] not in (" & strTabIds & ")", , adExecuteNoRecords)

        ' Schedule rows are matched on [STab], while report rows are matched on [Report Name].
        objDBConnection.Execute("Delete from [" & strTable & "tblSchedules] where [TaskName] = " & NTFSAuditorCommon.mGlob.Quotes(strTaskName) & " and [STab] not in (" & strTabIds & ")", , adExecuteNoRecords)

      Else
        ' Delete unchecked reports in report info table
        objDBConnection.Execute("Delete from [" & strTable & "tblScheduledReports] where [Report Name] not in (" & strTabIds & ")", , adExecuteNoRecords)
        objDBConnection.Execute("Delete from [" & strTable & "tblSchedules] where [STab] not in (" & strTabIds & ")", , adExecuteNoRecords)
      End If
      ' Standard reports clear the domain scan option and host list tables by [Report Name]. Other
      ' reports clear both criteria tables by [ReportID].
      If p_blnStdReport Then
        'Domain scan built-in reports delete queries
        If DatabaseHelper.ISEmpty(strTaskName) = False Then
          objDBConnection.Execute("Delete from [" & strTable & "tblDomainScanOption] where [TaskName] = " & NTFSAuditorCommon.mGlob.Quotes(strTaskName) & " and [Report Name] not in (" & strTabIds & ")", , adExecuteNoRecords)
          objDBConnection.Execute("Delete from [" & strTable & "tblDomainSummaryHostsList] where [TaskName] = " & NTFSAuditorCommon.mGlob.Quotes(strTaskName) & " and [Report Name] not in (" & strTabIds & ")", , adExecuteNoRecords)
        Else
          objDBConnection.Execute("Delete from [" & strTable & "tblDomainScanOption] where [Report Name] not in (" & strTabIds & ")", , adExecuteNoRecords)
          objDBConnection.Execute("Delete from [" & strTable & "tblDomainSummaryHostsList] where [Report Name] not in (" & strTabIds & ")", , adExecuteNoRecords)
        End If
      Else

        'Delete scan options for unchecked report
        If DatabaseHelper.ISEmpty(strTaskName) = False Then
          objDBConnection.Execute("Delete from [" & strTable & "tblCriteria1] where [TaskName] = " & NTFSAuditorCommon.mGlob.Quotes(strTaskName) & " and [ReportID] not in (" & strTabIds & ")", , adExecuteNoRecords)
          objDBConnection.Execute("Delete from [" & strTable & "tblCriteria2] where [TaskName] = " & NTFSAuditorCommon.mGlob.Quotes(strTaskName) & " and [ReportID] not in (" & strTabIds & ")", , adExecuteNoRecords)
        Else
          objDBConnection.Execute("Delete from [" & strTable & "tblCriteria1] where [ReportID] not in (" & strTabIds & ")", , adExecuteNoRecords)
          objDBConnection.Execute("Delete from [" & strTable & "tblCriteria2] where [ReportID] not in (" & strTabIds & ")", , adExecuteNoRecords)
        End If
      End If
      'Close open database connection
      NTFSAuditorCommon.mGlob.CloseConnection(objDBConnection)
    End If
    'Set database connection nothing
    objDBConnection = Nothing
  End Sub

#End Region

End Class
End Namespace
