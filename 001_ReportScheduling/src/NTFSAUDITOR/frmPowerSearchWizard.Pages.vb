' Drives a four-page wizard that builds and saves a DACL permission search or a SACL audit search.
' Load picks the panel set and report key from ACEOption, runs the back-end database checks and
' prepares the list views. When IsSearchLoaded is set, load also fills the pages from a saved
' search. The Next button (cmdCancel) validates the current page, advances _currentPage up to
' _maxStep and calls ToggleFrames, which raises the matching panel and refreshes the banner; once
' the last page is reached the button reads Finish, and a further press saves the search and
' closes with OK. _reportSelection must be assigned through BRSelectionInfoObject before load, and
' the shared flag mGlob.IsInputAlreadyGiven is set on activation and cleared when the form closes.
Imports Microsoft.VisualBasic.Compatibility
Imports NTFSAuditorCommon
Imports ReportScheduling

Namespace NTFSAUDITOR
Partial Public Class frmPowerSearchWizard : Inherits System.Windows.Forms.Form

#Region " MEMBER VARIABLES"
    ''' <summary>
    ''' Shared help text for folder entry; UpdateStepBanner and UpdateStepBannerFull show it as the
    ''' description on the folder pages and on the page 3 text for report ids 201 to 220.
    ''' </summary>
    Const FolderEntryHint As String = "Enter the full path of a Share or Shared Folder. " & _
                        "Click Add From to load the list of shares, Import to import a list of UNC folder paths from a text file. " & _
                        "Select a folder in the list below and Click Edit Folder Options to modify the default properties for scanning each folder."
    'Server level Enumeration option selected by the user

#End Region

#Region " PROPERTIES"

    ''' <summary>
    ''' Chooses the search kind. "DACL" and "SACL" pick the panels, the report key and the page 2
    ''' checks; the comparisons are case-sensitive, so any other value leaves _reportKey as it was
    ''' and skips the panel switch on load.
    ''' </summary>
    Public Property ACEOption() As String
        Get
            Return _aceOptionValue
        End Get
        Set(ByVal Value As String)
            _aceOptionValue = Value
        End Set
    End Property

    Public Property DCOption() As Integer
        Get
            Return _dcOptionValue
        End Get
        Set(ByVal value As Integer)
            _dcOptionValue = value
        End Set
    End Property

    ''' <summary>
    ''' The getter and setter pass the dictionary reference itself, so edits made through the
    ''' returned object change the form's own map; the other collection properties below work the
    ''' same way.
    ''' </summary>
    Public Property SelectedDC() As Dictionary(Of String, String)
        Get
            Return _accountDisplayMap
        End Get
        Set(ByVal Value As Dictionary(Of String, String))
            _accountDisplayMap = Value
        End Set
    End Property
    Public Property SelectedWk() As Dictionary(Of String, String)
        Get
            Return _folderOwnerMap
        End Get
        Set(ByVal Value As Dictionary(Of String, String))
            _folderOwnerMap = Value
        End Set
    End Property


    Public Property SelectedServerUserEnumMode() As Dictionary(Of Integer, String)
        Get
            Return _folderLookup
        End Get
        Set(ByVal value As Dictionary(Of Integer, String))
            _folderLookup = value
        End Set
    End Property

    Public Property SelectedUserEnumMode() As Dictionary(Of Integer, String)
        Get
            Return _accountIndexByRow
        End Get
        Set(ByVal Value As Dictionary(Of Integer, String))
            _accountIndexByRow = Value
        End Set
    End Property

    ''' <summary>
    ''' IsUser is stored in _isPermissionsDirty and IsLocalGroup in _isAuditDirty, so setting either
    ''' property changes those flags.
    ''' </summary>
    Public Property IsUser() As Boolean
        Get
            Return _isPermissionsDirty
        End Get
        Set(ByVal Value As Boolean)
            _isPermissionsDirty = Value
        End Set
    End Property

    Public Property IsLocalGroup() As Boolean
        Get
            Return _isAuditDirty
        End Get
        Set(ByVal Value As Boolean)
            _isAuditDirty = Value
        End Set
    End Property

    Public Property IsGlobalGroup() As Boolean
        Get
            Return _globalGroupFlag
        End Get
        Set(ByVal Value As Boolean)
            _globalGroupFlag = Value
        End Set
    End Property

    Public Property BasicPermissions() As List(Of String)
        Get
            Return Me._basicPermissionList
        End Get
        Set(ByVal value As List(Of String))
            Me._basicPermissionList = value
        End Set
    End Property

    Public Property CommonPermissions() As List(Of String)
        Get
            Return Me._accountNames
        End Get
        Set(ByVal value As List(Of String))
            Me._accountNames = value
        End Set
    End Property

    Public Property AdvancedPermissions() As List(Of String)
        Get
            Return Me._advancedPermissionList
        End Get
        Set(ByVal value As List(Of String))
            Me._advancedPermissionList = value
        End Set
    End Property

    ''' <summary>
    ''' Name of the saved search; in edit mode load shows it in the title and passes it to
    ''' LoadExistingSearch.
    ''' </summary>
    Public Property SearchReportName() As String
        Get
            SearchReportName = _searchFilter
        End Get
        Set(ByVal Value As String)
            _searchFilter = Value
        End Set
    End Property

    ''' <summary>
    ''' True puts the wizard in edit mode: load keeps the default checkboxes off, fills the pages
    ''' from the saved search, and step 4 then only requires a non-empty name instead of testing for
    ''' duplicates.
    ''' </summary>
    Public Property IsSearchLoaded() As Boolean
        Get
            IsSearchLoaded = _isFolderListChanged
        End Get
        Set(ByVal Value As Boolean)
            _isFolderListChanged = Value
        End Set
    End Property

    ''' <summary>
    ''' Load sets this to the current date as yyyy-mm-dd, a space, and the time with its colons
    ''' turned into dots.
    ''' </summary>
    Public Property TempReportName() As String
        Get
            Return _lastSearchTerm
        End Get
        Set(ByVal Value As String)
            _lastSearchTerm = Value
        End Set
    End Property
    ''' <summary>
    ''' Write-only. It must be assigned before the form loads, because the Load, Activated and
    ''' FormClosing handlers all read _reportSelection and load writes its ReportKey.
    ''' </summary>
    Public WriteOnly Property BRSelectionInfoObject() As BuiltinReportSelectionInfo
        Set(ByVal Value As BuiltinReportSelectionInfo)
            _reportSelection = Value
        End Set
    End Property

    Public Property ASACLInfo() As NTFSAuditorCommon.AuditInfoSelection
        Get
            Return _auditInfoSelection
        End Get
        Set(ByVal Value As NTFSAuditorCommon.AuditInfoSelection)
            _auditInfoSelection = Value
        End Set
    End Property

    Public Property IsInputFromActionPane() As Boolean
        Get
            IsInputFromActionPane = _actionPaneInput
        End Get
        Set(ByVal Value As Boolean)
            _actionPaneInput = Value
        End Set
    End Property

    ''' <summary>
    ''' Typed as Object and stored in _isSearchEnabled; ToggleFrames sets it True and then False
    ''' when page 1 opens with an empty folder list.
    ''' </summary>
    Public Property IsInputFromProgram() As Object
        Get
            IsInputFromProgram = _isSearchEnabled
        End Get
        Set(ByVal Value As Object)
            _isSearchEnabled = Value
        End Set
    End Property
#End Region


#Region " EVENT PROCS "

    ''' <summary>
    ''' Handles Activated, so it runs on every activation. For Report255 in new mode, while the
    ''' global flag is still False and page 1 shows an empty folder list, it sets
    ''' mGlob.IsInputAlreadyGiven, so later activations skip the block; On Error Resume Next
    ''' silences any failure inside it.
    ''' </summary>
    Private Sub OnFormLoad(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Dim objFormObject As System.Object
        If _reportSelection.ReportKey = "Report255" And Not IsSearchLoaded Then
            If NTFSAuditorCommon.mGlob.IsInputAlreadyGiven = False Then
                If Visible = True Then
                    On Error Resume Next
                    If _currentPage = 1 Then
                        objFormObject = New Object
                        If lvwFolders.Items.Count = 0 Then
                            NTFSAuditorCommon.mGlob.IsInputAlreadyGiven = True
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clears the shared flag so the next opening of the wizard can set it again on activation.
    ''' </summary>
    Private Sub OnFormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        NTFSAuditorCommon.mGlob.IsInputAlreadyGiven = False
    End Sub

    ''' <summary>
    ''' Asks for confirmation only when IsDialogCancelled is set, as cmdClose does. Answering No
    ''' cancels the close and sets the result to Cancel; answering Yes lets the form close.
    ''' </summary>
    Private Sub OnFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim objResponse As System.Windows.Forms.DialogResult
        If _reportSelection.IsDialogCancelled = True Then
            objResponse = MessageBox.Show("Are you sure you want to close the Power Search Wizard?", "NTFS Security Auditor", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If objResponse = Windows.Forms.DialogResult.No Then
                e.Cancel = True
                _reportSelection.IsDialogCancelled = True
                Me.DialogResult = DialogResult.Cancel
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles Load despite its name. The order matters: _reportKey is chosen from ACEOption before
    ''' it is copied into _reportSelection and before UpdateStepBanner parses it. For example,
    ''' "SACL" gives Report256, so the banner id is 256 and the four-step texts apply.
    ''' </summary>
    Private Sub OnFormShown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim blnIncurInheritedPermissions As Boolean
        Dim strReportOption As String = String.Empty

        Try
            If ACEOption = "DACL" Then
                pnlSACL.SendToBack()
                ContentPanel.BringToFront()
                _reportKey = "Report255"
                Me.Text = "Power Search Wizard"
            ElseIf ACEOption = "SACL" Then
                ContentPanel.SendToBack()
                pnlSACL.BringToFront()
                _reportKey = "Report256"
                Me.Text = "Power Search Wizard"
            End If
            cmdAddFolder.Enabled = False

            ' BackEndDatabase MDB takes the CheckDb path and SQL takes the SQL table path; any
            ' other value skips the table checks.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                StartupHelpers.GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If

            ' ToggleFrames parses _reportSelection.ReportKey while UpdateStepBanner parses
            ' _reportKey, so both must hold the same value.
            _reportSelection.ReportKey = _reportKey

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                StartupHelpers.GObj_DataHandler.CheckDb("Power Search")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Power Search")
            End If

            ' Columns are built before LoadExistingSearch runs. SetupFolderListColumns clears
            ' items as well as columns, so running it later would wipe the folders loaded from a
            ' saved search.
            SetupFolderListColumns(lvwFolders)
            SetupAccountListColumns()

            DatabaseHelper.LoadSavedAccountProfiles(Me.AccountComboBox)

            ' Generic title first; in edit mode it is replaced further down with the search name.
            Me.Text = "Power Search Wizard - New"

            'by default check the hide identical permissions option
            Me.chkHideIdenticalPermissions.CheckState = System.Windows.Forms.CheckState.Checked
            ' IIf evaluates both arguments, so DbName and SingleSQLDbName are both called
            ' whichever back end is active. The chosen name and the Power Search table name go to
            ' GetFolderPermBuiltinReportLevelOptions along with strReportOption and
            ' blnIncurInheritedPermissions.
            GetFolderPermBuiltinReportLevelOptions(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Power Search"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search")), strReportOption, blnIncurInheritedPermissions, StartupHelpers.GObj_DataHandler.GetTableResName("Power Search"), "")

            ' VB6.Format gives yyyy-mm-dd, then the time text has its colons replaced, so a time
            ' shown as 14:05:09 becomes 14.05.09.
            TempReportName = VB6.Format(Today, "yyyy-mm-dd") & " " & Replace(TimeOfDay(), ":", ".")

            ' The buttons are reused: cmdOK acts as Back and cmdCancel as Next, later Finish. Both
            ' start disabled, and OnNextClick enables Back on each press that passes validation.
            cmdOK.Text = "&Back"
            cmdCancel.Text = "&Next"
            cmdOK.Enabled = False
            cmdCancel.Enabled = False

            ' Four pages: folders, ACE or audit type and permissions, accounts, and save.
            ' OnNextClick never moves _currentPage past _maxStep.
            _maxStep = 4
            _currentPage = 1

            UpdateStepBanner()

            'Bringing the Folder selection frame on top
            pnlFolders.BringToFront()
            optBasicPermission.Checked = True
            optShowBoth.Checked = True
            optSaclShowBoth.Checked = True

            ' A new search starts with every ACE and audit type ticked, which also satisfies the
            ' page 2 checks in OnNextClick.
            If IsSearchLoaded = False Then

                chkAllow.Checked = True
                chkDeny.Checked = True
                chkFailure.Checked = True
                chkSuccess.Checked = True

            End If

            ' In edit mode the saved values are loaded after the defaults above, so the loaded
            ' values win.
            If IsSearchLoaded = True Then
                Me.Text = "Power Search Wizard - Edit [" + SearchReportName + "]"
                LoadExistingSearch(SearchReportName)
            End If
            ' Remove is enabled only when the list holds folders, for example after a saved search
            ' has loaded some.
            cmdRemove.Enabled = Me.lvwFolders.Items.Count > 0

        Catch ex As Exception
            ' Any failure is logged and swallowed, so the form still opens with whatever setup
            ' finished before the exception.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "frmPowerSearch_Load")
        End Try

    End Sub
#End Region

#Region " GENERAL PROCS "

    ''' <summary>
    ''' Sets the banner and description for the current page from the numeric report id. Ids 221 to
    ''' 299 get the four-step texts, and on page 3 ids 201 to 220 get the seven-step shared-folder
    ''' text; any other id or page leaves both labels unchanged. For example, "Report255" on page 2
    ''' with ACEOption not "DACL" gives "Step 2 of 4: Select Audit Type and Permissions".
    ''' </summary>
    Private Sub UpdateStepBanner()
        Dim intReportId As Short

        If _currentPage > 0 Then
            ' Strips the prefix and converts the rest, so "Report256" becomes 256. _reportKey must
            ' hold Report followed by a number here, or CShort raises an error that reaches the
            ' caller's handler.
            intReportId = CShort(Replace(_reportKey, "Report", ""))
        End If

        If _currentPage = 3 Then
            If intReportId > 200 And intReportId < 300 Then
                If intReportId > 220 Then
                    lblBanner.Text = "Step 3 of 4: Select User/Group Account(s) (Optional)"
                    lblDescription.Text = " This step is optional. Use this step to select specific user and/or group accounts for which you would like to view the permissions on files/folders."
                Else
                    lblBanner.Text = "Step 2 of 7: Select Shared Folder(s)"
                    lblDescription.Text = FolderEntryHint
                End If
            End If
        Else
            If _currentPage = 1 Then
                If intReportId > 200 And intReportId < 300 Then
                    If intReportId > 220 Then
                        lblBanner.Text = "Step 1 of 4: Select Shared Folder(s) / Files"
                        lblDescription.Text = FolderEntryHint
                    End If
                End If
            Else
                If _currentPage = 2 Then

                    If intReportId > 200 And intReportId < 300 Then
                        If intReportId > 220 Then
                            If Me.ACEOption = "DACL" Then

                                lblBanner.Text = "Step 2 of 4: Select Access Control Entry Type and Permissions"
                                lblDescription.Text = "Select ACE type and permissions to search in the Access Control List of the selected share(s) / folder(s) / file(s)."

                            Else

                                lblBanner.Text = "Step 2 of 4: Select Audit Type and Permissions"
                                lblDescription.Text = "Select Audit type and permissions to search in the Audit Control List of the selected share(s) / folder(s) / file(s)."

                            End If
                        End If
                    End If
                Else

                    If _currentPage = 4 Then
                        If intReportId > 200 And intReportId < 300 Then
                            If intReportId > 220 Then
                                lblBanner.Text = "Step 4 of 4: Save Search"
                                lblDescription.Text = "Enter a name and description for the search."
                            End If
                        End If
                    Else
                        If _currentPage = 7 Then
                            If intReportId > 200 And intReportId < 300 Then
                                If intReportId > 220 Then
                                    lblBanner.Text = "Step 7 of 7: Summary"
                                    lblDescription.Text = "Shows the details of the inputs selected for the report. Navigate through the tabs for changing the inputs."
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same banner logic keyed by a wider set of page codes in a Select Case. Code 11 sets its text
    ''' for any id, codes 51 and 3 split ids 221 to 299 from 201 to 220, and the rest change the
    ''' labels only for ids 221 to 299. Code 3 here drops the "(Optional)" wording used by
    ''' UpdateStepBanner, and code 2 has no DACL/SACL split.
    ''' </summary>
    Private Sub UpdateStepBannerFull()
        Dim intReportId As Short

        If _currentPage > 0 Then
            intReportId = CShort(Replace(_reportKey, "Report", ""))
        End If

        Select Case _currentPage

            Case 11
                lblBanner.Text = "Step 1 of 7: Select Report"
                lblDescription.Text = "This window shows the list of Built-in reports available for the selected Built-in report category. Select any Report to proceed."

            Case 51
                If intReportId > 200 And intReportId < 300 Then
                    If intReportId > 220 Then
                        lblBanner.Text = "Step 1 of 7 : Select a server to view users and groups"
                        lblDescription.Text = "Select a server or a Scan Profile (Computers) or a Scan Profile (Users/Groups) to retrieve available users and groups from."
                    Else
                        lblBanner.Text = "Step 1 of 7: Select server(s) for Shared Folders-list"
                        lblDescription.Text = FolderEntryHint
                    End If
                End If

            Case 3
                If intReportId > 200 And intReportId < 300 Then
                    If intReportId > 220 Then
                        lblBanner.Text = "Step 3 of 4: Select User/Group Account(s)"
                        lblDescription.Text = "Select the user and/or group accounts for which you would like to view the permissions on files/folders."
                    Else
                        lblBanner.Text = "Step 2 of 7: Select Shared Folder(s)"
                        lblDescription.Text = FolderEntryHint
                    End If
                End If

            Case 1
                If intReportId > 200 And intReportId < 300 Then
                    If intReportId > 220 Then
                        lblBanner.Text = "Step 1 of 4: Select Shared Folder(s) / Files"
                        lblDescription.Text = FolderEntryHint
                    End If
                End If

            Case 44
                If intReportId > 200 And intReportId < 300 Then
                    If intReportId > 220 Then
                        lblBanner.Text = "Step 4 of 7: Select Shared Folder(s)"
                        lblDescription.Text = "Select the list of shared folders, for which you want the report to be generated, from the enumerated list using the checkboxes. You may also type the UNC path of a folder that is not in the list, such as a folder that is not shared, and then click Add, to add it to the list."
                    End If
                End If

            Case 2
                If intReportId > 200 And intReportId < 300 Then
                    If intReportId > 220 Then
                        lblBanner.Text = "Step 2 of 4: Select Access Control Type and Permissions"
                        lblDescription.Text = "Select the access control type and permissions to search in ACE of the selected folder(s). "
                    End If
                End If

            Case 41
                If intReportId > 200 And intReportId < 300 Then
                    If intReportId > 220 Then
                        lblBanner.Text = "Step 4 of 4: Select Permissions"
                        lblDescription.Text = "Select the list of permissions, for which you want to search ACE list and reports to be generated. Click Advanced Permissions, to select advanced permissions for searching."
                    End If
                End If

            Case 4
                If intReportId > 200 And intReportId < 300 Then
                    If intReportId > 220 Then
                        lblBanner.Text = "Step 4 of 4: Save Search"
                        lblDescription.Text = "Enter a name and description for the search."
                    End If
                End If

            Case 7
                If intReportId > 200 And intReportId < 300 Then
                    If intReportId > 220 Then
                        lblBanner.Text = "Step 7 of 7: Summary"
                        lblDescription.Text = "Shows the details of the inputs selected for the report. Navigate through the tabs for changing the inputs."
                    End If
                End If

        End Select


    End Sub

    ''' <summary>
    ''' Variant driven by _reportSelection.ReportKey rather than _reportKey, with shorter ": ..."
    ''' banners. Both labels are cleared first, so a page or id with no match ends up blank, and the
    ''' id is parsed only past page 1. For example, page 3 gives ": Select Shared Folder(s)" for
    ''' Report210 and ": Select User/Group Account(s)" for Report255.
    ''' </summary>
    Private Sub UpdateBannerForReport()
        Dim intReportId As Short

        If _currentPage > 1 Then
            intReportId = CShort(Replace(_reportSelection.ReportKey, "Report", ""))
        End If

        lblBanner.Text = ""
        lblDescription.Text = ""

        If _currentPage = 1 Then
            lblBanner.Text = ":  Select Report"
            lblDescription.Text = "This window shows the list of Built-in reports available for the selected Built-in report category. Select any Report to proceed."
        Else
            If _currentPage = 2 Then
                If intReportId > 200 And intReportId < 300 Then

                    If intReportId > 220 Then
                        lblBanner.Text = ":  Select a server  to view users and groups"
                        lblDescription.Text = "Select a server, to retrieve available users and groups from."
                    Else
                        lblBanner.Text = ":  Select server(s) for Shared Folders-list"
                        lblDescription.Text = "Select a server, to retrieve available Shared Folders-list from."
                    End If
                End If
            Else
                If _currentPage = 3 Then
                    If intReportId > 200 And intReportId < 300 Then

                        If intReportId > 220 Then
                            lblBanner.Text = ":  Select User/Group Account(s)"
                            lblDescription.Text = "Select the user and/or group accounts for which you would like to view the permissions on files/folders."
                        Else
                            lblBanner.Text = ": Select Shared Folder(s)"
                            lblDescription.Text = "Select the list of shared folders, for which you want the report to be generated, from the enumerated list using the checkboxes. You may also type the UNC path of a folder that is not in the list, such as a folder that is not shared, and then click Add, to add it to the list."
                        End If
                    End If
                Else

                    If _currentPage = 4 Then
                        If intReportId > 200 And intReportId < 300 Then
                            If intReportId > 220 Then
                                lblBanner.Text = ":  Select server(s) for Shared Folders-list"
                                lblDescription.Text = "Select one or more servers to retrieve available shares."
                            End If
                        End If
                    Else
                        If _currentPage = 5 Then
                            If intReportId > 200 And intReportId < 300 Then
                                If intReportId > 220 Then
                                    lblBanner.Text = ":  Select Shared Folder(s)"
                                    lblDescription.Text = "Select the list of shared folders, for which you want the report to be generated, from the enumerated list using the checkboxes. You may also type the UNC path of a folder that is not in the list, such as a folder that is not shared, and then click Add, to add it to the list."
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Resets the folder list: items and columns are cleared, so a later call empties the list.
    ''' Column widths are fractions of the control width taken through a twips round trip; a 500
    ''' pixel list gets 300, 100 and 100 pixels for the 0.6, 0.2 and 0.2 shares.
    ''' </summary>
    Private Sub SetupFolderListColumns(ByRef objListView As System.Windows.Forms.ListView)

        With objListView
            .Refresh()

            .Sorting = SortOrder.Ascending
            .Sort()
            .LabelEdit = False
            .FullRowSelect = True
            .HideSelection = False 'this property is for always showing the focus in the listview
            .View = View.Details
            .Items.Clear()
            .Columns.Clear()


            'Add column header
            .Columns.Add("Folder Path")
            .Columns.Add("Include sub-folders")
            .Columns.Add("Folder level")

            'Width of first Column
            .Columns(0).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(CDbl(.Width)) * 0.6)

            'Width of Second Column
            .Columns(1).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(CDbl(.Width)) * 0.2)

            'Width of Third Column
            .Columns(2).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(CDbl(.Width)) * 0.2)


        End With


    End Sub

    ''' <summary>
    ''' Adds the Account Name and Account Type columns at 60% and 40% of the list width. Unlike
    ''' SetupFolderListColumns it clears neither columns nor items, so each call appends two more
    ''' headers; load calls it once.
    ''' </summary>
    Private Sub SetupAccountListColumns()
        With lvwSelectedAccounts
            .Sorting = SortOrder.Ascending
            .Sort()
            .HideSelection = False 'this property is for always showing the focus in the listview
            .LabelEdit = False
            .FullRowSelect = True
            .View = View.Details

            'Add column header
            .Columns.Add("Account Name")
            .Columns.Add("Account Type")

            'Width of first Column
            .Columns(0).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(CDbl(lvwSelectedAccounts.Width)) * 0.6)
            'Width of Second Column
            .Columns(1).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(CDbl(lvwSelectedAccounts.Width)) * 0.4)
        End With
    End Sub

#End Region

    ''' <summary>
    ''' Handles cmdClose. Setting IsDialogCancelled first makes OnFormClosing ask for confirmation,
    ''' and the flag stays True if the user answers No.
    ''' </summary>
    Private Sub OnCancelClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click

        _reportSelection.IsDialogCancelled = True
        Me.Close()

    End Sub

    ''' <summary>
    ''' Replaces all nodes with two roots whose keys match their text, so they can be found by key
    ''' as "shares" and "dc".
    ''' </summary>
    Private Sub PopulateTreeRoots(ByRef objTree As System.Windows.Forms.TreeView)

        objTree.Nodes.Clear()
        objTree.Nodes.Add(key:="shares", Text:="shares")
        objTree.Nodes.Add(key:="dc", Text:="dc")

    End Sub

    ''' <summary>
    ''' Handles cmdCancel, which is labelled Next, and Finish on the last page. It validates the
    ''' current page and lets Next add a typed folder path instead of moving on. It then advances
    ''' _currentPage, capped at _maxStep, and calls ToggleFrames.
    ''' </summary>
    Private Sub OnNextClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click

        On Error GoTo cmdCancel_Click_Error
        Dim strSelectedAT As Object = Nothing
        Me.FolderToolTip.RemoveAll()
        ' On page 2, a DACL search with optBasicPermission or optAdvPermission selected needs
        ' chkAllow or chkDeny ticked; other radio choices skip this check. A SACL
        ' search needs at least one of the three audit checkboxes.
        If _currentPage = 2 Then
            If Me.ACEOption = "DACL" Then
                If Me.optBasicPermission.Checked = True Then
                    If Not (Me.chkAllow.Checked Or Me.chkDeny.Checked) Then
                        MessageBox.Show("Select atleast one ACE type to search", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If
                ElseIf (Me.optAdvPermission.Checked = True) Then
                    If Not (Me.chkAllow.Checked Or Me.chkDeny.Checked) Then
                        MessageBox.Show("Select atleast one ACE type to search", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If
                End If

            Else

                ' chkAll counts as an audit type here alongside success and failure.
                If Not (Me.chkSuccess.Checked Or Me.chkFailure.Checked Or Me.chkAll.Checked) Then
                    MessageBox.Show("Select atleast one audit type to search", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

            End If
        End If

        ' Step 4 name rules: editing needs a non-empty name. A new search may leave the name
        ' empty, and ToggleFrames then saves it under a placeholder. A typed name must pass
        ' IsValidSearchReport, and a False result is reported as an existing search.
        If _currentPage = 4 Then
            If IsSearchLoaded Then
                If String.IsNullOrEmpty(Me.txtReportName.Text.Trim()) Then
                    MessageBox.Show("Enter a name for the report", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
            Else
                If (Not String.IsNullOrEmpty(Me.txtReportName.Text.Trim())) Then
                    If (Not IsValidSearchReport(Me.txtReportName.Text.Trim())) Then
                        MessageBox.Show("Search already exists.", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If
                End If
            End If

        End If

        ' If the folder path box has focus and holds text, Next adds that folder and stays on the
        ' page. After a successful add the box is empty, so the next press moves on.
        If Not Me.ActiveControl Is Nothing Then

            If LCase(Me.ActiveControl.Name) = "txtfolderpath" Then
                If Len(Trim(Me.txtFolderPath.Text)) <> 0 Then
                    OnAddFolderClick(cmdAddFolder, New System.EventArgs())
                    Exit Sub
                End If
            End If
        End If


        ' From page 3 a press goes to 4; from page 4 it stays at 4, so ToggleFrames can act on the
        ' Finish label.
        If _currentPage < _maxStep Then
            _currentPage = _currentPage + 1
        End If
        cmdOK.Enabled = True

        ToggleFrames()

        Exit Sub

' Any runtime error in the handler is logged and the handler ends.
cmdCancel_Click_Error:

        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "cmdCancel_Click")

    End Sub

    ''' <summary>
    ''' Validates the typed UNC path, rejects a path already listed, resolves the server's domain
    ''' and adds the path as a checked row. For example, \\srv\share\ loses its trailing backslash
    ''' and becomes \\srv\share before any check.
    ''' </summary>
    Private Sub OnAddFolderClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAddFolder.Click
        On Error GoTo cmdAddFolder_Click_Error

        Dim strServerName As String = ""
        Dim strDomainName As String = ""
        Dim strNetBIOSName As String = ""
        Dim strListViewDomainName As String
        Dim objError As Object = Nothing
        Dim strErrorMessage As String = ""
        Dim strTextBoxFolderPath As String

        '   Validate folder path before adding
        '   we will check if the UNC path is valid

        strTextBoxFolderPath = Trim(txtFolderPath.Text)
        ' Only one trailing backslash is removed; the duplicate check and the stored row both use
        ' the trimmed form.
        If Microsoft.VisualBasic.Strings.Right(strTextBoxFolderPath, 1) = "\" Then
            strTextBoxFolderPath = Mid(strTextBoxFolderPath, 1, Len(strTextBoxFolderPath) - 1)
        End If
        If (DatabaseHelper.IsValidUNCPath(strTextBoxFolderPath) = False) Then
            MsgBox("The share/folder UNC path is incorrect.", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
            Exit Sub
        End If

        If DatabaseHelper.ListItemPresent(lvwFolders, strTextBoxFolderPath) = True Then
            MsgBox("The specified share/folder UNC path already exists in the list.", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
            Exit Sub
        End If

        ' Unless GB_FullVersion is set, the domain must resolve before anything is added, and an
        ' empty domain or a failed lookup stops with a message. If no server name can be taken
        ' from the path, this check is skipped.
        If mGlob.GB_FullVersion = False Then
        If DatabaseHelper.GetComputerNameFromUncPath(strTextBoxFolderPath, strServerName) = True Then


            If NTFSAuditorCommon.mGlob.GetComputerDomainName(strServerName, Nothing, Nothing, True, Me.Handle.ToInt32(), strDomainName, strNetBIOSName, objError) = True Then

                ' Only the Else branch acts: an empty domain after a successful lookup stops the
                ' add.
                If DatabaseHelper.ISEmpty(strDomainName) = False Then
                Else
                    MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                    Exit Sub
                End If
            Else
                strErrorMessage = "An unknown error occurred."
                If IsNothing(objError) = False Then
                    ' objError is indexed as an array, and element 1 supplies the text shown to
                    ' the user.
                    strErrorMessage = objError(1)
                    objError = Nothing
                End If
                MsgBox("Unable to determine domain name to which the computer belongs." & vbCrLf & vbCrLf & "The following error occurred while connecting to " & Trim(strServerName) & ":" & vbCrLf & strErrorMessage, MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                Exit Sub
            End If



        End If
        End If

        ' The lookup repeats for every version and its result is not checked, so when it yields no
        ' domain the folder is still added.
        DatabaseHelper.GetComputerNameFromUncPath(strTextBoxFolderPath, strServerName)

        'now get the domain name
        NTFSAuditorCommon.mGlob.GetComputerDomainName(strServerName, Nothing, Nothing, True, Me.Handle.ToInt32(), strDomainName, strNetBIOSName, objError)


        'Add Folder to the list of folders to be scaned
        If DatabaseHelper.ISEmpty(strDomainName) = False And DatabaseHelper.ISEmpty(strNetBIOSName) = False Then
            strListViewDomainName = String.Empty
            strListViewDomainName = "D" & strDomainName & "\" & strNetBIOSName

            AddFolderItem(lvwFolders, strTextBoxFolderPath, _sharedFolders, strDomainName)
        Else
            AddFolderItem(lvwFolders, strTextBoxFolderPath, _sharedFolders, "")
        End If

        'now we need to check the checkbox of the just added folder
        lvwFolders.Items(LCase(strTextBoxFolderPath)).Checked = True

        UpdateButtonStates()

        ' Clearing the box stops OnNextClick's folder-box shortcut from firing again for this
        ' path.
        Me.txtFolderPath.Text = vbNullString
        If IsNothing(objError) = False Then
            objError = Nothing
        End If

        Exit Sub

' Errors anywhere in the add, such as no row found for the key at the check step, are logged and
' the handler ends.
cmdAddFolder_Click_Error:

        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "cmdAddFolder_Click")

    End Sub


#Region " GENERAL PROC "
    ''' <summary>
    ''' Shows the panel for _currentPage and finishes the wizard. It refreshes the banner first,
    ''' then, if the Next button already reads Finish, saves the search and closes with OK. The
    ''' label switches to Finish only at the end of this method, so arriving on the last page does
    ''' not save; only a further Next press does.
    ''' </summary>
    Public Sub ToggleFrames()

        Dim synID As Short
        Dim strSelectedDomain As String = ""
        Dim strSeletedServerOrDirectory As String = ""
        Dim iCtr As Short = 0
        Dim strTokens As New List(Of String)
        Dim colSelectedDictionary As New Dictionary(Of String, List(Of String))

        Try
            UpdateStepBanner()

            ' synID is fixed at 255 here, so the Finish check runs for every report; it is parsed
            ' again from the report key afterwards.
            synID = 255
            If synID > 200 And synID < 300 Then

                If Me.cmdCancel.Text = "&Finish" Then

                    Dim strSearchName As String
                    strSearchName = Me.txtReportName.Text.Trim()
                    If (String.IsNullOrEmpty(strSearchName)) Then
                        strSearchName = "<New search(unsaved)>"
                    End If
                    Me.SaveSearch(False, strSearchName)
                    Me.DialogResult = DialogResult.OK
                    Me.Close()

                End If

            End If

            ' An empty ReportKey keeps synID at 255, so page 1 still takes the 221 to 299 path.
            If _reportSelection.ReportKey <> "" Then
                synID = CShort(Replace(_reportSelection.ReportKey, "Report", ""))
            End If


            If _currentPage = 1 Then
                pnlFolders.Visible = True
                'Bringing the Folder selection frame on top
                pnlFolders.BringToFront()
                If synID > 200 And synID < 300 Then
                    If synID > 220 Then

                        If synID > 200 And synID < 300 Then
                            If synID > 220 Then
                                If lvwFolders.Items.Count = 0 Then
                                    Dim objFormObject As Object
                                    objFormObject = New Object
                                    IsInputFromProgram = True
                                    IsInputFromProgram = False
                                End If
                                ' Runs on each entry to page 1 through ToggleFrames, whether or
                                ' not folders are already listed.
                                ProcessSpecicUserShareInput()
                            End If
                        End If
                    End If
                End If
            Else
                If _currentPage = 2 Then
                    ' Page 2 shows InnerPanel for DACL and pnlSACL for SACL, matching the
                    ' panel order set on load.
                    If Me.ACEOption = "DACL" Then
                        Me.InnerPanel.Visible = True
                        'Bringing the ACE frame on top
                        InnerPanel.BringToFront()
                        ' Every node is expanded each time page 2 is shown.
                        trvAdvancedPermissions.ExpandAll()
                    ElseIf Me.ACEOption = "SACL" Then
                        pnlSACL.Visible = True
                        'Bringing the Audit Frame to the Top
                        pnlSACL.BringToFront()
                        trvAuditPermissions.ExpandAll()
                    End If
                Else
                    If _currentPage = 3 Then
                        'Bring the Account selection frame to the top
                        pnlAccountsSelection.Visible = True
                        pnlAccountsSelection.BringToFront()
                    Else
                        If _currentPage = 4 Then
                            SecondaryPanel.Visible = True
                            SecondaryPanel.BringToFront()
                        End If
                    End If
                End If
            End If

            ' Reaching _maxStep turns Next into Finish. The next press leaves _currentPage at
            ' _maxStep, and the check at the top of this method saves and closes.
            If _currentPage = _maxStep Then
                cmdCancel.Text = "&Finish"
            End If

        Catch ex As Exception
            ' Errors, including any from SaveSearch, are logged and swallowed, so the wizard stays
            ' open on the current page.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "ToggleFrames")
        End Try

    End Sub
#End Region

End Class
End Namespace
