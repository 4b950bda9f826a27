' Handles the main MDI window's menu, toolbar and status-strip clicks for the reporting UI.
' Toolbar buttons and status labels are sent to the menu handlers by their Tag or trimmed text, so
' a click on either reaches the same code. Print and export check the active child's form name and
' selection info to pick one of two paths: a permission path that copies the child's grid into a
' DataTable, or an SQL-query path that first resolves server and domain from the child's tree. The
' Domains and Resources windows share _pendingReportName, which the next such window takes and
' clears, and the global data handler is copied and restored around the schedule dialog. Option
' Strict Off lets these handlers reach child-form members such as Grd1 and BRSelectionInfoObject
' through late binding on ActiveMdiChild.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.io
Imports NTFSAuditorManager
Imports NTFSAuditorCommon.mGlob
Namespace ReportScheduling
Partial Friend Class MainForm
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Declared WithEvents so that OnToolStripItemClick can list it in its Handles clause. builtin
    ''' below is declared the same way for the same reason.
    ''' </summary>
    Public WithEvents domains As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' A grid control used as the status-strip progress display. ShowPbar positions and shows it,
    ''' and HidePbar removes its columns and hides it.
    ''' </summary>
    Public WithEvents vssProgBar As System.Windows.Forms.DataGridView
    Public WithEvents builtin As System.Windows.Forms.ToolStripDropDownButton

    Public Sub mnuHelpAbout_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MnuHelpAbout.Click
        ShowAboutDialog(Me, My.Resources.abtlogo, False)
        ' If the path flag is set when the about dialog returns, the app is re-initialized. The
        ' flag is then cleared so the same change is applied only once.
        If blnIsPathChanged Then
            InitializeForAppChanges()
            blnIsPathChanged = False
        End If
        ' The Eval and Full types both get the evaluation title, and every other type gets the
        ' plain title.
        If gVssEvalType = VSSEvalType.VssEvalTypeEval Or gVssEvalType = VSSEvalType.VssEvalTypeFull Then
            Me.Text = "NTFS Security Auditor v2.0 (Evaluation Version)"
        Else
            Me.Text = "NTFS Security Auditor v2.0"
        End If
        ' The main form closes after the dialog if the type is expired, if the global expired flag
        ' is set, or if no license type is loaded.
        If gVssEvalType = VSSEvalType.VSSEvalTypeExpired Or gblnEvalExpired Or IsNothing(gstrLicenseType) Then Me.Close()


    End Sub
    Public Sub mnuHelpContents_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MnuHelpContents.Click
        Try
            Dim strHelpFileName As String = "NTFS Security Auditor.chm"
            Dim strHelpFilePath As String = ProgramFilePath(strHelpFileName, True)
            ' The help file is looked up by name through ProgramFilePath. When it is missing, the
            ' warning names the folder that was searched, and any exception during lookup or
            ' display is reported as an error box.
            If File.Exists(strHelpFilePath) Then
                System.Windows.Forms.Help.ShowHelp(Me, strHelpFilePath)
            Else
                MessageBox.Show("Unable to show help contents as help document() 'NTFS Security Auditor.chm' is not found in '" & ProgramFilePath("", True) & "'.", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Catch exp As Exception
            MessageBox.Show("The following error occurred while  launching help file: " & ControlChars.NewLine & exp.Message, "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
	Public Sub MnuHelpReadMe_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MnuHelpReadMe.Click
		frmReadMe.ShowDialog()
		' Assigning Nothing to a My.Forms default instance disposes it, so the next menu click
		' builds a new dialog.
		frmReadMe = Nothing
	End Sub
	
	Public Sub MnuHelpTips_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MnuHelpTips.Click
		frmTips.ShowDialog()
		frmTips = Nothing
	End Sub
	Public Sub MnuNewDomains_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MnuNewDomains.Click
		Dim newDomains As New DomainsForm
		Me.Refresh()
		' A tab name queued in _pendingReportName is passed to the new window only when ISEmpty
		' says it has a value.
		If Not ISEmpty(_pendingReportName) Then
			newDomains.SelectedTabNameFromAP = _pendingReportName
		End If
		newDomains.Show()
		' Cleared once the window is shown, so a later Domains or Resources window does not get
		' the same tab name again.
		_pendingReportName = String.Empty
	End Sub
	
	''' <summary>
	''' Has no Handles clause; it is reached through the "builtin" tag in OnToolStripItemClick. The
	''' shared instance is made a child of this form before it is shown.
	''' </summary>
	Public Sub MnuNewReports_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		NTFSAUDITOR.frmViewBuiltinReports.MdiParent = Me
		Me.Refresh()
		NTFSAUDITOR.frmViewBuiltinReports.Show()
	End Sub
	Public Sub MnuNewResources_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MnuNewResources.Click
		Dim newResources As New ResourcesForm
		If Not ISEmpty(_pendingReportName) Then
			newResources.SelectedTabNameFromAP = _pendingReportName
		End If
		Me.Refresh()
		newResources.Show()
		_pendingReportName = String.Empty
	End Sub
	
	Public Sub MnuReportExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MnuReportExit.Click
		Me.Close()
	End Sub

    Private Sub MnuPopupPowerExport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MnuPopupPowerExport.Click
        ScheduleForm.ShowDialog()
    End Sub
	
    Public Sub mnuReportPreview_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MnuReportPrint.Click

    End Sub
    Public Sub mnuReportPrint_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MnuReportPrint.Click, MnuPopupPreview.Click
        Dim strServerName As String = String.Empty
        Dim strDomainName As String = String.Empty
       
        Me.Refresh()
        LockWindowUpdate(CInt(ActiveMdiChild.Handle.ToInt32))
        Call ShowEvalMessageForPrint()
        ' Built-in and power-search report windows go to the DataTable-based viewer, and every
        ' other child goes to the SQL-query viewer.
        If (ActiveMdiChild.Name = "frmBuiltinReport") Or (ActiveMdiChild.Name = "frmPowerSearchReports") Then
            ' For a permission report that is not a search, the grid is copied unchanged and no
            ' header name is set.
            If ActiveMdiChild.BRSelectionInfoObject.IspermissionReport And Not ActiveMdiChild.BRSelectionInfoObject.IsSearchReport Then
                Dim dt_PermissionData As New Data.DataTable
                SavePermissionDataInTableForReportViwer(ActiveMdiChild.Grd1, dt_PermissionData)
                ShowReportViewerForPermissionReports(ActiveMdiChild, dt_PermissionData, NTFSAuditorCommon.mVariables.ReportViewerShowTypeEnum.ShowReportViewWindow, ActiveMdiChild.FieldDisplayName, "Nothing", "Nothing", ActiveMdiChild.ReportDate)

            Else
                If ActiveMdiChild.BRSelectionInfoObject.IsSearchReport Then
                    ' For search reports, the header comes from the saved search name. The unsaved
                    ' placeholder is matched without regard to case, so "<NEW SEARCH(UNSAVED)>"
                    ' also becomes "New search(unsaved)", without the angle brackets.
                    If (String.Equals(ActiveMdiChild.BRSelectionInfoObject.SearchReportName, "<New search(unsaved)>", StringComparison.InvariantCultureIgnoreCase)) Then
                        ActiveMdiChild.ReportHeaderName = "New search(unsaved)"
                    Else

                        ActiveMdiChild.ReportHeaderName = ActiveMdiChild.BRSelectionInfoObject.SearchReportName
                    End If
                End If
                Dim dt_PermissionData As New Data.DataTable
                SavePermissionDataInTableForReportViwer(ActiveMdiChild.Grd1, dt_PermissionData)
                ShowReportViewerForPermissionReports(ActiveMdiChild, dt_PermissionData, NTFSAuditorCommon.mVariables.ReportViewerShowTypeEnum.ShowReportViewWindow, ActiveMdiChild.FieldDisplayName, "Nothing", "Nothing", ActiveMdiChild.ReportDate)
            End If
        Else
            ' GetDomainHost fills strServerName and strDomainName from the child's tree and the
            ' current resource. Both are then passed to the viewer along with the child's query
            ' and database name.
            Call GetDomainHost(ActiveMdiChild.tvwEnterprise, GObj_DataHandler.GStr_Resource, strServerName, strDomainName)
            ShowReportViewerEX(ActiveMdiChild, ActiveMdiChild.ReportViewerSQLQuery, ActiveMdiChild.ReportDBName, NTFSAuditorCommon.mVariables.ReportViewerShowTypeEnum.ShowReportViewWindow, "", strServerName, strDomainName, False, Nothing)
        End If

        LockWindowUpdate(0)
    End Sub
	
    Public Sub MnuReportRefresh_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MnuReportRefresh.Click, MnuPopupRefresh.Click
        ' Runs the same refresh as the F5 key, with no source control given.
        Call RefreshData(Keys.F5, NTFSAuditorCommon.mVariables.SourceControlEnum.SourceControlNothing)
    End Sub
    Private Sub ShowPowerExportDialog()
        PowerExportForm.ShowDialog()
    End Sub


    Public Sub mnuSysInfoCurrentStatus_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
    End Sub
    
    ''' <summary>
    ''' Routes toolbar menu items by their Tag string. Items whose Tag matches no Case, for example
    ''' the compare or favorites items unless their tags match, do nothing here.
    ''' </summary>
    Private Sub OnToolStripMenuItemClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles builtinreports.Click, standardreports.Click, scheduledtasks.Click, customize.Click, filter.Click, preview.Click, export.Click, exportplus.Click, printplus.Click, schedule.Click, compare.Click, customreport.Click, favorites.Click, print.Click, ArchiveSchedulesToolStripMenuItem.Click
        Dim oButton As ToolStripItem
        oButton = CType(sender, ToolStripItem)
        Select Case oButton.Tag
            Case "customize"
                MnuToolCustomize_Click(MnuToolCustomize, New System.EventArgs())
            Case "filter"
                MnuToolFilter_Click(MnuToolFilter, New System.EventArgs())
            Case "preview"
                mnuReportPreview_Click(MnuReportPrint, New System.EventArgs())
            Case "export"
                MnuToolExport_Click(MnuToolExport, New System.EventArgs())
            Case "schedule"
                ' The schedule dialog is opened through CopyDataHandler, so that any changes it
                ' makes to the global data handler are undone afterwards.
                CopyDataHandler()
            Case "standardreports"
                ' Builds a new standard-type task in "Create" mode and fills it from current data
                ' through MoveDataForTaskEx with "Temp". It then hands the task to the shared
                ' export dialog, shows that dialog modally, and resets the shared instance so the
                ' next use starts fresh.
                Dim objTask As New ScheduledTask()
                objTask.Mode = "Create"
                objTask.TaskType = NTFSAuditorCommon.mGlob.TaskTypeEnum.TaskTypeStandard
                MoveDataForTaskEx("Temp", objTask)
                Dim frmStdExport As New PowerExportForm
                PowerExportForm.gTaskSettings = objTask
                PowerExportForm.ShowDialog()
                objTask = Nothing
                PowerExportForm = Nothing
            Case "scheduledtasks"
                ScheduleForm.ShowDialog()
            Case "arkhivestandardreports"
                Dim objTask As New ScheduledTask()
                objTask.Mode = "Create"
                objTask.TaskType = NTFSAuditorCommon.mGlob.TaskTypeEnum.TaskTypeStandard
                MoveDataForTaskEx("Temp", objTask)
                ArchiveExportForm.gTaskSettings = objTask
                ArchiveExportForm.ShowDialog()
                objTask = Nothing
                ArchiveExportForm = Nothing
        End Select
    End Sub
    Public Sub MnuToolCustomize_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MnuToolCustomize.Click, MnuPopupCustomize.Click
        ' Does nothing when there is no active child or when the child is frmADReports.
        If Not ActiveMdiChild Is Nothing Then
            If ActiveMdiChild.Name <> "frmADReports" Then
                CustomViewForm.ShowDialog()
            End If

        End If
    End Sub

    
    ''' <summary>
    ''' Follows the same branching as mnuReportPrint_Click, but asks the viewer for its export
    ''' dialog instead of the view window.
    ''' </summary>
    Public Sub MnuToolExport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MnuToolExport.Click, MnuPopupExport.Click

        Dim strServerName As String = String.Empty
        Dim strDomainName As String = String.Empty
        Me.Refresh()
        LockWindowUpdate(CInt(ActiveMdiChild.Handle.ToInt32))
        If (ActiveMdiChild.Name = "frmBuiltinReport") Or (ActiveMdiChild.Name = "frmPowerSearchReports") Then
            If ActiveMdiChild.BRSelectionInfoObject.IspermissionReport And Not ActiveMdiChild.BRSelectionInfoObject.IsSearchReport Then
                Dim dt_PermissionData As New Data.DataTable
                SavePermissionDataInTableForReportViwer(ActiveMdiChild.Grd1, dt_PermissionData)
                ShowReportViewerForPermissionReports(ActiveMdiChild, dt_PermissionData, NTFSAuditorCommon.mVariables.ReportViewerShowTypeEnum.ShowExportDialog, ActiveMdiChild.FieldDisplayName, "Nothing", "Nothing", ActiveMdiChild.ReportDate)

            Else
                If ActiveMdiChild.BRSelectionInfoObject.IsSearchReport Then
                    If (String.Equals(ActiveMdiChild.BRSelectionInfoObject.SearchReportName, "<New search(unsaved)>", StringComparison.InvariantCultureIgnoreCase)) Then
                        ActiveMdiChild.ReportHeaderName = "New search(unsaved)"
                    Else

                        ActiveMdiChild.ReportHeaderName = ActiveMdiChild.BRSelectionInfoObject.SearchReportName
                    End If
                End If
                Dim dt_PermissionData As New Data.DataTable
                SavePermissionDataInTableForReportViwer(ActiveMdiChild.Grd1, dt_PermissionData)
                ShowReportViewerForPermissionReports(ActiveMdiChild, dt_PermissionData, NTFSAuditorCommon.mVariables.ReportViewerShowTypeEnum.ShowExportDialog, ActiveMdiChild.FieldDisplayName, "Nothing", "Nothing", ActiveMdiChild.ReportDate)
            End If

        Else
            Call GetDomainHost(ActiveMdiChild.tvwEnterprise, GObj_DataHandler.GStr_Resource, strServerName, strDomainName)
            ShowReportViewerEX(ActiveMdiChild, ActiveMdiChild.ReportViewerSQLQuery, ActiveMdiChild.ReportDBName, NTFSAuditorCommon.mVariables.ReportViewerShowTypeEnum.ShowExportDialog, "", strServerName, strDomainName, False, Nothing)
        End If


        LockWindowUpdate(0)
    End Sub
	
	Public Sub MnuToolFilter_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MnuToolFilter.Click, MnuPopupFilter.Click
        ' A new filter dialog is made for each click and shown modally, owned by this form.
        Dim dlgFilter As New FilterForm
        dlgFilter.ShowDialog(Me)
        dlgFilter = Nothing
	End Sub

    Public Sub MnuToolScanProfiles_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MnuToolScanProfiles.Click
    End Sub
	
	''' <summary>
	''' Saves the global data handler before the schedule dialog runs and copies it back afterwards.
	''' Whatever the dialog changes in the global state is therefore reverted, so the main window
	''' keeps the data it had before.
	''' </summary>
	Private Sub CopyDataHandler()
		Dim oOldDM As Object = New DataHandler()
		oOldDM.Copy(GObj_DataHandler)
		ScheduleForm.ShowDialog()
		ScheduleForm = Nothing
		GObj_DataHandler.Copy(oOldDM)
		oOldDM = Nothing
	End Sub
	
	Public Sub mnuviewtoolbar_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MnuViewToolbar.Click
        ' The menu check mark and the toolbar visibility are set from the same value, so they stay
        ' in step.
        MnuViewToolbar.Checked = Not MnuViewToolbar.Checked
        TbrMain.Visible = MnuViewToolbar.Checked
	End Sub
	
	Public Sub mnuViewTree_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MnuViewTree.Click
        ' With no child window, the Tree menu item is hidden and the active-window count is reset
        ' to 0. Otherwise the check mark is flipped and the child's tree is shown or hidden to
        ' match it.
        If ActiveMdiChild Is Nothing Then
            MnuViewTree.Visible = False
            GI_ActiveWindows = 0
        Else
            If MnuViewTree.Checked = True Then
                MnuViewTree.Checked = False
                SetTreeVisible(ActiveMdiChild, False)
            Else
                MnuViewTree.Checked = True
                SetTreeVisible(ActiveMdiChild, True)
            End If
        End If
	End Sub
	
	''' <summary>
	''' Each Window menu item maps directly onto one MdiLayout mode for the child windows.
	''' </summary>
	Public Sub mnuWindowArrange_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MnuWindowArrange.Click
		Me.LayoutMdi(System.Windows.Forms.MdiLayout.ArrangeIcons)
	End Sub
	
	Public Sub MnuWindowCascade_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MnuWindowCascade.Click
		Me.LayoutMdi(System.Windows.Forms.MdiLayout.Cascade)
	End Sub
	
	Public Sub MnuWindowTileHoriz_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MnuWindowTileHoriz.Click
		Me.LayoutMdi(System.Windows.Forms.MdiLayout.TileHorizontal)
	End Sub
	
	Public Sub MnuWindowTileVert_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MnuWindowTileVert.Click
		Me.LayoutMdi(System.Windows.Forms.MdiLayout.TileVertical)
	End Sub
	
    Private Sub OnStatusLabelClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WarningLabel.Click, filterStatus.Click, custom.Click, MessageLabel.Click, ProgressLabel.Click
        Dim oSB As ToolStripStatusLabel
        oSB = CType(sender, ToolStripStatusLabel)
        ' Labels are matched on their trimmed text, so " Filtered " opens the filter dialog. Text
        ' other than "Filtered" or "Customized" does nothing.
        Dim op As String = Trim(oSB.Text)
        Select Case op
            Case "Filtered"
                MnuToolFilter_Click(MnuToolFilter, New System.EventArgs())
            Case "Customized"
                MnuToolCustomize_Click(MnuToolCustomize, New System.EventArgs())
        End Select
    End Sub
	
   
    ''' <summary>
    ''' Routes toolbar buttons by Tag to the matching menu handler. print is also listed in
    ''' OnToolStripMenuItemClick, which has no "print" case, so only this handler acts on that
    ''' button.
    ''' </summary>
    Private Sub OnToolStripItemClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles powerexport.Click, tools.Click, print.Click, HelpButton.Click, domains.Click, resourcesEx.Click, builtin.Click
        Dim oButton As ToolStripItem
        oButton = CType(sender, ToolStripItem)
        Select Case oButton.Tag
            Case "domains"
                MnuNewDomains_Click(MnuNewDomains, New System.EventArgs())
            Case "resources"
                MnuNewResources_Click(MnuNewResources, New System.EventArgs())
            Case "print"
                mnuReportPrint_Click(MnuReportPrint, New System.EventArgs())
            Case "help"
                mnuHelpContents_Click(MnuHelpContents, New System.EventArgs())
            Case "builtin"
                MnuNewReports_Click(MnuNewReports, New System.EventArgs())
        End Select
    End Sub

    'Show the progress bar on the status strip
    Public Sub ShowPbar()
        With vssProgBar
            ProgressLabel.Visible = True
            ' Places the progress grid 284 pixels in from the right edge of the status strip. For
            ' example, a strip 1000 pixels wide puts its left edge at 716.
            .Left = SbrMain.Width - 284
            .Visible = True
            MessageLabel.Visible = True
            ' Brought to the front so the grid draws over the status strip items, then the strip
            ' is repainted right away.
            .BringToFront()
            SbrMain.Refresh()
        End With
    End Sub
    Public Sub HidePbar()
        vssProgBar.ColumnCount = 0 'clear all the columns, if any
        vssProgBar.Visible = False
        ProgressLabel.Visible = False
        ' The message text is cleared before the label is hidden, so the next ShowPbar does not
        ' show old text.
        MessageLabel.Text = System.String.Empty
        MessageLabel.Visible = False
        SbrMain.Refresh()
    End Sub

    'Shows or hides the warning label on the status bar, indicating that the
    'current operation was halted due to user request
    Public Sub SetCancelled(ByRef ABCancelledFlag As Boolean)
        ' Only reads the flag; the ByRef parameter is never assigned in this method.
        WarningLabel.Visible = ABCancelledFlag
    End Sub

End Class
End Namespace
