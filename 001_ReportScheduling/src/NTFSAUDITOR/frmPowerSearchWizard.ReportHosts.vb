' Saves the Power Search wizard's host, server, account-profile and account selections for a task
' into the Power Search database. The host-writing methods all follow one pattern. Each picks the
' MDB or SQL back end from ADConnectionManager.BackEndDatabase and deletes the task's existing
' rows for the report category. It then opens an empty recordset on the matching hosts table, adds
' rows, and closes the recordset and the connection. ValidateProfileAndStoreServers reads the
' profile chosen in AccountComboBox, gets its computer list and passes it to StoreHostsForProfile.
' SaveAccountsListForScanProfileSearch copies list view accounts into tblAccountsList, and
' HasCheckedNode tells whether a tree view holds a checked node.
Imports Pelvera.RegularExpressions
Imports Pelvera.Win32.SecuritiesManager
Imports Pelvera.Win32.ActiveDirectory

Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports Pelvera.Win32
Imports Microsoft.Win32
Imports System.Windows.Forms
Imports NTFSAuditorCommon
Imports ReportScheduling

Namespace NTFSAUDITOR
Partial Public Class frmPowerSearchWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes one row per entry of strHostName for task strReportID and category strReportCategory,
    ''' storing inti as HostOption and strReportID again as the report name. Both ByRef string
    ''' parameters are only read. An empty list still clears the task's rows for the category and
    ''' writes none. Errors are logged and swallowed, so the caller cannot tell whether rows were
    ''' saved.
    ''' </summary>
    Private Sub AddHostsForPermissionReports(ByRef strReportCategory As String, ByRef strHostName As List(Of String), ByVal strReportID As String, ByVal inti As Integer, ByVal strProfileName As String)
        Dim blnFileOpenStatus As Boolean
        Dim cn As Object = Nothing
        Dim rs As Object = Nothing

        Dim strFullHostName As String
        Dim strDomainName As String
        Dim strReportName As String
        blnFileOpenStatus = False

        Dim boolRecordsetStatus As Boolean = False

        Try
            ' Only the MDB and SQL options open a connection; for any other value
            ' blnFileOpenStatus stays False and the method does nothing.
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                cn = CreateObject("ADODB.Connection")
                blnFileOpenStatus = NTFSAuditorCommon.mGlob.OpenConnection(cn, StartupHelpers.GObj_DataHandler.DbName("Power Search"))
            ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                blnFileOpenStatus = DatabaseHelper.OpenDBConnectionEx(cn, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
            End If

            ' When the connection fails to open, no delete or insert runs and nothing is logged.
            If blnFileOpenStatus = True Then
                strReportName = strReportID
                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    ' Deleting first makes a re-save replace this task's rows for the category
                    ' instead of duplicating them. It also removes rows written by the other
                    ' methods here under the same task and category.
                    cn.Execute("Delete from [tblHostsListForObjectEnum] where [TaskName] = " & NTFSAuditorCommon.mGlob.Quotes(strReportID) & " and [Enum Object Type] = " & NTFSAuditorCommon.mGlob.Quotes(strReportCategory), , adExecuteNoRecords)
                    rs = CreateObject("ADODB.Recordset")
                    ' The 1=2 filter matches no rows, so the recordset opens empty with the
                    ' table's columns, ready for AddNew without loading existing data.
                    boolRecordsetStatus = NTFSAuditorCommon.mGlob.OpenRecordSet(rs, "Select * from tblHostsListForObjectEnum where 1=2", cn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockOptimistic)
                ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                    ' The SQL back end keeps the same data in a table with a PowerSearch prefix;
                    ' the delete plays the same part as in the MDB branch.
                    cn.Execute("Delete from [PowerSearchtblHostsListForObjectEnum] where [TaskName] = " & NTFSAuditorCommon.mGlob.Quotes(strReportID) & " and [Enum Object Type] = " & NTFSAuditorCommon.mGlob.Quotes(strReportCategory), , adExecuteNoRecords)
                    boolRecordsetStatus = mGlob.OpenRecordsetEx(cn, rs, "Select * from [PowerSearchtblHostsListForObjectEnum] where 1=2")
                End If

                If boolRecordsetStatus = True Then
                    ' Entries are written in list order, and a name that appears twice in the list
                    ' produces two rows.
                    For Each strServer As String In strHostName
                        strDomainName = Nothing
                        strFullHostName = strServer
                        strDomainName = Mid(strFullHostName, InStr(strFullHostName, "\") + 1)
                        ' Each host becomes its own row, committed by Update before the next
                        ' AddNew.
                        rs.AddNew()
                        rs("TaskName") = strReportID
                        rs("Host Name") = strFullHostName
                        rs("Report Name") = strReportName
                        rs("Enum Object Type") = strReportCategory
                        ' HostOption comes from the caller here, whereas the profile-based writers
                        ' below store a fixed 2.
                        rs("HostOption") = inti
                        rs("ProfileName") = strProfileName

                        rs.Update()
                    Next

                    ' The closing helper must match the back end that opened the recordset; the
                    ' recordset is closed only if it opened, while the connection below is closed
                    ' whenever it opened.
                    If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                        NTFSAuditorCommon.mGlob.CloseRecordset(rs, True)
                    Else
                        DatabaseHelper.CloseRecordsetEx(rs)
                    End If
                End If

                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    NTFSAuditorCommon.mGlob.CloseConnection(cn)
                Else
                    DatabaseHelper.CloseDBConnectionEx(cn)
                End If

            End If
        Catch ex As Exception
            ' Logs the error number and description from Err under a fixed module label; nothing
            ' is rethrown.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "AddHostsForPermissionsReportsInDBInteractiveScanProfile")
        End Try
    End Sub

    ''' <summary>
    ''' Writes a single row that ties task strTaskName and category strReportCategory to an account
    ''' profile: Host Name is an empty string, HostOption is 2 and ProfileName holds
    ''' strAccountProfileName. Existing rows for the same task and category are deleted first, so
    ''' only this row remains for them afterwards.
    ''' </summary>
    Private Sub AddAccountProfileToDb(ByVal strTaskName As String, ByRef strReportCategory As String, ByVal strAccountProfileName As String)
        Dim blnFileOpenStatus As Boolean
        Dim cn As Object = Nothing
        Dim rs As Object = Nothing
        Dim boolRecordsetStatus As Boolean

        Dim strFullHostName As String = String.Empty
        Dim strTaskName1 As String
        Dim strDomainName As String = String.Empty
        strTaskName1 = String.Empty
        blnFileOpenStatus = False

        boolRecordsetStatus = False

        Try
            ' Unlike the host writers, any back end other than MDB takes the SQL path here.
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                cn = CreateObject("ADODB.Connection")
                blnFileOpenStatus = NTFSAuditorCommon.mGlob.OpenConnection(cn, StartupHelpers.GObj_DataHandler.DbName("Power Search"))
            Else
                blnFileOpenStatus = DatabaseHelper.OpenDBConnectionEx(cn, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
            End If

            If blnFileOpenStatus = True Then
                strTaskName1 = strTaskName
                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    cn.Execute("Delete from [tblHostsListForObjectEnum] where [TaskName] = " & NTFSAuditorCommon.mGlob.Quotes(strTaskName1) & " and [Enum Object Type] = " & NTFSAuditorCommon.mGlob.Quotes(strReportCategory), , adExecuteNoRecords)
                    rs = CreateObject("ADODB.Recordset")
                    boolRecordsetStatus = NTFSAuditorCommon.mGlob.OpenRecordSet(rs, "Select * from tblHostsListForObjectEnum where 1=2", cn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockOptimistic)
                Else
                    cn.Execute("Delete from [PowerSearchtblHostsListForObjectEnum] where [TaskName] = " & NTFSAuditorCommon.mGlob.Quotes(strTaskName1) & " and [Enum Object Type] = " & NTFSAuditorCommon.mGlob.Quotes(strReportCategory), , adExecuteNoRecords)
                    boolRecordsetStatus = mGlob.OpenRecordsetEx(cn, rs, "Select * from [PowerSearchtblHostsListForObjectEnum] where 1=2")
                End If

                If boolRecordsetStatus = True Then
                    rs.AddNew()
                    ' Host Name is set to an empty string rather than left unset, and no Report
                    ' Name column is written for this row.
                    rs("Host Name") = String.Empty
                    rs("TaskName") = strTaskName1
                    rs("Enum Object Type") = strReportCategory
                    rs("HostOption") = 2
                    rs("ProfileName") = strAccountProfileName
                    rs.Update()
                    If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                        NTFSAuditorCommon.mGlob.CloseRecordset(rs, True)
                    Else
                        DatabaseHelper.CloseRecordsetEx(rs)
                    End If
                End If

                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    NTFSAuditorCommon.mGlob.CloseConnection(cn)
                Else
                    DatabaseHelper.CloseDBConnectionEx(cn)
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "AddAccountProfileToDBUserEnumeration")
        End Try
    End Sub

    ''' <summary>
    ''' Saves a single server for task strTaskName, then calls SavePermissionReportHostInputOption
    ''' with HostInputOptionFromNetwork for the report. Because the delete runs first, the category
    ''' ends up holding just this one server, replacing any list AddHostsForPermissionReports wrote
    ''' for the same task and category.
    ''' </summary>
    Private Sub AddServersForPermissionReports(ByRef strServerName As String, ByRef strReportCategory As String, ByVal strTaskName As String, ByVal inti As Integer, ByVal strProfileName As String)
        Dim blnFileOpenStatus As Boolean
        Dim cn As Object = Nothing
        Dim rs As Object = Nothing
        Dim boolRecordsetStatus As Boolean

        Dim strFullHostName As String
        Dim strReportName As String
        Dim strDomainName As String = String.Empty
        strReportName = String.Empty

        blnFileOpenStatus = False
        boolRecordsetStatus = False

        Try
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                cn = CreateObject("ADODB.Connection")
                blnFileOpenStatus = NTFSAuditorCommon.mGlob.OpenConnection(cn, StartupHelpers.GObj_DataHandler.DbName("Power Search"))
            ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                blnFileOpenStatus = DatabaseHelper.OpenDBConnectionEx(cn, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
            End If

            If blnFileOpenStatus = True Then
                ' The task name doubles as the report name, both in the row and in the
                ' input-option call below.
                strReportName = strTaskName
                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    cn.Execute("Delete from [tblHostsListForObjectEnum] where [TaskName] = " & NTFSAuditorCommon.mGlob.Quotes(strTaskName) & " and [Enum Object Type] = " & NTFSAuditorCommon.mGlob.Quotes(strReportCategory), , adExecuteNoRecords)
                    rs = CreateObject("ADODB.Recordset")
                    boolRecordsetStatus = NTFSAuditorCommon.mGlob.OpenRecordSet(rs, "Select * from tblHostsListForObjectEnum where 1=2", cn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockOptimistic)
                ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                    cn.Execute("Delete from [PowerSearchtblHostsListForObjectEnum] where [TaskName] = " & NTFSAuditorCommon.mGlob.Quotes(strTaskName) & " and [Enum Object Type] = " & NTFSAuditorCommon.mGlob.Quotes(strReportCategory), , adExecuteNoRecords)
                    boolRecordsetStatus = mGlob.OpenRecordsetEx(cn, rs, "Select * from [PowerSearchtblHostsListForObjectEnum] where 1=2")
                End If

                If boolRecordsetStatus = True Then
                    strFullHostName = strServerName
                    rs.AddNew()
                    rs("TaskName") = strTaskName
                    rs("Host Name") = strFullHostName
                    rs("Report Name") = strReportName
                    rs("Enum Object Type") = strReportCategory
                    rs("HostOption") = inti
                    rs("ProfileName") = strProfileName
                    rs.Update()
                    If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                        NTFSAuditorCommon.mGlob.CloseRecordset(rs, True)
                    Else
                        DatabaseHelper.CloseRecordsetEx(rs)
                    End If
                End If

                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    NTFSAuditorCommon.mGlob.CloseConnection(cn)
                Else
                    DatabaseHelper.CloseDBConnectionEx(cn)
                End If


                ' Runs after this method's connection is closed, and only when that connection
                ' opened; it runs even if the recordset failed to open.
                DatabaseHelper.SavePermissionReportHostInputOption(strReportName, NTFSAuditorCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork, Nothing, vbNullString, 0, True, strTaskName)
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "AddServersForPermissionsReportsInDBInteractive")
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when a real profile is selected in AccountComboBox, whether or not the profile
    ''' yields any computers. Returns False for the placeholder or an empty entry, and on an
    ''' exception. Also returns False when GB_FullVersion is False and IsValidScanProfileDomainList
    ''' rejects the profile.
    ''' </summary>
    Private Function ValidateProfileAndStoreServers(ByVal strTaskName As String) As Boolean
        Dim boolOperationStatus As Boolean
        Dim objListOfServers As New List(Of String)
        boolOperationStatus = False
        Try

            ' When GB_FullVersion is False, the profile must pass IsValidScanProfileDomainList
            ' before any hosts are stored; otherwise that check is skipped.
            If mGlob.GB_FullVersion = False Then
                ' And evaluates both comparisons; a Nothing SelectedItem makes ToString throw,
                ' which the Catch logs before the method returns False.
                If (Not AccountComboBox.SelectedItem.ToString() = "--Select a Profile--") And (Not AccountComboBox.SelectedItem.ToString() = String.Empty) Then
                    If Not DatabaseHelper.IsValidScanProfileDomainList(AccountComboBox.SelectedItem.ToString()) Then
                        DatabaseHelper.ShowAppEvalDomainRestrictionMessage()
                        boolOperationStatus = False
                        ' Exit Function leaves before the final Return, so the function yields its
                        ' default value, False.
                        Exit Function
                    End If
                    Call DatabaseHelper.GetComputerListView(AccountComboBox.SelectedItem.ToString(), objListOfServers)
                    ' With no computers, StoreHostsForProfile is not called, so earlier rows for
                    ' this task and category stay as they were.
                    If objListOfServers.Count > 0 Then
                        Call StoreHostsForProfile(strTaskName, "Reports-Enumeration-UserGroups", objListOfServers, AccountComboBox.SelectedItem.ToString())
                    End If
                    boolOperationStatus = True
                End If
            ElseIf (Not AccountComboBox.SelectedItem.ToString() = "--Select a Profile--") And (Not AccountComboBox.SelectedItem.ToString() = String.Empty) Then
                Call DatabaseHelper.GetComputerListView(AccountComboBox.SelectedItem.ToString(), objListOfServers)
                If objListOfServers.Count > 0 Then
                    Call StoreHostsForProfile(strTaskName, "Reports-Enumeration-UserGroups", objListOfServers, AccountComboBox.SelectedItem.ToString())
                End If
                boolOperationStatus = True
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "ValidateProfileAndStoreServers")
        End Try
        Return boolOperationStatus
    End Function

    ''' <summary>
    ''' Replaces the tblAccountsList rows for strTaskName in database strDBName with one row per
    ''' list view item. Each row holds the item text as Account Name, the Tag of its second subitem
    ''' as ServerName, and strReportID as ReportID. It always uses ADODB and the MDB helpers,
    ''' whatever back end is configured.
    ''' </summary>
    Public Sub SaveAccountsListForScanProfileSearch(ByRef objListView As ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String)
        ' With On Error Resume Next any failing statement is skipped and the next one runs, so a
        ' failed open or row is never reported to the caller.
        On Error Resume Next
        Dim i As Short
        Dim cn As Object = Nothing
        Dim rs As Object = Nothing
        'Delete the records if already exist.
        NTFSAuditorCommon.mGlob.Zap("tblAccountsList", strDBName, "[TaskName] = " & NTFSAuditorCommon.mGlob.Quotes(strTaskName))

        cn = CreateObject("ADODB.Connection")
        If NTFSAuditorCommon.mGlob.OpenConnection(cn, strDBName) Then
            rs = CreateObject("ADODB.Recordset")
            If NTFSAuditorCommon.mGlob.OpenRecordSet(rs, "Select * from [tblAccountsList] where 1=2", cn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockOptimistic) Then
                ' An empty list view runs no iterations, leaving the task with no rows after the
                ' delete above.
                For i = 0 To objListView.Items.Count - 1
                    rs.AddNew()
                    ' When the trimmed task name is empty, TaskName is left unset in the new row.
                    If Not DatabaseHelper.ISEmpty(Trim(strTaskName)) Then
                        rs("TaskName").Value = strTaskName
                    End If

                    Dim strServerName As String = String.Empty
                    ' SubItems(1) is the second column; the server comes from its Tag, not its
                    ' displayed text.
                    strServerName = objListView.Items(i).SubItems(1).Tag
                    If Not String.IsNullOrEmpty(strServerName) Then
                        ' A leading double backslash is stripped, so "\\FS01" is stored as "FS01";
                        ' names without it are stored unchanged, and a null or empty value is
                        ' written as it is.
                        If strServerName.StartsWith("\\") Then
                            strServerName = strServerName.Remove(0, 2)
                        End If
                    End If
                    rs("ServerName").Value = strServerName

                    rs("Account Name").Value = objListView.Items.Item(i).Text
                    rs("ReportID").Value = strReportID
                    rs.Update()
                Next
                ' The recordset is closed only if it opened, and the connection whenever it
                ' opened.
                NTFSAuditorCommon.mGlob.CloseRecordset(rs, True)
            End If
            NTFSAuditorCommon.mGlob.CloseConnection(cn)
        End If
    End Sub

    ''' <summary>
    ''' Stores a profile's computer list under task strReportID and category strReportCategory, one
    ''' row per host with HostOption 2 and ProfileName set, after deleting the existing rows for
    ''' that pair. It has no Try block, so a database error reaches the caller;
    ''' ValidateProfileAndStoreServers catches and logs such errors.
    ''' </summary>
    Private Sub StoreHostsForProfile(ByVal strReportID As String, ByRef strReportCategory As String, ByRef strHostName As List(Of String), ByVal profileName As String)
        Dim blnFileOpenStatus As Boolean
        Dim cn As Object = Nothing
        Dim rs As Object = Nothing

        blnFileOpenStatus = False
        Dim boolRecordsetStatus As Boolean = False

        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            cn = CreateObject("ADODB.Connection")
            blnFileOpenStatus = NTFSAuditorCommon.mGlob.OpenConnection(cn, StartupHelpers.GObj_DataHandler.DbName("Power Search"))
        ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
            blnFileOpenStatus = DatabaseHelper.OpenDBConnectionEx(cn, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
        End If

        Dim strFullHostName As String
        Dim strReportName As String
        Dim strDomainName As String

        ' If neither back end opened, nothing is deleted or written.
        If blnFileOpenStatus = True Then
            strReportName = strReportID
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                cn.Execute("Delete from [tblHostsListForObjectEnum] where [TaskName] = " & NTFSAuditorCommon.mGlob.Quotes(strReportName) & " and [Enum Object Type] = " & NTFSAuditorCommon.mGlob.Quotes(strReportCategory), , adExecuteNoRecords)
                rs = CreateObject("ADODB.Recordset")
                boolRecordsetStatus = NTFSAuditorCommon.mGlob.OpenRecordSet(rs, "Select * from tblHostsListForObjectEnum where 1=2", cn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockOptimistic)
            ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                cn.Execute("Delete from [PowerSearchtblHostsListForObjectEnum] where [TaskName] = " & NTFSAuditorCommon.mGlob.Quotes(strReportName) & " and [Enum Object Type] = " & NTFSAuditorCommon.mGlob.Quotes(strReportCategory), , adExecuteNoRecords)
                boolRecordsetStatus = mGlob.OpenRecordsetEx(cn, rs, "Select * from [PowerSearchtblHostsListForObjectEnum] where 1=2")
            End If

            If boolRecordsetStatus = True Then

                For Each strServer As String In strHostName

                    strDomainName = Nothing
                    strFullHostName = strServer

                    strDomainName = Mid(strFullHostName, InStr(strFullHostName, "\") + 1)
                    rs.AddNew()
                    rs("Host Name") = strFullHostName
                    rs("TaskName") = strReportName
                    rs("Enum Object Type") = strReportCategory
                    ' HostOption is fixed at 2, the same value AddAccountProfileToDb writes for
                    ' its profile row.
                    rs("HostOption") = 2
                    rs("ProfileName") = profileName

                    rs.Update()
                Next

                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    NTFSAuditorCommon.mGlob.CloseRecordset(rs, True)
                Else
                    DatabaseHelper.CloseRecordsetEx(rs)
                End If
            End If

            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                NTFSAuditorCommon.mGlob.CloseConnection(cn)
            Else
                DatabaseHelper.CloseDBConnectionEx(cn)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Scans the root nodes in order and returns True as soon as one is checked or the nested check
    ''' reports one; an empty tree returns False.
    ''' </summary>
    Private Function HasCheckedNode(ByRef treeViewCntrol As TreeView) As Boolean
        Dim boolFlag As Boolean = False
        Dim boolFlag1 As Boolean
        Dim objTreeNode As TreeNode
        For Each objTreeNode In treeViewCntrol.Nodes
            If objTreeNode.Checked = True Then
                boolFlag = True
                Exit For
            Else
                ' An unchecked root node is passed with the flag to the two-argument
                ' HasCheckedNode, and the loop ends once the flag comes back True.
                Call HasCheckedNode(objTreeNode, boolFlag)
                If boolFlag = True Then
                    Exit For
                End If
            End If
        Next
        boolFlag1 = boolFlag
        Return boolFlag1
    End Function

End Class
End Namespace
