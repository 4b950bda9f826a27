' Handles the control events of the account selection form: clean-up when the form closes, filling
' the report tree, column sorting for three list views, and option-button and tree handlers that
' keep the Cancel button's enabled state in step with what is selected. Tree nodes act as check
' boxes through their ImageKey ("unchecked" or "checked"). Toggling a node updates counters
' (_selectedDomainCount, _accountCount, _checkedItemCount and their saved copies) that
' HandleServerOptionChecked later restores. The key handlers share _navigatingWithKeys with the
' NodeMouseClick handlers, so Enter or Space toggles the selected node through the same click
' path. Server trees load on demand when a domain is expanded.
Option Strict Off
Option Explicit On
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Namespace ReportScheduling
Partial Friend Class AccountSelectionForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Hides and repaints the form before the slow file work, then deletes the "Reports" database
    ''' file and, if it exists, the "Enumerator" one, and clears the folder items. Any error jumps
    ''' to ErrHandler, which logs it and releases the window lock.
    ''' </summary>
    Private Sub HandleFormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        On Error GoTo ErrHandler
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Me.Hide()
        Me.Refresh()
        System.Windows.Forms.Application.DoEvents()
        ' Suspends drawing for this window until LockWindowUpdate(0) is called. Both the normal
        ' path and the error path make that call, so the screen is never left frozen.
        DatabaseHelper.LockWindowUpdate(Me.Handle.ToInt32)
        ' Kill raises an error when the file is missing, which sends control to ErrHandler and
        ' skips the rest of the clean-up.
        Kill(StartupHelpers.GObj_DataHandler.DbName("Reports"))
        ' The ReadOnly, Hidden and System attributes let Dir find the file even when it carries
        ' them. Dir returns "" when nothing matches, so Len is zero and Kill is skipped.
        If Len(Dir(StartupHelpers.GObj_DataHandler.DbName("Enumerator"), FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System)) Then
            Kill(StartupHelpers.GObj_DataHandler.DbName("Enumerator"))
        End If
        ClearFolderItems(_folderItems)
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        DatabaseHelper.LockWindowUpdate(0)
        Exit Sub
ErrHandler:
        NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "frmARKBuiltinReport", "FormUnload")
        DatabaseHelper.LockWindowUpdate(0)
    End Sub
    ''' <summary>
    ''' Has no effect when called: Resume Next is set and the method exits before reaching the
    ''' label.
    ''' </summary>
    Private Sub HandleEmptyEvent1(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        On Error Resume Next
        Exit Sub
ErrHandler:
    End Sub
    ''' <summary>
    ''' Behaves the same as HandleEmptyEvent1.
    ''' </summary>
    Private Sub HandleEmptyEvent2(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        On Error Resume Next
        Exit Sub
ErrHandler:
    End Sub
    ''' <summary>
    ''' Builds a two-level tree in tvwInput. Each report category becomes a root node whose key,
    ''' text and images are all the category name, and each report in that category becomes a child
    ''' node.
    ''' </summary>
    Public Sub LoadBRReports()
        Dim nodeX As System.Windows.Forms.TreeNode
        Dim lCounter, lSubCtr As Short
        Dim lRptCategories(), sReportTitles() As String
        Dim alReport As Object
        Dim sTitle, srptIndex As String
        alReport = New NTFSAuditorManager.Reports
        alReport.GObj_DataHandler = StartupHelpers.GObj_DataHandler
        lRptCategories = VB6.CopyArray(alReport.GetReportCategories)
        For lCounter = 0 To UBound(lRptCategories)
            nodeX = tvwInput.Nodes.Add("", lRptCategories(lCounter), lRptCategories(lCounter), lRptCategories(lCounter))
            ' GetReportTitles takes no arguments, so the titles it returns depend on this shared
            ' GStr_Tab value ("Reports-<category>"). The value must be set before each call.
            StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports" & "-" & lRptCategories(lCounter)
            sReportTitles = VB6.CopyArray(alReport.GetReportTitles)
            For lSubCtr = 0 To UBound(sReportTitles)
                ' Each entry has the form "Title;Index". For example, "Disk usage;Report12" yields
                ' the title "Disk usage" and the key "Report12". An entry without ";" makes InStr
                ' return 0, and Mid with a length of -1 then raises an error.
                sTitle = Mid(sReportTitles(lSubCtr), 1, InStr(sReportTitles(lSubCtr), ";") - 1)
                srptIndex = Mid(sReportTitles(lSubCtr), InStr(sReportTitles(lSubCtr), ";") + 1)
                Dim pnode As System.Windows.Forms.TreeNode
                ' The key is the index part, which ShowReportNodeInfo later parses to pick the
                ' step count. The "Report" image key marks the node as a selectable leaf.
                pnode = nodeX.Nodes.Add(srptIndex, sTitle, "Report", "Report")
                ' The Tag holds the description that ShowReportNodeInfo shows in lblDescription.
                pnode.Tag = alReport.GetReportDescription(srptIndex)
            Next
        Next
        alReport = Nothing
        sReportTitles = Nothing
        lRptCategories = Nothing
    End Sub
    ''' <summary>
    ''' Flips between Ascending and Descending and installs a comparer for the clicked column in the
    ''' new order. If Sorting is None, neither branch runs and the order stays as it was.
    ''' </summary>
    Private Sub SortAccountsListByColumn(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.ColumnClickEventArgs) Handles lvwAccountsList.ColumnClick
        Dim ColumnH As System.Windows.Forms.ColumnHeader
        ColumnH = lvwAccountsList.Columns(eventArgs.Column)
        If lvwAccountsList.Sorting = System.Windows.Forms.SortOrder.Ascending Then
            lvwAccountsList.Sorting = System.Windows.Forms.SortOrder.Descending
            lvwAccountsList.ListViewItemSorter = New NTFSAUDITOR.ListViewItemComparer(eventArgs.Column, System.Windows.Forms.SortOrder.Descending)
        ElseIf lvwAccountsList.Sorting = System.Windows.Forms.SortOrder.Descending Then
            lvwAccountsList.Sorting = System.Windows.Forms.SortOrder.Ascending
            lvwAccountsList.ListViewItemSorter = New NTFSAUDITOR.ListViewItemComparer(eventArgs.Column, System.Windows.Forms.SortOrder.Ascending)
        End If
        ' Re-sorts at once with the comparer just installed.
        lvwAccountsList.Sort()
    End Sub
    ''' <summary>
    ''' A double-click adds the account as if cmdAddAccntToList had been clicked.
    ''' </summary>
    Private Sub OnAddAccountClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lvwAccountsList.DoubleClick
        AddAccountToSelected(cmdAddAccntToList, New System.EventArgs())
    End Sub
    ''' <summary>
    ''' Uses the same toggling as SortAccountsListByColumn. Setting ListViewItemSorter to a comparer
    ''' makes the ListView sort itself, so no Sort call follows.
    ''' </summary>
    Private Sub SortFoldersListByColumn(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.ColumnClickEventArgs) Handles lvwFolders.ColumnClick
        Dim ColumnH As System.Windows.Forms.ColumnHeader
        ColumnH = lvwFolders.Columns(eventArgs.Column)
        If lvwFolders.Sorting = System.Windows.Forms.SortOrder.Ascending Then
            lvwFolders.Sorting = System.Windows.Forms.SortOrder.Descending
            lvwFolders.ListViewItemSorter = New NTFSAUDITOR.ListViewItemComparer(eventArgs.Column, System.Windows.Forms.SortOrder.Descending)
        ElseIf lvwFolders.Sorting = System.Windows.Forms.SortOrder.Descending Then
            lvwFolders.Sorting = System.Windows.Forms.SortOrder.Ascending
            lvwFolders.ListViewItemSorter = New NTFSAUDITOR.ListViewItemComparer(eventArgs.Column, System.Windows.Forms.SortOrder.Ascending)
        End If
    End Sub
    Private Sub OnEditFolderSettingsClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lvwFolders.DoubleClick
        ' The guard keeps a double-click on an empty list from opening the folder editor.
        If lvwFolders.Items.Count > 0 Then
            EditFolderOptions(cmdEditFolderSettings, New System.EventArgs())
        End If
    End Sub
    Private Sub OnFolderItemChecked(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.ItemCheckedEventArgs) Handles lvwFolders.ItemChecked
        Dim Item As System.Windows.Forms.ListViewItem
        Item = eventArgs.Item
        ' Cancel stays enabled only while the helper reports at least one checked shared folder.
        cmdCancel.Enabled = DatabaseHelper.IsAnySharedFolderSelectedInListview(lvwFolders)
    End Sub
    Private Sub SortSelectedAccountsByColumn(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.ColumnClickEventArgs) Handles lvwSelectedAccounts.ColumnClick
        Dim ColumnH As System.Windows.Forms.ColumnHeader
        ColumnH = lvwSelectedAccounts.Columns(eventArgs.Column)
        If lvwSelectedAccounts.Sorting = System.Windows.Forms.SortOrder.Ascending Then
            lvwSelectedAccounts.Sorting = System.Windows.Forms.SortOrder.Descending
            lvwSelectedAccounts.ListViewItemSorter = New NTFSAUDITOR.ListViewItemComparer(eventArgs.Column, System.Windows.Forms.SortOrder.Descending)
        ElseIf lvwSelectedAccounts.Sorting = System.Windows.Forms.SortOrder.Descending Then
            lvwSelectedAccounts.Sorting = System.Windows.Forms.SortOrder.Ascending
            lvwSelectedAccounts.ListViewItemSorter = New NTFSAUDITOR.ListViewItemComparer(eventArgs.Column, System.Windows.Forms.SortOrder.Ascending)
        End If
    End Sub
    ''' <summary>
    ''' When an account-type option becomes checked while optDom0 is selected, the choice is stored
    ''' in optDom0.Tag: 0 for optAcctType0, 1 for optAcctType1 and -1 otherwise (for example
    ''' optAcctType2). HandleAccountTypeOptionChecked reads this value back to restore the choice.
    ''' </summary>
    Private Sub HandleDomainOptionChecked(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optAcctType2.CheckedChanged, optAcctType1.CheckedChanged, optAcctType0.CheckedChanged
        If eventSender.Checked Then
            Dim nIndex As Short
            nIndex = eventSender.TabIndex
            If optDom0.Checked Then
                optDom0.Tag = IIf(optAcctType0.Checked, 0, IIf(optAcctType1.Checked, 1, -1))
            End If
        End If
    End Sub
    ''' <summary>
    ''' Branches on the TabIndex of the option that became checked. TabIndex 0 restores the account
    ''' type saved in optDom0.Tag, and any other TabIndex forces optAcctType1.
    ''' </summary>
    Private Sub HandleAccountTypeOptionChecked(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optDom0.CheckedChanged, optDom1.CheckedChanged
        If eventSender.Checked Then
            Dim index As Short
            index = eventSender.TabIndex
            ' optAcctType0 is enabled only when the checked option's TabIndex is 58.
            optAcctType0.Enabled = index = 58
            optAcctType1.Enabled = True
            If index = 0 Then
                ' No saved choice (an empty Tag) or a saved -1 clears both account-type options.
                If CStr(optDom0.Tag) = "" Or CStr(optDom0.Tag) = "-1" Then
                    optAcctType0.Checked = False
                    optAcctType1.Checked = False
                Else
                    If optDom0.Tag = 0 Then
                        optAcctType0.Checked = True
                    End If
                    If optDom0.Tag = 1 Then
                        optAcctType1.Checked = True
                    End If
                End If
            Else
                optAcctType1.Checked = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' TabIndex 17 selects picking from the tvwDomServers tree and TabIndex 18 selects typing into
    ''' txtServerName. Any other TabIndex leaves Cancel enabled.
    ''' </summary>
    Private Sub HandleServerOptionChecked(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optDomServers0.CheckedChanged, optDomServers2.CheckedChanged, optDomServers1.CheckedChanged
        If eventSender.Checked Then
            Dim index As Short
            index = eventSender.TabIndex
            tvwDomServers.Enabled = index = 17
            txtServerName.Enabled = index = 18
            cmdCancel.Enabled = True
            If index = 17 Then
                ' Returning to the tree restores the counts that the toggle handlers saved, so
                ' earlier checks still count.
                _selectedDomainCount = _savedSelectedDomainCount
                _accountCount = _savedSelectedServerCount
                cmdCancel.Enabled = _checkedItemCount > 0
            ElseIf index = 18 Then
                ' A name made only of spaces trims to "" and keeps Cancel disabled.
                cmdCancel.Enabled = Len(Trim(txtServerName.Text)) > 0
            End If
        End If
    End Sub
    Private Sub OnSelectedNodeChecked(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles tvwAccounts.AfterCheck
        Dim Node As System.Windows.Forms.TreeNode
        Node = eventArgs.Node
        ' The count moves by one on each AfterCheck. It matches the tree only if it was zero when
        ' no nodes were checked.
        If Node.Checked Then
            _checkedNodeCount = _checkedNodeCount + 1
        Else
            _checkedNodeCount = _checkedNodeCount - 1
        End If
        cmdCancel.Enabled = _checkedNodeCount > 0
    End Sub
    Private Sub UpdateRemoveButtonState(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwAccounts.NodeMouseClick
        Dim Node As System.Windows.Forms.TreeNode
        Node = eventArgs.Node
        ' Trim of a missing Tag gives "", so nodes without a Tag (or no node) disable Remove.
        cmdRemove.Enabled = Node IsNot Nothing AndAlso Len(Trim(Node.Tag)) > 0
    End Sub
    Private Sub OnDomainServerNodeChecked(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles tvwCriteria1.AfterCheck
        Dim Node As System.Windows.Forms.TreeNode
        Node = eventArgs.Node
        If Node.Checked Then
            _checkedDomainCount = _checkedDomainCount + 1
        Else
            _checkedDomainCount = _checkedDomainCount - 1
        End If
        ' Unlike OnSelectedNodeChecked, the Cancel state is decided by UpdateCancelState.
        UpdateCancelState()
    End Sub
    Private Sub OnUserListNodeChecked(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles tvwCriteria2.AfterCheck
        Dim Node As System.Windows.Forms.TreeNode
        Node = eventArgs.Node
        If Node.Checked Then
            _checkedNodeCount = _checkedNodeCount + 1
        Else
            _checkedNodeCount = _checkedNodeCount - 1
        End If
        UpdateCancelState()
    End Sub
    Private Sub LoadDomainServers(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles tvwDomServers.AfterExpand
        Dim Node As System.Windows.Forms.TreeNode
        Node = eventArgs.Node
        ' A first child with the "torch" image marks a domain whose computers have not been
        ' loaded. Only then is the slow search run, with progress text shown on MainForm's msg
        ' label.
        If Node.FirstNode.ImageKey = "torch" Then
            My.Forms.MainForm.msg.Text = "Searching servers in '" & Node.Text & "' domain..."
            DatabaseHelper.FillTreeWithComputers(tvwDomServers, Node, False, "unchecked", "", True)
            System.Windows.Forms.Application.DoEvents()
            My.Forms.MainForm.msg.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' Navigation keys do not raise NodeMouseClick, so the flag is cleared for every key.
    ''' Enter and Space clear it before toggling.
    ''' </summary>
    Private Sub OnDomainServersKeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles tvwDomServers.KeyDown
        _navigatingWithKeys = False
    End Sub
    Private Sub OnDomainServersKeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles tvwDomServers.KeyPress
        ' Enter (13) or Space (32) toggles the selected node through ToggleDomainServerNode, using
        ' click arguments built from SelectedNode.
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        If KeyAscii = 13 Or KeyAscii = 32 Then
            KeyAscii = 0
            ' Clears the flag first so that ToggleDomainServerNode does not return early.
            _navigatingWithKeys = False
            ToggleDomainServerNode(tvwDomServers, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwDomServers.SelectedNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
        End If
        ' Setting KeyAscii to 0 marks the key as handled, so the TreeView does no default
        ' processing for Enter or Space.
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Selects the node and shows its report details exactly as a mouse click would.
    ''' </summary>
    Private Sub OnInputTreeAfterSelect(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles tvwInput.AfterCollapse
        Dim Node As System.Windows.Forms.TreeNode
        Node = eventArgs.Node
        tvwInput.SelectedNode = Node
        ShowReportNodeInfo(tvwInput, New System.Windows.Forms.TreeNodeMouseClickEventArgs(Node, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
    End Sub
    Private Sub LoadUserListServers(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles tvwUserListServers.AfterExpand
        Dim Node As System.Windows.Forms.TreeNode
        Node = eventArgs.Node
        If Node.FirstNode.ImageKey = "torch" Then
            My.Forms.MainForm.msg.Text = "Searching servers in '" & Node.Text & "' domain..."
            ' Computers are added with the "greencomputer" image, which OnUserListNodeMouseClick
            ' requires before it accepts a node as a server.
            DatabaseHelper.FillTreeWithComputers(tvwUserListServers, Node, False, "greencomputer", "", True)
            System.Windows.Forms.Application.DoEvents()
            My.Forms.MainForm.msg.Text = ""
        End If
    End Sub
    Private Sub OnUserListKeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles tvwUserListServers.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        _navigatingWithKeys = False
    End Sub
    Private Sub OnUserListKeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles tvwUserListServers.KeyPress
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        If KeyAscii = 13 Or KeyAscii = 32 Then
            KeyAscii = 0
            _navigatingWithKeys = False
            ' Routes Enter or Space through the mouse-click handler, so keyboard and mouse
            ' selection behave the same.
            OnUserListNodeMouseClick(tvwUserListServers, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwUserListServers.SelectedNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
        End If
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Single selection: clears the "dc" group in tvwSelected and adds the clicked node only if it
    ''' is a computer. At most one server stays selected. Resume Next skips errors such as a missing
    ''' "dc" node.
    ''' </summary>
    Private Sub OnUserListNodeMouseClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwUserListServers.NodeMouseClick
        Dim Node As System.Windows.Forms.TreeNode = eventArgs.Node
        On Error Resume Next
        ' When the flag is set, one click is swallowed and the flag is reset.
        If _navigatingWithKeys Then
            _navigatingWithKeys = False
            Exit Sub
        End If
        Err.Clear()
        DatabaseHelper.ClearChildNodes(tvwSelected, tvwSelected.Nodes("dc"))
        Err.Clear()
        If Node.ImageKey = "greencomputer" Then
            ' Key "DC" plus the computer name, with the name as the text.
            tvwSelected.Nodes("dc").Nodes.Add("DC" & Node.Name, Node.Name)
        End If
        ' Cancel is enabled only while a server sits under "dc".
        cmdCancel.Enabled = tvwSelected.Nodes("dc").GetNodeCount(False) > 0
    End Sub
    Private Sub LoadSharedFolderServers(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles tvwSharedFolderListServers.AfterExpand
        Dim Node As System.Windows.Forms.TreeNode
        Node = eventArgs.Node
        If Node.FirstNode.ImageKey = "torch" Then
            My.Forms.MainForm.msg.Text = "Searching servers in '" & Node.Text & "' domain..."
            DatabaseHelper.FillTreeWithComputers(tvwSharedFolderListServers, Node, False, "unchecked", "", True)
            System.Windows.Forms.Application.DoEvents()
            My.Forms.MainForm.msg.Text = ""
        End If
    End Sub
    Private Sub OnSharedFolderKeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles tvwSharedFolderListServers.KeyDown
        _navigatingWithKeys = False
    End Sub
    Private Sub OnSharedFolderKeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles tvwSharedFolderListServers.KeyPress
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        If KeyAscii = 13 Or KeyAscii = 32 Then
            KeyAscii = 0
            _navigatingWithKeys = False
            OnSharedFolderNodeMouseClick(tvwSharedFolderListServers, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwSharedFolderListServers.SelectedNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
        End If
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Multi-selection: each click flips a node's image and adds it to the "shares" group of
    ''' tvwSelected, or removes it by Name. Nodes whose images are not check images are ignored.
    ''' </summary>
    Private Sub OnSharedFolderNodeMouseClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwSharedFolderListServers.NodeMouseClick
        Dim Node As System.Windows.Forms.TreeNode = eventArgs.Node
        On Error Resume Next
        If _navigatingWithKeys Then
            _navigatingWithKeys = False
            Exit Sub
        End If
        If Node.ImageKey <> "unchecked" And Node.ImageKey <> "checked" Then Exit Sub
        Node.ImageKey = IIf(Node.ImageKey = "unchecked", "checked", "unchecked")
        Node.SelectedImageKey = Node.ImageKey
        If Node.ImageKey = "unchecked" Then
            tvwSelected.Nodes("shares").Nodes.RemoveByKey(Node.Name)
        ElseIf Node.ImageKey = "checked" Then
            tvwSelected.Nodes("shares").Nodes.Add(Node.Name, Node.Name)
        End If
        ' Cancel stays enabled while at least one share is listed.
        cmdCancel.Enabled = tvwSelected.Nodes("shares").GetNodeCount(False) > 0
    End Sub
    ''' <summary>
    ''' Toggles a node in tvwDomServers and keeps three counts: checked domains, checked servers
    ''' (_accountCount) and all checked items.
    ''' </summary>
    Private Sub ToggleDomainServerNode(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwDomServers.NodeMouseClick
        Dim lCount As Short
        Dim Node As System.Windows.Forms.TreeNode
        Node = eventArgs.Node
        If _navigatingWithKeys Then
            _navigatingWithKeys = False
            Exit Sub
        End If
        If Node.ImageKey <> "unchecked" And Node.ImageKey <> "checked" Then Exit Sub
        Node.ImageKey = IIf(Node.ImageKey = "unchecked", "checked", "unchecked")
        Node.SelectedImageKey = Node.ImageKey
        ' A leaf with a parent is a server. SetParentNode recalculates the parent's image from its
        ' children, and the domain count moves only if that image changed.
        If Node.GetNodeCount(False) = 0 And Not Node.Parent Is Nothing Then
            Dim strParentKey As String = Node.Parent.ImageKey
            _accountCount = _accountCount + IIf(Node.ImageKey = "checked", 1, -1)
            DatabaseHelper.SetParentNode(Node)
            If strParentKey <> Node.Parent.ImageKey Then
                lCount = IIf(Node.Parent.ImageKey = "unchecked", -1, 1)
                _selectedDomainCount = _selectedDomainCount + lCount
            End If
        Else
            ' A domain node counts itself once. SetChildNodes returns how many children it
            ' changed. For example, checking a domain with 3 servers where 3 are returned gives
            ' _selectedDomainCount +1, _accountCount +3 and _checkedItemCount +4.
            _selectedDomainCount = _selectedDomainCount + IIf(Node.ImageKey = "checked", 1, -1)
            lCount = IIf(Node.ImageKey = "checked", 1, -1) * DatabaseHelper.SetChildNodes(Node, Node.ImageKey = "checked")
            _accountCount = _accountCount + lCount
        End If
        ' For a server, lCount is ±1 when the parent flipped and 0 otherwise. So checking the last
        ' unchecked server of a domain adds 2, and checking any other server adds 1.
        _checkedItemCount = _checkedItemCount + IIf(Node.ImageKey = "checked", 1, -1) + lCount
        ' Saved for HandleServerOptionChecked to restore after switching options.
        _savedSelectedDomainCount = _selectedDomainCount
        _savedSelectedServerCount = _accountCount
        cmdCancel.Enabled = _checkedItemCount > 0
    End Sub
    ''' <summary>
    ''' A variant of ToggleDomainServerNode that takes the node directly. It updates the domain and
    ''' server counts only while optDomServers1 is checked.
    ''' </summary>
    Private Sub ToggleNodeCheckState(ByVal Node As System.Windows.Forms.TreeNode)
        Dim lCount As Short
        If _navigatingWithKeys Then Exit Sub
        If Node.ImageKey <> "unchecked" And Node.ImageKey <> "checked" Then Exit Sub
        Dim bToAdd As Boolean
        Dim iTotal As Short
        If Node.ImageKey = "unchecked" Then
            iTotal = 1
            Node.ImageKey = "checked"
        Else
            iTotal = -1
            Node.ImageKey = "unchecked"
        End If
        ' A childless node with a parent is treated as a server, and the parent's image is
        ' recalculated. Any other node pushes its state down to its children.
        If Node.GetNodeCount(False) = 0 And Not Node.Parent Is Nothing Then
            bToAdd = Node.Parent.ImageKey = "checked"
            DatabaseHelper.SetParentNode(Node)
        Else
            lCount = DatabaseHelper.SetChildNodes(Node, Node.ImageKey = "checked")
        End If
        If optDomServers1.Checked Then
            If Node.Parent Is Nothing Then
                _selectedDomainCount = _selectedDomainCount + iTotal
                If Node.ImageKey = "checked" Then
                    _accountCount = _accountCount + lCount
                Else
                    _accountCount = _accountCount - lCount
                End If
            Else
                _accountCount = _accountCount + iTotal
                ' Unchecking a server always subtracts one domain. Checking one adds a domain only
                ' if the parent is now fully checked.
                _selectedDomainCount = _selectedDomainCount + IIf(Node.ImageKey = "unchecked", iTotal, IIf(Node.Parent.ImageKey = "checked", 1, 0))
                lCount = 1
            End If
        End If
        _savedSelectedDomainCount = _selectedDomainCount
        _savedSelectedServerCount = _accountCount
        ' Checking adds iTotal + lCount and unchecking adds iTotal - lCount. For example,
        ' unchecking a domain when SetChildNodes returns 2 gives -1 - 2 = -3.
        If Node.ImageKey = "checked" Then
            _checkedItemCount = _checkedItemCount + iTotal + lCount
        Else
            _checkedItemCount = _checkedItemCount + iTotal - lCount
        End If
        cmdCancel.Enabled = _checkedItemCount > 0
    End Sub
    ''' <summary>
    ''' Double-clicking a report leaf moves straight to the next step. Double-clicking a category
    ''' only shows a hint and disables Cancel.
    ''' </summary>
    Private Sub UpdateDescriptionForSelection(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tvwInput.DoubleClick
        If tvwInput.SelectedNode.ImageKey = "Report" Then
            lblDescription.Text = Space(13) & tvwInput.SelectedNode.Text
            cmdCancel.Enabled = True
            GoToNextStep(cmdCancel, New System.EventArgs())
        Else
            lblDescription.Text = Space(13) & tvwInput.SelectedNode.Text & vbCrLf & "        ......Select any of the child reports to proceed"
            cmdCancel.Enabled = False
        End If
    End Sub
    Private Sub ShowReportNodeInfo(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwInput.NodeMouseClick
        Dim Node As System.Windows.Forms.TreeNode
        Dim lIndx As Short
        Node = eventArgs.Node
        tvwInput.SelectedNode = Node
        txtTitle.Text = Node.Text
        ' _pendingInit is true only when a node with a different Name from the previous one is
        ' chosen.
        If _lastSelectedName <> tvwInput.SelectedNode.Name Then
            _pendingInit = True
            _lastSelectedName = tvwInput.SelectedNode.Name
        Else
            _pendingInit = False
        End If
        ' Report keys look like "Report150", which becomes 150. Category nodes were added with an
        ' empty key, so lIndx stays 0 and they get 3 steps. A non-numeric remainder makes CShort
        ' raise an error.
        If Node.Name <> "" Then
            lIndx = CShort(Replace(Node.Name, "Report", ""))
        End If
        ' Maps the index to the total step count: below 100 gives 3, 101–199 gives 4, 201–220
        ' gives 3, and 221–299 gives 5. Exactly 100, exactly 200, and 300 or more give 2. For
        ' example, 150 gives 4 and 250 gives 5.
        If lIndx < 100 Then
            _lastStep = 3
        ElseIf lIndx > 100 And lIndx < 200 Then
            _lastStep = 4
        ElseIf lIndx > 200 And lIndx < 300 Then
            If lIndx > 220 Then
                _lastStep = 5
            Else
                _lastStep = 3
            End If
        Else
            _lastStep = 2
        End If
        lblInfo.Text = "Step " & CStr(_currentStep) & " of " & CStr(_lastStep)
        ' Leaves show their Tag description and enable Cancel. Categories show a prompt to pick a
        ' child report.
        If Node.ImageKey = "Report" Then
            lblDescription.Text = Space(13) & Node.Tag
            Me.Text = "Built-in Reports - " & Node.Text
            cmdCancel.Enabled = True
        Else
            lblDescription.Text = Space(13) & Node.Text & vbCrLf & "        ......Select any of the child reports to proceed"
            cmdCancel.Enabled = False
            Me.Text = "Built-in Reports"
        End If
    End Sub
End Class
End Namespace
