' Drives the opening pages of a multi-step wizard that picks a built-in report and then collects
' accounts, servers and folders for it. OnFormLoad resets the step counters and checks the report
' and enumerator tables for the configured back end. It then either shows the report tree or, when
' a report was passed in from the action pane, hides that page and calls OnNextClick itself to
' skip past it. _currentStep (the page shown) and _initialStep (the last step number, chosen from
' the report number) are shared by OnNextClick, the two banner routines and CheckInputCompletion.
' cmdCancel acts as Next and cmdOK as Back. The global IsInputAlreadyGiven flag is set on
' activation when an action-pane launch sits at step 2 with no folders, and it is cleared when the
' form closes.
Option Strict Off
Option Explicit On

Imports NTFSAuditorCommon.mGlob
Imports Pelvera.Office.Application.UI
Imports NTFSAuditorManager
Imports NTFSAuditorCommon
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports ReportScheduling

Namespace NTFSAUDITOR
Partial Public Class frmBRWizardForPermission
    Inherits System.Windows.Forms.Form

    Friend WithEvents ReportGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents txtDescription As System.Windows.Forms.TextBox
    Friend WithEvents RemoveFolderButton As System.Windows.Forms.Button
    Friend WithEvents AccountNameLabel As System.Windows.Forms.Label
    Friend WithEvents AccountProfileComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ServerAccountsLabel As System.Windows.Forms.Label
    Friend WithEvents cmdReset As System.Windows.Forms.Button
    Friend WithEvents AccountTipButton As System.Windows.Forms.Button
    Friend WithEvents WizardToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents ProfileComboBox As System.Windows.Forms.ComboBox
    Public WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents cmdShareProfileInfo As System.Windows.Forms.Button
    Friend WithEvents HiddenProfileNameLabel As System.Windows.Forms.Label
    Private WithEvents mobjProcessingDialog As NTFSAuditorDomainScanner.ProcessingDialog

#Region "Properties"
    ''' <summary>
    ''' Reads and writes _progressCount directly, with no checks.
    ''' </summary>
    Public Property DCOption() As Integer
        Get
            Return _progressCount
        End Get
        Set(ByVal value As Integer)
            _progressCount = value
        End Set
    End Property

    Public Property SelectedDC() As Dictionary(Of String, String)
        Get
            Return _dcServers
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            _dcServers = value
        End Set
    End Property

    Public Property SelectedWk() As Dictionary(Of String, String)
        Get
            Return _sharePathMap
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            _sharePathMap = value
        End Set
    End Property

    ''' <summary>
    ''' Write-only, so the form reads the report only through _selectedReport. OnFormLoad reads its
    ''' ReportKey or ReportCategory, so this must be set before the form loads.
    ''' </summary>
    Public WriteOnly Property BRSelectionInfoObject() As BuiltinReportSelectionInfo
        Set(ByVal value As BuiltinReportSelectionInfo)
            _selectedReport = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by _accountsLoaded. When True, the report-selection page is skipped and step labels
    ''' are shown one lower.
    ''' </summary>
    Public Property IsInputFromActionPane() As Boolean
        Get
            Return _accountsLoaded
        End Get
        Set(ByVal value As Boolean)
            _accountsLoaded = value
        End Set
    End Property

    ''' <summary>
    ''' Declared without a type, so under Option Strict Off it reads and writes _isSearchActive as
    ''' Object.
    ''' </summary>
    Public Property IsInputFromProgram()
        Get
            Return _isSearchActive
        End Get

        Set(ByVal value)
            _isSearchActive = value
        End Set
    End Property
#End Region
    'Marks the input as given when the wizard is opened from the Report Action Pane without any folders
    Private Sub CheckInputCompletion(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Reports 222 to 225 open on the account page rather than the folder list, so they never
        ' set the flag here.
        If Not ((_selectedReport.ReportKey = "Report222") Or (_selectedReport.ReportKey = "Report223") Or (_selectedReport.ReportKey = "Report224") Or (_selectedReport.ReportKey = "Report225")) Then
            ' Once the flag is set, later activations skip the whole check until FormClosed clears
            ' it.
            If Not NTFSAuditorCommon.mGlob.IsInputAlreadyGiven Then
                If IsInputFromActionPane Then
                    If Me.Visible = True Then
                        ' From here, any error in the rest of the handler is ignored.
                        On Error Resume Next
                        If _currentStep = 2 Then

                            Dim objTmp As Object = New Object()
                            ' An empty folder list at step 2 is what marks the input as given.
                            If lvwFolders.Items.Count = 0 Then
                                NTFSAuditorCommon.mGlob.IsInputAlreadyGiven = True
                            End If

                        End If

                    End If

                End If
            End If
        End If
    End Sub
    'Resets the input flag when the form is closed
    Private Sub OnFormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Clears the process-wide flag so that the next wizard instance checks input again from
        ' scratch.
        NTFSAuditorCommon.mGlob.IsInputAlreadyGiven = False

    End Sub

    Private Sub OnFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

    End Sub
    'Initializes the wizard steps, the lists and the saved profiles
    Private Sub OnFormLoad(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim int_ReportNumber As Integer
        ' The wait cursor stays up until the end of the load, where it is restored.
        Cursor.Current = Cursors.WaitCursor
        ' A built-in report is no search (a Power Search leaves the shared flag set): its hosts
        ' are read from and saved to the report store.
        DatabaseHelper.IsSearchReport = False

        ' The tree takes the main form's image list; PopulateReportTree uses the image keys
        ' "Report" and the category name from it.
        Me.tvwBuiltinReport.ImageList = My.Forms.MainForm.ImgListTvw

        ' Only with an MDB back end and browser-service enumeration are the domain and server
        ' tables of ARKMain.lst passed to Zap.
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            If ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.BrowserService Then
                NTFSAuditorCommon.mGlob.Zap("tblDomains", CurrentPath("ARKMain.lst", True), "")
                NTFSAuditorCommon.mGlob.Zap("tblServers", CurrentPath("ARKMain.lst", True), "")
            End If
        End If

        ' Starts False; HasPrinter sets it True if any printer is listed.
        _printerInstalled = False

        'Check & see if a printer has been installed on the user's machine
        HasPrinter()

        ' _currentStep 1 is the report-selection page. _initialStep is the last step, defaulting
        ' to 2 and raised to 3 below for some reports.
        _selectedProfileIndex = 0
        _sortColumn = 0
        _currentStep2 = 0
        _currentStep = 1

        _initialStep = 2

        _finishPending = False

        ' Runs before any report data is read further down.
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            StartupHelpers.GObj_DataHandler.CheckDb("Reports")
        ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
            StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Reports")
        End If

        If (IsInputFromActionPane = True) Then
            If _selectedReport.ReportKey <> "" Then
                ' The key is "Report" plus a number, so "Report223" gives 223. An empty key leaves
                ' the number at 0, which takes the first branch.
                int_ReportNumber = CInt(Replace(_selectedReport.ReportKey, "Report", ""))
            End If

            ' Examples: 50 gives 2, 150 gives 3, 210 gives 2 and 223 gives 3. Exactly 100, 200 and
            ' 300 or more reach the final Else and give 2, and 220 takes the inner Else and also
            ' gives 2.
            If int_ReportNumber < 100 Then
                _initialStep = 2
            ElseIf int_ReportNumber > 100 And int_ReportNumber < 200 Then
                _initialStep = 3
            ElseIf int_ReportNumber > 200 And int_ReportNumber < 300 Then
                If int_ReportNumber > 220 Then
                    _initialStep = 3
                Else
                    _initialStep = 2
                End If

            Else
                _initialStep = 2
            End If

            ' UpdateStepBanner then replaces lblBanner with the step-1 title, since _currentStep
            ' is still 1.
            Me.lblBanner.Text = "Step " & _currentStep & " of " & _initialStep
            UpdateStepBanner()
        Else
            Me.lblInfo.Text = "Step " & _currentStep & " of " & _initialStep
            UpdateStepBanner()

        End If

        ' The buttons are relabelled so that cmdOK serves as Back and cmdCancel as Next. Both
        ' start disabled, and OnNextClick enables Back after each advance.
        Me.cmdOK.Text = "&Back"
        Me.cmdCancel.Text = "&Next"
        Me.cmdOK.Enabled = False
        Me.cmdCancel.Enabled = False

        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            StartupHelpers.GObj_DataHandler.CheckDb("Enumerator")
        ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
            StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Enumerator")
        End If
        tvwUserListServers.HideSelection = False
        ' All three account types start checked, and reuse of a prior enumeration follows the
        ' saved setting.
        chkUser.CheckState = CheckState.Checked
        chkLocalGroup.CheckState = CheckState.Checked
        chkGlobalGroup.CheckState = CheckState.Checked
        chkUsethisEnum.Checked = My.Settings.ReuseEnumeration
        ConfigureFolderListView(lvwFolders)
        ConfigureAccountListViews()
        PopulateServerTree(tvwSelected)
        Me.cmdAddFolder.Enabled = False
        ' Existing comments and the code give no further meaning for this value.
        _currentProfileName = "."

        If IsInputFromActionPane Then
            Me.fraReportSelection.Visible = False
            Me.frUserListServerSelection.Visible = False
            Me.frSelectAccounts.Visible = False
            Me.frShareListServerSelection.Visible = False

            ' Reports 222 to 225 start on account selection; every other action-pane report starts
            ' on the folder list.
            If (_selectedReport.ReportKey = "Report222") Or (_selectedReport.ReportKey = "Report223") Or (_selectedReport.ReportKey = "Report224") Or (_selectedReport.ReportKey = "Report225") Then
                Me.frSelectAccounts.Visible = True
                Me.frSelectAccounts.BringToFront()

            Else
                Me.frFolders.Visible = True
                Me.frFolders.BringToFront()

            End If

            Me.Text = "Built-in Report Wizard (" & _selectedReport.ReportName & ")"
            DomainTreeForms.DomainScanFunctions.LoadSavedProfiles(cboSavedProfiles, NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), NTFSAuditorCommon.mGlob.CurrentPathNew("", True))
            ' Only AccountProfileComboBox is filled on this path; cboSavedAccProfile is loaded
            ' only when the report page is shown.
            DatabaseHelper.LoadSavedAccountProfiles(AccountProfileComboBox)

            On Error Resume Next
            ' Next is pressed in code, so _currentStep moves from 1 to 2 and the user never sees
            ' the report page. Any error raised here is ignored under the Resume Next above.
            OnNextClick(cmdCancel, New System.EventArgs())

        Else

            Me.fraReportSelection.Visible = True
            Me.fraReportSelection.BringToFront()
            Me.frUserListServerSelection.Visible = False
            Me.frShareListServerSelection.Visible = False
            Me.frFolders.Visible = False

            ' Only the category of the passed-in report is listed, so _selectedReport must carry
            ' ReportCategory here.
            PopulateReportTree(_selectedReport.ReportCategory)

            Me.tvwBuiltinReport.ExpandAll()
            ' Selects the category root, which PopulateReportTree always adds, so Nodes(0) exists
            ' even if no titles come back.
            Me.tvwBuiltinReport.SelectedNode = tvwBuiltinReport.Nodes.Item(0)
            UpdateStepBanner()

            DomainTreeForms.DomainScanFunctions.LoadSavedProfiles(cboSavedProfiles, NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), NTFSAuditorCommon.mGlob.CurrentPathNew("", True))
            DatabaseHelper.LoadSavedAccountProfiles(cboSavedAccProfile)
            DatabaseHelper.LoadSavedAccountProfiles(AccountProfileComboBox)
        End If

        If ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.ActiveDirectory Then

            ' The add-domain button shows only under Active Directory enumeration with
            ' optSelectServer checked; every other case hides it.
            If (optSelectServer.Checked = True) Then
                tsbAddDomain.Visible = True
            Else
                tsbAddDomain.Visible = False
            End If
        Else
            tsbAddDomain.Visible = False

        End If

        Cursor.Current = Cursors.Default

        ' Remove starts enabled only if the folder list already holds items.
        RemoveFolderButton.Enabled = (lvwFolders.Items.Count > 0)
    End Sub
    'This procedure sets the flag if a printer is installed on the machine
    Public Sub HasPrinter()
        Dim objPrinters As Object

        'Check for printer availability
        On Error Resume Next

        ' Any single entry sets the flag. With no printers the loop body never runs, and the flag
        ' keeps its prior value, which is False after OnFormLoad.
        For Each objPrinters In System.Drawing.Printing.PrinterSettings.InstalledPrinters
            _printerInstalled = True
        Next

    End Sub

#Region "Generate UserReportList"
    'Generates a list of reports under differend categories
    Private Sub PopulateReportTree(ByVal ReportType As String)
        Dim i As Int16
        Dim Reports As Reports
        Dim ReportTitles
        Dim ReportTag As String
        Dim ReportKey As String
        Dim ReportNames() As String

        Dim ReportsNode As System.Windows.Forms.TreeNode
        ' The root node has an empty key, with the category as both its text and its image key.
        ReportsNode = tvwBuiltinReport.Nodes.Add("", ReportType, ReportType, ReportType)

        Reports = New Reports
        Reports.GObj_DataHandler = StartupHelpers.GObj_DataHandler

        ' GStr_Tab is set to "Reports-" plus the category on the same data handler that Reports
        ' uses, before GetReportTitles is called.
        StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-" & ReportType

        ReportTitles = Reports.GetReportTitles

        ' Each title is "tag;key", split at the first semicolon. For example, "Folder
        ' access;Report201" gives the node text "Folder access" and the node key "Report201".
        For i = 0 To UBound(ReportTitles)
            ReportTag = Mid(ReportTitles(i), 1, InStr(ReportTitles(i), ";") - 1)
            ReportKey = Mid(ReportTitles(i), InStr(ReportTitles(i), ";") + 1)

            With ReportsNode.Nodes.Add(ReportKey, ReportTag, "Report", "Report")
                ' Each report node is keyed by its report key and keeps its description in Tag.
                .Tag = Reports.GetReportDescription(ReportKey)
            End With
        Next i

        Reports = Nothing
        ReportTitles = Nothing
        ReportNames = Nothing

    End Sub
#End Region

#Region "UpdateStepBanner"
    'Purpose   : Sets the banner text on each step
    Private Sub UpdateStepBanner()
        Dim ReportNumber As Int16

        ' ReportNumber stays 0 at step 1. From step 2 on it is converted implicitly from the key
        ' (Option Strict Off), so "Report223" gives 223.
        If _currentStep > 1 Then
            Dim reportkey As String
            reportkey = _selectedReport.ReportKey

            ReportNumber = Replace(reportkey, "Report", "")
        End If

        If _currentStep = 1 Then

            Me.lblBanner.Text = ":  Select Report"
            Me.HeaderLabel.Text = "Select a report from the available Built-in Reports."
        ElseIf _currentStep = 2 Then

            ' Only reports 201 to 299 change the banner; for any other report, steps 2 and up
            ' leave it as it is. Above 220 the account page comes first, so the folder text
            ' follows at steps 3 to 5; at 220 or below, step 2 picks share servers.
            If ReportNumber > 200 And ReportNumber < 300 Then
                If ReportNumber > 220 Then
                    Me.lblBanner.Text = ":  Select User/Group Account(s)"
                    Me.HeaderLabel.Text = "Select user and/or group accounts for which you would like to view the permissions on files/folders."
                Else
                    Me.lblBanner.Text = ":  Select server(s) for Shared Folders-list"
                    Me.HeaderLabel.Text = _folderHelpText
                End If
            End If
        ElseIf _currentStep = 3 Then
            ' Both branches set the same text, so step 3 always asks for shared folders for
            ' reports 201 to 299.
            If ReportNumber > 200 And ReportNumber < 300 Then
                If ReportNumber > 220 Then
                    Me.lblBanner.Text = ": Select Shared Folder(s)"
                    Me.HeaderLabel.Text = _folderHelpText
                Else
                    Me.lblBanner.Text = ": Select Shared Folder(s)"
                    Me.HeaderLabel.Text = _folderHelpText
                End If
            End If
        ElseIf _currentStep = 4 Then
            If ReportNumber > 200 And ReportNumber < 300 Then
                If ReportNumber > 220 Then
                    Me.lblBanner.Text = ":  Select Shared Folder(s)"
                    Me.HeaderLabel.Text = _folderHelpText
                End If
            End If
        ElseIf _currentStep = 5 Then
            If ReportNumber > 200 And ReportNumber < 300 Then
                If ReportNumber > 220 Then
                    Me.lblBanner.Text = ":  Select Shared Folder(s)"
                    ' Step 5 spells out the folder help text instead of using _folderHelpText.
                    Me.HeaderLabel.Text = "Select the list of shared folders, for which you want the report to be generated, from the enumerated list using the checkboxes. You may also type the UNC path of a folder that is not in the list, such as a folder that is not shared, and then click Add, to add it to the list."
                End If
            End If
        End If
    End Sub
#End Region

#Region "UpdateServerStepBanner"
    'Purpose   : Sets the banner text on each step when servers are selected first
    Private Sub UpdateServerStepBanner()
        Dim ReportNumber As Int16

        If _currentStep > 1 Then
            Dim reportkey As String
            reportkey = _selectedReport.ReportKey

            ReportNumber = Replace(reportkey, "Report", "")
        End If

        If _currentStep = 1 Then

            Me.lblBanner.Text = ":  Select Report"
            Me.HeaderLabel.Text = "Select a report from the available Built-in Reports."
        ElseIf _currentStep = 2 Then

            ' In this order, a report above 220 goes server for accounts (2), accounts (3), share
            ' servers (4) and shares (5). A report from 201 to 220 goes share servers (2) and then
            ' shares (3).
            If ReportNumber > 200 And ReportNumber < 300 Then
                If ReportNumber > 220 Then
                    Me.lblBanner.Text = ":  Select a server  to view users and groups"
                    Me.HeaderLabel.Text = "Select a server, to retrieve available users and groups from."
                Else
                    Me.lblBanner.Text = ":  Select server(s) for Shared Folders-list"
                    Me.HeaderLabel.Text = "Select a server, to retrieve available Shared Folders-list from."
                End If
            End If
        ElseIf _currentStep = 3 Then
            If ReportNumber > 200 And ReportNumber < 300 Then
                If ReportNumber > 220 Then
                    Me.lblBanner.Text = ":  Select User/Group Account(s)"
                    Me.HeaderLabel.Text = "Select user and/or group accounts for which you would like to view the permissions on files/folders."
                Else
                    Me.lblBanner.Text = ": Select Shared Folder(s)"
                    Me.HeaderLabel.Text = "Select the list of shared folders, for which you want the report to be generated, from the enumerated list using the checkboxes. You may also type the UNC path of a folder that is not in the list, such as a folder that is not shared, and then click Add, to add it to the list."
                End If
            End If
        ElseIf _currentStep = 4 Then
            If ReportNumber > 200 And ReportNumber < 300 Then
                If ReportNumber > 220 Then
                    Me.lblBanner.Text = ":  Select server(s) for Shared Folders-list"
                    Me.HeaderLabel.Text = "Select one or more servers to retrieve available shares."
                End If
            End If
        ElseIf _currentStep = 5 Then
            If ReportNumber > 200 And ReportNumber < 300 Then
                If ReportNumber > 220 Then
                    Me.lblBanner.Text = ":  Select Shared Folder(s)"
                    Me.HeaderLabel.Text = "Select the list of shared folders, for which you want the report to be generated, from the enumerated list using the checkboxes. You may also type the UNC path of a folder that is not in the list, such as a folder that is not shared, and then click Add, to add it to the list."
                End If
            End If
        End If
    End Sub
#End Region

#Region "Initialize the TreeView"
    Private Sub PopulateServerTree(ByRef Objtv As TreeView)
        ' Clears the tree first so a rebuild never duplicates them, then adds the root nodes keyed
        ' "shares" and "dc".
        Objtv.Nodes.Clear()
        Objtv.Nodes.Add("shares", "shares")
        Objtv.Nodes.Add("dc", "dc")

    End Sub
#End Region

#Region "InitFolderlist"
    Private Sub ConfigureFolderListView(ByRef LW As ListView)
        LW.Refresh()
        LW.Sorting = SortOrder.Ascending
        LW.Sort()
        LW.LabelEdit = False
        LW.FullRowSelect = True
        LW.HideSelection = False
        LW.View = View.Details
        ' Items and columns are cleared, so a second call resets the list instead of appending
        ' columns.
        LW.Items.Clear()
        LW.Columns.Clear()
        LW.Columns.Add("Folder Path")
        LW.Columns.Add("Include sub-folders")
        LW.Columns.Add("Folder level")

        ' Widths are 60, 20 and 20 percent of the list width, converted to twips and back. A
        ' 500-pixel list gives about 300, 100 and 100 pixels.
        LW.Columns.Item(0).Width = TwipsToPixelsX(PixelsToTwipsX(LW.Width) * 0.6)
        LW.Columns.Item(1).Width = TwipsToPixelsX(PixelsToTwipsX(LW.Width) * 0.2)
        LW.Columns.Item(2).Width = TwipsToPixelsX(PixelsToTwipsX(LW.Width) * 0.2)
    End Sub
#End Region
#Region "Initializes AccountList"
    Private Sub ConfigureAccountListViews()
        lvwAccountsList.HideSelection = False

        lvwAccountsList.Sorting = SortOrder.Ascending
        lvwAccountsList.Sort()
        lvwAccountsList.LabelEdit = False
        lvwAccountsList.View = View.Details
        lvwAccountsList.FullRowSelect = True

        ' Columns are appended without clearing, so each call adds two more; OnFormLoad calls it
        ' once.
        lvwAccountsList.Columns.Add("Account Name")
        lvwAccountsList.Columns.Add("Account Type")


        ' Both account lists split 60/40, so a 400-pixel list gives about 240 and 160 pixels.
        lvwAccountsList.Columns.Item(0).Width = TwipsToPixelsX(PixelsToTwipsX(lvwAccountsList.Width) * 0.6)
        lvwAccountsList.Columns.Item(1).Width = TwipsToPixelsX(PixelsToTwipsX(lvwAccountsList.Width) * 0.4)


        lvwSelectedAccounts.Sorting = SortOrder.Ascending
        lvwSelectedAccounts.Sort()
        lvwSelectedAccounts.HideSelection = False
        lvwSelectedAccounts.LabelEdit = False
        lvwSelectedAccounts.FullRowSelect = True

        lvwSelectedAccounts.View = View.Details
        lvwSelectedAccounts.Columns.Add("Account Name")
        lvwSelectedAccounts.Columns.Add("Account Type")

        lvwSelectedAccounts.Columns.Item(0).Width = TwipsToPixelsX(PixelsToTwipsX(lvwSelectedAccounts.Width) * 0.6)
        lvwSelectedAccounts.Columns.Item(1).Width = TwipsToPixelsX(PixelsToTwipsX(lvwSelectedAccounts.Width) * 0.4)

    End Sub
#End Region

#Region "cmdClose_Click"
    ''' <summary>
    ''' Handles cmdClose; the Cancel text belongs to cmdCancel, which acts as Next.
    ''' </summary>
    Private Sub OnCancelClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        ' From step 2 on, the user must confirm. Answering No returns before the reset below,
        ' leaving the report's settings as they are. At step 1 the form closes without asking.
        If _currentStep >= 2 Then
            If MsgBox("Are you sure you want to close the Built-in Reports Wizard?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "NTFS Security Auditor") = MsgBoxResult.Yes Then
                Close()
            Else
                Exit Sub
            End If
        Else
            Close()
        End If

        ' For permission reports, the scan-profile and server settings stored under the report key
        ' are reset after the close request.
        If _selectedReport.IspermissionReport Then
            DatabaseHelper.ResetPermissionreportScanprofileSettings(_selectedReport.ReportKey)
            DatabaseHelper.ResetPermissionreportServerSettings(_selectedReport.ReportKey)
        End If
    End Sub
#End Region

#Region "cmdCancel_Click"
    ''' <summary>
    ''' Bound to cmdCancel, which OnFormLoad relabels Next; OnFormLoad also calls it directly to
    ''' skip the report page.
    ''' </summary>
    Private Sub OnNextClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Any error jumps to the handler, which logs it under the name cmdCancel_Click and leaves
        ' the step unchanged.
        On Error GoTo Err_Handler
        Dim i As Int16
        HelpToolTip.RemoveAll()
        ' In the evaluation build, the hosts chosen on the share-server page are validated first;
        ' a failure shows the restriction message and does not advance.
        If Not GB_FullVersion Then
            If frShareListServerSelection.Visible Then
                If Not EnumerateAndValidateHostSelection(tvwSharedFolderListServers, False) Then
                    DatabaseHelper.ShowAppEvalDomainRestrictionMessage()
                    Exit Sub
                End If
            End If
        End If

        ' At step 2 of a report above 220 (the account page), at least one account must be
        ' selected. For example, Report223 with an empty selected list stops here.
        If _currentStep = 2 Then
            i = CShort(Replace(_selectedReport.ReportKey, "Report", ""))

            If i > 220 Then
                If lvwSelectedAccounts.Items.Count = 0 Then
                    MsgBox("Select at least one user/group account.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "NTFS Security Auditor")
                    Exit Sub
                End If
            End If
        End If


        ' Pressing Next while the folder-path box has text adds that folder and stays on the page;
        ' a blank box advances as usual.
        If Me.ActiveControl IsNot Nothing Then
            If LCase(Me.ActiveControl.Name) = "txtfolderpath" Then
                If Len(Trim(Me.txtFolderPath.Text)) <> 0 Then
                    AddFolderClick(cmdAddFolder, New System.EventArgs())
                    Exit Sub
                End If
            End If
        End If

        ' The step never goes past _initialStep, so pressing Next on the last step only refreshes
        ' the label and frames.
        If _currentStep < _initialStep Then
            _currentStep = _currentStep + 1

        End If

        ' An action-pane launch skips the report page, so both numbers show one lower. Report223
        ' at step 2 of 3 reads "Step 1 of 2".
        If IsInputFromActionPane Then
            Me.lblInfo.Text = "Step " & _currentStep - 1 & " of " & _initialStep - 1
        Else
            Me.lblInfo.Text = "Step " & _currentStep & " of " & _initialStep

        End If

        ' Back becomes available after any advance, including the automatic one from OnFormLoad.
        Me.cmdOK.Enabled = True

        ToggleFrames()

        Exit Sub
Err_Handler:
        WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizardForPermission", "cmdCancel_Click")
    End Sub
#End Region

End Class
End Namespace
