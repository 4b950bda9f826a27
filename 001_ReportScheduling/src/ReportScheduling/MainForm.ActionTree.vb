' Turns Action Pane tree selections, toolbar buttons and menu clicks into report wizards, export
' dialogs and MDI child windows. LoadReportTree fills the first root node with category nodes
' tagged "BR" and report leaves whose Tag holds a description. OnActionNodeSelected then sends a
' leaf either to the domain or resource handlers or to a builtin-report wizard followed by a
' frmBuiltinReport child. Each wizard shares a BuiltinReportSelectionInfo whose IsDialogCancelled
' is set True beforehand, so a report window opens only when the wizard clears it. Find support
' keeps _searchMatches and _activeIndex between presses: a "Find" pass collects the matches, "Find
' Next" presses cycle through them, and editing the search text resets both.
Imports NTFSAuditorManager
Imports NTFSAuditorCommon
Imports NTFSAUDITOR

Namespace ReportScheduling
Partial Friend Class MainForm
    Inherits System.Windows.Forms.Form

    Public WithEvents TvwActionStandard As System.Windows.Forms.TreeView
    ''' <summary>
    ''' Started with _actionBusy set to False each time an Action Pane selection launches a report.
    ''' </summary>
    Public WithEvents tmrAction As System.Windows.Forms.Timer
    ''' <summary>
    ''' Its Tag switches between "Find" and "Find Next", and that choice decides whether a press
    ''' runs a new search or steps to the next stored match.
    ''' </summary>
    Public WithEvents cmdFind As System.Windows.Forms.Button

#Region "Action Pane"


    ''' <summary>
    ''' Runs on every selection change. _pendingReportName is cleared first so a name from an
    ''' earlier selection never carries into this launch.
    ''' </summary>
    Private Sub OnActionNodeSelected(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TvwActionStandard.AfterSelect
        If TvwActionStandard.SelectedNode Is Nothing Then Exit Sub
        _pendingReportName = String.Empty
        ' Category nodes ("SR", "BR") and nodes with an empty Tag are not reports, so selecting
        ' them does nothing. A report loaded with an empty description is skipped the same way.
        If TvwActionStandard.SelectedNode.Tag = "SR" Or TvwActionStandard.SelectedNode.Tag = "BR" Or TvwActionStandard.SelectedNode.Tag = "" Then Exit Sub

        ' Leaves under an "SR" parent, or under a parent with one of these image keys, are sent to
        ' a handler chosen by their own Tag. Every other leaf is treated as a builtin report.
        If TvwActionStandard.SelectedNode.Parent.Tag = "SR" Or TvwActionStandard.SelectedNode.Parent.ImageKey = "netconfigu" Or _
        TvwActionStandard.SelectedNode.Parent.ImageKey = "osconfigu" Or TvwActionStandard.SelectedNode.Parent.ImageKey = "printers" Or _
        TvwActionStandard.SelectedNode.Parent.ImageKey = "hardwareinfonew" Or TvwActionStandard.SelectedNode.Parent.ImageKey = "displayconfigu" Or _
        TvwActionStandard.SelectedNode.Parent.ImageKey = "Ieexplorer" Or _
         TvwActionStandard.SelectedNode.Parent.ImageKey = "statuscuurent" Or TvwActionStandard.SelectedNode.Parent.ImageKey = "Envinfo" Or _
         TvwActionStandard.SelectedNode.Parent.ImageKey = "domains" Or _
             TvwActionStandard.SelectedNode.Parent.ImageKey = "users" Or TvwActionStandard.SelectedNode.Parent.ImageKey = "ShareandResource" Or _
             TvwActionStandard.SelectedNode.Parent.ImageKey = "policies" Or TvwActionStandard.SelectedNode.Parent.ImageKey = "eventlog" Or TvwActionStandard.SelectedNode.Parent.ImageKey = "services" Or TvwActionStandard.SelectedNode.Parent.ImageKey = "regedit" Then
            _actionBusy = False
            tmrAction.Start()
            Refresh()
            ' When a node's Name equals its Tag it is the generic entry and _pendingReportName
            ' stays empty. For example, Tag "domainrpt" with Name "X" sets _pendingReportName to
            ' "X" before MnuNewDomains_Click runs.
            Select Case TvwActionStandard.SelectedNode.Tag
                Case "domainrpt"
                    If TvwActionStandard.SelectedNode.Name = "domainrpt" Then
                    Else
                        _pendingReportName = TvwActionStandard.SelectedNode.Name
                    End If
                    MnuNewDomains_Click(sender, New EventArgs)
                Case "resourcerpt"
                    If TvwActionStandard.SelectedNode.Name = "resourcerpt" Then
                    Else
                        _pendingReportName = TvwActionStandard.SelectedNode.Name
                    End If
                    MnuNewResources_Click(sender, New EventArgs)

                ' A Tag with no handler is only logged, and no window opens.
                Case Else
                    mGlob.WriteToLog(0, "Error in Action Pane calling methods", "mdiARK", "tvwActionStandard_AfterSelect")
            End Select

        Else
            Dim wizardForm As Object = Nothing
            ' GetNodeCount(True) counts descendants at every level, so any node that still has
            ' children is a category and not a report.
            If (TvwActionStandard.SelectedNode.GetNodeCount(True) > 0) Then Exit Sub
            _actionBusy = False
            tmrAction.Start()

            ' Text is the display title and Name the key (the part after ';' in LoadReportTree).
            ' The parent's Text is the category shown to the wizard.
            Dim MObjReportInfo As New BuiltinReportSelectionInfo
            MObjReportInfo.ReportName = TvwActionStandard.SelectedNode.Text
            MObjReportInfo.ReportKey = TvwActionStandard.SelectedNode.Name
            MObjReportInfo.ReportCategory = TvwActionStandard.SelectedNode.Parent.Text

            ' Set to True before the wizard opens so that closing it without confirming leaves the
            ' selection cancelled. Only the wizard can clear it.
            MObjReportInfo.IsDialogCancelled = True
            Dim frmsearchmain As frmBuiltinReport
            ' Category node keys are the lowercased category names from LoadReportTree, so a
            ' category named "Permissions" gets the permission wizard.
            If TvwActionStandard.SelectedNode.Parent.Name = "permissions" Then
                MObjReportInfo.IspermissionReport = True
                wizardForm = New frmBRWizardForPermission



                wizardForm.BRSelectionInfoObject = MObjReportInfo
                wizardForm.IsInputFromActionPane = True
                ' ShowDialog blocks until the wizard closes, so IsDialogCancelled is read only
                ' after the user has finished with it.
                wizardForm.ShowDialog()
                wizardForm.Dispose()
                wizardForm = Nothing
                If MObjReportInfo.IsDialogCancelled Then
                Else
                    frmsearchmain = New frmBuiltinReport
                    frmsearchmain.BRSelectionInfoObject = MObjReportInfo
                    frmsearchmain.MdiParent = Me
                    frmsearchmain.Show()
                    frmsearchmain.Refresh()
                    frmsearchmain.BringToFront()
                    ' Collect runs after Show, Refresh and BringToFront, so the child window is
                    ' already visible while it gathers its data.
                    frmsearchmain.Collect()
                End If

            Else
                MObjReportInfo.IspermissionReport = False
                wizardForm = New frmBRWizard
                wizardForm.BRSelectionInfoObject = MObjReportInfo
                wizardForm.IsInputFromActionPane = True
                wizardForm.ShowDialog()
                wizardForm.Dispose()
                wizardForm = Nothing

                If MObjReportInfo.IsDialogCancelled Then
                Else
                    frmsearchmain = New frmBuiltinReport
                    frmsearchmain.BRSelectionInfoObject = MObjReportInfo
                    frmsearchmain.MdiParent = Me
                    frmsearchmain.Show()
                    frmsearchmain.Refresh()
                    frmsearchmain.BringToFront()
                    frmsearchmain.Collect()
                End If

            End If
            MObjReportInfo = Nothing
            frmsearchmain = Nothing
            wizardForm = Nothing


        End If

    End Sub

    ''' <summary>
    ''' Shows the main context menu on a right-click over the MDI area, but only when a child is
    ''' active and that child is not frmDomains or frmResources.
    ''' </summary>
    Private Sub ShowMdiContextMenu(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown

        If e.Button = Windows.Forms.MouseButtons.Right Then
            If Me.ActiveMdiChild Is Nothing Then Exit Sub
            If (ActiveMdiChild.Name = "frmDomains") Then Exit Sub
            If (ActiveMdiChild.Name = "frmResources") Then Exit Sub
            ' The menu is configured for "Main" before it is assigned and shown at the click
            ' position.
            SetMenuFor("Main")
            Me.ContextMenuStrip = mnuContextMenu
            Me.ContextMenuStrip.Show(Me, New Point(e.X, e.Y))
        End If
    End Sub

    ''' <summary>
    ''' Selects the clicked node explicitly, including on right-click, so context-menu actions work
    ''' on it. It then clears all node colours, which removes any Find highlight.
    ''' </summary>
    Private Sub OnActionNodeClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles TvwActionStandard.NodeMouseClick
        TvwActionStandard.SelectedNode = e.Node
        ApplyTreeAction(TvwActionStandard, "Color")

    End Sub

    ''' <summary>
    ''' Builds the report tree under Nodes(0). Each category node uses its lowercased name as key
    ''' and the plain name as text and image keys.
    ''' </summary>
    Private Sub LoadReportTree()
        Dim MObj_Reports As New Reports
        MObj_Reports.GObj_DataHandler = GObj_DataHandler
        Dim arrReportCategories() As String = MObj_Reports.GetReportCategories
        Dim GInt_ReportCategoryCount As Int16
        Dim GInt_ReportCount As Int16
        Dim GStr_ReportKey As String
        Dim GStr_ReportCategoryDisplayName As String
        Dim arrReportTitles As Object
        Dim retvalue As String
        For GInt_ReportCategoryCount = 0 To UBound(arrReportCategories)
            Dim categoryNode As TreeNode
            ' Category nodes get the Tag "BR" so that OnActionNodeSelected ignores clicks on them.
            categoryNode = TvwActionStandard.Nodes(0).Nodes.Add(arrReportCategories(GInt_ReportCategoryCount).ToLower, arrReportCategories(GInt_ReportCategoryCount), arrReportCategories(GInt_ReportCategoryCount), arrReportCategories(GInt_ReportCategoryCount))
            categoryNode.Tag = "BR"
            ' GetReportTitles takes no category argument, and this property is the only value
            ' shown here that changes per category, so the assignment must stay before that call.
            GObj_DataHandler.GStr_Tab = "Reports" & "-" & arrReportCategories(GInt_ReportCategoryCount)
            arrReportTitles = MObj_Reports.GetReportTitles

            For GInt_ReportCount = 0 To UBound(arrReportTitles)

                ' Each title must have the form "display;key". For example, "Open shares;OS01"
                ' gives the node text "Open shares" and the node key "OS01".
                retvalue = Mid$(arrReportTitles(GInt_ReportCount), 1, InStr(arrReportTitles(GInt_ReportCount), ";") - 1)
                GStr_ReportKey = arrReportTitles(GInt_ReportCount)

                ' Despite the variable name, this holds the key: the text after the first ';'. It
                ' is used as the node Name and to look up the description.
                GStr_ReportCategoryDisplayName = Mid$(GStr_ReportKey, InStr(arrReportTitles(GInt_ReportCount), ";") + 1)
                Dim reportNode As TreeNode
                reportNode = categoryNode.Nodes.Add(GStr_ReportCategoryDisplayName, retvalue, "Report", "Report")
                ' The description becomes the Tag. OnActionNodeSelected compares the Tag against
                ' "SR", "BR" and the empty string, so the description decides whether the leaf is
                ' launchable.
                reportNode.Tag = MObj_Reports.GetReportDescription(GStr_ReportCategoryDisplayName)
            Next

        Next
        ' Expands the root and the first category, so at least one list of reports is visible at
        ' startup.
        TvwActionStandard.Nodes(0).Expand()
        TvwActionStandard.Nodes(0).Nodes(0).Expand()
        MObj_Reports = Nothing
        arrReportTitles = Nothing
        arrReportCategories = Nothing

    End Sub
    ''' <summary>
    ''' The Open button and the context-menu Open item rerun the selection logic for the current
    ''' node instead of duplicating it.
    ''' </summary>
    Private Sub OnActionNodeActivated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOpen.Click, cmnuActionOpen.Click
        If TvwActionStandard.SelectedNode IsNot Nothing Then
            OnActionNodeSelected(cmdOpen, New EventArgs)
        End If
    End Sub

    ''' <summary>
    ''' Not attached by Handles here. It forwards to the saved-searches handler and passes that menu
    ''' item as the sender.
    ''' </summary>
    Private Sub RunActionShortcut(ByVal sender As System.Object, ByVal e As System.EventArgs)
        OnSearchDialogClick(SavedSearchesToolStripMenuItem, New EventArgs)
    End Sub

    ''' <summary>
    ''' Not attached by Handles here. It forwards to the new-search handler and passes that menu
    ''' item as the sender.
    ''' </summary>
    Private Sub RunStandardAction(ByVal sender As System.Object, ByVal e As System.EventArgs)
        OnNewSearchClick(NewSearchToolStripMenuItem, New EventArgs)
    End Sub

    ''' <summary>
    ''' Each time the Action Pane menu opens, the Auto Hide check mark is made to match _isUpdating.
    ''' </summary>
    Private Sub SyncMenuChecked(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles CMenuForActionPane.Opening
        If _isUpdating Then
            cmnuActionAutoHide.Checked = True
        Else
            cmnuActionAutoHide.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' The sender's Tag picks the report category and the wizard type. Only "permission" uses the
    ''' permission wizard, and the other three categories share frmBRWizard.
    ''' </summary>
    Private Sub ShowBuiltinReportDialog(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tblBuiltinPermission.Click, tblBuiltinResource.Click

        Dim MObjReportInfo As BuiltinReportSelectionInfo
        Dim frmwizard As Object = Nothing
        Dim frmsearchmain As frmBuiltinReport = Nothing
        MObjReportInfo = Nothing
        MObjReportInfo = New BuiltinReportSelectionInfo

        Select Case sender.Tag
            Case "permission"
                MObjReportInfo.ReportCategory = "Permissions"
                MObjReportInfo.IspermissionReport = True


                frmwizard = New frmBRWizardForPermission


            Case "resource"
                MObjReportInfo.ReportCategory = "Shares and Resources"
                MObjReportInfo.IspermissionReport = False
                frmwizard = New frmBRWizard


            Case "user"
                MObjReportInfo.ReportCategory = "Users and Groups"
                MObjReportInfo.IspermissionReport = False
                frmwizard = New frmBRWizard

            Case "domain"
                MObjReportInfo.ReportCategory = "Domains"
                MObjReportInfo.IspermissionReport = False
                frmwizard = New frmBRWizard


            Case Else
                MObjReportInfo = Nothing
        End Select
        ' Preset to cancelled, as in the Action Pane path. IsInputFromActionPane is False here,
        ' which lets the wizard distinguish toolbar launches.
        MObjReportInfo.IsDialogCancelled = True
        frmwizard.BRSelectionInfoObject = MObjReportInfo
        frmwizard.IsInputFromActionPane = False

        frmwizard.ShowDialog()
        frmwizard.Dispose()
        frmwizard = Nothing

        ' Only a wizard that cleared IsDialogCancelled leads to a frmBuiltinReport child, filled
        ' from the same selection info.
        If Not MObjReportInfo.IsDialogCancelled Then
            frmsearchmain = New frmBuiltinReport
            frmsearchmain.BRSelectionInfoObject = MObjReportInfo
            frmsearchmain.MdiParent = Me
            frmsearchmain.Show()
            frmsearchmain.Refresh()
            frmsearchmain.BringToFront()
            frmsearchmain.Collect()
        End If


        MObjReportInfo = Nothing
        frmsearchmain = Nothing
        frmwizard = Nothing

    End Sub

    ''' <summary>
    ''' The menu items reuse the toolbar dialog, so their Tag values must match the strings checked
    ''' there.
    ''' </summary>
    Private Sub OnBuiltinReportMenuClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuBuiltinPermission.Click, mnuBuiltinResource.Click
        ShowBuiltinReportDialog(sender, e)
    End Sub

    ''' <summary>
    ''' Builds a new builtin ScheduledTask for the export dialog. Permission reports get their own
    ''' category. Resource, user and domain reports share one category and are narrowed by
    ''' SelectedBuiltinReportName.
    ''' </summary>
    Private Sub ShowPowerExportDialog(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BuiltinPermissionReports.Click, BuiltinResourceReports.Click, BuiltinUserReports.Click, BuiltinDomainReports.Click
        Refresh()
        Dim GobjTaskProfile As New ScheduledTask
        GobjTaskProfile.Mode = "Create"
        GobjTaskProfile.TaskType = NTFSAuditorCommon.mGlob.TaskTypeEnum.TaskTypeBuiltin

        If sender.Tag = "builtinpermissionreports" Then
            GobjTaskProfile.ScheduledReportCategory = PowerExportForm.ReportCategory.BuiltinReportCategory_PERMISSIONS_REPORTS

        Else
            GobjTaskProfile.ScheduledReportCategory = PowerExportForm.ReportCategory.BuiltinReportCategory_DOMAIN_USER_RESOURCE_REPORTS
            If sender.Tag = "builtinresourcereports" Then
                PowerExportForm.SelectedBuiltinReportName = "Shares and Resources"
            ElseIf sender.Tag = "builtinuserreports" Then
                PowerExportForm.SelectedBuiltinReportName = "Users and Groups"
            ElseIf sender.Tag = "builtindomainreports" Then
                PowerExportForm.SelectedBuiltinReportName = "Domains"
            End If
        End If
        ' The task is passed through MoveDataForTaskEx with "Temp" before the form receives it, so
        ' the dialog starts from that prepared task.
        MoveDataForTaskEx("Temp", GobjTaskProfile)
        PowerExportForm.gTaskSettings = GobjTaskProfile
        PowerExportForm.ShowDialog()
        GobjTaskProfile = Nothing

        ' Clearing the default form instance means the next click builds a new form, so
        ' SelectedBuiltinReportName from this run does not carry over.
        PowerExportForm = Nothing


    End Sub

    ''' <summary>
    ''' Opens the scan profile manager in ScanProfile style with "IsMissing" markers for the domain
    ''' controller and the toolbar signature. The returned flag is not used.
    ''' </summary>
    Private Sub ShowScanProfileManager(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ScanProfileManager111.Click


        Dim blnret As Boolean
        Dim scanProfileResult As NTFSAuditorCommon.mVariables.ScanProfileDialogResultEnum
        Dim strCDName As String = ""
        Dim strDomainName As String = ""
        Dim intNodeType As Int32 = DatabaseHelper.DialogStyle.ScanProfile
        Dim objDomainNode As ComboBox = Nothing
        Dim strIsDCMissing As String = "IsMissing"
        Dim strToolbarSignature As String = "IsMissing"
        blnret = InvokeScanProfileMgr(intNodeType, scanProfileResult, objDomainNode, strIsDCMissing, strToolbarSignature)

    End Sub
    ''' <summary>
    ''' Clears the current selection first, so a highlighted match is shown by colour alone and no
    ''' AfterSelect launch fires. Empty search text does nothing.
    ''' </summary>
    Private Sub FindNextInActionTree(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFind.Click


        TvwActionStandard.SelectedNode = Nothing
        If ISEmpty(txtFind.Text) Then Exit Sub
        If cmdFind.Tag = "Find" Then

            ' CollectMatchingNodes only appends, so the list and the index must be reset before a
            ' new pass.
            _searchMatches = Nothing
            _activeIndex = 0

            ApplyTreeAction(TvwActionStandard, "Find")
            ' With no matches the Tag stays "Find", so the next press searches again instead of
            ' stepping.
            If (_searchMatches Is Nothing) Then
                MessageBox.Show("The following specified text was not found" & vbCrLf & txtFind.Text, "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else

                If CInt(_searchMatches.Length) > 0 Then

                    ' Previous highlights are cleared before the first match is painted.
                    ApplyTreeAction(TvwActionStandard, "Color")

                    _searchMatches(_activeIndex).BackColor = Drawing.Color.DarkBlue
                    _searchMatches(_activeIndex).ForeColor = Drawing.Color.White


                    If Not _searchMatches(_activeIndex).Parent Is Nothing Then
                        _searchMatches(_activeIndex).Parent.Expand()
                        _searchMatches(_activeIndex).EnsureVisible()
                    End If


                    ' _activeIndex always points at the next match to show. After the Tag switch,
                    ' later presses step through the list without searching again.
                    _activeIndex = _activeIndex + 1

                    cmdFind.Tag = "Find Next"
                End If

            End If

        Else
            ' Wraps around after the last match. With 3 matches, presses show indexes 0, 1 and 2.
            ' The index then reaches 3, which equals Length, so the next press shows match 0 again
            ' and sets the index to 1.
            If _activeIndex = _searchMatches.Length Then


                _activeIndex = 0

                ApplyTreeAction(TvwActionStandard, "Color")

                _searchMatches(_activeIndex).BackColor = Drawing.Color.DarkBlue
                _searchMatches(_activeIndex).ForeColor = Drawing.Color.White

                If Not _searchMatches(_activeIndex).Parent Is Nothing Then
                    _searchMatches(_activeIndex).Parent.Expand()
                    _searchMatches(_activeIndex).EnsureVisible()
                End If


                _activeIndex = _activeIndex + 1


            Else


                ApplyTreeAction(TvwActionStandard, "Color")
                _searchMatches(_activeIndex).BackColor = Drawing.Color.DarkBlue
                _searchMatches(_activeIndex).ForeColor = Drawing.Color.White


                If Not _searchMatches(_activeIndex).Parent Is Nothing Then
                    _searchMatches(_activeIndex).Parent.Expand()
                    _searchMatches(_activeIndex).EnsureVisible()
                End If


                _activeIndex = _activeIndex + 1


            End If
        End If
    End Sub

    ''' <summary>
    ''' Resets colours only for the nodes passed in, not their descendants.
    ''' </summary>
    Private Sub ClearHighlights(ByVal data() As TreeNode)
        Dim nd As System.Windows.Forms.TreeNode
        For Each nd In data
            nd.BackColor = SystemColors.Window
            nd.ForeColor = SystemColors.WindowText
        Next
    End Sub
    ''' <summary>
    ''' Resets this node and, through recursion, every descendant to the system window colours.
    ''' </summary>
    Private Sub ResetNodeColorsRecursive(ByRef node As System.Windows.Forms.TreeNode)
        node.BackColor = SystemColors.Window
        node.ForeColor = SystemColors.WindowText
        Dim n As TreeNode
        For Each n In node.Nodes
            ResetNodeColorsRecursive(n)
        Next
    End Sub
    ''' <summary>
    ''' Matching is a case-insensitive substring test. The array grows by one per match, so matches
    ''' are in pre-order: a parent before its children, and siblings in tree order.
    ''' </summary>
    Private Sub CollectMatchingNodes(ByRef node As System.Windows.Forms.TreeNode)


        If node.Text.ToLower.Contains(txtFind.Text.ToLower) Then
            If _searchMatches Is Nothing Then
                ReDim _searchMatches(0)
            Else
                ReDim Preserve _searchMatches(UBound(_searchMatches) + 1)
            End If
            _searchMatches(_searchMatches.Length - 1) = node
        End If
        Dim n As TreeNode
        For Each n In node.Nodes
            CollectMatchingNodes(n)
        Next


    End Sub
    ''' <summary>
    ''' Applies the named action to every root node and its subtree. Any action other than "Find" or
    ''' "Color" does nothing.
    ''' </summary>
    Private Sub ApplyTreeAction(ByVal sender As TreeView, Optional ByVal MStrAction As String = "")
        Dim n As TreeNode
        For Each n In sender.Nodes
            If MStrAction = "Find" Then


                CollectMatchingNodes(n)

            ElseIf MStrAction = "Color" Then

                ResetNodeColorsRecursive(n)


            End If
        Next
    End Sub

    Private Sub OnFindKeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtFind.KeyPress
        ' Enter in the search box acts like pressing the Find button.
        If e.KeyChar = Chr(13) Then
            FindNextInActionTree(Me, New System.EventArgs)
        End If
    End Sub
    ''' <summary>
    ''' Any edit to the search text makes the next press start a new search and removes the current
    ''' highlights.
    ''' </summary>
    Private Sub ResetFindState(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFind.TextChanged
        cmdFind.Tag = "Find"
        ApplyTreeAction(TvwActionStandard, "Color")
    End Sub

    ''' <summary>
    ''' Mirrors ShowPowerExportDialog for the archive export form, using the "arkhive" tags. The
    ''' category values still come from PowerExportForm.ReportCategory.
    ''' </summary>
    Private Sub ShowArchiveExportDialog(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ArchivePermissionsMenuItem.Click, ArchiveResourcesMenuItem.Click, ArchiveUserGroupsMenuItem.Click, ArchiveDomainsMenuItem.Click
        Refresh()
        Dim GobjTaskProfile As New ScheduledTask
        GobjTaskProfile.Mode = "Create"
        GobjTaskProfile.TaskType = NTFSAuditorCommon.mGlob.TaskTypeEnum.TaskTypeBuiltin
        If sender.Tag = "arkhivebuiltinpermissionreports" Then
            GobjTaskProfile.ScheduledReportCategory = PowerExportForm.ReportCategory.BuiltinReportCategory_PERMISSIONS_REPORTS

        Else
            GobjTaskProfile.ScheduledReportCategory = PowerExportForm.ReportCategory.BuiltinReportCategory_DOMAIN_USER_RESOURCE_REPORTS

            If sender.Tag = "arkhivebuiltinresourcereports" Then
                ArchiveExportForm.SelectedBuiltinReportName = "Shares and Resources"
            ElseIf sender.Tag = "arkhivebuiltinusergroupreports" Then
                ArchiveExportForm.SelectedBuiltinReportName = "Users and Groups"
            ElseIf sender.Tag = "arkhivebuiltindomainreports" Then
                ArchiveExportForm.SelectedBuiltinReportName = "Domains"
            End If

        End If

        MoveDataForTaskEx("Temp", GobjTaskProfile)
        ArchiveExportForm.gTaskSettings = GobjTaskProfile
        ArchiveExportForm.ShowDialog()
        GobjTaskProfile = Nothing

        ArchiveExportForm = Nothing


    End Sub
    ''' <summary>
    ''' Opens the archive export form for a standard-report task with no report category set. Any
    ''' exception is written to the log instead of reaching the caller.
    ''' </summary>
    Private Sub ShowStandardArchiveReport(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ArchiveStandardReportsMenuItem.Click
        Try
            Dim GobjTaskProfile As New ScheduledTask

            GobjTaskProfile.Mode = "Create"
            GobjTaskProfile.TaskType = NTFSAuditorCommon.mGlob.TaskTypeEnum.TaskTypeStandard

            MoveDataForTaskEx("Temp", GobjTaskProfile)
            Dim frmwizard As New ArchiveExportForm

            ArchiveExportForm.gTaskSettings = GobjTaskProfile
            ArchiveExportForm.ShowDialog()
            GobjTaskProfile = Nothing

            ArchiveExportForm = Nothing
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "ARKHiveStandardReportsMenuItem1", "ARKHiveStandardReportsMenuItem1_Click")
        End Try
    End Sub
    ''' <summary>
    ''' The comparison wizard is modal and is disposed as soon as it closes.
    ''' </summary>
    Private Sub ShowArchiveComparisonWizard(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CompareToolStripMenuItem.Click
        Dim frmArkhiveComparisionwizard As frmArchiveComparisonwizard = Nothing
        frmArkhiveComparisionwizard = New frmArchiveComparisonwizard

        frmArkhiveComparisionwizard.ShowDialog()
        frmArkhiveComparisionwizard.Dispose()
        frmArkhiveComparisionwizard = Nothing
    End Sub
    Private Sub OnPanelPaint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Picture2.Paint

    End Sub

    ''' <summary>
    ''' Opens a new, non-modal history window inside the MDI frame on each click.
    ''' </summary>
    Private Sub ShowHistoryWindow(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HistoryToolStripMenuItem.Click

        Dim historyWindow As New frmHistoryWindow
        historyWindow.MdiParent = Me
        historyWindow.Show()
    End Sub

    Private Sub OnPlaceholderClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub OnPlaceholderMenuClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpMenuItem.Click

    End Sub

    Private Sub ShowConfigurationSettings(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConfigurationSettingsToolStripMenuItem.Click
        ' Uses the default form instance and clears it after closing, so each opening starts with
        ' a fresh form.
        NTFSAUDITOR.frmConfigurationSettings.ShowDialog()
        NTFSAUDITOR.frmConfigurationSettings = Nothing
    End Sub
    Private Sub OnEmptyMenuClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub
    ''' <summary>
    ''' The search dialog fills the shared selection info. Only an OK result opens the power-search
    ''' results window, marked as a permission and search report both in the info and in the
    ''' form-level IsSearchReport.
    ''' </summary>
    Private Sub ShowPowerSearch(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim BFlag As DialogResult
        Dim MObjReportInfo As BuiltinReportSelectionInfo
        Dim searchForm As frmSearchMain = Nothing
        BFlag = Nothing
        MObjReportInfo = New BuiltinReportSelectionInfo
        Try

            searchForm = New frmSearchMain
            searchForm.MObjReportInfo = MObjReportInfo


            BFlag = searchForm.ShowDialog()
            searchForm.Dispose()
            searchForm = Nothing


            If BFlag = DialogResult.OK Then
                Dim powerSearchForm As frmPowerSearchReports = Nothing
                MObjReportInfo.ReportCategory = "Power Search"
                MObjReportInfo.IspermissionReport = True
                MObjReportInfo.IsSearchReport = True
                IsSearchReport = True
                powerSearchForm = New frmPowerSearchReports
                powerSearchForm.BRSelectionInfoObject = MObjReportInfo
                powerSearchForm.MdiParent = Me
                powerSearchForm.Show()
                powerSearchForm.Refresh()
                powerSearchForm.BringToFront()
                powerSearchForm.Collect()


                MObjReportInfo = Nothing
                powerSearchForm = Nothing
            End If


        Catch ex As Exception
            ' Errors are logged under MODULE_NAME, and no result window is shown.
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "UserProfilemMangerClick")
        End Try

    End Sub
    Private Sub OnBlankMenuClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Menu entry with the same behaviour as ShowScanProfileManager.
    ''' </summary>
    Private Sub ShowScanProfileManagerFromMenu(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem1.Click

        Dim blnret As Boolean

        Dim scanProfileResult As NTFSAuditorCommon.mVariables.ScanProfileDialogResultEnum
        Dim strCDName As String = ""
        Dim strDomainName As String = ""
        Dim intNodeType As Int32 = DatabaseHelper.DialogStyle.ScanProfile
        Dim objDomainNode As ComboBox = Nothing
        Dim strIsDCMissing As String = "IsMissing"
        Dim strToolbarSignature As String = "IsMissing"
        blnret = InvokeScanProfileMgr(intNodeType, scanProfileResult, objDomainNode, strIsDCMissing, strToolbarSignature)


    End Sub

#End Region


End Class
End Namespace
