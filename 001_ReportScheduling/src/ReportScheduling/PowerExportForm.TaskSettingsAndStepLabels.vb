' Loads a scheduled task's saved delivery settings, checks whether every filter tree node already
' has a schedule, and keeps the wizard's step labels and Back navigation in step with the current
' page. The two database routines both branch on ADConnectionManager.BackEndDatabase: an MDB
' backend uses mGlob's ADODB helpers with the plain table name, and a SQL backend uses
' DatabaseHelper with a table prefix from GetTableResName. The label routines and OnBackClick
' share _currentStep2 and the flags _domainReportsSelected, _hasCriteriaStep and
' _isStandardReport, which together decide which page a step number means. OnBackClick lowers the
' step, rewrites the "Step n of gTotSteps" text, and hands off to the panel-display routine that
' fits the report kind.
Imports NTFSAuditorCommon
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6.Support

Namespace ReportScheduling
Partial Friend Class PowerExportForm
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "

#End Region


    'Variables used to store the current Page Index

    'Variable used to store the overall no of steps in the doc from 
    'the time the wizard is started until the user finishes the Work Doc
    'Each page in the doc corresponds to a step.
    Dim gTotSteps As Short


    ''' <summary>
    ''' Fills _deliveryOptions from the first matching tblscheduledreports row for the task name and
    ''' copies the mail fields into mGlob's shared strings.
    ''' </summary>
    Private Sub LoadTaskSettings(ByRef strTaskName As String)
        Dim connectionOpened As Boolean
        Dim pObjConn As Object = Nothing
        Dim pObjRS As Object = Nothing
        connectionOpened = False
        Dim bStat As Boolean = False
        Dim strTable As String = String.Empty

        ' The reset runs before the blank-name check, so a blank or all-space name gives freshly
        ' initialized options rather than values left over from an earlier task.
        _deliveryOptions.Initialize()
        If Len(Trim(strTaskName)) = 0 Then Exit Sub

        ' If the backend is neither MDB nor SQL, connectionOpened stays False and nothing is read,
        ' but the closing step at the end still runs its Else branch.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

            pObjConn = CreateObject("ADODB.Connection")
            'Open Database connection 
            connectionOpened = NTFSAuditorCommon.mGlob.OpenConnection(pObjConn, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))

        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            ' On SQL the database name comes from SingleSQLDbName, and strTable receives the
            ' prefix placed inside the table brackets in the query.
            connectionOpened = DatabaseHelper.OpenDBConnectionEx(pObjConn, StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            ' For the single SQL database the table name gets this prefix inside the brackets. For
            ' backend MDB it stays empty, so the plain table name is used.
            strTable = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If


        ' If the connection fails, _deliveryOptions keeps the values set by Initialize.
        If connectionOpened = True Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                pObjRS = CreateObject("ADODB.Recordset")
                'Open the recordset containing the values
                bStat = NTFSAuditorCommon.mGlob.OpenRecordSet(pObjRS, "select Distinct [Export], [Export Path], [Export Format], [Print], [Printer], [Email], [Email Format], [To Address], [From Address],[Mail Subject], [Mail Body], [SMTP Server], [Is Zip], [Display Name] from tblscheduledreports Where [TaskName] =  " & NTFSAuditorCommon.mGlob.Quotes(strTaskName), CObj(pObjConn), NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenDynamic, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockPessimistic)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ' The prefix is joined inside the brackets, so a prefix "abc" gives
                ' "[abctblscheduledreports]"; the task name is wrapped by Quotes in both branches.
                bStat = mGlob.OpenRecordsetEx(pObjConn, pObjRS, "select Distinct [Export], [Export Path], [Export Format], [Print], [Printer], [Email], [Email Format], [To Address], [From Address],[Mail Subject], [Mail Body], [SMTP Server], [Is Zip], [Display Name] from [" & strTable & "tblscheduledreports] Where [TaskName] =  " & NTFSAuditorCommon.mGlob.Quotes(strTaskName))
            End If

            If bStat = True Then
                ' Distinct can still return several rows when the columns differ, but only the
                ' first row is read; with no row at all, the defaults and the mGlob strings stay
                ' as they were.
                If Not pObjRS.EOF Then

                    ' Flag columns hold "Y" for on, so any other stored value, such as "N", gives
                    ' False.
                    _deliveryOptions.ExportReport = CBool(pObjRS("Export").Value = "Y")
                    _deliveryOptions.PrintReport = CBool(pObjRS("Print").Value = "Y")
                    _deliveryOptions.ExportPath = pObjRS("Export Path").Value
                    _deliveryOptions.ExportFormat = pObjRS("Export Format").Value
                    ' Printer is the only column passed through Nvl, so a null printer becomes an
                    ' empty string instead of being assigned directly.
                    _deliveryOptions.PrinterName = CStr(DatabaseHelper.Nvl(pObjRS("Printer").Value, ""))
                    _deliveryOptions.EmailReport = CBool(pObjRS("Email").Value = "Y")
                    _deliveryOptions.EmailFormat = pObjRS("Email Format").value
                    _deliveryOptions.SentAddress = pObjRS("To Address").value
                    _deliveryOptions.FromAddress = pObjRS("From Address").value
                    _deliveryOptions.MailSubject = pObjRS("Mail Subject").value
                    _deliveryOptions.MailBody = pObjRS("Mail Body").value
                    _deliveryOptions.SMTPServer = pObjRS("SMTP Server").value
                    _deliveryOptions.IsZip = CBool(pObjRS("Is Zip").Value = "Y")
                    _deliveryOptions.DisplayName = pObjRS("Display Name").value
                    ' These shared mGlob fields are updated only when a row is found, so other
                    ' code reading them sees this task's mail settings only after a successful
                    ' load.
                    NTFSAuditorCommon.mGlob.strfromaddress = pObjRS("From Address").value
                    NTFSAuditorCommon.mGlob.strmailsubject = pObjRS("Mail Subject").value
                    NTFSAuditorCommon.mGlob.strmailbody = pObjRS("Mail Body").value
                    NTFSAuditorCommon.mGlob.strmailserver = pObjRS("SMTP Server").value

                End If
                ' The recordset is closed with the helper that matches the backend that opened it.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Call NTFSAuditorCommon.mGlob.CloseRecordset(pObjRS, True)
                Else
                    Call DatabaseHelper.CloseRecordsetEx(pObjRS)
                End If
            End If

        End If
        ' The connection is closed whether or not it opened, again with the helper matching the
        ' backend.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            Call NTFSAuditorCommon.mGlob.CloseConnection(pObjConn)
        Else
            Call DatabaseHelper.CloseDBConnectionEx(pObjConn)
        End If

    End Sub

    ''' <summary>
    ''' Starts from True and checks the tree nodes in order, counting tblSchedules rows whose STab
    ''' equals each node's Name. At the first node with no rows it selects that node and returns
    ''' False. An empty tree or a failed connection returns True.
    ''' </summary>
    Private Function CheckTaskNameAvailable(ByRef FilterTreeView As Object, ByRef bShowMsg As Boolean) As Boolean
        'Selects the first node that has no schedule yet and returns False in that case.

        Dim ind As Short
        Dim pObjConn As Object = Nothing
        Dim pObjRS As Object = Nothing
        Dim bStat, bRet As Boolean
        Dim strfield As String
        Dim strTable As String = String.Empty
        bStat = False
        bRet = False

        ' The wait cursor is set back to the default at the end of the function.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        CheckTaskNameAvailable = True

        ' The column matched against each node name is held here and joined into every count
        ' query.
        strfield = "[STab]"


        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

            ' On MDB strTable stays empty, so the query uses the plain [tblSchedules] name.
            pObjConn = CreateObject("ADODB.Connection")
            'Open Database connection 
            bStat = NTFSAuditorCommon.mGlob.OpenConnection(pObjConn, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))
            ' For backend MDB this object is replaced by the result of Execute inside the loop.
            pObjRS = CreateObject("ADODB.Recordset")

        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            bStat = DatabaseHelper.OpenDBConnectionEx(pObjConn, StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            strTable = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If


        If bStat = True Then
            ' The loop counter is a Short, so the node count is converted with CShort; with zero
            ' nodes the range 0 To -1 runs no passes.
            For ind = 0 To CShort(FilterTreeView.Nodes.Count - 1)
                ' Each node runs its own count query through Execute, which returns a new
                ' recordset that replaces pObjRS.
                pObjRS = pObjConn.Execute("Select count(*) as FldCount from [" & strTable & "tblSchedules] where " & strfield & " = " & NTFSAuditorCommon.mGlob.Quotes(FilterTreeView.Nodes(ind).Name))
                ' Only a recordset whose state is nonzero is read; any other result is skipped,
                ' and that node counts as scheduled.
                If pObjRS.state Then
                    ' Example: nodes A with 2 schedules and B with 0 stop the loop at B, select B
                    ' and return False, and the nodes after B are not checked.
                    If pObjRS("FldCount").Value = 0 Then
                        CheckTaskNameAvailable = False
                        FilterTreeView.SelectedNode = FilterTreeView.nodes(ind)
                        ' The recordset is closed here because Exit For skips the Close below.
                        pObjRS.Close()
                        Exit For
                    End If
                    pObjRS.Close()
                End If
            Next ind
            ' The connection is closed only inside the success branch, with the helper matching
            ' the backend.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Call NTFSAuditorCommon.mGlob.CloseConnection(pObjConn)
            Else
                Call DatabaseHelper.CloseDBConnectionEx(pObjConn)
            End If
        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Function

    ''' <summary>
    ''' Sets lblAction to the page title for _currentStep2. A domain report with a criteria step
    ''' inserts an extra Server Selection page, and a non-standard report inserts a Report Criteria
    ''' page, so later titles move down by one for each. Example: a standard report with no domain
    ''' criteria runs 1 Reports, 2 Server, 3 Delivery, 4 Schedule, 5 Summary. A non-standard domain
    ''' report with criteria runs 1 Reports, 2 Domain, 3 Server, 4 Criteria, 5 Delivery, 6 Schedule,
    ''' 7 Summary.
    ''' </summary>
    Private Sub UpdateActionLabel()

        ' Step 0 clears both labels and puts the report selection prompt in lblInfo.
        If _currentStep2 = 0 Then
            lblAction.Text = Nothing
            lblDescription.Text = Nothing
            lblInfo.Text = ReportSelectionPrompt
        ElseIf _currentStep2 = 1 Then
            lblAction.Text = ReportSelectionTitle
        ElseIf _currentStep2 = 2 Then
            If _domainReportsSelected Then
                lblAction.Text = DomainSelectionTitle
            Else
                lblAction.Text = ": Server Selection"
            End If
        ElseIf _currentStep2 = 3 Then
            ' With domain reports plus a criteria step, step 2 was Domain Selection, so step 3 is
            ' the server page.
            If _domainReportsSelected And _hasCriteriaStep Then
                lblAction.Text = ": Server Selection"
            ElseIf _isStandardReport Then
                lblAction.Text = ": Delivery Options"
            Else
                lblAction.Text = ": Report Criteria (Optional)"
            End If
        ElseIf _currentStep2 = 4 Then
            If _domainReportsSelected And _hasCriteriaStep Then
                If _isStandardReport Then
                    lblAction.Text = ": Delivery Options"
                Else
                    lblAction.Text = ": Report Criteria (Optional)"
                End If
            Else
                If _isStandardReport Then
                    lblAction.Text = ": Schedule Settings"
                Else
                    lblAction.Text = ": Delivery Options"
                End If
            End If
        ElseIf _currentStep2 = 5 Then
            If _domainReportsSelected And _hasCriteriaStep Then
                If _isStandardReport Then
                    lblAction.Text = ": Schedule Settings"
                Else
                    lblAction.Text = ": Delivery Options"
                End If
            Else
                If _isStandardReport Then
                    lblAction.Text = ": Summary"
                Else
                    lblAction.Text = ": Schedule Settings"
                End If
            End If
        ElseIf _currentStep2 = 6 Then
            If _domainReportsSelected And _hasCriteriaStep Then
                If _isStandardReport Then
                    lblAction.Text = ": Summary"
                Else
                    lblAction.Text = ": Schedule Settings"
                End If
            Else
                ' A standard report without the extra domain page ends at step 5, so at step 6 the
                ' title is left unchanged.
                If Not _isStandardReport Then
                    lblAction.Text = ": Summary"
                End If
            End If
        ElseIf _currentStep2 = 7 Then
            ' Only the longest flow, a non-standard report with the extra domain page, reaches
            ' step 7; otherwise the title is left unchanged.
            If Not _isStandardReport Then
                lblAction.Text = ": Summary"
            End If
        End If
        ' Places lblAction just past lblInfo's right edge: left plus width in twips, plus 10
        ' twips, converted back to pixels.
        lblAction.Left = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(lblInfo.Left) + VB6.PixelsToTwipsX(lblInfo.Width) + 10)
    End Sub

    ''' <summary>
    ''' Cancel simply closes the form.
    ''' </summary>
    Private Sub OnCancelClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Sets lblDescription with the same step layout as UpdateActionLabel, so the two must change
    ''' together when a page is added or moved. Step 0 is not handled here because UpdateActionLabel
    ''' clears this label.
    ''' </summary>
    Private Sub UpdateDescriptionLabel()

        ' for page 1
        If _currentStep2 = 1 Then
            ' On step 1 the text depends on the selected category; any category other than the two
            ' below leaves the description unchanged.
            Dim rptCategory As ReportCategory = GetSelectedCategory()
            If rptCategory = ReportCategory.BuiltinReportCategory_DOMAIN_USER_RESOURCE_REPORTS Then
                ' Domain user resource reports get the multi-report note added after a single
                ' space.
                lblDescription.Text = "Select the desired report(s) using the checkboxes given below." & Space(1) + MultiReportNote
            ElseIf rptCategory = ReportCategory.BuiltinReportCategory_Unknown Then
                lblDescription.Text = "Select the desired report(s) using the checkboxes given below."
            End If
        ElseIf _currentStep2 = 2 Then
            ' Step 2 asks for domains or servers, matching the title chosen in UpdateActionLabel.
            If _domainReportsSelected Then
                lblDescription.Text = DomainPrompt
            Else
                lblDescription.Text = ServerPrompt
            End If
        ElseIf _currentStep2 = 3 Then
            ' The extra domain page pushes the server prompt to step 3, and the delivery or
            ' criteria text to step 4.
            If _domainReportsSelected And _hasCriteriaStep Then
                lblDescription.Text = ServerPrompt
            ElseIf _isStandardReport Then
                lblDescription.Text = " Select the report delivery options. You can Export, E-mail and Print the reports using the options below. In case of export option, for each task, a sub-folder with the task name will be created under the specified export path. All selected reports will be exported to a time-stamped folder in the format ""yyyy-mm-dd hh.mm.ss"" under the task name folder."
            Else
                lblDescription.Text = "You may specify a criteria for each of the following reports to filter data. Click Next to keep the current criteria as described under Criteria Description or click Edit Criteria to modify it."
            End If
        ElseIf _currentStep2 = 4 Then
            If _domainReportsSelected And _hasCriteriaStep Then
                If _isStandardReport Then
                    lblDescription.Text = " Select the report delivery options. You can Export, E-mail and Print the reports using the options below. In case of export option, for each task, a sub-folder with the task name will be created under the specified export path. All selected reports will be exported to a time-stamped folder in the format ""yyyy-mm-dd hh.mm.ss"" under the task name folder."
                Else
                    lblDescription.Text = "You may specify a criteria for each of the following reports to filter data. Click Next to keep the current criteria as described under Criteria Description or click Edit Criteria to modify it."
                End If
            Else
                ' Without the extra domain page, a standard report reaches the schedule page at
                ' step 4.
                If _isStandardReport Then
                    lblDescription.Text = "Enter a unique task name and specify its schedule settings. "
                Else
                    lblDescription.Text = "Specify export and/or print settings for the following reports (Optional). " & vbCrLf & "Double click on a report or click Edit."
                    lblDescription.Text = " Select the report delivery options. You can Export, E-mail and Print the reports using the options below. In case of export option, for each task, a sub-folder with the task name will be created under the specified export path. All selected reports will be exported to a time-stamped folder in the format ""yyyy-mm-dd hh.mm.ss"" under the task name folder."
                End If
            End If
        ElseIf _currentStep2 = 5 Then
            ' With the extra domain page, the schedule text moves to step 5 for standard reports
            ' and the delivery text for non-standard ones.
            If _domainReportsSelected And _hasCriteriaStep Then
                If _isStandardReport Then
                    lblDescription.Text = "Enter a unique task name and specify its schedule settings. "
                Else
                    lblDescription.Text = " Select the report delivery options. You can Export, E-mail and Print the reports using the options below. In case of export option, for each task, a sub-folder with the task name will be created under the specified export path. All selected reports will be exported to a time-stamped folder in the format ""yyyy-mm-dd hh.mm.ss"" under the task name folder."

                End If
            Else
                ' A standard report without the extra domain page ends at step 5, so the finish
                ' hint appears here.
                If _isStandardReport Then
                    lblDescription.Text = FinishHint
                Else
                    lblDescription.Text = "Enter a unique task name and specify its schedule settings. "
                End If
            End If
        ElseIf _currentStep2 = 6 Then
            If _domainReportsSelected And _hasCriteriaStep Then
                If _isStandardReport Then
                    lblDescription.Text = FinishHint
                Else
                    lblDescription.Text = "Enter a unique task name and specify its schedule settings. "
                End If
            Else
                ' At step 6 a standard report without the extra domain page keeps the existing
                ' description.
                If Not _isStandardReport Then
                    lblDescription.Text = FinishHint
                End If
            End If
        ElseIf _currentStep2 = 7 Then
            ' Step 7 exists only for a non-standard report with the extra domain page, where it
            ' shows the finish hint.
            If Not _isStandardReport Then
                lblDescription.Text = FinishHint
            End If
        End If
    End Sub

    Private Sub OnBackClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdBack.Click
        ' The tooltip is tied to txttoaddress and would otherwise stay visible over the new page.
        If ToolTip1.Active Then
            ToolTip1.Hide(txttoaddress)
        End If

        ' The step never drops below 1, so Back on the first page leaves it at 1.
        If _currentStep2 > 1 Then _currentStep2 = CShort(_currentStep2 - 1)
        ' decrement the current page
        lblInfo.Text = "Step " & CStr(_currentStep2) & " of " & CStr(gTotSteps)
        ' The caption is set back to "&Next>", where the ampersand makes N the access key.
        cmdNext.Text = "&Next>"

        ' DisplayNextButton runs after the step change so it sees the new step number.
        Call DisplayNextButton()
        ' Standard reports move pages through NavigateWizard; other reports pick a panel routine
        ' by category, and any other category changes no panels.
        If _isStandardReport Then
            Call NavigateWizard()
        Else
            Dim rptCategory As ReportCategory = GetSelectedCategory()
            If rptCategory = ReportCategory.BuiltinReportCategory_DOMAIN_USER_RESOURCE_REPORTS Then
                Call ShowStepPanels()
            ElseIf rptCategory = ReportCategory.BuiltinReportCategory_PERMISSIONS_REPORTS Then
                Call ShowPermissionStepPanels()
            End If
        End If

    End Sub
End Class
End Namespace
