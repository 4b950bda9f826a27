' Builds the schedule sentence shown in lblSelected and the review grid that lists each report
' with its delivery targets. It also deletes stored schedule rows for reports that are no longer
' selected. UpdateScheduleSummary composes the sentence from _advancedTaskInfo and the schedule
' controls. ApplyTaskSelections copies that sentence into txtSchedule, so the sentence must be
' rebuilt first or the copy is stale. It then fills grdSummary through AddReportRows for each
' flagged report tree. DeleteScheduleRows works on its own against whichever back-end database is
' configured.
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Namespace ReportScheduling
Partial Friend Class PowerExportForm
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the sentence in three stages: an optional time phrase, a recurrence phrase chosen by
    ''' the combo's visible text, then a start and end date suffix. For example, repeating every 90
    ''' minutes for 120 minutes on a daily schedule of 1 gives "Every 90 minute(s) from &lt;time&gt;
    ''' for 2 hour(s) every day".
    ''' </summary>
    Private Sub UpdateScheduleSummary()

        If Not _isFormLoading Then
            Exit Sub
        End If

        Dim i As Short
        Dim strTemp() As String
        Dim strTemp1 As String
        Dim objSchedule As ScheduledTaskSettings

        objSchedule = _advancedTaskInfo

        lblSelected.Text = ""

        ' A SelectedIndex of -1, meaning nothing is selected, also passes this test and gets the
        ' time phrase.
        If cboScheduleTask.SelectedIndex < 4 Then
            If objSchedule.m_blnRepeat = True Then
                lblSelected.Text = "Every "
                ' Whole hours are shown as hours and anything else as minutes. For example, 120
                ' gives "2 hour(s)" and 90 gives "90 minute(s)".
                If (objSchedule.m_varRepeatCnt Mod 60) = 0 Then
                    lblSelected.Text = lblSelected.Text & (objSchedule.m_varRepeatCnt / 60) & " hour(s)"
                Else
                    lblSelected.Text = lblSelected.Text & objSchedule.m_varRepeatCnt & " minute(s)"
                End If
                lblSelected.Text = lblSelected.Text & " from "
                lblSelected.Text = lblSelected.Text & FormatTimeOfDay(dtpStartTime.Value) & " for "
                ' The repeat duration uses the same rule: 180 gives "3 hour(s)" and 45 gives "45
                ' minute(s)".
                If (objSchedule.m_varRepeatDur Mod 60) = 0 Then
                    lblSelected.Text = lblSelected.Text & (objSchedule.m_varRepeatDur / 60) & " hour(s)"
                Else
                    lblSelected.Text = lblSelected.Text & objSchedule.m_varRepeatDur & " minute(s)"
                End If
            Else
                lblSelected.Text = "At "
                lblSelected.Text = lblSelected.Text & FormatTimeOfDay(dtpStartTime.Value)
            End If
        End If

        ' Cases match the literal item text, so renaming a combo item makes it fall through with
        ' only the time phrase and date suffix.
        Select Case cboScheduleTask.Text
            Case "Daily"
                lblSelected.Text = lblSelected.Text & " every "
                If UDDay.Value = 1 Then
                    lblSelected.Text = lblSelected.Text & "day"
                Else
                    lblSelected.Text = lblSelected.Text & UDDay.Value & " days"
                End If
            Case "Weekly"
                ' Each checked day adds the first three characters of its checkbox caption plus ",
                ' ". Monday and Friday give "Mon, Fri, " before trimming.
                strTemp1 = ""
                If chkday0.CheckState = System.Windows.Forms.CheckState.Checked Then strTemp1 = strTemp1 & VB.Left(chkday0.Text, 3) & ", "
                If chkday1.CheckState = System.Windows.Forms.CheckState.Checked Then strTemp1 = strTemp1 & VB.Left(chkday1.Text, 3) & ", "
                If chkday2.CheckState = System.Windows.Forms.CheckState.Checked Then strTemp1 = strTemp1 & VB.Left(chkday2.Text, 3) & ", "
                If chkday3.CheckState = System.Windows.Forms.CheckState.Checked Then strTemp1 = strTemp1 & VB.Left(chkday3.Text, 3) & ", "
                If chkday4.CheckState = System.Windows.Forms.CheckState.Checked Then strTemp1 = strTemp1 & VB.Left(chkday4.Text, 3) & ", "
                If chkday5.CheckState = System.Windows.Forms.CheckState.Checked Then strTemp1 = strTemp1 & VB.Left(chkday5.Text, 3) & ", "
                If chkday6.CheckState = System.Windows.Forms.CheckState.Checked Then strTemp1 = strTemp1 & VB.Left(chkday6.Text, 3) & ", "
                ' With no day checked, the weekly phrase is left out entirely. Otherwise the last
                ' two characters, the trailing ", ", are cut.
                If strTemp1 <> "" Then
                    strTemp1 = VB.Left(strTemp1, Len(strTemp1) - 2)
                    lblSelected.Text = lblSelected.Text & " every " & strTemp1 & " of every "
                    If UDWeek.Value = 1 Then
                        lblSelected.Text = lblSelected.Text & "week"
                    Else
                        lblSelected.Text = lblSelected.Text & UDWeek.Value & " weeks"
                    End If
                End If
            Case "Monthly"
                lblSelected.Text = lblSelected.Text & " on "
                ' If neither option button is checked, only " on " is appended before the month
                ' list.
                If OptDay.Checked = True Then
                    lblSelected.Text = lblSelected.Text & "day " & UDMonthDay.Value
                ElseIf OptThe.Checked Then
                    lblSelected.Text = lblSelected.Text & "the " & LCase(cboWeek.Text) & " " & VB.Left(cboday.Text, 3)
                End If
                strTemp1 = "every month"
                ' Stored months are "|"-separated. Exactly twelve entries (UBound 11) keep the
                ' wording "every month", and any other count lists the months one by one.
                strTemp = Split(CStr(objSchedule.m_varMonthsSel), "|")
                If UBound(strTemp) <> 11 Then
                    strTemp1 = ""
                    For i = 0 To UBound(strTemp)
                        strTemp(i) = Trim(strTemp(i))
                        ' Each entry becomes an upper-case first letter plus the next two letters
                        ' in lower case. For example, " JANUARY" is trimmed to "JANUARY" and gives
                        ' "Jan".
                        strTemp1 = strTemp1 & UCase(VB.Left(strTemp(i), 1)) & LCase((VB.Mid(strTemp(i), 2, 2))) & ", "
                    Next i
                    ' Removes the trailing ", " left by the loop.
                    If Len(strTemp1) <> 0 Then strTemp1 = VB.Left(strTemp1, Len(strTemp1) - 2)
                End If
                lblSelected.Text = lblSelected.Text & " of " & strTemp1
            ' A one-off run shows only the date part of DtpOnce and returns before the start and
            ' end suffix is added.
            Case "Once"
                lblSelected.Text = lblSelected.Text & " on " & DtpOnce.Value.Date
                Exit Sub
            ' Event-triggered types overwrite the whole label, discarding any time phrase, and
            ' return before the date suffix.
            Case "At System startup"
                lblSelected.Text = "Run at system startup"
                Exit Sub
            Case "At Logon"
                lblSelected.Text = "Run at user logon"
                Exit Sub
            Case "When idle"
                lblSelected.Text = "Run When idle"
                Exit Sub
        End Select

        ' CDate parses the stored string and throws if it is not a valid date. The value is then
        ' shown in general date format.
        If objSchedule.m_strStartDate <> "" Then
            lblSelected.Text = lblSelected.Text & ", starting " & FormatDateTime(CDate(objSchedule.m_strStartDate), DateFormat.GeneralDate)
        End If

        ' The end date appears only when the end-date flag is set and the stored value is not
        ' empty.
        If objSchedule.m_blnEndDate = True Then
            If Not (DatabaseHelper.ISEmpty(objSchedule.m_strEndDate)) Then
                lblSelected.Text = lblSelected.Text & " and ending " & FormatDateTime(CDate(objSchedule.m_strEndDate), DateFormat.GeneralDate)
            End If
        End If

        objSchedule = Nothing

    End Sub

	''' <summary>
	''' Builds a 12-hour "hh:mm" string plus an AM/PM suffix. For example, 13:05 gives 01:05 with
	''' PM; hour 0 shows as 12 and hour 12 stays 12.
	''' </summary>
	Private Function FormatTimeOfDay(ByVal SettingTime As Date) As String
		Dim Hours As Short
		Dim Minutes As Short
		Dim AMPM As String
		Dim Result As String
		
		Hours = Hour(SettingTime)
		Minutes = Minute(SettingTime)
		' AM or PM is chosen before the hour is shifted. So 12:xx counts as PM and 0:xx as AM, and
		' the 12-hour conversion below leaves that choice intact.
		AMPM = IIf(Hours <= 11, " AM", " PM")
		If Hours > 12 Then
			Hours = Hours - 12
		End If
		If Hours = 0 Then Hours = 12
		' The "0#" format pads to two digits, so 7 hours and 5 minutes give "07" and "05".
		Result = VB6.Format(Hours, "0#") & ":" & VB6.Format(Minutes, "0#") & " " & AMPM
		FormatTimeOfDay = Result
		
	End Function
	
	''' <summary>
	''' Fills the review page: it sets the name, run-as and report-type labels, then adds grid rows.
	''' Domain tree rows come first, then server tree rows, then one row for the node selected in
	''' tvwReports.
	''' </summary>
	Private Sub ApplyTaskSelections()
		Call InitializeSummaryColumns()
		
		lblTaskName.Text = Trim(TxtTaskName.Text)
		lblRunAs.Text = Trim(txtRunas.Text)
        ' The flag only chooses the label wording. The same flag is passed to AddReportRows, where
        ' it controls whether row tags are set.
        lblReportType.Text = IIf(_isStandardReport = True, "Standard Report", "Built-in Report")
        ' Copies whatever lblSelected currently holds, so UpdateScheduleSummary should run before
        ' this.
        txtSchedule.Text = lblSelected.Text


        If _domainReportsSelected = True Then
            Call AddReportRows(grdSummary, tvwDomainReports, _isStandardReport)
        End If

        If _hasCriteriaStep = True Then
            Call AddReportRows(grdSummary, tvwServerReports, _isStandardReport)
        End If

        If _clickActionsEnabled = True Then
            Call AddSummaryRow(grdSummary, tvwReports.SelectedNode)
        End If
    End Sub

    ''' <summary>
    ''' Adds one summary row per top-level node of the given tree. The row has a display name, a
    ''' "Click here to view" link cell, and delivery cells filled only for the enabled delivery
    ''' options. The tree is late-bound through Object, so it only needs Nodes with Text and Name.
    ''' </summary>
    Private Sub AddReportRows(ByRef grdSummary As System.Windows.Forms.DataGridView, ByRef pTreeview As Object, ByRef isStandardReport As Boolean)
        Dim NodCount As Short
        Dim NodCount1 As Short
        Dim StrNodeText As String
        Dim CurHeight As Single
        Dim strExportpath As String
        Dim i As Integer

        ' Joins the export folder and task name with exactly one backslash. Both "C:\Out" and
        ' "C:\Out\" with task "Weekly" give "C:\Out\Weekly".
        If VB.Right(_deliveryOptions.ExportPath, 1) <> "\" Then
            strExportpath = _deliveryOptions.ExportPath + "\" + Trim(TxtTaskName.Text)
        Else
            strExportpath = _deliveryOptions.ExportPath + Trim(TxtTaskName.Text)
        End If

        i = 0
        NodCount1 = pTreeview.Nodes.Count - 1

        For NodCount = i To NodCount1

            CurHeight = 0

            ' Raising RowCount appends a row, and every write below targets it as RowCount - 1.
            grdSummary.RowCount = grdSummary.RowCount + 1

            lblCaption.Height = 15
            lblCaption.Width = grdSummary.Columns.Item(0).Width
            lblCaption.Text = pTreeview.Nodes(NodCount).Text

            StrNodeText = pTreeview.Nodes(NodCount).Text
            ' Column 0 shows the display name mapped from the node's internal tab name, not the
            ' raw node text.
            StrNodeText = DatabaseHelper.GetDisplayTabNameFromInternalTabName(StrNodeText)

            grdSummary.Rows(grdSummary.RowCount - 1).Cells(0).Value = (StrNodeText)
            grdSummary.Rows(grdSummary.RowCount - 1).Cells(1).Value = ("Click here to view")
            grdSummary.Rows(grdSummary.RowCount - 1).Cells(1).Style.ForeColor = Color.Blue
            grdSummary.Rows(grdSummary.RowCount - 1).Cells(1).Style.Font = New Font(Control.DefaultFont, FontStyle.Underline)


            ' Column 3 gets the export path and column 2 the export format. Both stay blank when
            ' exporting is off.
            If _deliveryOptions.ExportReport = True Then
                lblCaption.Height = 15
                lblCaption.Width = grdSummary.Columns.Item(3).Width
                lblCaption.Text = strExportpath
                grdSummary.Rows(grdSummary.RowCount - 1).Cells(3).Value = (strExportpath)
                grdSummary.Rows(grdSummary.RowCount - 1).Cells(2).Value = (_deliveryOptions.ExportFormat)
            End If

            If _deliveryOptions.PrintReport = True Then
                lblCaption.Height = 15
                lblCaption.Width = grdSummary.Columns.Item(4).Width
                lblCaption.Text = _deliveryOptions.PrinterName
                grdSummary.Rows(grdSummary.RowCount - 1).Cells(4).Value = (_deliveryOptions.PrinterName)
            End If

            If _deliveryOptions.EmailReport = True Then
                lblCaption.Height = 15
                lblCaption.Width = grdSummary.Columns.Item(4).Width

                Dim StrToAddress As String = String.Empty

                Dim selEnt As String

                Dim list As List(Of String) = New List(Of String)()

                ' The list returned by GetEmailAddress replaces the empty list created just above.
                list = GetEmailAddress(_deliveryOptions.SentAddress)

                If list.Count > 0 Then
                    ' Each address is prefixed with ";", so ["a", "b"] builds ";a;b". The leading
                    ' ";" is then stripped, giving "a;b".
                    For Each selEnt In list
                        StrToAddress = StrToAddress + ";" + selEnt
                    Next

                    If StrToAddress.EndsWith(";") Then
                        StrToAddress = StrToAddress.Remove(StrToAddress.Length - 1, 1)
                    End If

                    If StrToAddress.StartsWith(";") Then
                        StrToAddress = StrToAddress.Remove(0, 1)
                    End If

                Else
                    ' When no addresses are extracted, the raw stored address text is shown
                    ' unchanged.
                    StrToAddress = _deliveryOptions.SentAddress
                End If

                grdSummary.Rows(grdSummary.RowCount - 1).Cells(5).Value = StrToAddress
            End If

            If isStandardReport = False Then

                ' For non-standard reports, the row tag keeps the node name with every
                ' case-sensitive "Report" removed. For example, "Report12" becomes "12".
                grdSummary.Rows(grdSummary.RowCount - 1).Tag = Replace(pTreeview.Nodes(NodCount).Name, "Report", "", , , CompareMethod.Binary)
            End If

        Next
    End Sub

    ''' <summary>
    ''' Deletes schedule, report and option rows whose report identifiers are not in the combo's
    ''' item list. When a task name is given, the deletes are limited to that task.
    ''' </summary>
    Private Sub DeleteScheduleRows(ByRef cboReportSelected As Object, ByRef isStandardReport As Boolean, Optional ByRef strTaskName As String = "", Optional ByRef isSingleUpdate As Boolean = False)

        Dim NodCount As Short
        Dim StrReportID As String = ""
        Dim connection As Object = Nothing
        Dim IsInsertIntoTable As Boolean = False
        Dim strTableRes As String = String.Empty

        ' An empty list returns early. This keeps StrReportID non-empty, so the trim below cannot
        ' fail and no "not in ()" clause is ever built.
        If cboReportSelected.Items.Count = 0 Then
            Exit Sub
        End If

        ' Each item is passed through mGlob.Quotes and followed by a comma. Two items give
        ' "<q1>,<q2>," before the final comma is cut.
        For NodCount = 0 To cboReportSelected.Items.Count - 1
            StrReportID = StrReportID & NTFSAuditorCommon.mGlob.Quotes((cboReportSelected.Items(NodCount))) & ","
        Next

        StrReportID = VB.Left(StrReportID, Len(StrReportID) - 1)

        ' Backend MDB opens an ADODB connection with no table prefix, and backend SQL uses the
        ' SQL helper plus a resource prefix. Any other value leaves IsInsertIntoTable False,
        ' so nothing is deleted.
        If (NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
            connection = CreateObject("ADODB.Connection")

            IsInsertIntoTable = NTFSAuditorCommon.mGlob.OpenConnection(connection, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))
        ElseIf ((NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL)) Then
            IsInsertIntoTable = DatabaseHelper.OpenDBConnectionEx(connection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            strTableRes = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If


        ' Deletes run only when the connection opened. A failed open or an unrecognised back end
        ' skips every statement.
        If IsInsertIntoTable = True Then
            ' With a task name, rows of other tasks are untouched. Without one, matching rows are
            ' removed across all tasks.
            If Not DatabaseHelper.ISEmpty(strTaskName) Then
                ' These deletes return no rows (adExecuteNoRecords).
                connection.Execute("Delete from [" & strTableRes & "tblScheduledReports] where [TaskName] = " & NTFSAuditorCommon.mGlob.Quotes(strTaskName) & " and  [Report Name] not in (" & StrReportID & ")", , adExecuteNoRecords)
                connection.Execute("Delete from [" & strTableRes & "tblSchedules] where [TaskName] = " & NTFSAuditorCommon.mGlob.Quotes(strTaskName) & " and [STab] not in (" & StrReportID & ")", , adExecuteNoRecords)
            Else
                connection.Execute("Delete from [" & strTableRes & "tblScheduledReports] where [Report Name] not in (" & StrReportID & ")", , adExecuteNoRecords)
                connection.Execute("Delete from [" & strTableRes & "tblSchedules] where [STab] not in (" & StrReportID & ")", , adExecuteNoRecords)
            End If


            ' Standard reports clear the domain scan tables keyed by [Report Name]. Other reports
            ' clear the two criteria tables keyed by [ReportID].
            If isStandardReport = True Then

                If Not DatabaseHelper.ISEmpty(strTaskName) Then
                    connection.Execute("Delete from [" & strTableRes & "tblDomainScanOption] where [TaskName] = " & NTFSAuditorCommon.mGlob.Quotes(strTaskName) & " and [Report Name] not in (" & StrReportID & ")", , adExecuteNoRecords)
                    connection.Execute("Delete from [" & strTableRes & "tblDomainSummaryHostsList] where [TaskName] = " & NTFSAuditorCommon.mGlob.Quotes(strTaskName) & " and [Report Name] not in (" & StrReportID & ")", , adExecuteNoRecords)
                Else
                    connection.Execute("Delete from [" & strTableRes & "tblDomainScanOption] where [Report Name] not in (" & StrReportID & ")", , adExecuteNoRecords)
                    connection.Execute("Delete from [" & strTableRes & "tblDomainSummaryHostsList] where [Report Name] not in (" & StrReportID & ")", , adExecuteNoRecords)
                End If
            Else
                If Not DatabaseHelper.ISEmpty(strTaskName) Then
                    connection.Execute("Delete from [" & strTableRes & "tblCriteria1] where [TaskName] = " & NTFSAuditorCommon.mGlob.Quotes(strTaskName) & " and [ReportID] not in (" & StrReportID & ")", , adExecuteNoRecords)
                    connection.Execute("Delete from [" & strTableRes & "tblCriteria2] where [TaskName] = " & NTFSAuditorCommon.mGlob.Quotes(strTaskName) & " and [ReportID] not in (" & StrReportID & ")", , adExecuteNoRecords)
                Else
                    connection.Execute("Delete from [" & strTableRes & "tblCriteria1] where [ReportID] not in (" & StrReportID & ")", , adExecuteNoRecords)
                    connection.Execute("Delete from [" & strTableRes & "tblCriteria2] where [ReportID] not in (" & StrReportID & ")", , adExecuteNoRecords)
                End If

            End If

            ' The connection is closed by the helper matching the back end that opened it.
            If (NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                NTFSAuditorCommon.mGlob.CloseConnection(connection)
            Else
                DatabaseHelper.CloseDBConnectionEx(connection)
            End If
        End If
        connection = Nothing
    End Sub

End Class
End Namespace
