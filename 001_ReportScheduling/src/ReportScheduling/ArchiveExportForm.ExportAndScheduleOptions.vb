' Part of the archive export and scheduling form that moves export, print and email options
' between the controls and a ReportExportSettings value, and drives the schedule and
' report-selection dialogs. The chosen export format lives in _exportFormat: the option buttons
' write it when checked, SaveFormToSettings copies it out, and LoadSettingsToForm checks the
' matching button. Schedule changes from the combo box, the day check boxes, the date picker and
' the Advanced and Months dialogs all end in UpdateScheduleSummary. The criteria and
' report-selection buttons pass state into modal dialogs through shared fields, then replay a
' tree-node click so the panels show what the dialog changed.
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Namespace ReportScheduling
Partial Friend Class ArchiveExportForm
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs only for the button that becomes checked, so the unchecking of the old button never
    ''' overwrites the format. The format comes from TabIndex, 20 to 25, not from which control
    ''' raised the event; any other TabIndex leaves _exportFormat unchanged.
    ''' </summary>
    Private Sub OnExportFormatChecked(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles OptExportType0.CheckedChanged, OptExportType5.CheckedChanged, OptExportType4.CheckedChanged, OptExportType1.CheckedChanged, OptExportType2.CheckedChanged, OptExportType3.CheckedChanged
		If eventSender.Checked Then
			Dim Index As Short = eventSender.TabIndex
			Select Case Index
				Case 20
					_exportFormat = "Archive"
				Case 21
					_exportFormat = "CSV"
				Case 22
					_exportFormat = "PDF"
				Case 23
					_exportFormat = "MDB"
				Case 24
					_exportFormat = "XLS"
				Case 25
					_exportFormat = "TIFF"
			End Select
		End If
    End Sub
    ''' <summary>
    ''' Copies the form into settings. Both the recipient address and the display name come from the
    ''' same txttoaddress text. Mail body and subject come from the NTFSAuditorCommon.mGlob globals,
    ''' not from the mail settings form.
    ''' </summary>
    Private Sub SaveFormToSettings(ByRef settings As ReportExportSettings)
        settings.ExportReport = ChkExport.CheckState = System.Windows.Forms.CheckState.Checked
        settings.PrintReport = ChkPrint.CheckState = System.Windows.Forms.CheckState.Checked
        settings.ExportPath = txtExportPath.Text.Trim
        settings.ExportFormat = _exportFormat
        ' Reads the printer name at the combo box's current SelectedIndex.
        settings.PrinterName = VB6.GetItemString(cboPrinters, cboPrinters.SelectedIndex)
        ' Resets _exportFormat to "Archive" right after it is copied, so the next save gets
        ' "Archive" unless a format button is checked again first.
        _exportFormat = "Archive"
        settings.EmailReport = chkemail.CheckState = System.Windows.Forms.CheckState.Checked
        settings.SentAddress = txttoaddress.Text.Trim
        settings.DisplayName = txttoaddress.Text.Trim
        ' This needs an item selected in cbofileformat. With none selected, SelectedItem is
        ' Nothing and ToString throws.
        settings.EmailFormat = cbofileformat.SelectedItem.ToString
        ' Passes the settings' SMTPServer and FromAddress fields to
        ' DatabaseHelper.GetPreviousSettings.
        DatabaseHelper.GetPreviousSettings(settings.SMTPServer, settings.FromAddress)
        settings.MailBody = NTFSAuditorCommon.mGlob.strmailbody
        settings.MailSubject = NTFSAuditorCommon.mGlob.strmailsubject
        If chkcompress.Checked Then
            settings.IsZip = True
        Else
            settings.IsZip = False
        End If
    End Sub
    ''' <summary>
    ''' Fills the controls from settings. The email fields and the mail settings form are written
    ''' only when EmailReport is True. Otherwise they keep whatever values they had.
    ''' </summary>
    Private Sub LoadSettingsToForm(ByRef settings As ReportExportSettings)
        ChkExport.CheckState = IIf(settings.ExportReport, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
        ChkPrint.CheckState = IIf(settings.PrintReport, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
        chkemail.CheckState = IIf(settings.EmailReport, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
        If chkemail.CheckState = System.Windows.Forms.CheckState.Checked Then
            txttoaddress.Text = settings.DisplayName
            cbofileformat.SelectedItem = settings.EmailFormat
            chkcompress.CheckState = IIf(settings.IsZip, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
            _mailSettingsForm.txtMailServer.Text = settings.SMTPServer
            _mailSettingsForm.txtFromAddress.Text = settings.FromAddress
            _mailSettingsForm.txtSubject.Text = settings.MailSubject
            ' This reads txttoaddress, which was just set from DisplayName above, so it must
            ' stay after that assignment.
            _mailSettingsForm.txtToAddress.Text = txttoaddress.Text.Trim
            _mailSettingsForm.txtMailBody.Text = settings.MailBody

        End If
        txtExportPath.Text = settings.ExportPath
        ' A format that matches no case leaves the option buttons and _exportFormat as they were.
        Select Case settings.ExportFormat
            Case "Archive"
                ' Only this case checks a button directly. _exportFormat then changes only through
                ' the CheckedChanged handler, and only if the button was not already checked.
                OptExportType0.Checked = True
            Case "CSV"
                CheckExportFormatButton(21, "CSV")
            Case "PDF"
                CheckExportFormatButton(22, "PDF")
            Case "MDB"
                CheckExportFormatButton(23, "MDB")
            Case "XLS"
                CheckExportFormatButton(24, "XLS")
            Case "TIFF"
                CheckExportFormatButton(25, "TIFF")
        End Select
    End Sub
    ''' <summary>
    ''' Finds the option button whose TabIndex equals tabIndexValue and checks it. It then sets
    ''' _exportFormat explicitly, so the format is right even when the button was already checked
    ''' and no CheckedChanged event fires. For example, (22, "PDF") checks the button with TabIndex
    ''' 22 and stores "PDF".
    ''' </summary>
    Private Sub CheckExportFormatButton(ByVal tabIndexValue As Integer, ByVal format As String)
        Dim optButton As Object
        For Each optButton In New Object() {OptExportType0, OptExportType1, OptExportType2, OptExportType3, OptExportType4, OptExportType5}
            If optButton.TabIndex = tabIndexValue Then optButton.Checked = True
        Next optButton
        _exportFormat = format
    End Sub
    ''' <summary>
    ''' Schedule task indexes 0 to 3 each show their own frame. Index 6 shows FrmScheduleInfo4, and
    ''' 4 and 5 show no frame. The start time and Advanced button are enabled for 0 to 3 and
    ''' disabled for 4 to 6. Any other index, such as -1, leaves those two controls as they were.
    ''' </summary>
    Private Sub OnScheduleTaskChanged(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cboScheduleTask.SelectedIndexChanged
        FrmScheduleInfo0.Visible = (cboScheduleTask.SelectedIndex = 0)
        FrmScheduleInfo1.Visible = (cboScheduleTask.SelectedIndex = 1)
        FrmScheduleInfo2.Visible = (cboScheduleTask.SelectedIndex = 2)
        FrmScheduleInfo3.Visible = (cboScheduleTask.SelectedIndex = 3)
        FrmScheduleInfo4.Visible = (cboScheduleTask.SelectedIndex = 6)
        Select Case cboScheduleTask.SelectedIndex
            Case 0, 1, 2, 3
                dtpStartTime.Enabled = True
                cmdAdvanced.Enabled = True
            Case 4, 5, 6
                dtpStartTime.Enabled = False
                cmdAdvanced.Enabled = False
        End Select
        UpdateScheduleSummary()
    End Sub
    ''' <summary>
    ''' The summary is rebuilt from day check box changes only while _isExportChanged is True.
    ''' </summary>
    Private Sub OnRefreshRequested(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles chkday1.CheckStateChanged, chkday2.CheckStateChanged, chkday3.CheckStateChanged, chkday4.CheckStateChanged, chkday5.CheckStateChanged, chkday6.CheckStateChanged, chkday0.CheckStateChanged
        If _isExportChanged Then
            UpdateScheduleSummary()
        End If
    End Sub
    ''' <summary>
    ''' Hands _scheduleInfo to the advanced dialog, shows it modally, drops the reference once it
    ''' closes, and then rebuilds the summary.
    ''' </summary>
    Private Sub OnAdvancedClick(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdAdvanced.Click
        frmAdvanced.m_AdvTaskInfo = _scheduleInfo
        frmAdvanced.ShowDialog()
        frmAdvanced = Nothing
        UpdateScheduleSummary()
    End Sub
    ''' <summary>
    ''' Opens criteria editing for the selected report. If the dialog marks the report dirty, the
    ''' criteria are saved to the backend store and the criteria node click is replayed to refresh
    ''' the view.
    ''' </summary>
    Private Sub OnCriteriaClick(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdCriteriaSettings.Click
        Dim IsCriteria2 As Boolean
        Dim nReportId As Short
        Dim connection As Object = Nothing
        If Not tvwCriteriaSettings.SelectedNode Is Nothing Then
            ' A selected node with children is a group, not a report, so nothing is edited.
            If tvwCriteriaSettings.SelectedNode.GetNodeCount(False) > 0 Then Exit Sub
        End If
        ' The report id is the name with "Report" removed, converted to Short. For example,
        ' "Report150" gives 150, which passes the limit below. "Report250" shows the message and
        ' stops.
        nReportId = Replace(_currentReport.ReportName, "Report", "")
        If nReportId > 200 Then
            MsgBox("Criteria settings do not apply to this report", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
            Exit Sub
        End If
        CriteriaSettingsForm.gReportSettings = _currentReport
        CriteriaSettingsForm.ShowDialog()
        CriteriaSettingsForm = Nothing
        If _currentReport.IsDirty Then
            connection = CreateObject("ADODB.Connection")
            ' If the backend store cannot be opened, the edited criteria are not saved.
            If OpenBackEndStore(connection, "TempScheduleInfo") = False Then Exit Sub
            Dim strReportname As String = _currentReport.ReportName
            Dim objReports As Object = New NTFSAuditorManager.Reports
            objReports.GObj_DataHandler = StartupHelpers.GObj_DataHandler
            ' The data handler's GStr_Tab is set to "Reports-" plus the report name before the
            ' Reports object is queried.
            StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-" & strReportname
            IsCriteria2 = objReports.IsCriteria2Required(strReportname)

            Dim stringValue As String()
            Dim stringValue1 As String()
            Dim Value As String()
            Dim strDesc As String
            ' Criteria1 holds the values as one "|"-separated string. Criteria2 is split the same
            ' way below.
            stringValue = Split(_currentReport.Criteria1, "|")
            If IsCriteria2 = False Then
                strDesc = objReports.GetCriteriaDescription(strReportname, stringValue, , False)
                SaveReportCriteria(connection, strReportname, stringValue, False, strDesc, Nothing, Nothing)
            Else
                stringValue1 = Split(_currentReport.Criteria2, "|")
                strDesc = objReports.GetCriteriaDescription(strReportname, stringValue, stringValue1, False)
                Dim nRptId As Short
                nRptId = Replace(strReportname, "Report", "")
                ' Ids above 200 returned earlier, so the second branch covers ids 101 to 200. Only
                ' that branch also saves the comma-separated custom group list.
                If nRptId < 100 Then
                    SaveReportCriteria(connection, strReportname, stringValue, False, strDesc, stringValue1, Nothing)
                ElseIf nRptId > 100 And nRptId < 300 Then
                    Value = Split(_currentReport.CustomGroupsList, ",")
                    SaveReportCriteria(connection, strReportname, stringValue, False, strDesc, stringValue1, Value)
                End If
            End If
            stringValue = Nothing
            stringValue1 = Nothing
            Value = Nothing
            NTFSAuditorCommon.mGlob.CloseConnection(connection)
            objReports = Nothing
            ' Replays a click on the selected criteria node with no mouse button, so the criteria
            ' panel reloads what was just saved.
            OnCriteriaNodeClick(tvwCriteriaSettings, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwCriteriaSettings.SelectedNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds cboReports from every checked leaf node in tvwReports, walking all root nodes.
    ''' _currentStepIndex starts at -1 and stays there if no matching report is found.
    ''' </summary>
    Private Sub PopulateReportList()
        _currentStepIndex = -1
        cboReports.Items.Clear()
        Dim Node As System.Windows.Forms.TreeNode
        For Each Node In tvwReports.Nodes
            AddReportNodes(Node)
        Next Node
    End Sub
    ''' <summary>
    ''' Recursive, depth first. Every visited node gets its colours reset to the window defaults,
    ''' whether or not it is added. Leaf nodes are added by Name only when checked.
    ''' </summary>
    Private Sub AddReportNodes(ByRef Node As System.Windows.Forms.TreeNode)
        Dim TNode As System.Windows.Forms.TreeNode
        Dim Index As Integer
        Dim nReportIDToCompare As Short
        Node.BackColor = System.Drawing.SystemColors.Window
        Node.ForeColor = System.Drawing.SystemColors.WindowText
        If Node.GetNodeCount(False) = 0 And Node.Checked Then
            Index = cboReports.Items.Add(Node.Name)
            If _isStandardReport = False Then
                ' For non-standard reports, the combo index of a leaf with an id from 101 to 299
                ' is recorded. A later match overwrites an earlier one, so the last one in tree
                ' order wins. CShort fails if the name without "Report" is not numeric.
                nReportIDToCompare = CShort(VB.Replace(Node.Name, "Report", ""))
                If nReportIDToCompare > 100 And nReportIDToCompare < 300 Then _currentStepIndex = Index
            End If
        End If
        For Each TNode In Node.Nodes
            AddReportNodes(TNode)
        Next TNode
    End Sub
    ''' <summary>
    ''' The clicked button's TabIndex picks the mode: 7 is domain reports, 53 is user and group
    ''' enumeration, 65 is share enumeration, and anything else is server reports. The mode decides
    ''' which tree and which SearchInfo options go to EnterpriseForm.
    ''' </summary>
    Private Sub OnSelectReportClick(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdDomainList3.Click, cmdDomainList0.Click, cmdDomainList1.Click, cmdDomainList2.Click
        Dim objSearchInfo As NTFSAuditorCommon.SearchInfo
        Dim strReportName As String = ""
        Dim ReportId As String = ""
        Dim IsEnumUserGroups As Boolean
        Dim IsEnumShares As Boolean
        Dim ctlTree As Object
        Dim TabIndex As Short = eventSender.TabIndex
        objSearchInfo = New NTFSAuditorCommon.SearchInfo
        _isDomainReport = TabIndex = 7
        IsEnumUserGroups = TabIndex = 53
        IsEnumShares = TabIndex = 65
        If _isDomainReport Then
            ctlTree = tvwDomainReports
        ElseIf IsEnumUserGroups Then
            ctlTree = tvwReports
        ElseIf IsEnumShares Then
            ctlTree = tvwReports
        Else
            ctlTree = tvwServerReports
        End If
        If Not ctlTree.SelectedNode Is Nothing Then
            strReportName = ctlTree.SelectedNode.Text & "|" & ctlTree.SelectedNode.Name
            ReportId = ctlTree.SelectedNode.Name
        End If
        objSearchInfo.IsStandardReport = _isStandardReport
        If _isDomainReport Then
            objSearchInfo.ReportsTreeview = tvwDomainReports
            objSearchInfo.IsDomainReport = _isDomainReport
            objSearchInfo.ReportName = strReportName
            objSearchInfo.ReportID = ReportId
            If _isStandardReport Then
                objSearchInfo.LoadOnlyDomain = False
            Else
                ' For non-standard domain reports, LoadOnlyDomain is set only on step 2 with the
                ' category locked. Otherwise it keeps the value SearchInfo was created with.
                If _currentStep = 2 And _categoryLocked Then
                    objSearchInfo.LoadOnlyDomain = True
                End If
            End If
        Else
            objSearchInfo.IsDomainReport = _isDomainReport
            objSearchInfo.ReportName = strReportName
            objSearchInfo.ReportID = ReportId
            objSearchInfo.LoadOnlyDomain = False
            If IsEnumUserGroups Then
                objSearchInfo.AllowDomainSelection = False
                ' User and group enumeration allows one server and no domain selection.
                objSearchInfo.MaximumServerSelection = 1
                objSearchInfo.EnableApplyToOption = False
                objSearchInfo.EnumObjectType = "Reports-Enumeration-UserGroups"
                objSearchInfo.IsPermissionsReport = True
                objSearchInfo.CurrentStep = _currentStep
                objSearchInfo.HostSelectionDescriptionType = NTFSAuditorCommon.SearchInfo.PowerExportActionEnum.PowerExportActionUserAndGroupSelection
                objSearchInfo.ReportsTreeview = ctlTree
            ElseIf IsEnumShares Then
                objSearchInfo.EnumObjectType = "Reports-Enumeration-Shares"
                objSearchInfo.EnableApplyToOption = False
                objSearchInfo.IsPermissionsReport = True
                objSearchInfo.HostSelectionDescriptionType = NTFSAuditorCommon.SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection
                objSearchInfo.ReportsTreeview = ctlTree
            Else
                objSearchInfo.ReportsTreeview = tvwServerReports
                objSearchInfo.AllowDomainSelection = True
                objSearchInfo.MaximumServerSelection = CShort(-1)
            End If
        End If
        EnterpriseForm.gobjReportInfo = objSearchInfo
        EnterpriseForm.ShowDialog()
        EnterpriseForm = Nothing
        objSearchInfo = Nothing
        ' After the dialog closes, the panel for the chosen mode is reloaded. Domain and server
        ' reports replay a click on the selected node.
        If _isDomainReport Then
            If Not tvwDomainReports.SelectedNode Is Nothing Then
                OnDomainNodeClick(tvwDomainReports, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwDomainReports.SelectedNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
            End If
        Else
            If IsEnumUserGroups Then
                LoadHostNames(txtUsersListServerName, ctlTree.SelectedNode.Name, "Reports-Enumeration-UserGroups")
            ElseIf IsEnumShares Then
                Me.Refresh()
                ' The wait cursor covers the share reload. Hosts are reloaded only when
                ' AnyHostMissingStatus reports a host without status. The folders are always
                ' reloaded through _folderCache.
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                If AnyHostMissingStatus(tvwReports.SelectedNode.Name, "Reports-Enumeration-Shares", BackEndDbName("Enumerator")) Then
                    LoadHostsForReport(tvwReports.SelectedNode.Name)
                End If
                LoadSharedFolders(lvwFolders, tvwReports.SelectedNode.Name, BackEndDbName("Enumerator"), _folderCache)
                UpdateFolderButtonStates()
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            Else
                If tvwServerReports.SelectedNode IsNot Nothing Then
                    OnServerNodeClick(tvwServerReports, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwServerReports.SelectedNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Passes _scheduleInfo to the months dialog and rebuilds the summary when it closes.
    ''' </summary>
    Private Sub OnMonthsClick(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdMonths.Click
        frmMonths.m_TaskMonthsSel = _scheduleInfo
        frmMonths.ShowDialog()
        UpdateScheduleSummary()
    End Sub
    Private Sub OnPasswordClick(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdSetpassword.Click
        frmPassword.m_TaskPWD = _scheduleInfo
        With frmPassword
            ' Position is worked out in twips and converted back to pixels. The top is the form
            ' top, plus the gap between client height and frame height, plus label top minus label
            ' height, plus 15 twips. The left is the form left plus frame left plus label left
            ' plus 30 twips. At 96 DPI, 15 twips is 1 pixel and 30 twips is 2 pixels.
            .Top = VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(Me.Top) + (VB6.PixelsToTwipsY(Me.ClientRectangle.Height) - VB6.PixelsToTwipsY(fraScheduleSettings.Height)) + (VB6.PixelsToTwipsY(lblScheduledTask.Top) - VB6.PixelsToTwipsY(lblScheduledTask.Height)) + 15)
            .Left = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.Left) + VB6.PixelsToTwipsX(fraScheduleSettings.Left) + VB6.PixelsToTwipsX(lblScheduledTask.Left) + 30)
            .ShowDialog()
        End With
        frmPassword = Nothing
        Me.Refresh()
    End Sub
    Private Sub OnScheduleChanged(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles DtpOnce.ValueChanged
        UpdateScheduleSummary()
    End Sub
    ''' <summary>
    ''' Rebuilds the schedule summary. It has no Handles clause, so it runs only when attached with
    ''' AddHandler.
    ''' </summary>
    Private Sub OnDateChanged(ByVal eventSender As Object, ByVal eventArgs As EventArgs)
        UpdateScheduleSummary()
	End Sub
    Private Sub LoadPrinters()
        ' With Resume Next, a failing statement is skipped. For example, an error while listing
        ' printers leaves the list with the entries added before it.
        On Error Resume Next
        cboPrinters.Items.Clear()
        Dim InstalledPrinter As Object
        For Each InstalledPrinter In System.Drawing.Printing.PrinterSettings.InstalledPrinters
            cboPrinters.Items.Add(InstalledPrinter)
        Next InstalledPrinter
        ' With no printers, the print check box, printer list and label are disabled. This way,
        ' printing cannot be chosen.
        If cboPrinters.Items.Count <> 0 Then
            cboPrinters.SelectedIndex = 0
        Else
            ChkPrint.Enabled = False
            ChkPrint.BackColor = System.Drawing.SystemColors.Control
            cboPrinters.Enabled = False
            cboPrinters.BackColor = System.Drawing.SystemColors.Control
            lblPrinter.Enabled = False
        End If
        If System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count >= 1 Then
            ' _defaultPrinter is the first entry in InstalledPrinters, not necessarily the system
            ' default printer.
            _defaultPrinter = System.Drawing.Printing.PrinterSettings.InstalledPrinters.Item(0)
        End If
    End Sub
    Private Sub OnFormActivated(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles Me.Activated
        ' _hasRefreshed limits the repaint to the first activation. Later activations return at
        ' once.
        If _hasRefreshed Then Exit Sub
        _hasRefreshed = True
        Me.Refresh()
    End Sub
End Class
End Namespace
