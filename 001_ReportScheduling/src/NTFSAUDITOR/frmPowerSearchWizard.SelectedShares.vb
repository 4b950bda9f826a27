' Handles the account and share steps of a search wizard form: adding and removing account names
' in a list view, opening profile and account-browse dialogs, switching which permission tree is
' enabled, and walking a share tree for checked shares. The tree walks come in pairs: a Collect
' method loops over the top-level nodes and passes each one to a recursive Search method, which
' handles that node and then its children. When blnCollect is set, matching nodes are stored as
' SharedFolderInfo objects in the form-level _sharedFolders collection, keyed by lowercase node
' text. When blnIsCancelled is not set, nodes whose Tag carries the marker prefix also go to
' AddCollectedFolderToList for lvwFolders. The pair ending in 34 differs in how it finds the
' server name among a node's ancestors.
Imports Microsoft.VisualBasic.Compatibility
Imports NTFSAuditorCommon
Imports NTFSAuditorManager
Imports ReportScheduling
Namespace NTFSAUDITOR
Partial Public Class frmPowerSearchWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Removes each selected row of lvwSelectedAccounts through RemoveListViewItemAt and then
    ''' selects the last remaining row, so the list keeps a selection after a delete. An exception
    ''' is written to the log under a fixed module and event name and is not shown to the user.
    ''' </summary>
    Private Sub RemoveSelectedAccounts(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRemoveAccounts.Click
        Try
            Dim objListItem As ListViewItem
            If lvwSelectedAccounts.Items.Count > 0 Then
                If lvwSelectedAccounts.SelectedItems.Count > 0 Then
                    For Each objListItem In lvwSelectedAccounts.SelectedItems
                        RemoveListViewItemAt(lvwSelectedAccounts, objListItem.Index)
                    Next
                End If
                ' This runs after the removals. If the list is now empty, nothing is selected.
                If lvwSelectedAccounts.Items.Count > 0 Then lvwSelectedAccounts.Items(lvwSelectedAccounts.Items.Count - 1).Selected = True
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "cmdRemoveAccounts.Click")
        End Try
    End Sub

    ''' <summary>
    ''' Trims the typed name, checks it with DatabaseHelper.IsValidAccountName and refuses
    ''' duplicates found by ListItemPresent. Otherwise it adds the name with a lowercase key and the
    ''' original text. Example: " BUILTIN\Administrators " is stored with key
    ''' "builtin\administrators" and shown as "BUILTIN\Administrators".
    ''' </summary>
    Private Sub AddAccount(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAdUserAccounts.Click
        Dim blnUserNameOk As Boolean
        Dim strGroupName As String
        Dim strMessage As String = String.Empty

        strGroupName = Trim(AccountNameTextBox.Text)

        ' For an empty or all-blank entry the validator is skipped and blnUserNameOk stays False,
        ' so the format message below is shown.
        If Not String.IsNullOrEmpty(strGroupName) Then blnUserNameOk = DatabaseHelper.IsValidAccountName(strGroupName)

        If blnUserNameOk Then
            If Not DatabaseHelper.ListItemPresent(lvwSelectedAccounts, strGroupName) Then
                lvwSelectedAccounts.Items.Add(LCase(strGroupName), strGroupName, "")
                ' The text box is cleared only after a successful add, so a rejected entry stays
                ' there for the user to correct.
                AccountNameTextBox.Text = String.Empty
            Else
                MessageBox.Show(NTFSAuditorCommon.mGlob.Quotes(strGroupName) & " already exists in the list.", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Else
            MessageBox.Show("Enter a valid account name in Domain Name\Account Name format.", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
        ' Whatever the outcome, the first row is selected and focus returns to the text box when
        ' it is enabled, ready for the next entry.
        If lvwSelectedAccounts.Items.Count > 0 Then lvwSelectedAccounts.Items(0).Selected = True
        If AccountNameTextBox.Enabled Then AccountNameTextBox.Focus()
    End Sub

    ''' <summary>
    ''' Passes AccountComboBox to DatabaseHelper.CreateAccountProfile.
    ''' </summary>
    Private Sub CreateProfile(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        DatabaseHelper.CreateAccountProfile(AccountComboBox)
    End Sub

    ''' <summary>
    ''' Opens the profile selected in AccountComboBox for editing. Nothing happens when the combo is
    ''' empty or has no selection. Exceptions are logged under the event name cmdEditUserProf_Click.
    ''' </summary>
    Private Sub EditProfile(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim strProfileName As String = String.Empty
        Dim strSportalFile As String = String.Empty
        Try
            If AccountComboBox.Items.Count > 0 AndAlso AccountComboBox.SelectedIndex >= 0 Then
                ' An entry whose item data is -1 is never passed to EditAccountProfile; only its
                ' display string is used as the profile name.
                If VB6.GetItemData(AccountComboBox, AccountComboBox.SelectedIndex) <> -1 Then
                    strProfileName = VB6.GetItemString(AccountComboBox, AccountComboBox.SelectedIndex)
                    DatabaseHelper.EditAccountProfile(strProfileName)
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "cmdEditUserProf_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Shows the accepted account-name formats (builtin, domain and local) as an information
    ''' tooltip anchored to AccountNameTextBox.
    ''' </summary>
    Private Sub ShowAccountHelp(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdUserAcctInfo.Click
        ShowToolTip("Enter user or group account names for which you" & vbCrLf & "would like to view permissions on files/folders. " & vbCrLf & vbCrLf & "Example. " & vbCrLf & "For Builtin account, BUILTIN\Administrators" & vbCrLf & "For domain account, <Domain Name>\<account Name>" & vbCrLf & "For Local account, <Server Name>\<Account name>", AccountNameTextBox, "Specify User/Group Accounts", ToolTipIcon.Info)
        ShowToolTip("Enter user or group account names for which you" & vbCrLf & "would like to view permissions on files/folders. " & vbCrLf & vbCrLf & "Example. " & vbCrLf & "For Builtin account, BUILTIN\Administrators" & vbCrLf & "For domain account, <Domain Name>\<account Name>" & vbCrLf & "For Local account, <Server Name>\<Account name>", AccountNameTextBox, "Specify User/Group Accounts", ToolTipIcon.Info)
    End Sub

    ''' <summary>
    ''' Shows the account browse dialog modally. On OK, CollectSelectedUsers reads the dialog's
    ''' tvwUserListServers tree with both flags False. The dialog is then disposed and OnSearchReset
    ''' runs.
    ''' </summary>
    Private Sub BrowseAccounts(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdBrowse.Click
        Dim frmAccount As New NTFSAuditorDomainScanner.frmAccLoadDlg()

        Dim ret As DialogResult

        Try
            ret = frmAccount.ShowDialog()
            If ret = DialogResult.OK Then
                ' The tree is read before Dispose below, because it is a control owned by the
                ' dialog.
                CollectSelectedUsers(frmAccount.tvwUserListServers, False, False)
            End If
            frmAccount.Dispose()
            frmAccount = Nothing
            ' Runs after both OK and Cancel. If an earlier step throws, it is skipped, because the
            ' Catch only logs.
            OnSearchReset()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "cmdBrowse_Click_Click")
        End Try

    End Sub

    ''' <summary>
    ''' Handles CheckedChanged from both radio buttons. The trees are enabled or disabled only when
    ''' ACEOption is "DACL"; for any other value their Enabled state is left unchanged.
    ''' </summary>
    Private Sub UpdateAdvancedPermissions(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optAdvPermission.CheckedChanged, optBasicPermission.CheckedChanged
        Try
            If ACEOption = "DACL" Then
                ' Read access enables trvBasicPermissions and full access enables trvAdvancedPermissions. With
                ' only one radio checked, one tree is enabled and the other disabled.
                trvBasicPermissions.Enabled = CBool(IIf(optBasicPermission.Checked, True, False))
                trvAdvancedPermissions.Enabled = CBool(IIf(optAdvPermission.Checked, True, False))
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "optAdvPermission_CheckedChanged")
        End Try
    End Sub

    Private Sub HandleBasicPermissionAfterCheck(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles trvBasicPermissions.AfterCheck
        Try

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "trvBasicPermissions_AfterCheck")
        End Try
    End Sub

    ''' <summary>
    ''' Collects checked shares starting from the top level of trvShareFolder. At this level a node
    ''' is stored only when its Tag is exactly "#SHARE#", while the recursive routine matches the
    ''' marker prefix. Every top-level node is passed to the recursion, checked or not, so checked
    ''' descendants of unchecked nodes are still found.
    ''' </summary>
    Public Sub CollectSelectedShares34(ByRef trvShareFolder As System.Windows.Forms.TreeView, _
                                     ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)

        Dim formObj As NTFSAuditorCommon.SharedFolderInfo
        Dim PresentNode As TreeNode
        Dim scanpath As String = String.Empty
        Dim strTagName As String = String.Empty
        Dim bIncludeSubFolders As Boolean = False
        Dim iSubFolderLevel As Integer = 0
        Try
            For Each PresentNode In trvShareFolder.Nodes
                ' A node counts only if its image key is "checked1" and its Tag is neither
                ' "server" nor "scanserver".
                If PresentNode IsNot Nothing And PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                    strTagName = CType(PresentNode.Tag, String)
                    If blnCollect Then
                        If Not String.IsNullOrEmpty(strTagName) AndAlso strTagName = "#SHARE#" Then
                            formObj = New NTFSAuditorCommon.SharedFolderInfo
                            formObj.SharedFolderName = PresentNode.Text
                            bIncludeSubFolders = formObj.IncludeSubFolders
                            iSubFolderLevel = formObj.SubFolderLevel

                            ' The key is the lowercase node text, so names differing only in case
                            ' are stored once and the first node found wins.
                            If Not _sharedFolders.Contains(LCase(PresentNode.Text)) Then
                                _sharedFolders.Add(formObj, LCase(PresentNode.Text))
                            End If

                            formObj = Nothing
                        End If
                    End If
                End If

                If PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                    scanpath = CType(PresentNode.Tag, String)
                    ' Only a marker-prefixed Tag sends the node to the folder list, and only when
                    ' the walk is not cancelled.
                    If Not blnIsCanelled AndAlso Not String.IsNullOrEmpty(scanpath) AndAlso scanpath.StartsWith("*$^&@") Then
                        Dim sharedFolder As String = scanpath.Replace("*$^&@", "").Trim()
                        ' Picks the server name. If the grandparent's Tag is WKC or DC, the name
                        ' comes from the great-grandparent, otherwise from the grandparent.
                        ' Example: for ServerA > X(Tag "WKC") > Y > share, the grandparent is X,
                        ' so ServerA is used. For ServerA > Y > share, ServerA is the grandparent
                        ' itself.
                        If PresentNode.Parent.Parent.Tag = "WKC" Or PresentNode.Parent.Parent.Tag = "DC" Then
                            AddCollectedFolderToList(lvwFolders, PresentNode.Text, PresentNode.Parent.Parent.Parent.Text)
                        Else
                            AddCollectedFolderToList(lvwFolders, PresentNode.Text, PresentNode.Parent.Parent.Text)
                        End If
                    End If
                End If

                ' Depth-first descent into this node's subtree, with the same flags passed down.
                SearchSharesSubNodes34(PresentNode, blnIsCanelled, blnCollect)
            Next
        Catch ex As Exception
            ' An exception stops this level's loop at the failing node. Work already done stays in
            ' place, and the error is only logged.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "CollectSelectedShares")
        End Try
    End Sub

    ''' <summary>
    ''' Handles PresentNode, then each direct child, then recurses into each child. A child is
    ''' therefore handled again as PresentNode in the next call, and the Contains check stops
    ''' _sharedFolders from getting a second entry for it.
    ''' </summary>
    Public Sub SearchSharesSubNodes34(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)

        Dim formObj As NTFSAuditorCommon.SharedFolderInfo
        Dim subNode As TreeNode
        Dim scanpath As String = String.Empty
        Dim strTagName As String = String.Empty
        Dim bIncludeSubFolders As Boolean = False
        Dim iSubFolderLevel As Integer = 0
        Try

            If PresentNode IsNot Nothing And PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strTagName = CType(PresentNode.Tag, String)
                If blnCollect Then
                    ' Below the top level, a node qualifies through the marker prefix on its Tag
                    ' rather than the "#SHARE#" tag.
                    If Not String.IsNullOrEmpty(strTagName) AndAlso strTagName.StartsWith("*$^&@") Then
                        formObj = New NTFSAuditorCommon.SharedFolderInfo
                        formObj.SharedFolderName = PresentNode.Text
                        bIncludeSubFolders = formObj.IncludeSubFolders
                        iSubFolderLevel = formObj.SubFolderLevel


                        If Not _sharedFolders.Contains(LCase(PresentNode.Text)) Then
                            _sharedFolders.Add(formObj, LCase(PresentNode.Text))
                        End If

                        formObj = Nothing
                    End If
                End If
            End If

            If PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                scanpath = CType(PresentNode.Tag, String)
            End If
            ' scanpath is filled only for checked nodes that are not servers, so an unchecked node
            ' never reaches the folder list.
            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(scanpath) AndAlso scanpath.StartsWith("*$^&@") Then

                If PresentNode.Parent.Parent.Tag = "WKC" Or PresentNode.Parent.Parent.Tag = "DC" Then
                    AddCollectedFolderToList(lvwFolders, PresentNode.Text, PresentNode.Parent.Parent.Parent.Text)
                Else
                    AddCollectedFolderToList(lvwFolders, PresentNode.Text, PresentNode.Parent.Parent.Text)
                End If

            End If

            If PresentNode.Nodes.Count > 0 Then
                For Each subNode In PresentNode.Nodes
                    If subNode IsNot Nothing Then
                        strTagName = String.Empty
                        strTagName = CType(subNode.Tag, String)
                        ' In this routine a child is collected on blnCollect and its marker prefix
                        ' alone, without the checked1 and server tests applied to PresentNode.
                        If blnCollect Then
                            If Not String.IsNullOrEmpty(strTagName) AndAlso strTagName.StartsWith("*$^&@") Then
                                formObj = New NTFSAuditorCommon.SharedFolderInfo
                                formObj.SharedFolderName = subNode.Text
                                bIncludeSubFolders = formObj.IncludeSubFolders
                                iSubFolderLevel = formObj.SubFolderLevel


                                If Not _sharedFolders.Contains(LCase(subNode.Text)) Then
                                    _sharedFolders.Add(formObj, LCase(subNode.Text))
                                End If

                                formObj = Nothing
                            End If
                        End If

                        ' Cleared for each child, so one child's Tag cannot carry over into the
                        ' next child's list check.
                        scanpath = String.Empty
                        If subNode.ImageKey = "checked1" And Not (subNode.Tag = "server" Or subNode.Tag = "scanserver") Then
                            scanpath = CType(subNode.Tag, String)
                            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(scanpath) AndAlso scanpath.StartsWith("*$^&@") Then

                                If subNode.Parent.Parent.Tag = "WKC" Or subNode.Parent.Parent.Tag = "DC" Then
                                    AddCollectedFolderToList(lvwFolders, subNode.Text, subNode.Parent.Parent.Parent.Text)
                                Else
                                    AddCollectedFolderToList(lvwFolders, subNode.Text, subNode.Parent.Parent.Text)
                                End If

                            End If
                        End If

                    End If
                    ' Each recursive call has its own Try, so an exception inside one subtree
                    ' stops only that subtree and the remaining siblings are still visited.
                    SearchSharesSubNodes34(subNode, blnIsCancelled, blnCollect)
                Next
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "SearchSharesSubNodes")
        End Try

    End Sub
    ''' <summary>
    ''' Same walk as the 34 pair, except the server name is always taken from the
    ''' great-grandparent's text. At the end the first row of lvwFolders is selected.
    ''' </summary>
    Public Sub CollectSelectedShares(ByRef trvShareFolder As System.Windows.Forms.TreeView, _
                                     ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)

        Dim formObj As NTFSAuditorCommon.SharedFolderInfo
        Dim subNode As TreeNode
        Dim scanpath As String = String.Empty
        Dim strTagName As String = String.Empty
        Dim bIncludeSubFolders As Boolean = False
        Dim iSubFolderLevel As Integer = 0
        Try
            For Each subNode In trvShareFolder.Nodes
                If subNode IsNot Nothing And subNode.ImageKey = "checked1" And Not (subNode.Tag = "server" Or subNode.Tag = "scanserver") Then
                    strTagName = CType(subNode.Tag, String)
                    If blnCollect Then
                        If Not String.IsNullOrEmpty(strTagName) AndAlso strTagName = "#SHARE#" Then
                            formObj = New NTFSAuditorCommon.SharedFolderInfo
                            formObj.SharedFolderName = subNode.Text
                            bIncludeSubFolders = formObj.IncludeSubFolders
                            iSubFolderLevel = formObj.SubFolderLevel


                            If Not _sharedFolders.Contains(LCase(subNode.Text)) Then
                                _sharedFolders.Add(formObj, LCase(subNode.Text))
                            End If

                            formObj = Nothing
                        End If
                    End If
                End If

                If subNode.ImageKey = "checked1" And Not (subNode.Tag = "server" Or subNode.Tag = "scanserver") Then
                    scanpath = CType(subNode.Tag, String)
                    If Not blnIsCanelled AndAlso Not String.IsNullOrEmpty(scanpath) AndAlso scanpath.StartsWith("*$^&@") Then
                        ' Uses the node's great-grandparent text as the server name, with no WKC
                        ' or DC check.
                        AddCollectedFolderToList(lvwFolders, subNode.Text, subNode.Parent.Parent.Parent.Text)
                    End If
                End If

                SearchSharesSubNodes(subNode, blnIsCanelled, blnCollect)
            Next
            ' Selects the first folder row once the whole tree has been walked, so the next step
            ' opens with a selection.
            If lvwFolders.Items.Count > 0 Then lvwFolders.Items(0).Selected = True
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "CollectSelectedShares")
        End Try
    End Sub

    ''' <summary>
    ''' Recursive partner of CollectSelectedShares. It matches nodes by marker prefix, adds them to
    ''' _sharedFolders when blnCollect is set, and lists them when not cancelled. It then repeats
    ''' this for each child before recursing into it.
    ''' </summary>
    Public Sub SearchSharesSubNodes(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)

        Dim formObj As NTFSAuditorCommon.SharedFolderInfo
        Dim subNode As TreeNode
        Dim scanpath As String = String.Empty
        Dim strTagName As String = String.Empty
        Dim bIncludeSubFolders As Boolean = False
        Dim iSubFolderLevel As Integer = 0
        Try

            If PresentNode IsNot Nothing And PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strTagName = CType(PresentNode.Tag, String)
                If blnCollect Then
                    If Not String.IsNullOrEmpty(strTagName) AndAlso strTagName.StartsWith("*$^&@") Then
                        formObj = New NTFSAuditorCommon.SharedFolderInfo
                        formObj.SharedFolderName = PresentNode.Text
                        bIncludeSubFolders = formObj.IncludeSubFolders
                        iSubFolderLevel = formObj.SubFolderLevel


                        If Not _sharedFolders.Contains(LCase(PresentNode.Text)) Then
                            _sharedFolders.Add(formObj, LCase(PresentNode.Text))
                        End If

                        formObj = Nothing
                    End If
                End If
            End If

            If PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                scanpath = CType(PresentNode.Tag, String)
            End If
            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(scanpath) AndAlso scanpath.StartsWith("*$^&@") Then
                AddCollectedFolderToList(lvwFolders, PresentNode.Text, PresentNode.Parent.Parent.Parent.Text)
            End If

            If PresentNode.Nodes.Count > 0 Then
                For Each subNode In PresentNode.Nodes
                    If subNode IsNot Nothing Then
                        strTagName = String.Empty
                        strTagName = CType(subNode.Tag, String)
                        ' Unlike the 34 variant, a child here must also have the checked1 image
                        ' key and must not be tagged server or scanserver before it is collected.
                        If blnCollect And subNode.ImageKey = "checked1" And Not (subNode.Tag = "server" Or subNode.Tag = "scanserver") Then
                            If Not String.IsNullOrEmpty(strTagName) AndAlso strTagName.StartsWith("*$^&@") Then
                                formObj = New NTFSAuditorCommon.SharedFolderInfo
                                formObj.SharedFolderName = subNode.Text
                                bIncludeSubFolders = formObj.IncludeSubFolders
                                iSubFolderLevel = formObj.SubFolderLevel

                                ' This is the one add point that creates _sharedFolders when it is
                                ' Nothing; the other add points use the existing collection.
                                If _sharedFolders Is Nothing Then
                                    _sharedFolders = New Collection()
                                End If
                                If Not _sharedFolders.Contains(LCase(subNode.Text)) Then
                                    _sharedFolders.Add(formObj, LCase(subNode.Text))
                                End If

                                formObj = Nothing
                            End If
                        End If

                        scanpath = String.Empty
                        If subNode.ImageKey = "checked1" And Not (subNode.Tag = "server" Or subNode.Tag = "scanserver") Then
                            scanpath = CType(subNode.Tag, String)
                            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(scanpath) AndAlso scanpath.StartsWith("*$^&@") Then
                                ' The server name is taken three levels up from the child, as for
                                ' PresentNode above.
                                AddCollectedFolderToList(lvwFolders, subNode.Text, subNode.Parent.Parent.Parent.Text)
                            End If
                        End If

                    End If
                    SearchSharesSubNodes(subNode, blnIsCancelled, blnCollect)
                Next
            End If
        Catch ex As Exception
            ' Errors are logged under the name SearchSharesSubNodes, the same name the 34 variant
            ' uses.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "SearchSharesSubNodes")
        End Try

    End Sub

End Class
End Namespace
