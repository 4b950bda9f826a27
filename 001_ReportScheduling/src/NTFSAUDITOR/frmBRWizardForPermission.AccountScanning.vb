' Lets the permission wizard choose servers and accounts. It walks check-marked tree views to find
' the chosen servers and collects green computer nodes into a dictionary that maps each server
' name to its group. It also opens the domain account dialog and fills lvwSelectedAccounts from
' the enumerator database tables. Status updater events drive the long loads: ProcessStart picks a
' loader by process name and runs it for each selected server, and ProcessCancel sets
' _cancelRequested, which the loaders check once per row. Both loaders call
' DatabaseHelper.ListItemPresent before each add and share AddAccountRow to build the list rows.
#Region "NameSpace"
Imports NTFSAuditorCommon
Imports ReportScheduling
Imports Pelvera.Office.Application.UI
#End Region
Namespace NTFSAUDITOR
Partial Public Class frmBRWizardForPermission
    Inherits System.Windows.Forms.Form

#Region "Variables"

#End Region

#Region "Function to Enumerate and  validate Host Selection"

    'function to Enumerate and validate workgroup Selection
    Public Function EnumerateAndValidateHostSelection(ByRef objTreeview As TreeView, ByRef blnHasRootNode As Boolean) As Boolean
        ' Walks the top-level nodes, or with blnHasRootNode the siblings starting at the first
        ' child of the second top-level node. Selection is read from Checked, or from the
        ' "checked" image key when CheckBoxes is off. The result stays at its default False when
        ' the tree is Nothing, has no nodes, has no starting node, or raises an error. With
        ' blnHasRootNode set and only one top-level node, Item(1) fails and the function returns
        ' False after logging.
        On Error GoTo ErrHandler
        Const cThisProc As String = "EnumerateAndValidateHostSelection"
        Dim blnStopScanProgress As Boolean

        ''check whether the null value treeview instance is passed
        If objTreeview IsNot Nothing Then
            ''check if the number of node in the treeview is greater than zero
            If objTreeview.Nodes.Count > 0 Then
                Dim objRoot As TreeNode
                ''check if the treeview object has a root node
                If blnHasRootNode Then
                    objRoot = objTreeview.Nodes.Item(1).FirstNode
                Else
                    objRoot = objTreeview.Nodes.Item(0)
                End If
                ''check whether the root node is nothing
                If objRoot IsNot Nothing Then
                    ''loop through the child node
                    Do While (objRoot IsNot Nothing)
                        ''get the first child node infomation of the current node
                        Dim objCurChildNode As TreeNode = objRoot.FirstNode

                        Dim sCurrentParentServer As String

                        Dim isChecked As Boolean = False

                        Dim sCurrentSelectedServer As String = String.Empty

                        ' Children are scanned unless the first child carries the "torch" image
                        ' key; an empty node also skips the scan because the inner loop needs a
                        ' child to start.
                        If objCurChildNode Is Nothing OrElse Not objCurChildNode.ImageKey = "torch" Then
                            Do While (objCurChildNode IsNot Nothing)
                                ' Reset for each child so a checked sibling does not carry its
                                ' state over to the next one.
                                isChecked = False
                                If (objTreeview.CheckBoxes) Then
                                    isChecked = objCurChildNode.Checked
                                Else
                                    ' Without check boxes, the image key is the only record of
                                    ' selection, so "checked" counts as selected and any other key
                                    ' does not.
                                    isChecked = IIf(objCurChildNode.ImageKey = "checked", True, False)
                                End If
                                If isChecked = True Then
                                    If Not objCurChildNode.Parent Is Nothing Then
                                        sCurrentParentServer = objCurChildNode.Parent.Text
                                        sCurrentSelectedServer = objCurChildNode.Text
                                    End If
                                End If
                                'move to the next child node
                                objCurChildNode = objCurChildNode.NextNode
                            Loop
                        End If

                        ' Reset before testing the parent node itself, because the last child's
                        ' state would otherwise remain in isChecked.
                        isChecked = False

                        If (objTreeview.CheckBoxes) Then
                            isChecked = objRoot.Checked
                        Else
                            isChecked = IIf(objRoot.ImageKey = "checked", True, False)
                        End If

                        If isChecked = True Then
                            sCurrentParentServer = objRoot.Text
                        End If

                        ''move to the next child node
                        objRoot = objRoot.NextNode
                    Loop

                    ''enumeration is completed
                    If Not (blnStopScanProgress) Then
                        EnumerateAndValidateHostSelection = True

                    Else
                        EnumerateAndValidateHostSelection = False
                    End If
                End If
            End If
        End If
        ' Keeps the normal path from falling through into ErrHandler.
        Exit Function
ErrHandler:
        ' After logging, the function ends with whatever value was already assigned, which is
        ' False unless the success branch had run.
        WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizardForPermission", cThisProc)

    End Function
    ''' <summary>
    ''' Visits every top-level node and recurses through all descendants, passing each checked node
    ''' to AddSelecetedPermisisonstoDictionary. Any exception stops the walk, and the dictionary
    ''' keeps the entries added so far.
    ''' </summary>
    Public Sub CollectSelectedEvalServers(ByRef tvwItems As TreeView, ByRef SelectedComputers As Dictionary(Of String, String))
        Const cThisProc As String = "CollectSelectedEvalServers"
        Try
            Dim tndBkp As TreeNode
            For Each tndBkp In tvwItems.Nodes
                If tndBkp.Checked Then
                    AddSelecetedPermisisonstoDictionary(tndBkp, SelectedComputers)
                End If
                ' SearchSubNodes tests the node's Checked state again, so a checked top-level node
                ' is offered twice; the ContainsKey guard makes the second offer do nothing.
                SearchSubNodes(tndBkp, SelectedComputers)
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizardForPermission", cThisProc)
        End Try
    End Sub

    ''' <summary>
    ''' Only nodes whose SelectedImageKey is "greencomputer", compared without regard to case, are
    ''' added. Other checked nodes are ignored.
    ''' </summary>
    Public Sub AddSelecetedPermisisonstoDictionary(ByVal CurrentNode As TreeNode, ByRef SelectedComputers As Dictionary(Of String, String))
        Const cThisProc As String = "AddSelecetedPermisisonstoList"
        Dim ServerName As String = String.Empty
        Dim SelectedImage As String = String.Empty
        Dim ServerGroup As String = String.Empty
        Try
            SelectedImage = CurrentNode.SelectedImageKey
            ' Add the computer nodes to the dictionary under the following conditions:
            ' 1. The computer has green color image
            If String.Equals("greencomputer", SelectedImage, StringComparison.InvariantCultureIgnoreCase) Then
                ServerName = CurrentNode.Text
                If CurrentNode.Parent IsNot Nothing Then
                    ' A top-level node has no parent, so its group value stays an empty string.
                    ServerGroup = CurrentNode.Parent.Text
                End If
                ' Keys are node text, so two green nodes with the same text under different groups
                ' keep only the first group seen. For example, SRV1 under GroupA and then SRV1
                ' under GroupB gives one entry, SRV1 → GroupA.
                If Not SelectedComputers.ContainsKey(ServerName) Then
                    SelectedComputers.Add(ServerName, ServerGroup)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizardForPermission", cThisProc)
        End Try
    End Sub
    ''' <summary>
    ''' Depth-first recursion over the node's subtree. Each checked child is added in the loop and
    ''' again at the start of its own call, and the dictionary's duplicate guard absorbs the repeat.
    ''' </summary>
    Public Sub SearchSubNodes(ByRef PresentNode As TreeNode, ByRef SelectedComputers As Dictionary(Of String, String))
        Const cThisProc As String = "SearchSubNodes"
        Try
            If PresentNode.Checked Then
                AddSelecetedPermisisonstoDictionary(PresentNode, SelectedComputers)
            End If
            If (PresentNode.Nodes.Count > 0) Then
                Dim tndBkp As TreeNode
                For Each tndBkp In PresentNode.Nodes
                    If tndBkp.Checked Then
                        AddSelecetedPermisisonstoDictionary(tndBkp, SelectedComputers)
                    End If
                    SearchSubNodes(tndBkp, SelectedComputers)
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizardForPermission", cThisProc)
        End Try
    End Sub
#End Region

#Region "Obects SelectAccount Button Clicl Event"

    ''' <summary>
    ''' Checks only tvwSharedFolderListServers' top-level nodes, from the first node onward, and
    ''' acts on the first node whose text matches exactly. The default is to expand that node; with
    ''' blnSelectNode it is checked and its click handler is run instead.
    ''' </summary>
    Private Sub ExpandOrSelectSharedFolderNode(ByRef strNodeName As String, Optional ByRef blnSelectNode As Boolean = False)
        Dim blnContinue As Boolean
        Dim objNode As TreeNode = tvwSharedFolderListServers.Nodes(0)
        blnContinue = True
        Do While blnContinue And Not (objNode Is Nothing)
            If objNode.Text = strNodeName Then
                If Not blnSelectNode Then
                    objNode.Expand()
                Else
                    ' Clearing Checked first makes the following True a real change even if the
                    ' node was already checked.
                    objNode.Checked = False
                    objNode.Checked = True
                    ' Calls the click handler directly with a synthetic mouse event, so the same
                    ' selection logic runs as for a real click at position 0,0.
                    OnSharedFolderNodeClick(tvwSharedFolderListServers, New TreeNodeMouseClickEventArgs(objNode, MouseButtons.None, 0, 0, 0))
                End If
                blnContinue = False
            End If
            objNode = objNode.NextNode
        Loop
    End Sub

    ''' <summary>
    ''' Shows the account load dialog modally and, on OK only, reads its user tree before the dialog
    ''' is disposed. The button state is refreshed whatever the dialog result.
    ''' </summary>
    Private Sub OnLoadDomainAccountsClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowse.Click
        Dim frmUserDomainLoad As New NTFSAuditorDomainScanner.frmAccLoadDlg

        Dim result As DialogResult

        Try
            result = frmUserDomainLoad.ShowDialog()
            If result = System.Windows.Forms.DialogResult.OK Then
                ' Must run before Dispose, because it reads tvwUserListServers from the dialog.
                CollectSelectedUsers(frmUserDomainLoad.tvwUserListServers, False, False)
            End If
            frmUserDomainLoad.Dispose()
            frmUserDomainLoad = Nothing
            UpdateSelectedAccountButtons()

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizardForPermission", "cmdLoadDomainAccounts_Click")
        End Try
    End Sub

    Private Sub OnSelectServersClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Servers are read from tvwUserListServers only while optSelectServer is checked; the
            ' buttons are refreshed in either case.
            If optSelectServer.Checked Then
                GetSelectedServers(tvwUserListServers)
            End If
            UpdateSelectedAccountButtons()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizardForPermission", "cmdLoadDomainAccounts_Click")
        End Try
    End Sub


    Private Sub OnProcessCancelled(ByVal sender As Object, ByVal e As Pelvera.Office.Application.UI.ProcessCancelEventArgs) Handles objStatusUpdater.ProcessCancel
        ' Read once per row by both account loaders, which leave their row loop at the next check.
        _cancelRequested = True
    End Sub
    Public Sub AddAllItems()
        Const cThisProc As String = "AddAllItems"
        Try
        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizardForPermission", cThisProc)
        End Try
    End Sub
    Private Sub OnProcessStart(ByVal sender As Object, ByVal e As Pelvera.Office.Application.UI.ProcessStartEventArgs) Handles objStatusUpdater.ProcessStart

        ' Marquee style is used because the loads report no row count to measure progress against.
        objStatusUpdater.CanCancel = False
        objStatusUpdater.MarqueeStyle = True
        Try
            Dim strProcess As String = e.ProcessName
            ' Dispatches on the process name; any other name does nothing.
            If strProcess = "AddItems" Then
                AddAllItems()
            ElseIf strProcess = "AddAllDCAccounts" Then
                ' Domain controller keys load first, then workstation keys. Both use the
                ' "Enumerator" database name, taken from DbName for the MDB back end and from
                ' SingleSQLDbName otherwise.
                For Each Key As String In SelectedDC.Keys
                    AddDCAllAccountsListToListView(Key, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")))
                Next
                For Each Key As String In SelectedWk.Keys
                    AddAllWksAccountsListToListView(Key, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")))
                Next

            End If
        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizardForPermission", "objStatusUpdater_ProcessStart")
        End Try
    End Sub

#End Region

#Region "Function to Get All Enumerated User Accounts and its related Info"

    ''' <summary>
    ''' Copies each item of lvAllAccounts whose text is not yet in lvAccounts, along with its column
    ''' 1 text and Tag. Source items must have at least two subitems, or the exception is logged and
    ''' the remaining items are not copied.
    ''' </summary>
    Private Sub CopyListViewItemsWithoutDuplicates(ByRef lvAllAccounts As ListView, ByRef lvAccounts As ListView)
        Const cThisProc As String = "AllSelectedEnumAccounts"
        Dim itmxTemp As New ListViewItem
        Dim tmpString As String = String.Empty

        Dim MU As String = String.Empty
        Try
            For Each vLabel As ListViewItem In lvAllAccounts.Items
                If DatabaseHelper.ListItemPresent(lvAccounts, vLabel.Text) = False Then
                    ' The new item's key and text are both the source text, with an empty image
                    ' key.
                    itmxTemp = lvAccounts.Items.Add(vLabel.Text, vLabel.Text, "")
                    If itmxTemp.SubItems.Count > 2 Then
                        tmpString = vLabel.SubItems(1).Text
                        MU = vLabel.SubItems(1).Tag
                        itmxTemp.SubItems(0).Text = tmpString
                        itmxTemp.SubItems(0).Tag = MU
                    Else
                        Dim lvsitem As New ListViewItem.ListViewSubItem
                        tmpString = vLabel.SubItems(1).Text
                        lvsitem.Text = tmpString
                        lvsitem.Tag = vLabel.SubItems(1).Tag
                        itmxTemp.SubItems.Insert(1, lvsitem)
                    End If


                End If
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizardForPermission", cThisProc)
        End Try
    End Sub

#End Region

#Region "SCANNING DOMAIN ACCOUNTS IN THREAD"

    ''' <summary>
    ''' Loads the accounts recorded for one domain server from the DC accounts table and appends
    ''' each account not yet listed to lvwSelectedAccounts.
    ''' </summary>
    Public Sub AddDCAllAccountsListToListView(ByRef strServerName As String, ByRef strDBName As String)
        ' Errors are logged and do not stop this method; execution continues with the next
        ' statement, so a failing row still reaches MoveNext and the close call at the end still runs.
        On Error GoTo ErrHandler
        Dim strSQL As String = String.Empty
        Dim FD As Object = Nothing
        Dim RS As Object = Nothing
        ' Selects on the raw values 0 and 1, while the connection code below tests the
        ' DatabaseOption names. Value 1 builds a query qualified by the database name as [db].dbo.
        Select Case ADConnectionManager.BackEndDatabase

            Case 0
                strSQL = "Select [Account Name],[Account Type],[ServerName] from [tblDCAllAccounts] " & _
                            "where [ServerName] = " & NTFSAuditorCommon.mGlob.Quotes("\\" & strServerName)
            Case 1
                strSQL = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo." & _
                            "[EnumerationtblDCAllAccounts] where [ServerName] = " & NTFSAuditorCommon.mGlob.Quotes("\\" & strServerName)

        End Select
        ' The MDB path creates late-bound ADODB objects and opens a forward-only recordset, so
        ' rows are read once in order.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            FD = CreateObject("ADODB.Connection")
            RS = CreateObject("ADODB.Recordset")
            If NTFSAuditorCommon.mGlob.OpenConnection(FD, strDBName) = True Then
                If NTFSAuditorCommon.mGlob.OpenRecordSet(RS, strSQL, FD, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockBatchOptimistic) = True Then
                    While Not RS.EOF
                        If _cancelRequested = True Then
                            Exit While

                        End If

                        ' Keeps account names unique in the list even when several servers return
                        ' the same account.
                        If DatabaseHelper.ListItemPresent(lvwSelectedAccounts, RS("Account Name").value.ToString) = False Then

                            AddAccountRow(lvwSelectedAccounts, RS("Account Name").value.ToString, RS("Account Type").value.ToString, RS("ServerName").value.ToString)
                            ' Items.Add appends, so the last index is the row just added, and each
                            ' new row is left selected.
                            lvwSelectedAccounts.Items(lvwSelectedAccounts.Items.Count - 1).Selected = True

                        End If
                        RS.MoveNext()
                    End While
                End If
            End If
            ' Called whether or not the connection opened. The SQL path below closes only after a
            ' successful open.
            NTFSAuditorCommon.mGlob.CloseConnection(FD)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            If DatabaseHelper.OpenDBConnectionEx(FD, strDBName) = True Then
                If mGlob.OpenRecordsetEx(FD, RS, strSQL) = True Then

                    While Not RS.EOF
                        If _cancelRequested = True Then
                            Exit While
                        End If
                        If DatabaseHelper.ListItemPresent(lvwSelectedAccounts, RS("Account Name").value.ToString) = False Then
                            AddAccountRow(lvwSelectedAccounts, RS("Account Name").value.ToString, RS("Account Type").value.ToString, RS("ServerName").value.ToString)
                            lvwSelectedAccounts.Items(lvwSelectedAccounts.Items.Count - 1).Selected = True

                        End If
                        RS.MoveNext()
                    End While

                End If
                ' Runs after the row loop, including when cancel ended it early.
                DatabaseHelper.CloseDBConnectionEx(FD)
            End If

        End If
        Exit Sub
ErrHandler:
        WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizardForPermission", "AddDCAllAccountsListToListView")
        Resume Next
    End Sub
    ''' <summary>
    ''' Appends an item whose key and text are the account name, with the type in column 1 and Mu
    ''' stored as that subitem's Tag. The loaders pass the ServerName column as Mu.
    ''' </summary>
    Private Sub AddAccountRow(ByRef lv As ListView, ByVal acc As String, ByVal acctype As String, ByVal Mu As String)
        Dim itm As ListViewItem = lv.Items.Add(acc, acc, "")
        ' A new item has one subitem, so the Else branch normally inserts the type subitem at
        ' index 1.
        If itm.SubItems.Count > 1 Then
            itm.SubItems(0).Text = acctype
            itm.SubItems(0).Tag = Mu
        Else
            Dim lvsitem As New ListViewItem.ListViewSubItem
            lvsitem.Text = acctype
            lvsitem.Tag = Mu
            itm.SubItems.Insert(1, lvsitem)
        End If
    End Sub

#End Region

#Region "SCANNING WORKSTATION ACOUNT (ALL ACCOUNTS) IN THREAD"
    ''' <summary>
    ''' Same flow as AddDCAllAccountsListToListView, reading tblAllAccounts or
    ''' EnumerationtblAllAccounts. Cancel is checked per row, names already listed are skipped, new
    ''' rows are selected, and errors are logged and continue to the next statement.
    ''' </summary>
    Public Sub AddAllWksAccountsListToListView(ByRef ServerName As String, ByRef strDBName As String)

        On Error GoTo ErrHandler

        Dim strSQL As String = String.Empty
        Dim FD As Object = Nothing
        Dim RS As Object = Nothing
        Select Case ADConnectionManager.BackEndDatabase

            Case 0
                ' Same query shape as the DC loader, but against the workstation tables; the
                ' server name is again prefixed with a backslash pair.
                strSQL = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] " & _
                         "where [ServerName]= " & NTFSAuditorCommon.mGlob.Quotes("\\" & ServerName)
            Case 1
                strSQL = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo." & _
                          "[EnumerationtblAllAccounts] where [ServerName]= " & NTFSAuditorCommon.mGlob.Quotes("\\" & ServerName)
        End Select

        ' MDB path: late-bound ADODB objects with a forward-only recordset, closed whether or not
        ' the open succeeded.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

            FD = CreateObject("ADODB.Connection")
            RS = CreateObject("ADODB.Recordset")
            If NTFSAuditorCommon.mGlob.OpenConnection(FD, strDBName) = True Then
                If NTFSAuditorCommon.mGlob.OpenRecordSet(RS, strSQL, FD, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockBatchOptimistic) = True Then
                    While Not RS.EOF
                        If _cancelRequested = True Then
                            Exit While
                        End If
                        If DatabaseHelper.ListItemPresent(lvwSelectedAccounts, RS("Account Name").value.ToString) = False Then
                            AddAccountRow(lvwSelectedAccounts, RS("Account Name").value.ToString, RS("Account Type").value.ToString, RS("ServerName").value.ToString)

                            lvwSelectedAccounts.Items(lvwSelectedAccounts.Items.Count - 1).Selected = True
                        End If
                        RS.MoveNext()
                    End While
                End If
            End If
            NTFSAuditorCommon.mGlob.CloseConnection(FD)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            ' SQL path: the connection is closed only if it opened, after the row loop finishes or
            ' is cancelled.
            If DatabaseHelper.OpenDBConnectionEx(FD, strDBName) = True Then
                If mGlob.OpenRecordsetEx(FD, RS, strSQL) = True Then
                    While Not RS.EOF
                        If _cancelRequested = True Then
                            Exit While
                        End If
                        If DatabaseHelper.ListItemPresent(lvwSelectedAccounts, RS("Account Name").value.ToString) = False Then
                            AddAccountRow(lvwSelectedAccounts, RS("Account Name").value.ToString, RS("Account Type").value.ToString, RS("ServerName").value.ToString)

                            ' The row just appended is selected, the same as in the DC loader.
                            lvwSelectedAccounts.Items(lvwSelectedAccounts.Items.Count - 1).Selected = True
                        End If
                        RS.MoveNext()
                    End While
                End If

                DatabaseHelper.CloseDBConnectionEx(FD)
            End If

        End If
        Exit Sub
ErrHandler:
        WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizardForPermission", "AddAllWksAccountsListToListView")
        ' Resumes at the statement after the one that failed, so a bad row still reaches MoveNext.
        Resume Next
    End Sub
#End Region

End Class
End Namespace
