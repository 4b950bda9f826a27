' An MDI child window that shows domains in a tree beside a data grid and tabs; picking a node or
' a tab calls NodeClicked with the form's ReportDate and ReportStatus to fill the grid. Load
' points the shared GObj_DataHandler at the "Domains" category, checks the back-end database,
' fills the tree, copies the shared TreeLastRefreshed stamp and then runs the tab handler by hand.
' Activated compares that stamp again and rebuilds the tree only when it has changed. Toolbar
' buttons and popup menu items share one dispatcher, and the report actions there pass
' ReportViewerSQLQuery and ReportDBName to the viewer and e-mail helpers.
Imports NTFSAuditorCommon
Imports NTFSAuditorCommon.mGlob
Imports NTFSAuditorManager
Namespace ReportScheduling
Friend Class DomainsForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds PannelRes.Left as it was when Load ran.
    ''' </summary>
    Public GSin_OldPannelPosition As Single
    ''' <summary>
    ''' This form's copy of the shared TreeLastRefreshed stamp, taken after each tree fill;
    ''' Activated compares the two to decide whether to rebuild the tree.
    ''' </summary>
    Public GDt_TreeLastRefresh As DateTime

    Private Const C_Stemp As String = "frmDomains" 'To be used for error handling

    ''' <summary>
    ''' Set at the start of Load; Resize exits early until it is True.
    ''' </summary>
    Private mblnFormLoaded As Boolean

    Private Const mstrResourceCategoryName As String = "Domains"

    Private bScanOption As Short 'To hold the scan option (Computer/Computer & Subfolders etc)
    Private blnIsCancelled As Boolean
    Private mstrScanProfileName As String


    Private mstrReportHeaderName As String
    Private mstrReportViewerSQLQuery As String
    Private mstrReportDBName As String
    ''' <summary>
    ''' Starts as an empty string rather than Nothing, so NodeClicked and the viewer calls get an
    ''' empty status until a caller sets ReportStatus.
    ''' </summary>
    Private mstrReportStatus As String = String.Empty

    ''' <summary>
    ''' Name of a tab page that Load selects when it is not empty; it is read only in Load, so it
    ''' must be set before the form is shown.
    ''' </summary>
    Private mstrSelectedTabNameFromAP As String

    ''' <summary>
    ''' Starts as an empty string and is passed to NodeClicked and the report viewer calls unchanged
    ''' until set.
    ''' </summary>
    Private mstrReportDate As String = String.Empty

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Making MainForm the MDI parent here means that by Load time Me.Parent is the MDI client
        ' area, whose DisplayRectangle sizes the window.
        Me.MdiParent = MainForm
    End Sub

    Public Property ReportStatus() As String
        Get
            Return mstrReportStatus
        End Get
        Set(ByVal Value As String)
            mstrReportStatus = Value
        End Set
    End Property

    Public Property ReportDate() As String
        Get
            Return mstrReportDate
        End Get
        Set(ByVal Value As String)
            mstrReportDate = Value
        End Set
    End Property


    Public Property ScanProfileName() As String
        Get
            Return mstrScanProfileName
        End Get
        Set(ByVal Value As String)
            mstrScanProfileName = Value
        End Set
    End Property

    Public ReadOnly Property ResourceCategoryName() As String
        Get
            Return mstrResourceCategoryName
        End Get
    End Property

    Public Property ScanOption() As Short
        Get
            Return bScanOption
        End Get
        Set(ByVal Value As Short)
            bScanOption = Value
        End Set
    End Property

    Public Property IsCancelled() As Boolean
        Get
            Return blnIsCancelled
        End Get
        Set(ByVal Value As Boolean)
            blnIsCancelled = Value
        End Set
    End Property

    Public Property ReportHeaderName() As String
        Get
            Return mstrReportHeaderName
        End Get
        Set(ByVal Value As String)
            mstrReportHeaderName = Value
        End Set
    End Property

    Public Property ReportViewerSQLQuery() As String
        Get
            Return mstrReportViewerSQLQuery
        End Get
        Set(ByVal Value As String)
            mstrReportViewerSQLQuery = Value
        End Set
    End Property
    Public Property ReportDBName() As String
        Get
            Return mstrReportDBName
        End Get
        Set(ByVal Value As String)
            mstrReportDBName = Value
        End Set
    End Property


    Public Property SelectedTabNameFromAP() As String
        Get
            Return mstrSelectedTabNameFromAP
        End Get
        Set(ByVal Value As String)
            mstrSelectedTabNameFromAP = Value
        End Set
    End Property

    Private Sub frmDomains_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated

        ' If the shared stamp no longer matches the one saved after this form's last fill, the
        ' tree is rebuilt, the stamp is copied so later activations skip the rebuild, and
        ' NodeClicked runs again for the current node.
        If DateTime.Compare(GDt_TreeLastRefresh, TreeLastRefreshed) <> 0 Then
            Call FillTreeWithDomains(tvwEnterprise, True, True, "computers", False)
            GDt_TreeLastRefresh = TreeLastRefreshed
            Call NodeClicked(Me, True, ReportDate, ReportStatus, True)
        End If

        ' Runs on every activation, so whichever form is active is the one the shared data handler
        ' and the status bar work on.
        Call SetDataHandler(Me, mstrResourceCategoryName)
        Call SetStatus()

        MainForm.MnuViewTree.Enabled = True
    End Sub


    Private Sub frmDomains_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        ' Modifier bits sit above the key code, so dividing by &H10000 gives Shift=1, Control=2
        ' and Alt=4; for example Ctrl+Shift+F5 gives 3.
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        If KeyCode = System.Windows.Forms.Keys.F5 Then
            Call RefreshData(KeyCode, NTFSAuditorCommon.mVariables.SourceControlEnum.SourceControlNothing)
        End If

        ' Enter starts a search only while the find box has focus, using its trimmed text on Grd1.
        If KeyCode = System.Windows.Forms.Keys.Enter And txtFind.Focused = True Then
            Call SearchData(txtFind.Text.Trim, Grd1)
        End If
    End Sub


    Private Sub frmDomains_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim imgPicture As Bitmap


        mblnFormLoaded = True

        ' Interim stamp; the real one is copied from TreeLastRefreshed once the tree has been
        ' filled.
        GDt_TreeLastRefresh = Now

        lblBanner.Text = "Generated on:"
        StatusLabel.Text = "Status:"

        FilteredLabel.Text = "Filter:"

        Call InitializeDataGridView(Grd1, False)

        Call SetDataHandler(Me, mstrResourceCategoryName)

        ' Only the MDB and SQL back ends are checked; any other option skips both checks.
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            Call GObj_DataHandler.CheckDb(".")
        ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
            Call GObj_DataHandler.CheckSQLDBTables(".")
            Call GObj_DataHandler.CheckSQLDBTables(".")
        End If

        imgPicture = MainForm.ImgToolBar.Images("domains")


        'Store old pannel position
        GSin_OldPannelPosition = PannelRes.Left


        ' InStr returns 0 when "T" is missing, so the marker is added at most once even if Load
        ' runs again.
        If InStr(Tag, "T") = 0 Then Tag = Tag & "T"

        ' Set the images in the Tab
        Call SetImages(Me, MainForm.BitmapImageList16x16)

        ' ** Add Toolbar icons
        Call SetToolBarButtonsImage(tbrTools, MainForm.img16by16)

        ' Clears any designer columns so the grid starts empty until NodeClicked fills it.
        Grd1.ColumnCount = 0

        'Fills the treeview with domain names
        Call FillTreeWithDomains(tvwEnterprise, True, True, "computers", False)

        GDt_TreeLastRefresh = TreeLastRefreshed

        If Not ISEmpty(mstrSelectedTabNameFromAP) Then
            tabMode.SelectedTab = tabMode.TabPages(mstrSelectedTabNameFromAP)
        End If

        ' Called directly because setting SelectedTab raises SelectedIndexChanged only when the
        ' index actually changes, and not at all when no tab name was given.
        Call tabMode_SelectedIndexChanged(tabMode, New System.EventArgs)

        GI_ActiveWindows = GI_ActiveWindows + 1


        If MainForm.tmrAction.Enabled = True Then
            ' When the action pane timer is running, the width gains the pane's width less the
            ' splitter and 3 pixels; for example a 1200-wide client area gives 1200 - 200 = 1000
            ' plus that pane adjustment.
            Me.Width = (Me.Parent.DisplayRectangle.Width - Me.Parent.DisplayRectangle.Width / 6) + MainForm.fraActionPane.Width - MainForm.Splitter1.Width - 3
        Else
            Me.Width = (Me.Parent.DisplayRectangle.Width - Me.Parent.DisplayRectangle.Width / 6)
        End If

        ' Height is two thirds of the client area, for example 900 - 300 = 600.
        Me.Height = (Me.Parent.DisplayRectangle.Height - Me.Parent.DisplayRectangle.Height / 3)

        ' The status strip is shown only when the selected node's image key is "computers" or
        ' "domainerror".
        If tvwEnterprise.SelectedNode.ImageKey = "computers" Or tvwEnterprise.SelectedNode.ImageKey = "domainerror" Then
            StatusTableLayout.Visible = True
        Else
            StatusTableLayout.Visible = False
        End If

        Me.Refresh()

        ' ActiveDirectory is the only mode that cmdAddDomain_Click acts on. For other modes the
        ' strip is hidden.
        If (ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.ActiveDirectory) Then
            'Case 0 'Via ADS
            AddDomainButton.Visible = True
            TreeStripPanel.Visible = True
        Else
            AddDomainButton.Visible = False
            TreeStripPanel.Visible = False
        End If

    End Sub

    Private Sub frmDomains_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' While the shared Processing flag is True, closing is cancelled whatever the close
        ' reason, so the window stays open until the work ends.
        Dim Cancel As Boolean = eventArgs.Cancel
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason

        If Processing = True Then
            Cancel = True
        End If

        eventArgs.Cancel = Cancel
    End Sub

    Private Sub frmDomains_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Resize
        If mblnFormLoaded = False Then Exit Sub

    End Sub

    Private Sub frmDomains_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        ' All cleanup happens in FormUnLoad after the form has closed.
        Call FormUnLoad()
    End Sub


    Private Sub Grd1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)


    End Sub

    Private Sub Grd1_ColumnWidthChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

    End Sub
    Private Sub SetLocation(ByRef Ctrl As Control, ByRef X As Single, ByRef Y As Single)


    End Sub

    Private Sub tabMode_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tabMode.SelectedIndexChanged
        ' The Win32 ReleaseCapture call drops any mouse capture held by a control before the tab
        ' switch is handled.
        WindowsNetwork.User32.ReleaseCapture()

        Call SetTabSel(Me, mstrResourceCategoryName, False)

        ' NodeClicked needs a selected node, so a tab change with nothing selected in the tree
        ' only updates the tab state.
        If tvwEnterprise.SelectedNode Is Nothing = False Then
            Call NodeClicked(Me, False, ReportDate, ReportStatus, False)
        End If

    End Sub

    Private Sub SetSize(ByRef Ctrl As Control, ByRef X As Single, ByRef Y As Single)

    End Sub

    Private Sub SetOffset(ByRef Ctrl As Control, ByRef X As Single, ByRef Y As Single)

    End Sub

    Private Sub tvwEnterprise_MouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles tvwEnterprise.MouseDown
        ' MouseButtons.Right is &H200000, so dividing by &H100000 gives 2 for a right click and 1
        ' for a left click.
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000

        ' Right click ..
        If (Button = 2) Then
            Call Me.tvwEnterprise.Focus()
            ' "Tv" shows Refresh enabled and hides all grid-only menu items before the shared
            ' popup is attached to the tree.
            Call SetContextMenuFor("Tv", 0, 0)
            Me.tvwEnterprise.ContextMenuStrip = Me.PopupMenu

            Me.tvwEnterprise.ContextMenuStrip.Show(Me.tvwEnterprise, New System.Drawing.Point(eventArgs.X, eventArgs.Y))

        End If
    End Sub
    Private Sub tvwEnterprise_NodeMouseClick(ByVal eventSender As System.Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwEnterprise.NodeMouseClick

        Dim clickedNode As TreeNode
        clickedNode = e.Node

        ' Selecting the node explicitly means a click with any button, including a right click,
        ' makes it the node that SetNodeSel and NodeClicked work on.
        Me.tvwEnterprise.SelectedNode = clickedNode

        Call SetNodeSel(clickedNode)
        Call NodeClicked(Me, False, ReportDate, ReportStatus, False)

        ' Status strip visibility follows whether NodeClicked left any rows in the grid.
        If Grd1.Rows.Count > 0 Then
            Me.StatusTableLayout.Visible = True
        Else
            Me.StatusTableLayout.Visible = False
        End If


    End Sub


    ''' <summary>
    ''' Toolbar buttons and their popup menu twins all come here; each Case lists both names, so a
    ''' menu item and its button take the same path.
    ''' </summary>
    Private Sub tbrTools_ButtonClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles refreshex.Click, _tbrTools_Button2.Click, preview.Click, _tbrTools_Button4.Click, print.Click, ToolStripSeparator4.Click, ToolStripSeparator3.Click, ToolStripButton2.Click, ToolStripSeparator2.Click, ToolStripButton1.Click, _tbrTools_Button6.Click, export.Click, _tbrTools_Button8.Click, filter.Click, _tbrTools_Button10.Click, customize.Click, email.Click, MnuPopupRefresh.Click, MnuPopupPreview.Click, MnuPopupFilter.Click, MnuPopupCustomize.Click, MnuPopupExport.Click

        Dim blnBrowse As Boolean
        Dim Button As ToolStripItem = eventSender

        ' Any runtime error is logged with the form's tag and this method's name, and then control
        ' resumes at ExitProc.
        On Error GoTo ErrHand
        Dim objTemp As Object
        Dim strHostname As String = String.Empty
        Dim strDomainname As String = String.Empty

        Select Case Button.Name
            Case refreshex.Name, MnuPopupRefresh.Name
                ' Toolbar icons are disabled during the refresh and re-enabled afterwards only if
                ' the grid ends up with rows.
                Call DisableToolBarIcons(GObj_DataHandler.GStr_Resource, tbrTools, False)

                ' When the tree does not have focus and the tabs are usable, the refresh runs with
                ' no source control; otherwise the tree gets focus and the refresh is tagged as
                ' coming from the tree view.
                If tvwEnterprise.Focused = False And tabMode.Visible = True And tabMode.Enabled Then
                    Call tabMode.Focus()
                    blnBrowse = True

                    If blnBrowse = True Then
                        ' 116 is the value of Keys.F5, so this passes the same key code the F5
                        ' handler in KeyDown does.
                        Call RefreshData(116, NTFSAuditorCommon.mVariables.SourceControlEnum.SourceControlNothing)
                    End If
                Else
                    If tvwEnterprise.Visible = True And tvwEnterprise.Enabled = True Then
                        Call tvwEnterprise.Focus()
                        blnBrowse = True
                    End If

                    If blnBrowse = True Then
                        Call RefreshData(116, NTFSAuditorCommon.mVariables.SourceControlEnum.SourceControlTreeView)
                    End If
                End If

                Call DisableToolBarIcons(GObj_DataHandler.GStr_Resource, tbrTools, IIf(Grd1.Rows.Count > 0, True, False))
            Case export.Name, MnuPopupExport.Name

                ' Host and domain names start empty and are passed to GetDomainHost before the
                ' export call.
                Call GetDomainHost(tvwEnterprise, GObj_DataHandler.GStr_Resource, strHostname, strDomainname)
                ' Export and preview use the same query, database and date and differ only in the
                ' show type; preview also calls ShowEvalMessageForPrint first.
                Call ShowReportViewerEX(Me, ReportViewerSQLQuery, ReportDBName, NTFSAuditorCommon.mVariables.ReportViewerShowTypeEnum.ShowExportDialog, "", strHostname, strDomainname, False, ReportDate)


            Case preview.Name, MnuPopupPreview.Name

                Call ShowEvalMessageForPrint()
                Call GetDomainHost(tvwEnterprise, GObj_DataHandler.GStr_Resource, strHostname, strDomainname)
                Call ShowReportViewerEX(Me, ReportViewerSQLQuery, ReportDBName, NTFSAuditorCommon.mVariables.ReportViewerShowTypeEnum.ShowReportViewWindow, "", strHostname, strDomainname, False, ReportDate)

            Case print.Name

            Case filter.Name, MnuPopupFilter.Name

                ' A new filter dialog is created for each click and shown modally, owned by this
                ' form.
                Dim objfrmStandardFilter As New FilterForm
                objfrmStandardFilter.ShowDialog(Me)
                objfrmStandardFilter = Nothing

            Case customize.Name, MnuPopupCustomize.Name
                Call CustomViewForm.ShowDialog()
                CustomViewForm = Nothing

            Case email.Name
                Call GetDomainHost(tvwEnterprise, GObj_DataHandler.GStr_Resource, strHostname, strDomainname)
                ' E-mail uses the same query, database, host, domain and date as export.
                Call EmailReportViewerDataEX(Me, ReportViewerSQLQuery, ReportDBName, "", strHostname, strDomainname, False, False, ReportDate)


        End Select

ExitProc:
        objTemp = Nothing
        Exit Sub
ErrHand:
        Call WriteToLog(Err.Number, Err.Description, C_Stemp, "tbrTools_ButtonClick")
        Resume ExitProc
    End Sub
    ''' <summary>
    ''' Runs for every painted cell, so the status strip and column layout are set again on each
    ''' repaint.
    ''' </summary>
    Private Sub Grd1_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles Grd1.CellPainting
        If Grd1.Rows.Count > 0 Then
            Me.StatusTableLayout.Visible = True
        Else
            Me.StatusTableLayout.Visible = False
        End If
        ' Column 0 is always passed to MergeSelectedRow; columns 1 and 2 follow only when the
        ' resource is not "Reports", the tab is "Domains-Shares" and the grid has enough columns.
        ' For example, three columns on that tab gives merges on 0, 1 and 2.
        Call MergeSelectedRow(sender, 0, e)

        If sender.ColumnCount > 1 Then
            If GObj_DataHandler.GStr_Resource <> "Reports" Then
                If sender.ColumnCount > 1 Then
                    If GObj_DataHandler.GStr_Tab = "Domains-Shares" Then Call MergeSelectedRow(sender, 1, e)
                End If

                If sender.ColumnCount > 2 Then
                    If GObj_DataHandler.GStr_Tab = "Domains-Shares" Then Call MergeSelectedRow(sender, 2, e)
                End If

            ElseIf sender.ColumnCount >= 1 Then

            End If
        End If

        ' The last column fills the remaining width but never shrinks below 100 pixels.
        Grd1.Columns(Grd1.Columns.Count - 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        Grd1.Columns(Grd1.Columns.Count - 1).MinimumWidth = 100
    End Sub


    Private Sub Grd1_MouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles Grd1.MouseDown

        If eventArgs.Button = MouseButtons.Right Then
            Call Grd1.Focus()
            ' "Grid" makes all popup items visible; Preview and Export need at least one row, and
            ' Customize and Filter need at least one column.
            Call SetContextMenuFor("Grid", 0, 0)

            Me.Grd1.ContextMenuStrip = Me.PopupMenu
            Me.Grd1.ContextMenuStrip.Show(Me.Grd1, New Point(eventArgs.X, eventArgs.Y))
            Me.Grd1.ContextMenuStrip.Close()
        End If
    End Sub


    Private Sub tvwEnterprise_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles tvwEnterprise.KeyDown

        If eventArgs.KeyData = System.Windows.Forms.Keys.Enter Then
            ' Enter on the tree builds a left click on the selected node, so keyboard selection
            ' goes through the same path as a mouse click.
            Call tvwEnterprise_NodeMouseClick(eventSender, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwEnterprise.SelectedNode, MouseButtons.Left, 1, 0, 0))
        End If
    End Sub
    Private Sub find_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles FindButtonItem.Click

        Call SearchData(txtFind.Text.Trim, Grd1)
    End Sub

    Private Sub ToolStripButton3_Click(ByVal sender As Object, ByVal e As EventArgs)

    End Sub
    Private Sub ApplyProfileToolStripMenuItem_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim strScanProfileName As String = String.Empty
        Dim blnDesktop As Boolean = False

        ' When the data handler is on this form's own "Domains" category, the profile name is left
        ' as Nothing and the tree is filled from domains; otherwise ScanProfileName picks the
        ' domains through LoadDomainsForProfile.
        If GObj_DataHandler.GStr_Resource = mstrResourceCategoryName Then
            blnDesktop = True
        Else
            blnDesktop = False
        End If

        strScanProfileName = Nothing
        If blnDesktop = False Then
            strScanProfileName = ScanProfileName
        End If

        If ISEmpty(strScanProfileName) Then

            '//To update the tree nodes
            Call FillTreeWithDomains(tvwEnterprise, blnDesktop, True, "computers", True)
        Else
            Call LoadDomainsForProfile(strScanProfileName, tvwEnterprise, blnDesktop, True, "computers")
        End If
    End Sub

    Private Sub frmDomains_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown

    End Sub

    ''' <summary>
    ''' "Main" hides Refresh and its separator, "Tv" shows Refresh always enabled, and "Grid" shows
    ''' everything with enabled states taken from the grid's rows and columns.
    ''' </summary>
    Public Sub SetContextMenuFor(ByVal AStr_Type As String, Optional ByVal x As Single = 0, Optional ByVal Y As Single = 0)
        ' With Resume Next, a failing assignment is skipped and the remaining menu items are still
        ' set.
        On Error Resume Next
        Dim blnHasRows As Boolean = Grd1.RowCount >= 1
        Dim blnHasColumns As Boolean = Grd1.ColumnCount > 0

        ' For example "Tv" on an empty grid leaves Refresh and the first separator visible and
        ' enabled, with the grid items hidden.
        MnuPopupRefresh.Visible = Not (AStr_Type = "Main")
        MnuPopupRefresh.Enabled = IIf(AStr_Type = "Tv", True, blnHasColumns)
        MnuPopupSep1.Visible = Not (AStr_Type = "Main")
        MnuPopupPreview.Visible = (AStr_Type = "Grid")
        MnuPopupPreview.Enabled = blnHasRows
        MnuPopupSep2.Visible = (AStr_Type = "Grid")
        MnuPopupCustomize.Visible = (AStr_Type = "Grid")
        MnuPopupCustomize.Enabled = blnHasColumns
        MnuPopupFilter.Visible = (AStr_Type = "Grid")
        MnuPopupFilter.Enabled = blnHasColumns
        MnuPopupSep3.Visible = (AStr_Type = "Grid")
        MnuPopupExport.Visible = (AStr_Type = "Grid")
        MnuPopupExport.Enabled = blnHasRows
        MnuPopupSep4.Visible = (AStr_Type = "Grid")
    End Sub

    Private Sub MnuPopupPowerExport_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MnuPopupPowerExport.Click
        Call ScheduleForm.ShowDialog()
    End Sub

    Private Sub tsbDomains_Click(ByVal sender As Object, ByVal e As EventArgs)

    End Sub

    Private Sub tsbAddDomain_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' The tree is refilled and the stamp copied only when domain enumeration returns True,
            ' which stops the next Activated from rebuilding the tree again.
            If ADConnectionManager.EnumerateDomainsInForest() Then
                Call FillTreeWithDomains(tvwEnterprise, True, True, "computers", False)
                GDt_TreeLastRefresh = TreeLastRefreshed
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, C_Stemp, "tsbAddDomain.Click")
        End Try
    End Sub

    Private Sub ApplyProfileButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim strProfileName As String = String.Empty
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, C_Stemp, "ApplyProfileToolStripMenuItem_Click")
        End Try
    End Sub

    Private Sub ClearProfileToolStripMenuItem_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try
            Call ClearDomainProfile(False)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, C_Stemp, "ClearProfileToolStripMenuItem_Click")
        End Try
    End Sub

    Private Sub FoldersToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' Copying the stamp straight after the fill keeps Activated from repeating this rebuild.
        Call FillTreeWithDomains(tvwEnterprise, True, True, "computers", False)
        GDt_TreeLastRefresh = TreeLastRefreshed
    End Sub

    Private Sub RefreshToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim strComputerName As String = ""
        Dim blnWithCancelOption As Boolean

        ' Binding options are read with an empty computer name before the refresh runs with the
        ' tree view as source.
        Call ADConnectionManager.GetBindingOptions(strComputerName, blnWithCancelOption, Nothing)

        Call RefreshData(116, NTFSAuditorCommon.mVariables.SourceControlEnum.SourceControlTreeView)


    End Sub
    Private Sub cmdAddDomain_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles AddDomainButton.Click

        Try
            ' This matches the Load check, so the button does nothing except show a message
            ' outside ActiveDirectory mode.
            If ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.ActiveDirectory Then
                Dim strComputerName As String = ""
                Dim blnWithCancelOption As Boolean = False
                ' Same sequence as the refresh menu item: binding options are read and then the
                ' tree-view refresh is run with the F5 key code.
                Call ADConnectionManager.GetBindingOptions(strComputerName, blnWithCancelOption, Nothing)

                Call RefreshData(116, NTFSAuditorCommon.mVariables.SourceControlEnum.SourceControlTreeView)
            Else
                ' Shown with the product name as the caption whenever enumeration is not through
                ' Active Directory.
                MessageBox.Show("This option is applicable for enumerating computers in a domain using Active Directory Services.", PRODUCT_NAME, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

        Catch ex As Exception
            ' Errors are logged under this method's name, and the handler then returns without
            ' rethrowing.
            Call WriteToLog(Err.Number, Err.Description, C_Stemp, "cmdAddDomain_Click")
            Exit Sub
        End Try
    End Sub


End Class
End Namespace
