' Menu handlers on the main MDI form open profile managers, search wizards and the configuration
' wizard, building their helper or dialog objects fresh on each click and logging errors through
' mGlob.WriteToLog instead of letting them propagate. The two power-search wizard handlers share
' one flow. They fill a BuiltinReportSelectionInfo and an AuditInfoSelection and show the wizard
' modally. A frmPowerSearchReports child window opens only if IsDialogCancelled reads False
' afterwards, and that window receives the same objects and starts collecting. The saved-search
' handler decides by the dialog result instead, and every search path sets the shared
' DatabaseHelper.IsSearchReport flag.
#Region "Imports"
Imports VB = Microsoft.VisualBasic
Imports Microsoft.Win32
Imports System.ComponentModel
Imports System.Data.OleDb
Imports System.Runtime.CompilerServices
#End Region
Imports NTFSAuditorCommon
Namespace ReportScheduling
Partial Class MainForm
    Inherits System.Windows.Forms.Form

    Private Sub OnScanProfilesClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComputersToolStripMenuItem.Click
        ' On Error GoTo sends any runtime error to label L0, where Err still holds the number and
        ' description for the log; Exit Sub keeps the success path from falling into the handler.
        On Error GoTo L0
        DatabaseHelper.InvokeScanProfileMgr(DatabaseHelper.DialogStyle.ScanProfile)
        Exit Sub
L0:
        mGlob.WriteToLog(Err.Number, Err.Description, "mdiARK", "MnuToolScanProfiles_Click")
    End Sub

    Private Sub OnUserProfilesClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles UsersAndGroupsToolStripMenuItem.Click
        Try

            ' The profile object gets the application folder and the error log path before
            ' InvokeUserProfileDialog is called.
            Dim mObjprofile As New NTFSAuditorDomainScanner.UserProfile
            mObjprofile.AppPath = mGlob.CurrentPath("", False)
            mObjprofile.ErrorLogFileName = mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True)
            mObjprofile.InvokeUserProfileDialog()
        Catch ex As Exception
            ' Err.Number and Err.Description are logged rather than ex; Visual Basic fills Err
            ' from the caught exception.
            mGlob.WriteToLog(Err.Number, Err.Description, "mdifrm", "UserProfilesManager_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Same steps as OnUserProfilesClick, reached from a different menu item and logged under
    ''' MODULE_NAME.
    ''' </summary>
    Private Sub OnUserProfileDialogClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem3.Click
        Try

            Dim mObjprofile As New NTFSAuditorDomainScanner.UserProfile
            mObjprofile.AppPath = mGlob.CurrentPath("", False)
            mObjprofile.ErrorLogFileName = mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True)
            mObjprofile.InvokeUserProfileDialog()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ToolStripMenuItem3_Click")
        End Try
    End Sub

    Private Sub OnFirstPlaceholderClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles scheduledtasks.Click
    End Sub

    Private Sub OnNewSearchClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewSearchToolStripMenuItem.Click
        Dim objPowerSearchWizard As NTFSAUDITOR.frmPowerSearchWizard = Nothing
        Dim objPowerSearchReports As NTFSAUDITOR.frmPowerSearchReports = Nothing
        Dim bRSelectionInfo As NTFSAUDITOR.BuiltinReportSelectionInfo = Nothing
        Dim AuditInfoSelection As AuditInfoSelection = Nothing
        Try


            ' New selection objects on every click, so no choices carry over from an earlier
            ' search.
            AuditInfoSelection = New AuditInfoSelection
            bRSelectionInfo = New NTFSAUDITOR.BuiltinReportSelectionInfo
            ' sender is typed Object, so Tag is read late-bound; the menu item's Tag must hold the
            ' text "Power Search" for the selection to be marked as a permission search report and
            ' the wizard to be created.
            If sender.Tag = "Power Search" Then
                bRSelectionInfo.ReportCategory = "Power Search"
                bRSelectionInfo.IspermissionReport = True
                bRSelectionInfo.IsSearchReport = True
                DatabaseHelper.IsSearchReport = True
                ' The "DACL" argument is the only difference from OnAuditingSaclClick, which
                ' passes "SACL" along the same path.
                objPowerSearchWizard = New NTFSAUDITOR.frmPowerSearchWizard("DACL")
            Else
                bRSelectionInfo = Nothing
            End If
            ' IsDialogCancelled starts True and is read back after the dialog closes, so the
            ' report opens only if the wizard sets it False on this object.
            bRSelectionInfo.IsDialogCancelled = True
            objPowerSearchWizard.BRSelectionInfoObject = bRSelectionInfo
            objPowerSearchWizard.ASACLInfo = AuditInfoSelection
            objPowerSearchWizard.IsInputFromActionPane = False
            ' ShowDialog blocks until the wizard closes; a form shown modally is not disposed on
            ' close, hence the explicit Dispose.
            objPowerSearchWizard.ShowDialog()
            objPowerSearchWizard.Dispose()
            objPowerSearchWizard = Nothing
            If bRSelectionInfo.IsDialogCancelled = False Then

                objPowerSearchReports = New NTFSAUDITOR.frmPowerSearchReports
                objPowerSearchReports.BRSelectionInfoObject = bRSelectionInfo
                ' The audit selection is handed to the report window only when the wizard marked
                ' the report as an audit report.
                If bRSelectionInfo.IsAuditReport Then
                    objPowerSearchReports.ASACLInfo = AuditInfoSelection
                End If
                ' As an MDI child the report window is modeless, so this handler returns while it
                ' stays open; Collect(False) is called only after the window is shown, refreshed
                ' and brought forward.
                objPowerSearchReports.MdiParent = Me
                objPowerSearchReports.Show()
                objPowerSearchReports.Refresh()
                objPowerSearchReports.BringToFront()
                objPowerSearchReports.Collect(False)
                ' Clearing the local does not close the form, because the MDI parent still holds
                ' it among its children.
                objPowerSearchReports = Nothing

            End If
            bRSelectionInfo = Nothing
            objPowerSearchWizard = Nothing
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "NewSearchToolStripMenuItem")
        End Try
    End Sub

    Private Sub OnSearchDialogClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SavedSearchesToolStripMenuItem.Click
        ' Here the decision rests on the dialog's return value rather than on IsDialogCancelled.
        Dim result As DialogResult = Nothing
        Dim bRSelectionInfo As New NTFSAUDITOR.BuiltinReportSelectionInfo
        Dim AuditInfoSelection As New AuditInfoSelection
        Try
            Dim objPowerSearchMain As NTFSAUDITOR.frmSearchMain = Nothing
            objPowerSearchMain = New NTFSAUDITOR.frmSearchMain
            ' frmSearchMain gets both selection objects before it is shown, so whatever it writes
            ' into them reaches the report window below.
            objPowerSearchMain.MObjReportInfo = bRSelectionInfo
            objPowerSearchMain.MobjAuditInfo = AuditInfoSelection
            result = objPowerSearchMain.ShowDialog()
            objPowerSearchMain.Dispose()
            objPowerSearchMain = Nothing
            ' Either OK or Yes opens the report. For example, a dialog closed with Cancel returns
            ' DialogResult.Cancel, neither comparison holds, and nothing opens.
            If result = Windows.Forms.DialogResult.OK Or result = Windows.Forms.DialogResult.Yes Then
                Dim objPowerSearchReports As NTFSAUDITOR.frmPowerSearchReports = Nothing
                ' The search-report flags are set only after confirmation, whereas the wizard
                ' handlers set them before the wizard is shown.
                bRSelectionInfo.ReportCategory = "Power Search"
                bRSelectionInfo.IspermissionReport = True
                bRSelectionInfo.IsSearchReport = True
                DatabaseHelper.IsSearchReport = True
                objPowerSearchReports = New NTFSAUDITOR.frmPowerSearchReports
                objPowerSearchReports.BRSelectionInfoObject = bRSelectionInfo
                ' Unlike the wizard handlers, ASACLInfo is passed here with no IsAuditReport
                ' check.
                objPowerSearchReports.ASACLInfo = AuditInfoSelection
                objPowerSearchReports.MdiParent = Me
                objPowerSearchReports.Show()
                objPowerSearchReports.Refresh()
                objPowerSearchReports.BringToFront()
                objPowerSearchReports.Collect(False)

                bRSelectionInfo = Nothing
                objPowerSearchReports = Nothing
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "UserProfilemMangerClick")
        End Try
    End Sub

    ''' <summary>
    ''' No Handles clause wires this method. It calls InvokeShareProfileDialog rather than
    ''' InvokeShareProfileManager, and any exception propagates to the caller.
    ''' </summary>
    Private Sub OnShareProfileClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim mObjShareProfile As New NTFSAuditorDomainScanner.ShareProfile
        mObjShareProfile.ErrorLogFileName = NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True)
        mObjShareProfile.AppPath = NTFSAuditorCommon.mGlob.CurrentPath("", False)
        mObjShareProfile.InvokeShareProfileDialog()
    End Sub
    Private Sub OnCollectAllUserGroupAccounts(ByVal GStrConnection As String, ByVal DomainName As String)
        Try

            ' Resource and tab names are written into the shared data handler before the
            ' enumerator receives it, so they are already set for the table check and collection.
            StartupHelpers.GObj_DataHandler.GStr_Resource = "Reports"
            StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"
            Dim mObjEnum As NTFSAuditorManager.Enumerator
            mObjEnum = New NTFSAuditorManager.Enumerator
            mObjEnum.GObj_DataHandler = StartupHelpers.GObj_DataHandler

            ' Only values MDB and SQL run a table check; any other value goes straight to
            ' collection with no check.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                StartupHelpers.GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If
            ' Both credentials start empty and go through GetUserNamePasswordForDomain to
            ' CollectUsersAndGroups. If that lookup leaves them unchanged, collection runs with
            ' empty strings.
            Dim str_DomainUser, str_DomainPwd As String
            str_DomainUser = String.Empty
            str_DomainPwd = String.Empty
            ADConnectionManager.GetUserNamePasswordForDomain(DomainName, str_DomainUser, str_DomainPwd)
            mObjEnum.CollectUsersAndGroups(GStrConnection, DomainName, str_DomainUser, str_DomainPwd, False)
            mObjEnum = Nothing

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CollectAllUserAndGroupAccounts")
        End Try
    End Sub

    Private Sub OnSecondPlaceholderClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseEnter
    End Sub
    Private Sub OnThirdPlaceholderClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub OnFourthPlaceholderClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EmailToolStripMenuItem.Click

    End Sub

    ''' <summary>
    ''' The wizard is built with True, shown modally and disposed as soon as it closes.
    ''' </summary>
    Private Sub OnConfigurationWizardClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConfigurationWizardToolStripMenuItem.Click
        Try
            Dim objClsconfig As New NTFSAUDITOR.frmStartupWizard(True)
            objClsconfig.ShowDialog()
            objClsconfig.Dispose()
            objClsconfig = Nothing
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "mdifrm", "ConfigurationWizardToolStripMenuItem")
        End Try
    End Sub

    Private Sub OnFifthPlaceholderClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave


    End Sub

    ''' <summary>
    ''' Two menu items share this handler, so both open the same share profile manager.
    ''' </summary>
    Private Sub OnShareProfileManagerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SharesToolStripMenuItem.Click, SharesToolStripMenuItem1.Click
        Try

            Dim mObjShareProfile As New NTFSAuditorDomainScanner.ShareProfile
            mObjShareProfile.ErrorLogFileName = NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True)
            mObjShareProfile.AppPath = NTFSAuditorCommon.mGlob.CurrentPath("", False)
            mObjShareProfile.InvokeShareProfileManager()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ToolStripMenuItem3_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors OnNewSearchClick step for step, differing only in the "SACL" wizard argument and the
    ''' logged method name.
    ''' </summary>
    Private Sub OnAuditingSaclClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AuditingSACLToolStripMenuItem.Click
        Dim objPowerSearchWizard As NTFSAUDITOR.frmPowerSearchWizard = Nothing
        Dim objPowerSearchReports As NTFSAUDITOR.frmPowerSearchReports = Nothing
        Dim bRSelectionInfo As NTFSAUDITOR.BuiltinReportSelectionInfo = Nothing
        Dim AuditInfoSelection As AuditInfoSelection = Nothing
        Try


            AuditInfoSelection = New AuditInfoSelection
            bRSelectionInfo = New NTFSAUDITOR.BuiltinReportSelectionInfo
            ' As in OnNewSearchClick, the sender's Tag must read "Power Search" for the wizard to
            ' be created.
            If sender.Tag = "Power Search" Then
                bRSelectionInfo.ReportCategory = "Power Search"
                bRSelectionInfo.IspermissionReport = True
                bRSelectionInfo.IsSearchReport = True
                DatabaseHelper.IsSearchReport = True
                objPowerSearchWizard = New NTFSAUDITOR.frmPowerSearchWizard("SACL")
            Else
                bRSelectionInfo = Nothing
            End If
            ' The report below opens only if the SACL wizard sets this flag False on the shared
            ' selection object.
            bRSelectionInfo.IsDialogCancelled = True
            objPowerSearchWizard.BRSelectionInfoObject = bRSelectionInfo
            objPowerSearchWizard.ASACLInfo = AuditInfoSelection
            objPowerSearchWizard.IsInputFromActionPane = False
            objPowerSearchWizard.ShowDialog()
            objPowerSearchWizard.Dispose()
            objPowerSearchWizard = Nothing
            If bRSelectionInfo.IsDialogCancelled = False Then

                objPowerSearchReports = New NTFSAUDITOR.frmPowerSearchReports
                objPowerSearchReports.BRSelectionInfoObject = bRSelectionInfo
                If bRSelectionInfo.IsAuditReport Then
                    objPowerSearchReports.ASACLInfo = AuditInfoSelection
                End If
                objPowerSearchReports.MdiParent = Me
                objPowerSearchReports.Show()
                objPowerSearchReports.Refresh()
                objPowerSearchReports.BringToFront()
                objPowerSearchReports.Collect(False)
                objPowerSearchReports = Nothing

            End If
            bRSelectionInfo = Nothing
            objPowerSearchWizard = Nothing
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AuditingSACLToolStripMenuItem")
        End Try
    End Sub

End Class
End Namespace
