' Event handlers for a permissions-report wizard form. Users pick shared-folder servers and a
' user-source server from two trees, and the picks are mirrored as child nodes under the "shares"
' and "dc" keys of tvwSelected. EnumerateSharedFolders and LoadSharesFromDatabase later read those
' mirrored nodes, strip any "DOMAIN\" prefix, and enumerate or query the servers, filling
' lvwFolders through AddFolderToListView. The _isDirty flag is shared by each tree's key and click
' handlers so that a keyboard toggle is processed once. cmdCancel acts as the Next button, and
' nearly every handler recomputes its Enabled state from the lists.
Option Strict Off
Option Explicit On
Imports System.Data.OleDb
Imports System.Collections.Generic
Imports Microsoft.VisualBasic.Compatibility
Imports ReportScheduling
Namespace NTFSAUDITOR
Partial Public Class frmBRWizardForPermission
    Inherits System.Windows.Forms.Form
#Region "Variables"
#End Region

    ''' <summary>
    ''' For each child of the "shares" node, the text may be "DOMAIN\server". For example,
    ''' "CORP\FS01" gives server "FS01" and domain "CORP", while a bare "FS01" gives domain "".
    ''' Credentials are looked up for each server, the Enumerator tables are checked for the active
    ''' backend, and the collected list is passed to CollectFolderWithDictionary.
    ''' </summary>
    Private Sub EnumerateSharedFolders()
        Dim ServerCount As Short
        Dim NodeRoot As System.Windows.Forms.TreeNode
        Dim strSafeArray() As String = Nothing
        Dim strCompleteName As String
        Dim lstDomainAndUsernamePassword As List(Of NTFSAuditorCommon.DomainUserNameandPasswordInfo) = New List(Of NTFSAuditorCommon.DomainUserNameandPasswordInfo)
        ' The resource and tab are set on the shared data handler before the enumerator is created
        ' and handed that handler.
        StartupHelpers.GObj_DataHandler.GStr_Resource = "Reports"
        StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-Shares"
        Dim GObj_ListerManager As NTFSAuditorManager.Enumerator = New NTFSAuditorManager.Enumerator
        GObj_ListerManager.GObj_DataHandler = StartupHelpers.GObj_DataHandler
        ' The string indexer looks up the node by key and returns Nothing when no "shares" node
        ' exists, which skips the whole body.
        NodeRoot = tvwSelected.Nodes("shares") 'if we check any node in domainlist....
        If Not NodeRoot Is Nothing Then
            Dim oChildNode As System.Windows.Forms.TreeNode
            Dim strShareServerName As String
            Dim strDomainName As String
            Dim objDomainUserNamePassword As NTFSAuditorCommon.DomainUserNameandPasswordInfo
            ' The array is sized to the number of direct children. With no children it stays
            ' Nothing, but the loop below doesn't run either, because FirstNode is Nothing.
            If NodeRoot.GetNodeCount(False) > 0 Then
                ReDim strSafeArray(NodeRoot.GetNodeCount(False) - 1)
            End If
            ServerCount = 0
            oChildNode = NodeRoot.FirstNode 'found the first server in the server nodes
            Do Until oChildNode Is Nothing
                strShareServerName = String.Empty
                strCompleteName = oChildNode.Text
                strShareServerName = oChildNode.Text
                objDomainUserNamePassword = New NTFSAuditorCommon.DomainUserNameandPasswordInfo
                ' InStr returns the 1-based position of the first backslash, or 0 when there is
                ' none. A nonzero result counts as True, and Mid$ from position+1 keeps everything
                ' after it.
                If InStr(strCompleteName, "\") Then
                    strCompleteName = Mid$(strCompleteName, InStr(strCompleteName, "\") + 1)
                End If
                strSafeArray(ServerCount) = strCompleteName
                strDomainName = String.Empty
                ' Takes the text before the first backslash as the domain. For example, in
                ' "CORP\FS01" the backslash is at 5, so Mid$(…, 1, 4) gives "CORP".
                If InStr(strShareServerName, "\") Then
                    strDomainName = Mid$(strShareServerName, 1, InStr(strShareServerName, "\") - 1)
                End If
                ' The next sibling is fetched here, but the lookup below still uses the name
                ' already captured from the current node.
                oChildNode = oChildNode.NextNode
                ' The lookup result replaces the empty object created above. The form's window
                ' handle is passed as an Int32.
                objDomainUserNamePassword = DatabaseHelper.GetComputerDomainNameUserNamePasswordList(strCompleteName, Handle.ToInt32(), strDomainName)
                lstDomainAndUsernamePassword.Add(objDomainUserNamePassword)
                ServerCount = ServerCount + 1
            Loop

            ' The Enumerator tables are checked only for the MDB or SQL backend; any other option
            ' skips both checks.
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                StartupHelpers.GObj_DataHandler.CheckDb("Enumerator") 'Server Reports
            ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Enumerator") 'Server Reports
            End If
            GObj_ListerManager.CollectFolderWithDictionary(lstDomainAndUsernamePassword, False)

        End If
        GObj_ListerManager = Nothing
        strSafeArray = Nothing
    End Sub
    ''' <summary>
    ''' Builds an SQL IN list from the "shares" nodes and reads the matching rows of tblShares into
    ''' lvwFolders and _selectedItems. For example, nodes "CORP\FS01" and "FS02" give "\\FS01" and
    ''' "\\FS02", each wrapped by mGlob.Quotes and joined with commas. The trailing comma is then
    ''' dropped and the list is enclosed in parentheses.
    ''' </summary>
    Private Sub LoadSharesFromDatabase(ByRef cl_ListView As System.Windows.Forms.ListView, ByRef as_Caption As String, ByRef oSharedFoldersColl As Microsoft.VisualBasic.Collection)
        ' Any failing statement, such as a missing column or a failed recordset call, just moves
        ' on to the next statement, so the method never raises.
        On Error Resume Next

        Dim objConnection As Object = Nothing
        Dim objRecordSet As Object = Nothing
        Dim TempValue As String = ""
        Dim NodeRoot As System.Windows.Forms.TreeNode
        Dim SharedFolder As String
        NodeRoot = tvwSelected.Nodes("shares")
        If Not NodeRoot Is Nothing Then
            If NodeRoot.GetNodeCount(False) > 0 Then

                Dim ChildNode As System.Windows.Forms.TreeNode
                ChildNode = NodeRoot.FirstNode 'found the first server in the server nodes
                Do Until ChildNode Is Nothing
                    SharedFolder = ChildNode.Text
                    If InStr(SharedFolder, "\") Then
                        SharedFolder = Mid$(SharedFolder, InStr(SharedFolder, "\") + 1)
                    End If
                    TempValue = TempValue & NTFSAuditorCommon.mGlob.Quotes("\\" & SharedFolder) & ","
                    ChildNode = ChildNode.NextNode

                Loop

            End If
        End If


        ' A nonzero length means at least one server was found. With none, no connection is opened
        ' and the list is left as it is.
        If Len(TempValue) Then
            TempValue = "(" & Microsoft.VisualBasic.Left(TempValue, Len(TempValue) - 1) & ")"
            objConnection = CreateObject("ADODB.Connection")
            If NTFSAuditorCommon.mGlob.OpenConnection(objConnection, as_Caption) Then
                objRecordSet = CreateObject("ADODB.Recordset")
                ' A forward-only, read-only cursor is enough because the rows are read once, in
                ' order.
                If NTFSAuditorCommon.mGlob.OpenRecordSet(objRecordSet, "Select * from [tblShares]" & " where [ServerName] in " & TempValue, objConnection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly) Then
                    Do While Not objRecordSet.EOF
                        ' Each row supplies a share path and its domain. AddFolderToListView
                        ' ignores paths already listed, so repeated loads add no duplicates.
                        AddFolderToListView(lvwFolders, objRecordSet("Share Path").Value, _selectedItems, objRecordSet("DomainName").Value)
                        objRecordSet.MoveNext()
                    Loop
                    Call NTFSAuditorCommon.mGlob.CloseRecordset(objRecordSet, True)
                End If
                Call NTFSAuditorCommon.mGlob.CloseConnection(objConnection)
            End If
        End If
        ' Pre-selects the first folder so that Edit Folder Settings has a selection to work on.
        If lvwFolders.Items.Count > 0 Then lvwFolders.Items(0).Selected = True
    End Sub

    ''' <summary>
    ''' The folder controls are enabled only while lvwFolders has items. The Next button also needs
    ''' the helper to report a selected shared folder; VB's And evaluates both sides, so the helper
    ''' is called even when the list is empty.
    ''' </summary>
    Private Sub UpdateControlStates()
        cmdEditFolderSettings.Enabled = (lvwFolders.Items.Count > 0)
        chkSelectAllFolders.Enabled = (lvwFolders.Items.Count > 0)
        chkHideIdenticalPermissions.Enabled = (lvwFolders.Items.Count > 0)
        chkIncludeMembership.Enabled = (lvwFolders.Items.Count > 0)
        chkIncludeSID.Enabled = (lvwFolders.Items.Count > 0)
        cmdCancel.Enabled = (lvwFolders.Items.Count > 0) And DatabaseHelper.IsAnySharedFolderSelectedInListview(lvwFolders)
        RemoveFolderButton.Enabled = lvwFolders.Items.Count > 0

    End Sub

    ''' <summary>
    ''' Items are keyed by the lowercased path, so "\\FS01\Data" and "\\fs01\data" count as the same
    ''' folder, and a path already present is left untouched. A new item gets the domain as both its
    ''' image key and its Tag. A default SharedFolderInfo is stored in the collection under the same
    ''' key, and its include flag and level are written into columns 1 and 2.
    ''' </summary>
    Private Sub AddFolderToListView(ByRef cl_ListView As System.Windows.Forms.ListView, ByRef as_Field As String, ByRef oSharedFoldersColl As Microsoft.VisualBasic.Collection, ByVal sDomainName As String)
        On Error Resume Next
        If cl_ListView Is Nothing Then Exit Sub
        Err.Clear()
        Dim lvwListItem As System.Windows.Forms.ListViewItem
        Dim flag As Boolean
        Dim subfolderlevel As Short
        lvwListItem = cl_ListView.Items.Item(LCase(as_Field))
        If lvwListItem Is Nothing Then
            lvwListItem = cl_ListView.Items.Add(LCase(as_Field), as_Field, sDomainName)
            lvwListItem.Tag = sDomainName
            Err.Clear()
            Dim clSharedFolderInfo As New NTFSAuditorCommon.SharedFolderInfo
            clSharedFolderInfo.SharedFolderName = as_Field
            flag = clSharedFolderInfo.IncludeSubFolders
            subfolderlevel = clSharedFolderInfo.SubFolderLevel
            ' Adding a key that already exists in a VB Collection raises an error, which On Error
            ' Resume Next skips, so the existing entry stays.
            oSharedFoldersColl.Add(clSharedFolderInfo, LCase(as_Field))
            clSharedFolderInfo = Nothing
            ' A newly added item has only one subitem (its own text), so the Insert branch is the
            ' one taken here.
            If lvwListItem.SubItems.Count > 1 Then
                lvwListItem.SubItems(0).Text = flag
            Else
                ' With Option Strict Off, the Boolean flag becomes the text "True" or "False".
                lvwListItem.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, flag))
            End If
            
            ' A level of 0 is shown as "All". Any other level is shown as its number, so 3 becomes
            ' "3". ShowFolderOptions reverses this mapping.
            If subfolderlevel = 0 Then
                If lvwListItem.SubItems.Count > 2 Then
                    lvwListItem.SubItems(1).Text = "All"
                Else
                    lvwListItem.SubItems.Insert(2, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, "All"))
                End If
            Else
                If lvwListItem.SubItems.Count > 2 Then
                    lvwListItem.SubItems(1).Text = CStr(subfolderlevel)
                Else
                    lvwListItem.SubItems.Insert(2, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, CStr(subfolderlevel)))
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Both the Remove button and the Next button follow whether lvwSelectedAccounts has any items.
    ''' </summary>
    Private Sub UpdateSelectedAccountButtons()
        If lvwSelectedAccounts.Items.Count > 0 Then
            cmdRemoveAccntFromList.Enabled = True
        Else
            cmdRemoveAccntFromList.Enabled = False
        End If
        If lvwSelectedAccounts.Items.Count > 0 Then
            cmdCancel.Enabled = True
        Else
            cmdCancel.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' A first child with the "torch" image marks a domain whose computers haven't been loaded yet.
    ''' Loading fills the node with computers carrying the "unchecked" image, which makes them
    ''' checkable by OnSharedFolderNodeClick. DoEvents lets the status text repaint before it is
    ''' cleared.
    ''' </summary>
    Private Sub ExpandSharedFolderDomain(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwSharedFolderListServers.AfterExpand
        Dim nodX As System.Windows.Forms.TreeNode = e.Node
        With nodX
            If .FirstNode.ImageKey = "torch" Then 'if neccessary deal with the dummy node
                My.Forms.MainForm.MessageLabel.Text = "Searching servers in '" & .Text & "' domain..."
                DatabaseHelper.FillTreeWithComputers(tvwSharedFolderListServers, nodX, False, "unchecked", "", True)
                System.Windows.Forms.Application.DoEvents()
                My.Forms.MainForm.MessageLabel.Text = ""
            End If
        End With
    End Sub
    Private Sub OnSharedFolderTreeKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tvwSharedFolderListServers.KeyDown
        'Navigational keys do not raise NodeMouseClick, so the flag is cleared for every key
        _isDirty = False

    End Sub
    ''' <summary>
    ''' Keys.Enter is 13 and Keys.Space is 32, which match the character codes of those keys. Either
    ''' key is swallowed and turned into a click on the selected node, so the keyboard toggles the
    ''' check mark.
    ''' </summary>
    Private Sub OnSharedFolderTreeKeyPress(ByVal sender As System.Object, _
    ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tvwSharedFolderListServers.KeyPress
        Dim KeyAscii As Short = Asc(e.KeyChar)
        If KeyAscii = System.Windows.Forms.Keys.Enter Or KeyAscii = System.Windows.Forms.Keys.Space Then
            KeyAscii = 0
            ' The flag is cleared before the handler is called, so it does not return early.
            _isDirty = False  'Allow the click event as SpaceBar or Enter fires from NodeMouseClick procedure
            OnSharedFolderNodeClick(tvwSharedFolderListServers, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwSharedFolderListServers.SelectedNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
        End If
        ' Writing back Chr(0) and setting Handled stops the TreeView from also acting on the key.
        e.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Only nodes whose image is "unchecked" or "checked" toggle; domain and placeholder nodes are
    ''' ignored. Checking a node adds a mirror under "shares", keyed and labelled by the node's
    ''' Name. Unchecking it removes the first node with that Name found anywhere in tvwSelected.
    ''' </summary>
    Private Sub OnSharedFolderNodeClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwSharedFolderListServers.NodeMouseClick
        Dim nodX As System.Windows.Forms.TreeNode = e.Node

        On Error Resume Next
        ' When this flag is set, the next call here does nothing once and clears it.
        ' Enter and Space clear it before calling this handler
        ' themselves, so that call always goes through.
        If _isDirty = True Then 'If Click event fires from the KeyDown or KeyPress then exit
            _isDirty = False
            Exit Sub
        End If
        If Not nodX.ImageKey = "unchecked" And Not nodX.ImageKey = "checked" Then Exit Sub
        ' "unchecked" becomes "checked" and the reverse. SelectedImageKey is kept equal so the
        ' icon doesn't change while the node is selected.
        nodX.ImageKey = IIf(nodX.ImageKey = "unchecked", "checked", "unchecked")
        nodX.SelectedImageKey = nodX.ImageKey

        If nodX.ImageKey = "unchecked" Then
            ' If Find returns no match, indexing (0) fails and On Error Resume Next skips the
            ' removal.
            tvwSelected.Nodes.Remove(tvwSelected.Nodes.Find(nodX.Name, True)(0))
        ElseIf nodX.ImageKey = "checked" Then
            tvwSelected.Nodes("shares").Nodes.Add(nodX.Name, nodX.Name)
        End If
        ' The Next button is enabled only while at least one share server is mirrored.
        cmdCancel.Enabled = If(tvwSelected.Nodes("shares").GetNodeCount(False) > 0, True, False)
    End Sub

    ''' <summary>
    ''' Same lazy loading as the share tree, but computers get the "greencomputer" image that
    ''' OnUserNodeClick looks for.
    ''' </summary>
    Private Sub ExpandUserDomain(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwUserListServers.AfterExpand
        Dim nodX As System.Windows.Forms.TreeNode = e.Node
        With nodX
            If .FirstNode.ImageKey = "torch" Then 'if neccessary deal with the dummy node
                My.Forms.MainForm.MessageLabel.Text = "Searching servers in '" & .Text & "' domain..."
                DatabaseHelper.FillTreeWithComputers(tvwUserListServers, nodX, False, "greencomputer", "", True)
                System.Windows.Forms.Application.DoEvents()
                My.Forms.MainForm.MessageLabel.Text = ""
            End If
        End With
    End Sub
    ''' <summary>
    ''' Dividing KeyData by &amp;H10000 drops the key code and leaves the modifier bits: Shift 1,
    ''' Ctrl 2, Alt 4. For example, Ctrl+A (&amp;H20041) gives 2. The handler then clears _isDirty
    ''' for every key.
    ''' </summary>
    Private Sub OnUserTreeKeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tvwUserListServers.KeyDown
        Dim KeyCode As Short = e.KeyCode
        Dim Shift As Short = e.KeyData \ &H10000 'Loading shift state
        _isDirty = False

    End Sub
    ''' <summary>
    ''' Enter and Space are turned into a click on the selected user-tree node, the same way as in
    ''' the share tree.
    ''' </summary>
    Private Sub OnUserTreeKeyPress(ByVal sender As System.Object, _
         ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tvwUserListServers.KeyPress
        Dim KeyAscii As Short = Asc(e.KeyChar)
        If KeyAscii = System.Windows.Forms.Keys.Enter Or KeyAscii = System.Windows.Forms.Keys.Space Then
            KeyAscii = 0
            _isDirty = False 'Allow the click event as SpaceBar or Enter fires from NodeMouseClick procedure
            OnUserNodeClick(tvwUserListServers, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwUserListServers.SelectedNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
        End If
        e.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' MouseButtons values divided by &amp;H100000 give Left 1, Right 2 and Middle 4. For example,
    ''' Right (&amp;H200000) yields 2, so _isInitialized is True only for a right-button press.
    ''' </summary>
    Private Sub TrackRightButtonDown(ByVal sender As System.Object, _
        ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvwUserListServers.MouseDown
        Dim Button As Short = e.Button \ 1048576
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = VB6.PixelsToTwipsX(e.X)
        Dim Y As Single = VB6.PixelsToTwipsY(e.Y)
        _isInitialized = Button = 2
    End Sub
    'In Report the items would be taken from the tvwSelected
    Private Sub OnUserNodeClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwUserListServers.NodeMouseClick
        ' The user tree is single-choice. Every click first clears all children of "dc", then adds
        ' the clicked node only if it is a "greencomputer". Clicking any other node leaves "dc"
        ' empty and disables Next.
        Dim nodX As System.Windows.Forms.TreeNode = e.Node

        On Error Resume Next
        If _isDirty = True Then 'If Click event fires from the KeyDown or KeyPress then exit
            _isDirty = False
            Exit Sub
        End If
        Err.Clear()
        Call DatabaseHelper.ClearChildNodes(tvwSelected, tvwSelected.Nodes.Item("dc"))
        Err.Clear()

        If nodX.ImageKey = "greencomputer" Then
            ' The mirror's key is prefixed "DC" so it doesn't collide with a share mirror that has
            ' the same Name.
            tvwSelected.Nodes("dc").Nodes.Add("DC" & nodX.Name, nodX.Name)
        End If
        cmdCancel.Enabled = If(tvwSelected.Nodes("dc").GetNodeCount(False) > 0, True, False)

    End Sub

    ''' <summary>
    ''' Whitespace-only text counts as empty, so "   " trims to "" and keeps Add Folder disabled.
    ''' </summary>
    Private Sub OnFolderPathTextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFolderPath.TextChanged
        cmdAddFolder.Enabled = Not Len(Trim(txtFolderPath.Text)) = 0

    End Sub
    Private Sub OnFolderPathKeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtFolderPath.KeyPress
        Dim KeyAscii As Short = Asc(e.KeyChar)
        ' Enter runs the Add Folder handler as though the button were clicked. The key code is not
        ' zeroed, so the key is not marked handled.
        If KeyAscii = System.Windows.Forms.Keys.Enter Then
            AddFolderClick(cmdAddFolder, New System.EventArgs())
        End If
        e.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Each click flips the sort order between ascending and descending. While Sorting is None,
    ''' neither branch runs and Sort uses whatever sorter is already set.
    ''' </summary>
    Private Sub lvwAccountsList_ColumnClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvwAccountsList.ColumnClick
        Dim clickedCol As System.Windows.Forms.ColumnHeader = Me.lvwAccountsList.Columns(e.Column)
        If lvwAccountsList.Sorting = Windows.Forms.SortOrder.Ascending Then
            lvwAccountsList.Sorting = Windows.Forms.SortOrder.Descending
            lvwAccountsList.ListViewItemSorter = New ListViewItemComparer(e.Column, Windows.Forms.SortOrder.Descending)
        ElseIf lvwAccountsList.Sorting = Windows.Forms.SortOrder.Descending Then
            lvwAccountsList.Sorting = Windows.Forms.SortOrder.Ascending
            lvwAccountsList.ListViewItemSorter = New ListViewItemComparer(e.Column, Windows.Forms.SortOrder.Ascending)
        End If
        lvwAccountsList.Sort()
    End Sub
    Private Sub OnAddAccountClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwAccountsList.DoubleClick
        RefreshSelectedAccountState(cmdAddAccntToList, New System.EventArgs())
    End Sub

    ''' <summary>
    ''' For lvwFolders, the sort direction is kept in Tag rather than in Sorting. Any other Tag
    ''' value, including an unset one, starts with descending. Assigning ListViewItemSorter re-sorts
    ''' the list without an explicit Sort call.
    ''' </summary>
    Private Sub OnFoldersColumnClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvwFolders.ColumnClick
        If lvwFolders.Tag = Windows.Forms.SortOrder.Ascending Then
            lvwFolders.Tag = Windows.Forms.SortOrder.Descending
            lvwFolders.ListViewItemSorter = New ListViewItemComparer(e.Column, Windows.Forms.SortOrder.Descending)
        ElseIf lvwFolders.Tag = Windows.Forms.SortOrder.Descending Then
            lvwFolders.Tag = Windows.Forms.SortOrder.Ascending
            lvwFolders.ListViewItemSorter = New ListViewItemComparer(e.Column, Windows.Forms.SortOrder.Ascending)
        Else
            lvwFolders.Tag = Windows.Forms.SortOrder.Descending
            lvwFolders.ListViewItemSorter = New ListViewItemComparer(e.Column, Windows.Forms.SortOrder.Descending)
        End If
    End Sub
    
    Private Sub OnEditFolderSettingsClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwFolders.DoubleClick
        If lvwFolders.Items.Count > 0 Then ShowFolderOptions(cmdEditFolderSettings, New System.EventArgs())
    End Sub
    ''' <summary>
    ''' Rebuilds the settings of the selected folder from its row. Column 1 gives the include flag.
    ''' Column 2 gives the level: "All" or "Not Applicable" becomes 0, and any other text is
    ''' converted, so "3" becomes 3. The dialog is shown modally. Setting the default instance to
    ''' Nothing afterwards means the next access creates a fresh form.
    ''' </summary>
    Private Sub ShowFolderOptions(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEditFolderSettings.Click
        If lvwFolders.SelectedItems.Count > 0 Then
            Dim oSharedFolderInfo As New NTFSAuditorCommon.SharedFolderInfo
            oSharedFolderInfo.SharedFolderName = lvwFolders.SelectedItems(0).Text
            oSharedFolderInfo.IncludeSubFolders = lvwFolders.SelectedItems(0).SubItems(1).Text
            If lvwFolders.SelectedItems(0).SubItems(2).Text = "All" Or lvwFolders.SelectedItems(0).SubItems(2).Text = "Not Applicable" Then
                oSharedFolderInfo.SubFolderLevel = 0
            Else
                oSharedFolderInfo.SubFolderLevel = lvwFolders.SelectedItems(0).SubItems(2).Text
            End If
            ' The dialog receives the shared collection and lvwFolders itself, not copies of the
            ' row values.
            oSharedFolderInfo.SharedFoldersListCollection = _selectedItems
            oSharedFolderInfo.SourceSharedFoldersListview = lvwFolders
            My.Forms.FolderOptionsForm.gSharedFolderInfo = oSharedFolderInfo
            My.Forms.FolderOptionsForm.ShowDialog()
            My.Forms.FolderOptionsForm = Nothing
            oSharedFolderInfo = Nothing
        Else
            MessageBox.Show("Select a folder in the list", "NTFS Security Auditor", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information)
        End If
    End Sub

    Private Sub OnFolderItemChecked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles lvwFolders.ItemChecked
        Dim lvwItem As System.Windows.Forms.ListViewItem = e.Item
        ' Re-evaluated on every check change, so Next follows whether any folder is still
        ' selected.
        cmdCancel.Enabled = DatabaseHelper.IsAnySharedFolderSelectedInListview(lvwFolders)
    End Sub
    
    ''' <summary>
    ''' Same toggle as the accounts list, without an explicit Sort call; assigning the sorter
    ''' triggers the sort.
    ''' </summary>
    Private Sub OnSelectedAccountsColumnClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvwSelectedAccounts.ColumnClick
        Dim clickedCol As System.Windows.Forms.ColumnHeader = Me.lvwSelectedAccounts.Columns(e.Column)
        If lvwSelectedAccounts.Sorting = Windows.Forms.SortOrder.Ascending Then
            lvwSelectedAccounts.Sorting = Windows.Forms.SortOrder.Descending
            lvwSelectedAccounts.ListViewItemSorter = New ListViewItemComparer(e.Column, Windows.Forms.SortOrder.Descending)
        ElseIf lvwSelectedAccounts.Sorting = Windows.Forms.SortOrder.Descending Then
            lvwSelectedAccounts.Sorting = Windows.Forms.SortOrder.Ascending
            lvwSelectedAccounts.ListViewItemSorter = New ListViewItemComparer(e.Column, Windows.Forms.SortOrder.Ascending)
        End If
    End Sub

    ''' <summary>
    ''' Copies the source item's key and text. The source's SubItems(0).Text goes into column 1 of
    ''' the new item.
    ''' </summary>
    Private Sub PopulateSelectedAccountsListview(ByRef cl_ListView As System.Windows.Forms.ListView, ByRef ao_ListItemToAdd As System.Windows.Forms.ListViewItem)
        Dim lvwListItem As System.Windows.Forms.ListViewItem

        lvwListItem = cl_ListView.Items.Add(ao_ListItemToAdd.Name, ao_ListItemToAdd.Text, "")
        If lvwListItem.SubItems.Count > 1 Then
            lvwListItem.SubItems(0).Text = ao_ListItemToAdd.SubItems(0).Text
        Else
            lvwListItem.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, ao_ListItemToAdd.SubItems(0).Text))
        End If
    End Sub
    ''' <summary>
    ''' Grid cell 0 becomes both the key and the text, and cell 1 becomes the second column.
    ''' </summary>
    Private Sub AddGridRowToListView(ByRef cl_ListView As System.Windows.Forms.ListView, ByRef ao_ListItemToAdd As System.Windows.Forms.DataGridViewRow)
        Dim lvwListItem As System.Windows.Forms.ListViewItem

        lvwListItem = cl_ListView.Items.Add(ao_ListItemToAdd.Cells(0).Value.ToString(), ao_ListItemToAdd.Cells(0).Value.ToString(), "")
        If lvwListItem.SubItems.Count > 1 Then
            lvwListItem.SubItems(0).Text = ao_ListItemToAdd.Cells(1).Value.ToString()
        Else
            lvwListItem.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, ao_ListItemToAdd.Cells(1).Value.ToString()))
        End If
    End Sub
    ''' <summary>
    ''' Same as AddGridRowToListView, but cell 2 is also kept in the second column's Tag.
    ''' </summary>
    Private Sub AddGridRowWithTagToListView(ByRef cl_ListView As System.Windows.Forms.ListView, ByRef ao_ListItemToAdd As System.Windows.Forms.DataGridViewRow)
        Dim lvwListItem As System.Windows.Forms.ListViewItem

        lvwListItem = cl_ListView.Items.Add(ao_ListItemToAdd.Cells(0).Value.ToString(), ao_ListItemToAdd.Cells(0).Value.ToString(), "")
        If lvwListItem.SubItems.Count > 1 Then
            lvwListItem.SubItems(0).Text = ao_ListItemToAdd.Cells(1).Value.ToString()
            lvwListItem.SubItems(0).Tag = ao_ListItemToAdd.Cells(2).Value.ToString()
        Else
            Dim LSv As New ListViewItem.ListViewSubItem()
            LSv.Text = ao_ListItemToAdd.Cells(1).Value.ToString()
            LSv.Tag = ao_ListItemToAdd.Cells(2).Value.ToString()
            lvwListItem.SubItems.Insert(1, LSv)
        End If
    End Sub

    Private Sub RefreshSelectedAccountState(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAddAccntToList.Click
        UpdateSelectedAccountButtons()
        cmdCancel.Enabled = (lvwSelectedAccounts.Items.Count > 0)
    End Sub
    
    ''' <summary>
    ''' Removal happens only when the list has a selection. The buttons are refreshed in either
    ''' case.
    ''' </summary>
    Private Sub OnRemoveAccountClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRemoveAccntFromList.Click
        If lvwSelectedAccounts.Items.Count > 0 Then
            If lvwSelectedAccounts.SelectedItems.Count > 0 Then RemoveListItem(lvwSelectedAccounts)
        End If
        UpdateSelectedAccountButtons()
        cmdCancel.Enabled = (lvwSelectedAccounts.Items.Count > 0)
    End Sub


    ''' <summary>
    ''' Shows an exclamation message and stops unless at least one account type is checked. In
    ''' single-server mode it takes the first "dc" node without its domain prefix. In profile mode
    ''' it loads the profile's computers into arrList and starts an enumeration report for the
    ''' servers that FindHostsWithoutStatus puts into arrViewedServers. The account list is then
    ''' filtered against the Enumerator database: DbName for MDB, SingleSQLDbName otherwise. IIf
    ''' evaluates both name calls in either case.
    ''' </summary>
    Private Sub OnCollectAccountsClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdShowAccounts.Click
        Dim sCopiedCollection As String = String.Empty
        Dim arrList As List(Of String) = New List(Of String)
        If chkUser.CheckState = System.Windows.Forms.CheckState.Unchecked And chkGlobalGroup.CheckState = System.Windows.Forms.CheckState.Unchecked And chkLocalGroup.CheckState = System.Windows.Forms.CheckState.Unchecked Then
            MsgBox("Select an account type", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
            Exit Sub
        End If
        If optSelectServer.Checked Then
            If tvwSelected.Nodes("dc").GetNodeCount(False) > 0 Then
                sCopiedCollection = tvwSelected.Nodes("dc").FirstNode.Text
                If InStr(sCopiedCollection, "\") Then
                    sCopiedCollection = Mid$(sCopiedCollection, InStr(sCopiedCollection, "\") + 1)
                End If
                PrepareUserGroupEnumeration()
                Call BuildAccountTypeFilter(lvwAccountsList, sCopiedCollection, IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")))
            End If
        ElseIf optProfComputer.Checked Then

            ' "--Select a Profile--" is the placeholder entry; choosing it loads nothing and
            ' leaves arrList empty.
            If Not CStr(cboSavedProfiles.SelectedItem.ToString()) = "--Select a Profile--" Then
                ''''fill the list''''
                DatabaseHelper.GetComputerListView(cboSavedProfiles.SelectedItem.ToString(), arrList)
                Dim arrViewedServers As List(Of String) = New List(Of String)
                FindHostsWithoutStatus(arrList, "Reports-Enumeration-UserGroups", IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")), arrViewedServers)
                If arrViewedServers.Count > 0 Then
                    InitializeEnumerationReport(arrViewedServers)
                End If
            End If
        End If


        ' This second filter call also runs in single-server mode when "dc" is empty, in which
        ' case it passes an empty server name.
        If optSelectServer.Checked Then
            Call BuildAccountTypeFilter(lvwAccountsList, sCopiedCollection, IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")))
        Else
            Call BuildAccountTypeFilter(lvwAccountsList, arrList, IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")))
        End If

    End Sub

    ''' <summary>
    ''' Steps back one wizard page. From the action pane the displayed numbers are one lower: with
    ''' _currentStep 3 and _initialStep 4, the label reads "Step 2 of 4" normally but "Step 1 of 3"
    ''' from the action pane.
    ''' </summary>
    Private Sub OnBackClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click

        If _currentStep = _initialStep Then
            _currentStep = _currentStep - 1
        Else
            _currentStep = _currentStep - 1
        End If
        If IsInputFromActionPane = True Then
            lblInfo.Text = "Step " + (_currentStep - 1).ToString + " of " + (_initialStep - 1).ToString
        Else
            lblInfo.Text = "Step " + _currentStep.ToString + " of " + _initialStep.ToString
        End If
        ' The ampersand makes N the access key (Alt+N), and the button is re-enabled because a
        ' page that has already been completed can be moved past again.
        cmdCancel.Text = "&Next"
        cmdCancel.Enabled = True
        ToggleFrames()
    End Sub


End Class
End Namespace
