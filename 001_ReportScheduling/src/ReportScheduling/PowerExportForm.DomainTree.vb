' Handles the server tree on the export form and gathers the shares a user has marked in a share
' tree. Key presses and clicks on tvwUserListServers both go through HandleTreeNodeClick. That
' method sets cmdNext from AnyNodeChecked, and a True _isInitialized2 makes it skip one call.
' SelectExistingInputs and SelectExistingDomains read the SelectedDC and SelectedWk dictionaries:
' the first checks matching server nodes in the tree, the second merges the dictionary values into
' a list. The CollectSelectedShares routines walk a share tree from its roots and recurse through
' SearchSharesSubNodes. They add marked share nodes to the _sharedFolders collection, keyed by
' lower-case name, and list them in lvwFolders through AddCollectedFolderToListView.
Imports Microsoft.VisualBasic.Compatibility
Imports NTFSAuditorCommon

Namespace ReportScheduling
Partial Friend Class PowerExportForm
    Inherits System.Windows.Forms.Form

    'Other declarations

#Region "event handelling"
    ''' <summary>
    ''' Enter (13) or Space (32) on the server tree is turned into a click on the selected node, and
    ''' the key is then swallowed by setting KeyChar to Chr(0) and Handled to True. Other keys keep
    ''' their own code in KeyAscii, so KeyChar is rewritten with the same character and input is
    ''' unchanged.
    ''' </summary>
    Private Sub HandleTreeKeyPress(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles tvwUserListServers.KeyPress
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        If KeyAscii = System.Windows.Forms.Keys.Return Or KeyAscii = System.Windows.Forms.Keys.Space Then
            KeyAscii = 0
            ' Clearing the skip-once flag first stops the simulated click below from taking
            ' HandleTreeNodeClick's early exit.
            _isInitialized2 = False
            ' The synthetic event carries no mouse button and zero coordinates; the handler's
            ' outcome depends only on the flag and on optSelectServer, not on the node passed.
            HandleTreeNodeClick(tvwUserListServers, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwUserListServers.SelectedNode, Windows.Forms.MouseButtons.None, 0, 0, 0))
        End If
        eventArgs.KeyChar = Chr(KeyAscii)
        ' Handled = True stops the tree from processing the swallowed Enter or Space any further.
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Records in _isEditMode whether the right button alone was pressed. Dividing MouseButtons by
    ''' &amp;H100000 maps Left (&amp;H100000) to 1 and Right (&amp;H200000) to 2, so only a lone
    ''' right press gives 2. Left plus Right (&amp;H300000) gives 3 and leaves _isEditMode False.
    ''' </summary>
    Private Sub TrackRightButtonState(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles tvwUserListServers.MouseDown
        Dim Button As Short = eventArgs.Button \ &H100000
        ' Integer division of ModifierKeys by &H10000 maps Shift to 1, Control to 2 and Alt to 4,
        ' the VB6-style shift mask.
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        ' Coordinates are converted from pixels to twips, the unit used by the VB6 compatibility
        ' layer.
        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim Y As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        _isEditMode = (Button = 2)
    End Sub

    ''' <summary>
    ''' Shared by real clicks, the key handler and ExpandOrUncheckNodeByName. A True _isInitialized2
    ''' acts as a one-shot skip: it is reset and the call returns without touching cmdNext.
    ''' Otherwise, while optSelectServer is selected, cmdNext follows AnyNodeChecked over the whole
    ''' server tree.
    ''' </summary>
    Private Sub HandleTreeNodeClick(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwUserListServers.NodeMouseClick
        Dim selectedNode As TreeNode
        selectedNode = eventArgs.Node
        ' From here on, any runtime error continues with the next statement instead of propagating
        ' out of the event handler.
        On Error Resume Next
        If _isInitialized2 Then
            _isInitialized2 = False
            Exit Sub
        End If
        Err.Clear()
        ' When optSelectServer is not selected, cmdNext keeps whatever state it had.
        If optSelectServer.Checked Then
            cmdNext.Enabled = AnyNodeChecked(tvwUserListServers)
        End If
    End Sub

    ''' <summary>
    ''' Fills the server tree with domains when cmdAddDomain is clicked, but only in ActiveDirectory
    ''' enumeration mode; in any other mode the click does nothing.
    ''' </summary>
    Private Sub LoadDomainsIntoTree(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAddDomain.Click
        If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then 'Computer
            Dim strDomainPath As String = ""
            Dim blnIsFQDN As Boolean = False
            ADConnectionManager.GetBindingOptions(strDomainPath, blnIsFQDN, Nothing)
            ' The tree is filled through DatabaseHelper.FillTreeWithDomains with the "computers"
            ' argument.
            DatabaseHelper.FillTreeWithDomains(tvwUserListServers, False, False, "computers", True)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Merges the values (not the keys) of SelectedDC, then SelectedWk, into DomainsList, appending
    ''' each value not already present and keeping existing entries. List.Contains compares exactly,
    ''' so 'Corp' and 'corp' would both be kept. Example: SelectedDC {srv1: corp} and SelectedWk
    ''' {wk1: corp, wk2: lab} with an empty list give [corp, lab].
    ''' </summary>
    Public Sub SelectExistingDomains(ByRef DomainsList As List(Of String))
        Try
            Dim strKey As String
            Dim strDCValue As String = String.Empty
            For Each strKey In SelectedDC.Keys
                strDCValue = String.Empty
                ' TryGetValue cannot miss, because strKey comes from the same dictionary's Keys.
                SelectedDC.TryGetValue(strKey, strDCValue)
                If Not DomainsList.Contains(strDCValue) Then
                    DomainsList.Add(strDCValue)
                End If
            Next

            Dim strKey2 As String
            Dim strWkValue As String = String.Empty
            For Each strKey2 In SelectedWk.Keys
                strWkValue = String.Empty
                SelectedWk.TryGetValue(strKey2, strWkValue)
                If Not DomainsList.Contains(strWkValue) Then
                    DomainsList.Add(strWkValue)
                End If
            Next

        Catch ex As Exception
            ' Inside a Catch block VB fills the Err object from the exception, so its number and
            ' description are what get logged; values merged before the failure stay in
            ' DomainsList.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "SelectExistingDomains")
        End Try
    End Sub

    ''' <summary>
    ''' Depth-first search for the first node tagged "server" whose text equals ctrl exactly; that
    ''' node is checked and True is returned. With duplicate names only the earliest in tree order
    ''' is checked. Returns False and changes nothing when there is no match.
    ''' </summary>
    Private Function CheckServerNode(ByVal ctrl As String, ByRef tv As System.Windows.Forms.TreeView) As Boolean
        Dim blnFound As Boolean = False
        'for each node in the existinginputs treeview
        Dim childNode As TreeNode
        For Each childNode In tv.Nodes
            If childNode.Tag = "server" And childNode.Text = ctrl Then
                childNode.Checked = True
                blnFound = True
                Exit For
            End If
            ' blnFound is passed ByRef so the recursion can report a hit and end this loop.
            Call CheckNodeRecursive(ctrl, childNode, blnFound)
            If blnFound Then
                Exit For
            End If
        Next
        Return blnFound
    End Function

    ''' <summary>
    ''' Checks Presentnode if it matches, otherwise descends into its children in order. pFound is
    ''' shared by all recursive calls: once any call sets it, every loop up the stack exits, and a
    ''' matching node's own children are never visited.
    ''' </summary>
    Private Sub CheckNodeRecursive(ByVal ctrl As String, ByVal Presentnode As TreeNode, ByRef pFound As Boolean)
        'for each child node
        Dim selectedNode As TreeNode
        If Presentnode.Text = ctrl And Presentnode.Tag = "server" Then
            Presentnode.Checked = True
            pFound = True
        Else
            For Each selectedNode In Presentnode.Nodes
                Call CheckNodeRecursive(ctrl, selectedNode, pFound)
                If pFound Then
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Restores an earlier selection by checking the server node for each key of SelectedDC, then
    ''' each key of SelectedWk; it only has an effect once tvwUserListServers is populated. Keys
    ''' with no matching server node are skipped silently, since CheckServerNode's result is
    ''' ignored. An exception stops the remaining keys and is only logged.
    ''' </summary>
    Public Sub SelectExistingInputs()
        Try
            Dim strKey As String
            For Each strKey In SelectedDC.Keys
                CheckServerNode(strKey, tvwUserListServers)
            Next
            For Each strKey In SelectedWk.Keys
                CheckServerNode(strKey, tvwUserListServers)
            Next

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "SelectExistingInputs")
        End Try
    End Sub

    ''' <summary>
    ''' Looks only at top-level nodes, walking siblings from Nodes(0) via NextNode. The first node
    ''' whose text equals nodeName is expanded. When uncheck is True it is instead unchecked and
    ''' passed through HandleTreeNodeClick, so cmdNext is re-evaluated. The tree must hold at least
    ''' one root node, since Nodes.Item(0) throws on an empty collection.
    ''' </summary>
    Private Sub ExpandOrUncheckNodeByName(ByRef nodeName As String, Optional ByRef uncheck As Boolean = False)
        Dim continueSearch As Boolean
        Dim currentNode As System.Windows.Forms.TreeNode
        currentNode = tvwUserListServers.Nodes.Item(0)
        continueSearch = True
        While continueSearch And Not currentNode Is Nothing
            If currentNode.Text = nodeName Then
                If Not uncheck Then
                    currentNode.Expand()
                Else
                    currentNode.Checked = False
                    HandleTreeNodeClick(tvwUserListServers, New System.Windows.Forms.TreeNodeMouseClickEventArgs(currentNode, Windows.Forms.MouseButtons.None, 0, 0, 0))
                End If
                continueSearch = False
            End If
            ' NextNode is Nothing after the last sibling, which ends the loop when no name
            ' matched.
            currentNode = currentNode.NextNode
        End While
    End Sub

    ''' <summary>
    ''' Walks the root nodes of trvShareFolder. When blnCollect is True, a root whose ImageKey is
    ''' "checked1" and whose tag is exactly "#SHARE#" is added to _sharedFolders. Unless
    ''' blnIsCanelled is True, a root whose Checked property is set and whose tag starts with the
    ''' marker prefix is listed in lvwFolders. Every root, marked or not, is then passed to
    ''' SearchSharesSubNodes.
    ''' </summary>
    Public Sub CollectSelectedShares_org(ByRef trvShareFolder As System.Windows.Forms.TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        Dim strPath As String = String.Empty
        Dim strTag As String = String.Empty
        Dim blnIncludeSubFolders As Boolean = False
        Dim lngSubFolderLevel As Integer = 0
        Dim objSharedFolder As SharedFolderInfo
        Try
            With trvShareFolder
                Dim PresentNode As System.Windows.Forms.TreeNode
                For Each PresentNode In .Nodes
                    If Not PresentNode Is Nothing And PresentNode.ImageKey = "checked1" Then
                        strTag = PresentNode.Tag
                        If blnCollect Then
                            If Not String.IsNullOrEmpty(strTag) AndAlso strTag = "#SHARE#" Then
                                objSharedFolder = New NTFSAuditorCommon.SharedFolderInfo
                                objSharedFolder.SharedFolderName = PresentNode.Text
                                blnIncludeSubFolders = objSharedFolder.IncludeSubFolders
                                lngSubFolderLevel = objSharedFolder.SubFolderLevel
                                ' The key is the lower-cased node text, so 'Data' and 'DATA' give
                                ' one entry; the Contains test avoids the error Collection.Add
                                ' raises on a duplicate key.
                                If Not _sharedFolders.Contains(LCase(PresentNode.Text)) Then
                                    _sharedFolders.Add(objSharedFolder, LCase(PresentNode.Text))
                                End If
                                objSharedFolder = Nothing
                            End If
                        End If
                    End If
                    If PresentNode.Checked Then
                        strPath = PresentNode.Tag
                        'Share
                        If blnIsCanelled = False Then
                            If Not String.IsNullOrEmpty(strPath) Then
                                If strPath.StartsWith("*$^&@") Then
                                    ' The second argument is the share node's text, the third its
                                    ' grandparent's text.
                                    AddCollectedFolderToListView(lvwFolders, PresentNode.Text, PresentNode.Parent.Parent.Text)

                                End If
                            End If
                        End If
                    End If
                    ' Recursion goes to SearchSharesSubNodes, with its server and scanserver
                    ' exclusions, not to SearchSharesSubNodes_org.
                    SearchSharesSubNodes(PresentNode, blnIsCanelled, blnCollect)

                Next
            End With
        Catch ex As Exception
            ' One exception ends the loop over the remaining roots; only the log entry records it.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "CollectSelectedShares")
        End Try
    End Sub

    ''' <summary>
    ''' Handles one node and its direct children, then recurses into each child. Marking is read
    ''' only from ImageKey "checked1". A marked node whose tag starts with the marker prefix is
    ''' collected when blnCollect is True. Unless blnIsCancelled is True, it is also listed in
    ''' lvwFolders under its grandparent's text.
    ''' </summary>
    Public Sub SearchSharesSubNodes_org(ByRef PresentNode As System.Windows.Forms.TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim strSharePath As String = String.Empty
        Dim strTag As String = String.Empty
        Dim blnIncludeSubFolders As Boolean = False
        Dim lngSubFolderLevel As Integer = 0
        Dim objSharedFolder As SharedFolderInfo
        Try
            If Not PresentNode Is Nothing And PresentNode.ImageKey = "checked1" Then
                strTag = PresentNode.Tag
                If blnCollect Then
                    If Not String.IsNullOrEmpty(strTag) AndAlso strTag.StartsWith("*$^&@") Then
                        objSharedFolder = New NTFSAuditorCommon.SharedFolderInfo
                        objSharedFolder.SharedFolderName = PresentNode.Text
                        blnIncludeSubFolders = objSharedFolder.IncludeSubFolders
                        lngSubFolderLevel = objSharedFolder.SubFolderLevel
                        If Not _sharedFolders.Contains(LCase(PresentNode.Text)) Then
                            _sharedFolders.Add(objSharedFolder, LCase(PresentNode.Text))
                        End If
                        objSharedFolder = Nothing

                    End If

                End If
            End If
            ' strSharePath stays empty for unmarked nodes, which skips the list-view step below.
            If PresentNode.ImageKey = "checked1" Then
                strSharePath = PresentNode.Tag
            End If

            'Share
            If blnIsCancelled = False Then
                If Not String.IsNullOrEmpty(strSharePath) Then
                    If strSharePath.StartsWith("*$^&@") Then
                        AddCollectedFolderToListView(lvwFolders, PresentNode.Text, PresentNode.Parent.Parent.Text)
                    End If
                End If
            End If
            If PresentNode.Nodes.Count > 0 Then
                Dim selectedNode As TreeNode
                ' Each child is examined here and again as PresentNode in its own recursive call;
                ' the key check keeps _sharedFolders to one entry per name.
                For Each selectedNode In PresentNode.Nodes
                    If Not selectedNode Is Nothing Then
                        strTag = String.Empty
                        strTag = selectedNode.Tag
                        If blnCollect Then
                            If Not String.IsNullOrEmpty(strTag) AndAlso strTag.StartsWith("*$^&@") Then
                                objSharedFolder = New NTFSAuditorCommon.SharedFolderInfo
                                objSharedFolder.SharedFolderName = selectedNode.Text
                                blnIncludeSubFolders = objSharedFolder.IncludeSubFolders
                                lngSubFolderLevel = objSharedFolder.SubFolderLevel
                                If Not _sharedFolders.Contains(LCase(selectedNode.Text)) Then
                                    _sharedFolders.Add(objSharedFolder, LCase(selectedNode.Text))
                                End If
                                objSharedFolder = Nothing

                            End If

                        End If
                        strSharePath = String.Empty
                        If selectedNode.ImageKey = "checked1" Then
                            strSharePath = selectedNode.Tag
                            'Share
                            If blnIsCancelled = False Then
                                If Not String.IsNullOrEmpty(strSharePath) Then
                                    If strSharePath.StartsWith("*$^&@") Then
                                        AddCollectedFolderToListView(lvwFolders, selectedNode.Text, selectedNode.Parent.Parent.Text)
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' The recursive call goes to SearchSharesSubNodes, so deeper levels follow
                    ' that routine's rules rather than this one's.
                    SearchSharesSubNodes(selectedNode, blnIsCancelled, blnCollect)
                Next
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "SearchSharesSubNodes")
        End Try
    End Sub

    ''' <summary>
    ''' Same root-level walk as CollectSelectedShares_org, with two differences. Nodes tagged
    ''' "server" or "scanserver" are never collected or listed. The list-view test reads ImageKey
    ''' "checked1" instead of the Checked property. Roots need the exact "#SHARE#" tag to be
    ''' collected, while deeper levels match the marker prefix in SearchSharesSubNodes.
    ''' </summary>
    Public Sub CollectSelectedShares(ByRef trvShareFolder As System.Windows.Forms.TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        Dim strPath As String = String.Empty
        Dim strTag As String = String.Empty
        Dim blnIncludeSubFolders As Boolean = False
        Dim lngSubFolderLevel As Integer = 0
        Dim objSharedFolder As SharedFolderInfo
        Try
            With trvShareFolder
                Dim PresentNode As System.Windows.Forms.TreeNode
                For Each PresentNode In .Nodes
                    If Not PresentNode Is Nothing And PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                        strTag = PresentNode.Tag
                        If blnCollect Then
                            If Not String.IsNullOrEmpty(strTag) AndAlso strTag = "#SHARE#" Then
                                objSharedFolder = New NTFSAuditorCommon.SharedFolderInfo
                                objSharedFolder.SharedFolderName = PresentNode.Text
                                blnIncludeSubFolders = objSharedFolder.IncludeSubFolders
                                lngSubFolderLevel = objSharedFolder.SubFolderLevel
                                If Not _sharedFolders.Contains(LCase(PresentNode.Text)) Then
                                    _sharedFolders.Add(objSharedFolder, LCase(PresentNode.Text))
                                End If
                                objSharedFolder = Nothing
                            End If
                        End If
                    End If
                    If PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                        strPath = PresentNode.Tag
                        'Share
                        If blnIsCanelled = False Then
                            If Not String.IsNullOrEmpty(strPath) Then
                                If strPath.StartsWith("*$^&@") Then
                                    Dim strTempPath As String = strPath.Replace("*$^&@", "").Trim()
                                    ' When the grandparent is tagged "WKC" or "DC", the name
                                    ' passed comes from the great-grandparent, otherwise from the
                                    ' grandparent. Example: for Top > Group(tag DC) > Mid > Share,
                                    ' Top's text is passed; with an untagged Group, Group's text
                                    ' is passed.
                                    If PresentNode.Parent.Parent.Tag = "WKC" Or PresentNode.Parent.Parent.Tag = "DC" Then
                                        AddCollectedFolderToListView(lvwFolders, PresentNode.Text, PresentNode.Parent.Parent.Parent.Text)
                                    Else
                                        AddCollectedFolderToListView(lvwFolders, PresentNode.Text, PresentNode.Parent.Parent.Text)
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' Called for every root, marked or not, so marked nodes under an unmarked root
                    ' are still found.
                    SearchSharesSubNodes(PresentNode, blnIsCanelled, blnCollect)

                Next
            End With
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "CollectSelectedShares")
        End Try
    End Sub

    ''' <summary>
    ''' Processes one node, then each direct child, then recurses into every child. Each call has
    ''' its own Try, so an exception ends only the level where it occurs, after logging. A node
    ''' counts as marked when its ImageKey is "checked1" and its tag is neither "server" nor
    ''' "scanserver". Marked nodes with a marker-prefixed tag are collected when blnCollect is True
    ''' and listed when blnIsCancelled is False.
    ''' </summary>
    Public Sub SearchSharesSubNodes(ByRef PresentNode As System.Windows.Forms.TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim strSharePath As String = String.Empty
        Dim strTag As String = String.Empty
        Dim blnIncludeSubFolders As Boolean = False
        Dim lngSubFolderLevel As Integer = 0
        Dim objSharedFolder As SharedFolderInfo
        Try
            If Not PresentNode Is Nothing And PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strTag = PresentNode.Tag
                If blnCollect Then
                    If Not String.IsNullOrEmpty(strTag) AndAlso strTag.StartsWith("*$^&@") Then
                        objSharedFolder = New NTFSAuditorCommon.SharedFolderInfo
                        objSharedFolder.SharedFolderName = PresentNode.Text
                        blnIncludeSubFolders = objSharedFolder.IncludeSubFolders
                        lngSubFolderLevel = objSharedFolder.SubFolderLevel
                        If Not _sharedFolders.Contains(LCase(PresentNode.Text)) Then
                            _sharedFolders.Add(objSharedFolder, LCase(PresentNode.Text))
                        End If
                        objSharedFolder = Nothing

                    End If

                End If
            End If
            If PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strSharePath = PresentNode.Tag
            End If

            'Share
            If blnIsCancelled = False Then
                If Not String.IsNullOrEmpty(strSharePath) Then
                    If strSharePath.StartsWith("*$^&@") Then
                        ' The "WKC"/"DC" grandparent test picks the owner level the same way as
                        ' CollectSelectedShares.
                        If PresentNode.Parent.Parent.Tag = "WKC" Or PresentNode.Parent.Parent.Tag = "DC" Then
                            AddCollectedFolderToListView(lvwFolders, PresentNode.Text, PresentNode.Parent.Parent.Parent.Text)
                        Else
                            AddCollectedFolderToListView(lvwFolders, PresentNode.Text, PresentNode.Parent.Parent.Text)
                        End If
                    End If
                End If
            End If
            If PresentNode.Nodes.Count > 0 Then
                Dim selectedNode As TreeNode
                For Each selectedNode In PresentNode.Nodes
                    If Not selectedNode Is Nothing Then
                        strTag = String.Empty
                        strTag = selectedNode.Tag
                        ' Unlike SearchSharesSubNodes_org, a child is collected only when it is
                        ' itself marked and is not a server-type node.
                        If blnCollect And selectedNode.ImageKey = "checked1" And Not (selectedNode.Tag = "server" Or selectedNode.Tag = "scanserver") Then
                            If Not String.IsNullOrEmpty(strTag) AndAlso strTag.StartsWith("*$^&@") Then
                                objSharedFolder = New NTFSAuditorCommon.SharedFolderInfo
                                objSharedFolder.SharedFolderName = selectedNode.Text
                                blnIncludeSubFolders = objSharedFolder.IncludeSubFolders
                                lngSubFolderLevel = objSharedFolder.SubFolderLevel
                                If Not _sharedFolders.Contains(LCase(selectedNode.Text)) Then
                                    _sharedFolders.Add(objSharedFolder, LCase(selectedNode.Text))
                                End If
                                objSharedFolder = Nothing

                            End If

                        End If
                        ' Reset for each child so a path left from the previous sibling is never
                        ' reused.
                        strSharePath = String.Empty
                        If selectedNode.ImageKey = "checked1" And Not (selectedNode.Tag = "server" Or selectedNode.Tag = "scanserver") Then
                            strSharePath = selectedNode.Tag
                            'Share
                            If blnIsCancelled = False Then
                                If Not String.IsNullOrEmpty(strSharePath) Then
                                    If strSharePath.StartsWith("*$^&@") Then
                                        If selectedNode.Parent.Parent.Tag = "WKC" Or selectedNode.Parent.Parent.Tag = "DC" Then
                                            AddCollectedFolderToListView(lvwFolders, selectedNode.Text, selectedNode.Parent.Parent.Parent.Text)
                                        Else
                                            AddCollectedFolderToListView(lvwFolders, selectedNode.Text, selectedNode.Parent.Parent.Text)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' Runs for every child, including unmarked ones, so marked descendants below
                    ' an unmarked node are still reached.
                    SearchSharesSubNodes(selectedNode, blnIsCancelled, blnCollect)
                Next
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "SearchSharesSubNodes")
        End Try
    End Sub

    ''' <summary>
    ''' Same as CollectSelectedShares except that the root-level tests do not exclude "server" or
    ''' "scanserver" tags. The subtree walk through SearchSharesSubNodes still excludes them.
    ''' </summary>
    Public Sub CollectSelectedShares23(ByRef trvShareFolder As System.Windows.Forms.TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        Dim strPath As String = String.Empty
        Dim strTag As String = String.Empty
        Dim blnIncludeSubFolders As Boolean = False
        Dim lngSubFolderLevel As Integer = 0
        Dim objSharedFolder As SharedFolderInfo
        Try
            With trvShareFolder
                Dim PresentNode As System.Windows.Forms.TreeNode
                For Each PresentNode In .Nodes
                    If Not PresentNode Is Nothing And PresentNode.ImageKey = "checked1" Then
                        strTag = PresentNode.Tag
                        If blnCollect Then
                            If Not String.IsNullOrEmpty(strTag) AndAlso strTag = "#SHARE#" Then
                                objSharedFolder = New NTFSAuditorCommon.SharedFolderInfo
                                objSharedFolder.SharedFolderName = PresentNode.Text
                                blnIncludeSubFolders = objSharedFolder.IncludeSubFolders
                                lngSubFolderLevel = objSharedFolder.SubFolderLevel
                                If Not _sharedFolders.Contains(LCase(PresentNode.Text)) Then
                                    _sharedFolders.Add(objSharedFolder, LCase(PresentNode.Text))
                                End If
                                objSharedFolder = Nothing
                            End If
                        End If
                    End If
                    If PresentNode.ImageKey = "checked1" Then
                        strPath = PresentNode.Tag
                        'Share
                        If blnIsCanelled = False Then
                            If Not String.IsNullOrEmpty(strPath) Then
                                If strPath.StartsWith("*$^&@") Then
                                    Dim strTempPath As String = strPath.Replace("*$^&@", "").Trim()
                                    ' The owner name is chosen by the grandparent's "WKC"/"DC" tag
                                    ' exactly as in CollectSelectedShares.
                                    If PresentNode.Parent.Parent.Tag = "WKC" Or PresentNode.Parent.Parent.Tag = "DC" Then
                                        AddCollectedFolderToListView(lvwFolders, PresentNode.Text, PresentNode.Parent.Parent.Parent.Text)
                                    Else
                                        AddCollectedFolderToListView(lvwFolders, PresentNode.Text, PresentNode.Parent.Parent.Text)
                                    End If
                                End If
                            End If
                        End If
                    End If
                    SearchSharesSubNodes(PresentNode, blnIsCanelled, blnCollect)

                Next
            End With
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "CollectSelectedShares")
        End Try
    End Sub

End Class
End Namespace
