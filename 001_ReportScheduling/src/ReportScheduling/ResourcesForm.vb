' Runs an MDI child window that shows a tree of domains and computers beside a results grid, with
' tabs that choose what the grid lists. Expanding a domain node loads its computers, either all of
' them or only those of the active scan profile. Clicking a node, pressing Enter on it, collapsing
' it or switching tabs calls the shared helpers NodeClicked, SetTabSel and RefreshData, which fill
' ResultsGrid. Toolbar and context-menu commands hand the stored report query, database name and
' report date to the shared viewer, export and email helpers. The public properties expose this
' window's state so those helpers can read it back, and SelectedTabNameFromAP must be set before
' the form loads to take effect.
Imports Microsoft.VisualBasic.Compatibility
Imports NTFSAuditorCommon
Imports NTFSAuditorManager
Imports System.Windows.Forms.Application
Namespace ReportScheduling
Partial Friend Class ResourcesForm
    Inherits System.Windows.Forms.Form
    Dim GB_Enumerate As Boolean
    Dim GStr_ListOfShares As String
    Dim GStr_ListOption As String
    Dim GB_IsHideIdenticalPermissions As Boolean
    Dim GI_ListWhat As Short
    Dim pIntSubFolderLevel As Short
    ''' <summary>
    ''' Holds the left edge of PannelRes as it was at load time.
    ''' </summary>
    Public GSin_OldPannelPosition As Single
    ''' <summary>
    ''' Stamped with Now at load, then overwritten with TreeLastRefreshed each time the domain tree
    ''' is refilled.
    ''' </summary>
    Public GDt_TreeLastRefresh As Date
    Dim blnFirstTime As Boolean
    ''' <summary>
    ''' Category name passed to FormActivate, SetDataHandler and SetTabSel, and returned by
    ''' ResourceCategoryName.
    ''' </summary>
    Const ComponentName As String = "Resources"
    Dim mstrScanProfileName As String
    Dim mblnProcessAborted As Boolean

    Const mStr_FrmName As String = "frmResources"

    Private mstrResourceName As String
    Private mstrSearchString As String
    Private mstrStringToSearchfor As String
    ''' <summary>
    ''' Starts empty so that NodeClicked and the report helpers receive an empty string rather than
    ''' Nothing before any report has run.
    ''' </summary>
    Private mstrReportStatus As String = String.Empty
    Private mstrReportDate As String = String.Empty
    Private mstrSelectedTabNameFromAP As String    ' Used to select the main tab from AP.

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponent()
        ' Makes the window an MDI child of MainForm, so Me.Parent in the Load handler is the MDI
        ' client area whose size sets this window's size.
        MdiParent = MainForm
    End Sub

    ''' <summary>
    ''' The report grid under the name the shared report code reads from every report window
    ''' (frm.Grd1, late bound); the designer names the control "Grd1".
    ''' </summary>
    Public ReadOnly Property Grd1() As DataGridView
        Get
            Return ResultsGrid
        End Get
    End Property

    ''' <summary>
    ''' Serves both profile menu items and branches on the Name of the clicked item, so renaming
    ''' either item in the designer silently stops its branch from running.
    ''' </summary>
    Private Sub applyprofile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles clearprofile.Click, applyprofile.Click
        Dim oToolItem As ToolStripItem
        Dim menu As ToolStripMenuItem
        oToolItem = sender
        menu = oToolItem
        Dim blnStatus As Boolean
        Dim enumProfileAction As NTFSAuditorCommon.mVariables.ScanProfileDialogResultEnum
        Dim strReportName As String = ""
        Dim strProfileName As String = ""

        Select Case menu.Name
            Case "applyprofile"
                blnStatus = InvokeScanProfileMgr(DatabaseHelper.DialogStyle.Rsrce, enumProfileAction, cboScanProfiles, ScanProfileName, strReportName)

                ' The tree is re-filtered when the dialog returns Apply or when the manager call
                ' reports success, and either condition alone is enough.
                If enumProfileAction = NTFSAuditorCommon.mVariables.ScanProfileDialogResultEnum.spDialogResultApply Or blnStatus = True Then
                    Me.Refresh()
                    ApplyScanProfileToTree(Me, tvwEnterprise, ScanProfileName, strReportName, blnStatus, strProfileName)
                End If
            Case "clearprofile"
                ' Clearing only runs when a profile name is set, and it passes Nothing as the
                ' report name with a status of True.
                If Not IsNothing(ScanProfileName) Then
                    ApplyScanProfileToTree(Me, tvwEnterprise, ScanProfileName, Nothing, True, strProfileName)
                End If
        End Select
    End Sub
    Private Sub frmResources_Activated(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        FormActivate(Me, ComponentName)
        MainForm.MnuViewTree.Enabled = True
    End Sub
    Private Sub frmResources_KeyDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Casting to Short keeps only the key code; the modifier bits live in KeyData.
        Dim KeyCode As Short = eventArgs.KeyCode
        ' Integer division by &H10000 drops the key-code bits and leaves the modifier flags, so
        ' Ctrl+F5 (&H20000 Or &H74) gives 2 and Shift+F5 gives 1.
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        ' Every key that reaches the form goes to RefreshData with no source control. Enter does
        ' this too, and when the find box has focus it also runs the search.
        RefreshData(KeyCode, NTFSAuditorCommon.mVariables.SourceControlEnum.SourceControlNothing)
        Select Case KeyCode
            Case Keys.Enter
                If txtFind.Focused Then
                    SearchData(txtFind.Text.Trim, ResultsGrid)
                End If
        End Select
    End Sub
    Private Sub frmResources_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Any failing step in the load is skipped and the next one still runs, so a partly set-up
        ' window can still open.
        On Error Resume Next
        blnFirstTime = True
        GDt_TreeLastRefresh = Now
        ' Sets the banner to 300 twips tall. At 96 DPI there are 1440 twips per inch, so this is
        ' about 20 pixels.
        fraBanner.Height = VB6.TwipsToPixelsY(300)

        InitializeDataGridView(ResultsGrid, False)
        If Not tvwEnterprise.SelectedNode Is Nothing Then
            ' The status strip is shown only when the selected node carries the "greencomputer"
            ' image key, which is the key given to computer nodes when a domain is expanded.
            If tvwEnterprise.SelectedNode.ImageKey = "greencomputer" Then
                StatusLayout.Visible = True
            Else
                StatusLayout.Visible = False
            End If
        Else
            StatusLayout.Visible = False
        End If
        SetDataHandler(Me, ComponentName)
        ' A value of MDB checks the local database and SQL checks the SQL tables. Any other
        ' value skips both checks.
        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            StartupHelpers.GObj_DataHandler.CheckDb(".")
        ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            StartupHelpers.GObj_DataHandler.CheckSQLDBTables(".")
        End If
        Dim bmReSources As System.Drawing.Bitmap = MainForm.ImgToolBar.Images.Item("resources")
        GSin_OldPannelPosition = PannelRes.Left
        ' Appends "T" once. Later loads that find a "T" already in the Tag leave it as it is.
        If InStr(Me.Tag, "T") = 0 Then
            Me.Tag = Me.Tag & "T"   'This is to stop the treeview from expanding more than once
        End If

        SetImages(Me, MainForm.BitmapImageList16x16)
        SetToolBarButtonsImage(tbrTools, MainForm.img16by16)

        ' Removes any columns before the tree is filled, so no old grid layout survives into the
        ' first node click.
        ResultsGrid.ColumnCount = 0
        FillTreeWithDomains(tvwEnterprise, False, True, "computers", False)
        GDt_TreeLastRefresh = TreeLastRefreshed
        ' Calls the tab handler directly so that the initial tab selects the data handler's tab
        ' state before any user action.
        tabMode_SelectedIndexChanged(tabMode, New System.EventArgs())
        ' Honours a tab name that the caller stored through SelectedTabNameFromAP before showing
        ' the form; setting it after Load has no effect here.
        If IsEmpty(mstrSelectedTabNameFromAP) = False Then 'from AP
            tabMode.SelectedTab = tabMode.TabPages.Item(mstrSelectedTabNameFromAP)
        End If
        GI_ActiveWindows = GI_ActiveWindows + 1

        If MainForm.tmrAction.Enabled = True Then
            ' The window takes five sixths of the MDI client width, plus extra room while the
            ' action-pane timer is enabled. With a client 1200 wide, a pane 200 wide and a
            ' splitter 4 wide, that is 1200 - 200 + 200 - 4 - 3 = 1193.
            Me.Width = Me.Parent.DisplayRectangle.Width() - Me.Parent.DisplayRectangle.Width() / 6 + MainForm.fraActionPane.Width - MainForm.Splitter1.Width - 3
        Else
            Me.Width = Me.Parent.DisplayRectangle.Width() - Me.Parent.DisplayRectangle.Width() / 6
        End If

        ' The window takes two thirds of the client height, so 900 gives 600.
        Me.Height = Me.Parent.DisplayRectangle.Height() - Me.Parent.DisplayRectangle.Height() / 3
        ' The add-domain button and the panel under the tree only apply when computers are
        ' enumerated through Active Directory.
        If NTFSAuditorCommon.ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.ActiveDirectory Then
            AddDomainButton.Visible = True
            TreeBottomPanel.Visible = True
        Else
            AddDomainButton.Visible = False
            TreeBottomPanel.Visible = False
        End If

    End Sub
    Private Sub frmResources_FormClosing(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Dim Cancel As Boolean = eventArgs.Cancel
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason
        ' Closing is refused while DatabaseHelper.Processing is set, so a running job is not cut
        ' off by closing the window.
        If DatabaseHelper.Processing Then Cancel = True  'DO NOT stop processing when the form is closed...only stop when user clicks on cancel...
        eventArgs.Cancel = Cancel
    End Sub
    Private Sub frmResources_Resize(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize
        If blnFirstTime = True Then
        End If
    End Sub
    Private Sub frmResources_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        FormUnLoad()
    End Sub
    Private Sub GrdDetails_Scroll(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs)
        On Error Resume Next
        If StartupHelpers.GObj_DataHandler.GStr_Tab = "Resources-Folders" Or StartupHelpers.GObj_DataHandler.GStr_Tab = "Resources-Files" Then
        End If
    End Sub
    Private Sub GrdDetails_SizeChanged(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs)
        On Error Resume Next
    End Sub
    Private Sub PannelRes_Paint(ByRef eventSender As System.Windows.Forms.Control, ByRef x As Single, ByRef Y As Single)
    End Sub
    Private Sub tabMode_SelectedIndexChanged(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles tabMode.SelectedIndexChanged
        On Error Resume Next
        ' Releases any mouse capture that the Win32 call can release before the tab change reloads
        ' the grid.
        WindowsNetwork.User32.ReleaseCapture()
        SetTabSel(Me, ComponentName)
        ' Reloads the grid for the new tab only when a tree node is selected; with nothing
        ' selected, only the tab state changes.
        If Not tvwEnterprise.SelectedNode Is Nothing Then
            NodeClicked(Me, , mstrReportDate, mstrReportStatus)
        End If

    End Sub
    Private Sub tbrTools_MouseMove(ByRef eventSender As System.Windows.Forms.Control, ByRef x As Single, ByRef Y As Single)
    End Sub
    Private Sub ResultsGrid_ClearHide(ByRef eventSender As System.Windows.Forms.Control, ByRef x As Single, ByRef Y As Single)
    End Sub
    Private Sub tvwEnterprise_MouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles tvwEnterprise.MouseDown
        If eventArgs.Button = System.Windows.Forms.MouseButtons.Right Then

            ' Focuses the tree first so that the refresh command later sees the tree as the
            ' source. The shared context menu is then set up for tree use.
            tvwEnterprise.Focus()
            SetContextMenuFor("Tv")
            tvwEnterprise.ContextMenuStrip = MainContextMenu
            tvwEnterprise.ContextMenuStrip.Show(tvwEnterprise, New System.Drawing.Point(eventArgs.X, eventArgs.Y))
        End If
    End Sub
    Private Sub tvwEnterprise_AfterExpand(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles tvwEnterprise.AfterExpand
        Dim ptrNode As TreeNode = eventArgs.Node

        ' "net" nodes are never loaded from here.
        If ptrNode.ImageKey = "net" Then
            Exit Sub
        End If

        ' Computers are loaded only when the first child has the "torch" image key. A node whose
        ' first child has any other key is left as it is.
        If ptrNode.FirstNode.ImageKey = "torch" Then
            MainForm.MessageLabel.Text = "Searching servers in '" & ptrNode.Text & "' domain..."
            ' Without a scan profile every computer in the domain is listed; with one, only the
            ' profile's computers are.
            If IsNothing(ScanProfileName) Then
                FillTreeWithComputers(tvwEnterprise, ptrNode, True, "greencomputer", "", True)
            Else
                LoadComputersForProfile(ScanProfileName, tvwEnterprise, ptrNode, True, "greencomputer")
            End If
            ' Handles pending window messages before the status text is cleared.
            DoEvents()
            MainForm.MessageLabel.Text = ""
        End If
    End Sub
    Private Sub tvwEnterprise_AfterCollapse(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles tvwEnterprise.AfterCollapse
        Dim ptrNode As TreeNode = eventArgs.Node
        ' Collapsing a node acts like clicking it, so the grid switches to that node's data.
        tvwEnterprise_NodeMouseClick(tvwEnterprise, New System.Windows.Forms.TreeNodeMouseClickEventArgs(ptrNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
        If ResultsGrid.Rows.Count > 0 Then
            StatusLayout.Visible = True
        Else
            StatusLayout.Visible = False
        End If
    End Sub
    Private Sub tvwEnterprise_NodeMouseClick(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwEnterprise.NodeMouseClick
        Dim ptrNode As TreeNode = eventArgs.Node
        ' The clicked node becomes the selected node before SetNodeSel and NodeClicked read it.
        ' This matters for the calls made by collapse and Enter, which do not come from a real
        ' click.
        tvwEnterprise.SelectedNode = ptrNode
        SetNodeSel(ptrNode)
        NodeClicked(Me, False, mstrReportDate, mstrReportStatus, False)
        ' The status strip follows the grid: it is visible only when the node's data produced at
        ' least one row.
        If ResultsGrid.Rows.Count > 0 Then
            StatusLayout.Visible = True
        Else
            StatusLayout.Visible = False
        End If
    End Sub
    Private Sub tbrTools_ButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles export.Click, filter.Click, _
        print.Click, preview.Click, refreshex.Click, _tbrTools_Button4.Click, _tbrTools_Button6.Click, _tbrTools_Button8.Click, MnuPopupFilter.Click, _
        MnuPopupPreview.Click, MnuPopupCustomize.Click, MnuPopupExport.Click, MnuPopupRefresh.Click, email.Click, customize.Click, _tbrTools_Button2.Click, _
        _tbrTools_Button10.Click, _tbrTools_Button12.Click, _tbrTools_Button14.Click, _tbrTools_Button16.Click, exportplus.Click, printplus.Click, favorites.Click
        Dim button As ToolStripItem = sender
        ' Any error in a command is logged under this form's name, and the handler then exits
        ' through the label below.
        On Error GoTo Err_tbrTools_ButtonClick
        Dim blnBool As Boolean
        Dim strServer As String = String.Empty
        Dim strDomain As String = String.Empty

        Select Case button.Name

            Case "refreshex", "MnuPopupRefresh"
                ' Toolbar icons are disabled while the refresh runs and are re-enabled afterwards,
                ' but only if the grid has rows.
                DisableToolBarIcons(StartupHelpers.GObj_DataHandler.GStr_Resource,
                    tbrTools, False)

                'New code to fix the refresh button
                Dim ControlFlag As Integer
                Dim intTemp As Integer

                ' The refresh goes to the tree when the tree has focus or the tabs are hidden, and
                ' to the tabs otherwise.
                If tvwEnterprise.Focused OrElse tabMode.Visible = False Then
                    ControlFlag = 0
                Else
                    ControlFlag = 1
                End If
                ' A Boolean True is -1 in this And, so 1 And True gives 1 (the tab branch), while
                ' 1 And False and 0 And True both give 0 (the tree branch). A disabled tab control
                ' therefore sends the refresh to the tree.
                Select Case ControlFlag And tabMode.Enabled
                    Case 1 'activeControl is the tabMode
                        tabMode.Focus()
                        blnBool = True
                        If blnBool Then
                            intTemp = Keys.F5
                            RefreshData(intTemp)
                        End If

                    Case Else  'ActiveControl is the TreeView
                        ' If the tree is hidden or disabled, blnBool stays False and nothing is
                        ' refreshed.
                        If tvwEnterprise.Visible And tvwEnterprise.Enabled Then
                            tvwEnterprise.Focus()
                            blnBool = True
                        End If
                        If blnBool Then
                            intTemp = Keys.F5
                            RefreshData(intTemp, NTFSAuditorCommon.mVariables.SourceControlEnum.SourceControlTreeView)
                        End If
                End Select
                DisableToolBarIcons(StartupHelpers.GObj_DataHandler.GStr_Resource,
                    tbrTools, IIf(ResultsGrid.Rows.Count > 0, True, False))

            Case "export", "MnuPopupExport"
                ' Fills strServer and strDomain from the current tree position, so that export,
                ' preview and email label the report with the selected host.
                GetDomainHost(tvwEnterprise, StartupHelpers.GObj_DataHandler.GStr_Resource, strServer, strDomain)
                ShowReportViewerEX(Me, ReportViewerSQLQuery, ReportDBName, NTFSAuditorCommon.mVariables.ReportViewerShowTypeEnum.ShowExportDialog, , strServer, strDomain, , mstrReportDate)
            Case "preview", "MnuPopupPreview"
                ShowEvalMessageForPrint()
                GetDomainHost(tvwEnterprise, StartupHelpers.GObj_DataHandler.GStr_Resource, strServer, strDomain)
                ShowReportViewerEX(Me, ReportViewerSQLQuery, ReportDBName, NTFSAuditorCommon.mVariables.ReportViewerShowTypeEnum.ShowReportViewWindow, , strServer, strDomain, , mstrReportDate)
            Case "print"
            Case "filter", "MnuPopupFilter"
                ' The filter dialog is modal, and the form reference is cleared once it closes.
                FilterForm.ShowDialog(Me)
                FilterForm = Nothing
            Case "customize", "MnuPopupCustomize"
                CustomViewForm.ShowDialog()
                CustomViewForm = Nothing
            Case "email"
                GetDomainHost(tvwEnterprise, StartupHelpers.GObj_DataHandler.GStr_Resource, strServer, strDomain)
                EmailReportViewerDataEX(Me, ReportViewerSQLQuery, ReportDBName, , strServer, strDomain, , , mstrReportDate)
        End Select
Exit_tbrTools_ButtonClick:
        button = Nothing
        Exit Sub
Err_tbrTools_ButtonClick:
        WriteToLog(Err.Number, Err.Description, "frmResources", "tbrTools_ButtonClick")
        Resume Exit_tbrTools_ButtonClick

    End Sub
    Private Sub ResultsGrid_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles ResultsGrid.CellPainting
        ' Column 0 is always passed to MergeSelectedRow. Column 1 is passed too only for the
        ' Folders, Files and Shares tabs when the resource is not "Reports".
        MergeSelectedRow(sender, 0, e)

        If ResultsGrid.Rows.Count > 0 Then
            StatusLayout.Visible = True
        Else
            StatusLayout.Visible = False
        End If
        If sender.ColumnCount > 1 Then
            If StartupHelpers.GObj_DataHandler.GStr_Resource <> "Reports" Then
                If sender.ColumnCount > 1 AndAlso (StartupHelpers.GObj_DataHandler.GStr_Tab = "Resources-Folders" Or StartupHelpers.GObj_DataHandler.GStr_Tab = "Resources-Files" Or StartupHelpers.GObj_DataHandler.GStr_Tab = "Resources-Shares") Then
                    MergeSelectedRow(sender, 1, e)
                End If
            Else
                If sender.ColumnCount >= 1 Then
                End If
            End If
        End If
        ' CellPainting only fires for existing cells, so at least one column is present. The last
        ' column fills the remaining width but never shrinks below 100 pixels.
        ResultsGrid.Columns(ResultsGrid.Columns.Count - 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        ResultsGrid.Columns(ResultsGrid.Columns.Count - 1).MinimumWidth = 100

    End Sub

    Private Sub ResultsGrid_MouseDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles ResultsGrid.MouseDown
        If eventArgs.Button = System.Windows.Forms.MouseButtons.Right Then
            ResultsGrid.Focus()
            ' The same MainContextMenu serves both the tree and the grid; SetContextMenuFor
            ' chooses which items it shows before each use.
            SetContextMenuFor("Grid")
            ResultsGrid.ContextMenuStrip = MainContextMenu
            ResultsGrid.ContextMenuStrip.Show(ResultsGrid, New System.Drawing.Point(eventArgs.X, eventArgs.Y))
            ResultsGrid.ContextMenuStrip.Close()
        End If
    End Sub
    Private Sub tvwEnterprise_KeyDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles tvwEnterprise.KeyDown
        Select Case eventArgs.KeyData
            Case Keys.Enter
                ' Enter on the tree is treated as a single left click on the selected node.
                tvwEnterprise_NodeMouseClick(eventSender, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwEnterprise.SelectedNode, MouseButtons.Left, 1, 0, 0))
        End Select
    End Sub
    Private Sub find_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles find.Click
        SearchData(txtFind.Text.Trim, ResultsGrid)
    End Sub
    ''' <summary>
    ''' AStr_Type is "Tv", "Grid" or "Main". "Main" hides the refresh item and its separator, and
    ''' only "Grid" shows the preview, customize, filter and export items.
    ''' </summary>
    Public Sub SetContextMenuFor(ByVal AStr_Type As String, Optional ByVal x As Single = 0, Optional ByVal Y As Single = 0)
        On Error Resume Next
        ' Preview and export need at least one row. Refresh, customize and filter only need a
        ' column, except that refresh from the tree is always enabled.
        Dim blnGridHasData As Boolean = ResultsGrid.RowCount >= 1
        Dim blnGridHasColumn As Boolean = ResultsGrid.ColumnCount > 0

        MnuPopupRefresh.Visible = AStr_Type <> "Main"
        MnuPopupRefresh.Enabled = IIf(AStr_Type = "Tv", True, blnGridHasColumn) '''   If Grid has Column at least one Column,

        MnuPopupSep1.Visible = AStr_Type <> "Main"

        MnuPopupPreview.Visible = AStr_Type = "Grid"
        MnuPopupPreview.Enabled = blnGridHasData

        MnuPopupSep2.Visible = AStr_Type = "Grid"

        MnuPopupCustomize.Visible = AStr_Type = "Grid"
        MnuPopupCustomize.Enabled = blnGridHasColumn

        MnuPopupFilter.Visible = AStr_Type = "Grid"
        MnuPopupFilter.Enabled = blnGridHasColumn

        MnuPopupSep3.Visible = AStr_Type = "Grid"

        MnuPopupExport.Visible = AStr_Type = "Grid"
        MnuPopupExport.Enabled = blnGridHasData

        MnuPopupSep4.Visible = AStr_Type = "Grid"

        Dim strProduct As String = GetProductName()
        Select Case strProduct
            Case "File System Auditor"
        End Select

    End Sub
    Private Sub MnuPopupPowerExport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MnuPopupPowerExport.Click
        ScheduleForm.ShowDialog()
    End Sub
    Private Sub tsbmnuAddForest_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try
            Dim blnAddResult As Boolean

            ' The tree is rebuilt and its refresh time updated only when enumerating the forest's
            ' domains returns True. An exception is logged and the tree is left as it was.
            blnAddResult = ADConnectionManager.EnumerateDomainsInForest()
            If blnAddResult Then
                FillTreeWithDomains(tvwEnterprise, False, True, "computers", False)
                Me.GDt_TreeLastRefresh = TreeLastRefreshed
            End If
        Catch exExp As Exception
            ' Err is filled in by the Catch, so the logged number and text are those of the caught
            ' exception.
            WriteToLog(Err.Number, Err.Description, "frmResources", "tsbmnuAddForest_Click")
        End Try
    End Sub
    Private Sub tsbAddDomain_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try

            Dim blnAddResult As Boolean
            blnAddResult = ADConnectionManager.EnumerateDomainsInForest()
            If blnAddResult Then
                ' Differs from the forest handler above only in passing True as the second
                ' argument to FillTreeWithDomains.
                FillTreeWithDomains(tvwEnterprise, True, True, "computers", False)
                Me.GDt_TreeLastRefresh = TreeLastRefreshed
            End If
        Catch exExp As Exception
            WriteToLog(Err.Number, Err.Description, "frmResources", "tsbAddDomain_Click")
        End Try

    End Sub
    Private Sub MnuPopupHideIdentical_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

        Dim strProductText As String = String.Empty
    End Sub
    Private Sub tsbmnuClearProfile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        ClearDomainProfile(False)

    End Sub
    Private Sub RefreshEnterpriseTree_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        FillTreeWithDomains(tvwEnterprise, False, True, "computers", False)
        ' Keeps the tree refresh time in step with each rebuild, as the Load and add-domain paths
        ' also do.
        Me.GDt_TreeLastRefresh = TreeLastRefreshed

    End Sub
    Private Sub tsbmnuSwitchUserContext_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim strCurUsr As String = ""
        Dim blnCancelled As Boolean = False

        ' After the binding options dialog returns, the tree is refreshed as a tree-sourced F5
        ' refresh. This happens whatever is returned in blnCancelled.
        ADConnectionManager.GetBindingOptions(strCurUsr, blnCancelled, Nothing)
        RefreshData(Keys.F5, NTFSAuditorCommon.mVariables.SourceControlEnum.SourceControlTreeView)

    End Sub
    Private Sub AddDomainButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles AddDomainButton.Click
        Try

            ' Binding options only apply in Active Directory mode; any other mode shows a message
            ' instead.
            If ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.ActiveDirectory Then
                Dim strCurUsr As String = ""
                Dim blnCancelled As Boolean = False

                ADConnectionManager.GetBindingOptions(strCurUsr, blnCancelled, Nothing)
                RefreshData(Keys.F5, NTFSAuditorCommon.mVariables.SourceControlEnum.SourceControlTreeView)
            Else
                MessageBox.Show("This option is applicable for enumerating computers in a domain using Active Directory Services.", mGlob.PRODUCT_NAME, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

        Catch exExp As Exception
            WriteToLog(Err.Number, Err.Description, "frmResources", "cmdAddDomain_Click")
        End Try

    End Sub

#Region " Properties "

    Public Property ReportStatus() As String
        Get
            Return mstrReportStatus
        End Get
        Set(ByVal Value As String)
            mstrReportStatus = Value
        End Set
    End Property

    ''' <summary>
    ''' The date is passed to NodeClicked and to the export, preview and email helpers along with
    ''' the query.
    ''' </summary>
    Public Property ReportDate() As String
        Get
            Return mstrReportDate
        End Get
        Set(ByVal Value As String)
            mstrReportDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Read once, in the Load handler, as the key of a tab page, so it must name an existing tab
    ''' page and be set before the form loads.
    ''' </summary>
    Public Property SelectedTabNameFromAP() As String
        Get
            Return mstrSelectedTabNameFromAP
        End Get
        Set(ByVal Value As String)
            mstrSelectedTabNameFromAP = Value
        End Set
    End Property

    Public Property ReportHeaderName() As String
        Get
            Return mstrResourceName
        End Get
        Set(ByVal Value As String)
            mstrResourceName = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored in mstrSearchString. It is the query that export, preview and email give to the
    ''' report viewer helpers.
    ''' </summary>
    Public Property ReportViewerSQLQuery() As String
        Get
            Return mstrSearchString
        End Get
        Set(ByVal Value As String)
            mstrSearchString = Value
        End Set
    End Property
    ''' <summary>
    ''' Stored in mstrStringToSearchfor and passed alongside ReportViewerSQLQuery to the same
    ''' helpers.
    ''' </summary>
    Public Property ReportDBName() As String
        Get
            Return mstrStringToSearchfor
        End Get
        Set(ByVal Value As String)
            mstrStringToSearchfor = Value
        End Set
    End Property


    ''' <summary>
    ''' Decides whether expanding a domain loads all computers or only the profile's. It is also
    ''' what the apply and clear profile commands act on.
    ''' </summary>
    Public Property ScanProfileName() As String
        Get
            Return mstrScanProfileName
        End Get
        Set(ByVal Value As String)
            mstrScanProfileName = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns "Resources", the same name this window gives to the shared form and data-handler
    ''' calls.
    ''' </summary>
    Public ReadOnly Property ResourceCategoryName() As String
        Get
            Return ComponentName
        End Get
    End Property

    Public Property ListOfShares() As String
        Get
            Return GStr_ListOfShares
        End Get
        Set(ByVal Value As String)
            GStr_ListOfShares = Value
        End Set
    End Property

    Public Property ListOption() As String
        Get
            Return GStr_ListOption
        End Get
        Set(ByVal Value As String)
            GStr_ListOption = Value
        End Set
    End Property

    ''' <summary>
    ''' The result comes from the tab text, trimmed: 1 for "Folders" and 2 for "Files". Any other
    ''' tab, or no selected tab, returns the last value worked out, which is 0 if neither tab has
    ''' been seen.
    ''' </summary>
    Public ReadOnly Property ListWhat() As Short
        Get
            If Me.tabMode.SelectedTab Is Nothing = False Then
                If Trim(Me.tabMode.SelectedTab.Text) = "Folders" Then
                    GI_ListWhat = 1
                ElseIf Trim(Me.tabMode.SelectedTab.Text) = "Files" Then
                    GI_ListWhat = 2
                End If
            End If
            ListWhat = GI_ListWhat
        End Get
    End Property

    Public Property Enumerate() As Boolean
        Get
            Return GB_Enumerate
        End Get
        Set(ByVal Value As Boolean)
            GB_Enumerate = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored in mblnProcessAborted, which nothing in this class sets; other code sets and reads it
    ''' through this property.
    ''' </summary>
    Public Property IsCancelled() As Boolean
        Get
            Return mblnProcessAborted
        End Get
        Set(ByVal Value As Boolean)
            mblnProcessAborted = Value
        End Set
    End Property

    Public Property SubFolderLevel() As Short
        Get
            Return pIntSubFolderLevel
        End Get
        Set(ByVal Value As Short)
            pIntSubFolderLevel = Value
        End Set
    End Property

    Public Property HideIdenticalPermissions() As Boolean
        Get
            Return GB_IsHideIdenticalPermissions
        End Get
        Set(ByVal Value As Boolean)
            GB_IsHideIdenticalPermissions = Value
        End Set
    End Property

#End Region
End Class
End Namespace
