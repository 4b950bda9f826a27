' Saves a Power Search task's settings and gathers the permissions picked in the wizard's tree
' views. Each save routine deletes the rows already stored under the task name, opens an empty
' recordset on the target table, then adds fresh rows. SaveReportDetails and
' SaveAccountsListForSearch use BackEndDatabase to choose between the Access helpers (Zap,
' OpenConnection, OpenRecordSet, CloseRecordset) and the SQL Server "Ex" helpers. The remaining
' save routines call only the SQL helpers. CollectSelectedPermissions clears the three permission
' lists and walks the trees through SearchSubNodes and AddSelecetedPermisisonstoList, which sort
' checked nodes into the lists by tag prefix; errors are logged with WriteToLog and are not
' rethrown.
#Region "Imports"

Imports VB = Microsoft.VisualBasic
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports NTFSAUDITOR
Imports System.Security
Imports System.Security.AccessControl
Imports NTFSSecurityAuditorManager.NTFSReadPermission
Imports VssLic
Imports System.ComponentModel
Imports Pelvera.Office.Application.WindowsManagement.Excel
Imports NTFSAuditorCommon
Imports NTFSAuditorCommon.ADConnectionManager
Imports ReportScheduling.DatabaseHelper
Imports ReportScheduling.StartupHelpers

#End Region
Namespace NTFSAUDITOR
Partial Public Class frmPowerSearchWizard
    Inherits Form

#Region "Save Report Details"
    ''' <summary>
    ''' Replaces the task's single report row rather than updating it: the row matching strTaskName
    ''' is deleted first, then one new row is added with the three Boolean flags stored as "Y" or
    ''' "N" text.
    ''' </summary>
    Private Sub SaveReportDetails(ByVal strTaskName As String, ByVal strDescription As String, ByVal strType As String, ByVal intInheritanceMode As Integer, ByVal strUserProfile As String, ByVal blnUser As Boolean, ByVal blnLocalGroup As Boolean, ByVal blnGlobalGroup As Boolean, ByVal strReportType As String, ByVal strIsBasic As String)

        'This Function will Save the Basic Report information in the Database 'This Functtion will be used for Shares, Ntfs and Archive migration for setting multiple task option
        Dim objConnection As Object = Nothing
        Dim objRecordSet As Object = Nothing
        Dim blnDBOpen As Boolean = False
        Dim blnRecordSetOpen As Boolean = False

        Try
            ' A BackEndDatabase of MDB uses the Access table tblSearchReports. Any other value
            ' uses the SQL Server table with the PowerSearch prefix.
            If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ' The delete runs through its own helper before the connection used for the insert
                ' is opened, so it happens even if that open later fails.
                Call Zap("tblSearchReports", GObj_DataHandler.DbName("Power Search"), "[TaskName] = " & Quotes(strTaskName))
                ' Only the Access branch creates the ADO connection object here; in the SQL branch
                ' objConnection is still Nothing when it is passed to OpenDBConnectionEx.
                objConnection = CreateObject("ADODB.Connection")
                blnDBOpen = OpenConnection(objConnection, GObj_DataHandler.DbName("Power Search"))
            Else
                Call ZapSQLTable("[PowerSearchtblSearchReports]", GObj_DataHandler.SingleSQLDbName("Power Search"), "[TaskName] = " & Quotes(strTaskName))
                blnDBOpen = OpenDBConnectionEx(objConnection, GObj_DataHandler.SingleSQLDbName("Power Search"))
            End If
            ' If the open fails, nothing is written and no error is raised to the caller.
            If blnDBOpen = True Then
                'Critical Function:Add the basic reports selection details in tblSearchReports
                If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    objRecordSet = CreateObject("ADODB.Recordset")
                    ' The condition 1=2 never matches, so the recordset opens with the table's
                    ' columns but no rows, which is all AddNew needs.
                    blnRecordSetOpen = OpenRecordSet(objRecordSet, "Select * from [tblSearchReports] where 1=2", objConnection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockOptimistic)
                Else
                    blnRecordSetOpen = mGlob.OpenRecordsetEx(objConnection, objRecordSet, "Select * from [PowerSearchtblSearchReports] where 1=2")
                End If
                If blnRecordSetOpen = True Then
                    Err.Clear()
                    If Err.Number = 0 Then
                        objRecordSet.AddNew()
                        objRecordSet("TaskName") = strTaskName
                        objRecordSet("Description") = strDescription
                        objRecordSet("TYPE") = strType
                        objRecordSet("Inheritance Mode") = intInheritanceMode
                        objRecordSet("UserProfile") = strUserProfile
                        ' IIf returns Object and evaluates both branches; for example, blnUser =
                        ' True stores "Y" and False stores "N".
                        objRecordSet("User") = IIf(blnUser = True, "Y", "N")
                        objRecordSet("LocalGroup") = IIf(blnLocalGroup = True, "Y", "N")
                        objRecordSet("GlobalGroup") = IIf(blnGlobalGroup = True, "Y", "N")
                        objRecordSet("ReportType") = strReportType
                        objRecordSet("IsBasic") = strIsBasic
                        objRecordSet.Update()
                    End If
                    ' The recordset is closed before its connection, using the close helper that
                    ' matches the backend that opened it.
                    If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        Call CloseRecordset(objRecordSet, True) ':Close the recordset
                    Else
                        Call CloseRecordsetEx(objRecordSet)
                    End If
                End If
                If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Call CloseConnection(objConnection) ':Close the database
                Else
                    Call CloseDBConnectionEx(objConnection)
                End If
            End If
        Catch ex As Exception
            ' Err is filled from the caught exception, so its number and description reach the
            ' log.
            Call WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "SaveReportDetails")
            ' The checks skip objects that were never created, such as the recordset when the
            ' failure came before it was opened.
            If objRecordSet IsNot Nothing Then
                If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Call CloseRecordset(objRecordSet, True)
                Else
                    Call CloseRecordsetEx(objRecordSet)
                End If
            End If
            If objConnection IsNot Nothing Then
                If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Call CloseConnection(objConnection)
                Else
                    Call CloseDBConnectionEx(objConnection)
                End If
            End If
        End Try
    End Sub


#End Region
#Region "Save Folder Report Level Options For Search"
    ''' <summary>
    ''' SQL-only; writes one row holding the three report-level flags as "Y" or "N". The ByRef
    ''' Booleans are only read. When the database path or the report ID is empty, nothing is deleted
    ''' or written.
    ''' </summary>
    Public Sub SaveFolderPermBuiltinReportLevelOptionsSQLForSearch(ByVal strTaskName As String, ByVal strDBFullPath As String, ByVal strReportID As String, ByRef blnHideIdenticalPermissions As Boolean, ByRef IncludeFiles As Boolean, ByRef blnExactPermissions As Boolean)

        ' Any error jumps to L1, which logs it and resumes at L0 so that cleanup still runs and
        ' the error never reaches the caller.
        On Error GoTo L1
        Dim objConnection As Object = Nothing
        Dim objRecordSet As Object = Nothing
        Dim strHidePermValue As String
        Dim strIncludeFilesValue As String = String.Empty
        Dim strExactPermValue As String = String.Empty

        If ISEmpty(strDBFullPath) = False And ISEmpty(strReportID) = False Then
            'SQL Settings

            Call ZapSQLTable("[PowerSearchtblFolderPermReportLevelOptions]", strDBFullPath, "[TaskName] = " & Quotes(strTaskName))
            If OpenDBConnectionEx(objConnection, strDBFullPath) = True Then
                If mGlob.OpenRecordsetEx(objConnection, objRecordSet, "SELECT * FROM [PowerSearchtblFolderPermReportLevelOptions] WHERE 1=2") = True Then
                    strHidePermValue = IIf(blnHideIdenticalPermissions = True, "Y", "N")
                    strIncludeFilesValue = IIf(IncludeFiles = True, "Y", "N")
                    strExactPermValue = IIf(blnExactPermissions = True, "Y", "N")

                    objRecordSet.AddNew()
                    objRecordSet("TaskName").Value = strTaskName
                    objRecordSet("ReportID").Value = strReportID
                    objRecordSet("Hide Identical Permissions").Value = strHidePermValue
                    objRecordSet("Include Files").Value = strIncludeFilesValue
                    objRecordSet("Show Exact Permissions").Value = strExactPermValue
                    objRecordSet.Update()
                    Call CloseRecordsetEx(objRecordSet)
                End If
                Call CloseDBConnectionEx(objConnection)
            End If
        End If
' L0 is reached both by falling through after a normal save and by Resume from L1. The variables
' are not reset after the earlier closes, so the close helpers are called here in both cases.
L0:
        If objRecordSet IsNot Nothing Then
            Call CloseRecordsetEx(objRecordSet)
        End If
        If objConnection IsNot Nothing Then
            Call CloseDBConnectionEx(objConnection)
        End If
        Exit Sub
' Resume L0 clears the error state and continues at the cleanup block.
L1:
        Call WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "SaveFolderPermBuiltinReportLevelOptionsSQLForSearch")
        Resume L0
    End Sub
#End Region
#Region "Other Functions"

    ''' <summary>
    ''' Rebuilds BasicPermissions, AdvancedPermissions and CommonPermissions from the current
    ''' checkboxes. With ACEOption set to anything other than "DACL" or "SACL", all three lists stay
    ''' empty.
    ''' </summary>
    Public Sub CollectSelectedPermissions()

        Try

            BasicPermissions.Clear()
            AdvancedPermissions.Clear()
            CommonPermissions.Clear()

            If ACEOption = "DACL" Then

                ' Under DACL, optAdvPermission reads trvAdvancedPermissions and optBasicPermission reads
                ' trvBasicPermissions. The two checks are independent of each other.
                If optAdvPermission.Checked = True Then
                    ' A checked top-level node is added here and offered again by SearchSubNodes,
                    ' which tests the same node first; the Contains checks in
                    ' AddSelecetedPermisisonstoList keep each name listed once.
                    For Each ChildNodeItem As TreeNode In trvAdvancedPermissions.Nodes
                        If (ChildNodeItem.Checked = True) Then
                            AddSelecetedPermisisonstoList(ChildNodeItem)
                        End If
                        SearchSubNodes(ChildNodeItem)
                    Next
                End If

                If optBasicPermission.Checked = True Then
                    For Each ChildNodeItem As TreeNode In trvBasicPermissions.Nodes
                        If (ChildNodeItem.Checked = True) Then
                            AddSelecetedPermisisonstoList(ChildNodeItem)
                        End If
                        SearchSubNodes(ChildNodeItem)
                    Next
                End If

            ElseIf ACEOption = "SACL" Then

                ' The SACL path walks only the audit tree and ignores the basic and advanced
                ' option buttons.
                For Each ChildNodeItem As TreeNode In trvAuditPermissions.Nodes
                    If (ChildNodeItem.Checked = True) Then
                        AddSelecetedPermisisonstoList(ChildNodeItem)
                    End If
                    SearchSubNodes(ChildNodeItem)
                Next

            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "CollectSelectedPermissions")
        End Try
    End Sub

    ''' <summary>
    ''' Sorts one node by the case-insensitive prefix of its Tag. "Root" tags are skipped, "b" goes
    ''' to BasicPermissions, "a" to AdvancedPermissions and "F1" to CommonPermissions, and any other
    ''' tag is ignored. For a tag of "bRead", the node's Text, not its Tag, is added to
    ''' BasicPermissions.
    ''' </summary>
    Public Sub AddSelecetedPermisisonstoList(ByVal CurrentNode As TreeNode)
        Dim strTaggedString As String = String.Empty
        Dim strNodeName As String = String.Empty
        Try
            ' A node with no Tag gives Nothing here, so StartsWith throws; the handler logs it and
            ' the node is skipped.
            strTaggedString = CStr(CurrentNode.Tag)
            If strTaggedString.StartsWith("Root", StringComparison.InvariantCultureIgnoreCase) = False Then
                strNodeName = CurrentNode.Text
                If strTaggedString.StartsWith("b", StringComparison.InvariantCultureIgnoreCase) = True Then
                    ' Each list keeps one copy per display name, because the same checked node is
                    ' reached more than once during the tree walk.
                    If BasicPermissions.Contains(strNodeName) = False Then  ' Adds the selecetd Perssions to the List
                        BasicPermissions.Add(strNodeName)
                    End If
                ElseIf strTaggedString.StartsWith("a", StringComparison.InvariantCultureIgnoreCase) = True Then
                    If AdvancedPermissions.Contains(strNodeName) = False Then
                        AdvancedPermissions.Add(strNodeName)
                    End If
                ElseIf strTaggedString.StartsWith("F1", StringComparison.InvariantCultureIgnoreCase) = True Then
                    If CommonPermissions.Contains(strNodeName) = False Then
                        CommonPermissions.Add(strNodeName)
                    End If
                End If
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "AddSelecetedPermisisonstoList")
        End Try
    End Sub

    ''' <summary>
    ''' Depth-first walk: the node itself is added if checked, then each checked child is added and
    ''' recursed into, so a checked child is offered twice and the duplicate is dropped by the list
    ''' checks.
    ''' </summary>
    Public Sub SearchSubNodes(ByRef PresentNode As TreeNode)
        Try
            ' Searches the selected Nodes if any 
            If PresentNode.Checked = True Then
                AddSelecetedPermisisonstoList(PresentNode)
            End If
            If PresentNode.Nodes.Count > 0 Then
                ' An exception inside one child's subtree is caught in that recursive call, so the
                ' walk continues with the next sibling.
                For Each ChildNodeItem As TreeNode In PresentNode.Nodes
                    If (ChildNodeItem.Checked = True) Then
                        AddSelecetedPermisisonstoList(ChildNodeItem)
                    End If
                    SearchSubNodes(ChildNodeItem)
                Next
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "SearchSubNodes")
        End Try
    End Sub

#End Region
    ''' <summary>
    ''' Writes one row per ListView item, holding the task name, strHostName as the server, the
    ''' item's text as the account and the report ID. Only the row loop is inside a Try, so a
    ''' failure in the delete or the opens reaches the caller.
    ''' </summary>
    Public Sub SaveAccountsListForSearch(ByRef objListView As ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strHostName As String, ByVal strDBName As String)
        'This Function will be used for Shares, MP, NTFS and Archive migration for setting multiple task option

        Dim blnDBOpen As Boolean = False
        ' The Short counter limits the loop to 32,767 list items. A larger list overflows the
        ' counter, and the exception is logged by the handler around the loop.
        Dim intCount As Short
        Dim objConnection As Object = Nothing
        Dim objRecordSet As Object = Nothing
        Dim blnRecordSetOpen As Boolean = False

        ' Existing rows for the task are deleted before the list is written again.
        If BackEndDatabase = mGlob.DatabaseOption.MDB Then
            ' Deleting first means a repeat save replaces the task's account list instead of
            ' appending to it.
            Call Zap("tblAccountsList", strDBName, "[TaskName] = " & Quotes(strTaskName))
            objConnection = CreateObject("ADODB.Connection")
            blnDBOpen = OpenConnection(objConnection, strDBName)
        Else
            Call ZapSQLTable("[PowerSearchtblAccountsList]", strDBName, "[TaskName] = " & Quotes(strTaskName))
            blnDBOpen = OpenDBConnectionEx(objConnection, strDBName)
        End If
        If blnDBOpen = True Then
            If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objRecordSet = CreateObject("ADODB.Recordset")
                blnRecordSetOpen = OpenRecordSet(objRecordSet, "Select * from [tblAccountsList] where 1=2", objConnection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockOptimistic)
            Else
                blnRecordSetOpen = mGlob.OpenRecordsetEx(objConnection, objRecordSet, "Select * from [PowerSearchtblAccountsList] where 1=2")
            End If
            If blnRecordSetOpen = True Then
                Try
                ' An empty ListView makes the range 0 To -1, so the loop does not run and the task
                ' is left with no account rows.
                For intCount = 0 To objListView.Items.Count() - 1
                    objRecordSet.AddNew()
                    ' A task name that is empty or only whitespace leaves the TaskName column
                    ' unset on the new row.
                    If ISEmpty(Trim(strTaskName)) = False Then
                        objRecordSet("TaskName").Value = strTaskName
                    End If
                    objRecordSet("ServerName").Value = strHostName
                    objRecordSet("Account Name").Value = objListView.Items(intCount).Text
                    objRecordSet("ReportID").Value = strReportID
                    objRecordSet.Update()
                Next intCount
                Catch ex As Exception
                    Call WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "SaveAccountsListForSearch")
                End Try
                If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Call CloseRecordset(objRecordSet, True) ':Close the recordset
                Else
                    Call CloseRecordsetEx(objRecordSet)
                End If
            End If
            If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Call CloseConnection(objConnection) ':Close the database
            Else
                Call CloseDBConnectionEx(objConnection)
            End If
        End If
        ' These closes run whether or not the earlier open and close steps ran, so the helpers may
        ' get objects that are Nothing or already closed.
        If BackEndDatabase = mGlob.DatabaseOption.MDB Then
            Call CloseRecordset(objRecordSet, True) ':Close the recordset
        Else
            Call CloseRecordsetEx(objRecordSet)
        End If

        If BackEndDatabase = mGlob.DatabaseOption.MDB Then
            Call CloseConnection(objConnection) ':Close the database
        Else
            Call CloseDBConnectionEx(objConnection)
        End If
    End Sub

    ''' <summary>
    ''' SQL-only form of SaveAccountsListForSearch with the same row layout; the whole body sits in
    ''' one Try, so a failure in the delete or the opens is logged and not passed to the caller.
    ''' </summary>
    Public Sub SaveAccountsListSQLSearch(ByRef objListView As ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strHostName As String, ByVal strDBName As String)
        'This Function will be used for Shares, MP, NTFS and Archive migration for setting multiple task option

        Dim intCount As Short
        Dim objConnection As Object = Nothing
        Dim objRecordSet As Object = Nothing
        Dim strDomainName As String = String.Empty
        Try
            'SQL settings

            Call ZapSQLTable("[PowerSearchtblAccountsList]", strDBName, "[TaskName] = " & Quotes(strTaskName))
            If OpenDBConnectionEx(objConnection, strDBName) = True Then
                If mGlob.OpenRecordsetEx(objConnection, objRecordSet, "Select * from [PowerSearchtblAccountsList] where 1=2") = True Then
                    For intCount = 0 To objListView.Items.Count() - 1
                        objRecordSet.AddNew()
                        If ISEmpty(Trim(strTaskName)) = False Then
                            objRecordSet("TaskName").Value = strTaskName
                        End If
                        objRecordSet("ServerName").Value = strHostName
                        objRecordSet("Account Name").Value = objListView.Items(intCount).Text
                        objRecordSet("ReportID").Value = strReportID
                        objRecordSet.Update()
                    Next intCount
                    Call CloseRecordsetEx(objRecordSet) ':Close the recordset
                End If
                Call CloseDBConnectionEx(objConnection) ':Close the database
            End If
        Catch ex As Exception
            ' The close helpers are called even when the failure came before the objects were
            ' opened.
            Call WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "SaveAccountsListSQLSearch")
            Call CloseRecordsetEx(objRecordSet)
            Call CloseDBConnectionEx(objConnection)
        Finally
            ' Runs on every path and drops only the recordset reference; objConnection keeps its
            ' value.
            objRecordSet = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Like SaveAccountsListSQLSearch, except that each row's server name comes from the Tag of the
    ''' item's second subitem instead of one host name shared by all rows.
    ''' </summary>
    Public Sub SaveAccountsListForScanProfileSQLSearch(ByRef objListView As ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String)
        'This Function will be used for Shares, MP, NTFS and Archive migration for setting multiple task option

        On Error Resume Next
        Dim intCount As Short
        Dim objConnection As Object = Nothing
        Dim objRecordSet As Object = Nothing
        Dim strMachineName As String

        'SQL settings

        Call ZapSQLTable("[PowerSearchtblAccountsList]", strDBName, "[TaskName] = " & Quotes(strTaskName))
        If OpenDBConnectionEx(objConnection, strDBName) = True Then
            If mGlob.OpenRecordsetEx(objConnection, objRecordSet, "Select * from [PowerSearchtblAccountsList] where 1=2") = True Then
                For intCount = 0 To objListView.Items.Count() - 1
                    objRecordSet.AddNew()
                    If ISEmpty(Trim(strTaskName)) = False Then
                        objRecordSet("TaskName").Value = strTaskName
                    End If
                    ' Resetting before each read keeps a failed read from reusing the previous
                    ' item's machine name.
                    strMachineName = String.Empty
                    ' If the item has no second subitem, the statement fails and is skipped,
                    ' leaving strMachineName empty, and the Clear below discards that error, so
                    ' the row is saved with an empty server name and nothing is logged.
                    strMachineName = objListView.Items(intCount).SubItems(1).Tag
                    Err.Clear()

                    ' A leading UNC prefix is removed, so "\\SERVER1" is stored as "SERVER1";
                    ' names without it are stored unchanged.
                    If Not String.IsNullOrEmpty(strMachineName) Then
                        If strMachineName.StartsWith("\\") Then
                            strMachineName = strMachineName.Remove(0, 2)
                        End If
                    End If

                    objRecordSet("ServerName").Value = strMachineName
                    objRecordSet("Account Name").Value = objListView.Items(intCount).Text
                    objRecordSet("ReportID").Value = strReportID
                    objRecordSet.Update()
                    ' Because of the Clear above, only errors from the writes in this iteration
                    ' are logged, once per failing item, and the loop then moves to the next item.
                    If Err.Number <> 0 Then
                        Call WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "SaveAccountsListForScanProfileSQLSearch")
                    End If
                Next intCount
                Call CloseRecordsetEx(objRecordSet) ':Close the recordset
            End If
            Call CloseDBConnectionEx(objConnection) ':Close the database
        End If
        ' Only the recordset reference is cleared here; the connection is closed solely on the
        ' successful open path above.
        objRecordSet = Nothing
    End Sub

End Class
End Namespace
