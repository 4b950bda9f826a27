' Runs the main report window's lifecycle. On load it sets the title, toolbar images, status-bar
' indicators, action-pane and startup-wizard state from stored settings, then checks the Reports
' tables for the configured back end. On activation it passes the active child window and a
' resource category to DatabaseHelper.FormActivate while window painting is locked. On resize it
' keeps the progress bar placed in the status bar. On close it releases shared objects and deletes
' .ark files. SetDataAvailable enables report commands from the active child's grid.
Imports VB = Microsoft.VisualBasic
Imports NTFSAuditorCommon

Namespace ReportScheduling
Partial Friend Class MainForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents PrintMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents EmailToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ScanProfileManager As System.Windows.Forms.ToolStripDropDownButton
    Public WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents iml16by16BMPbackup As System.Windows.Forms.ImageList
    Public WithEvents PowerSearch As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents StartupWizardMenuItem As System.Windows.Forms.ToolStripMenuItem

    Private _actionBusy As Boolean = False

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Errors from InitializeComponent only show a message box, so the form is still constructed
    ''' even if some controls were not set up.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        Try
            Me.InitializeComponent()

        Catch exp As Exception
            MsgBox(exp.Message)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' The active report window, late bound: callers read its own members (tvwEnterprise, Grd1,
    ''' BRSelectionInfoObject, ReportDate ...), which the Form type does not have.
    ''' </summary>
    Public Shadows ReadOnly Property ActiveMdiChild() As Object
        Get
            Return MyBase.ActiveMdiChild
        End Get
    End Property

    ''' <summary>
    ''' Stored in _isReportLoaded, so a value set here is the same one code reading that field sees.
    ''' </summary>
    Public Property ISPrinterAvailable() As Boolean
        Get
            Return _isReportLoaded
        End Get
        Set(ByVal value As Boolean)
            _isReportLoaded = value
        End Set
    End Property


    ''' <summary>
    ''' Runs only when a child exists, because ActivateChildForm reads the child's Name and other
    ''' members.
    ''' </summary>
    Private Sub HandleActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        If Not (ActiveMdiChild Is Nothing) Then
            Call ActivateChildForm()
        End If

    End Sub

    Private Sub ActivateChildForm()

        ' Suspends painting of this window while the child is activated, so the switch does not
        ' flicker; passing 0 at the end releases the lock.
        Call DatabaseHelper.LockWindowUpdate(Me.Handle.ToInt32)

        ' Lower-casing makes the match case-insensitive, so "frmUser" matches "frmuser". A name
        ' not listed gets no FormActivate call but still unlocks painting.
        Select Case VB.LCase(ActiveMdiChild.Name)
            Case "frmuser"
                Call DatabaseHelper.FormActivate(ActiveMdiChild, "Users")

            Case "frmsysteminfo"
                ' The system-info window supplies its own category instead of a fixed string.
                Call DatabaseHelper.FormActivate(ActiveMdiChild, ActiveMdiChild.ResourceCategoryName)

            Case "frmservices"
                Call DatabaseHelper.FormActivate(ActiveMdiChild, "Services")

            Case "frmresources"
                Call DatabaseHelper.FormActivate(ActiveMdiChild, "Resources")

            Case "frmregistry"
                Call DatabaseHelper.FormActivate(ActiveMdiChild, "Registrys")

            Case "frmpolicies"
                Call DatabaseHelper.FormActivate(ActiveMdiChild, "Policies")

            Case "frmevents"
                Call DatabaseHelper.FormActivate(ActiveMdiChild, "Events")

            Case "frmdomains"
                Call DatabaseHelper.FormActivate(ActiveMdiChild, "Domains")

            Case "frmbuiltinreport"
                Call DatabaseHelper.FormActivate(ActiveMdiChild, "Reports")

        End Select

        Call DatabaseHelper.LockWindowUpdate(0)

    End Sub

    Private Sub HandleLoad(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strstartup As String = String.Empty
        Dim strAutoHide As String = String.Empty
        Dim strStartupWiz As String = String.Empty
        Dim strADMode As String = String.Empty

        ' Any failure in the steps below shows its description and skips every later step,
        ' including the table check and resize.
        On Error GoTo show_err

        ' Setting _isFiltered to True lets HandleResize position the progress bar.
        _isFiltered = True
        _isBusy = False


        'Added to set Help file name in the help provider namespace property.
        HelpProvider1.HelpNamespace = mGlob.CurrentPath("NTFS Security Auditor.chm", True)

        Me.Text = "NTFS Security Auditor v2.0"

        If mGlob.gVssEvalType = mGlob.VSSEvalType.VssEvalTypeEval Or mGlob.gVssEvalType = mGlob.VSSEvalType.VSSEvalTypeExpired Then
            Me.Text = Me.Text & " (Evaluation Version)"
        End If

        Call AssignToolbarImageKeys()

        ' Resets the indicators. With no active windows, SetDataAvailable(False) also disables all
        ' report commands.
        Call SetCancelled(False)
        Call SetFiltered(False)
        Call SetCustomized(False)
        Call SetDataAvailable(False)

        ' Re-parents the progress bar into the status bar so it draws there. HandleResize keeps it
        ' near the right edge.
        Call WindowsNetwork.User32.SetParent(vssProgBar.Handle.ToInt32, SbrMain.Handle.ToInt32)

        Call HidePbar()
        Call LoadReportTree()

        ToolTip1.SetToolTip(Me.pbClose, "Close")
        ToolTip1.SetToolTip(Me.pbAutoHide, "Auto Hide")

        Me.mnuActionPane.Checked = False
        MnuViewTree.Enabled = False


        ActivateMDIForm()


        ' If the settings cannot be read, the action-pane menu stays unchecked and EnumerationMode
        ' keeps its current value.
        If DatabaseHelper.GetActionPaneSetting(strstartup, strAutoHide, "", strADMode) = True Then

            If IIf(strstartup = "Y", True, False) Then
                Me.mnuActionPane.Checked = True
            Else
                Me.mnuActionPane.Checked = False
            End If

            'This code is added to enable the display mode for the discovery component
            If strADMode = "B" Then
                ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.BrowserService
            ElseIf strADMode = "A" Then
                ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.ActiveDirectory
            End If

            If Me.mnuActionPane.Checked Then

                ' Auto-hide "Y" runs the auto-hide click handler as if pbAutoHide were clicked,
                ' then shows tbAction.
                If IIf(strAutoHide = "Y", True, False) Then
                    Call lbl_AutoHideAction_Click(Me.pbAutoHide, New System.EventArgs)
                    Me.tbAction.Visible = True
                Else
                    Me.tbAction.Visible = False
                End If
            Else
                Me.fraActionPane.Visible = False
            End If
        End If

        ' On first load the wizard is always shown and the menu checked. Later loads show it only
        ' when the stored setting is "Y".
        If NTFSAuditorCommon.mGlob.IsFirstTimeLoad = False Then
            If DatabaseHelper.GetStartupWizardSetting(strStartupWiz, "") = True Then
                If VB.IIf(strStartupWiz = "Y", True, False) Then
                    Me.StartupWizardMenuItem.Checked = True
                    ' ShowDialog blocks until the wizard closes. A form shown modally is not
                    ' disposed on close, so Dispose is called explicitly.
                    Dim frmStartupWiz As New NTFSAUDITOR.frmStartupWizard(True)
                    frmStartupWiz.ShowDialog()
                    frmStartupWiz.Dispose()
                    frmStartupWiz = Nothing
                Else
                    Me.StartupWizardMenuItem.Checked = False
                End If
            End If
        Else
            Dim frmStartupWiz As New NTFSAUDITOR.frmStartupWizard(True)
            frmStartupWiz.ShowDialog()
            frmStartupWiz.Dispose()
            frmStartupWiz = Nothing

            Me.StartupWizardMenuItem.Checked = True
        End If

        Refresh()

        ' An MDB back end uses CheckDb. Every other back end uses the SQL table check. Both are
        ' for "Reports".
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            StartupHelpers.GObj_DataHandler.CheckDb("Reports")
        Else
            StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Reports")
        End If


        ' Calls the resize handler once so the progress bar is placed for the initial window size.
        Me.HandleResize(Me, New System.EventArgs)


        Exit Sub

show_err:
        MsgBox(VB.Err.Description, MsgBoxStyle.Exclamation)

    End Sub
    ''' <summary>
    ''' Each drop-down item with a non-empty Tag uses that Tag as its image key in ImgToolBar. A
    ''' Nothing Tag compares equal to "" in VB, so untagged items are skipped.
    ''' </summary>
    Private Sub AssignNewReportsImageKeys()
        TbrMain.ImageList = Me.ImgToolBar

        Dim intCount As Short
        With newreports.DropDownItems
            For intCount = 0 To .Count - 1
                If .Item(intCount).Tag <> "" Then
                    .Item(intCount).ImageKey = CType(.Item(intCount).Tag, String)
                End If
            Next
        End With
    End Sub
    Private Sub AssignToolbarImageKeys()

        ' An item whose Tag cannot be used as a key is skipped, and the loop goes on to the next
        ' item.
        On Error Resume Next
        TbrMain.ImageList = Me.ImgToolBar
        Dim intCount As Short
        With TbrMain.Items
            For intCount = 0 To .Count - 1
                If .Item(intCount).Tag <> "" Then
                    .Item(intCount).ImageKey = CType(.Item(intCount).Tag, String)
                End If
            Next
        End With
    End Sub

    Public Sub SetFiltered(ByRef ABFilteredFlag As Boolean)
        filterStatus.Visible = ABFilteredFlag
    End Sub
    Public Sub SetDataAvailable(ByRef ABFlag As Boolean)

        On Error GoTo ErrHandler

        ' For the "Registrys" resource, filtering is always disabled and its indicator hidden,
        ' whatever ABFlag says.
        If StartupHelpers.GObj_DataHandler.GStr_Resource <> "Registrys" Then
            filter.Enabled = ABFlag
            MnuToolFilter.Enabled = ABFlag
        Else
            Call SetFiltered(False)
            filter.Enabled = False
            MnuToolFilter.Enabled = False
        End If

        customize.Enabled = ABFlag
        MnuToolCustomize.Enabled = ABFlag

        ' Report commands depend on the open-window count and the child's grid, not on ABFlag.
        If NTFSAuditorCommon.mGlob.GI_ActiveWindows = 0 Then
            MnuReportRefresh.Enabled = False
            print.Enabled = False
            MnuReportPrint.Enabled = False
            preview.Enabled = False
            export.Enabled = False
            MnuToolExport.Enabled = False
            EmailToolStripMenuItem.Enabled = False

        Else
            ' Refresh needs at least one column, while the other commands need a row. For example,
            ' a grid with 3 columns and 0 rows enables Refresh but leaves print, preview, export
            ' and email disabled. Grd1 is late bound, so a child without it goes to the handler.
            MnuReportRefresh.Enabled = ActiveMdiChild.Grd1.columncount > 0
            print.Enabled = ActiveMdiChild.Grd1.RowCount >= 1
            MnuReportPrint.Enabled = ActiveMdiChild.Grd1.RowCount >= 1
            preview.Enabled = ActiveMdiChild.Grd1.RowCount >= 1
            export.Enabled = ActiveMdiChild.Grd1.RowCount >= 1
            MnuToolExport.Enabled = ActiveMdiChild.Grd1.RowCount >= 1
            EmailToolStripMenuItem.Enabled = ActiveMdiChild.Grd1.RowCount >= 1

        End If

        Exit Sub
ErrHandler:
        ' Errors are logged, and the controls not yet set keep their previous state.
        mGlob.WriteToLog(Err.Number, Err.Description, "mdiARK", "SetDataAvailable")

    End Sub

    Public Sub SetCustomized(ByRef ABFilteredFlag As Boolean)
        custom.Visible = ABFilteredFlag
    End Sub


    Private Sub HandleResize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

        ' Runs only after HandleLoad has set _isFiltered.
        If _isFiltered Then

            With vssProgBar
                ' Keeps the bar 214 units left of the status bar's width. For example, a width of
                ' 800 gives Left 586.
                .Left = SbrMain.Width - 214
                .Top = SbrMain.Top - 3
            End With

        End If
    End Sub

    Private Sub HandleFormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        ' Each cleanup step runs even if an earlier one fails.
        On Error Resume Next

        StartupHelpers.GObj_DataHandler = Nothing

        ' Deletes every file ending in .ark in the folder that CurrentPath returns.
        Kill(mGlob.CurrentPath("", False) & "\*.ark")

        NTFSAuditorCommon.mVariables.gobjConnectionMGR = Nothing

        ' Closes the splash form through the My.Forms default instance.
        My.Forms.frmSplash.Close()

    End Sub

End Class
End Namespace
