' Drives the page flow of a step-by-step report wizard, with _currentStep as the shared position
' and _totalSteps as its ceiling. The cmdCancel button acts as the forward button. Its click
' handler runs evaluation-version and profile checks, increments the step, refreshes the "Step x
' of y" label and calls ToggleFrames. ToggleFrames first calls UpdateStepDescription for the title
' and help text, then shows or hides the report, server, criteria and accounts frames according to
' a number parsed from the selected report key. Once the last step is reached the button is
' captioned "&Finish", and the next pass through ToggleFrames does the completion work, which for
' the Selected scope includes writing the checked items through SaveReportConfiguration.
Imports Microsoft.VisualBasic.Compatibility
Imports NTFSAuditorManager
Imports NTFSAuditorCommon
Imports ReportScheduling

Namespace NTFSAUDITOR
Partial Public Class frmBRWizard
    Inherits System.Windows.Forms.Form

#Region "Variables"
#End Region

#Region "Controls"
#End Region

#Region "Methods"
    ''' <summary>
    ''' Sets TitleLabel and lblDescription for the current step. Report keys are "Report" followed
    ''' by a number. Numbers 201–299 follow a server/share track, where 221–299 are user-list
    ''' reports and 201–220 are shared-folder reports. Every other number uses the domain and
    ''' criteria texts. Steps 4 and 5 change the labels only on the 221–299 track, so other reports
    ''' leave them as they were.
    ''' </summary>
    Private Sub UpdateStepDescription()

        ' Stays 0 on step 1 because the key is not parsed there.
        Dim iReportNo As Int16

        ' Step 1 is the report-selection page, so the key is parsed only from step 2 on. For
        ' example, "Report215" becomes "215" and then 215. CShort raises an error if the remainder
        ' is not numeric.
        If _currentStep > 1 Then
            Dim ReportKey As String
            ReportKey = _reportSelection.ReportKey
            iReportNo = CShort(Replace(ReportKey, "Report", ""))
        End If

        If _currentStep = 1 Then
            TitleLabel.Text = ": Select Report"
            lblDescription.Text = "This window shows the list of Built-in reports " & _
                "available for the selected Built-in report category. " & _
                "Select any Report to proceed."
            Exit Sub
        ElseIf _currentStep = 2 Then
            ' Example: Report215 is in 201–220, so step 2 asks for shared-folder servers.
            ' Report250 passes both tests and asks for a users-list server.
            If iReportNo > 200 And iReportNo < 300 Then
                If iReportNo > 220 Then
                    TitleLabel.Text = ":  Select a server for Users-list"
                    lblDescription.Text = "Select a server, to retrieve available users and groups from."
                Else
                    TitleLabel.Text = ":  Select server(s) for Shared Folders-list"
                    lblDescription.Text = "Select a server, to retrieve available users and groups from."
                End If
            Else
                TitleLabel.Text = ":  Select Domain(s)/Server(s)"
                ' The three filter strings are spliced into the sentence here. ToggleFrames calls
                ' this method before it resets and refills them on step 2, and then rewrites this
                ' same text itself with the new values.
                lblDescription.Text = "You can either generate the report across domains by selecting" & _
                             " All Domains or for a specific domain" & _
                             _serverFilter & _
                             " by selecting the Select Domain" & _
                             _domainFilter & _
                             " option." & _
                             _accountFilter
            End If
            Exit Sub
        ElseIf _currentStep = 3 Then
            If iReportNo > 200 And iReportNo < 300 Then
                If iReportNo > 220 Then
                    TitleLabel.Text = ":  Select User/Group Account(s)"
                    lblDescription.Text = "Select the user and/or group accounts for which you would like to view the permissions on files."
                Else
                    TitleLabel.Text = ": Select Shared Folder(s)"
                    lblDescription.Text = "Select one or more servers to retrieve available shares."
                End If
            Else
                TitleLabel.Text = ":  Select Report Criteria"
                lblDescription.Text = " To view the part of the report that is of more significance, change the report " & _
                            "criteria settings. Only the data that matches the specified criteria will be " & _
                            "displayed in the generated report. "

            End If
            Exit Sub
        ElseIf _currentStep = 4 Then
            ' Only 221–299 reports have texts of their own on steps 4 and 5.
            If iReportNo > 200 And iReportNo < 300 Then
                If iReportNo > 220 Then
                    TitleLabel.Text = ":  Select server(s) for Shared Folders-list"
                    lblDescription.Text = "Select one or more servers to retrieve available shares."
                End If
            End If
        ElseIf _currentStep = 5 Then
            If iReportNo > 200 And iReportNo < 300 Then
                If iReportNo > 220 Then
                    TitleLabel.Text = ":  Select Shared Folder(s)"
                    lblDescription.Text = "Select the list of shared folders, for which you want " & _
                             "the report to be generated, from the enumerated list using the checkboxes. You " & _
                             "may also type the UNC path of a folder that is not in the list, such as a folder " & _
                             "that is not shared, and then click Add."

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Click handler for cmdCancel, which moves the wizard one step forward. A runtime error jumps
    ''' to vbHandler and is only logged. If the error happens before the increment, the wizard stays
    ''' on the current step.
    ''' </summary>
    Private Sub AdvanceWizardStep(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Dim stat As String
        Dim ProDomain As String
        Dim vComputerDet As Object = Nothing

        On Error GoTo vbHandler

        ProDomain = ""
        stat = ""

        ' Only the evaluation build (GB_FullVersion false) applies the domain restriction. On step
        ' 2 with the Selected option, the checked hosts in tvwDomServers are validated, and the
        ' wizard stays on the page after the restriction message if they fail.
        If Not mGlob.GB_FullVersion Then

#Region " V 2.3 - Evaluation Version Restriction - Point 5 "
            If fraServer.Visible = True Then
                If _currentStep = 2 And GetOption() = "All" Then
                    ''Not Implemented

                End If

                If _currentStep = 2 And GetOption() = "Selected" Then
                    'V 3.0
                    If EnumerateAndValidateHostSelection(tvwDomServers, False) = False Then
                        DatabaseHelper.ShowAppEvalDomainRestrictionMessage()
                        Exit Sub
                    End If
                End If
            End If

            If _currentStep = 2 Then
                ''Not Implemented

            End If
#End Region

        End If

        ' For the Single option a scan profile must be chosen. The placeholder entry "--Select a
        ' Profile--" stops the advance with a prompt. In the evaluation build, the chosen
        ' profile's domain list is also validated before moving on.
        If _currentStep = 2 And GetOption() = "Single" Then
            Cursor.Current = Cursors.WaitCursor

            If Me.ProfileCombo.SelectedItem.ToString = "--Select a Profile--" Then
                Cursor.Current = Cursors.Default
                MsgBox("Please select a scan profile.", vbInformation, "NTFS Security Auditor")
                Exit Sub
            End If


            If Not mGlob.GB_FullVersion Then
                If Not Me.ProfileCombo.SelectedItem.ToString = "--Select a Profile--" And _
                Not Me.ProfileCombo.SelectedItem.ToString = "" Then
                    If DatabaseHelper.IsValidScanProfileDomainList(Me.ProfileCombo.SelectedItem.ToString) = False Then
                        DatabaseHelper.ShowAppEvalDomainRestrictionMessage()
                        Exit Sub
                    End If
                End If
            End If

            Cursor.Current = Cursors.Default
        End If

        If Not Me.ActiveControl Is Nothing Then
            If LCase(Me.ActiveControl.Name) = "txtfolderpath" Then
            End If
        End If
        ' The counter is capped at _totalSteps, so a click on the last step leaves it unchanged.
        ' ToggleFrames then takes its finish branch because the button caption is "&Finish" by
        ' then.
        If _currentStep < _totalSteps Then
            _currentStep = CShort(_currentStep + 1)
        End If

        ' From the action pane both displayed numbers are one lower, so internal step 3 of 5 shows
        ' as "Step 2 of 4".
        If Me.IsInputFromActionPane = True Then
            Me.lblInfo.Text = "Step " & _currentStep - 1 & " of " & _totalSteps - 1
        Else
            Me.lblInfo.Text = "Step " & _currentStep & " of " & _totalSteps
        End If
        Me.cmdOK.Enabled = True
        Call ToggleFrames()
        Exit Sub

' The log entry names the source as cmdCancel_Click, so searches in the log must use that string.
vbHandler:
        Call WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizard", "cmdCancel_Click")

    End Sub

    ''' <summary>
    ''' Same advance logic as AdvanceWizardStep, with stricter evaluation checks. On step 2 the All
    ''' option is refused outright. For Single, the check runs on SIDAcct against the evaluation
    ''' domain list through LookupEvaluationDomainList. In the full-version case of the Single
    ''' branch, the method resets the cursor and returns without advancing.
    ''' </summary>
    Private Sub AdvanceWizardStepWithLookup(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim ProDomain As String
        Dim vComputerDet As Object = Nothing
        Dim SIDAcct As String
        On Error GoTo vbHandler

        SIDAcct = ""
        ProDomain = ""
        If Not GB_FullVersion Then

#Region " V 2.3 - Evaluation Version Restriction - Point 5 "
            If fraServer.Visible = True Then
                ' Unlike AdvanceWizardStep, the evaluation build rejects the All scope here.
                If _currentStep = 2 And GetOption() = "All" Then
                    DatabaseHelper.ShowAppEvalDomainRestrictionMessage()
                    Exit Sub
                End If

                If _currentStep = 2 And GetOption() = "Selected" Then
                    'V 3.0
                    If EnumerateAndValidateHostSelection(tvwDomServers, False) = False Then
                        DatabaseHelper.ShowAppEvalDomainRestrictionMessage()
                        Exit Sub
                    End If

                End If
            End If

            If _currentStep = 2 Then
            End If
#End Region

        End If

        If _currentStep = 2 And GetOption() = "Single" Then
            Cursor.Current = Cursors.WaitCursor

            If Me.ProfileCombo.SelectedItem.ToString = "--Select a Profile--" Then
                Cursor.Current = Cursors.Default
                MsgBox("Please select a scan profile.", vbInformation, "NTFS Security Auditor")
                Exit Sub
            End If

            If Not GB_FullVersion Then
                If Not DatabaseHelper.ISEmpty(SIDAcct) Then
                    If Not NTFSAuditorCommon.mGlob.LookupEvaluationDomainList(SIDAcct, _
                        NTFSAuditorCommon.mVariables.gvarAppEvaluationDomainList) Then

                        Cursor.Current = Cursors.Default
                        DatabaseHelper.ShowAppEvalDomainRestrictionMessage()
                        Exit Sub
                    End If
                Else
                    Cursor.Current = Cursors.Default
                    MsgBox("Unable to determine the domain to which the computer belongs.", _
                    vbExclamation, "NTFS Security Auditor")
                    Exit Sub
                End If
            Else
                Dim strError As String
                strError = "An unknown error occurred."
                If Not IsNothing(vComputerDet) Then
                    strError = vComputerDet(1)
                    vComputerDet = Nothing
                End If

                Cursor.Current = Cursors.Default
                Exit Sub
            End If

            Cursor.Current = Cursors.Default
        End If

        If Not Me.ActiveControl Is Nothing Then
            If LCase(Me.ActiveControl.Name) = "txtfolderpath" Then
            End If
        End If
        ' Same cap and label logic as in AdvanceWizardStep, so both handlers produce the same page
        ' state.
        If _currentStep < _totalSteps Then
            _currentStep = CShort(_currentStep + 1)
        End If

        If Me.IsInputFromActionPane = True Then
            Me.lblInfo.Text = "Step " & _currentStep - 1 & " of " & _totalSteps - 1
        Else
            Me.lblInfo.Text = "Step " & _currentStep & " of " & _totalSteps
        End If
        Me.cmdOK.Enabled = True
        Call ToggleFrames()
        Exit Sub

' Logged under the tag cmdCancel_Click_test, which keeps these entries apart from the other
' handler's.
vbHandler:
        Call WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizard", "cmdCancel_Click_test")

    End Sub

    ''' <summary>
    ''' Maps the three scope radio buttons to the strings compared elsewhere: optDomServers0 gives
    ''' "All" and optDomServers1 gives "Selected". Anything else, including no button checked, gives
    ''' "Single".
    ''' </summary>
    Public Function GetOption() As String
        If Me.optDomServers0.Checked = True Then
            GetOption = "All"
        ElseIf Me.optDomServers1.Checked = True Then
            GetOption = "Selected"
        Else
            GetOption = "Single"
        End If
    End Function

    ''' <summary>
    ''' Lays out the page for _currentStep. The forward button's caption chooses the mode: with
    ''' "&amp;Finish" it runs the completion work, otherwise it shows the frames for the current
    ''' step. UpdateStepDescription runs first, so any step text set below overrides it.
    ''' </summary>
    Public Sub ToggleFrames()
        Dim iReportNo As Int16
        Dim i As Short
        Dim vb6var As Object
        Dim AllDomains As String
        Dim hPtrValue As System.IntPtr

        Call UpdateStepDescription()
        iReportNo = CShort(Replace(_reportSelection.ReportKey, "Report", ""))

        If Me.cmdCancel.Text = "&Finish" Then
            _currentStep = _totalSteps
            iReportNo = CShort(Replace(_reportSelection.ReportKey, "Report", ""))

            ' The form handle is passed to LockWindowUpdate before the frames are hidden, and 0 is
            ' passed afterwards, so the layout change happens inside that bracket.
            hPtrValue = Me.Handle()

            DatabaseHelper.LockWindowUpdate(hPtrValue.ToInt32)

            Me.fraGroupsList.Visible = False
            ' All three buttons are disabled for the finish work. Only cmdOK and cmdClose are
            ' re-enabled at the end, so the forward button stays off after finishing.
            Me.cmdOK.Enabled = False
            Me.cmdClose.Enabled = False
            Me.cmdCancel.Enabled = False
            Me.fraCriteria.Visible = False
            Me.fraServer.Visible = False

            DatabaseHelper.LockWindowUpdate(0)
            iReportNo = CShort(Replace(_reportSelection.ReportKey, "Report", ""))
            ' 201–299 reports do no finish work here. For the Selected scope, Zap or ZapSQLTable
            ' is called on the active back end's config table with the condition [TaskName] is
            ' null. SaveReportConfiguration never sets TaskName, so the rows it writes fall under
            ' that same condition.
            If iReportNo > 200 And iReportNo < 300 Then
                'Not Implemented

            Else
                AllDomains = Me.GetOption()
                If AllDomains = "Selected" Then

                    If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                        Call NTFSAuditorCommon.mGlob.Zap("tblReportConfig", StartupHelpers.GObj_DataHandler.DbName("Reports"), "[TaskName] is null")
                    ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                        Call DatabaseHelper.ZapSQLTable("[BRtblReportConfig]", "NTFSSecurityAuditor-" & My.Computer.Name, "[TaskName] is null")
                    End If
                    If ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.ActiveDirectory Then

                        ' Called only in Active Directory enumeration mode. IsFilterCriteria is
                        ' true for any number below 300, so criteria and accounts are saved as
                        ' well. Numbers of 300 and above save only the scope.
                        Call SaveReportConfiguration(_reportSelection.ReportKey, iReportNo < 300)
                    End If
                End If
                ' Runs for every report outside 201–299, whatever scope option is checked.
                Call GetTreeElements()
            End If




            cmdOK.Enabled = True
            cmdClose.Enabled = True
            _isAccountSelected = False
        Else
            If _reportSelection.ReportKey <> "" Then
                iReportNo = CShort(Replace(_reportSelection.ReportKey, "Report", ""))
            End If

            ' Step 1 shows only the report list, and cmdOK is disabled there.
            If _currentStep = 1 Then
                Me.fraServer.Visible = False
                Me.fraGroupsList.Visible = False
                Me.fraCriteria.Visible = False
                Me.fraReportSelection.Visible = True
                Me.cmdOK.Enabled = False
            ElseIf _currentStep = 2 Then
                ''reset strings variables
                _serverFilter = ""
                _domainFilter = ""
                _accountFilter = ""

                If iReportNo > 200 And iReportNo < 300 Then
                Else
                    If Not Me._items Is Nothing Then
                        Call ClearCollection(Me._items)
                    End If

                    ' The condition holds for any node count, so this block runs on every entry to
                    ' step 2 for reports outside 201–299.
                    If Me.tvwDomServers.Nodes.Count = 0 Or Not Me.tvwDomServers.Nodes.Count = 0 Then
                        ' Reports is used late-bound through an Object variable.
                        ' IsOnlyDomainReport decides the second option's caption and whether the
                        ' filter strings are filled.
                        vb6var = New Reports
                        _includeDomainServers = vb6var.IsOnlyDomainReport(_reportSelection.ReportKey)
                        If _includeDomainServers = True Then
                            Me.optDomServers1.Text = "&Select Domain"
                        Else
                            Me.optDomServers1.Text = "&Select Domain/Server"
                            _serverFilter = "/server"
                            _domainFilter = "/Server"
                            _accountFilter = " This report can also be generated specifically " & _
                                                                    "for a single server by selecting the Server option."
                        End If

                        Me.lblDescription.Text = "You can either generate the report across domains by selecting" & _
                                " All Domains or for a specific domain" & _
                                _serverFilter & _
                                " by selecting the Select Domain" & _
                                _domainFilter & _
                                " option." & _
                                _accountFilter
                        vb6var = Nothing

                        Me.ResetFlag(_includeDomainServers)

                        ' The checked option is replayed through OnStepOptionChecked, so its
                        ' dependent controls match the current choice. i starts at 0 in each call,
                        ' so if no option is checked, option 0 is replayed.
                        If Me.optDomServers0.Checked = True Then
                            i = 0
                        ElseIf Me.optDomServers1.Checked = True Then
                            i = 1
                        ElseIf Me.optDomServers2.Checked = True Then
                            i = 2
                        End If

                        If i = 0 Then
                            Call OnStepOptionChecked(optDomServers0, New System.EventArgs())
                        ElseIf i = 1 Then
                            Call OnStepOptionChecked(optDomServers1, New System.EventArgs())
                        ElseIf i = 2 Then
                            Call OnStepOptionChecked(optDomServers2, New System.EventArgs())
                        Else
                        End If
                        Me._domainSelectionIndex = 0
                    End If
                End If

                If iReportNo > 200 And iReportNo < 300 Then
                Else
                    Me.fraServer.Visible = True
                End If

                Me.fraGroupsList.Visible = False
                Me.fraCriteria.Visible = False
                Me.fraReportSelection.Visible = False
                ' From the action pane, step 2 is displayed as step 1, and cmdOK is disabled there
                ' as it is on step 1.
                If Me.IsInputFromActionPane = True Then
                    Me.cmdOK.Enabled = False
                Else
                    Me.cmdOK.Enabled = True
                End If

                ' When step 2 is already the last step, the button becomes Finish here and
                ' _isInitialized is cleared.
                If _currentStep = _totalSteps Then
                    Me._isInitialized = False
                    Me.cmdCancel.Text = "&Finish"
                End If
            ElseIf _currentStep = 3 Then
                If _reportSelection.ReportKey <> "" Then
                    iReportNo = CShort(Replace(_reportSelection.ReportKey, "Report", ""))
                End If
                ' _isInitialized gates a one-time load. Criteria load for numbers below 200, and
                ' account nodes load for 101–199, only while the flag is true. The flag is cleared
                ' right after, so later passes through step 3 skip the reload.
                If Me._isInitialized = True Then
                    If iReportNo < 200 Then
                        Call LoadCriteria()
                    End If
                    If iReportNo > 100 And iReportNo < 200 Then
                        LoadAccountNodes()
                        Me.cmdRemove.Enabled = False
                    End If
                End If
                Me._isInitialized = False
                Me.fraServer.Visible = False
                ' Numbers below 100 show the criteria frame. Numbers 101–199 show the accounts
                ' list, where the forward button is enabled only when _accountTypeIndex is above
                ' 0. Exactly 100, and anything from 200 up, matches neither branch.
                If iReportNo < 100 Then
                    Me.fraCriteria.Visible = True
                    Me.lblDescription.Text = " To view the part of the report that is of more significance, change the report " & _
                            "criteria settings. Only the data that matches the specified criteria will be " & _
                            "displayed in the generated report. "

                    Call CountCheckedCriteria1()
                    CountCheckedNodes(Me.tvwCriteria2)
                    Call UpdateCancelEnabled()
                ElseIf iReportNo > 100 And iReportNo < 200 Then

                    Me.fraCriteria.Visible = False
                    Me.fraReportSelection.Visible = False
                    Me.fraGroupsList.Visible = True
                    CountCheckedNodes(Me.tvwAccounts)
                    If Me._accountTypeIndex > 0 Then
                        Me.cmdCancel.Enabled = True
                    Else
                        Me.cmdCancel.Enabled = False
                    End If
                End If
            ElseIf _currentStep = 4 Then
                ' Step 4 shows the criteria frame for every report outside 201–299. The 221–299
                ' reports change no frames here.
                Me.fraServer.Visible = False
                Me.fraReportSelection.Visible = False
                Me.fraGroupsList.Visible = False
                If iReportNo > 200 And iReportNo < 300 Then
                    If iReportNo > 220 Then
                    End If
                Else
                    Me.fraCriteria.Visible = True
                    Me.lblDescription.Text = " To view the part of the report that is of more significance, change the report " & _
                            "criteria settings. Only the data that matches the specified criteria will be " & _
                            "displayed in the generated report. "
                    Call CountCheckedCriteria1()
                    Call UpdateCancelEnabled()
                End If
            ElseIf _currentStep = 5 Then
                If iReportNo > 200 And iReportNo < 300 Then
                End If
            End If

            ' Reaching the last step on any path switches the caption, which arms the finish
            ' branch for the next call.
            If _currentStep = _totalSteps Then
                Me.cmdCancel.Text = "&Finish"
            Else
            End If
        End If

    End Sub

    ''' <summary>
    ''' Writes one row per checked item to the report config table of the active back end, and tags
    ''' each row with sReportID in ReportID. Criteria names go in Name, second-list or account
    ''' entries in Detail, and scope entries in Detail1. If no connection opens, nothing is written.
    ''' </summary>
    Private Sub SaveReportConfiguration(ByRef sReportID As String, ByRef IsFilterCriteria As Boolean, Optional ByRef vScopeData As Object = Nothing)
        Dim objConn As Object
        Dim objRS As Object
        Dim bIsConnected As Boolean
        Dim pos As Short
        Dim lvw As System.Windows.Forms.TreeView
        Dim iReportNo As Int16
        Dim objTreeNode As System.Windows.Forms.TreeNode
        Dim vChildNode As System.Windows.Forms.TreeNode
        Dim vGrandChildNode As System.Windows.Forms.TreeNode

        objConn = Nothing
        objRS = Nothing
        bIsConnected = False
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            objConn = CreateObject("ADODB.Connection")
            bIsConnected = NTFSAuditorCommon.mGlob.OpenConnection(objConn, StartupHelpers.GObj_DataHandler.DbName("Reports"))
        ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
            If DatabaseHelper.OpenDBConnectionEx(objConn, "NTFSSecurityAuditor-" & My.Computer.Name) Then
                bIsConnected = True
            End If
        End If

        If bIsConnected = True Then
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                objRS = CreateObject("ADODB.Recordset")
                Call NTFSAuditorCommon.mGlob.OpenRecordSet(objRS, "select * from tblReportConfig", objConn, _
                                        NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenDynamic, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockPessimistic)
            ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                Call mGlob.OpenRecordsetEx(objConn, objRS, "select * from [BRtblReportConfig]")
            End If


            ' With IsFilterCriteria set, the checked top-level nodes of tvwCriteria1 are saved
            ' first. Then the checked top-level nodes of tvwCriteria2 are saved for numbers below
            ' 100, or those of tvwAccounts for the rest.
            If IsFilterCriteria = True Then

                For pos = 0 To Me.tvwCriteria1.Nodes.Count - 1
                    If Me.tvwCriteria1.Nodes.Item(pos).Checked = True Then
                        objRS.AddNew()
                        objRS("Name") = Me.tvwCriteria1.Nodes.Item(pos).Text
                        objRS("ReportID") = sReportID
                        objRS.Update()
                    End If
                Next pos
                iReportNo = CShort(Replace(sReportID, "Report", ""))
                If iReportNo < 100 Then
                    lvw = tvwCriteria2
                Else
                    lvw = tvwAccounts
                End If

                For pos = 0 To lvw.Nodes.Count - 1
                    If lvw.Nodes.Item(pos).Checked = True Then
                        objRS.AddNew()
                        ''V2
                        If iReportNo < 100 Then
                            objRS("Detail") = lvw.Nodes.Item(pos).Text
                        ElseIf lvw.Nodes.Item(pos).Tag = "" Then
                            objRS("Detail") = lvw.Nodes.Item(pos).Text
                        Else
                            objRS("Detail") = Mid(lvw.Nodes.Item(pos).Text, _
                                                    InStr(lvw.Nodes.Item(pos).Text, "\") + 1)
                        End If
                        objRS("ReportID") = sReportID
                        objRS.Update()
                    End If
                Next pos

            End If

            ' Without vScopeData, the scope comes from tvwDomServers. A checked top-level node is
            ' stored alone and its children are skipped. Otherwise each checked child and each
            ' checked grandchild is stored, and nothing deeper is visited.
            If IsNothing(vScopeData) Then
                objTreeNode = Me.tvwDomServers.Nodes.Item(0) 'gets the reference to the first node
                Do While Not objTreeNode Is Nothing
                    vChildNode = objTreeNode.FirstNode

                    If objTreeNode.Checked = True Then
                        objRS.AddNew()
                        objRS("Detail1") = objTreeNode.Text
                        objRS("ReportID") = sReportID
                        objRS.Update()
                    Else
                        'Its not checked loop thru childs
                        While Not vChildNode Is Nothing

                            If vChildNode.Checked = True Then

                                objRS.AddNew()
                                objRS("Detail1") = vChildNode.Text
                                objRS("ReportID") = sReportID
                                objRS.Update()
                            End If

                            If vChildNode.Nodes.Count > 0 Then
                                For Each vGrandChildNode In vChildNode.Nodes
                                    If vGrandChildNode.Checked = True Then
                                        objRS.AddNew()
                                        objRS("Detail1") = vGrandChildNode.Text
                                        objRS("ReportID") = sReportID
                                        objRS.Update()
                                    End If
                                Next
                            End If
                            vChildNode = vChildNode.NextNode
                        End While
                    End If
                    objTreeNode = objTreeNode.NextNode
                Loop
            Else
                ' With vScopeData, each non-empty element is stored with every backslash removed,
                ' so "\\SERVER1" becomes "SERVER1".
                For pos = 0 To UBound(vScopeData)
                    If vScopeData(pos) <> "" Then
                        objRS.AddNew()

                        objRS("Detail1") = Replace(vScopeData(pos), "\", "")
                        objRS("ReportID") = sReportID
                        objRS.Update()
                    End If
                Next
            End If

            ' The recordset and connection are closed with the helpers that match the back end
            ' that opened them.
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                Call NTFSAuditorCommon.mGlob.CloseRecordset(objRS, True)
                Call NTFSAuditorCommon.mGlob.CloseConnection(objConn)
            ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then

                Call DatabaseHelper.CloseRecordsetEx(objRS)
                Call DatabaseHelper.CloseDBConnectionEx(objConn)
            End If
        End If
    End Sub

#End Region

End Class
End Namespace
