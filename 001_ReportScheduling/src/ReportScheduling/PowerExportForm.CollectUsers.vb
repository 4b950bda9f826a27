' Collects checked tree nodes into this form's list views and manages those lists. Folder nodes go
' to lvwFolders with their subfolder settings, and account nodes go to lvwSelectedAccounts. The
' Collect entry points walk the tree's root nodes and pass each one to a recursive
' SearchSharesSubNodes routine. Those routines test a node's ImageKey for "checked1" and its Tag
' for the "*$^&@" marker before calling the Add helpers, which skip entries already listed. When
' blnIsCancelled is set, the walk still runs but no list entries are added. Each routine logs its
' exceptions through WriteToLog and swallows them.
Imports NTFSAuditorCommon

Namespace ReportScheduling
Partial Friend Class PowerExportForm
    Inherits System.Windows.Forms.Form

#Region " Property variables"
#End Region

#Region "Property Environment"
    ''' <summary>
    ''' Handles PresentNode and then each of its direct children, and recurses through
    ''' SearchSharesSubNodes for every child. Because of this, a child is seen both in this loop and
    ''' again as the node of the recursive call. The keyed checks on _sharedFolders and lvwFolders
    ''' keep it from being added twice.
    ''' </summary>
    Public Sub SearchSharesSubNodes23(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim strNodeName As String = String.Empty
        Dim strSharePath As String = String.Empty
        Dim blnIncludeSubFolders As Boolean = False
        Dim intSubFolderLevel As Integer = 0
        Try

            ' Only a node marked "checked1" whose Tag begins with the marker is recorded in
            ' _sharedFolders, and only when blnCollect is set.
            If Not PresentNode Is Nothing And PresentNode.ImageKey = "checked1" Then
                strSharePath = PresentNode.Tag
                If blnCollect Then
                    'This is for collect from header or shared folder levels
                    If Not String.IsNullOrEmpty(strSharePath) AndAlso strSharePath.StartsWith("*$^&@") Then
                        ' Setting SharedFolderName comes before the IncludeSubFolders and
                        ' SubFolderLevel reads, so those values belong to this folder.
                        Dim objSharedFolderInfo As New SharedFolderInfo
                        objSharedFolderInfo.SharedFolderName = PresentNode.Text
                        blnIncludeSubFolders = objSharedFolderInfo.IncludeSubFolders
                        intSubFolderLevel = objSharedFolderInfo.SubFolderLevel
                        ' _sharedFolders is keyed by the lower-cased node text. "Data" and "DATA"
                        ' therefore share one key, and only the first one seen is stored.
                        If _sharedFolders.Contains(LCase(PresentNode.Text)) = False Then
                            _sharedFolders.Add(objSharedFolderInfo, LCase(PresentNode.Text), Nothing, Nothing)
                        End If
                        objSharedFolderInfo = Nothing
                    End If
                End If
            End If
            Dim tmpNode As TreeNode
            ' This listing step is independent of blnCollect. A checked, marked node reaches
            ' lvwFolders whenever the walk is not cancelled.
            If PresentNode.ImageKey = "checked1" Then
                strNodeName = PresentNode.Tag
            End If
            If Not blnIsCancelled Then
                If Not String.IsNullOrEmpty(strNodeName) AndAlso strNodeName.StartsWith("*$^&@") Then
                    ' The server name is taken from a different ancestor depending on the
                    ' grandparent's Tag. If the grandparent's Tag is "WKC" or "DC", the name comes
                    ' from the great-grandparent's text; otherwise it comes from the grandparent's
                    ' own text. For example, with the chain server, WKC-tagged node, group,
                    ' folder, the folder is listed against the server's text.
                    If PresentNode.Parent.Parent.Tag = "WKC" Or PresentNode.Parent.Parent.Tag = "DC" Then
                        AddCollectedFolderToListView(lvwFolders, PresentNode.Text, PresentNode.Parent.Parent.Parent.Text)
                    Else
                        AddCollectedFolderToListView(lvwFolders, PresentNode.Text, PresentNode.Parent.Parent.Text)
                    End If
                End If
            End If

            ' Children repeat the same collect-and-list steps as PresentNode. strNodeName is
            ' cleared first, so an unchecked child does not reuse the previous child's tag.
            If PresentNode.Nodes.Count > 0 Then
                For Each tmpNode In PresentNode.Nodes
                    If Not tmpNode Is Nothing Then

                        strSharePath = String.Empty
                        strSharePath = tmpNode.Tag
                        If blnCollect Then
                            'This is used for collect from header or shared folders level
                            If Not String.IsNullOrEmpty(strSharePath) AndAlso strSharePath.StartsWith("*$^&@") Then
                                Dim objSharedFolderInfo As New SharedFolderInfo
                                objSharedFolderInfo.SharedFolderName = tmpNode.Text
                                blnIncludeSubFolders = objSharedFolderInfo.IncludeSubFolders
                                intSubFolderLevel = objSharedFolderInfo.SubFolderLevel
                                If _sharedFolders.Contains(LCase(tmpNode.Text)) = False Then
                                    _sharedFolders.Add(objSharedFolderInfo, LCase(tmpNode.Text), Nothing, Nothing)
                                End If
                                objSharedFolderInfo = Nothing
                            End If

                        End If


                        strNodeName = String.Empty
                        If tmpNode.ImageKey = "checked1" Then
                            strNodeName = tmpNode.Tag
                        End If
                        If Not blnIsCancelled Then
                            If Not String.IsNullOrEmpty(strNodeName) AndAlso strNodeName.StartsWith("*$^&@") Then
                                If tmpNode.Parent.Parent.Tag = "WKC" Or tmpNode.Parent.Parent.Tag = "DC" Then
                                    AddCollectedFolderToListView(lvwFolders, tmpNode.Text, tmpNode.Parent.Parent.Parent.Text)
                                Else
                                    AddCollectedFolderToListView(lvwFolders, tmpNode.Text, tmpNode.Parent.Parent.Text)
                                End If
                            End If
                        End If
                    End If


                    ' The recursive call runs for every child, including unchecked ones, so
                    ' checked nodes deeper in the tree are still reached.
                    SearchSharesSubNodes(tmpNode, blnIsCancelled, blnCollect)
                Next
            End If

            Exit Sub


        Catch ex As Exception
            ' Inside Catch, the Err object carries the caught exception's number and description.
            ' These are logged with a source tag and the routine name. Nothing is rethrown, so the
            ' caller carries on as if the walk had finished.
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "SearchSharesSubNodes")
        End Try
    End Sub
    ''' <summary>
    ''' Adds one folder row to the list view, keyed by the lower-cased folder name. Column 1 holds
    ''' the include-subfolders flag and column 2 holds the subfolder level.
    ''' </summary>
    Private Sub AddCollectedFolderToListView(ByRef lvwListView As ListView, ByRef strSharedFolder As String, ByVal strServerNode As String)
        Try

            Dim objLvwItem As ListViewItem
            Dim intSubLevel As Short
            Dim blnIncludeSub As Boolean
            Dim strComputerName As String = String.Empty
            If Not lvwListView Is Nothing Then
                Err.Clear()
                ' The ListView string indexer looks up by item key and returns Nothing when no
                ' item has that key. A folder already listed under any casing is therefore left as
                ' it is.
                objLvwItem = lvwListView.Items.Item(LCase(strSharedFolder))
                If objLvwItem Is Nothing Then
                    ' This Add overload takes key, text and image key, so strServerNode is used as
                    ' the image key. It is also stored in Tag.
                    objLvwItem = lvwListView.Items.Add(LCase(strSharedFolder), strSharedFolder, strServerNode)
                    objLvwItem.Tag = strServerNode
                    Dim objSharedFolderInfo As New SharedFolderInfo
                    Err.Clear()
                    objSharedFolderInfo.SharedFolderName = strSharedFolder
                    blnIncludeSub = objSharedFolderInfo.IncludeSubFolders
                    intSubLevel = objSharedFolderInfo.SubFolderLevel
                    objSharedFolderInfo = Nothing

                    ' A freshly added item has exactly one subitem, the item itself. The Insert
                    ' branches are therefore the ones that build columns 1 and 2.
                    If objLvwItem.SubItems.Count > 1 Then
                        objLvwItem.SubItems(0).Text = blnIncludeSub
                    Else
                        objLvwItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, blnIncludeSub))
                    End If
                    ' A SubFolderLevel of 0 is displayed as "All"; any other value is shown as its
                    ' number. For example, level 0 shows "All", while level 3 shows "3".
                    If intSubLevel = 0 Then
                        If objLvwItem.SubItems.Count > 2 Then
                            objLvwItem.SubItems(1).Text = "All"
                        Else
                            objLvwItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))

                        End If
                    Else
                        If objLvwItem.SubItems.Count > 2 Then
                            objLvwItem.SubItems(1).Text = CInt(intSubLevel)
                        Else
                            objLvwItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, CInt(intSubLevel)))
                        End If
                    End If
                    ' New rows start checked, so a collected folder is selected for export without
                    ' further user action.
                    objLvwItem.Checked = True

                End If
            End If
            Exit Sub

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "AddCollectedSharedFolderToListview")
        End Try
    End Sub
    ''' <summary>
    ''' This variant tests each root node's Checked box instead of its ImageKey. It lists a matching
    ''' root in lvwFolders with no server name, then walks the root's subtree with the account
    ''' routine.
    ''' </summary>
    Public Sub CollectSelectedUsers1(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        Dim strNodeName As String = String.Empty
        Dim strSharePath As String = String.Empty
        Dim blnIncludeSubFolders As Boolean = False
        Dim intSubFolderLevel As Integer = 0
        Dim tmpNode As TreeNode
        Try
            For Each tmpNode In trvShareFolder.Nodes
                If Not tmpNode Is Nothing And tmpNode.ImageKey = "checked1" Then
                    strSharePath = tmpNode.Tag
                End If
                ' strNodeName is only read inside this block, right after being set, so a value
                ' left over from an earlier root is never used.
                If tmpNode.Checked Then
                    strNodeName = tmpNode.Tag
                    If Not blnIsCanelled Then
                        If Not String.IsNullOrEmpty(strNodeName) AndAlso strNodeName.StartsWith("*$^&@") Then
                            AddCollectedFolderToListView(lvwFolders, tmpNode.Text, "")
                        End If
                    End If
                End If

                ' The subtree walk runs for every root, checked or not, so accounts under an
                ' unchecked root can still be collected.
                SearchSharesSubNodesUsers(tmpNode, blnIsCanelled, blnCollect)
            Next

            Exit Sub
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "CollectSelectedUsers")
        End Try
    End Sub
    ''' <summary>
    ''' Gathers checked account nodes from the root level of the tree into lvwSelectedAccounts, then
    ''' walks each root's subtree.
    ''' </summary>
    Public Sub CollectSelectedUsers(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        Dim strNodeName As String = String.Empty
        Dim strSharePath As String = String.Empty
        Dim blnIncludeSubFolders As Boolean = False
        Dim intSubFolderLevel As Integer = 0
        Dim tmpNode As TreeNode
        Dim strShare As String
        Try
            For Each tmpNode In trvShareFolder.Nodes
                ' Nodes tagged "server" or "scanserver" are excluded even when checked. Only tags
                ' carrying the marker are treated as accounts.
                If Not tmpNode Is Nothing And tmpNode.ImageKey = "checked1" And Not (tmpNode.Tag = "server" Or tmpNode.Tag = "scanserver") Then
                    strSharePath = tmpNode.Tag
                End If
                If tmpNode.ImageKey = "checked1" And Not (tmpNode.Tag = "server" Or tmpNode.Tag = "scanserver") Then
                    'Get the Shared name
                    strNodeName = tmpNode.Tag
                    ' If() turns a Nothing tag into an empty string before the marker is stripped.
                    ' For example, a tag made of the marker followed by " Sales " yields "Sales".
                    strShare = If(strNodeName, String.Empty).Replace("*$^&@", "").Trim
                    If Not blnIsCanelled Then
                        ' The length check lets a node with no tag pass through without being
                        ' added.
                        If Not String.IsNullOrEmpty(strNodeName) AndAlso strNodeName.StartsWith("*$^&@") Then
                            ' Root-level accounts have no parent node, so the domain is left empty.
                            AddCollectedUserToListView(lvwFolders, tmpNode.Text, strShare, "")
                        End If
                    End If
                End If
                ' Every root is walked, whether or not it was added itself.
                SearchSharesSubNodesUsers(tmpNode, blnIsCanelled, blnCollect)
            Next

            Exit Sub
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "CollectSelectedUsers")
        End Try
    End Sub
    ''' <summary>
    ''' Checks PresentNode first, then each direct child, using the parent node's text as the
    ''' domain. It then recurses into every child. A child is therefore examined both here and as
    ''' PresentNode of its own call. AddCollectedUserToListView drops the repeat.
    ''' </summary>
    Public Sub SearchSharesSubNodesUsers(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim strNodeName As String = String.Empty
        Dim strSharePath As String = String.Empty
        Dim blnIncludeSubFolders As Boolean = False
        Dim intSubFolderLevel As Integer = 0
        Try
            Dim tmpNode As TreeNode
            ' The same checked, non-server and marker tests as the root-level pass decide whether
            ' a node counts as an account.
            If Not PresentNode Is Nothing And PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strSharePath = PresentNode.Tag
            End If

            If PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then

                'Get the Shared name
                strNodeName = PresentNode.Tag
            End If

            Dim strShare As String

            ' The share text is derived for every node but is passed on only when the marker test
            ' below succeeds.
            strShare = If(strNodeName, String.Empty).Replace("*$^&@", "").Trim
            If Not blnIsCancelled Then
                If Not String.IsNullOrEmpty(strNodeName) AndAlso strNodeName.StartsWith("*$^&@") Then
                    ' The domain shown for an account is the text of the node directly above it.
                    AddCollectedUserToListView(lvwFolders, PresentNode.Text, strShare, PresentNode.Parent.Text)
                End If
            End If
            ' strNodeName is reset for each child, so an unchecked child never reuses the tag of
            ' the node before it.
            If PresentNode.Nodes.Count > 0 Then
                For Each tmpNode In PresentNode.Nodes
                    If Not tmpNode Is Nothing Then
                        strSharePath = String.Empty
                        strSharePath = tmpNode.Tag
                        strNodeName = String.Empty
                        If tmpNode.ImageKey = "checked1" And Not (tmpNode.Tag = "server" Or tmpNode.Tag = "scanserver") Then
                            'Get the Shared name
                            strNodeName = tmpNode.Tag
                            Dim StrShared As String
                            StrShared = If(strNodeName, String.Empty).Replace("*$^&@", "").Trim
                            If Not blnIsCancelled Then
                                If Not String.IsNullOrEmpty(strNodeName) AndAlso strNodeName.StartsWith("*$^&@") Then
                                    AddCollectedUserToListView(lvwFolders, tmpNode.Text, StrShared, tmpNode.Parent.Text)
                                End If
                            End If
                        End If
                    End If
                    ' Recursion continues into every child, so marked accounts at any depth are
                    ' reached.
                    SearchSharesSubNodesUsers(tmpNode, blnIsCancelled, blnCollect)
                Next
            End If

            Exit Sub


        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "SearchSharesSubNodesUsers")
        End Try
    End Sub
    ''' <summary>
    ''' Like CollectSelectedUsers, but it does not exclude "server" and "scanserver" tags. A checked
    ''' root with the marker is added with an empty domain.
    ''' </summary>
    Public Sub CollectSelectedUsers23(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        Dim strNodeName As String = String.Empty
        Dim strSharePath As String = String.Empty
        Dim blnIncludeSubFolders As Boolean = False
        Dim intSubFolderLevel As Integer = 0
        Dim tmpNode As TreeNode
        Dim strShare As String
        Try
            For Each tmpNode In trvShareFolder.Nodes
                If Not tmpNode Is Nothing And tmpNode.ImageKey = "checked1" Then
                    strSharePath = tmpNode.Tag
                End If
                If tmpNode.ImageKey = "checked1" Then
                    'Get the Shared name
                    strNodeName = tmpNode.Tag
                    ' The marker is removed and the result trimmed to leave the share text stored
                    ' with the account.
                    strShare = strNodeName.Replace("*$^&@", "").Trim
                    If Not blnIsCanelled Then
                        If Not String.IsNullOrEmpty(strNodeName) AndAlso strNodeName.StartsWith("*$^&@") Then
                            AddCollectedUserToListView(lvwFolders, tmpNode.Text, strShare, "")
                        End If
                    End If
                End If
                SearchSharesSubNodesUsers(tmpNode, blnIsCanelled, blnCollect)
            Next

            Exit Sub
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "CollectSelectedUsers")
        End Try
    End Sub
    ''' <summary>
    ''' Like SearchSharesSubNodesUsers, but the domain is taken from the grandparent node's text
    ''' instead of the parent's.
    ''' </summary>
    Public Sub SearchSharesSubNodesUsers23(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim strNodeName As String = String.Empty
        Dim strSharePath As String = String.Empty
        Dim blnIncludeSubFolders As Boolean = False
        Dim intSubFolderLevel As Integer = 0
        Try
            Dim tmpNode As TreeNode
            If Not PresentNode Is Nothing And PresentNode.ImageKey = "checked1" Then
                strSharePath = PresentNode.Tag
            End If

            If PresentNode.ImageKey = "checked1" Then

                'Get the Shared name
                strNodeName = PresentNode.Tag
            End If

            Dim strShare As String

            strShare = strNodeName.Replace("*$^&@", "").Trim
            If Not blnIsCancelled Then
                If Not String.IsNullOrEmpty(strNodeName) AndAlso strNodeName.StartsWith("*$^&@") Then
                    ' With the chain domain, group, account, the account is listed against the
                    ' domain's text.
                    AddCollectedUserToListView(lvwFolders, PresentNode.Text, strShare, PresentNode.Parent.Parent.Text)
                End If
            End If
            If PresentNode.Nodes.Count > 0 Then
                For Each tmpNode In PresentNode.Nodes
                    If Not tmpNode Is Nothing Then
                        strSharePath = String.Empty
                        strSharePath = tmpNode.Tag
                        strNodeName = String.Empty
                        If tmpNode.ImageKey = "checked1" Then
                            'Get the Shared name
                            strNodeName = tmpNode.Tag
                            Dim StrShared As String
                            StrShared = strNodeName.Replace("*$^&@", "").Trim
                            If Not blnIsCancelled Then
                                If Not String.IsNullOrEmpty(strNodeName) AndAlso strNodeName.StartsWith("*$^&@") Then
                                    AddCollectedUserToListView(lvwFolders, tmpNode.Text, StrShared, tmpNode.Parent.Parent.Text)
                                End If
                            End If
                        End If
                    End If
                    ' Deeper levels continue through SearchSharesSubNodesUsers, which takes the
                    ' domain from the parent node.
                    SearchSharesSubNodesUsers(tmpNode, blnIsCancelled, blnCollect)
                Next
            End If

            Exit Sub


        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "SearchSharesSubNodes")
        End Try
    End Sub
#End Region

#Region "Other functions"

    ''' <summary>
    ''' Works on lvwSelectedAccounts. It adds an account row through AddAccountItem only when
    ''' DatabaseHelper.ListItemPresent does not already report that name. Repeated visits from the
    ''' recursive walks therefore leave a single row.
    ''' </summary>
    Private Sub AddCollectedUserToListView(ByRef lvwListView As ListView, ByRef strFolder As String, ByRef strshare As String, ByVal strDomain As String)
        Try

            If Not DatabaseHelper.ListItemPresent(lvwSelectedAccounts, strFolder) Then
                AddAccountItem(lvwSelectedAccounts, strFolder, strshare, strDomain)

                ' After an add, the last row of lvwSelectedAccounts is selected.
                lvwSelectedAccounts.Items(lvwSelectedAccounts.Items.Count - 1).Selected = True
            End If

            Exit Sub

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "AddCollectedUsersToListview")
        End Try
    End Sub

    ''' <summary>
    ''' Removes the selected folders, then enables cmdNext only while at least one folder remains.
    ''' This keeps the next step unreachable with an empty list.
    ''' </summary>
    Private Sub OnRemoveFolderClick(ByVal e As Object, ByVal sender As System.EventArgs) Handles cmdRemove.Click
        RemoveListItem(lvwFolders)
        cmdNext.Enabled = lvwFolders.Items.Count > 0
    End Sub


    ''' <summary>
    ''' Removes all selected rows and moves the selection to a nearby row, so the user can keep
    ''' removing with the button. It also updates cmdRemove from lvwFolders.
    ''' </summary>
    Public Sub RemoveListItem(ByRef lvFolder As ListView)
        Dim selitemindex As Integer = 0
        Try
            If lvFolder.SelectedItems.Count > 0 Then
                Dim it As ListViewItem
                For Each it In lvFolder.SelectedItems
                    ' The index is read before removal. After the loop, selitemindex therefore
                    ' holds the position of the last selected row that was removed.
                    selitemindex = it.Index
                    lvFolder.Items.Remove(it)
                Next it

            End If
            If lvFolder.Items.Count > 0 Then
                ' Moves the selection to the row just above the removed position, or to the first
                ' row when the removed row was first. For example, with rows a, b, c, d and c
                ' removed (index 2), three rows remain and index 1, b, is selected. With a removed
                ' (index 0), the new first row b is selected.
                If selitemindex <> -1 Then
                    If selitemindex > lvFolder.Items.Count Then
                        lvFolder.Items(selitemindex).Selected = True
                    ElseIf selitemindex > 0 Then
                        lvFolder.Items(selitemindex - 1).Selected = True
                    ElseIf selitemindex = 0 Then
                        lvFolder.Items(0).Selected = True
                    Else
                        lvFolder.Items(lvFolder.Items.Count - 1).Selected = True
                    End If
                Else
                    lvFolder.Items(lvFolder.Items.Count - 1).Selected = True
                End If
            End If
            cmdRemove.Enabled = lvwFolders.Items.Count > 0
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "RemoveListItem")
            ' After a failure, the last row is selected if any rows remain, so the list still has
            ' a selection.
            If lvFolder.Items.Count > 0 Then
                lvFolder.Items(lvFolder.Items.Count - 1).Selected = True
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Removes the selected rows without setting a new selection, then updates cmdRemove from the
    ''' row count of lvwFolders.
    ''' </summary>
    Public Sub RemoveListItem_y(ByRef lvFolder As ListView)
        Try
            If lvFolder.SelectedItems.Count > 0 Then
                Dim lvItem As ListViewItem
                For Each lvItem In lvFolder.SelectedItems
                    lvFolder.Items.Remove(lvItem)
                Next lvItem
            End If
            cmdRemove.Enabled = lvwFolders.Items.Count > 0

            Exit Sub

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "RemoveListItem")
        End Try
    End Sub

    ''' <summary>
    ''' Loads the saved accounts for the chosen profile name into a dictionary keyed by string, with
    ''' a list of strings per key. It then hands that dictionary to AddAccountsFromProfile to fill
    ''' lvwSelectedAccounts.
    ''' </summary>
    Private Sub OnSavedProfileSelected(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cboSavedUserProfiiles.SelectedIndexChanged
        Dim dctUserAccounts As New Dictionary(Of String, List(Of String))

        Try


            ' The placeholder "--Select a Profile--" and an empty selection are both ignored, so
            ' choosing either one loads nothing.
            If Me.cboSavedUserProfiiles.Items.Count > 0 AndAlso (Me.cboSavedUserProfiiles.Text.ToString <> "--Select a Profile--" And Me.cboSavedUserProfiiles.Text.ToString <> "") Then
                DatabaseHelper.GetSavedUserAccounts(Me.cboSavedUserProfiiles.Text, dctUserAccounts)
                AddAccountsFromProfile(lvwSelectedAccounts, dctUserAccounts)
            End If
            ' The remove button state is refreshed even when no profile was loaded.
            UpdateRemoveButtonState()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "cboSavedUserProfiiles")
        End Try
    End Sub

    ''' <summary>
    ''' Passes the saved-profile combo to DatabaseHelper.CreateAccountProfile. This method has no
    ''' Handles clause, so it runs only where a handler is attached with AddHandler.
    ''' </summary>
    Private Sub OnCreateProfileClick(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs)
        DatabaseHelper.CreateAccountProfile(cboSavedUserProfiiles)
    End Sub


#End Region


End Class
End Namespace
