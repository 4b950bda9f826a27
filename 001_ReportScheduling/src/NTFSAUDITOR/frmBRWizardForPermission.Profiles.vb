' Handles the account-profile and share-profile parts of the permission wizard form: picking a
' saved profile loads its accounts or share folders from ReportScheduling.DatabaseHelper into
' lvwSelectedAccounts or lvwFolders, and buttons remove, reset, create, edit or explain profiles.
' Each handler ends by refreshing dependent button states or by logging the error through
' NTFSAuditorCommon.mGlob.WriteToLog instead of rethrowing. The share profile list is filled in
' OnLoad, before the Load event fires. Folder rows added from a profile share the form-level
' _selectedItems collection.
#Region "Imports"

Imports System.Runtime.InteropServices
Imports System.Data.SqlClient
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Imports System.Data.OleDb
#End Region

Namespace NTFSAUDITOR
Partial Public Class frmBRWizardForPermission
    Inherits System.Windows.Forms.Form

#Region "Global Varaibles Declaration"
#End Region

#Region "Dtae 30/07/2013 Method : To add collected users to listview"
    ''' <summary>
    ''' Adds an account row to lvwSelectedAccounts only if no row there already matches strSid, so a
    ''' SID that is added twice gives one row. The new row is selected.
    ''' </summary>
    Private Sub AddAccountToSelection(ByRef objListView As ListView, ByRef strSid As String, ByRef userAccountName As String, ByVal Domain As String)
        Try
            If Not ReportScheduling.DatabaseHelper.ListItemPresent(Me.lvwSelectedAccounts, strSid) Then
                Call AddAccountRow(Me.lvwSelectedAccounts, strSid, userAccountName, Domain)
                ' AddAccountRow is taken to append, so the last index is the row just added. The
                ' selection moves to it.
                Me.lvwSelectedAccounts.Items(Me.lvwSelectedAccounts.Items.Count - 1).Selected = True
            End If
        Catch ex As Exception
            ' Errors are logged with the VB Err object, which holds the number and description of
            ' the caught exception.
            Call NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizardForPermission", "AddCollectedUsersToListview")
        End Try
    End Sub
#End Region

#Region "08/04/2013 Method : To remove list item from the network listview"
    Private Sub OnRemoveFolderClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles RemoveFolderButton.Click
        Try
            ' Drops the selected folders and selects a neighbouring row; see RemoveListItem for
            ' how that row is chosen.
            RemoveListItem(Me.lvwFolders)
            Me.cmdCancel.Enabled = (Me.lvwFolders.Items.Count > 0)
        Catch ex As Exception
            Call NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizardForPermission", "cmdRemove_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Removes every selected row and then selects a nearby row so that one stays selected. selInd
    ''' ends as the pre-removal index of the last item removed. If nothing was selected it stays 0,
    ''' so the first row gets selected.
    ''' </summary>
    Public Sub RemoveListItem(ByRef lvFolder As ListView)
        Dim selInd As Integer
        Try
            selInd = 0
            If lvFolder.SelectedItems.Count > 0 Then
                For Each item As ListViewItem In lvFolder.SelectedItems
                    selInd = item.Index
                    lvFolder.Items.Remove(item)
                Next
            End If
            ' Example: rows A,B,C,D with C selected. C is removed, selInd is 2, three rows remain,
            ' and B at index 1 is selected. If A is selected instead, selInd is 0 and the new
            ' first row B is selected.
            If lvFolder.Items.Count > 0 Then
                If selInd <> -1 Then
                    If selInd > lvFolder.Items.Count Then
                        lvFolder.Items(selInd).Selected = True
                    ElseIf selInd > 0 Then
                        lvFolder.Items(selInd - 1).Selected = True
                    ElseIf selInd = 0 Then
                        lvFolder.Items(0).Selected = True
                    Else
                        lvFolder.Items(lvFolder.Items.Count - 1).Selected = True
                    End If
                Else
                    lvFolder.Items(lvFolder.Items.Count - 1).Selected = True
                End If
            End If

            ' The remove button stays usable only while lvwFolders still has rows.
            Me.RemoveFolderButton.Enabled = (Me.lvwFolders.Items.Count > 0)

        Catch ex As Exception
            ' On any failure the fallback is to select the last remaining row, if there is one.
            Call NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizardForPermission", "RemoveListItem")
            If lvFolder.Items.Count > 0 Then
                lvFolder.Items(lvFolder.Items.Count - 1).Selected = True
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Same removal as RemoveListItem, but no row is reselected afterwards. Only the remove button
    ''' state is updated.
    ''' </summary>
    Public Sub RemoveListItem_rt(ByRef lvFolder As ListView)
        Try
            If lvFolder.SelectedItems.Count > 0 Then
                For Each item As ListViewItem In lvFolder.SelectedItems
                    lvFolder.Items.Remove(item)
                Next
            End If
            Me.RemoveFolderButton.Enabled = (Me.lvwFolders.Items.Count > 0)
        Catch ex As Exception
            Call NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizardForPermission", "RemoveListItem")
        End Try
    End Sub

#End Region

#Region "Dtae 29/07/2013 Method : To show accounts based on selected user profile"
    Private Sub OnSavedUserProfileChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles AccountProfileComboBox.SelectedIndexChanged
        Dim dctAccounts As New Dictionary(Of String, List(Of String))
        Try

            ' Skips loading when the combo is empty, shows the placeholder text, or shows blank
            ' text. These are the same values OnResetClick leaves behind.
            If (Me.AccountProfileComboBox.Items.Count > 0 AndAlso (Me.AccountProfileComboBox.Text.ToString <> "--Select a Profile--" And Me.AccountProfileComboBox.Text.ToString <> "")) Then
                ' Fills dctAccounts from the saved profile named by the combo text.
                ' AddAccountsFromProfile then adds those entries to the selected-accounts list.
                Call ReportScheduling.DatabaseHelper.GetSavedUserAccounts(Me.AccountProfileComboBox.Text, dctAccounts)
                Call AddAccountsFromProfile(Me.lvwSelectedAccounts, dctAccounts)
            End If

            ' Runs even when no profile is loaded, so the account buttons always match the current
            ' list.
            Call UpdateSelectedAccountButtons()

        Catch ex As Exception
            Call NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizardForPermission", "cboSavedUserProfiiles")
        End Try
    End Sub

#End Region

#Region "03-08-2013 Event : To create group/user profile"
    Private Sub OnCreateProfileClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Delegates profile creation to DatabaseHelper and passes the combo so the helper can work
        ' with it.
        Call ReportScheduling.DatabaseHelper.CreateAccountProfile(Me.AccountProfileComboBox)
    End Sub
#End Region

#Region "03-08-2013 Event : To edit group/user profile"
    Private Sub OnEditProfileClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim strProfileName As String = String.Empty
        Dim strProfileId As String = String.Empty

        Try
            If (Me.AccountProfileComboBox.Items.Count > 0) Then
                If (Me.AccountProfileComboBox.SelectedIndex >= 0) Then
                    ' An item-data value of -1 marks an entry that is not an editable profile, so
                    ' only real entries reach EditAccountProfile. The profile is passed by its
                    ' display string.
                    If (VB6.GetItemData(Me.AccountProfileComboBox, Me.AccountProfileComboBox.SelectedIndex) <> -1) Then
                        strProfileName = VB6.GetItemString(Me.AccountProfileComboBox, Me.AccountProfileComboBox.SelectedIndex)
                        Call ReportScheduling.DatabaseHelper.EditAccountProfile(strProfileName)
                    End If
                End If
            End If

        Catch ex As Exception
            Call NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizardForPermission", "cmdEditUserProf_Click")
        End Try
    End Sub
#End Region

#Region "03-08-2013 Event : To reset group/user profile"
    Private Sub OnResetClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdReset.Click
        Try
            If (Me.lvwSelectedAccounts.Items.Count > 0) Then
                ' Clears the chosen accounts. The combo then shows the placeholder, which the
                ' profile change handler treats as "no profile".
                Me.lvwSelectedAccounts.Items.Clear()
            End If

            Me.AccountProfileComboBox.Text = "--Select a Profile--"
        Catch ex As Exception
            Call NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizardForPermission", "cmdReset_Click")
        End Try
    End Sub
#End Region

#Region "Show Tips for user/group profile"
    Private Sub OnShowProfileTip(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdInfoHelp.Click
        ' Both tip handlers pass the account combo as the second argument. They differ only in the
        ' third: the account combo here, the share combo in the next handler.
        ReportScheduling.DatabaseHelper.ShowTipForUserProfile(Me.WizardToolTip, Me.AccountProfileComboBox, Me.AccountProfileComboBox)
    End Sub

    Private Sub OnShowShareProfileTip(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdShareProfileInfo.Click
        ReportScheduling.DatabaseHelper.ShowTipForUserProfile(Me.WizardToolTip, Me.AccountProfileComboBox, Me.ProfileComboBox)
    End Sub
#End Region

#Region "04/09/2013 Method : To show shares based on selected Saved profile"
    Private Sub OnSavedShareProfileChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ProfileComboBox.SelectedIndexChanged
        Dim dcShareFolder As New List(Of NTFSAuditorCommon.ShareDomainWrapper)

        Try

            ' Same guard as the account-profile handler: no load for the placeholder or for empty
            ' text.
            If (Me.ProfileComboBox.Items.Count > 0 AndAlso Me.ProfileComboBox.Text.ToString <> "--Select a Profile--" AndAlso Me.ProfileComboBox.Text.ToString <> "") Then
                ' Loads the saved profile's share paths, each with its domain name, into
                ' dcShareFolder. They are then appended to lvwFolders.
                Call ReportScheduling.DatabaseHelper.GetSavedShareFolders(Me.ProfileComboBox.Text, dcShareFolder)
                Call AddSharesFromProfile(Me.lvwFolders, dcShareFolder)
            End If

            ' Called whether or not a profile was loaded, so control states follow the folder
            ' list.
            Call UpdateControlStates()

        Catch ex As Exception
            Call NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizardForPermission", "cboSavedUserProfiiles")
        End Try
    End Sub

    ''' <summary>
    ''' Adds each share path and domain to the list view through AddFolderToListView. An empty list
    ''' adds nothing and does not create _selectedItems.
    ''' </summary>
    Public Sub AddSharesFromProfile(ByRef objListView As ListView, ByVal dctUserAccounts As List(Of NTFSAuditorCommon.ShareDomainWrapper))
        Try
            If (dctUserAccounts.Count > 0) Then
                For Each shareDomainWrapper As NTFSAuditorCommon.ShareDomainWrapper In dctUserAccounts
                    ' _selectedItems is a form-level Collection created on first use and reused
                    ' for every folder added. It is shared with AddFolderToListView and not reset
                    ' here.
                    If (_selectedItems Is Nothing) Then
                        _selectedItems = New Collection
                    End If

                    Call AddFolderToListView(objListView, shareDomainWrapper.SharePath, _selectedItems, shareDomainWrapper.DomainName)
                Next
            End If
        Catch ex As Exception
            Call NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizardForPermission", "AddSharesFromProfile")
        End Try
    End Sub
#End Region

#Region "On Load Event : To load initial data"
    Protected Overrides Sub OnLoad(ByVal ev As System.EventArgs)
        ' Fills the share-profile combo before MyBase.OnLoad raises the Load event. Handlers of
        ' that event therefore already see the saved profiles.
        Call ReportScheduling.DatabaseHelper.LoadSavedShareProfiles(Me.ProfileComboBox)
        MyBase.OnLoad(ev)
    End Sub
#End Region

End Class
End Namespace
