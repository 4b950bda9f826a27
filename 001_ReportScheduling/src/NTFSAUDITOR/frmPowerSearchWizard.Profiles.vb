' Lets the user build the list of accounts and shared folders for the power search wizard.
' Accounts come from checked tree nodes whose tag carries the marker prefix "*$^&@".
' SearchSharesSubNodesUsers walks the tree recursively and passes each marked node to
' AddCollectedUsersToListview, which skips folders already listed. Shares come from a saved
' profile: HandleSavedProfileChanged loads the profile's shares and AddSharesFromProfile adds them
' to lvwFolders. Those shares are recorded in _sharedFolders, which RemoveListItem keeps in step
' when rows are deleted.
Imports NTFSAuditorCommon
Imports ReportScheduling

Namespace NTFSAUDITOR
Partial Public Class frmPowerSearchWizard
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' "DACL" shows ContentPanel and selects Report255, "SACL" shows pnlSACL and selects
    ''' Report256. Any other value leaves both the panels and _reportKey as they were.
    ''' </summary>
    Private Sub HandleAceOptionChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try

            If ACEOption = "DACL" Then
                pnlSACL.SendToBack()
                ContentPanel.BringToFront()
                _reportKey = "Report255"
            ElseIf ACEOption = "SACL" Then
                ContentPanel.SendToBack()
                pnlSACL.BringToFront()
                _reportKey = "Report256"
            End If
        Catch ex As System.Exception

            ' Failures here are logged under the name optDACL_CheckedChanged, so search the log
            ' for that name.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "optDACL_CheckedChanged")

        End Try
    End Sub

    ''' <summary>
    ''' The values are set explicitly, so any code that stores or compares these modes as integers
    ''' depends on Server = 0, ComputerProfile = 1 and UserGroupProfile = 2.
    ''' </summary>
    Public Enum UserEnumMode

        Server = 0
        ComputerProfile = 1
        UserGroupProfile = 2

    End Enum

    'Update for the server node
    Public Sub SearchSharesSubNodesUsers(ByRef PresentNode As System.Windows.Forms.TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)

        Dim objChildNode As System.Windows.Forms.TreeNode
        Dim ParentNodeTag As String = String.Empty
        Dim ChildNodeTag As String = String.Empty
        Dim strUserAccount As String = String.Empty
        Dim strInitialUserAccount As String = String.Empty
        Dim blnFound As Boolean = False
        Dim intCount As Integer = 0

        Try
            'Check if the parent node is checked
            If Not PresentNode Is Nothing And PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strInitialUserAccount = PresentNode.Tag
            End If

            'Check if the parent node is checked
            If PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                ParentNodeTag = PresentNode.Tag
            End If

            ' If(…, String.Empty) turns a Nothing tag into an empty string before Replace.
            ' Example: the tag "*$^&@ svc01 " gives the account "svc01".
            strUserAccount = If(ParentNodeTag, String.Empty).Replace("*$^&@", "").Trim()
            'Updating the ListView for the parent folder node if the parent is checked
            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(ParentNodeTag) AndAlso ParentNodeTag.StartsWith("*$^&@") Then
                AddCollectedUsersToListview(lvwFolders, PresentNode.Text, strUserAccount, PresentNode.Parent.Text)
            End If

            'Checking the same for all the child nodes and updating the values in the ListView
            If PresentNode.Nodes.Count > 0 Then
                For Each objChildNode In PresentNode.Nodes
                    If Not objChildNode Is Nothing Then
                        strInitialUserAccount = String.Empty
                        strInitialUserAccount = objChildNode.Tag
                        ChildNodeTag = String.Empty
                        'Check the child node is checked
                        If objChildNode.ImageKey = "checked1" And Not (objChildNode.Tag = "server" Or objChildNode.Tag = "scanserver") Then
                            ChildNodeTag = objChildNode.Tag
                            Dim strAccountModified As String = If(ChildNodeTag, String.Empty).Replace("*$^&@", "").Trim()
                            'Updating the ListView for the child folder node if the child is checked
                            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(ChildNodeTag) AndAlso ChildNodeTag.StartsWith("*$^&@") Then
                                AddCollectedUsersToListview(lvwFolders, objChildNode.Text, strAccountModified, objChildNode.Parent.Text)
                            End If
                        End If
                    End If

                    'Recursive call to check the hierarchy of child nodes
                    SearchSharesSubNodesUsers(objChildNode, blnIsCancelled, blnCollect)

                Next
            End If
        Catch ex As System.Exception

            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "SearchSharesSubNodes")

        End Try

    End Sub


    ''' <summary>
    ''' Rows always go to lvwSelectedAccounts and are de-duplicated by folder text. When a row is
    ''' added, the last item in that list is selected.
    ''' </summary>
    Private Sub AddCollectedUsersToListview(ByRef objListView As ListView, ByRef strFolder As String, ByRef strUserAccount As String, ByVal strDomain As String)
        Try
            'Adding the collected users to the listview
            If Not DatabaseHelper.ListItemPresent(lvwSelectedAccounts, strFolder) Then
                AddAccountItem(lvwSelectedAccounts, strFolder, strUserAccount, strDomain)
                lvwSelectedAccounts.Items(lvwSelectedAccounts.Items.Count - 1).Selected = True
            End If
        Catch ex As System.Exception

            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "AddCollectedUsersToListview")

        End Try
    End Sub
    Private Sub HandleRemoveClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRemove.Click
        RemoveListItem(lvwFolders)
        cmdCancel.Enabled = lvwFolders.Items.Count > 0
    End Sub

    ''' <summary>
    ''' Removes every selected row and deletes the entry keyed by that row's text from
    ''' _sharedFolders. It then moves the selection near the removed position.
    ''' </summary>
    Public Sub RemoveListItem(ByRef lvFolder As ListView)
        Dim intFolderIndex As Integer = 0
        Try
            If lvFolder.SelectedItems.Count > 0 Then
                Dim lv As ListViewItem
                For Each lv In lvFolder.SelectedItems
                    ' The index is read before the row is removed. After the loop it holds the
                    ' index of the last selected row.
                    intFolderIndex = lv.Index
                    lvFolder.Items.Remove(lv)
                    If Not (_sharedFolders Is Nothing) AndAlso _sharedFolders.Count > 0 Then
                        _sharedFolders.Remove(lv.Text)
                    End If
                Next
            End If
            'If there are items left
            If lvFolder.Items.Count > 0 Then
                If intFolderIndex <> -1 Then
                    If intFolderIndex > lvFolder.Items.Count Then
                        lvFolder.Items(intFolderIndex).Selected = True
                    ElseIf intFolderIndex > 0 Then
                        lvFolder.Items(intFolderIndex - 1).Selected = True
                    ElseIf intFolderIndex = 0 Then
                        lvFolder.Items(0).Selected = True
                    Else
                        lvFolder.Items(lvFolder.Items.Count - 1).Selected = True
                    End If
                Else
                    lvFolder.Items(lvFolder.Items.Count - 1).Selected = True
                End If
            End If
            cmdRemove.Enabled = lvwFolders.Items.Count > 0
        Catch ex As System.Exception

            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "RemoveListItem")
            ' After any error, the last remaining row is selected so that the list still has a
            ' selection.
            If lvFolder.Items.Count > 0 Then
                lvFolder.Items(lvFolder.Items.Count - 1).Selected = True
            End If

        End Try

    End Sub

    Private Sub HandleResetClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdReset.Click
        Try
            If lvwSelectedAccounts.Items.Count > 0 Then
                lvwSelectedAccounts.Items.Clear()
            End If
            ' This placeholder text is the same string that HandleSavedProfileChanged treats as
            ' "no profile chosen".
            AccountComboBox.Text = "--Select a Profile--"
        Catch ex As System.Exception

            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "cmdReset_Click")

        End Try
    End Sub


    Private Sub ShowProfileTip(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ProfileTipButton.Click
        DatabaseHelper.ShowTipForUserProfile(HintToolTip, AccountComboBox, AccountComboBox)
    End Sub
    ''' <summary>
    ''' Uses the same helper as ShowProfileTip; only the third argument differs,
    ''' cboSavedShareProfiles instead of AccountComboBox.
    ''' </summary>
    Private Sub ShowTargetProfileTip(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdShareProfileInfo.Click
        DatabaseHelper.ShowTipForUserProfile(HintToolTip, AccountComboBox, cboSavedShareProfiles)
    End Sub
    Public Sub AddSharesFromProfile(ByRef objListView As ListView, ByVal dctUserAccounts As List(Of ShareDomainWrapper))
        Try
            ' An empty list adds nothing and leaves _sharedFolders as it was, possibly Nothing.
            ' _sharedFolders is only created when the first share arrives.
            If dctUserAccounts.Count > 0 Then

                For Each objshare As ShareDomainWrapper In dctUserAccounts
                    If (_sharedFolders Is Nothing) Then
                        _sharedFolders = New Collection
                    End If
                    ' Shares are added to the rows already in the list rather than replacing them,
                    ' so picking a second profile combines both profiles.
                    AddFolderItem(objListView, objshare.SharePath, _sharedFolders, objshare.DomainName)
                Next
            End If
        Catch ex As System.Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "AddSharesFromProfile")
        End Try
    End Sub
    Private Sub HandleSavedProfileChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboSavedShareProfiles.SelectedIndexChanged
        Dim dctUserAccounts As New List(Of ShareDomainWrapper)
        Try

            If cboSavedShareProfiles.Items.Count > 0 Then
                ' The placeholder and empty text are skipped, so resetting the combo box loads
                ' nothing.
                If cboSavedShareProfiles.Text.ToString <> "--Select a Profile--" AndAlso cboSavedShareProfiles.Text.ToString <> "" Then
                    DatabaseHelper.GetSavedShareFolders(cboSavedShareProfiles.Text, dctUserAccounts)
                    AddSharesFromProfile(lvwFolders, dctUserAccounts)
                End If

            End If
            ' Button states are refreshed even when no profile was loaded.
            UpdateButtonStates()
        Catch ex As System.Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "cboSavedUserProfiiles")
        End Try
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        ' The combo box is filled before MyBase.OnLoad raises Load, so Load handlers already see
        ' the saved profiles.
        DatabaseHelper.LoadSavedShareProfiles(cboSavedShareProfiles)
        MyBase.OnLoad(e)
    End Sub
End Class
End Namespace
