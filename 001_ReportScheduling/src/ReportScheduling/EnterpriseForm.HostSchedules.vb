' Lets the user pick the hosts (domains or computers) for reports and saves those picks to the
' schedule table. On Load, ApplyReportOptions sets the tree's checkboxes, the description text and
' the network or scan profile choice from the stored report settings. The first Activated event
' then fills the tree and restores earlier selections. HasAnyCheckedServer and FindCheckedNode
' test whether the tree holds a usable selection. The save routines open an MDB or SQL connection
' and, for each report tab, replace that tab's rows in tblSchedules with one row per host node.
' State is shared through gobjReportInfo and private flags such as _isLoaded and _isClosing.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Namespace ReportScheduling
Partial Friend Class EnterpriseForm
    Inherits System.Windows.Forms.Form
#Region "Constants"
#End Region
#Region "Windows Variables"
#End Region
#Region "User Defined Variables"
#End Region
#Region "Controls"
#End Region
#Region "Save Schedules"
    ''' <summary>
    ''' Runs one pass per node of reportsTree. Each pass clears the tab's old rows, records the host
    ''' input option for the tab, then adds one row per host node to an empty recordset. On the SQL
    ''' back end, every table name carries strTablePrefix. The same open connection serves every tab
    ''' and is closed once, after the last tab.
    ''' </summary>
    Private Sub SaveHostSchedules(ByRef reportsTree As Object, ByRef hostsTree As Object, ByRef saveReportLevel As Boolean, ByRef hostInputOption As NTFSAuditorCommon.mVariables.ReportHostInputOptionEnum, Optional ByVal profileName As String = "", Optional ByVal hostListType As NTFSAuditorCommon.mVariables.ScanProfileTypeEnum = NTFSAuditorCommon.mVariables.ScanProfileTypeEnum.spTypeUnknown)
        Dim blnIncludeTrusts, blnSaveTab, blnConnected As Boolean
        Dim intReport, intHost As Short
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        blnConnected = False
        Dim blnRecordsetOpen As Boolean = False
        Dim strHost, strTab As String
        Dim strTablePrefix As String = String.Empty
        ' Decided once, before the loop. It gates only the "Domains-Trust" tab and is read from
        ' tvwApplyToReports and the report's domain flag, not from reportsTree.
        blnIncludeTrusts = WarnAboutTrustedDomains(tvwApplyToReports, gobjReportInfo.IsDomainReport)
        ' Only back ends MDB and SQL open a connection. Any other value leaves blnConnected False,
        ' and nothing is saved.
        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            objConnection = CreateObject("ADODB.Connection")
            blnConnected = NTFSAuditorCommon.mGlob.OpenConnection(objConnection, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))
        ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
            ' On SQL, the prefix returned here is put before tblSchedules in the delete and select
            ' statements below. On MDB it stays empty.
            blnConnected = DatabaseHelper.OpenDBConnectionEx(objConnection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            strTablePrefix = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If
        If blnConnected Then
            For intReport = 0 To reportsTree.Nodes.Count - 1
                strTab = reportsTree.Nodes(intReport).Name
                blnSaveTab = True
                ' A skipped trust tab keeps its old rows, since the delete is also gated by
                ' blnSaveTab. The host input option on the next line is still saved for it.
                If strTab = "Domains-Trust" Then
                    blnSaveTab = blnIncludeTrusts
                End If
                If blnSaveTab Then
                    ' Existing rows for the tab are removed first so the save replaces the host
                    ' list rather than appending to it.
                    objConnection.Execute("Delete from [" & strTablePrefix & "tblSchedules] where [STab] = " & NTFSAuditorCommon.mGlob.Quotes(strTab), , adExecuteNoRecords)
                End If
                ' Called for every tab, whether or not the tab's rows are replaced.
                DatabaseHelper.SaveReportHostInputOption(strTab, Nothing, True, hostInputOption, profileName, hostListType)
                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    objRecordset = CreateObject("ADODB.Recordset")
                    ' "where 1=2" matches no rows, so the recordset opens empty and is used only
                    ' as a target for AddNew and Update.
                    blnRecordsetOpen = NTFSAuditorCommon.mGlob.OpenRecordSet(objRecordset, "Select * from tblSchedules where 1=2", objConnection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockOptimistic)
                ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                    blnRecordsetOpen = NTFSAuditorCommon.mGlob.OpenRecordsetEx(objConnection, objRecordset, "Select * from [" & strTablePrefix & "tblSchedules] where 1=2")
                End If
                If blnRecordsetOpen Then
                    For intHost = 0 To hostsTree.Nodes.Count - 1
                        ' A node name without a backslash means the node is a domain-level entry,
                        ' so its display text is used as the host.
                        If InStr(hostsTree.Nodes(intHost).Name, "\") = 0 Then
                            strHost = hostsTree.Nodes(intHost).Text
                        Else
                            ' Otherwise the first character and everything from the backslash on
                            ' are dropped. For example, the name "DCORP\SRV1" has its backslash at
                            ' 6, and Mid(name, 2, 4) gives "CORP".
                            strHost = Mid(hostsTree.Nodes(intHost).Name, 2, InStr(hostsTree.Nodes(intHost).Name, "\") - 2)
                        End If
                        ' Empty host names and the placeholder text "No Servers/Workstations
                        ' found" (compared without case) never produce a row. When blnSaveTab is
                        ' False the host loop runs but adds nothing.
                        If blnSaveTab AndAlso (Not DatabaseHelper.ISEmpty(strHost) And Not (strHost.ToLower() = "No Servers/Workstations found".ToLower())) Then
                            objRecordset.AddNew()
                            ' With saveReportLevel, rows carry a level taken from the tab name
                            ' plus the host input option. Otherwise they are marked level
                            ' "Reports" with Option "Selected".
                            If saveReportLevel Then
                                objRecordset("Src Name") = strHost
                                ' The level is the tab name up to the first hyphen. For example,
                                ' "Domains-Trust" has its hyphen at 8, and Mid(tab, 1, 7) gives
                                ' "Domains". A tab name with no hyphen gives a length of -1 here,
                                ' which Mid rejects, so report-level saves need hyphenated tab
                                ' names.
                                objRecordset("RLevel") = Mid(strTab, 1, InStr(strTab, "-") - 1)
                                objRecordset("STab") = strTab
                                objRecordset("Host Input Option") = hostInputOption
                            Else
                                objRecordset("Src Name") = strHost
                                objRecordset("RLevel") = "Reports"
                                objRecordset("STab") = strTab
                                objRecordset("Option") = "Selected"
                            End If
                            objRecordset.Update()
                        End If
                    Next intHost
                    If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                        ' Each tab's recordset is closed before the next tab opens a new one, so
                        ' only one recordset is open at a time.
                        NTFSAuditorCommon.mGlob.CloseRecordset(objRecordset, True)
                    Else
                        DatabaseHelper.CloseRecordsetEx(objRecordset)
                    End If
                End If
            Next intReport
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                NTFSAuditorCommon.mGlob.CloseConnection(objConnection)
            Else
                DatabaseHelper.CloseDBConnectionEx(objConnection)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same flow as SaveHostSchedules, except that every tab is cleared and written without the
    ''' trusted-domain check. The host stored is the node's full Name rather than a value derived
    ''' from it.
    ''' </summary>
    Private Sub SaveHostSchedulesLegacy(ByRef reportsTree As Object, ByRef hostsTree As Object, ByRef saveReportLevel As Boolean, ByRef hostInputOption As NTFSAuditorCommon.mVariables.ReportHostInputOptionEnum, Optional ByVal profileName As String = "", Optional ByVal hostListType As NTFSAuditorCommon.mVariables.ScanProfileTypeEnum = NTFSAuditorCommon.mVariables.ScanProfileTypeEnum.spTypeUnknown)
        Dim blnConnected As Boolean
        Dim intReport, intHost As Short
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        blnConnected = False
        Dim blnRecordsetOpen As Boolean = False
        Dim strHost, strTab As String
        Dim strTablePrefix As String = String.Empty
        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            objConnection = CreateObject("ADODB.Connection")
            blnConnected = NTFSAuditorCommon.mGlob.OpenConnection(objConnection, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))
        ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
            blnConnected = DatabaseHelper.OpenDBConnectionEx(objConnection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            strTablePrefix = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If
        If blnConnected Then
            For intReport = 0 To reportsTree.Nodes.Count - 1
                strTab = reportsTree.Nodes(intReport).Name
                objConnection.Execute("Delete from [" & strTablePrefix & "tblSchedules] where [STab] = " & NTFSAuditorCommon.mGlob.Quotes(strTab), , adExecuteNoRecords)
                DatabaseHelper.SaveReportHostInputOption(strTab, Nothing, True, hostInputOption, profileName, hostListType)
                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    objRecordset = CreateObject("ADODB.Recordset")
                    blnRecordsetOpen = NTFSAuditorCommon.mGlob.OpenRecordSet(objRecordset, "Select * from tblSchedules where 1=2", objConnection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockOptimistic)
                ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                    blnRecordsetOpen = NTFSAuditorCommon.mGlob.OpenRecordsetEx(objConnection, objRecordset, "Select * from [" & strTablePrefix & "tblSchedules] where 1=2")
                End If
                If blnRecordsetOpen Then
                    For intHost = 0 To hostsTree.Nodes.Count - 1
                        Dim strServer As String = Nothing
                        ' The whole key, for example "DCORP\SRV1", goes into Src Name. Empty and
                        ' placeholder names are filtered by the check below.
                        strHost = hostsTree.Nodes(intHost).Name
                        strServer = Mid(strHost, InStr(strHost, "\") + 1)
                        If Not DatabaseHelper.ISEmpty(strHost) And Not (strHost.ToLower() = "No Servers/Workstations found".ToLower()) Then
                            objRecordset.AddNew()
                            If saveReportLevel Then
                                objRecordset("Src Name") = strHost
                                objRecordset("RLevel") = Mid(strTab, 1, InStr(strTab, "-") - 1)
                                objRecordset("STab") = strTab
                                objRecordset("Host Input Option") = hostInputOption
                            Else
                                objRecordset("Src Name") = strHost
                                objRecordset("RLevel") = "Reports"
                                objRecordset("STab") = strTab
                                objRecordset("Option") = "Selected"
                            End If
                            objRecordset.Update()
                        End If
                    Next intHost
                    If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                        NTFSAuditorCommon.mGlob.CloseRecordset(objRecordset, True)
                    Else
                        DatabaseHelper.CloseRecordsetEx(objRecordset)
                    End If
                End If
            Next intReport
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                NTFSAuditorCommon.mGlob.CloseConnection(objConnection)
            Else
                DatabaseHelper.CloseDBConnectionEx(objConnection)
            End If
        End If
    End Sub
#End Region
#Region "Node Checks"
    ''' <summary>
    ''' When _isClosing is set, this returns True if a node at any depth is checked. Otherwise (one
    ''' server to choose) the result is True only when the selected node is a computer, keyed
    ''' "D<domain>\<computer>".
    ''' </summary>
    Private Function HasAnyCheckedServer() As Boolean
        Dim blnFound As Boolean
        Dim objNode As System.Windows.Forms.TreeNode
        If _isClosing Then
            For Each objNode In tvwEnterprise.Nodes
                If objNode.Checked Then
                    blnFound = True
                    Exit For
                End If
                ' The result comes back through blnFound, passed ByRef. FindCheckedNode also
                ' checks the root itself, so each root is tested twice.
                FindCheckedNode(objNode, blnFound)
                If blnFound Then
                    Exit For
                End If
            Next objNode
        ElseIf tvwEnterprise.SelectedNode IsNot Nothing AndAlso InStr(tvwEnterprise.SelectedNode.Name, "\") > 1 Then
            blnFound = True
        End If
        HasAnyCheckedServer = blnFound
    End Function

    ''' <summary>
    ''' Depth-first search that stops at the first checked node. A checked parent ends the search
    ''' without visiting its children. found is only ever set to True, so callers must pass it in as
    ''' False.
    ''' </summary>
    Private Sub FindCheckedNode(ByVal parentNode As System.Windows.Forms.TreeNode, ByRef found As Boolean)
        Dim objNode As System.Windows.Forms.TreeNode
        If parentNode.Checked Then
            found = True
        Else
            For Each objNode In parentNode.Nodes
                FindCheckedNode(objNode, found)
                If found Then
                    Exit For
                End If
            Next objNode
        End If
    End Sub
#End Region
#Region "Activate Event"
    ''' <summary>
    ''' Activated fires each time the form regains focus. The _isLoaded flag, reset on Load, limits
    ''' the tree fill and selection restore to the first activation.
    ''' </summary>
    Private Sub LoadEnterpriseTree(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated
        On Error GoTo ErrHandler
        If Not _isLoaded Then
            _isLoaded = True
            Me.Refresh()
            My.Forms.MainForm.MessageLabel.Text = "Loading available domains..."
            _allowDomainSelection = gobjReportInfo.AllowDomainSelection
            ' A MaximumServerSelection of -1 puts the form in check-any-number mode.
            ' HasAnyCheckedServer then scans for checked nodes instead of looking at the single
            ' selected node.
            _isClosing = gobjReportInfo.MaximumServerSelection = -1
            ' With domain selection allowed, the tree is filled with unchecked domains and OK
            ' becomes the default button. Otherwise it is filled with computers and OK is not the
            ' default button.
            If gobjReportInfo.AllowDomainSelection Then
                DatabaseHelper.FillTreeWithDomainsEX(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "unchecked", False)
                VB6.Support.SetDefault(cmdOK, True)
            Else
                DatabaseHelper.FillTreeWithDomainsEX(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "computers", False)
                VB6.Support.SetDefault(cmdOK, False)
            End If
            If _isClosing = True Then
                tvwEnterprise.HideSelection = True
            Else
                tvwEnterprise.HideSelection = False
            End If
            My.Forms.MainForm.MessageLabel.Text = ""
            Dim strReportName As String
            If gobjReportInfo.IsSearchReport = False Then
                ' Keeps only the text after the first "|". For example, "Std|Shares" gives
                ' "Shares". With no "|", InStr returns 0 and the whole name is kept.
                strReportName = Mid(gobjReportInfo.ReportName, InStr(gobjReportInfo.ReportName, "|") + 1)
            Else
                strReportName = gobjReportInfo.TempReportName
            End If
            Dim strProfile As String
            gblnCancelUnload = True
            DomainTreeForms.DomainScanFunctions.LoadSavedProfiles(cboScanProfiles, NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), NTFSAuditorCommon.mGlob.CurrentPathNew("", True))
            ' _hostInputOption and _profileName were set by ApplyReportOptions during Load, which
            ' runs before the first Activated. Network input restores the saved domains or
            ' servers; scan profile input reselects the saved profile.
            If _hostInputOption = NTFSAuditorCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then
                If gobjReportInfo.IsDomainReport Then
                    My.Forms.MainForm.MessageLabel.Text = "Loading selected domains..."
                    gblnCancelUnload = True
                    LoadSelectedDomainServerDescription(tvwEnterprise, strReportName, gobjReportInfo.IsStandardReport)
                ElseIf gobjReportInfo.IsSearchReport Then
                    My.Forms.MainForm.MessageLabel.Text = "Loading selected servers..."
                    gblnCancelUnload = True
                    LoadTaskHostsIntoTree(tvwEnterprise, gobjReportInfo.TempReportName)
                Else
                    My.Forms.MainForm.MessageLabel.Text = "Loading selected servers..."
                    ' Permission reports taking network input do not reload saved servers here.
                    If gobjReportInfo.IsPermissionsReport = False Then
                        gblnCancelUnload = True
                        LoadSelectedServers(tvwEnterprise, strReportName, gobjReportInfo.IsStandardReport)
                    End If
                End If
            ElseIf _hostInputOption = NTFSAuditorCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then
                strProfile = _profileName
                DatabaseHelper.LoadSelectedScanProfile(strProfile, cboScanProfiles)
            End If
            My.Forms.MainForm.MessageLabel.Text = ""
            ' The first root node is scrolled into view only when the tree holds more than one
            ' root.
            If tvwEnterprise.Nodes.Count > 1 Then
                tvwEnterprise.Nodes(0).EnsureVisible()
            End If
        End If
' Reached both after a normal run and through Resume after an error, so the window update lock is
' released and the cursor is reset either way.
CleanUp:
        DatabaseHelper.LockWindowUpdate(0)
        Cursor.Current = Cursors.Default
        Exit Sub
' Errors are logged under the Form_Activate name and execution resumes at CleanUp, so the form
' stays open.
ErrHandler:
        NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmEnterprise", "Form_Activate")
        Resume CleanUp
    End Sub
#End Region
#Region "FormLoad and Refresh"
    ''' <summary>
    ''' Runs before the first Activated event. It resets _isLoaded so the Activated handler does its
    ''' one-time load, then sets up the description, tree mode and input option for the current
    ''' report.
    ''' </summary>
    Private Sub ApplyReportOptions(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        _isLoaded = False
        _canApply = False
        _anyNodeChecked = False
        ' Domain and shared-folder selection use checkboxes without icons. User-and-group
        ' selection uses a single selection with the main form's 16x16 images. Any other type
        ' leaves the label and tree as they are.
        If gobjReportInfo.HostSelectionDescriptionType = NTFSAuditorCommon.SearchInfo.PowerExportActionEnum.PowerExportActionDefaultHostSelection Then
            lblDescription.Text = "Select one or more domains. Click on the Apply To button in order to apply the same list of domains for all the selected Reports."
            tvwEnterprise.CheckBoxes = True
            tvwEnterprise.ImageList = Nothing
        ElseIf gobjReportInfo.HostSelectionDescriptionType = NTFSAuditorCommon.SearchInfo.PowerExportActionEnum.PowerExportActionUserAndGroupSelection Then
            lblDescription.Text = "Select a server to view available users and groups."
            tvwEnterprise.CheckBoxes = False
            tvwEnterprise.ImageList = My.Forms.MainForm.img16by16
        ElseIf gobjReportInfo.HostSelectionDescriptionType = NTFSAuditorCommon.SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection Then
            lblDescription.Text = ServerHelpText
            tvwEnterprise.CheckBoxes = True
            tvwEnterprise.ImageList = Nothing
        End If
        ' The scan hint is appended to whatever description was set above, only for standard
        ' domain reports.
        If gobjReportInfo.IsDomainReport = True And gobjReportInfo.IsStandardReport = True Then
            lblDescription.Text = lblDescription.Text & "To generate the report for all servers in a domain, select the domain, or select a set of servers to restrict the domain scan. Or you may select a Scan Profile."
        End If

        ' Apply To is enabled only when the reports tree holds at least two nodes, since copying
        ' hosts needs another report to copy them to.
        If gobjReportInfo.EnableApplyToOption = True Then
            cmdApplyTo.Enabled = gobjReportInfo.ReportsTreeview.Nodes.Count > 1
        Else
            cmdApplyTo.Enabled = False
        End If
        ApplyReportLayout(gobjReportInfo.IsDomainReport, gobjReportInfo.IsStandardReport, gobjReportInfo.IsPermissionsReport)
        Dim strTempReportName As String

        If gobjReportInfo.IsSearchReport = False Then
            strTempReportName = Mid(gobjReportInfo.ReportName, InStr(gobjReportInfo.ReportName, "|") + 1)
        Else
            strTempReportName = gobjReportInfo.TempReportName
        End If


        ' The operation mode picks which stored setting supplies the host input option.
        ' _profileName and _enterpriseModel are passed to both calls.
        If gobjReportInfo.OperationMode = False Then

            _hostInputOption = DatabaseHelper.GetReportHostInputOption(strTempReportName, "", True, _profileName, _enterpriseModel)
        Else
            _hostInputOption = DatabaseHelper.GetPermissionReportHostInputOption(strTempReportName, _profileName, _enterpriseModel)
        End If


        ' Any option other than network input, including scan profile, selects the second radio
        ' button.
        If _hostInputOption = NTFSAuditorCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then
            optScanOption0.Checked = True
        Else
            optScanOption1.Checked = True
        End If
        ' The add toolbar appears only in ActiveDirectory enumeration mode with the network
        ' option selected.
        If NTFSAuditorCommon.ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.ActiveDirectory And optScanOption0.Checked = True Then
            addstrip.Visible = True
        Else
            addstrip.Visible = False
        End If

    End Sub
#End Region
#Region "Form Unload"
    ''' <summary>
    ''' Drops the shared reference to the reports tree when the form closes. Callers must assign it
    ''' again before this form next loads with EnableApplyToOption set, or the node count read in
    ''' ApplyReportOptions fails on Nothing.
    ''' </summary>
    Private Sub ClearReportsTreeview(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        gobjReportInfo.ReportsTreeview = Nothing
    End Sub
#End Region
End Class
End Namespace
