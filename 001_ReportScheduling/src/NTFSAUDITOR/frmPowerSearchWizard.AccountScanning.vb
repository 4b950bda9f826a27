' Fills the wizard's account and shared-folder lists from stored enumeration data and from the
' share tree. When the status updater raises a start event, the named job runs: "AddAllDCAccounts"
' reads each selected domain controller's stored accounts and then each selected workstation's,
' through ADODB recordsets on either the MDB or the SQL backend. Every account row goes into
' lvwSelectedAccounts through AddAccountItem, unless its name is already listed, and the loops
' stop early once _cancelRequested is set. The tree walkers visit share nodes whose tag starts
' with a fixed prefix: they record them in _sharedFolders and pass checked ones to
' AddCollectedFolderToList. Errors are logged through mGlob.WriteToLog with the form and routine
' name.
Imports ReportScheduling

Namespace NTFSAUDITOR
Partial Public Class frmPowerSearchWizard
    Inherits System.Windows.Forms.Form

#Region " Private variables "
#End Region ' Private variables

#Region " Events "
    ''' <summary>
    ''' Dispatches on the job name the status updater announces; any other name does nothing. Cancel
    ''' is turned off and the marquee is shown before the work runs, and any exception is logged
    ''' without being rethrown.
    ''' </summary>
    Private Sub HandleProcessStart(ByVal sender As Object, ByVal e As Pelvera.Office.Application.UI.ProcessStartEventArgs) Handles objStatusUpdater.ProcessStart
        objStatusUpdater.CanCancel = False
        objStatusUpdater.MarqueeStyle = True
        Try
            Select Case e.ProcessName
                Case "AddItems"
                    AddAllItems()
                Case "AddAllDCAccounts"
                    For Each DCName As String In SelectedDC.Keys
                        ' IIf evaluates both arguments, so both name lookups run on every pass.
                        ' The MDB backend receives the value from DbName("Enumerator"), and any
                        ' other backend receives SingleSQLDbName("Enumerator").
                        AddDCAllAccountsListToListView(DCName, CStr(IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator"))))
                    Next
                    ' Workstations are read after every domain controller. Duplicate names are
                    ' skipped on insert, so an account name that a controller already supplied
                    ' keeps that controller's row.
                    For Each WksName As String In SelectedWk.Keys
                        AddAllWksAccountsListToListView(WksName, CStr(IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator"))))
                    Next
            End Select
        Catch ex As Exception
            ' In a VB.NET Catch block, Err holds the number and description of the caught
            ' exception, and the logger uses those values.
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "objStatusUpdater_ProcessStart")
        End Try
    End Sub

    Private Sub LoadDomainAccountsClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try

        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "cmdLoadDomainAccounts_Click")
        End Try
    End Sub

    Private Sub LoadLocalAccountsClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLoadLocalAccounts.Click
        Try

        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "cmdLoadLocalAccounts_Click")
        End Try
    End Sub

#End Region

#Region " Methods "

    Public Sub AddAllItems()
        Try

        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "AddAllItems")
        End Try

    End Sub

    ''' <summary>
    ''' Walks the top-level nodes of the share tree. When blnCollect is set, nodes whose tag begins
    ''' with the marker prefix are recorded in _sharedFolders. When blnIsCanelled is False, checked
    ''' nodes of that kind are sent to lvwFolders. Each subtree is then handled by
    ''' SearchSharesSubNodes with the same two flags.
    ''' </summary>
    Public Sub CollectSelectedShares1(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        Dim strTag As String = String.Empty
        Dim strCollectTag As String = String.Empty
        Dim blnIncludeSubFolders As Boolean = False
        Dim intSubFolderLevel As Integer = 0
        Dim folderInfo As NTFSAuditorCommon.SharedFolderInfo

        Try
            For Each treenode As TreeNode In trvShareFolder.Nodes
                If Not treenode Is Nothing Then
                    strCollectTag = CStr(treenode.Tag)

                    ' Only tags that start with the marker prefix count. A node with no tag gives
                    ' an empty string and is skipped.
                    If (blnCollect = True) AndAlso Not String.IsNullOrEmpty(strCollectTag) AndAlso strCollectTag.StartsWith("*$^&@") = True Then
                        folderInfo = New NTFSAuditorCommon.SharedFolderInfo()
                        folderInfo.SharedFolderName = treenode.Text
                        blnIncludeSubFolders = folderInfo.IncludeSubFolders
                        intSubFolderLevel = folderInfo.SubFolderLevel
                        ' The key is the lowercased node text, so folder names that differ only in
                        ' case are stored once, and the first one seen wins.
                        If Not _sharedFolders.Contains(LCase$(treenode.Text)) Then
                            _sharedFolders.Add(folderInfo, LCase(treenode.Text))
                        End If
                        folderInfo = Nothing
                    End If
                End If

                If treenode.Checked = True Then
                    strTag = CStr(treenode.Tag)
                    If blnIsCanelled = False AndAlso Not String.IsNullOrEmpty(strTag) AndAlso strTag.StartsWith("*$^&@") = True Then
                        ' The text of the node's grandparent is passed as the server name for the
                        ' collected folder.
                        AddCollectedFolderToList(lvwFolders, treenode.Text, treenode.Parent.Parent.Text)
                    End If
                End If
                SearchSharesSubNodes(treenode, blnIsCanelled, blnCollect)

            Next
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "CollectSelectedShares")
        End Try
    End Sub

    ''' <summary>
    ''' Handles one node and then each of its direct children with the same collect and add rules.
    ''' After each child is handled, SearchSharesSubNodes continues into that child's subtree.
    ''' </summary>
    Public Sub SearchSharesSubNodes1(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim subnode As TreeNode
        Dim strTag As String = String.Empty
        Dim strCollectTag As String = String.Empty
        Dim blnIncludeSubFolders As Boolean = False
        Dim intSubFolderLevel As Integer = 0
        Dim folderInfo As NTFSAuditorCommon.SharedFolderInfo

        Try
            If Not PresentNode Is Nothing Then
                strCollectTag = CStr(PresentNode.Tag)
                If (blnCollect = True) AndAlso Not String.IsNullOrEmpty(strCollectTag) AndAlso strCollectTag.StartsWith("*$^&@") = True Then
                    folderInfo = New NTFSAuditorCommon.SharedFolderInfo()
                    folderInfo.SharedFolderName = PresentNode.Text
                    blnIncludeSubFolders = folderInfo.IncludeSubFolders
                    intSubFolderLevel = folderInfo.SubFolderLevel
                    If Not _sharedFolders.Contains(LCase$(PresentNode.Text)) Then
                        _sharedFolders.Add(folderInfo, LCase(PresentNode.Text))
                    End If
                    folderInfo = Nothing
                End If
            End If

            ' strTag is filled only for a checked node, so an unchecked node leaves it empty and
            ' fails the test below.
            If PresentNode.Checked = True Then
                strTag = CStr(PresentNode.Tag)
            End If

            If blnIsCancelled = False AndAlso Not String.IsNullOrEmpty(strTag) AndAlso strTag.StartsWith("*$^&@") Then
                Dim sourceFolder = PresentNode
                AddCollectedFolderToList(lvwFolders, sourceFolder.Text, PresentNode.Parent.Parent.Text)
            End If

            If PresentNode.Nodes.Count > 0 Then
                For Each subnode In PresentNode.Nodes
                    If Not subnode Is Nothing Then
                        ' Both tags are reset for each child, so an earlier child's tag never
                        ' carries over to the next one.
                        strCollectTag = String.Empty
                        strCollectTag = CStr(subnode.Tag)
                        If (blnCollect = True) AndAlso Not String.IsNullOrEmpty(strCollectTag) AndAlso strCollectTag.StartsWith("*$^&@") = True Then
                            folderInfo = New NTFSAuditorCommon.SharedFolderInfo
                            folderInfo.SharedFolderName = subnode.Text
                            blnIncludeSubFolders = folderInfo.IncludeSubFolders
                            intSubFolderLevel = folderInfo.SubFolderLevel
                            If Not _sharedFolders.Contains(LCase$(subnode.Text)) Then
                                _sharedFolders.Add(folderInfo, LCase(subnode.Text))
                            End If
                            folderInfo = Nothing
                        End If

                        strTag = String.Empty
                        If subnode.Checked = True Then
                            strTag = CStr(subnode.Tag)
                            If blnIsCancelled = False AndAlso Not String.IsNullOrEmpty(strTag) AndAlso strTag.StartsWith("*$^&@") = True Then
                                AddCollectedFolderToList(lvwFolders, subnode.Text, subnode.Parent.Parent.Text)
                            End If
                        End If

                    End If
                    SearchSharesSubNodes(subnode, blnIsCancelled, blnCollect)

                Next

            End If
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "SearchSharesSubNodes")
        End Try
    End Sub

    ''' <summary>
    ''' Adds one shared folder to the given list, keyed by its lowercased name. If an item with that
    ''' key already exists, nothing is changed.
    ''' </summary>
    Private Sub AddSharedFolderToListView(ByRef lvw As ListView, ByRef tmember As String, ByVal ServerName As String)
        Dim itmX As ListViewItem
        Dim blnIncludeSubFolders As Boolean
        Dim sLevel As Short
        Dim objSelectedFolder As NTFSAuditorCommon.SharedFolderInfo

        Try
            If Not lvw Is Nothing Then

                Err.Clear()
                ' The ListView string indexer returns Nothing when the key is missing, and that
                ' result is how a new folder is detected.
                itmX = lvw.Items(LCase(tmember))

                If itmX Is Nothing Then
                    itmX = lvw.Items.Add(LCase(tmember), tmember, ServerName)

                    Err.Clear()

                    ' A fresh SharedFolderInfo named after the folder supplies the
                    ' include-subfolders flag and the depth. The object is dropped as soon as
                    ' those two values are read.
                    objSelectedFolder = New NTFSAuditorCommon.SharedFolderInfo()
                    objSelectedFolder.SharedFolderName = tmember
                    blnIncludeSubFolders = objSelectedFolder.IncludeSubFolders
                    sLevel = objSelectedFolder.SubFolderLevel
                    objSelectedFolder = Nothing

                    ' A new ListViewItem holds only its own text as SubItems(0), so Count is 1
                    ' here. The flag is therefore inserted at index 1, and after that Count is 2,
                    ' so the depth is inserted at index 2.
                    If itmX.SubItems.Count > 1 Then
                        itmX.SubItems(0).Text = CStr(blnIncludeSubFolders)
                    Else
                        itmX.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, CStr(blnIncludeSubFolders)))
                    End If

                    ' A depth of 0 is shown as "All". Any other depth is shown as its number, so a
                    ' depth of 3 appears as "3".
                    If sLevel = 0 Then
                        If itmX.SubItems.Count > 2 Then
                            itmX.SubItems(1).Text = "All"
                        Else
                            itmX.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                        End If
                    Else
                        If itmX.SubItems.Count > 2 Then
                            itmX.SubItems(1).Text = CStr(sLevel)
                        Else
                            itmX.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, CStr(sLevel)))
                        End If
                    End If
                    itmX.Checked = True

                End If
            End If

        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "AddCollectedSharedFolderToListview")
        End Try
    End Sub

    ''' <summary>
    ''' Adds the local accounts that the earlier scan stored for one workstation. A failure is
    ''' logged, and execution goes on at the next statement.
    ''' </summary>
    Public Sub AddAllWksAccountsListToListView(ByRef ServerName As String, ByRef strDBName As String)
        On Error GoTo ErrHandler
        Dim obj_Connection
        Dim obj_RecordSet
        Dim strSQL As String = String.Empty

        obj_Connection = Nothing
        obj_RecordSet = Nothing

        ' The table depends on the backend: tblAllAccounts in the MDB file, or the
        ' database-qualified EnumerationtblAllAccounts on SQL. Stored server names carry a leading
        ' "\\", so a workstation called WKS01 is matched as "\\WKS01". If the backend is neither
        ' option, strSQL stays empty, neither branch below runs, and the method returns without
        ' adding anything.
        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            strSQL = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName]= " & NTFSAuditorCommon.mGlob.Quotes("\\" & ServerName)
        ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
            strSQL = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblAllAccounts] where [ServerName]= " & NTFSAuditorCommon.mGlob.Quotes("\\" & ServerName)
        End If
        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            ' The MDB path uses late-bound ADODB COM objects. strDBName is handed to
            ' OpenConnection as the database to open.
            obj_Connection = CreateObject("ADODB.Connection")
            obj_RecordSet = CreateObject("ADODB.Recordset")

            If Not NTFSAuditorCommon.mGlob.OpenConnection(obj_Connection, strDBName) Then Exit Sub
            ' The recordset is opened forward-only, which fits the single pass below. If it fails
            ' to open, the connection is closed before returning.
            If Not NTFSAuditorCommon.mGlob.OpenRecordSet(obj_RecordSet, strSQL, obj_Connection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockBatchOptimistic) Then
                NTFSAuditorCommon.mGlob.CloseConnection(obj_Connection)
                Exit Sub
            End If
            ' When _cancelRequested is set, the loop stops at the next row. Rows added before that
            ' stay in the list.
            While Not obj_RecordSet.EOF
                If _cancelRequested = True Then
                    Exit While
                End If
                ' Duplicates are judged by account name alone, so the same account reported by a
                ' second server is not added again. AddAccountItem appends to the end of the list,
                ' which is why the item at Count - 1 is the one just added and gets selected.
                If Not DatabaseHelper.ListItemPresent(lvwSelectedAccounts, obj_RecordSet("Account Name").value.ToString()) Then
                    AddAccountItem(lvwSelectedAccounts, obj_RecordSet("Account Name").value.ToString(), obj_RecordSet("Account Type").value.ToString(), obj_RecordSet("ServerName").value.ToString())
                    'Update the Account Name which has been added to the accName list   
                    lvwSelectedAccounts.Items(lvwSelectedAccounts.Items.Count - 1).Selected = True
                End If
                ' Without MoveNext the loop would keep testing the same row and never reach EOF.
                obj_RecordSet.MoveNext()
            End While
            NTFSAuditorCommon.mGlob.CloseConnection(obj_Connection)
        ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
            ' On the SQL path, DatabaseHelper and mGlob helpers open the connection and the
            ' recordset instead of CreateObject. The helpers receive variables that are still
            ' Nothing at this point.
            If Not DatabaseHelper.OpenDBConnectionEx(obj_Connection, strDBName) Then Exit Sub
            If Not NTFSAuditorCommon.mGlob.OpenRecordsetEx(obj_Connection, obj_RecordSet, strSQL) Then
                DatabaseHelper.CloseDBConnectionEx(obj_Connection)
                Exit Sub
            End If

            ' This loop applies the same cancel check, duplicate check and selection rules as the
            ' MDB loop above.
            While Not obj_RecordSet.EOF
                If _cancelRequested = True Then
                    Exit While
                End If
                If Not DatabaseHelper.ListItemPresent(lvwSelectedAccounts, obj_RecordSet("Account Name").value.ToString()) Then
                    AddAccountItem(lvwSelectedAccounts, obj_RecordSet("Account Name").value.ToString(), obj_RecordSet("Account Type").value.ToString(), obj_RecordSet("ServerName").value.ToString())
                    'Update the Account Name which has been added to the accName list   
                    lvwSelectedAccounts.Items(lvwSelectedAccounts.Items.Count - 1).Selected = True
                End If
                obj_RecordSet.MoveNext()
            End While
            DatabaseHelper.CloseDBConnectionEx(obj_Connection)
        End If
        ' Exit Sub keeps the normal path from falling through into the error handler.
        Exit Sub
ErrHandler:
        NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "AddAllWksAccountsListToListView")
        Resume Next
    End Sub

    ''' <summary>
    ''' Works like AddAllWksAccountsListToListView, but reads the domain controller tables
    ''' tblDCAllAccounts or EnumerationtblDCAllAccounts. Any runtime error is logged, and execution
    ''' then resumes at the statement after the one that failed.
    ''' </summary>
    Public Sub AddDCAllAccountsListToListView(ByRef strServerName As String, ByRef strDBName As String)
        On Error GoTo ErrHandler
        Dim obj_Connection
        Dim obj_RecordSet
        Dim strSQL As String = String.Empty

        obj_Connection = Nothing
        obj_RecordSet = Nothing

        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            ' As in the workstation query, strServerName is prefixed with "\\" and quoted before
            ' it is compared with the stored ServerName column.
            strSQL = "Select [Account Name],[Account Type],[ServerName] from [tblDCAllAccounts] where [ServerName] = " & NTFSAuditorCommon.mGlob.Quotes("\\" & strServerName)
        ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
            strSQL = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblDCAllAccounts] where [ServerName] = " & NTFSAuditorCommon.mGlob.Quotes("\\" & strServerName)
        End If
        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            obj_Connection = CreateObject("ADODB.Connection")
            obj_RecordSet = CreateObject("ADODB.Recordset")

            ' If the MDB connection fails to open, the method returns and the list is left
            ' unchanged.
            If Not NTFSAuditorCommon.mGlob.OpenConnection(obj_Connection, strDBName) Then Exit Sub
            If Not NTFSAuditorCommon.mGlob.OpenRecordSet(obj_RecordSet, strSQL, obj_Connection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockBatchOptimistic) Then
                NTFSAuditorCommon.mGlob.CloseConnection(obj_Connection)
                Exit Sub
            End If

            ' Rows are added until EOF or until _cancelRequested is set. Each new name is selected
            ' once it has been added.
            While Not obj_RecordSet.EOF
                If _cancelRequested = True Then
                    Exit While
                End If
                If Not DatabaseHelper.ListItemPresent(lvwSelectedAccounts, obj_RecordSet("Account Name").value.ToString()) Then
                    AddAccountItem(lvwSelectedAccounts, obj_RecordSet("Account Name").value.ToString(), obj_RecordSet("Account Type").value.ToString(), obj_RecordSet("ServerName").value.ToString())
                    'Update the Account Name which has been added to the accName list   
                    lvwSelectedAccounts.Items(lvwSelectedAccounts.Items.Count - 1).Selected = True
                End If
                obj_RecordSet.MoveNext()
            End While
            NTFSAuditorCommon.mGlob.CloseConnection(obj_Connection)
        ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
            ' The SQL path opens and closes through the DatabaseHelper connection helpers, while
            ' the MDB path uses the mGlob ones.
            If Not DatabaseHelper.OpenDBConnectionEx(obj_Connection, strDBName) Then Exit Sub
            If Not NTFSAuditorCommon.mGlob.OpenRecordsetEx(obj_Connection, obj_RecordSet, strSQL) Then
                DatabaseHelper.CloseDBConnectionEx(obj_Connection)
                Exit Sub
            End If

            While Not obj_RecordSet.EOF
                If _cancelRequested = True Then
                    Exit While
                End If
                If Not DatabaseHelper.ListItemPresent(lvwSelectedAccounts, obj_RecordSet("Account Name").value.ToString()) Then
                    AddAccountItem(lvwSelectedAccounts, obj_RecordSet("Account Name").value.ToString(), obj_RecordSet("Account Type").value.ToString(), obj_RecordSet("ServerName").value.ToString())
                    'Update the Account Name which has been added to the accName list   
                    lvwSelectedAccounts.Items(lvwSelectedAccounts.Items.Count - 1).Selected = True
                End If
                obj_RecordSet.MoveNext()
            End While
            DatabaseHelper.CloseDBConnectionEx(obj_Connection)
        End If
        Exit Sub
ErrHandler:
        NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "AddDCAllAccountsListToListView")
        ' Resume Next continues at the statement after the one that failed, so a row that fails to
        ' read can still reach MoveNext and the loop carries on.
        Resume Next
    End Sub

    ''' <summary>
    ''' Both the key and the text of the new item are the account name, and the image key is empty.
    ''' A new item has only SubItems(0), so the Else branch inserts the account type as column 1 and
    ''' keeps the server name in that subitem's Tag.
    ''' </summary>
    Private Sub AddAccountItem(ByRef pListView As ListView, ByVal pText As String, ByVal pAccountType As String, ByVal pServerName As String)
        Dim objItem As ListViewItem
        Dim objSubItem As ListViewItem.ListViewSubItem

        objItem = pListView.Items.Add(pText, pText, "")
        If objItem.SubItems.Count > 1 Then
            objItem.SubItems(0).Text = pAccountType
            objItem.SubItems(0).Tag = pServerName
        Else
            objSubItem = New ListViewItem.ListViewSubItem()
            objSubItem.Text = pAccountType
            objSubItem.Tag = pServerName
            objItem.SubItems.Insert(1, objSubItem)
        End If
    End Sub

    ''' <summary>
    ''' Copy Enumerated AD Objects from one listview to another.
    ''' </summary>
    Private Sub MergeAccountItems(ByRef lvwEnumeratedAccountsTo As ListView, ByRef lvwEnumeratedAccountsFrom As ListView)
        Dim objListItemNew As New ListViewItem
        Dim objSubListItem As ListViewItem.ListViewSubItem
        Dim strServerName As String = String.Empty
        Dim strTag As String = String.Empty

        Try
            ' Items flow from lvwEnumeratedAccountsTo into lvwEnumeratedAccountsFrom. Each name
            ' found in the first list but absent from the second is added to the second.
            For Each lviUsers As ListViewItem In lvwEnumeratedAccountsTo.Items
                If Not DatabaseHelper.ListItemPresent(lvwEnumeratedAccountsFrom, lviUsers.Text) Then
                    objListItemNew = lvwEnumeratedAccountsFrom.Items.Add(lviUsers.Text, lviUsers.Text, "")
                    ' A newly added item has only one subitem, so the Else branch runs. If the
                    ' source list was filled by AddAccountItem, SubItems(1) carries the account
                    ' type as its text and the server name in its Tag, and both are copied into
                    ' the new item's column 1.
                    If objListItemNew.SubItems.Count > 2 Then
                        strServerName = lviUsers.SubItems(1).Text
                        strTag = CStr(lviUsers.SubItems(1).Tag)
                        objListItemNew.SubItems(0).Text = strServerName
                        objListItemNew.SubItems(0).Tag = strTag
                    Else
                        objSubListItem = New ListViewItem.ListViewSubItem
                        ' A source item with fewer than two subitems throws here. The Catch logs
                        ' it and the remaining items are not copied.
                        strServerName = lviUsers.SubItems(1).Text
                        objSubListItem.Text = strServerName
                        objSubListItem.Tag = lviUsers.SubItems(1).Tag
                        objListItemNew.SubItems.Insert(1, objSubListItem)
                    End If

                End If
            Next
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "AllSelectedEnumAccounts")
        End Try
    End Sub

#End Region
End Class
End Namespace
