' Turns the check marks in the wizard's tree views into selections. Checked server nodes go into
' _dcServers or _sharePathMap, depending on the tag of their parent folder node. Checked share
' nodes go into the keyed _selectedItems collection and become rows in lvwFolders. Checked account
' nodes are handed to AddAccountToSelection. Each entry method walks the root nodes and calls a
' recursive helper, so some nodes are visited more than once, and keyed lookups stop repeated
' entries. Each method catches its own exceptions, logs them through mGlob.WriteToLog and returns,
' so a failure ends only the call that hit it.
Imports NTFSAuditorCommon

Namespace NTFSAUDITOR
Partial Public Class frmBRWizardForPermission
    Inherits System.Windows.Forms.Form

#Region " Variables"


#End Region
#Region " functions"

    ''' <summary>
    ''' Rebuilds both server dictionaries from the current check state of trvServers. arrServer,
    ''' strImageKey and objTreeNode are declared here; only objTreeNode is used, as the loop
    ''' variable.
    ''' </summary>
    Public Sub GetSelectedServers(ByRef trvServers As TreeView)
        Dim objTreeNode As TreeNode
        Dim strImageKey As String
        Dim arrServer() As String = Nothing
        strImageKey = String.Empty
        Try
            ''initializing variables

            _dcServers.Clear()
            ' Both maps are emptied first, so servers unchecked since the last call drop out and
            ' the maps mirror the tree exactly.
            _sharePathMap.Clear()


            ''Checking the node and its subnodes

            For Each objTreeNode In trvServers.Nodes
                ' A checked root is added here and then again inside SearchSubNodes, which
                ' re-tests the same node; the ContainsKey guards in
                ' AddSelecetedServerstoDictionary keep the second add from raising a duplicate-key
                ' error.
                If objTreeNode.Checked Then
                    ''Adding the selected nodes to dictionary
                    AddSelecetedServerstoDictionary(objTreeNode)
                End If
                ''Searching subnodes
                SearchSubNodes(objTreeNode)

            Next

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizardForPermission", "GetSelectedServers")
        End Try
    End Sub

    ''' <summary>
    ''' Only nodes whose Tag is "server" (any case) are taken. The parent's Tag picks the map and
    ''' the grandparent's Text supplies the domain. For example, a checked server under a "DC"
    ''' folder in domain node "CORP" becomes _dcServers entry server → "CORP".
    ''' </summary>
    Public Sub AddSelecetedServerstoDictionary(ByVal CurrentNode As TreeNode)
        Dim strImageType As String = String.Empty
        Dim strServerName As String = String.Empty
        Dim strDomainName As String = String.Empty
        Dim strMachineFolderName As String = String.Empty
        Try
            ''Add the nodes to the Dictionary for change owners process
            strImageType = CurrentNode.Tag
            If String.Equals("server", strImageType, StringComparison.InvariantCultureIgnoreCase) = True Then
                strServerName = CurrentNode.Text
                ' A root-level server has no parent, so it is skipped without being added to
                ' either map.
                If CurrentNode.Parent IsNot Nothing Then
                    strMachineFolderName = CurrentNode.Parent.Tag
                    ' This expects the parent folder to have a parent of its own. If it has none,
                    ' the Text access throws, the catch logs it, and the server is left out of
                    ' both maps.
                    strDomainName = CurrentNode.Parent.Parent.Text
                    ' Folder tags other than "DC" and "WKC" match neither branch, so those servers
                    ' are silently ignored.
                    If String.Equals(strMachineFolderName, "DC", StringComparison.InvariantCultureIgnoreCase) = True Then
                        ' The first domain recorded for a server name wins; a later node with the
                        ' same server text is not added and does not overwrite the earlier entry.
                        If Not _dcServers.ContainsKey(strServerName) Then
                            _dcServers.Add(strServerName, strDomainName)
                        End If
                    ElseIf String.Equals(strMachineFolderName, "WKC", StringComparison.InvariantCultureIgnoreCase) = True Then
                        If Not _sharePathMap.ContainsKey(strServerName) Then
                            _sharePathMap.Add(strServerName, strDomainName)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizardForPermission", "AddSelecetedSeverstoDictionary")
        End Try

    End Sub

    ''' <summary>
    ''' Depth-first walk under PresentNode. The node itself is tested, then each child is tested in
    ''' the loop, and then the recursive call tests that child again. The ContainsKey checks absorb
    ''' these repeat visits, so each server lands in a map once.
    ''' </summary>
    Public Sub SearchSubNodes(ByRef PresentNode As TreeNode)
        Dim aNode As TreeNode
        Try
            '' Checking whether the selected node is checked and adding it to Dictionary
            If PresentNode.Checked Then
                AddSelecetedServerstoDictionary(PresentNode)
            End If

            ''Check for Subnodes
            If PresentNode.Nodes.Count > 0 Then
                ' A failure while handling one child is caught and logged inside the recursive
                ' call, so the loop carries on with the remaining siblings.
                For Each aNode In PresentNode.Nodes
                    '' Checking whether the selected node is checked and adding it to Dictionary

                    If aNode.Checked Then
                        AddSelecetedServerstoDictionary(aNode)
                    End If
                    '' Recursive call to loops here
                    SearchSubNodes(aNode)
                Next
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizardForPermission", "SearchSubNodes")
        End Try
    End Sub

    ''' <summary>
    ''' Depth-first search that returns True as soon as any node at any depth is checked. An empty
    ''' tree, or a tree with nothing checked, returns False.
    ''' </summary>
    Private Function HasCheckedNode(ByRef trvWrkGroup As TreeView) As Boolean
        Dim blnIsChecked As Boolean = False
        Dim childNode As TreeNode
        For Each childNode In trvWrkGroup.Nodes
            If childNode.Checked Then
                blnIsChecked = True
                Exit For
            Else
                ' The flag is passed ByRef, so a hit deep in this subtree is visible here at once
                ' and ends the scan of later roots.
                ScanNodeForChecked(childNode, blnIsChecked)
                If blnIsChecked Then Exit For
            End If
        Next

        Return blnIsChecked
    End Function
    ''' <summary>
    ''' Sets the ByRef flag when parentNode or any node below it is checked. It stops descending as
    ''' soon as the flag is set, so no further siblings are scanned after a hit.
    ''' </summary>
    Private Sub ScanNodeForChecked(ByVal parentNode As TreeNode, ByRef blnIsChecked As Boolean)
        Dim childNode As TreeNode
        ''''''''''''''''''Loop through Child Nodes
        If parentNode.Checked = True Then
            blnIsChecked = True

        Else
            For Each childNode In parentNode.Nodes
                ScanNodeForChecked(childNode, blnIsChecked)
                If blnIsChecked Then Exit For

            Next
        End If
    End Sub

    ''' <summary>
    ''' Walks the root nodes of trvShareFolder. blnCollect controls whether checked shares are
    ''' recorded in _selectedItems, and blnIsCanelled = True suppresses adding rows to lvwFolders. A
    ''' node counts as selected when its ImageKey is "checked1", which this code uses instead of the
    ''' Checked property, and its Tag is not "server" or "scanserver".
    ''' </summary>
    Public Sub CollectSelectedShares(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        Dim objSelectedSharedFolderInfo As SharedFolderInfo
        Dim nodTree As TreeNode
        Dim strTag As String = String.Empty
        Dim blnIncludeSubFolders As Boolean = False
        Dim intSubFolderLevel As Integer = 0
        Dim strFolderName As String = String.Empty
        Try
            For Each nodTree In trvShareFolder.Nodes
                ''Collecting checked Folders from tag

                If nodTree IsNot Nothing And nodTree.ImageKey = "checked1" _
                    And Not (nodTree.Tag = "server" Or nodTree.Tag = "scanserver") Then
                    ''Getting Tag
                    strTag = nodTree.Tag
                    If blnCollect Then
                        ' At root level a share is collected only when its Tag is exactly
                        ' "#SHARE#". Deeper levels, handled in SearchSharesSubNodes, use the
                        ' marker prefix instead.
                        If Not String.IsNullOrEmpty(strTag) AndAlso strTag = "#SHARE#" Then
                            objSelectedSharedFolderInfo = New SharedFolderInfo
                            objSelectedSharedFolderInfo.SharedFolderName = nodTree.Text

                            blnIncludeSubFolders = objSelectedSharedFolderInfo.IncludeSubFolders

                            intSubFolderLevel = objSelectedSharedFolderInfo.SubFolderLevel
                            ' _selectedItems is keyed by the lowercased node text, so "Data" and
                            ' "DATA" count as one share, and the first one found is kept.
                            If _selectedItems.Contains(LCase(nodTree.Text)) = False Then
                                _selectedItems.Add(objSelectedSharedFolderInfo, LCase(nodTree.Text))

                            End If

                            objSelectedSharedFolderInfo = Nothing
                        End If
                    End If

                End If
                ''Adding selected sharefolders to listview
                If nodTree.ImageKey = "checked1" _
                    And Not (nodTree.Tag = "server" Or nodTree.Tag = "scanserver") Then
                    ' The list view path uses the same selection test but looks for the marker
                    ' prefix in the Tag, so a "#SHARE#" root is collected without getting a row
                    ' here.
                    strFolderName = nodTree.Tag
                    If blnIsCanelled = False Then
                        If Not String.IsNullOrEmpty(strFolderName) Then
                            If strFolderName.StartsWith("*$^&@") Then
                                Dim strfoldername1 As String
                                strfoldername1 = strFolderName.Replace("*$^&@", "").Trim()

                                ' The domain is read from the node two or three levels up. For
                                ' domain > "DC" folder > server > share, the share's grandparent
                                ' carries Tag "DC", so the great-grandparent "domain" is used. For
                                ' domain > server > share, the grandparent is the domain itself.
                                If nodTree.Parent.Parent.Tag = "WKC" Or nodTree.Parent.Parent.Tag = "DC" Then
                                    AddSharedFolderToListView(lvwFolders, nodTree.Text, nodTree.Parent.Parent.Parent.Text)
                                Else
                                    AddSharedFolderToListView(lvwFolders, nodTree.Text, nodTree.Parent.Parent.Text)

                                End If
                            End If
                        End If
                    End If
                End If
                ''Searching SubNodes for selected shared foleders
                SearchSharesSubNodes(nodTree, blnIsCanelled, blnCollect)

            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizardForPermission", "CollectSelectedShares")
        End Try
    End Sub

    ''' <summary>
    ''' Handles PresentNode itself, then each child inline, and then recurses into each child, where
    ''' that child is handled again as PresentNode. _selectedItems.Contains and the key lookup in
    ''' AddSharedFolderToListView keep these repeat visits from producing duplicates.
    ''' </summary>
    Public Sub SearchSharesSubNodes(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim aObjSharedNode As TreeNode
        Dim strTag As String = String.Empty
        Dim blnIncludeSubFolders As Boolean = False
        Dim intSubFolderLevel As Integer = 0
        Dim objSelectedSharedFolderInfo As SharedFolderInfo
        Dim strFoldername As String = String.Empty
        Try
            ''Collecting checked Folders from tag

            If PresentNode IsNot Nothing And PresentNode.ImageKey = "checked1" _
                And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                ''Getting Tag
                strTag = PresentNode.Tag
                If blnCollect Then
                    ' Below the root, a checked node is collected when its Tag starts with the
                    ' marker prefix rather than being "#SHARE#".
                    If Not String.IsNullOrEmpty(strTag) AndAlso strTag.StartsWith("*$^&@") Then
                        objSelectedSharedFolderInfo = New SharedFolderInfo
                        objSelectedSharedFolderInfo.SharedFolderName = PresentNode.Text

                        blnIncludeSubFolders = objSelectedSharedFolderInfo.IncludeSubFolders

                        intSubFolderLevel = objSelectedSharedFolderInfo.SubFolderLevel
                        If _selectedItems.Contains(LCase(PresentNode.Text)) = False Then
                            _selectedItems.Add(objSelectedSharedFolderInfo, LCase(PresentNode.Text))

                        End If

                        objSelectedSharedFolderInfo = Nothing
                    End If
                End If
            End If
            ''Adding selected sharefolders to listview
            If PresentNode.ImageKey = "checked1" _
                And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                ' strFoldername stays empty unless PresentNode passed the selection test, so the
                ' empty-string check below skips unselected nodes.
                strFoldername = PresentNode.Tag
            End If
            ''Adding selected sharefolders to listview
            If blnIsCancelled = False Then
                ' The parent walk in the branch below assumes the node sits at least two levels
                ' deep. A shallower node throws, and the catch logs it, which also skips this
                ' node's children.
                If Not String.IsNullOrEmpty(strFoldername) Then
                    If strFoldername.StartsWith("*$^&@") Then
                        If PresentNode.Parent.Parent.Tag = "WKC" Or PresentNode.Parent.Parent.Tag = "DC" Then
                            AddSharedFolderToListView(lvwFolders, PresentNode.Text, PresentNode.Parent.Parent.Parent.Text)
                        Else
                            AddSharedFolderToListView(lvwFolders, PresentNode.Text, PresentNode.Parent.Parent.Text)

                        End If

                    End If
                End If
            End If
            ''Checking for sub nodes for shared folders
            If PresentNode.Nodes.Count > 0 Then
                ' Each child is evaluated here with the same collect and list-view rules as
                ' PresentNode, and the recursive call below then descends into it.
                For Each aObjSharedNode In PresentNode.Nodes

                    If aObjSharedNode IsNot Nothing Then
                        strTag = String.Empty
                        strTag = aObjSharedNode.Tag
                        ' blnCollect is tested in the same condition as the selection test, so
                        ' children are collected only when collection was requested.
                        If blnCollect And aObjSharedNode.ImageKey = "checked1" And Not (aObjSharedNode.Tag = "server" Or aObjSharedNode.Tag = "scanserver") Then
                            If Not String.IsNullOrEmpty(strTag) AndAlso strTag.StartsWith("*$^&@") Then
                                objSelectedSharedFolderInfo = New SharedFolderInfo
                                objSelectedSharedFolderInfo.SharedFolderName = aObjSharedNode.Text

                                blnIncludeSubFolders = objSelectedSharedFolderInfo.IncludeSubFolders

                                intSubFolderLevel = objSelectedSharedFolderInfo.SubFolderLevel
                                If _selectedItems.Contains(LCase(aObjSharedNode.Text)) = False Then
                                    _selectedItems.Add(objSelectedSharedFolderInfo, LCase(aObjSharedNode.Text))

                                End If

                                objSelectedSharedFolderInfo = Nothing

                            End If
                        End If
                        '' Adding selected sharefolders to listview

                        strFoldername = String.Empty
                        ' strFoldername was reset just above, so a child that fails this test
                        ' cannot reuse the previous child's tag.
                        If aObjSharedNode.ImageKey = "checked1" _
                                        And Not (aObjSharedNode.Tag = "server" Or aObjSharedNode.Tag = "scanserver") Then
                            strFoldername = aObjSharedNode.Tag

                            If blnIsCancelled = False Then
                                ''Getting selected sharefolders
                                If Not String.IsNullOrEmpty(strFoldername) Then
                                    If strFoldername.StartsWith("*$^&@") Then
                                        ' The same domain rule applies: use the great-grandparent
                                        ' when the grandparent is a "WKC" or "DC" folder node, and
                                        ' otherwise use the grandparent.
                                        If aObjSharedNode.Parent.Parent.Tag = "WKC" Or aObjSharedNode.Parent.Parent.Tag = "DC" Then
                                            AddSharedFolderToListView(lvwFolders, aObjSharedNode.Text, aObjSharedNode.Parent.Parent.Parent.Text)
                                        Else
                                            AddSharedFolderToListView(lvwFolders, aObjSharedNode.Text, aObjSharedNode.Parent.Parent.Text)

                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ''Searching for sub nodes of the present source node
                    SearchSharesSubNodes(aObjSharedNode, blnIsCancelled, blnCollect)

                Next
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizardForPermission", "SearchSharesSubNodes")
        End Try
    End Sub

    ''' <summary>
    ''' Adds one row per share to lvwFolders, keyed by the lowercased folder name. If the key is
    ''' already present, nothing changes, so a share name already listed, even under another domain,
    ''' is not added again. Columns after the name hold the include-subfolders flag and the
    ''' subfolder level taken from a SharedFolderInfo built for that name.
    ''' </summary>
    Private Sub AddSharedFolderToListView(ByRef lvwFolders As ListView, ByRef strFolderName As String, ByVal strDomainName As String)
        ''Adding selected sharefolders to listview

        Try
            ''''''''''''''' Adding selected shared folders to the List view

            If Not lvwFolders Is Nothing Then
                ''Clearing the existing errors

                Err.Clear()
                Dim obListviewItem As ListViewItem
                ' The ListView string indexer returns Nothing when no item has this key, which is
                ' how an absent share is detected.
                obListviewItem = lvwFolders.Items(LCase(strFolderName))
                If obListviewItem Is Nothing Then
                    ' The third argument of this Add overload is the image key, so the domain name
                    ' goes in as the image key. It is also stored in Tag, where the domain can be
                    ' read back directly.
                    obListviewItem = lvwFolders.Items.Add(LCase(strFolderName), strFolderName, strDomainName)
                    ' Tag keeps the domain alongside the row, separate from the visible columns.
                    obListviewItem.Tag = strDomainName
                    Dim blnIncludeSubFolders As Boolean
                    Dim blnSubFolderLevels As Int16
                    ''setting values to the list view items
                    Err.Clear()
                    ' A SharedFolderInfo is created only to read IncludeSubFolders and
                    ' SubFolderLevel for this folder name, and is released straight afterwards.
                    Dim objSharedFolder As SharedFolderInfo = New SharedFolderInfo()
                    objSharedFolder.SharedFolderName = strFolderName
                    blnIncludeSubFolders = objSharedFolder.IncludeSubFolders
                    blnSubFolderLevels = objSharedFolder.SubFolderLevel
                    objSharedFolder = Nothing
                    ' A freshly added item has one subitem, its own text, so Count is 1 here and
                    ' the flag is inserted as column 1, shown as "True" or "False".
                    If obListviewItem.SubItems.Count > 1 Then
                        obListviewItem.SubItems.Item(0).Text = blnIncludeSubFolders
                    Else
                        obListviewItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, blnIncludeSubFolders))
                    End If

                    ' A subfolder level of 0 is shown as "All"; any other level is shown as its
                    ' number, so a level of 3 gives the columns name, flag, "3". The level is held
                    ' in an Int16, so a value outside that range throws and is logged.
                    If blnSubFolderLevels = 0 Then
                        If obListviewItem.SubItems.Count > 2 Then
                            obListviewItem.SubItems.Item(1).Text = "All"
                        Else
                            obListviewItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                        End If

                    Else
                        If obListviewItem.SubItems.Count > 2 Then
                            obListviewItem.SubItems.Item(1).Text = blnSubFolderLevels
                        Else
                            obListviewItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, blnSubFolderLevels))
                        End If
                    End If
                    ' The new row starts checked. Rows that already existed keep whatever check
                    ' state they had.
                    obListviewItem.Checked = True
                End If

            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizardForPermission", "AddCollectedSharedFolderToListview")
        End Try
    End Sub

    ''' <summary>
    ''' An account is taken when its node has ImageKey "checked1" and its tag begins with the marker
    ''' prefix. The prefix is removed and the rest trimmed before being passed on with the node
    ''' text. Root-level accounts have no parent node, so the domain is left empty.
    ''' blnCollect is only forwarded.
    ''' </summary>
    Public Sub CollectSelectedUsers(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        ' strTag, blnIncludeSubFolders and intSubFolderLevel are set or declared here but never
        ' read by this method.
        Dim nodTree As TreeNode
        Dim strTag As String = String.Empty
        Dim blnIncludeSubFolders As Boolean = False
        Dim intSubFolderLevel As Integer = 0
        Dim strUserName As String = String.Empty
        Dim strFoldername As String
        Try
            For Each nodTree In trvShareFolder.Nodes

                If nodTree IsNot Nothing And nodTree.ImageKey = "checked1" _
                     And Not (nodTree.Tag = "server" Or nodTree.Tag = "scanserver") Then
                    ''Getting Tag
                    strTag = nodTree.Tag

                End If

                ' Account nodes use the same "checked1" ImageKey selection test as shares.
                If nodTree.ImageKey = "checked1" _
                    And Not (nodTree.Tag = "server" Or nodTree.Tag = "scanserver") Then
                    strUserName = nodTree.Tag

                    ''Getting the username
                    strFoldername = If(strUserName, String.Empty).Replace("*$^&@", "").Trim()
                    If blnIsCanelled = False Then

                        ' A null or empty Tag ends the check here, so If(strUserName,
                        ' String.Empty) above only guards the Replace call.
                        If Not String.IsNullOrEmpty(strUserName) Then
                            If strUserName.StartsWith("*$^&@") Then
                                ''Adding selected User to listview control

                                AddAccountToSelection(lvwFolders, nodTree.Text, strFoldername, "")

                            End If
                        End If
                    End If
                End If

                ''Searching SubNodes for selected shared foleders
                SearchSharesSubNodesUsers(nodTree, blnIsCanelled, blnCollect)

            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizardForPermission", "CollectSelectedUsers")
        End Try
    End Sub

    ''' <summary>
    ''' Recursive account walk. PresentNode is tested first, then each child inline, and then the
    ''' call recurses into each child. As a result, a selected account below the root is passed to
    ''' AddAccountToSelection twice, once from its parent's loop and once as PresentNode. The domain
    ''' is always the immediate parent's Text.
    ''' </summary>
    Public Sub SearchSharesSubNodesUsers(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim aObjSharedNode As TreeNode
        Dim strTag As String = String.Empty
        Dim blnIncludeSubFolders As Boolean = False
        Dim intSubFolderLevel As Integer = 0
        Dim strUserName As String = String.Empty
        Dim strFoldername As String
        Try
            ''Collecting checked Folders from tag

            ''''''''Getting Tag
            If PresentNode IsNot Nothing And PresentNode.ImageKey = "checked1" _
                   And Not (PresentNode.Tag = "server") Then
                strTag = PresentNode.Tag
            End If
            ''Adding selected sharefolders to listview
            If PresentNode.ImageKey = "checked1" _
                And Not (PresentNode.Tag = "server") Then
                ' At this level only a "server" tag is excluded, whereas the child loop below
                ' excludes both "server" and "scanserver".
                strUserName = PresentNode.Tag
            End If
            ''Getting the username
            strFoldername = If(strUserName, String.Empty).Replace("*$^&@", "").Trim()
            ''Adding selected sharefolders to listview
            If blnIsCancelled = False Then
                ' For a root node, Parent is Nothing, so the Parent.Text access below throws once
                ' a root account qualifies. The error is logged, and that root's children are not
                ' walked.
                If Not String.IsNullOrEmpty(strUserName) Then
                    If strUserName.StartsWith("*$^&@") Then
                        ''Adding selected Folders to Listview control
                        AddAccountToSelection(lvwFolders, PresentNode.Text, strFoldername, PresentNode.Parent.Text)

                    End If
                End If
            End If
            ''Checking for sub nodes for shared folders
            If PresentNode.Nodes.Count > 0 Then
                ' Each child's values are recomputed from its own Tag, so values left over from
                ' PresentNode are not carried into the loop.
                For Each aObjSharedNode In PresentNode.Nodes

                    If aObjSharedNode IsNot Nothing Then
                        strTag = String.Empty
                        strTag = aObjSharedNode.Tag
                        ' Clearing strUserName per child stops an unselected child from being
                        ' treated as the previous selected one.
                        strUserName = String.Empty
                        If aObjSharedNode.ImageKey = "checked1" _
                                        And Not (aObjSharedNode.Tag = "server" Or aObjSharedNode.Tag = "scanserver") Then
                            ' For example, a tag made of the marker prefix followed by " acct1 "
                            ' becomes "acct1" after the prefix is removed and the result is
                            ' trimmed.
                            strUserName = aObjSharedNode.Tag
                            strFoldername = If(strUserName, String.Empty).Replace("*$^&@", "").Trim()
                            If blnIsCancelled = False Then
                                ''Adding selected folders to listview
                                If Not String.IsNullOrEmpty(strUserName) Then
                                    If strUserName.StartsWith("*$^&@") Then
                                        ' The domain passed on is the child's parent text, which
                                        ' is the same node as PresentNode.
                                        AddAccountToSelection(lvwFolders, aObjSharedNode.Text, strFoldername, aObjSharedNode.Parent.Text)
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ''Searching for sub nodes of the present source node
                    SearchSharesSubNodesUsers(aObjSharedNode, blnIsCancelled, blnCollect)

                Next
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizardForPermission", "SearchSharesSubNodesUsers")
        End Try
    End Sub

    ''' <summary>
    ''' Builds a row keyed by the lowercased name, in the same way as AddSharedFolderToListView. The
    ''' one difference is that the domain is used only as the image key and is not copied into Tag.
    ''' </summary>
    Private Sub AddUserToListView(ByRef lvwFolders As ListView, ByRef strFolderName As String, ByVal strDomainName As String)
        '''''''''Adding selected users to listview

        Try
            ''''''''''''''' Adding selected shared folders to the List view

            If Not lvwFolders Is Nothing Then
                ''Clearing the existing errors

                Err.Clear()
                Dim obListviewItem As ListViewItem
                obListviewItem = lvwFolders.Items(LCase(strFolderName))
                If obListviewItem Is Nothing Then
                    ' The domain passed here becomes the row's image key through this Add
                    ' overload.
                    obListviewItem = lvwFolders.Items.Add(LCase(strFolderName), strFolderName, strDomainName)
                    Dim blnIncludeSubFolders As Boolean
                    Dim blnSubFolderLevels As Int16
                    ''setting values to the list view items
                    Err.Clear()

                    ''Setting the values for shared folder properties
                    Dim objSharedFolder As SharedFolderInfo = New SharedFolderInfo()
                    objSharedFolder.SharedFolderName = strFolderName

                    blnIncludeSubFolders = objSharedFolder.IncludeSubFolders
                    blnSubFolderLevels = objSharedFolder.SubFolderLevel
                    objSharedFolder = Nothing  ''Destroying collected object

                    ' The new row has only its own subitem, so the flag goes into column 1 and the
                    ' level, or "All" for 0, into column 2.
                    If obListviewItem.SubItems.Count > 1 Then
                        obListviewItem.SubItems.Item(0).Text = blnIncludeSubFolders
                    Else
                        obListviewItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, blnIncludeSubFolders))
                    End If

                    If blnSubFolderLevels = 0 Then
                        If obListviewItem.SubItems.Count > 2 Then
                            obListviewItem.SubItems.Item(1).Text = "All"
                        Else
                            obListviewItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                        End If

                    Else
                        If obListviewItem.SubItems.Count > 2 Then
                            obListviewItem.SubItems.Item(1).Text = blnSubFolderLevels
                        Else
                            obListviewItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, blnSubFolderLevels))
                        End If
                    End If

                    ''Checking the collected list
                    obListviewItem.Checked = True

                End If

            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizardForPermission", "AddCollectedUsersToListview")
        End Try
    End Sub


#End Region

End Class
End Namespace
