' Lets the user pick the accounts a permission report covers, and saves the report's shared-folder
' list. Account rows come from the Access (OleDb) or SQL Server store, whichever
' ADConnectionManager.BackEndDatabase selects. Three option buttons (server tree, computer scan
' profile, user/group account profile) each enable their own controls and decide
' cmdCancel.Enabled, which several handlers here also set. BuildAccountTypeFilter writes the
' quoted account-type list that the two grid loaders take as strFilter, and an empty list makes
' them run unfiltered. Account names reach lvwSelectedAccounts from the text box or from a profile
' dictionary, keyed so that a name is never added twice.
Imports NTFSAuditorCommon
Imports ReportScheduling

Namespace NTFSAUDITOR
Partial Public Class frmBRWizardForPermission
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Binds the grid to the accounts of one server. When strFilter is not empty, it is a quoted,
    ''' comma-separated list of account types such as 'User', inserted into the query as is. With a
    ''' BackEndDatabase value other than MDB or SQL, no query runs and the grid is left empty.
    ''' </summary>
    Public Sub LoadAllAccountsListToListView(ByRef objgrdview As DataGridView, ByRef strServerName As String, ByRef strFilter As String, ByRef strDBName As String)
        ' Any failure in building, opening or filling is skipped and the next line runs, so a bad
        ' query or unreachable store just leaves the grid unbound rather than raising to the
        ' caller.
        On Error Resume Next
        Dim strQuery As String = String.Empty
        If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
            If (DatabaseHelper.ISEmpty(strFilter)) Then
                ' Stored server names carry a leading double backslash, so for server FS01 the
                ' WHERE clause compares against "\\FS01". This unfiltered form has no ORDER BY, so
                ' rows come back in whatever order the store returns them.
                strQuery = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName] = " & NTFSAuditorCommon.mGlob.Quotes("\\" & strServerName)
            Else
                ' The filter goes straight into the IN list, so it must already be quoted values,
                ' e.g. 'User','Local Group', exactly as BuildAccountTypeFilter produces; only this
                ' filtered form is sorted by account name.
                strQuery = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName] = " & NTFSAuditorCommon.mGlob.Quotes("\\" & strServerName) & " And " & "[Account Type] in (" & strFilter & ") order by [Account Name]"
            End If
        ElseIf (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
            If (DatabaseHelper.ISEmpty(strFilter)) Then
                ' On SQL Server strDBName is the database name qualifying the table, while on MDB
                ' it is only handed to the OleDb connection opener below.
                strQuery = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblAllAccounts] where [ServerName] = " & NTFSAuditorCommon.mGlob.Quotes("\\" & strServerName)
            Else
                strQuery = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblAllAccounts] where [ServerName] = " & NTFSAuditorCommon.mGlob.Quotes("\\" & strServerName) & " And " & "[Account Type] in (" & strFilter & ") order by [Account Name]"
            End If
        End If

        Dim cnAccess As OleDb.OleDbConnection = Nothing
        Dim moDataDap As OleDb.OleDbDataAdapter = Nothing
        Dim cnSQL As SqlClient.SqlConnection = Nothing
        Dim mosqlDataDap As SqlClient.SqlDataAdapter

        Dim moDataSet As DataSet
        ' Unbinding first means a failed open or fill leaves the grid empty instead of still
        ' showing the previous server's accounts.
        objgrdview.DataSource = Nothing
        'The execute statement was assigned to a dataset, which was used to bind a datagrid control so
        'that all database records will be shown ot the user.

        If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
            ' The adapter and fill run only when the OleDb connection opens; the close call after
            ' the If runs either way.
            If (DomainTreeForms.DomainScanFunctions.OpenOLEDBConnection(cnAccess, strDBName)) Then
                moDataDap = New OleDb.OleDbDataAdapter(strQuery, cnAccess)
                'Instantiate the Dataset object 
                moDataSet = New DataSet()
                moDataDap.Fill(moDataSet, "ResultTable")
                ' The filled table is bound directly as the DataSource, so the grid's columns are
                ' the three selected fields.
                objgrdview.DataSource = moDataSet.Tables.Item("ResultTable")
            End If
            DomainTreeForms.DomainScanFunctions.CloseOLEDBConnection(cnAccess)
        ElseIf (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
            ' The connection is opened with an empty database argument; the SQL query reaches the
            ' right database through the strDBName-qualified table name instead.
            If DatabaseHelper.OpenSQLConnection(cnSQL, "") Then
                mosqlDataDap = New SqlClient.SqlDataAdapter(strQuery, cnSQL)
                'Instantiate the Dataset object 
                moDataSet = New DataSet()
                mosqlDataDap.Fill(moDataSet, "ResultTable")
                objgrdview.DataSource = moDataSet.Tables.Item("ResultTable")
                mosqlDataDap = Nothing
            End If
            ' Called whether or not the open succeeded.
            DatabaseHelper.CloseSQLConnection(cnSQL, False)
        End If
    End Sub

    Private Sub OnNoOpEvent(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles optProfComputer.CheckedChanged

    End Sub
    ''' <summary>
    ''' Each option button enables only its own group of controls, so switching options disables the
    ''' others' controls. cmdCancel is recomputed here only for the server option when a tree node
    ''' is selected; the two profile checks below handle their own options. When no condition
    ''' applies, cmdCancel keeps its previous state.
    ''' </summary>
    Private Sub UpdateControlStates(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles optProfComputer.CheckedChanged, optSelectServer.CheckedChanged, optProfUserGroup.CheckedChanged

        tvwUserListServers.Enabled = optSelectServer.Checked
        cboSavedProfiles.Enabled = optProfComputer.Checked
        cmdNewProfile.Enabled = optProfComputer.Checked
        cmdEditProfile.Enabled = optProfComputer.Checked

        cboSavedAccProfile.Enabled = optProfUserGroup.Checked
        cmdNewAccountProf.Enabled = optProfUserGroup.Checked
        cmdEditAccountProf.Enabled = optProfUserGroup.Checked
        If (optSelectServer.Checked = True) Then
            If tvwUserListServers.SelectedNode IsNot Nothing Then
                ' With the server option, cmdCancel is enabled only while HasCheckedNode reports a
                ' checked node in the tree.
                cmdCancel.Enabled = HasCheckedNode(tvwUserListServers)
            End If
        End If
        ' Both calls act only when their own option is checked, so running them after the server
        ' check leaves at most one option's rule setting cmdCancel.
        UpdateProfileButtonState(eventSender, eventArgs)
        UpdateAccountProfileButtonState(eventSender, eventArgs)
        ' Adding domains from the toolbar is allowed only in Active Directory enumeration mode and
        ' only while the server option is selected.
        If ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.ActiveDirectory And optSelectServer.Checked = True Then
            tsbAddDomain.Enabled = True
        Else
            tsbAddDomain.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Opens the scan-profile dialog in create-new mode, seeded with the selected profile's text;
    ''' nothing happens when the list is empty or nothing is selected.
    ''' </summary>
    Private Sub NewProfileClick(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cmdNewProfile.Click
        Dim szProfile As String = String.Empty
        Dim xProfileType As String = String.Empty
        Try

            If (cboSavedProfiles.Items.Count > 0) Then
                If (cboSavedProfiles.SelectedIndex >= 0) Then
                    ' Reads the display text of the selected combo entry through the VB6
                    ' compatibility helper.
                    szProfile = Microsoft.VisualBasic.Compatibility.VB6.GetItemString(cboSavedProfiles, cboSavedProfiles.SelectedIndex)
                    DomainTreeForms.DomainScanFunctions.InvokeScanProfileDialog(cboSavedProfiles, szProfile, NTFSAuditorCommon.mVariables.ScanProfileCreationDispositionEnum.spDispositionCreateNew, xProfileType, NTFSAuditorCommon.mGlob.CurrentPathNew("", True), NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), 1)
                End If
            End If

        Catch ex As Exception
            ' Inside a Catch block VB.NET fills the Err object from the caught exception, so
            ' Err.Number and Err.Description describe that exception.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizardForPermission", "Newprofile_Click_1")
        End Try
    End Sub

    ''' <summary>
    ''' Same guards as creating a profile, plus one more: entries whose item data is -1 are never
    ''' opened for editing.
    ''' </summary>
    Private Sub EditProfileClick(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cmdEditProfile.Click
        Dim sProfile As String = String.Empty
        Dim xProfileType As String = String.Empty
        Try
            If cboSavedProfiles.Items.Count > 0 Then
                If cboSavedProfiles.SelectedIndex >= 0 Then
                    If Microsoft.VisualBasic.Compatibility.VB6.GetItemData(cboSavedProfiles, cboSavedProfiles.SelectedIndex) <> -1 Then
                        sProfile = Microsoft.VisualBasic.Compatibility.VB6.GetItemString(cboSavedProfiles, cboSavedProfiles.SelectedIndex)
                        ' The same dialog is reused with the edit-existing disposition and the
                        ' selected profile name.
                        DomainTreeForms.DomainScanFunctions.InvokeScanProfileDialog(cboSavedProfiles, sProfile, NTFSAuditorCommon.mVariables.ScanProfileCreationDispositionEnum.spDispositionEditExisting, xProfileType, NTFSAuditorCommon.mGlob.CurrentPathNew("", True), NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), 1)
                    End If
                End If
            End If
        Catch exp As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizardForPermission", "Editprofile_Click")
        End Try
    End Sub
    ''' <summary>
    ''' With the computer-profile option checked, cmdCancel is enabled only when a real entry is
    ''' selected, not the "--Select a Profile--" text or an empty string. An empty list leaves
    ''' cmdCancel unchanged.
    ''' </summary>
    Private Sub UpdateProfileButtonState(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboSavedProfiles.SelectedIndexChanged

        If (optProfComputer.Checked = True) Then
            If (cboSavedProfiles.Items.Count > 0) Then
                If cboSavedProfiles.SelectedItem IsNot Nothing AndAlso (cboSavedProfiles.SelectedItem.ToString() <> "--Select a Profile--" And cboSavedProfiles.SelectedItem.ToString() <> "") Then
                    cmdCancel.Enabled = True
                Else
                    cmdCancel.Enabled = False
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Returns True when at least one non-empty server name has no status row for the report, and
    ''' appends each such server to SrcServerNotfound without duplicates. It runs one query per
    ''' server. An empty list returns False. After an exception the result is whatever had been set
    ''' before it.
    ''' </summary>
    Private Function FindHostsWithoutStatus(ByVal ServerNames As List(Of String), ByRef ReportName As String, ByRef ConnectionStr As String, ByRef SrcServerNotfound As List(Of String)) As Boolean
        Try
            Dim ReportID As String
            Dim bReportExist As Boolean = False
            FindHostsWithoutStatus = False
            ' The report ID is the text after the first hyphen: "Weekly-42" gives InStr 7 and Mid
            ' from 8, so "42". With no hyphen InStr is 0, Mid starts at 1 and the whole name is
            ' used.
            ReportID = Microsoft.VisualBasic.Mid(ReportName, InStr(ReportName, "-") + 1)
            Dim strTblAll As String = String.Empty

            If ServerNames.Count > 0 Then
                For Each ServerName As String In ServerNames
                    If (Not String.IsNullOrEmpty(ServerName)) Then
                        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            ' The status table is tblStatus on MDB and BRtblStatus on any other
                            ' backend.
                            strTblAll = ""
                        Else
                            strTblAll = "BR"
                        End If
                        ' Rows are matched on the backslash-prefixed server name and the derived
                        ' report ID; HasData runs against the caller's connection string.
                        bReportExist = DatabaseHelper.HasData("Select * from [" & strTblAll & "tblStatus] where [Src] = " & NTFSAuditorCommon.mGlob.Quotes("\\" & ServerName) & "  And [ReportName] = " & NTFSAuditorCommon.mGlob.Quotes(ReportID), ConnectionStr)
                        If bReportExist = False Then
                            FindHostsWithoutStatus = True
                            If Not String.IsNullOrEmpty(ServerName) AndAlso SrcServerNotfound.Contains(ServerName) = False Then
                                SrcServerNotfound.Add(ServerName)
                            End If
                        End If
                    End If
                Next
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizardForPermission", "HostSelChangedForObjectEnumeration_Profile")
        End Try
    End Function
    ''' <summary>
    ''' Points the shared data handler at the Enumeration user/group reports tab and gives a new
    ''' Enumerator that handler. It then collects the bare server names and, only when servers were
    ''' passed, makes sure the Enumerator tables exist on the active backend.
    ''' </summary>
    Private Sub InitializeEnumerationReport(ByVal Servernames As List(Of String))
        Dim i As Short
        Dim objParser As NTFSAuditorManager.Enumerator
        Dim lstNames() As String = Nothing
        Dim szServerName As String
        Dim ServerName As String = String.Empty

        StartupHelpers.GObj_DataHandler.GStr_Resource = "Reports"
        StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"
        objParser = New NTFSAuditorManager.Enumerator
        objParser.GObj_DataHandler = StartupHelpers.GObj_DataHandler

        i = 0
        If Servernames.Count > 0 Then
            ReDim lstNames(Servernames.Count - 1)
        End If

        If Servernames.Count > 0 Then
            For Each ServerName In Servernames
                szServerName = ServerName
                ' Only text after the first backslash is kept: "CORP\FS01" becomes "FS01", and a
                ' name without a backslash is kept whole.
                If InStr(szServerName, "\") <> 0 Then
                    szServerName = Microsoft.VisualBasic.Mid(szServerName, InStr(szServerName, "\") + 1)
                End If
                lstNames(i) = szServerName
                i = i + 1
            Next
            ' The table check differs by backend: CheckDb for MDB, CheckSQLDBTables for SQL
            ' Server, and none for any other value.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                StartupHelpers.GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If
        End If

        objParser = Nothing
        lstNames = Nothing

    End Sub
    ''' <summary>
    ''' Builds the account-type filter from the three check boxes. Users always map to the literal
    ''' 'User', while the group types use the check box captions, so those captions must match the
    ''' stored Account Type values. With User and a local group captioned "Local Group" checked, the
    ''' result is 'User','Local Group'.
    ''' </summary>
    Private Sub BuildAccountTypeFilter(ByRef lvwListView As ListView, ByRef Servernames As List(Of String), ByRef strFilter As String)
        On Error Resume Next
        Dim szTokens As String = ""
        If chkUser.CheckState = System.Windows.Forms.CheckState.Checked Then szTokens = szTokens & "'User',"
        If chkGlobalGroup.CheckState = System.Windows.Forms.CheckState.Checked Then szTokens = szTokens & "'" & chkGlobalGroup.Text & "',"
        If chkLocalGroup.CheckState = System.Windows.Forms.CheckState.Checked Then szTokens = szTokens & "'" & chkLocalGroup.Text & "',"
        ' Drops the trailing comma left by the loop above; when no box is checked the filter stays
        ' empty and the loaders run unfiltered.
        If (DatabaseHelper.ISEmpty(szTokens) = False) Then
            szTokens = Microsoft.VisualBasic.Left$(szTokens, Len(szTokens) - 1)
        End If
        strFilter = szTokens

        ' The selected-account buttons are refreshed each time the filter is rebuilt.
        UpdateSelectedAccountButtons()
    End Sub
    ''' <summary>
    ''' Multi-server form of the single-server loader: the servers become an IN list and DISTINCT
    ''' removes duplicate rows. The same account on two servers still appears twice, because
    ''' ServerName differs.
    ''' </summary>
    Public Sub LoadAllAccountsListToListView_Profile(ByRef objgrdview As DataGridView, ByRef Servernames As List(Of String), ByRef strFilter As String, ByRef strDBName As String)
        On Error Resume Next
        Dim strQuery As String = String.Empty
        Dim strServers As String = String.Empty

        For Each Servername As String In Servernames
            ' Each name is quoted and backslash-prefixed here directly: FS01 and FS02 give
            ' '\\FS01','\\FS02' after the trailing comma is cut.
            strServers &= "'\\" & Servername & "',"
        Next
        ' With no server names the IN list stays empty; if the backend rejects that query, On
        ' Error Resume Next skips the failure and the grid stays unbound.
        If (DatabaseHelper.ISEmpty(strServers) = False) Then
            strServers = Microsoft.VisualBasic.Left$(strServers, Len(strServers) - 1)
        End If

        If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
            If (DatabaseHelper.ISEmpty(strFilter)) Then
                strQuery = "Select distinct [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName] in ( " & strServers & ")"
            Else
                strQuery = "Select distinct [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName] in (" & strServers & ")  And " & "[Account Type] in (" & strFilter & ") order by [Account Name]"
            End If

        ElseIf (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
            If (DatabaseHelper.ISEmpty(strFilter)) Then
                strQuery = "Select distinct [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblAllAccounts] where [ServerName] in ( " & strServers & ")"
            Else
                strQuery = "Select distinct [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblAllAccounts] where [ServerName] in (" & strServers & ")  And " & "[Account Type] in (" & strFilter & ") order by [Account Name]"
            End If
        End If


        Dim cnAccess As OleDb.OleDbConnection = Nothing
        Dim moDataDap As OleDb.OleDbDataAdapter = Nothing
        Dim cnSQL As SqlClient.SqlConnection = Nothing
        Dim mosqlDataDap As SqlClient.SqlDataAdapter

        Dim moDataSet As DataSet
        ' Cleared before loading for the same reason as in the single-server loader: a failed load
        ' must not leave stale rows visible.
        objgrdview.DataSource = Nothing
        'The execute statement was assigned to a dataset, which was used to bind a datagrid control so
        'that all database records will be shown ot the user.

        If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then

            If (DomainTreeForms.DomainScanFunctions.OpenOLEDBConnection(cnAccess, strDBName)) Then
                moDataDap = New OleDb.OleDbDataAdapter(strQuery, cnAccess)
                'Instantiate the Dataset object 
                moDataSet = New DataSet()
                moDataDap.Fill(moDataSet, "ResultTable")
                objgrdview.DataSource = moDataSet.Tables.Item("ResultTable")
            End If
            DomainTreeForms.DomainScanFunctions.CloseOLEDBConnection(cnAccess)

        ElseIf (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then

            ' As in the single-server loader, the SQL connection is opened without a database name
            ' and the query qualifies the table with strDBName.
            If DatabaseHelper.OpenSQLConnection(cnSQL, "") Then
                mosqlDataDap = New SqlClient.SqlDataAdapter(strQuery, cnSQL)

                'Instantiate the Dataset object 
                moDataSet = New DataSet()
                mosqlDataDap.Fill(moDataSet, "ResultTable")
                objgrdview.DataSource = moDataSet.Tables.Item("ResultTable")
                mosqlDataDap = Nothing
            End If
            DatabaseHelper.CloseSQLConnection(cnSQL, False)

        End If
    End Sub

    ''' <summary>
    ''' Adds one typed account to lvwSelectedAccounts. An empty or whitespace entry skips
    ''' validation, so bValidName stays False and the format message is shown. The text box is
    ''' cleared only after a successful add, so a rejected name stays there to be corrected.
    ''' </summary>
    Private Sub AddAccountClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSpecifyAccountName.Click
        Dim bValidName As Boolean
        Dim sAddAccount As String
        Dim sTemp As String = String.Empty

        sAddAccount = Trim(txtSpecifyAccountName.Text)

        If (Not String.IsNullOrEmpty(sAddAccount)) Then
            bValidName = DatabaseHelper.IsValidAccountName(sAddAccount)
        End If

        If (bValidName) Then
            ' The duplicate check runs before adding, so a name already in the list produces the
            ' exists message instead of a second row.
            If Not DatabaseHelper.ListItemPresent(lvwSelectedAccounts, sAddAccount) Then
                ' The item key is the lower-cased name while the shown text keeps the typed case.
                lvwSelectedAccounts.Items.Add(Microsoft.VisualBasic.LCase(sAddAccount), sAddAccount, "")
                txtSpecifyAccountName.Text = String.Empty
            Else
                System.Windows.Forms.MessageBox.Show(NTFSAuditorCommon.mGlob.Quotes(sAddAccount) & " already exists in the list.", "NTFS Security Auditor", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
            End If
        Else
            System.Windows.Forms.MessageBox.Show("Enter a valid account name in Domain Name\Account Name format.", "NTFS Security Auditor", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
        End If

        ' Selecting the first row whenever the list has items keeps the remove button pointing at
        ' an existing item.
        If lvwSelectedAccounts.Items.Count > 0 Then
            cmdRemoveAccntFromList.Enabled = True
            lvwSelectedAccounts.Items(0).Selected = True
        Else
            cmdRemoveAccntFromList.Enabled = False
        End If

        If txtSpecifyAccountName.Enabled = True Then
            txtSpecifyAccountName.Focus()
        End If

        UpdateSelectedAccountButtons()
        ' Recomputed last, so after an add attempt cmdCancel follows only whether any account is
        ' listed, whatever the option handlers set before.
        cmdCancel.Enabled = If(lvwSelectedAccounts.Items.Count > 0, True, False)
    End Sub

    Private Sub ShowAccountTooltip(ByVal sender As Object, ByVal e As System.EventArgs) Handles AccountTipButton.Click
        ShowTooltip("Enter user or group account names for which you" & vbCrLf & "would like to view permissions on files/folders. " & vbCrLf & vbCrLf & "Example. " & vbCrLf & "For Builtin account, BUILTIN\Administrators" & vbCrLf & "For domain account, <Domain Name>\<account Name>" & vbCrLf & "For Local account, <Server Name>\<Account name>", txtSpecifyAccountName, "Specify User/Group Accounts", System.Windows.Forms.ToolTipIcon.Info)
        ShowTooltip("Enter user or group account names for which you" & vbCrLf & "would like to view permissions on files/folders. " & vbCrLf & vbCrLf & "Example. " & vbCrLf & "For Builtin account, BUILTIN\Administrators" & vbCrLf & "For domain account, <Domain Name>\<account Name>" & vbCrLf & "For Local account, <Server Name>\<Account name>", txtSpecifyAccountName, "Specify User/Group Accounts", System.Windows.Forms.ToolTipIcon.Info)
    End Sub

    ''' <summary>
    ''' Shows a balloon tip anchored to the given control for 10000 ms, i.e. 10 seconds. Title and
    ''' icon are set on the shared HelpToolTip before each show.
    ''' </summary>
    Private Sub ShowTooltip(ByVal tooltext As String, ByRef ShowOnControl As System.Windows.Forms.IWin32Window, Optional ByVal DisplayHeaderText As String = "", Optional ByRef ToolTipIcon As System.Windows.Forms.ToolTipIcon = System.Windows.Forms.ToolTipIcon.None)
        With HelpToolTip
            .ToolTipTitle = DisplayHeaderText
            .ToolTipIcon = ToolTipIcon
            .ShowAlways = False
            .IsBalloon = True
            .BackColor = System.Drawing.Color.AliceBlue

            .Show(tooltext, ShowOnControl, 10000)
        End With
    End Sub

    ''' <summary>
    ''' A mouse press anywhere on the form surface dismisses any balloon tip still showing.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(e)
        HelpToolTip.RemoveAll()
    End Sub
    ''' <summary>
    ''' Enter in the account box runs the same path as clicking the add button.
    ''' </summary>
    Private Sub AccountTextKeyDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtSpecifyAccountName.KeyDown
        If eventArgs.KeyValue = Keys.Enter Then
            AddAccountClick(cmdSpecifyAccountName, New System.EventArgs())
        End If
    End Sub

    ''' <summary>
    ''' A mouse press in the account box also dismisses the tip that was shown over it.
    ''' </summary>
    Private Sub AccountTextMouseDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtSpecifyAccountName.MouseDown
        HelpToolTip.RemoveAll()
    End Sub

    Private Sub CreateProfileClick(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cmdNewAccountProf.Click
        Try
            DatabaseHelper.CreateAccountProfile(cboSavedAccProfile)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizardForPermission", "cmdCreateAccountProf_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Account-profile counterpart of the computer-profile rule: with that option checked,
    ''' cmdCancel is enabled only for a real selection, not the placeholder text or an empty string.
    ''' </summary>
    Private Sub UpdateAccountProfileButtonState(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboSavedAccProfile.SelectedIndexChanged
        If (optProfUserGroup.Checked = True) Then
            If (cboSavedAccProfile.Items.Count > 0) Then
                If cboSavedAccProfile.SelectedItem.ToString() <> "--Select a Profile--" And cboSavedAccProfile.SelectedItem.ToString() <> "" Then
                    cmdCancel.Enabled = True
                Else
                    cmdCancel.Enabled = False
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Hands the selected account-profile name to EditAccountProfile. The guards match the
    ''' scan-profile edit: a non-empty list, a selection, and item data other than -1.
    ''' </summary>
    Private Sub EditAccountProfileClick(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cmdEditAccountProf.Click
        Dim szProfile As String
        Dim ProfileType As String
        ProfileType = String.Empty
        szProfile = String.Empty
        Try
            If cboSavedAccProfile.Items.Count > 0 Then
                If cboSavedAccProfile.SelectedIndex >= 0 Then
                    If Microsoft.VisualBasic.Compatibility.VB6.GetItemData(cboSavedAccProfile, cboSavedAccProfile.SelectedIndex) <> -1 Then
                        szProfile = Microsoft.VisualBasic.Compatibility.VB6.GetItemString(cboSavedAccProfile, cboSavedAccProfile.SelectedIndex)
                        DatabaseHelper.EditAccountProfile(szProfile)
                    End If
                End If
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizardForPermission", "cmdEditAccountProf_Click")
        End Try
    End Sub
    ''' <summary>
    ''' Adds one row per dictionary key not already in the list view. In each value list, entry 0
    ''' becomes the second column's text and entry 1 that cell's Tag. An empty dictionary adds
    ''' nothing; any exception is logged and ends the loop.
    ''' </summary>
    Public Sub AddAccountsFromProfile(ByRef objListView As ListView, ByVal dctUserAccounts As Dictionary(Of String, List(Of String)))
        Dim CurrentItem As ListViewItem
        Dim lstValues As List(Of String)
        ' 0 th index is uniquename
        Dim SubItem As ListViewItem.ListViewSubItem

        Try
            If dctUserAccounts.Keys.Count > 0 Then
                For Each strUniquename As String In dctUserAccounts.Keys
                    lstValues = New List(Of String)()
                    ' The key comes from this same dictionary's Keys, so the lookup finds it and
                    ' replaces the empty list made above.
                    dctUserAccounts.TryGetValue(strUniquename, lstValues)
                    If (DatabaseHelper.ListItemPresent(objListView, strUniquename) = False) Then
                        CurrentItem = objListView.Items.Add(strUniquename, strUniquename, "")
                        If CurrentItem.SubItems.Count > 1 Then
                            If lstValues.Count > 0 Then
                                CurrentItem.SubItems(0).Text = lstValues.Item(0).ToString
                                If lstValues.Count >= 2 Then
                                    CurrentItem.SubItems(0).Tag = lstValues.Item(1).ToString
                                End If

                            End If
                        Else
                            ' A freshly added item's SubItems hold only the item text, so this
                            ' branch inserts a new cell at index 1. A value list with a single
                            ' entry gives that cell text but no Tag.
                            SubItem = New System.Windows.Forms.ListViewItem.ListViewSubItem
                            If lstValues.Count > 0 Then
                                SubItem.Text = lstValues.Item(0).ToString
                                If lstValues.Count >= 2 Then
                                    SubItem.Tag = lstValues.Item(1).ToString
                                End If
                            End If
                            CurrentItem.SubItems.Insert(1, SubItem)
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizardForPermission", "AddAccountFromProfile")
        End Try
    End Sub


    ''' <summary>
    ''' Replaces the report's shared-folder rows: rows with this report ID are deleted first, then
    ''' one row is written for each list-view path found in dctReportSharedFolders. The delete runs
    ''' before the connection check, so if the open fails the old rows are already gone and none are
    ''' written.
    ''' </summary>
    Private Sub SaveSharedFolders(ByRef lvwListView As ListView, ByRef sReportID As String, ByRef dctReportSharedFolders As Collection, ByRef strDBName As String)
        On Error Resume Next
        Dim lnShareDetailsIndex As Short
        Dim objSharedFolderProperty As SharedFolderInfo
        Dim lngServerCount As Integer
        Dim rcServers As Object = Nothing
        Dim rcReports As Object = Nothing
        Dim strSrc As String = String.Empty
        Dim strDomainName As String = String.Empty

        DatabaseHelper.ZapSQLTable("[BRtblSharedFoldersList]", strDBName, "[ReportID] = " & NTFSAuditorCommon.mGlob.Quotes(sReportID))

        ' do this for exceptionhandling -This should be the ideal procedure in all the module.so please don't forget this from now onwards.
        If DatabaseHelper.OpenDBConnectionEx(rcServers, strDBName) = False Then Exit Sub


        ' The WHERE 1=2 clause opens the table with its columns but no rows, which is all AddNew
        ' needs.
        If mGlob.OpenRecordsetEx(rcServers, rcReports, "Select * from [BRtblSharedFoldersList] where 1=2") Then
            lngServerCount = 0
            For lnShareDetailsIndex = lngServerCount To lvwListView.Items.Count - 1
                ' Err is cleared before each lookup so the check below sees only this item's
                ' result: a path missing from the collection raises an error that On Error Resume
                ' Next skips, and that item is not written.
                Err.Clear()
                objSharedFolderProperty = dctReportSharedFolders.Item(lvwListView.Items(lnShareDetailsIndex).Text)
                If Err.Number = 0 Then
                    rcReports.AddNew()
                    ' Takes the server from the UNC path: for "\\FS01\Data" the search from
                    ' position 3 finds the backslash at 7, so Mid takes 4 characters from 3,
                    ' giving "FS01".
                    strSrc = Microsoft.VisualBasic.Mid$(lvwListView.Items(lnShareDetailsIndex).Text, 3, InStr(3, lvwListView.Items(lnShareDetailsIndex).Text, "\") - 3)
                    strDomainName = lvwListView.Items(lnShareDetailsIndex).Tag
                    ' The fixed marker text is stripped from the tag before it is stored as
                    ' DomainName.
                    strDomainName = strDomainName.Replace("*$^&@", "")
                    rcReports("ServerName") = strSrc
                    rcReports("Folder Path") = lvwListView.Items(lnShareDetailsIndex).Text
                    rcReports("Include subFolders") = objSharedFolderProperty.IncludeSubFolders
                    rcReports("Folder Level") = objSharedFolderProperty.SubFolderLevel
                    rcReports("ReportID") = sReportID
                    rcReports("DomainName") = strDomainName
                    rcReports.Update()
                End If
            Next
            ' The recordset is closed before the connection it was opened on.
            DatabaseHelper.CloseRecordsetEx(rcReports)

        End If

        DatabaseHelper.CloseDBConnectionEx(rcServers)

    End Sub


    Private Sub OnPlaceholderClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

    End Sub
    Private Sub OnPlaceholderPaint(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.PaintEventArgs) Handles frUserListServerSelection.Paint

    End Sub
    ''' <summary>
    ''' Refills the server tree only when EnumerateDomainsInForest returns True; this call and the
    ''' toolbar handler differ only in the final FillTreeWithDomains flag.
    ''' </summary>
    Private Sub AddDomainsFromForestClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAddDomain.Click
        Try
            If (ADConnectionManager.EnumerateDomainsInForest()) Then
                DatabaseHelper.FillTreeWithDomains(tvwUserListServers, False, False, "computers", False)
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizardForPermission", "cmdAddDomain_Click")
        End Try
    End Sub
    Private Sub AddDomainsClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tsbAddDomain.Click
        Try
            Dim sDomainNames As String = ""


            ' Domain names come back through the ByRef string, and the tree is refilled afterwards
            ' whatever that call produced.
            ADConnectionManager.GetBindingOptions(sDomainNames, False, Nothing)

            DatabaseHelper.FillTreeWithDomains(tvwUserListServers, False, False, "computers", True)

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizardForPermission", "tsAdd_Click")
        End Try
    End Sub
    Private Sub OnNoOpPaint(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.PaintEventArgs) Handles frFolders.Paint

    End Sub
End Class
End Namespace
