Namespace ReportScheduling
''' <summary>
''' The Reports pane of the main window (fraActionPane with its splitter, and the collapsed strip
''' tbAction): close, auto hide (_isUpdating, mirrored by the pane menu's Auto Hide check), show
''' from the strip, View > Reports Pane, and hiding again after an action in auto-hide mode
''' (tmrAction, started by the tree handlers); View > Show Startup Wizard.
''' </summary>
Partial Friend Class MainForm
    Private Sub ActivateMDIForm()
        Me.Activate()
    End Sub

    Private Sub lbl_AutoHideAction_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pbAutoHide.Click, cmnuActionAutoHide.Click
        _isUpdating = Not _isUpdating
        ShowActionPane(Not _isUpdating)
    End Sub

    Private Sub OnShowActionFrameClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tlpShowActionFrame.Click
        ShowActionPane(True)
    End Sub

    Private Sub OnActionTimerTick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrAction.Tick
        tmrAction.Stop()
        If _isUpdating Then ShowActionPane(False)
    End Sub

    Private Sub OnCloseActionPaneClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles pbClose.Click, cmnuActionClose.Click
        mnuActionPane.Checked = False
        fraActionPane.Visible = False
        Splitter1.Visible = False
        tbAction.Visible = False
    End Sub

    Private Sub OnActionPaneMenuClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuActionPane.Click
        mnuActionPane.Checked = Not mnuActionPane.Checked
        If mnuActionPane.Checked Then
            ShowActionPane(True)
        Else
            OnCloseActionPaneClick(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' Shows the pane, or collapses it to the strip (auto hide).
    ''' </summary>
    Private Sub ShowActionPane(ByVal blnShow As Boolean)
        fraActionPane.Visible = blnShow
        Splitter1.Visible = blnShow
        tbAction.Visible = Not blnShow
    End Sub

    Private Sub OnStartupWizardMenuClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles StartupWizardMenuItem.Click
        StartupWizardMenuItem.Checked = Not StartupWizardMenuItem.Checked
        DatabaseHelper.SetStartupWizardVisibleSetting(StartupWizardMenuItem.Checked)
    End Sub
End Class
End Namespace
