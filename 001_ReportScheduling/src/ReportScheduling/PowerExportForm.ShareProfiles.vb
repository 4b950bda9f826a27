' Manages the profile controls on the scheduled power export form: editing the selected account
' profile, resetting the chosen accounts, showing profile tooltips and loading folders from a
' saved share profile. A saved share profile is read through DatabaseHelper as share and domain
' pairs, which AddSharesFromProfile adds to the folder list view and the form's _sharedFolders
' collection. The Next button is then enabled from the folder count. Apart from the two tooltip
' handlers, each method catches exceptions and logs them with a handler label instead of
' rethrowing.
Option Strict Off
Option Explicit On

Imports NTFSAuditorCommon
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace ReportScheduling
Partial Friend Class PowerExportForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Compared against gTaskSettings.ScheduledReportCategory; in ResetForm only the permissions
    ''' category reloads accounts.
    ''' </summary>
    Enum ReportCategory

        BuiltinReportCategory_Unknown = 0
        BuiltinReportCategory_DOMAIN_USER_RESOURCE_REPORTS = 1
        BuiltinReportCategory_PERMISSIONS_REPORTS = 2

    End Enum

    Private Sub EditSelectedProfile(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim SelItem As String
        Dim SelItemText As String
        SelItem = String.Empty
        SelItemText = String.Empty
        Try
            If cboSavedUserProfiiles.Items.Count > 0 Then
                If cboSavedUserProfiiles.SelectedIndex >= 0 Then
                    ' An item data value of -1 marks an entry that is not opened for editing, so
                    ' nothing happens for it.
                    If CInt(VB6.GetItemData(cboSavedUserProfiiles, cboSavedUserProfiiles.SelectedIndex)) <> -1 Then
                        SelItem = VB6.GetItemString(cboSavedUserProfiiles, cboSavedUserProfiiles.SelectedIndex)
                        DatabaseHelper.EditAccountProfile(SelItem)
                    End If
                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "cmdEditUserProf_Click")

        End Try
    End Sub

    Private Sub ResetForm(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdReset.Click
        Try


            If lvwSelectedAccounts.Items.Count > 0 Then
                lvwSelectedAccounts.Items.Clear()
            End If
            ' This is the same placeholder text that SavedProfileChanged treats as no selection.
            cboSavedUserProfiiles.Text = "--Select a Profile--"

            ' When the task is not being created, permissions reports reload their accounts from
            ' the TempScheduleInfo table. MDB backends take the name from DbName and other
            ' backends from SingleSQLDbName. If tvwReports has no selected node, the exception is
            ' logged.
            If gTaskSettings.Mode <> "Create" Then
                If gTaskSettings.ScheduledReportCategory = ReportCategory.BuiltinReportCategory_PERMISSIONS_REPORTS Then

                    DatabaseHelper.LoadAccountsListForScanProfilePowerExport(lvwSelectedAccounts, Trim(TxtTaskName.Text), tvwReports.SelectedNode.Name, IIf(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo")), StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo"))
                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "cmdReset_Click")

        End Try
    End Sub

    Private Sub ShowProfileTip(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdInfoHelp.Click
        DatabaseHelper.ShowTipForUserProfile(InfoToolTip, cboSavedUserProfiiles, cboSavedUserProfiiles)
    End Sub

    ''' <summary>
    ''' Uses the same helper as ShowProfileTip, but with the share profile combo as the third
    ''' argument.
    ''' </summary>
    Private Sub ShowSavedProfileTip(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdShareProfileInfo.Click
        DatabaseHelper.ShowTipForUserProfile(InfoToolTip, cboSavedUserProfiiles, cboSavedShareProfiles)
    End Sub

    Private Sub SavedProfileChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboSavedShareProfiles.SelectedIndexChanged
        Dim objDomainAccounts As New List(Of ShareDomainWrapper)
        Try

            If cboSavedShareProfiles.Items.Count > 0 Then
                ' Both the placeholder and empty text are skipped, so no lookup runs for them.
                If cboSavedShareProfiles.Text.ToString <> "--Select a Profile--" AndAlso cboSavedShareProfiles.Text.ToString <> "" Then
                    DatabaseHelper.GetSavedShareFolders(cboSavedShareProfiles.Text, objDomainAccounts)
                    AddSharesFromProfile(lvwFolders, objDomainAccounts)
                End If
            End If
            ' Runs even when nothing was loaded, so Next stays disabled while the folder list is
            ' empty.
            UpdateFolderControlsEnabled()
            cmdNext.Enabled = lvwFolders.Items.Count > 0
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "cboSavedUserProfiiles")

        End Try
    End Sub

    Public Sub AddSharesFromProfile(ByRef objListView As ListView, ByVal dctUserAccounts As List(Of ShareDomainWrapper))
        Try
            If dctUserAccounts.Count > 0 Then
                For Each objAccount As ShareDomainWrapper In dctUserAccounts
                    ' The collection is created on the first share, so an empty list leaves
                    ' _sharedFolders unchanged.
                    If _sharedFolders Is Nothing Then _sharedFolders = New Collection
                    AddFolderListItem(objListView, objAccount.SharePath, _sharedFolders, objAccount.DomainName)
                Next
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "AddSharesFromProfile")
        End Try
    End Sub

End Class
End Namespace
