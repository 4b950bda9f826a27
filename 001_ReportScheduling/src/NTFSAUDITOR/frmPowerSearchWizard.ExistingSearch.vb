' Restores a saved Power Search into the wizard's controls. LoadExistingSearch is the entry point:
' it reads the report details, sets the form-level ACEOption to DACL or SACL, and that value then
' decides which option buttons, exact-permission checkbox and permission tree are filled.
' Report-level flags come from GetSearchPermReportLevelOptions, which queries either an MDB
' through ADODB or the SQL backend, depending on ADConnectionManager.BackEndDatabase. Saved
' permission names are ticked in TreeViews by matching node text case-insensitively and the node
' Tag by prefix, searching child nodes recursively. Most methods log their errors instead of
' raising them, so a failed step leaves the controls partly filled.
Imports Microsoft.VisualBasic.Compatibility
Imports System.Runtime.InteropServices
Imports System.Data.SqlClient
Imports VB = Microsoft.VisualBasic
Imports NTFSAuditorCommon
Imports Microsoft.VisualBasic.FileIO
Imports ReportScheduling

Namespace NTFSAUDITOR
    Partial Public Class frmPowerSearchWizard
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' Reads the report's common, basic and advanced permission names and checks the matching
        ''' tree nodes. It relies on ACEOption having been set by LoadExistingSearch first; if
        ''' ACEOption is neither DACL nor SACL, no node is checked.
        ''' </summary>
        Public Sub InitializePermissionSelection(ByVal ReportName As String)
            Dim basicPermissions As List(Of String)
            Dim advancedPermissions As List(Of String)
            Dim commonPermissions As List(Of String)
            basicPermissions = New List(Of String)
            advancedPermissions = New List(Of String)
            commonPermissions = New List(Of String)
            Try
                'Get the Basic/Advanced/CommonPermissions Selected in the Last Search/Report
                DatabaseHelper.GetSelectedCommonPermissions(ReportName, commonPermissions)
                ' The three lists start empty and are filled by DatabaseHelper, so a report with
                ' no stored permissions leaves every list empty and checks nothing.
                DatabaseHelper.GetSelectedBasicPermissions(ReportName, basicPermissions)
                DatabaseHelper.GetSelectedAdvancedPermissions(ReportName, advancedPermissions)

                'Select the Corresponding Permissions
                If ACEOption = "DACL" Then
                    'Multiple group permission selections are lost while creating new search from top ten icon in 5.4 (Common & Basic)
                    For Each strItemToSelect As String In commonPermissions
                        ' Common and basic names share the basic tree and are told apart only by
                        ' Tag prefix: "F1" for common entries, "b" for basic ones.
                        SelectPermissions(trvBasicPermissions, strItemToSelect, "F1")
                    Next
                    For Each strItemToSelect As String In basicPermissions
                        SelectPermissions(trvBasicPermissions, strItemToSelect, "b")
                    Next
                    ' Advanced names use the "a" prefix in their own tree.
                    For Each strItemToSelect As String In advancedPermissions
                        SelectPermissions(trvAdvancedPermissions, strItemToSelect, "a")
                    Next
                    ' The option button is switched only when the report stored basic entries, so
                    ' the choice made from the basic-permissions flag in LoadExistingSearch
                    ' otherwise stays.
                    If basicPermissions.Count > 0 Then optBasicPermission.Checked = True
                    ' Set after optBasicPermission, so when both lists have entries the full-access
                    ' choice is applied last.
                    If advancedPermissions.Count > 0 Then optAdvPermission.Checked = True
                ElseIf ACEOption = "SACL" Then
                    'Multiple group permission selections are lost while creating new search from top ten icon in 5.4 (Common & Basic)
                    For Each strItemToSelect As String In advancedPermissions
                        ' In SACL mode only the advanced list is applied, to the audit tree; the
                        ' common and basic lists are read but ignored.
                        SelectPermissions(trvAuditPermissions, strItemToSelect, "a")
                    Next
                End If
            Catch ex As Exception
                ' Logs the error and returns, so any nodes checked before the failure stay
                ' checked.
                WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "InitializePermissionSelection")
            End Try
        End Sub

        ''' <summary>
        ''' Checks the first top-level node whose text equals ItemToSelect, ignoring case, and whose
        ''' Tag starts with itemTag. For example, "Modify" with tag "b" skips a node "Modify" tagged
        ''' "a2" and keeps looking.
        ''' </summary>
        Public Sub SelectPermissions(ByRef trvItems As TreeView, ByVal ItemToSelect As String, ByVal itemTag As String)
            Dim trvNode As TreeNode
            Dim strNodeTag As String
            Try
                ' Every top-level node visited before a match also has its subtree searched, so a
                ' deeper match under an earlier node is checked as well.
                For Each trvNode In trvItems.Nodes
                    If String.Equals(trvNode.Text, ItemToSelect, StringComparison.InvariantCultureIgnoreCase) Then
                        ' CStr of a node without a Tag gives Nothing, and StartsWith on it throws;
                        ' the Catch then logs the error and stops the whole scan.
                        strNodeTag = CStr(trvNode.Tag)
                        ' A text match ends the top-level scan only when its Tag has the
                        ' expected prefix, so other nodes with the same text are still tried.
                        If strNodeTag.StartsWith(itemTag) Then
                            trvNode.Checked = True
                            Exit For
                        End If
                    End If
                    'Check the Sub Nodes
                    SelectSubNodePermissions(trvNode, ItemToSelect, itemTag)
                Next
            Catch ex As Exception
                WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "SelectPermissions")
            End Try
        End Sub

        ''' <summary>
        ''' Searches SubNode's children, recursing depth-first, for nodes whose text and Tag prefix
        ''' match, and checks them. It is called once for each top-level node that SelectPermissions
        ''' visits.
        ''' </summary>
        Public Sub SelectSubNodePermissions(ByRef SubNode As TreeNode, ByVal ItemToSelect As String, ByVal ItemTag As String)
            'Check the Resource itself fisrt
            Dim strNodeTag As String = ""
            Dim SubNodeChild As TreeNode
            Dim strTmp As String
            Try
                If SubNode.Checked Then
                    If String.Equals(SubNode.Text, ItemToSelect, StringComparison.InvariantCultureIgnoreCase) Then
                        strNodeTag = CStr(SubNode.Tag)
                        If strNodeTag.StartsWith(ItemTag) Then
                            SubNode.Checked = True
                            Exit Sub
                        End If
                    End If
                End If

                'Check the Child Nodes
                If SubNode.Nodes.Count > 0 Then
                    ' A matching child ends the loop over its siblings, and its own children are
                    ' not searched; a child that does not match is searched recursively.
                    For Each SubNodeChild In SubNode.Nodes
                        If String.Equals(SubNodeChild.Text, ItemToSelect, StringComparison.InvariantCultureIgnoreCase) Then
                            strTmp = CStr(SubNodeChild.Tag)
                            If strTmp.StartsWith(ItemTag) Then
                                SubNodeChild.Checked = True
                                Exit For
                            End If
                        End If
                        SelectSubNodePermissions(SubNodeChild, ItemToSelect, ItemTag)
                    Next
                End If
            Catch ex As Exception
                WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "SelectSubNodePermissions")
            End Try
        End Sub

        ''' <summary>
        ''' Order matters: the report details must be read first because they set ACEOption, which
        ''' the option buttons, checkboxes and permission selection all depend on.
        ''' </summary>
        Public Sub LoadExistingSearch(ByVal strReportName As String)
            Dim strReportText As String = String.Empty
            Dim dicReportSettings As Dictionary(Of String, List(Of String)) = New Dictionary(Of String, List(Of String))()
            Dim blnIncludeShares As Boolean = False
            Dim blnExactPermissions As Boolean = False
            Dim blnHideIdenticalPermissions As Boolean = False
            Dim blnIncludeFiles As Boolean = False
            Dim strReportInfo As String = String.Empty
            Dim strReportOption As String = String.Empty
            Dim intReportType As Integer = 0
            Dim strAceType As String = String.Empty
            Dim strBasicPermissionsFlag As String = String.Empty
            Try
                ' Fills the ByRef locals and the IsUser, IsLocalGroup and IsGlobalGroup fields
                ' from the stored report.
                DatabaseHelper.GetReportDetails(strReportName, blnIncludeShares, intReportType, strReportOption, strReportInfo, IsUser, IsLocalGroup, IsGlobalGroup, strAceType, strBasicPermissionsFlag)
                ' Any other stored value leaves ACEOption as it was before this call.
                If strAceType = "DACL" Then ACEOption = "DACL" Else If strAceType = "SACL" Then ACEOption = "SACL"
                If ACEOption = "DACL" Then
                    ' Report type 0 shows both inherited and explicit entries, 1 only inherited
                    ' and 2 only explicit; other values leave the buttons unchanged.
                    If intReportType = 0 Then
                        optShowBoth.Checked = True
                    ElseIf intReportType = 1 Then
                        optShowInherited.Checked = True
                    ElseIf intReportType = 2 Then
                        optShowExplicit.Checked = True
                    End If
                    ' Only "Y" selects basic permissions; any other flag, including an empty one,
                    ' selects advanced.
                    If strBasicPermissionsFlag = "Y" Then
                        optBasicPermission.Checked = True
                    Else
                        optAdvPermission.Checked = True
                    End If
                ElseIf ACEOption = "SACL" Then
                    If intReportType = 0 Then
                        optSaclShowBoth.Checked = True
                    ElseIf intReportType = 1 Then
                        optSaclInherit.Checked = True
                    ElseIf intReportType = 2 Then
                        optSaclExplicit.Checked = True
                    End If
                End If
                ' Saved accounts are reloaded only for reports that do not include shares.
                If blnIncludeShares = False Then
                    ' NTFS security auditor 4.0 Enumerator
                    'Multiple group permission selections are lost while creating new search from top ten icon in 5.4 (Preselected values wont load while changing the accounts and clicking the add accounts button in power search wizard)
                    SelectedUserEnumMode.Clear()
                    ' The dictionary is cleared and then replaced by the one read for this report,
                    ' which holds a single mode-to-value entry.
                    SelectedUserEnumMode = GetPrincipalSelectionInputs(strReportName)
                    ' The MDB backend names the Power Search database with DbName and the SQL
                    ' backend with SingleSQLDbName; the same choice is repeated for every database
                    ' name in this method.
                    LoadAccountsIntoList(lvwSelectedAccounts, strReportName, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Power Search"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search")))
                End If
                chkHideIdenticalPermissions.CheckState = CheckState.Checked
                ' Search fails to display the results for the report created based on 5.3.X search
                GetSearchPermReportLevelOptions(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Power Search"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search")), strReportName, blnHideIdenticalPermissions:=blnHideIdenticalPermissions, blnIncludeFiles:=blnIncludeFiles, blnExactpermissions:=blnExactPermissions)
                chkHideIdenticalPermissions.Checked = blnHideIdenticalPermissions
                chkFiles.Checked = blnIncludeFiles
                If ACEOption = "DACL" Then
                    chkExactPerms.Checked = blnExactPermissions
                Else
                    chkShowExactSACL.Checked = blnExactPermissions
                End If

                ' Creates the shared-folder collection on first use, so the loading steps below
                ' always have one to fill.
                If _sharedFolders Is Nothing Then _sharedFolders = New Collection()
                ' Enumerated hosts are reloaded only when the Enumerator database reports missing
                ' host status for this report's share enumeration.
                If HasMissingHostStatus(strReportName, "Reports-Enumeration-Shares", IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator"))) Then LoadEnumeratedHosts(strReportName)

                ' The _foldersLoaded flag keeps the folder list from being loaded twice on this
                ' form.
                If _foldersLoaded = False Then
                    LoadSharedFolderList(lvwFolders, strReportName, _sharedFolders)
                    _foldersLoaded = True
                End If
                UpdateButtonStates()
                ' The ACE type is set up before the permission trees are ticked.
                InitializeSelectedAceType(strReportName)
                InitializePermissionSelection(strReportName)
                IntializeReportInfo(strReportName, strReportInfo)
                ' Cancel is enabled when the folder list has any item, or when DatabaseHelper
                ' reports a selected shared folder in it.
                cmdCancel.Enabled = (lvwFolders.Items.Count > 0 Or DatabaseHelper.IsAnySharedFolderSelectedInListview(lvwFolders))

            Catch ex As Exception
                WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "LoadExistingSearch")
            End Try
        End Sub

        ''' <summary>
        ''' Method used to get the user selection Mode from Input Table (all users, particular users, particular groups)
        ''' </summary>
        Public Function GetPrincipalSelectionInputs(ByVal strReportName As String) As Dictionary(Of Integer, String)
            ' Returns a one-entry dictionary keyed by the enumeration mode read for this report's
            ' user and group enumeration, holding that mode's value.
            Dim dicSelection As Dictionary(Of Integer, String) = New Dictionary(Of Integer, String)()
            Dim intEnumMode As Integer = 0
            Dim strEnumValue As String = String.Empty

            Try
                LoadSelectedProfileForObjectEnum(intEnumMode, strReportName, "Reports-Enumeration-UserGroups", strEnumValue)
                ' If the lookup throws, the error is logged and an empty dictionary is returned.
                dicSelection.Add(intEnumMode, strEnumValue)
            Catch ex As Exception
                WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "GetPrincipalSelectionInputs")
            End Try
            Return dicSelection
        End Function

        ''' <summary>
        ''' Reads the hide-identical, include-files and exact-permissions flags for one task from
        ''' the report-level options table; a column value of "Y" becomes True and anything else
        ''' False.
        ''' </summary>
        Public Sub GetSearchPermReportLevelOptions(ByVal strDBFullPath As String, ByVal strReportID As String, ByRef blnHideIdenticalPermissions As Boolean, ByRef blnIncludeFiles As Boolean, ByRef blnExactpermissions As Boolean)
            ' Any runtime error jumps straight to the cleanup at L0, so the ByRef flags keep
            ' whatever values were set before the error.
            On Error GoTo L0
            Dim vAdoCn
            Dim vAdoRs
            Dim objConnection As SqlConnection = New SqlConnection()
            Dim objCommand As SqlCommand
            ' Only these two flags are reset here, so if no row is found, exact-permissions keeps
            ' the caller's value.
            blnHideIdenticalPermissions = False
            blnIncludeFiles = False
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                vAdoCn = CreateObject("ADODB.Connection")
                vAdoRs = CreateObject("ADODB.Recordset")
                If NTFSAuditorCommon.mGlob.OpenConnection(vAdoCn, strDBFullPath) Then
                    ' The task name is added to the SQL text through Quotes, and the query reads a
                    ' forward-only, read-only recordset.
                    If NTFSAuditorCommon.mGlob.OpenRecordSet(vAdoRs, "SELECT * FROM [tblFolderPermReportLevelOptions] WHERE [TaskName] = " & NTFSAuditorCommon.mGlob.Quotes(strReportID), vAdoCn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly) = True Then
                        If vAdoRs.EOF = False Then
                            ' Only the first row is read; EOF means no options were saved for the
                            ' task.
                            blnHideIdenticalPermissions = IIf(vAdoRs("Hide Identical Permissions").Value = "Y", True, False)
                            blnIncludeFiles = IIf(vAdoRs("Include Files").Value = "Y", True, False)
                            ' Search fails to display the results for the report created based on 5.3.X search
                            blnExactpermissions = IIf(vAdoRs("Show Exact Permissions").Value = "Y", True, False)
                        End If
                        NTFSAuditorCommon.mGlob.CloseRecordset(vAdoRs, True)
                    End If
                    NTFSAuditorCommon.mGlob.CloseConnection(vAdoCn)
                End If
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ' On the SQL backend the connection and recordset are opened through helper
                ' methods instead of CreateObject.
                If DatabaseHelper.OpenDBConnectionEx(vAdoCn, strDBFullPath) Then
                    ' Backend SQL reads a table name with the PowerSearch prefix; the columns
                    ' read are the same.
                    If mGlob.OpenRecordsetEx(vAdoCn, vAdoRs, "SELECT * FROM [PowerSearchtblFolderPermReportLevelOptions] WHERE [TaskName] = " & NTFSAuditorCommon.mGlob.Quotes(strReportID)) Then
                        If vAdoRs.EOF = False Then
                            blnHideIdenticalPermissions = IIf(vAdoRs("Hide Identical Permissions").Value = "Y", True, False)
                            blnIncludeFiles = IIf(vAdoRs("Include Files").Value = "Y", True, False)
                            ' Search fails to display the results for the report created based on 5.3.X search
                            blnExactpermissions = IIf(vAdoRs("Show Exact Permissions").Value = "Y", True, False)
                        End If
                        DatabaseHelper.CloseRecordsetEx(vAdoRs)
                    End If
                    DatabaseHelper.CloseDBConnectionEx(vAdoCn)
                End If
            End If
' Reached both after normal completion and after an error, so the cleanup below runs on every
' path.
L0:
            ' On the normal MDB path the recordset and connection are already closed, so the State
            ' checks keep them from being closed a second time.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                If Not vAdoRs Is Nothing Then
                    If vAdoRs.State Then vAdoRs.Close()
                End If
                If Not vAdoCn Is Nothing Then
                    If vAdoCn.State Then vAdoCn.Close()
                End If
                vAdoCn = Nothing
                vAdoRs = Nothing
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ' On the SQL path the helper close methods are called again, even when the normal
                ' path has already closed the recordset and connection.
                DatabaseHelper.CloseRecordsetEx(vAdoRs)
                DatabaseHelper.CloseDBConnectionEx(vAdoCn)
                objCommand = Nothing
            End If
        End Sub
    End Class
End Namespace
