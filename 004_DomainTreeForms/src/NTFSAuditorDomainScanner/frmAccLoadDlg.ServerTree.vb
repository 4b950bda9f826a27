' Manages the server tree of the account-loading dialog and the account lists it fills. Expanding
' a domain node lists its computers, and expanding a "server" or "scanserver" node collects that
' machine's accounts and loads them into the list view. Before loading, the handler stores
' ServerName, ReferenceTreeNode and ISScanProfile, which OnProcessStarted reads when the status
' updater starts a load. Clicking a node flips its image between "unchecked1" and "checked1",
' pushes the state to children and parent, and enables OK only while a checked server-type node
' exists. The flags _nodeExpanded, _nodeCollapsed and _ignoreNodeClick pass state between the
' expand and click handlers so that one click can be ignored.
#Region " Imports"
Imports System.Data.OleDb
Imports System.Security.Principal
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Globalization.CultureInfo
Imports System.Data.SqlClient
Imports NTFSAuditorCommon
Imports Pelvera.Office.Application.UI
#End Region

Namespace NTFSAuditorDomainScanner
Partial Public Class frmAccLoadDlg
    Inherits System.Windows.Forms.Form

#Region " Declarations"
#Region " Constants"
#End Region
#Region " Node State"
#End Region
#Region " Membership Constants"

#End Region
#End Region
#Region "My Variables"
    'Ability to store the server name and associated tree node, which is required for adding the user list to save time.
#End Region
#Region "Node Click (Store the server name and its treenode)"

    ''' <summary>
    ''' Runs after any node in the server tree expands. It sets _nodeExpanded so that
    ''' ToggleNodeCheck ignores the next click on a node with a check image, and a click that comes
    ''' with an expansion therefore does not flip the check.
    ''' </summary>
    Private Sub EnumerateSelectedNode(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwUserListServers.AfterExpand
        Dim aNode As TreeNode
        aNode = e.Node
        _nodeCollapsed = False
        _nodeExpanded = True
        ' Nodes with the "net" image need no lookup, so the handler jumps straight to its end.
        If aNode.ImageKey = "net" Then GoTo JUMPTOSKIP

        ' A first child with the "torch" image marks a domain whose computers have not been listed
        ' yet. Expanding the domain fills it, and the caption shows progress meanwhile.
        If aNode.FirstNode.ImageKey = "torch" Then

            Me.Text = "Searching servers in '" & aNode.Text & "' domain..."

            FillTreeWithComputersEXForShares(tvwUserListServers, aNode, False, "unchecked", "", True)
            ' DoEvents lets the form repaint the new nodes before the caption is cleared.
            Application.DoEvents()
            Me.Text = ""

            ' When the domain is already checked, its Checked value is flipped and a click is
            ' simulated so ToggleNodeCheck reapplies the check state after the computers are
            ' added.
            If aNode.Checked = True Then
                If (aNode.Checked = True Or aNode.Checked = False) Then
                    ' ToggleNodeCheck returns at once while _ignoreNodeClick is set, so it is
                    ' cleared before the simulated click below.
                    _ignoreNodeClick = False
                    ' _nodeExpanded is lowered so the simulated click passes the guard in
                    ' ToggleNodeCheck. It is raised again afterwards so the real click that came
                    ' with the expansion is still ignored.
                    _nodeExpanded = False
                    aNode.Checked = IIf(aNode.Checked = True, False, True)
                    Call ToggleNodeCheck(tvwUserListServers, New TreeNodeMouseClickEventArgs(aNode, Windows.Forms.MouseButtons.None, 0, 0, 0))
                    _nodeExpanded = True
                End If

            End If

        End If

        ' A "server" node whose first child is the SHARE_TAG placeholder has not been loaded yet.
        ' The placeholder is removed before the accounts are fetched, so this runs once per node.
        If aNode.Tag = "server" And aNode.FirstNode.Tag = SHARE_TAG Then
            If aNode.Nodes.ContainsKey(SHARE_TAG) = True Then aNode.Nodes.Item(SHARE_TAG).Remove()
            Me.Text = "Searching shares inServers/Workstations '" & aNode.Text & "' ..."

            If aNode.Tag = "server" Then
                Dim computername As String
                computername = aNode.Text

                ' The parent is a DC_KEY or WK_KEY grouping node, so the domain name is taken from
                ' the grandparent. Servers under any other parent lose their placeholder but load
                ' nothing.
                If aNode.Parent Is Nothing = False Then
                    If aNode.Parent.Tag = DC_KEY Then
                        If aNode.Parent.Parent IsNot Nothing Then
                            Dim Domain As String
                            Domain = String.Empty
                            If Not aNode.Parent.Parent Is Nothing Then
                                Domain = aNode.Parent.Parent.Text
                            End If
                            ' Collect gathers the machine's data and logs errors to the file in
                            ' the current path. The fields set next let OnProcessStarted repeat
                            ' this load later, with ISScanProfile False marking a plain server
                            ' node.
                            Collect(computername, Domain, RetrieveDataFromConfiguration, mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True))
                            ServerName = computername
                            ReferenceTreeNode = aNode
                            ISScanProfile = False
                            ' Backend MDB stores results in the local ENUMERATION file; any
                            ' other backend uses a database named after this machine, e.g.
                            ' "NTFSSecurityAuditor-AUDIT01" on a machine called AUDIT01.
                            AddAllWksAccountsListToListView(aNode, computername, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, mGlob.CurrentPath(ENUMERATION, True), "NTFSSecurityAuditor-" & My.Computer.Name), False)
                        Else
                            ' This branch runs when the DC grouping node has no parent, so Domain
                            ' stays empty when it is passed to Collect.
                            Dim Domain As String
                            Domain = String.Empty
                            If Not aNode.Parent.Parent Is Nothing Then
                                Domain = aNode.Parent.Parent.Text
                            End If
                            Collect(computername, Domain, RetrieveDataFromConfiguration, mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True))
                            ServerName = computername
                            ReferenceTreeNode = aNode
                            ISScanProfile = False
                            AddAllWksAccountsListToListView(aNode, computername, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, mGlob.CurrentPath(ENUMERATION, True), "NTFSSecurityAuditor-" & My.Computer.Name), False)
                        End If
                    Else
                        ' Servers under the workstation group take the same path as domain
                        ' controllers and also load through the workstation account list.
                        If aNode.Parent.Tag = WK_KEY Then
                            Dim Domain As String
                            Domain = String.Empty
                            If Not aNode.Parent.Parent Is Nothing Then
                                Domain = aNode.Parent.Parent.Text
                            End If
                            Collect(computername, Domain, RetrieveDataFromConfiguration, mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True))
                            ServerName = computername
                            ReferenceTreeNode = aNode
                            ISScanProfile = False
                            AddAllWksAccountsListToListView(aNode, computername, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, mGlob.CurrentPath(ENUMERATION, True), "NTFSSecurityAuditor-" & My.Computer.Name), False)
                        End If
                    End If
                End If
            End If

            Application.DoEvents()
            Me.Text = ""
        End If

        ' "scanserver" nodes sit directly under their domain, so the domain comes from the parent
        ' rather than the grandparent. ISScanProfile is True for all of these loads.
        If aNode.Tag = "scanserver" Then

            ' The USER_TAG placeholder is dropped so the account nodes can replace it.
            If aNode.Nodes.ContainsKey(USER_TAG) = True Then aNode.Nodes.Item(USER_TAG).Remove()

            Me.Text = "Searching shares inServers/Workstations '" & aNode.Text & "' ..."

            If aNode.Tag = "scanserver" Then
                Dim computername As String
                computername = aNode.Text

                If aNode.Parent Is Nothing = False Then
                    ' Under a DC_KEY parent the domain-controller account loader runs, and every
                    ' other parent uses the workstation loader.
                    If aNode.Parent.Tag = DC_KEY Then
                        If aNode.Parent Is Nothing = False Then
                            Dim Domain As String
                            Domain = aNode.Parent.Text
                            ' Here ServerName is set before Collect runs, while the other branches
                            ' set it afterwards.
                            ServerName = computername

                            Collect(computername, Domain, RetrieveDataFromConfiguration, mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True))
                            ReferenceTreeNode = aNode
                            ISScanProfile = True

                            AddDCAllAccountsListToListView(aNode, computername, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, mGlob.CurrentPath(ENUMERATION, True), "NTFSSecurityAuditor-" & My.Computer.Name), True)
                        Else
                            Dim Domain As String
                            Domain = String.Empty
                            If Not aNode.Parent Is Nothing Then
                                Domain = aNode.Parent.Text
                            End If
                            Collect(computername, Domain, RetrieveDataFromConfiguration, mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True))
                            ServerName = computername
                            ReferenceTreeNode = aNode
                            ISScanProfile = True
                            AddAllWksAccountsListToListView(aNode, computername, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, mGlob.CurrentPath(ENUMERATION, True), "NTFSSecurityAuditor-" & My.Computer.Name), True)
                        End If
                    Else
                        If aNode.Parent.Tag = WK_KEY Then
                            Dim Domain As String
                            Domain = String.Empty
                            If Not aNode.Parent Is Nothing Then
                                Domain = aNode.Parent.Text
                            End If
                            Collect(computername, Domain, RetrieveDataFromConfiguration, mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True))
                            ServerName = computername
                            ReferenceTreeNode = aNode
                            ISScanProfile = True
                            AddAllWksAccountsListToListView(aNode, computername, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, mGlob.CurrentPath(ENUMERATION, True), "NTFSSecurityAuditor-" & My.Computer.Name), True)
                        Else
                            Dim Domain As String
                            Domain = String.Empty
                            If Not aNode.Parent Is Nothing Then
                                Domain = aNode.Parent.Text
                            End If
                            Collect(computername, Domain, RetrieveDataFromConfiguration, mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True))
                            ServerName = computername
                            ReferenceTreeNode = aNode
                            ISScanProfile = True
                            AddAllWksAccountsListToListView(aNode, computername, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, mGlob.CurrentPath(ENUMERATION, True), "NTFSSecurityAuditor-" & My.Computer.Name), True)
                        End If
                    End If

                End If
            End If

            ' When the node's tag also equals ROOT_SCAN, accounts are enumerated for every server
            ' node beneath it.
            If aNode.Tag = ROOT_SCAN Then
                TraverseEachServerNodeAndEnumerateUsers(aNode)
            End If

            Application.DoEvents()
            Me.Text = ""

        End If
JUMPTOSKIP:

    End Sub

#End Region
#Region " Node Check"

    ''' <summary>
    ''' Handles clicks on tree nodes. It toggles the check image, refreshes the OK button, walks
    ''' child and parent images, and keeps _checkedCount in step.
    ''' </summary>
    Private Sub ToggleNodeCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwUserListServers.NodeMouseClick
        Dim nodeCount As Short
        Dim aNode As TreeNode = e.Node
        ' Any runtime error in this handler is skipped, and execution carries on with the next
        ' statement.
        On Error Resume Next
        ' While _ignoreNodeClick is set, every click is discarded, including the click that
        ' EnumerateSelectedNode simulates.
        If _ignoreNodeClick Then
            Exit Sub
        End If

        ' Only nodes with a check image use the expand and collapse flags. The first click after
        ' an expansion or collapse clears both flags and changes nothing.
        If aNode.ImageKey = "unchecked1" Or aNode.ImageKey = "checked1" Then
            If _nodeExpanded Then
                _nodeExpanded = False
                _nodeCollapsed = False
                Exit Sub
            End If
            If _nodeCollapsed Then
                _nodeCollapsed = False
                _nodeExpanded = False
                Exit Sub
            End If
        End If

        ' Selecting the node first means the image changes below apply to the node that was
        ' clicked.
        tvwUserListServers.SelectedNode = aNode
        If aNode.ImageKey = "unchecked1" Then
            tvwUserListServers.SelectedNode.ImageKey = "checked1"
            tvwUserListServers.SelectedNode.SelectedImageKey = "checked1"
        ElseIf aNode.ImageKey = "checked1" Then
            tvwUserListServers.SelectedNode.ImageKey = "unchecked1"
            tvwUserListServers.SelectedNode.SelectedImageKey = "unchecked1"
        End If

        ' OK is enabled only while some checked node anywhere in the tree has a server-type tag.
        cmdOK.Enabled = HasCheckedServerNode()

        ' Checking a root scan node starts account enumeration for every server node it contains.
        If aNode.Tag = ROOT_SCAN And aNode.ImageKey = "checked1" Then
            TraverseEachServerNodeAndEnumerateUsers(aNode)
        End If

        ' For a leaf, the parent's image is recomputed and _checkedCount moves by one, following
        ' the Checked property rather than the image.
        If aNode.GetNodeCount(False) = 0 Then
            SetParentNodeChkImage(aNode)
            If aNode.Checked Then
                _checkedCount = _checkedCount + 1
            Else
                _checkedCount = _checkedCount - 1
            End If
        Else
            ' Server nodes copy their new state onto their direct children only. Only children in
            ' the opposite state change, and their SelectedImageKey is not touched.
            If aNode.Tag = "server" Or aNode.Tag = "scanserver" Then
                If aNode.ImageKey = "checked1" Then
                    If aNode.Nodes.Count > 0 Then
                        For Each childNode As TreeNode In aNode.Nodes
                            If childNode.ImageKey = "unchecked1" Then
                                childNode.ImageKey = "checked1"
                            End If
                        Next
                    End If
                ElseIf aNode.ImageKey = "unchecked1" Then
                    If aNode.Nodes.Count > 0 Then
                        For Each childNode As TreeNode In aNode.Nodes
                            If childNode.ImageKey = "checked1" Then
                                childNode.ImageKey = "unchecked1"
                            End If
                        Next
                    End If
                End If
            End If

            If aNode.Parent IsNot Nothing Then
                SetParentNodeChkImage(aNode)
            End If

            If aNode.Checked Then
                _checkedCount = _checkedCount + nodeCount
            Else
                _checkedCount = _checkedCount - nodeCount
            End If
        End If
    End Sub

    ''' <summary>
    ''' Searches every root node and its descendants, stopping at the first node that shows
    ''' "checked1" and has one of the server-type tags or a tag starting with the special prefix.
    ''' </summary>
    Private Function HasCheckedServerNode() As Boolean
        Dim found As Boolean
        For Each aNode As TreeNode In tvwUserListServers.Nodes
            Dim nodeTag As String = CStr(aNode.Tag)
            If aNode.ImageKey = "checked1" Then
                If aNode.Tag = "server" Or aNode.Tag = "scanserver" Or aNode.Tag = ROOT_SCAN Or aNode.Tag = "scanuserserver" Or nodeTag.StartsWith("*$^&@") Then
                    found = True
                    Exit For
                End If
            End If
            ' FindCheckedServer tests the root again and then recurses through its children. The
            ' ByRef flag ends the outer loop as soon as a match is found.
            FindCheckedServer(aNode, found)
            If found Then
                Exit For
            End If
        Next
        Return found
    End Function

    ''' <summary>
    ''' Does a depth-first search of one subtree using the same test as HasCheckedServerNode. It
    ''' reports a match through the ByRef found flag, which also stops the remaining sibling loops.
    ''' </summary>
    Private Sub FindCheckedServer(ByVal aNode As TreeNode, ByRef found As Boolean)
        Dim nodeTag As String = CStr(aNode.Tag)
        If aNode.ImageKey = "checked1" Then
            If aNode.Tag = "server" Or aNode.Tag = "scanserver" Or aNode.Tag = ROOT_SCAN Or aNode.Tag = "scanuserserver" Or nodeTag.StartsWith("*$^&@") Then
                found = True
                Exit Sub
            End If
        End If
        For Each childNode As TreeNode In aNode.Nodes
            FindCheckedServer(childNode, found)
            If found Then
                Exit For
            End If
        Next
    End Sub

#End Region
#Region " Manual Input"

    Public Sub ProcessManualUserServerInput(ByVal strServerName As String, ByVal blnIsRefresh As Boolean, ByVal ReferenceNode As TreeNode)
        ' Stripping "Report" from "Report255" leaves 255, which is above 220, so the block below
        ' always runs.
        Dim reportLimit As Short = CShort(Replace("Report255", "Report", ""))
        Dim serverList As List(Of String)
        If reportLimit > 220 Then
            serverList = New List(Of String)
            ' The list is new, so the server name is always added as its single entry.
            If Not serverList.Contains(strServerName) Then serverList.Add(strServerName)
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            System.Windows.Forms.Cursor.Current = Cursors.Default
        End If
    End Sub

    Public Sub AddAllItems()
        Try
        Catch ex As Exception
            ' Errors are logged from the Err object, tagged with MODULE_NAME and this method's
            ' name.
            mGlob.WriteToLog(Err().Number, Err().Description, MODULE_NAME, "AddAllItems")
        End Try
    End Sub

#End Region
#Region "Update Status"

    ''' <summary>
    ''' Runs when the status updater starts a process. Cancelling is turned off and a marquee bar is
    ''' shown, because the loads report no progress steps.
    ''' </summary>
    Private Sub OnProcessStarted(ByVal sender As Object, ByVal e As ProcessStartEventArgs) Handles objStatusUpdater.ProcessStart

        objStatusUpdater.CanCancel = False
        objStatusUpdater.MarqueeStyle = True

        Try
            Dim processName As String = e.ProcessName

            ' The process name picks the loader. It uses the server, node and scan flag that
            ' EnumerateSelectedNode stored last, and unknown names do nothing.
            If processName = "AddItems" Then
                AddAllItems()
            ElseIf processName = "AddAllDCAccounts" Then
                ' As in the expand handler, the MDB backend writes to the local ENUMERATION file
                ' and any other backend writes to a database named after this machine.
                AddDCAllAccountsListToListView(ReferenceTreeNode, ServerName, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, mGlob.CurrentPath(ENUMERATION, True), "NTFSSecurityAuditor-" & My.Computer.Name), ISScanProfile)
            ElseIf processName = "AddAllWKAccounts" Then
                AddAllWksAccountsListToListView(ReferenceTreeNode, ServerName, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, mGlob.CurrentPath(ENUMERATION, True), "NTFSSecurityAuditor-" & My.Computer.Name), ISScanProfile)
            End If
        Catch ex As Exception
            ' A failing loader is logged and not rethrown, so the status updater still returns
            ' normally.
            mGlob.WriteToLog(Err().Number, Err().Description, MODULE_NAME, "objStatusUpdater_ProcessStart")
        End Try
    End Sub

#End Region
#Region " Show Permissions"

    ''' <summary>
    ''' Copies the accounts of one ListView control to another without duplicate user names.
    ''' </summary>
    ''' <param name="sourceListView">source listview control</param>
    ''' <param name="targetListView">target listview control</param>
    ''' <remarks></remarks>
    Private Sub MergeListViewItems(ByRef sourceListView As ListView, ByRef targetListView As ListView)

        ' Holds each newly added target item while its second column is filled in.
        Dim listItm As New ListViewItem
        Dim listWklevel As String = String.Empty
        Dim listWklevelTag As String = String.Empty

        Try
            For Each lview As ListViewItem In sourceListView.Items
                ' Duplicates are found by comparing item text through ListItemPresent. A name
                ' already in the target is skipped, so repeated merges of the same source add
                ' nothing new.
                If ListItemPresent(targetListView, lview.Text) = False Then
                    ' The text is used as both key and caption, with no image key.
                    listItm = targetListView.Items.Add(lview.Text, lview.Text, "")
                    ' A newly added item carries only its own text as subitem 0, so this count is
                    ' normally 1 and the else branch runs.
                    If listItm.SubItems.Count > 2 Then
                        listWklevel = lview.SubItems(1).Text
                        listWklevelTag = lview.SubItems(1).Tag
                        listItm.SubItems.Item(0).Text = listWklevel
                        listItm.SubItems.Item(0).Tag = listWklevelTag
                    Else
                        ' The source's second column, with its Tag, is copied into position 1 so
                        ' the target row lines up with the source columns.
                        Dim lstSub As New ListViewItem.ListViewSubItem
                        listWklevel = lview.SubItems(1).Text
                        lstSub.Text = listWklevel
                        lstSub.Tag = lview.SubItems(1).Tag
                        listItm.SubItems.Insert(1, lstSub)
                    End If
                End If
            Next
        Catch ex As Exception
            ' Any failure stops the merge at the current item. Rows merged before it stay in the
            ' target, and the error is logged.
            mGlob.WriteToLog(Err().Number, Err().Description, MODULE_NAME, "AllSelectedEnumAccounts")
        End Try

    End Sub

#End Region
End Class
End Namespace
