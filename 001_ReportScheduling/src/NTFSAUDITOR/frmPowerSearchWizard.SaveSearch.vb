Imports NTFSAuditorCommon
Imports ReportScheduling

Namespace NTFSAUDITOR
''' <summary>
''' Finish of the Power Search wizard: the search is prepared for its run (PrepareFolderPermissionsReport)
''' and kept under its name in the Power Search store, in the tables LoadExistingSearch and the
''' search summary read back: tblSearchReports (SaveReportDetails), the accounts, the shares and
''' folders, the report-level options, the ACE (or audit) types and the selected permissions.
''' On SQL Server every table carries the "Power Search" prefix (PowerSearch...).
''' </summary>
Partial Public Class frmPowerSearchWizard
    ''' <summary>
    ''' Prepares and saves the search named strSearchName. blnPrepareOnly True only prepares the run
    ''' (the one caller, Finish, passes False: prepare and save).
    ''' </summary>
    Public Sub SaveSearch(ByVal blnPrepareOnly As Boolean, ByVal strSearchName As String)
        Try
            Cursor.Current = Cursors.WaitCursor
            PrepareFolderPermissionsReport(strSearchName, lvwFolders, trvAdvancedPermissions, strSearchName)
            If blnPrepareOnly Then Exit Sub

            ' Type "Y" = all security principals (no accounts chosen); the inheritance mode and the
            ' basic flag come from the same radios PrepareFolderPermissionsReport reads.
            Dim intInheritance As Integer = 0
            If ACEOption = "DACL" Then
                If optShowInherited.Checked Then intInheritance = 1 Else If optShowExplicit.Checked Then intInheritance = 2
            Else
                If optSaclInherit.Checked Then intInheritance = 1 Else If optSaclExplicit.Checked Then intInheritance = 2
            End If
            Dim strProfile As String = String.Empty
            If AccountComboBox.SelectedItem IsNot Nothing AndAlso AccountComboBox.SelectedItem.ToString() <> "--Select a Profile--" Then strProfile = AccountComboBox.SelectedItem.ToString()
            SaveReportDetails(strSearchName, txtReportDecription.Text.Trim(), IIf(lvwSelectedAccounts.Items.Count = 0, "Y", "N"), intInheritance, strProfile, IsUser, IsLocalGroup, IsGlobalGroup, ACEOption, IIf(optBasicPermission.Checked, "Y", "N"))

            ' Accounts (server of each in its Tag, as LoadAccountsIntoList puts it back).
            Dim rows As New List(Of Object())
            For Each item As ListViewItem In lvwSelectedAccounts.Items
                Dim strServer As String = CStr(item.Tag & "")
                If strServer.StartsWith("\\") Then strServer = strServer.Substring(2)
                rows.Add(New Object() {strSearchName, strServer, item.Text, _reportKey})
            Next
            ReplaceSearchRows(strSearchName, "tblAccountsList", New String() {"TaskName", "ServerName", "Account Name", "ReportID"}, rows)

            ' Shares and folders with their subfolder settings.
            rows = New List(Of Object())
            For Each item As ListViewItem In lvwFolders.Items
                Dim strPath As String = item.Text
                Dim blnSub As Boolean = False
                Dim intLevel As Short = 0
                If _sharedFolders IsNot Nothing AndAlso _sharedFolders.Contains(LCase(strPath)) Then
                    Dim info As SharedFolderInfo = CType(_sharedFolders(LCase(strPath)), SharedFolderInfo)
                    blnSub = info.IncludeSubFolders
                    intLevel = info.SubFolderLevel
                End If
                Dim strServer As String = String.Empty
                If strPath.StartsWith("\\") AndAlso InStr(3, strPath, "\") > 0 Then strServer = Mid(strPath, 3, InStr(3, strPath, "\") - 3)
                rows.Add(New Object() {strSearchName, strServer, strPath, blnSub, intLevel, _reportKey, CStr(item.Tag & "")})
            Next
            ReplaceSearchRows(strSearchName, "tblSharedFoldersList", New String() {"TaskName", "ServerName", "Folder Path", "Include subFolders", "Folder Level", "ReportID", "DomainName"}, rows)

            ' Report-level options (one flag shows exact permissions for DACL, subfolders for SACL).
            Dim blnExact As Boolean = IIf(ACEOption = "DACL", chkExactPerms.Checked, chkShowExactSACL.Checked)
            rows = New List(Of Object())
            rows.Add(New Object() {strSearchName, _reportKey, IIf(chkHideIdenticalPermissions.Checked, "Y", "N"), IIf(chkFiles.Checked, "Y", "N"), IIf(blnExact, "Y", "N")})
            ReplaceSearchRows(strSearchName, "tblFolderPermReportLevelOptions", New String() {"TaskName", "ReportID", "Hide Identical Permissions", "Include Files", "Show Exact Permissions"}, rows)

            ' ACE types (DACL) or audit types (SACL), and the selected permissions.
            rows = New List(Of Object())
            For Each strName As String In GetSelectedAceType()
                rows.Add(New Object() {strSearchName, strName})
            Next
            ReplaceSearchRows(strSearchName, IIf(ACEOption = "SACL", "tblSelectedAuditTypes", "tblSelectedAceTypes"), New String() {"TaskName", "Name"}, rows)
            SavePermissionNames(strSearchName, "tblSelectedCommonPermissions", CommonPermissions)
            SavePermissionNames(strSearchName, "tblSelectedBasicPermissions", BasicPermissions)
            SavePermissionNames(strSearchName, "tblSelectedAdvancedPermissions", AdvancedPermissions)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "SaveSearch")
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    Private Sub SavePermissionNames(ByVal strSearchName As String, ByVal strTable As String, ByVal names As List(Of String))
        Dim rows As New List(Of Object())
        If names IsNot Nothing Then
            For Each strName As String In names
                rows.Add(New Object() {strSearchName, strName, ACEOption})
            Next
        End If
        ReplaceSearchRows(strSearchName, strTable, New String() {"TaskName", "Name", "Type"}, rows)
    End Sub

    ''' <summary>
    ''' Replaces the rows of a search in a Power Search table (bare name on Access, "PowerSearch"
    ''' prefix on SQL Server): the search's rows are deleted, then one row per entry is added.
    ''' </summary>
    Private Sub ReplaceSearchRows(ByVal strSearchName As String, ByVal strTable As String, ByVal columns() As String, ByVal rows As List(Of Object()))
        Dim cn As Object = Nothing
        Dim rs As Object = Nothing
        Dim blnMdb As Boolean = (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB)
        Try
            Dim strName As String
            If blnMdb Then
                Dim strDb As String = StartupHelpers.GObj_DataHandler.DbName("Power Search")
                strName = "[" & strTable & "]"
                mGlob.Zap(strTable, strDb, "[TaskName] = " & mGlob.Quotes(strSearchName))
                cn = CreateObject("ADODB.Connection")
                If Not mGlob.OpenConnection(cn, strDb) Then Exit Sub
                rs = CreateObject("ADODB.Recordset")
                If Not mGlob.OpenRecordSet(rs, "Select * from " & strName & " where 1=2", cn, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockOptimistic) Then Exit Sub
            Else
                Dim strDb As String = StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search")
                strName = "[" & StartupHelpers.GObj_DataHandler.GetTableResName("Power Search") & strTable & "]"
                mGlob.ZapSQLTable(strName, strDb, "[TaskName] = " & mGlob.Quotes(strSearchName))
                If Not mGlob.OpenDBConnectionEx(cn, strDb) Then Exit Sub
                If Not mGlob.OpenRecordsetEx(cn, rs, "Select * from " & strName & " where 1=2") Then Exit Sub
            End If
            For Each row As Object() In rows
                rs.AddNew()
                For i As Integer = 0 To columns.Length - 1
                    rs(columns(i)).Value = row(i)
                Next
                rs.Update()
            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "ReplaceSearchRows " & strTable)
        Finally
            If blnMdb Then
                If rs IsNot Nothing Then mGlob.CloseRecordset(rs, True)
                If cn IsNot Nothing Then mGlob.CloseConnection(cn)
            Else
                If rs IsNot Nothing Then mGlob.CloseRecordsetEx(rs)
                If cn IsNot Nothing Then mGlob.CloseDBConnectionEx(cn)
            End If
        End Try
    End Sub
End Class
End Namespace
