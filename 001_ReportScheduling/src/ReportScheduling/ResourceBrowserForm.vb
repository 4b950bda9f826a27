' Shows a tree of domains and computers beside a report grid, and routes toolbar and context-menu
' actions (refresh, preview, export, email, filter, customize) to shared report helpers. On load
' it sets up the data handler, checks the back-end database, fills the tree with domains and runs
' the tab-change handler once so the grid matches the current tab. Node clicks, collapses and
' Enter on the tree all call NodeClicked with the form's ReportDate and ReportStatus. Several
' handlers show the status panel only when the grid has rows. State shared with other code
' includes GObj_DataHandler's GStr_Tab and GStr_Resource strings and controls on
' My.Forms.MainForm.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports Pelvera.DirectoryServices.ActiveDirectory
Imports NTFSAuditorManager
Imports NTFSAuditorCommon

Namespace ReportScheduling
    ''' <summary>
    ''' The form keeps report settings in its properties: the header, SQL query, database name, date
    ''' and status. Callers set them, and the export, preview and email actions pass them on without
    ''' changing them.
    ''' </summary>
    Friend Class ResourceBrowserForm
        Inherits System.Windows.Forms.Form
        ''' <summary>
        ''' Mode code that ListWhat sets: 1 for the Folders tab and 2 for the Files tab. It starts
        ''' at 0 and keeps its last value while any other tab is selected.
        ''' </summary>
        Dim FShort_Mode As Short
        Dim FBln_Enumerate As Boolean
        Dim FStr_ListOfShares, FStr_ListOption As String
        Dim FBlnHideIdenticalPermissions As Boolean
        Dim FShort_SubFolderLevel As Short
        Dim mBlnIsCancelled As Boolean
        ''' <summary>
        ''' Set from PannelRes.Left during load.
        ''' </summary>
        Public GSin_OldPannelPosition As Single
        ''' <summary>
        ''' Set to Now at the start of load, then replaced by TreeLastRefreshed once the domain tree
        ''' is filled. The handlers that refill the tree update it in the same way.
        ''' </summary>
        Public GDt_TreeLastRefresh As Date
        ''' <summary>
        ''' Module name passed to FormActivate, SetDataHandler and SetTabSel, and returned by
        ''' ResourceCategoryName.
        ''' </summary>
        Const mStr_ModName As String = "Resources"
        Dim FStr_ProfileName As String
        Const mStr_FrmName As String = "frmResources"

        Dim mStr_ReportHeaderName As String
        Dim mstr_ReportViewerSqlQuery As String
        Dim mstr_ReportDBName As String
        ''' <summary>
        ''' Both start as empty strings rather than Nothing, so NodeClicked and the report viewer
        ''' calls get a string even if no caller has set them.
        ''' </summary>
        Dim mStr_ReportDate As String = String.Empty, mStr_ReportStatus As String = String.Empty
        Public Property ReportStatus() As String
            Get
                ReportStatus = Me.mStr_ReportStatus
            End Get
            Set(ByVal value As String)
                Me.mStr_ReportStatus = value
            End Set
        End Property
        Public Property ReportDate() As String
            Get
                ReportDate = Me.mStr_ReportDate
            End Get
            Set(ByVal value As String)
                Me.mStr_ReportDate = value
            End Set
        End Property

        ''' <summary>
        ''' Key of the tab page that load selects after its first tab refresh. It is skipped when
        ''' empty.
        ''' </summary>
        Dim FStr_SelectedTabNameFromAP As String
        Public Property SelectedTabNameFromAP() As String
            Get
                SelectedTabNameFromAP = Me.FStr_SelectedTabNameFromAP
            End Get
            Set(ByVal value As String)
                FStr_SelectedTabNameFromAP = value
            End Set
        End Property

        Public Property ReportHeaderName() As String
            Get
                ReportHeaderName = Me.mStr_ReportHeaderName
            End Get
            Set(ByVal value As String)
                mStr_ReportHeaderName = value
            End Set
        End Property

        ''' <summary>
        ''' Handed unchanged, with ReportDBName, to ShowReportViewerEX and EmailReportViewerDataEX.
        ''' </summary>
        Public Property ReportViewerSQLQuery() As String
            Get
                ReportViewerSQLQuery = Me.mstr_ReportViewerSqlQuery
            End Get
            Set(ByVal value As String)
                mstr_ReportViewerSqlQuery = value
            End Set
        End Property

        Public Property ReportDBName() As String
            Get
                ReportDBName = Me.mstr_ReportDBName
            End Get
            Set(ByVal value As String)
                mstr_ReportDBName = value
            End Set
        End Property

        ''' <summary>
        ''' Nothing means no scan profile applies. Expanding a domain then loads all of its
        ''' computers, and clearing a profile does nothing.
        ''' </summary>
        Property ScanProfileName() As String
            Get
                ScanProfileName = FStr_ProfileName
            End Get
            Set(ByVal Value As String)
                FStr_ProfileName = Value
            End Set
        End Property

        ''' <summary>
        ''' Always returns the constant module name "Resources".
        ''' </summary>
        ReadOnly Property ResourceCategoryName() As String
            Get
                ResourceCategoryName = mStr_ModName
            End Get
        End Property

        Public Property ListOfShares() As String
            Get
                ListOfShares = Me.FStr_ListOfShares
            End Get
            Set(ByVal Value As String)
                Me.FStr_ListOfShares = Value

            End Set
        End Property
        Public Property ListOption() As String
            Get
                ListOption = Me.FStr_ListOption
            End Get
            Set(ByVal Value As String)
                Me.FStr_ListOption = Value
            End Set
        End Property
        ''' <summary>
        ''' Worked out again from the selected tab's trimmed caption on every read. "Folders" gives
        ''' 1 and "Files" gives 2. With any other caption, or with no tab selected, it returns the
        ''' cached value. For example, reading it on a "Shares" tab just after the Files tab returns
        ''' 2.
        ''' </summary>
        Public ReadOnly Property ListWhat() As Short
            Get
                If Not tabMode.SelectedTab Is Nothing Then
                    If Trim(tabMode.SelectedTab.Text) = "Folders" Then
                        FShort_Mode = 1
                    ElseIf Trim(tabMode.SelectedTab.Text) = "Files" Then
                        FShort_Mode = 2
                    End If
                End If
                ListWhat = FShort_Mode
            End Get
        End Property

        Public Property Enumerate() As Boolean
            Get
                Enumerate = FBln_Enumerate
            End Get
            Set(ByVal Value As Boolean)
                FBln_Enumerate = Value
            End Set
        End Property
        Public Property IsCancelled() As Boolean
            Get
                IsCancelled = mBlnIsCancelled
            End Get
            Set(ByVal value As Boolean)
                mBlnIsCancelled = value
            End Set
        End Property
        Public Property SubFolderLevel() As Short
            Get
                SubFolderLevel = FShort_SubFolderLevel
            End Get
            Set(ByVal Value As Short)
                FShort_SubFolderLevel = Value
            End Set
        End Property
        Public Property HideIdenticalPermissions() As Boolean
            Get
                Return FBlnHideIdenticalPermissions
            End Get
            Set(ByVal value As Boolean)
                FBlnHideIdenticalPermissions = value
            End Set
        End Property
        ''' <summary>
        ''' Handles both the apply and clear menu items and tells them apart by Name. The cast below
        ''' needs the sender to be a ToolStripMenuItem.
        ''' </summary>
        Private Sub applyprofile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles applyprofile.Click, clearprofile.Click
            Dim result As Boolean
            Dim thistoolstripItem As ToolStripItem
            thistoolstripItem = CType(eventSender, ToolStripMenuItem)

            Dim selectedScanProfile As ReportConstants.DialogResult2
            Dim profilename As String = ""
            Dim errmsg As String = ""
            Select Case thistoolstripItem.Name
                Case "applyprofile"
                    ' InvokeScanProfileMgr fills selectedScanProfile and profilename from the
                    ' profile dialog, with cboScanProfiles and the current ScanProfileName as
                    ' inputs.
                    result = InvokeScanProfileMgr(ReportConstants.DialogStyle.CMagic_Computer, _
                                                              selectedScanProfile, _
                                                               cboScanProfiles, _
                                                              ScanProfileName, _
                                                              profilename)
                    ' The tree is rebuilt when the dialog reports Apply or the manager returns
                    ' True. Either one is enough.
                    If selectedScanProfile = ReportConstants.DialogResult2.spDialogResultApply Or result = True Then
                        ' Repaints the form before ApplyScanProfileToTree starts its work on the
                        ' tree.
                        Refresh()
                        ApplyScanProfileToTree(Me, tvwEnterprise, ScanProfileName, profilename, result, errmsg)

                    End If


                Case "clearprofile"
                    ' Clearing passes Nothing as the new profile, so it only runs when a profile
                    ' is already set.
                    If IsNothing(ScanProfileName) = False Then
                        ApplyScanProfileToTree(Me, tvwEnterprise, ScanProfileName, Nothing, True, errmsg)
                    End If
            End Select
        End Sub
        ''' <summary>
        ''' Set True at the start of load. Resize checks it before doing anything.
        ''' </summary>
        Dim mBln_IsFormLoaded As Boolean



        ''' <summary>
        ''' Registers this form through FormActivate under the module name, then enables the main
        ''' form's tree view menu.
        ''' </summary>
        Private Sub FrmResources_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
            Call FormActivate(Me, mStr_ModName)
            My.Forms.MainForm.MnuViewTree.Enabled = True


        End Sub
        Private Sub frmResources_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
            Dim KeyCode As Short = eventArgs.KeyCode
            ' KeyData carries the modifier flags above the low 16 bits, so integer division by
            ' &H10000 leaves them as small numbers. Shift is 1, Control is 2 and Alt is 4. For
            ' example, Ctrl+Shift gives 3.
            Dim Shift As Short = eventArgs.KeyData \ &H10000
            ' Every key code goes to RefreshData with no source control. The toolbar refresh
            ' passes a fixed code in the same position.
            Call RefreshData(KeyCode, ReportConstants.SourceControl2.SourceControlNothing)
            ' Enter while txtFind has focus also searches the grid for the trimmed text.
            If KeyCode = System.Windows.Forms.Keys.Enter And txtFind.Focused = True Then
                Call SearchData(txtFind.Text.Trim(), Grd1)
            End If
        End Sub

        Private Sub frmResources_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
            ' Any failing step is skipped and the next one still runs. A failed database check or
            ' a missing parent therefore does not stop the rest of the setup.
            On Error Resume Next
            mBln_IsFormLoaded = True
            GDt_TreeLastRefresh = Now
            ' Converts 300 twips to pixels. At 96 DPI, with 15 twips per pixel, that is 20 pixels.
            fraBanner.Height = VB6.TwipsToPixelsY(300)
            Call InitializeDataGridView(Grd1, False)
            ' Shows the status panel only if a node with the "greencomputer" image is already
            ' selected.
            If tvwEnterprise.SelectedNode IsNot Nothing Then
                If tvwEnterprise.SelectedNode.ImageKey = "greencomputer" Then
                    StatusPanel.Visible = True
                Else
                    StatusPanel.Visible = False
                End If

            Else
                StatusPanel.Visible = False
            End If
            Call SetDataHandler(Me, mStr_ModName)
            ' Each back-end type gets its own check: CheckDb for Access and CheckSQLDBTables for
            ' SQL Server. Any other type gets no check.
            If ADConnectionManager.BackEndDatabase = DataHandler.BEDatabaseType.MsAccess Then
                GObj_DataHandler.CheckDb(".")
            ElseIf ADConnectionManager.BackEndDatabase = DataHandler.BEDatabaseType.MsSQL Then
                GObj_DataHandler.CheckSQLDBTables(".")
            End If
            Dim TmpPic As System.Drawing.Bitmap

            TmpPic = My.Forms.MainForm.ImgToolBar.Images.Item("resources")

            GSin_OldPannelPosition = PannelRes.Left


            ' InStr returns 0 only when "T" is missing, so the marker is added once. For example,
            ' "" becomes "T" and "AT" stays "AT".
            If InStr(Tag, "T") = 0 Then Tag = Tag & "T"

            Call SetImages(Me, My.Forms.MainForm.iml16by16BMP)

            Call SetToolBarButtonsImage(Me.tbrTools, My.Forms.MainForm.img16by16)
            ' Removes all grid columns so no earlier layout remains before a node is clicked.
            Grd1.ColumnCount = 0

            ' Same call as the forest refresh and tree refresh handlers. The add-domain handler
            ' differs only in passing True as the second argument.
            Call DatabaseHelper.FillTreeWithDomains(tvwEnterprise, False, True, "computers", False)

            GDt_TreeLastRefresh = TreeLastRefreshed

            ' Runs the tab handler directly so SetTabSel applies to the first tab even though no
            ' selection change has happened. Selecting the stored tab afterwards raises the event
            ' again if it is a different page.
            Call tabMode_SelectedIndexChanged(tabMode, New System.EventArgs())
            If Not ISEmpty(SelectedTabNameFromAP) Then
                tabMode.SelectedTab = tabMode.TabPages(SelectedTabNameFromAP)
            End If
            GI_ActiveWindows = GI_ActiveWindows + 1
            ' When the action timer is running, the width is five sixths of the parent's width
            ' plus the action pane width, minus eko's width and 3. For example, a 1200 parent, a
            ' 200 pane and a 20 eko give 1200 - 200 + 200 - 20 - 3 = 1177. Otherwise the width is
            ' 1000.
            If My.Forms.MainForm.tmrAction.Enabled = True Then
                Me.Width = Me.Parent.DisplayRectangle.Width - Me.Parent.DisplayRectangle.Width / 6 + _
                            My.Forms.MainForm.fraActionPane.Width - My.Forms.MainForm.eko.Width - 3
            Else
                Me.Width = Me.Parent.DisplayRectangle.Width - Me.Parent.DisplayRectangle.Width / 6
            End If
            ' Height is two thirds of the parent's display height, for example 600 for a 900
            ' parent.
            Me.Height = Me.Parent.DisplayRectangle.Height - Me.Parent.DisplayRectangle.Height / 3
        End Sub
        Private Sub frmResources_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
            Dim Cancel As Boolean = eventArgs.Cancel
            Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason
            ' Closing is blocked while the global Processing flag is set. Otherwise any cancel
            ' already requested by the event is kept.
            If Processing = True Then
                Cancel = True
            End If
            eventArgs.Cancel = Cancel
        End Sub
        Private Sub Form_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize
            If mBln_IsFormLoaded = True Then

            End If

        End Sub
        Private Sub Form_Unload(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
            ' FormClosed hands all teardown to FormUnLoad.
            Call FormUnLoad()

        End Sub

        Private Sub CmbQuickSearch_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
            On Error Resume Next
            If StartupHelpers.GObj_DataHandler.GStr_Tab = "Resources-Folders" Or StartupHelpers.GObj_DataHandler.GStr_Tab = "Resources-Files" Then
                Exit Sub
            End If
        End Sub
        Private Sub CmbQuickSearch_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
            On Error Resume Next

        End Sub
        Private Sub Control_Enter(ByRef eventSender As System.Windows.Forms.Control, ByRef KeyAscii As Single, ByRef GotFocus As Single)

        End Sub
        ''' <summary>
        ''' Errors are ignored here, so a failing helper does not interrupt tab switching.
        ''' </summary>
        Private Sub tabMode_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tabMode.SelectedIndexChanged
            On Error Resume Next
            ReleaseCapture()
            Call SetTabSel(Me, mStr_ModName, False)
            ' The grid is refreshed only when a tree node is selected. With no node selected, only
            ' the tab selection state is updated.
            If Not tvwEnterprise.SelectedNode Is Nothing Then
                Call NodeClicked(Me, False, ReportDate, ReportStatus, False)
            End If
        End Sub

        Private Sub Control_GotFocus(ByRef eventSender As System.Windows.Forms.Control, ByRef GotFocus As Single, ByRef Cancel As Single)

        End Sub
        Private Sub Control_LostFocus(ByRef eventSender As System.Windows.Forms.Control, ByRef LostFocus As Single, ByRef Cancel As Single)

        End Sub
        ''' <summary>
        ''' The tree and the grid share one GridContextMenu. SetContextMenuFor must run first so the
        ''' menu shows the items for the tree.
        ''' </summary>
        Private Sub tvwEnterprise_MouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles tvwEnterprise.MouseDown
            If eventArgs.Button = System.Windows.Forms.MouseButtons.Right Then
                Me.tvwEnterprise.Focus()
                SetContextMenuFor("Tv")
                Me.tvwEnterprise.ContextMenuStrip = GridContextMenu
                Me.tvwEnterprise.ContextMenuStrip.Show(Me.tvwEnterprise, New Point(eventArgs.X, eventArgs.Y))
            End If
        End Sub
        ''' <summary>
        ''' Network ("net") nodes are left alone. The other nodes load computers only while their
        ''' first child still has the "torch" image, so each domain's computers load once.
        ''' </summary>
        Private Sub tvwEnterprise_AfterExpand(ByVal eventSender As System.Object, ByVal eventArgs As TreeViewEventArgs) Handles tvwEnterprise.AfterExpand
            Dim Node As TreeNode = eventArgs.Node
            If Node.ImageKey = "net" Then
                Exit Sub
            End If


            ' A node can only expand when it has children, so FirstNode exists when the user
            ' expands it.
            If Node.FirstNode.ImageKey = "torch" Then
                My.Forms.MainForm.msg.Text = "Searching servers in '" & Node.Text & "' domain..."

                ' With no scan profile, every computer in the domain is listed. With a profile,
                ' only the computers that LoadComputersForProfile returns are listed.
                If IsNothing(ScanProfileName) Then
                    Call FillTreeWithComputers(tvwEnterprise, Node, True, "greencomputer", "", True)
                Else
                    LoadComputersForProfile(ScanProfileName, tvwEnterprise, Node, True, "greencomputer")
                End If
                ' Handles pending messages so the status text and the new nodes are drawn before
                ' the message is cleared.
                System.Windows.Forms.Application.DoEvents()
                My.Forms.MainForm.msg.Text = ""
            End If

        End Sub
        Private Sub tvwEnterprise_AfterCollapse(ByVal eventSender As System.Object, ByVal eventArgs As TreeViewEventArgs) Handles tvwEnterprise.AfterCollapse
            Dim Node As TreeNode = eventArgs.Node
            ' A collapsed node is treated as clicked: it becomes the selection and the grid is
            ' refreshed for it.
            tvwEnterprise_NodeMouseClick(tvwEnterprise, New TreeNodeMouseClickEventArgs(Node, MouseButtons.None, 0, 0, 0))
            If Grd1.Rows.Count > 0 Then
                StatusPanel.Visible = True
            Else
                StatusPanel.Visible = False
            End If
        End Sub
        Private Sub tvwEnterprise_NodeMouseClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwEnterprise.NodeMouseClick
            Dim Node As TreeNode = eventArgs.Node
            ' The node is selected before SetNodeSel and NodeClicked run, so both see it as the
            ' tree's SelectedNode.
            tvwEnterprise.SelectedNode = Node
            Call SetNodeSel(Node)
            Call NodeClicked(Me, False, ReportDate, ReportStatus, False)
            If Grd1.Rows.Count > 0 Then
                StatusPanel.Visible = True
            Else
                StatusPanel.Visible = False
            End If
        End Sub

        ''' <summary>
        ''' One handler serves the toolbar buttons and their popup menu twins, which are matched by
        ''' item Name. Names that match no case do nothing.
        ''' </summary>
        Private Sub tbrTools_ButtonClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MnuPopupCustomize.Click, MnuPopupPreview.Click, MnuPopupExport.Click, MnuPopupFilter.Click, MnuPopupRefresh.Click, filter.Click, print.Click, export.Click, customize.Click, preview.Click, refreshex.Click, _tbrTools_Button4.Click, _tbrTools_Button8.Click, _tbrTools_Button12.Click, _tbrTools_Button14.Click, email.Click, _tbrTools_Button2.Click, _tbrTools_Button6.Click, _tbrTools_Button10.Click, printplus.Click, _tbrTools_Button16.Click, exportplus.Click, favorites.Click
            Dim Cancel As Boolean
            Dim thistoolstripItem As ToolStripItem
            thistoolstripItem = CType(eventSender, ToolStripItem)
            On Error GoTo ErrHand
            Dim domain, host As String
            domain = String.Empty
            host = String.Empty
            Select Case thistoolstripItem.Name
                Case "refreshex", "MnuPopupRefresh"
                    Call DisableToolBarIcons(GObj_DataHandler.GStr_Resource, Me.tbrTools, False)

                    Dim value As Integer
                    ' value is 1 only when the tab strip is visible and the tree does not have
                    ' focus.
                    If Me.tvwEnterprise.Focused = True OrElse tabMode.Visible = False Then
                        value = 0
                    Else
                        value = 1
                    End If

                    ' A True Boolean converts to -1, so the And is 1 only when value is 1 and the
                    ' tab strip is enabled. For example, 1 And -1 = 1 refreshes after focusing the
                    ' tab strip. 0 And -1 = 0 takes the tree branch.
                    Select Case CBool(value And tabMode.Enabled)
                        Case True
                            tabMode.Focus()
                            Cancel = True
                            If Cancel = True Then
                                Call RefreshData(116, ReportConstants.SourceControl2.SourceControlNothing)
                            End If
                        Case Else
                            ' The tree branch refreshes only if the tree is visible and enabled.
                            ' Otherwise Cancel stays False and nothing is refreshed.
                            If Me.tvwEnterprise.Visible = True And Me.tvwEnterprise.Enabled = True Then
                                Me.tvwEnterprise.Focus()
                                Cancel = True
                            End If
                            If Cancel = True Then
                                Call RefreshData(116, ReportConstants.SourceControl2.SourceControlTreeView)
                            End If
                    End Select
                    ' The toolbar icons are disabled before the refresh and turned back on
                    ' afterwards only when the grid has rows.
                    Call DisableToolBarIcons(GObj_DataHandler.GStr_Resource, Me.tbrTools, IIf(Grd1.Rows.Count > 0, True, False))

                Case "export", "MnuPopupExport"
                    ' Reads domain and host from the tree for the current resource, then opens the
                    ' viewer in export-dialog mode with the form's query, database and ReportDate.
                    Call GetDomainHost(Me.tvwEnterprise, GObj_DataHandler.GStr_Resource, domain, host)
                    ShowReportViewerEX(Me, Me.ReportViewerSQLQuery, Me.ReportDBName, ReportConstants.ExportDialogAction.ShowExportDialog, "", domain, host, False, ReportDate)
                Case "preview", "MnuPopupPreview"
                    ' The evaluation message is shown before the viewer opens in preview-window
                    ' mode.
                    ShowEvalMessageForPrint()
                    Call GetDomainHost(Me.tvwEnterprise, GObj_DataHandler.GStr_Resource, domain, host)
                    ShowReportViewerEX(Me, Me.ReportViewerSQLQuery, Me.ReportDBName, ReportConstants.ExportDialogAction.ShowReportViewWindow, "", domain, host, False, ReportDate)
                Case "print"
                Case "filter", "MnuPopupFilter"
                    ' After the modal dialog closes, setting the default instance to Nothing
                    ' disposes it, so the next use creates a new form.
                    My.Forms.frmFilter.ShowDialog(Me)
                    My.Forms.frmFilter = Nothing
                Case "customize", "MnuPopupCustomize"
                    My.Forms.frmCustomView.ShowDialog()
                    My.Forms.frmCustomView = Nothing
                Case "email"
                    Call GetDomainHost(Me.tvwEnterprise, GObj_DataHandler.GStr_Resource, domain, host)
                    EmailReportViewerDataEX(Me, Me.ReportViewerSQLQuery, Me.ReportDBName, "", domain, host, False, False, ReportDate)
                Case Else
            End Select
ExitHand:
            Exit Sub
' Any error in the handler is logged with the form and method name, then the handler exits through
' ExitHand.
ErrHand:
            WriteToLog(Err.Number, Err.Description, "frmResources", "tbrTools_ButtonClick")
            Resume ExitHand

        End Sub
        ''' <summary>
        ''' Runs for every painted cell, so the status panel and the settings on the last column are
        ''' applied again on each paint.
        ''' </summary>
        Private Sub Grd1_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles Grd1.CellPainting

            ' Column 0 is always merged. Column 1 is merged only when there are at least two
            ' columns, the resource is not "Reports" and the tab is Folders, Files or Shares.
            Call MergeSelectedRow(sender, 0, e)
            If Grd1.Rows.Count > 0 Then
                StatusPanel.Visible = True
            Else
                StatusPanel.Visible = False
            End If


            If sender.ColumnCount > 1 Then
                If StartupHelpers.GObj_DataHandler.GStr_Resource <> "Reports" Then
                    If sender.ColumnCount > 1 Then
                        If StartupHelpers.GObj_DataHandler.GStr_Tab = "Resources-Folders" Or StartupHelpers.GObj_DataHandler.GStr_Tab = "Resources-Files" Or StartupHelpers.GObj_DataHandler.GStr_Tab = "Resources-Shares" Then
                            Call MergeSelectedRow(sender, 1, e)
                        End If
                    End If
                Else
                    If sender.ColumnCount >= 1 Then
                    End If
                End If
            End If
            ' The last column fills the remaining width but never shrinks below 100 pixels.
            Grd1.Columns(Grd1.Columns.Count - 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            Grd1.Columns(Grd1.Columns.Count - 1).MinimumWidth = 100
        End Sub
        Private Sub Grd1_MouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles Grd1.MouseDown

            If eventArgs.Button = System.Windows.Forms.MouseButtons.Right Then
                Me.Grd1.Focus()
                ' Shows the grid set of menu items, enabled according to the columns and rows the
                ' grid has.
                SetContextMenuFor("Grid")
                Me.Grd1.ContextMenuStrip = GridContextMenu
                Me.Grd1.ContextMenuStrip.Show(Me.Grd1, New Point(eventArgs.X, eventArgs.Y))
                Me.Grd1.ContextMenuStrip.Close()

            End If
        End Sub

        Private Sub tvwEnterprise_KeyDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles tvwEnterprise.KeyDown
            If eventArgs.KeyData = System.Windows.Forms.Keys.Enter Then
                ' Enter acts like a left click on the selected node, so the grid is refreshed
                ' through the same path as a mouse click.
                Call tvwEnterprise_NodeMouseClick(eventSender, New TreeNodeMouseClickEventArgs(Me.tvwEnterprise.SelectedNode, MouseButtons.Left, 1, 0, 0))
            End If
        End Sub

        Private Sub txtFind_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles find.Click

            Call SearchData(txtFind.Text.Trim(), Grd1)

        End Sub

        ''' <summary>
        ''' "Main" hides Refresh and the first separator. "Tv" shows Refresh, always enabled. "Grid"
        ''' shows every item, with Refresh, Customize and Filter enabled when there are columns and
        ''' Preview and Export enabled when there are rows. For example, "Grid" with 3 columns and 0
        ''' rows enables Refresh, Customize and Filter but not Preview or Export.
        ''' </summary>
        Sub SetContextMenuFor(ByVal AStr_Type As String, Optional ByVal x As Single = 0, Optional ByVal Y As Single = 0)
            On Error Resume Next
            Dim DataExists As Boolean = Grd1.RowCount >= 1
            Dim GridActive As Boolean = Grd1.ColumnCount > 0
            MnuPopupRefresh.Visible = Not (AStr_Type = "Main")

            ' IIf evaluates both branches, but both are plain values, so this has no side effects.
            MnuPopupRefresh.Enabled = IIf(AStr_Type = "Tv", True, GridActive)
            MnuPopupSep1.Visible = Not (AStr_Type = "Main")
            MnuPopupPreview.Visible = (AStr_Type = "Grid")
            MnuPopupPreview.Enabled = DataExists
            MnuPopupSep2.Visible = (AStr_Type = "Grid")
            MnuPopupCustomize.Visible = (AStr_Type = "Grid")
            MnuPopupCustomize.Enabled = GridActive
            MnuPopupFilter.Visible = (AStr_Type = "Grid")
            MnuPopupFilter.Enabled = GridActive
            MnuPopupSep3.Visible = (AStr_Type = "Grid")
            MnuPopupExport.Visible = (AStr_Type = "Grid")
            MnuPopupExport.Enabled = DataExists
            MnuPopupSep4.Visible = (AStr_Type = "Grid")
        End Sub

        Private Sub MnuPopupPowerExport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _
         MnuPopupPowerExport.Click
            ' Opens the schedule dialog modally.
            My.Forms.frmSchedule.ShowDialog()
        End Sub


        Private Sub tsbmnuAddForest_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
            Try
                ' The tree is refilled only when EnumerateDomainsInForest is True. The refresh
                ' time then comes from TreeLastRefreshed.
                If ADConnectionManager.EnumerateDomainsInForest = True Then
                    Call DatabaseHelper.FillTreeWithDomains(tvwEnterprise, False, True, "computers", False)
                    GDt_TreeLastRefresh = TreeLastRefreshed
                End If
            Catch ex As Exception
                WriteToLog(Err.Number, Err.Description, "frmResources", "tsbmnuAddForest_Click")
            End Try
        End Sub
        Private Sub tsbAddDomain_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
            Try
                If ADConnectionManager.EnumerateDomainsInForest = True Then
                    ' Differs from the forest refresh only in passing True as the second argument
                    ' to FillTreeWithDomains.
                    Call DatabaseHelper.FillTreeWithDomains(tvwEnterprise, True, True, "computers", False)
                    GDt_TreeLastRefresh = TreeLastRefreshed
                End If
            Catch ex As Exception
                WriteToLog(Err.Number, Err.Description, "frmResources", "tsbAddDomain_Click")
            End Try
        End Sub
        Private Sub CmdResourceSearch_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

            Dim CStr_Find As String = String.Empty

        End Sub


        Private Sub TbotView_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
            ' Passes False to ClearDomainProfile.
            Call ClearDomainProfile(False)
        End Sub

        Private Sub cmnuRefreshforTree(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
            Call DatabaseHelper.FillTreeWithDomains(tvwEnterprise, False, True, "computers", False)
            GDt_TreeLastRefresh = TreeLastRefreshed
        End Sub


        Private Sub ResFToolStripButton1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
            Dim usercancancel As Boolean

            Const initialdirectory As String = ""
            ' After the binding options are read, the tree is refreshed with the tree view as the
            ' source.
            ADConnectionManager.GetBindingOptions(initialdirectory, usercancancel, Nothing)
            Call RefreshData(116, ReportConstants.SourceControl2.SourceControlTreeView)
        End Sub

#Region "'Code required to add a domain if it is not part of the existing domains in the forest"
        Private Sub cmdAddDomain_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles AddDomainButton.Click
            Try
                ' Extra domains can only be bound in ADSI enumeration mode. Any other mode shows
                ' an information message instead.
                If ADConnectionManager.EnumerationMode = EnumMode.ADSI Then

                    Dim initialdirectory As String = ""
                    Dim usercancancel As Boolean = False
                    ADConnectionManager.GetBindingOptions(initialdirectory, usercancancel, Nothing)
                    Call RefreshData(116, ReportConstants.SourceControl2.SourceControlTreeView)
                Else
                    MessageBox.Show("This option is applicable for enumerating computers in a domain using Active Directory Services.", mGlob.PRODUCT_NAME, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Catch ex As Exception
                ' Exceptions are logged under this form and handler name instead of being shown to
                ' the user.
                WriteToLog(Err.Number, Err.Description, "frmResources", "cmdAddDomain_Click")
            End Try
        End Sub
#End Region
    End Class

End Namespace
