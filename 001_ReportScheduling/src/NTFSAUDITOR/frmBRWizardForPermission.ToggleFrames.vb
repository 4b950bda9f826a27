' This form runs a step-by-step report wizard for folder permission reports. The add-folder
' handler checks a typed UNC path, finds the domain of the computer in that path and adds the path
' as a checked entry in the folder list. ToggleFrames shows the panels for the current step and
' report number. When cmdCancel reads "&Finish", ToggleFrames saves the account list, folder list
' and report options to the MDB or SQL backend instead. The methods share _currentStep,
' _initialStep, _selectedReport, _selectedItems and _isInitialLoad, and the caption of cmdCancel
' serves as the marker that the next call is the finish pass.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility

Imports System.IO
Imports NTFSAuditorManager
Imports System.Linq
Imports NTFSAuditorCommon
Imports vbAccelerator.Components.Shell
Imports System.Windows.Forms.TreeNode
Imports ReportScheduling

Namespace NTFSAUDITOR
Partial Public Class frmBRWizardForPermission

    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Checks the path, then rejects a duplicate. In the limited version a failed domain lookup
    ''' also rejects the path. After that the domain is looked up again and the path is added,
    ''' checked, with or without a domain name. The control states are refreshed and the text box is
    ''' cleared. Any runtime error is only logged.
    ''' </summary>
    Private Sub AddFolderClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAddFolder.Click
        On Error GoTo ErrorHandler
        Dim computerName As String = ""
        Dim errorMessage, domainFullName As String
        Dim domainName As String = ""
        domainFullName = ""
        Dim folderPath As String
        Dim errorInfo As Object = Nothing
        errorMessage = ""
        folderPath = Trim(txtFolderPath.Text)
        ' Only one trailing backslash is removed, so "\\srv\share\" becomes "\\srv\share" before
        ' the validity and duplicate checks. This makes both spellings compare and store alike.
        If Strings.Right(folderPath, 1) = "\" Then
            folderPath = Mid(folderPath, 1, Len(folderPath) - 1)
        End If
        If Not DatabaseHelper.IsValidUNCPath(folderPath) Then
            MsgBox("The share/folder UNC path is incorrect.", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
            Exit Sub
        End If
        If DatabaseHelper.ListItemPresent(lvwFolders, folderPath) Then
            MsgBox("The specified share/folder UNC path already exists in the list.", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
            Exit Sub
        End If
        ' Runs only in the limited version and only when a computer name can be taken from the
        ' path. If no name can be extracted, the domain requirement is skipped and the path falls
        ' through to be added.
        If Not NTFSAuditorCommon.mGlob.GB_FullVersion AndAlso DatabaseHelper.GetComputerNameFromUncPath(folderPath, computerName) Then
            If NTFSAuditorCommon.mGlob.GetComputerDomainName(computerName, Nothing, Nothing, True, Me.Handle.ToInt32(), domainName, domainFullName, errorInfo) Then
                If DatabaseHelper.ISEmpty(domainName) Then
                    MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                    Exit Sub
                End If
            Else
                errorMessage = "An unknown error occurred."
                If Not IsNothing(errorInfo) Then
                    ' The message shown to the user is taken from element 1 of the error object
                    ' filled in by the lookup. Without an error object the generic text set just
                    ' above is kept.
                    errorMessage = CStr(errorInfo(1))
                    errorInfo = Nothing
                End If
                MsgBox("Unable to determine domain name to which the computer belongs." & vbCrLf & vbCrLf & "The following error occurred while connecting to " & Trim(computerName) & ":" & vbCrLf & errorMessage, MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                Exit Sub
            End If
        End If
        ' Runs in both versions and ignores both return values. In the limited version this
        ' repeats the lookup already made above. If it fails, domainName can stay empty and the
        ' folder is added with an empty domain.
        DatabaseHelper.GetComputerNameFromUncPath(folderPath, computerName)
        NTFSAuditorCommon.mGlob.GetComputerDomainName(computerName, Nothing, Nothing, True, Me.Handle.ToInt32(), domainName, domainFullName, errorInfo)
        ' A domain name is stored only when both the short and the full name came back non-empty.
        ' Otherwise an empty string is passed.
        If Not DatabaseHelper.ISEmpty(domainName) And Not DatabaseHelper.ISEmpty(domainFullName) Then
            AddFolderToListView(lvwFolders, folderPath, _selectedItems, domainName)
        Else
            AddFolderToListView(lvwFolders, folderPath, _selectedItems, "")
        End If
        ' The new item is found with the lower-cased path as its key. If no item has that key, the
        ' indexer returns Nothing and setting Checked raises an error that ends in the handler
        ' below.
        lvwFolders.Items(LCase(folderPath)).Checked = True
        UpdateControlStates()
        txtFolderPath.Text = Nothing
        If Not IsNothing(errorInfo) Then
            errorInfo = Nothing
        End If
        Exit Sub
' Errors are logged without a message to the user. The text box keeps its contents, so the path
' can be corrected and added again.
ErrorHandler:
        NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizardForPermission", "cmdAddFolder_Click")
    End Sub

    Public Sub ToggleFrames()
        Dim reportNumber, answer As Short
        Dim dbPath As String
        Dim finishStarted As Boolean = False
        Dim foldersWereVisible, accountsWereVisible As Boolean
        dbPath = ""
        Try
            UpdateStepBanner()
            ' The number comes from the key with "Report" removed, so "Report223" gives 223. This
            ' runs before the empty-key test further down, so an empty key already fails here and
            ' goes to the Catch.
            reportNumber = CShort(Replace(_selectedReport.ReportKey, "Report", ""))
            ' These five reports hide the membership and SID options. The saving code still stores
            ' whatever check state the two hidden boxes hold.
            If _selectedReport.ReportKey = "Report213" Or _selectedReport.ReportKey = "Report214" Or _selectedReport.ReportKey = "Report215" Or _selectedReport.ReportKey = "Report224" Or _selectedReport.ReportKey = "Report225" Then
                chkIncludeMembership.Visible = False
                chkIncludeSID.Visible = False
            Else
                chkIncludeMembership.Visible = True
                chkIncludeSID.Visible = True
            End If
            ' Applies only on the finish pass of a file report numbered 201 to 299, and only when
            ' the hide option was unticked while _hideIdenticalEnabled is still set. Answering No
            ' leaves the method with nothing saved. Answering Yes clears the flag, so the next
            ' Finish does not ask again.
            If reportNumber > 200 And reportNumber < 300 AndAlso cmdCancel.Text = "&Finish" AndAlso _currentObjectType = NTFSAuditorCommon.mVariables.ObjectTypeEnum.ObjectTypeFiles AndAlso _hideIdenticalEnabled AndAlso chkHideIdenticalPermissions.CheckState = CheckState.Unchecked Then
                ' DefaultButton2 makes No the default answer, so pressing Enter cancels the
                ' finish.
                answer = CShort(MsgBox("You have chosen to include files that have the same permissions as that of the parent folder for viewing. This may consume significantly high memory resources depending on the number of files processed." & vbCrLf & vbCrLf & "Do you wish to proceed?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "NTFS Security Auditor"))
                If answer = vbNo Then
                    Exit Sub
                End If
                _hideIdenticalEnabled = False
            End If
            ' On the finish pass the method saves the settings and returns instead of switching
            ' panels. The step is reset to _initialStep first.
            If cmdCancel.Text = "&Finish" Then
                _currentStep = _initialStep
                reportNumber = CShort(Replace(_selectedReport.ReportKey, "Report", ""))
                ' The form handle is passed before the panels are hidden and 0 is passed after.
                ' The visibility is recorded first so that the Catch can put the panels back.
                DatabaseHelper.LockWindowUpdate(Me.Handle.ToInt32())
                finishStarted = True
                foldersWereVisible = frFolders.Visible
                accountsWereVisible = frSelectAccounts.Visible
                cmdOK.Enabled = False
                cmdClose.Enabled = False
                cmdCancel.Enabled = False
                frFolders.Visible = False
                frSelectAccounts.Visible = False
                DatabaseHelper.LockWindowUpdate(0)
                reportNumber = CShort(Replace(_selectedReport.ReportKey, "Report", ""))
                ' Only reports 201 to 299 save anything. Reports 221 and above save the account
                ' list first. Then the folder list and the report options are saved, and
                ' AcceptSharedFolderSelection runs last.
                If reportNumber > 200 And reportNumber < 300 Then
                    If reportNumber > 220 Then
                        ' BackEndDatabase MDB writes to the local "Reports" database, and SQL
                        ' writes to the SQL Server database named after this computer. Any other
                        ' value saves nothing.
                        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            DatabaseHelper.SaveAccountsListForScanProfile(lvwSelectedAccounts, String.Empty, _selectedReport.ReportKey, StartupHelpers.GObj_DataHandler.DbName("Reports"))
                        ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                            DatabaseHelper.SaveAccountsListForScanProfileSQL(lvwSelectedAccounts, String.Empty, _selectedReport.ReportKey, "NTFSSecurityAuditor-" & My.Computer.Name)
                        End If
                    End If
                    If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        SaveSharedFolderList(lvwFolders, _selectedReport.ReportKey, _selectedItems, StartupHelpers.GObj_DataHandler.DbName("Reports"))
                    ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        ' The SQL database name is the prefix joined to the machine name, so a
                        ' computer named AUDIT01 gives "NTFSSecurityAuditor-AUDIT01". The MDB path
                        ' uses the file named for "Reports" instead.
                        SaveSharedFolders(lvwFolders, _selectedReport.ReportKey, _selectedItems, "NTFSSecurityAuditor-" & My.Computer.Name)
                    End If
                    If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        ' Three flags are stored, each true only when its check box is Checked:
                        ' hide identical permissions, include membership and include SID.
                        DatabaseHelper.SaveFolderPermBuiltinReportLevelOptions(StartupHelpers.GObj_DataHandler.DbName("Reports"), _selectedReport.ReportKey, chkHideIdenticalPermissions.CheckState = CheckState.Checked, StartupHelpers.GObj_DataHandler.GetTableResName("Reports"), chkIncludeMembership.CheckState = CheckState.Checked, chkIncludeSID.CheckState = CheckState.Checked)
                    ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        DatabaseHelper.SaveFolderPermBuiltinReportLevelOptionsSQL("NTFSSecurityAuditor-" & My.Computer.Name, _selectedReport.ReportKey, chkHideIdenticalPermissions.CheckState = CheckState.Checked, StartupHelpers.GObj_DataHandler.GetTableResName("Reports"), chkIncludeMembership.CheckState = CheckState.Checked, chkIncludeSID.CheckState = CheckState.Checked)
                    End If
                    AcceptSharedFolderSelection(_selectedReport.ReportKey, lvwFolders)
                End If
                ' After a successful save only OK and Close are enabled again. cmdCancel stays
                ' disabled and _finishPending is cleared.
                cmdOK.Enabled = True
                cmdClose.Enabled = True
                _finishPending = False
                Exit Sub
            End If
            If _selectedReport.ReportKey <> "" Then
                reportNumber = CShort(Replace(_selectedReport.ReportKey, "Report", ""))
            End If
            ' Step 1 shows only the report selection panel and disables OK. Step 2 shows the
            ' accounts panel or the folders panel. Step 3 shows folders for the account-based
            ' reports.
            Select Case _currentStep
                Case 1
                    fraReportSelection.Visible = True
                    frUserListServerSelection.Visible = False
                    frSelectAccounts.Visible = False
                    frShareListServerSelection.Visible = False
                    frFolders.Visible = False
                    cmdOK.Enabled = False
                Case 2
                    fraReportSelection.Visible = False
                    If reportNumber > 200 And reportNumber < 300 Then
                        If reportNumber > 220 Then
                            frSelectAccounts.Visible = True
                            frSelectAccounts.BringToFront()
                        End If
                        ' One-time setup on the first entry into step 2. It sets the object type
                        ' from the report, ticks the hide option with a label that matches files
                        ' or folders, creates the selection collection and fills the server tree.
                        ' It also configures an empty folder list, clears and re-ticks the account
                        ' filters, and ensures the enumerator store exists.
                        If _isInitialLoad Then
                            _currentObjectType = DatabaseHelper.GetPermReportObjectTypeForID(_selectedReport.ReportKey)
                            chkHideIdenticalPermissions.CheckState = CheckState.Checked
                            _hideIdenticalEnabled = True
                            If _currentObjectType = NTFSAuditorCommon.mVariables.ObjectTypeEnum.ObjectTypeFolders Then
                                chkHideIdenticalPermissions.Text = "&Do not display folders that have the same permissions as the parent folder"
                            ElseIf _currentObjectType = NTFSAuditorCommon.mVariables.ObjectTypeEnum.ObjectTypeFiles Then
                                chkHideIdenticalPermissions.Text = "&Do not display files that have the same permissions as the parent folder"
                            End If
                            If _selectedItems Is Nothing Then
                                _selectedItems = New Collection
                            End If
                            PopulateServerTree(tvwSelected)
                            If lvwFolders.Items.Count = 0 Then
                                ConfigureFolderListView(lvwFolders)
                            End If
                            lvwAccountsList.Items.Clear()
                            chkUser.CheckState = CheckState.Checked
                            chkLocalGroup.CheckState = CheckState.Checked
                            chkGlobalGroup.CheckState = CheckState.Checked
                            dbPath = StartupHelpers.GObj_DataHandler.DbName("Enumerator")
                            ' Dir with these attributes returns an empty string when no matching
                            ' file exists. In that case the enumerator store is created for the
                            ' active backend. The test is on the file path even when the backend
                            ' is SQL.
                            If Len(Dir(dbPath, FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System)) = 0 Then
                                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                                    StartupHelpers.GObj_DataHandler.CheckDb("Enumerator")
                                ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                                    StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Enumerator")
                                End If
                            End If
                        End If
                    End If
                    If reportNumber > 200 And reportNumber < 300 Then
                        If reportNumber > 220 Then
                            frSelectAccounts.Visible = True
                            frShareListServerSelection.Visible = False
                        Else
                            ' For reports 201 to 220, Finish is enabled only when the "shares"
                            ' node has at least one direct child, because GetNodeCount(False)
                            ' counts children but not their descendants. If no node has that key,
                            ' the lookup returns Nothing and the call fails into the Catch.
                            cmdCancel.Enabled = tvwSelected.Nodes("shares").GetNodeCount(False) > 0
                            frSelectAccounts.Visible = False
                            frFolders.Visible = True
                            frFolders.BringToFront()
                            frShareListServerSelection.Visible = False
                            frUserListServerSelection.Visible = False
                        End If
                    End If
                    fraReportSelection.Visible = False
                    ' OK is disabled when the input came from the action pane, and enabled
                    ' otherwise.
                    If IsInputFromActionPane Then
                        cmdOK.Enabled = False
                    Else
                        cmdOK.Enabled = True
                    End If
                    ' Reaching the initial step ends the initial load and relabels cmdCancel as
                    ' Finish. This makes the next call the finish pass, and the one-time setup
                    ' above does not run again.
                    If _currentStep = _initialStep Then
                        _isInitialLoad = False
                        cmdCancel.Text = "&Finish"
                    End If
                    If reportNumber < 220 AndAlso lvwFolders.Items.Count = 0 Then
                        IsInputFromProgram = True
                        IsInputFromProgram = False
                    End If
                    ' Runs on every step-2 pass, whatever the report number.
                    ProcessServerShareInput()
                Case 3
                    frUserListServerSelection.Visible = False
                    frSelectAccounts.Visible = False
                    frFolders.Visible = False
                    fraReportSelection.Visible = False
                    ' Step 3 acts only for reports 221 to 299. It hides the accounts panel, sends
                    ' it to the back and shows the folders panel.
                    If reportNumber > 200 And reportNumber < 300 Then
                        If reportNumber > 220 Then
                            frUserListServerSelection.Visible = False
                            frShareListServerSelection.Visible = False
                            frSelectAccounts.Visible = False
                            frSelectAccounts.SendToBack()
                            fraReportSelection.Visible = False
                            frFolders.Visible = True
                            If reportNumber > 200 And reportNumber < 300 AndAlso reportNumber > 220 Then
                                If lvwFolders.Items.Count = 0 Then
                                    IsInputFromProgram = True
                                    IsInputFromProgram = False
                                End If
                                ' The user-specific share input is processed here only, for
                                ' account-based reports on step 3.
                                ProcessSpecicUserShareInput()
                            End If
                        End If
                    End If
            End Select
            ' This also runs after steps 1 and 3, so any step equal to _initialStep leaves
            ' cmdCancel labelled Finish.
            If _currentStep = _initialStep Then
                cmdCancel.Text = "&Finish"
            End If
        Catch ex As Exception
            ' Any failure, including a report key that is not numeric, is logged. A failure during
            ' the finish pass restores the buttons and panels and tells the user; otherwise the
            ' panels are left as they were at that point.
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizardForPermission", "ToggleFrames")
            ' The restore happens only when the finish pass had started. The window update is
            ' released and both panels regain their recorded visibility. Unlike the success path,
            ' cmdCancel is enabled again here so that Finish can be retried.
            If finishStarted Then
                DatabaseHelper.LockWindowUpdate(0)
                frFolders.Visible = foldersWereVisible
                frSelectAccounts.Visible = accountsWereVisible
                cmdOK.Enabled = True
                cmdClose.Enabled = True
                cmdCancel.Enabled = True
                MsgBox("The report settings could not be saved." & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, "NTFS Security Auditor")
            End If
        End Try
    End Sub

End Class
End Namespace
