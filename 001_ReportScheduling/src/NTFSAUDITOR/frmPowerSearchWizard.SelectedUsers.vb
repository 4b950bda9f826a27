' Walks the nodes of a share or account TreeView and copies the selected ones into the wizard's
' lvwFolders list. For share nodes it also records each share in _sharedFolders, keyed by its
' lowercase name. The Collect* methods loop over the top-level nodes, then pass each one to
' SearchSharesSubNodes or SearchSharesSubNodesUsers; the Search* methods check one node and its
' direct children before passing each child on. A node counts as selected by its "checked1" image
' or its Checked flag, and only tags starting with the *$^&@ marker are listed; blnIsCanelled
' blocks listing but not registration. Option Strict Off is what lets the Object Tag values be
' assigned and compared as strings and the Boolean and Short options be written into sub-item
' text.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic
Imports System
Imports System.Windows.Forms
Imports NTFSAuditorCommon

Namespace NTFSAUDITOR
Partial Public Class frmPowerSearchWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Loops over the top-level nodes of trvShareFolder. For each node it may register a share in
    ''' _sharedFolders, may add a row to lvwFolders, and then calls SearchSharesSubNodes on it.
    ''' Registration needs blnCollect, the "checked1" image and the exact tag "#SHARE#". The list
    ''' row needs the node's Checked flag, blnIsCanelled False and a tag starting with *$^&amp;@.
    ''' </summary>
    Public Sub CollectSelectedShares_t(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        Dim objSharedFolderDetails As SharedFolderInfo
        Dim strSelectednode As String = String.Empty
        Dim strNodeName As String = String.Empty
        Dim booIncludeSubfolders As Boolean = False
        Dim iSubFolderlevel As Integer = 0
        Try
            For Each objNode As TreeNode In trvShareFolder.Nodes
                ' Registration reads selection from the "checked1" image, not from the Checked
                ' checkbox state used further down, so the two tests can disagree for the same
                ' node.
                If Not objNode Is Nothing And objNode.ImageKey = "checked1" Then
                    strNodeName = objNode.Tag
                    ' Get subfolder options for All Shares even though the All Shares node is not selected
                    If blnCollect AndAlso Not String.IsNullOrEmpty(strNodeName) AndAlso strNodeName = "#SHARE#" Then
                        ' The SharedFolderInfo is named from the node text before its
                        ' IncludeSubFolders and SubFolderLevel options are read.
                        objSharedFolderDetails = New SharedFolderInfo
                        objSharedFolderDetails.SharedFolderName = objNode.Text ' The name of the shared folder 

                        ' The option 'Include Subfolders' used by the user from the OptionsForm available when adding the shared folder
                        booIncludeSubfolders = objSharedFolderDetails.IncludeSubFolders ' Get include subfolders options for the shared folder

                        ' The option 'SubFolderLevel' used by the user from the optionsform available when adding the shared folder
                        iSubFolderlevel = objSharedFolderDetails.SubFolderLevel ' Get sub folder level options for the shared folder
                        ' Add the collected information in the shared folder collection.
                        ' The name of the shared folder is used as the key for uniquely identify
                        If _sharedFolders.Contains(LCase(objNode.Text)) = False Then
                            ' Keys are lowercased, so "Data" and "DATA" share one entry and only
                            ' the first one seen is kept; the Contains test stops a repeat visit
                            ' from adding the same key twice.
                            _sharedFolders.Add(objSharedFolderDetails, LCase(objNode.Text))
                        End If
                        objSharedFolderDetails = Nothing
                    End If
                End If


                ' Listing uses the TreeView checkbox (Checked), unlike the image test used for
                ' registration above.
                If objNode.Checked Then
                    strSelectednode = objNode.Tag
                    If Not (blnIsCanelled) Then
                        If Not String.IsNullOrEmpty(strSelectednode) AndAlso strSelectednode.StartsWith("*$^&@") Then

                            Dim strFinalef As String = strSelectednode.Replace("*$^&@", "").Trim
                            ' The owner name comes from the grandparent, or from the
                            ' great-grandparent when the grandparent is tagged "WKC" or "DC". For
                            ' example, under Root > A (tag "DC") > B > Share, the text of Root is
                            ' passed. A top-level node has no Parent, so a listed top-level node
                            ' raises here and the Catch ends the loop.
                            If objNode.Parent.Parent.Tag = "WKC" Or objNode.Parent.Parent.Tag = "DC" Then
                                AddCollectedFolderToList(lvwFolders, objNode.Text, objNode.Parent.Parent.Parent.Text)
                            Else
                                AddCollectedFolderToList(lvwFolders, objNode.Text, objNode.Parent.Parent.Text)
                            End If
                        End If
                    End If
                End If

                ' Called for every top-level node, whether or not it matched either test above.
                SearchSharesSubNodes(objNode, blnIsCanelled, blnCollect)
            Next

        Catch ex As System.Exception
            ' The Try wraps the whole loop, so after a logged exception the nodes that follow are
            ' not visited.
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "CollectSelectedShares")
        End Try
    End Sub
    ''' <summary>
    ''' Handles one node and its direct children, then calls SearchSharesSubNodes on each child.
    ''' Unlike the root loop, both registration and listing here key off the *$^&amp;@ tag prefix
    ''' rather than "#SHARE#". Listing uses the "checked1" image rather than the Checked flag. The
    ''' lowercase-key checks in _sharedFolders and in AddCollectedFolderToList keep a name from
    ''' being added twice.
    ''' </summary>
    Public Sub SearchSharesSubNodes_t(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim objSharedFolderDetails As SharedFolderInfo
        Dim strSelectednode As String = String.Empty
        Dim strNodeName As String = String.Empty
        Dim booIncludeSubfolders As Boolean = False
        Dim iSubFolderlevel As Integer = 0
        Try
            ' Search the sub nodes
            If Not PresentNode Is Nothing And PresentNode.ImageKey = "checked1" Then
                strNodeName = PresentNode.Tag
                ' Get subfolder options for All Shares even though the All Shares node is not selected
                If blnCollect AndAlso Not String.IsNullOrEmpty(strNodeName) AndAlso strNodeName.StartsWith("*$^&@") Then
                    objSharedFolderDetails = New SharedFolderInfo
                    objSharedFolderDetails.SharedFolderName = PresentNode.Text ' The name of the shared folder 

                    ' The option 'Include Subfolders' used by the user from the OptionsForm available when adding the shared folder
                    booIncludeSubfolders = objSharedFolderDetails.IncludeSubFolders ' Get include subfolders options for the shared folder

                    ' The option 'SubFolderLevel' used by the user from the optionsform available when adding the shared folder
                    iSubFolderlevel = objSharedFolderDetails.SubFolderLevel ' Get sub folder level options for the shared folder
                    ' Add the collected information in the shared folder collection.
                    ' The name of the shared folder is used as the key for uniquely identify
                    If _sharedFolders.Contains(LCase(PresentNode.Text)) = False Then
                        _sharedFolders.Add(objSharedFolderDetails, LCase(PresentNode.Text))
                    End If
                    objSharedFolderDetails = Nothing
                End If
            End If

            ' strSelectednode stays empty unless this node shows the "checked1" image, so the
            ' prefix test below then fails and nothing is listed.
            If (PresentNode.ImageKey = "checked1") Then
                strSelectednode = PresentNode.Tag
            End If

            If Not (blnIsCancelled) Then
                If Not String.IsNullOrEmpty(strSelectednode) AndAlso strSelectednode.StartsWith("*$^&@") Then

                    ' This follows the same owner-name rule as the root loop: the
                    ' great-grandparent's text under a "WKC" or "DC" grandparent, otherwise the
                    ' grandparent's text.
                    If (PresentNode.Parent.Parent.Tag = "WKC") Or (PresentNode.Parent.Parent.Tag = "DC") Then
                        AddCollectedFolderToList(lvwFolders, PresentNode.Text, PresentNode.Parent.Parent.Parent.Text)
                    Else
                        AddCollectedFolderToList(lvwFolders, PresentNode.Text, PresentNode.Parent.Parent.Text)
                    End If

                End If

            End If

            ' Children are examined here directly, in addition to being passed to
            ' SearchSharesSubNodes below.
            If PresentNode.Nodes.Count > 0 Then
                For Each objNode As TreeNode In PresentNode.Nodes
                    If Not objNode Is Nothing Then
                        strNodeName = String.Empty
                        strNodeName = objNode.Tag
                        ' Get subfolder options for All Shares even though the All Shares node is not selected
                        If blnCollect AndAlso Not String.IsNullOrEmpty(strNodeName) AndAlso strNodeName.StartsWith("*$^&@") Then
                            objSharedFolderDetails = New SharedFolderInfo
                            objSharedFolderDetails.SharedFolderName = objNode.Text ' The name of the shared folder 

                            ' The option 'Include Subfolders' used by the user from the OptionsForm available when adding the shared folder
                            booIncludeSubfolders = objSharedFolderDetails.IncludeSubFolders ' Get include subfolders options for the shared folder

                            ' The option 'SubFolderLevel' used by the user from the optionsform available when adding the shared folder
                            iSubFolderlevel = objSharedFolderDetails.SubFolderLevel ' Get sub folder level options for the shared folder
                            ' Add the collected information in the shared folder collection.
                            ' The name of the shared folder is used as the key for uniquely identify
                            If _sharedFolders.Contains(LCase(objNode.Text)) = False Then
                                _sharedFolders.Add(objSharedFolderDetails, LCase(objNode.Text))
                            End If
                            objSharedFolderDetails = Nothing
                        End If
                        ' Reset for each child so that the previous child's tag cannot satisfy
                        ' this child's list test.
                        strSelectednode = String.Empty

                        If objNode.ImageKey = "checked1" Then
                            strSelectednode = objNode.Tag
                            If Not (blnIsCancelled) Then
                                If Not String.IsNullOrEmpty(strSelectednode) AndAlso strSelectednode.StartsWith("*$^&@") Then

                                    If objNode.Parent.Parent.Tag = "WKC" Or objNode.Parent.Parent.Tag = "DC" Then
                                        AddCollectedFolderToList(lvwFolders, objNode.Text, objNode.Parent.Parent.Parent.Text)
                                    Else
                                        AddCollectedFolderToList(lvwFolders, objNode.Text, objNode.Parent.Parent.Text)
                                    End If

                                End If
                            End If
                        End If
                    End If
                    ' Called for every child after that child has been examined above.
                    SearchSharesSubNodes(objNode, blnIsCancelled, blnCollect)
                Next objNode
            End If

        Catch ex As System.Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "SearchSharesSubNodes")
        End Try
    End Sub
    ''' <summary>
    ''' Adds one row per folder name to the ListView e, keyed by the lowercased name o, with x as
    ''' both the image key and the Tag. A name already present in any letter case is left untouched.
    ''' The two extra columns show IncludeSubFolders and either "All" for a SubFolderLevel of 0 or
    ''' the level number. Example: o = "Data" with True and 0 gives key "data", text "Data", then
    ''' "True" and "All".
    ''' </summary>
    Private Sub AddCollectedFolderToList(ByRef e As System.Windows.Forms.ListView, ByRef o As String, ByVal x As String)
        Try
            If Not (e Is Nothing) Then

                Err.Clear()
                Dim Item As Windows.Forms.ListViewItem
                ' The key indexer returns Nothing when no item has that key, which is how a
                ' missing row is detected.
                Item = e.Items(LCase(o))
                If Item Is Nothing Then
                    With e.Items
                        ' Add(key, text, imageKey): the key is lowercase, the visible text keeps
                        ' the original case, and x becomes the image key.
                        Item = .Add(LCase(o), o, x)
                        ' Unlike AddCollectedFolderToListNoTag, this variant also keeps x in the
                        ' row's Tag.
                        Item.Tag = x
                        Err.Clear()
                        Dim iSubFolderlevel As Short
                        Dim booIncludeSubfolders As Boolean
                        Dim objSharedFolderDetails As NTFSAuditorCommon.SharedFolderInfo
                        ' The options are read from a new SharedFolderInfo after setting only its
                        ' SharedFolderName to the original-case name.
                        objSharedFolderDetails = New NTFSAuditorCommon.SharedFolderInfo
                        objSharedFolderDetails.SharedFolderName = o
                        booIncludeSubfolders = objSharedFolderDetails.IncludeSubFolders
                        iSubFolderlevel = objSharedFolderDetails.SubFolderLevel
                        objSharedFolderDetails = Nothing

                        ' A freshly added row has one sub-item, its own text, so this test is
                        ' False and the value is inserted as column 1. Option Strict Off turns the
                        ' Boolean into "True" or "False".
                        If (Item.SubItems.Count > 1) Then
                            Item.SubItems.Item(0).Text = booIncludeSubfolders
                        Else
                            Item.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, booIncludeSubfolders))
                        End If

                        ' A level of 0 is shown as "All"; any other level is shown as its number,
                        ' for example 2 becomes "2".
                        If iSubFolderlevel = 0 Then
                            ' After the insert above, the new row has two sub-items, so this test
                            ' is False and column 2 is inserted.
                            If (Item.SubItems.Count > 2) Then
                                Item.SubItems.Item(1).Text = "All"
                            Else
                                Item.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                            End If
                        Else
                            If (Item.SubItems.Count > 2) Then
                                Item.SubItems.Item(1).Text = iSubFolderlevel
                            Else
                                Item.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, iSubFolderlevel))
                            End If
                        End If

                        'Noticed that objects are not checked when populating, so we will mark it checked by default.
                        Item.Checked = True
                    End With

                End If

            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "AddCollectedSharedFolderToListview")

        End Try
    End Sub
    ''' <summary>
    ''' Top-level walk that lists a node when its Checked flag is set, blnIsCanelled is False and
    ''' its tag has the *$^&amp;@ prefix. The row is added through AddCollectedFolderToList with the
    ''' grandparent's text. SearchSharesSubNodesUsers is then called on every top-level node, and
    ''' blnCollect is only passed on.
    ''' </summary>
    Public Sub CollectSelectedUsers1(ByRef trvShareFolder As TreeView,
        ByVal blnIsCanelled As Boolean,
        ByVal blnCollect As Boolean)
        Dim strSelectednode As String = String.Empty
        Dim strNodeName As String = String.Empty
        Dim booIncludeSubfolders As Boolean = False
        Dim iSubFolderlevel As Integer = 0
        Try

            For Each objNode As TreeNode In trvShareFolder.Nodes
                If Not objNode Is Nothing And objNode.ImageKey = "checked1" Then

                    strNodeName = objNode.Tag

                End If

                If objNode.Checked Then
                    strSelectednode = objNode.Tag

                    If Not (blnIsCanelled) Then
                        If Not String.IsNullOrEmpty(strSelectednode) AndAlso strSelectednode.StartsWith("*$^&@") Then
                            ' There is no "WKC"/"DC" check here, so the grandparent's text is
                            ' always used. A top-level node has no Parent, so listing one raises
                            ' and the Catch ends the loop.
                            AddCollectedFolderToList(lvwFolders, objNode.Text, objNode.Parent.Parent.Text)
                        End If
                    End If
                End If

                SearchSharesSubNodesUsers(objNode, blnIsCanelled, blnCollect)
            Next

        Catch ex As System.Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "CollectSelectedUsers")
        End Try
    End Sub
    ''' <summary>
    ''' Checks one node and its direct children by the "checked1" image and the *$^&amp;@ prefix.
    ''' Matches go to AddCollectedUsersToListview with the node text, the grandparent's text and an
    ''' empty fourth argument. It then calls SearchSharesSubNodesUsers on each child. Nothing is
    ''' registered in _sharedFolders here.
    ''' </summary>
    Public Sub SearchSharesSubNodesUsers1(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim strSelectednode As String = String.Empty
        Dim strNodeName As String = String.Empty
        Dim booIncludeSubfolders As Boolean = False
        Dim iSubFolderlevel As Integer = 0
        Try
            ' Search the sub nodes
            If Not PresentNode Is Nothing And PresentNode.ImageKey = "checked1" Then

                strNodeName = PresentNode.Tag

            End If
            ' Cleared before the image test so that only this node's own tag can satisfy the
            ' prefix check.
            strSelectednode = String.Empty
            If (PresentNode.ImageKey = "checked1") Then
                strSelectednode = PresentNode.Tag
            End If

            If Not (blnIsCancelled) Then
                If Not String.IsNullOrEmpty(strSelectednode) AndAlso strSelectednode.StartsWith("*$^&@") Then
                    ' The grandparent's text is read here, so a node with fewer than two ancestors
                    ' raises and ends this walk through the Catch.
                    AddCollectedUsersToListview(lvwFolders, PresentNode.Text, PresentNode.Parent.Parent.Text, "")

                End If
            End If
            If PresentNode.Nodes.Count > 0 Then
                For Each objNode As TreeNode In PresentNode.Nodes
                    If Not objNode Is Nothing Then
                        strNodeName = String.Empty
                        strNodeName = objNode.Tag

                        ' Cleared for each child so that the parent's or the previous child's tag
                        ' cannot carry over.
                        strSelectednode = String.Empty

                        If objNode.ImageKey = "checked1" Then
                            strSelectednode = objNode.Tag
                            If Not (blnIsCancelled) Then

                                If Not String.IsNullOrEmpty(strSelectednode) AndAlso strSelectednode.StartsWith("*$^&@") Then
                                    AddCollectedUsersToListview(lvwFolders, objNode.Text, objNode.Parent.Parent.Text, "")
                                End If
                            End If

                        End If
                    End If
                    ' Every child is passed on, whether or not it was listed above.
                    SearchSharesSubNodesUsers(objNode, blnIsCancelled, blnCollect)
                Next objNode

            End If

        Catch ex As System.Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "SearchSharesSubNodes")
        End Try
    End Sub
    ''' <summary>
    ''' Builds rows the same way as AddCollectedFolderToList, with the same lowercase key, duplicate
    ''' check and two option columns. The difference is that x is used only as the image key and the
    ''' row's Tag is left unset.
    ''' </summary>
    Private Sub AddCollectedFolderToListNoTag(ByRef e As System.Windows.Forms.ListView, ByRef o As String, ByVal x As String)
        Try
            If Not (e Is Nothing) Then

                Err.Clear()
                Dim Item As Windows.Forms.ListViewItem
                ' A lookup result of Nothing means no row has this lowercase key yet; an existing
                ' row is left as it is.
                Item = e.Items(LCase(o))
                If Item Is Nothing Then
                    With e.Items
                        Item = .Add(LCase(o), o, x)
                        Err.Clear()
                        Dim iSubFolderlevel As Short
                        Dim booIncludeSubfolders As Boolean
                        Dim objSharedFolderDetails As NTFSAuditorCommon.SharedFolderInfo
                        objSharedFolderDetails = New NTFSAuditorCommon.SharedFolderInfo
                        objSharedFolderDetails.SharedFolderName = o
                        booIncludeSubfolders = objSharedFolderDetails.IncludeSubFolders
                        iSubFolderlevel = objSharedFolderDetails.SubFolderLevel
                        objSharedFolderDetails = Nothing

                        If (Item.SubItems.Count > 1) Then
                            Item.SubItems.Item(0).Text = booIncludeSubfolders
                        Else
                            Item.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, booIncludeSubfolders))
                        End If

                        If iSubFolderlevel = 0 Then
                            If (Item.SubItems.Count > 2) Then
                                Item.SubItems.Item(1).Text = "All"
                            Else
                                Item.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                            End If
                        Else
                            If (Item.SubItems.Count > 2) Then
                                Item.SubItems.Item(1).Text = iSubFolderlevel
                            Else
                                Item.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, iSubFolderlevel))
                            End If
                        End If

                        'Noticed that objects are not checked when populating, so we will mark it checked by default.
                        Item.Checked = True
                    End With

                End If

            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "AddCollectedSharedFolderToListview")

        End Try
    End Sub
    ''' <summary>
    ''' Adds the account name o to the form's lvwSelectedAccounts when
    ''' ReportScheduling.DatabaseHelper.ListItemPresent reports it absent. The call passes o as both
    ''' of AddAccountItem's first two text arguments and an empty fourth argument.
    ''' </summary>
    Private Sub AddSelectedAccountIfMissing(ByRef e As System.Windows.Forms.ListView, ByRef o As String, ByVal x As String)
        Try

            If Not ReportScheduling.DatabaseHelper.ListItemPresent(Me.lvwSelectedAccounts, o) Then
                Me.AddAccountItem(lvwSelectedAccounts, o, o, "")
                ' Selects the last row, which is the new account only if AddAccountItem appends to
                ' the end of the list.
                lvwSelectedAccounts.Items(lvwSelectedAccounts.Items.Count - 1).Selected = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "AddCollectedSharedFolderToListview")

        End Try
    End Sub
    ''' <summary>
    ''' Top-level walk that lists nodes showing "checked1" with a *$^&amp;@ tag. It passes the tag
    ''' with the marker removed as the third argument to AddCollectedUsersToListview and an empty
    ''' fourth argument. It then calls SearchSharesSubNodesUsers on every node. No Parent is read,
    ''' so top-level nodes can be listed.
    ''' </summary>
    Public Sub CollectSelectedUsers23(ByRef trvShareFolder As TreeView,
                                      ByVal blnIsCanelled As Boolean,
                                      ByVal blnCollect As Boolean)
        Dim strSelectednode As String = String.Empty
        Dim strNodeName As String = String.Empty
        Dim booIncludeSubfolders As Boolean = False
        Dim iSubFolderlevel As Integer = 0
        Try

            For Each objNode As TreeNode In trvShareFolder.Nodes
                If Not objNode Is Nothing And objNode.ImageKey = "checked1" Then

                    strNodeName = objNode.Tag

                End If

                If objNode.ImageKey = "checked1" Then
                    strSelectednode = objNode.Tag
                    ' Replace removes every occurrence of the marker, not only the leading one,
                    ' and Trim strips the surrounding spaces: "*$^&@ Sales " becomes "Sales". This
                    ' runs before the prefix check, so a "checked1" node whose Tag is Nothing
                    ' makes Replace throw and the Catch ends the loop.
                    Dim strFinalef As String = strSelectednode.Replace("*$^&@", "").Trim
                    If Not (blnIsCanelled) Then
                        If Not String.IsNullOrEmpty(strSelectednode) AndAlso strSelectednode.StartsWith("*$^&@") Then
                            AddCollectedUsersToListview(lvwFolders, objNode.Text, strFinalef, "")
                        End If
                    End If
                End If

                SearchSharesSubNodesUsers(objNode, blnIsCanelled, blnCollect)
            Next

        Catch ex As System.Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "CollectSelectedUsers")
        End Try
    End Sub
    ''' <summary>
    ''' Like SearchSharesSubNodesUsers1, but it passes the marker-stripped tag as the third argument
    ''' and the grandparent's text as the fourth. It checks the node itself, then its direct
    ''' children, then calls SearchSharesSubNodesUsers for each child.
    ''' </summary>
    Public Sub SearchSharesSubNodesUsers23(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim strSelectednode As String = String.Empty
        Dim strNodeName As String = String.Empty
        Dim booIncludeSubfolders As Boolean = False
        Dim iSubFolderlevel As Integer = 0

        Try
            ' Search the sub nodes
            If Not PresentNode Is Nothing And PresentNode.ImageKey = "checked1" Then

                strNodeName = PresentNode.Tag

            End If

            If (PresentNode.ImageKey = "checked1") Then
                strSelectednode = PresentNode.Tag
            End If
            ' When the node lacks the "checked1" image, strSelectednode is still String.Empty, so
            ' Replace yields an empty string and the listing test below fails.
            Dim strFinalef As String = strSelectednode.Replace("*$^&@", "").Trim
            If Not (blnIsCancelled) Then
                If Not String.IsNullOrEmpty(strSelectednode) AndAlso strSelectednode.StartsWith("*$^&@") Then
                    ' PresentNode needs a grandparent here; with fewer than two ancestors the
                    ' Parent chain reaches Nothing and the exception ends this node's walk.
                    AddCollectedUsersToListview(lvwFolders, PresentNode.Text, strFinalef, PresentNode.Parent.Parent.Text)

                End If
            End If
            If PresentNode.Nodes.Count > 0 Then
                For Each objNode As TreeNode In PresentNode.Nodes
                    If Not objNode Is Nothing Then
                        strNodeName = String.Empty
                        strNodeName = objNode.Tag

                        ' Cleared for each child so that only this child's own tag is tested.
                        strSelectednode = String.Empty
                        If objNode.ImageKey = "checked1" Then
                            strSelectednode = objNode.Tag
                            ' A separate name is needed because VB does not allow a nested block
                            ' to redeclare strFinalef from the enclosing block.
                            Dim strFinalef1 As String = strSelectednode.Replace("*$^&@", "").Trim
                            If Not (blnIsCancelled) Then

                                If Not String.IsNullOrEmpty(strSelectednode) AndAlso strSelectednode.StartsWith("*$^&@") Then
                                    ' The child's grandparent is PresentNode's parent, so its text
                                    ' goes in as the fourth argument.
                                    AddCollectedUsersToListview(lvwFolders, objNode.Text, strFinalef1, objNode.Parent.Parent.Text)
                                End If
                            End If

                        End If
                    End If
                    SearchSharesSubNodesUsers(objNode, blnIsCancelled, blnCollect)
                Next objNode

            End If

        Catch ex As System.Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "SearchSharesSubNodes")
        End Try
    End Sub
    ''' <summary>
    ''' Root walk that leaves out nodes tagged "server" or "scanserver". Top-level nodes have no
    ''' Parent, so the name passed alongside them is left empty.
    ''' </summary>
    Public Sub CollectSelectedUsers(ByRef trvShareFolder As TreeView,
                                    ByVal blnIsCanelled As Boolean,
                                    ByVal blnCollect As Boolean)
        Dim strSelectednode As String = String.Empty
        Dim strNodeName As String = String.Empty
        Dim booIncludeSubfolders As Boolean = False
        Dim iSubFolderlevel As Integer = 0
        Try

            For Each objNode As TreeNode In trvShareFolder.Nodes
                ' The "server" and "scanserver" exclusion is repeated in both tests below, so an
                ' excluded node is neither recorded nor listed.
                If Not objNode Is Nothing And objNode.ImageKey = "checked1" And
    Not (objNode.Tag = "server" Or objNode.Tag = "scanserver") Then

                    strNodeName = objNode.Tag

                End If

                If objNode.ImageKey = "checked1" And
         Not (objNode.Tag = "server" Or objNode.Tag = "scanserver") Then
                    strSelectednode = objNode.Tag
                    ' If() substitutes an empty string for a Nothing tag, so Replace cannot throw
                    ' here as it can in CollectSelectedUsers23; "*$^&@ Sales " still becomes
                    ' "Sales".
                    Dim strFinalef As String = If(strSelectednode, String.Empty).Replace("*$^&@", "").Trim
                    If Not (blnIsCanelled) Then
                        If Not String.IsNullOrEmpty(strSelectednode) AndAlso strSelectednode.StartsWith("*$^&@") Then
                            ' The marker-stripped tag, not any ancestor's name, goes in as the
                            ' third argument.
                            AddCollectedUsersToListview(lvwFolders, objNode.Text, strFinalef, "")
                        End If
                    End If
                End If

                ' Excluded "server" and "scanserver" nodes are still passed to
                ' SearchSharesSubNodesUsers; the exclusion covers only the node itself.
                SearchSharesSubNodesUsers(objNode, blnIsCanelled, blnCollect)
            Next

        Catch ex As System.Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "CollectSelectedUsers")
        End Try
    End Sub
End Class
End Namespace
