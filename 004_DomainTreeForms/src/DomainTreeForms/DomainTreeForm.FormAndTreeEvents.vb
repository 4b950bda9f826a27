' Handles the form and tree events of a picker where the user chooses domains, servers or a scan
' profile for a report. The Load handler reads the shared gobjReportInfo to set the description
' text and the Apply To button, and works out the host input option. The first Activated event
' then fills tvwEnterprise and restores earlier selections or a saved scan profile. Mouse clicks,
' key presses and expansions all lead into ToggleNodeCheck, which flips the checked1/unchecked1
' image keys, enumerates shares and users under server nodes, enables cmdOK and keeps
' _checkedNodeCount. The expand, collapse and mouse-down handlers set flags that ToggleNodeCheck
' reads to skip some clicks.
Imports NTFSAuditorCommon
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace DomainTreeForms
Partial Public Class DomainTreeForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every activation, but the tree is filled and selections are restored only on the
    ''' first one after Load resets _activated. _hostInputOption and _scanProfileName, set during
    ''' Load, decide which restore path runs.
    ''' </summary>
    Private Sub OnFormActivated(ByVal sender As Object, _
                                ByVal e As System.EventArgs) Handles Me.Activated
        ' Any runtime error is logged under ErrHandler1 and then resumed at ErrHandler. That
        ' shared cleanup also runs on success, so LockWindowUpdate(0) and the default cursor are
        ' reset on both paths.
        On Error GoTo ErrHandler1
        If _activated = False Then
            _activated = True
            Me.Refresh()
            ' A MaximumServerSelection of -1 marks a changed profile. OnTreeNodeAfterExpand later
            ' reads this flag to choose between the "unchecked" and "greencomputer" fill for
            ' computers.
            _allowDomainSelection = gobjReportInfo.AllowDomainSelection
            _isProfileChanged = (gobjReportInfo.MaximumServerSelection = -1)
            Dim strSelectedReportName As String
            ' When domain selection is allowed, both fills use the "unchecked" image scheme and OK
            ' becomes the default button. Otherwise the fills use the "computers" scheme and OK is
            ' not the default.
            If gobjReportInfo.AllowDomainSelection Then
                FillTreeWithScanProfileComputersWithDomains(tvwEnterprise, _
                                                                    gobjReportInfo.LoadOnlyDomain, _
                                                                    False, _
                                                                    "unchecked", False, True)
                FillTreeWithDomainsEXWithSeperator(tvwEnterprise, _
                                                   gobjReportInfo.LoadOnlyDomain, False, _
                                                    "unchecked", False)
                VB6.SetDefault(cmdOK, True)
            Else
                FillTreeWithScanProfileComputersWithDomains(tvwEnterprise, _
                                                                    gobjReportInfo.LoadOnlyDomain, _
                                                                    True, _
                                                                    "computers", False, True)
                FillTreeWithDomainsEXWithSeperator(tvwEnterprise, _
                                                   gobjReportInfo.LoadOnlyDomain, _
                                                   False, "computers", False)
                VB6.SetDefault(cmdOK, False)
            End If
            If _isProfileChanged Then
                tvwEnterprise.HideSelection = False
            Else
                tvwEnterprise.HideSelection = False
            End If
            ' Takes the text after the first "|". For "Group|Report A", InStr returns 6 and Mid
            ' starts at 7, giving "Report A". With no "|", InStr returns 0 and Mid starts at 1, so
            ' the whole name is kept.
            If gobjReportInfo.IsSearchReport = False Then
                strSelectedReportName = Mid(gobjReportInfo.ReportName, InStr(gobjReportInfo.ReportName, "|") + 1)
            Else
                strSelectedReportName = gobjReportInfo.TempReportName
            End If
            Call DomainScanFunctions.LoadSavedProfiles(cboScanProfiles, mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), mGlob.CurrentPathNew("", True))
            ' For network input, report kinds are tested in order: domain reports repopulate
            ' schedule nodes, search reports restore check states saved under TempReportName, and
            ' the other kinds toggle schedule source nodes. Permission reports fall through every
            ' branch and restore nothing.
            If _hostInputOption = mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then
                If gobjReportInfo.IsDomainReport Then
                    Call PopulateScheduleNodes(tvwEnterprise, strSelectedReportName, gobjReportInfo.IsStandardReport)

                ElseIf gobjReportInfo.IsSearchReport Then
                    Call RestoreHostCheckStates(tvwEnterprise, gobjReportInfo.TempReportName)

                ElseIf gobjReportInfo.IsPermissionsReport = False Then
                    Call ToggleScheduleSourceNodes(tvwEnterprise, strSelectedReportName, gobjReportInfo.IsStandardReport)
                End If
            ElseIf _hostInputOption = mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then
                LoadSelectedScanProfile(_scanProfileName, cboScanProfiles)

            End If

            ' With more than one root node, this scrolls the tree so the first node is visible.
            If tvwEnterprise.Nodes.Count > 1 Then
                tvwEnterprise.Nodes.Item(0).EnsureVisible()
            End If
        End If
ErrHandler:
        DomainScanFunctions.LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Exit Sub
ErrHandler1:
        Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmEnterpriseWithShare", "Form_Activate")
        Resume ErrHandler
    End Sub
    ''' <summary>
    ''' Handles Load, which fires before the first Activated event. It resets the activation and
    ''' check flags, so the next activation fills the tree again.
    ''' </summary>
    Private Sub InitializeScanOptions(ByVal sender As Object, _
                                      ByVal e As System.EventArgs) Handles MyBase.Load
        _activated = False
        _domainChecked = False
        _hostChecked = False
        optScanOption0.Checked = True
        Dim strSelectedReportName As String
        ' Each of the three description types sets its own label text and image list. Only the
        ' user-and-group type turns tree checkboxes off. Any other type leaves the label and tree
        ' as they were designed.
        If gobjReportInfo.HostSelectionDescriptionType = SearchInfo.PowerExportActionEnum.PowerExportActionDefaultHostSelection Then
            lblDescription.Text = "Select one or more domains. Click on the Apply To button in order to apply the same list of domains for all the selected Reports."
            tvwEnterprise.ImageList = Nothing
        ElseIf gobjReportInfo.HostSelectionDescriptionType = SearchInfo.PowerExportActionEnum.PowerExportActionUserAndGroupSelection Then
            lblDescription.Text = "Select a server to view available users and groups."
            tvwEnterprise.CheckBoxes = False
            tvwEnterprise.ImageList = img16by16
        ElseIf gobjReportInfo.HostSelectionDescriptionType = SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection Then
            lblDescription.Text = ShareSelectionDescription
            tvwEnterprise.ImageList = Nothing
        End If
        ' This text is appended to whatever the description branch above set. It is appended only
        ' for reports that are both domain and standard reports.
        If gobjReportInfo.IsDomainReport And gobjReportInfo.IsStandardReport Then
            lblDescription.Text = lblDescription.Text & "To generate the report for all servers in a domain, select the domain, or select a set of servers to restrict the domain scan. Or you may select a Scan Profile."
        End If
        ' Apply To can only be useful with more than one node in the reports tree. So it stays
        ' disabled when that tree has just one node or none.
        If gobjReportInfo.EnableApplyToOption Then
            cmdApplyTo.Enabled = (gobjReportInfo.ReportsTreeview.Nodes.Count > 1)
        Else
            cmdApplyTo.Enabled = False
        End If
        Call ApplyReportLayout(gobjReportInfo.IsDomainReport, gobjReportInfo.IsStandardReport, gobjReportInfo.IsPermissionsReport)
        If gobjReportInfo.IsSearchReport = False Then
            strSelectedReportName = Mid(gobjReportInfo.ReportName, InStr(gobjReportInfo.ReportName, "|") + 1)
        Else
            strSelectedReportName = gobjReportInfo.TempReportName
        End If
        ' OperationMode picks which lookup gives the host input option. Either way,
        ' _scanProfileName is passed in, and the activation handler later hands that same field to
        ' LoadSelectedScanProfile.
        If gobjReportInfo.OperationMode = False Then
            _hostInputOption = GetReportHostInputOption(strSelectedReportName, String.Empty, True, _scanProfileName, _scanProfileType)
        Else
            _hostInputOption = GetPermissionReportHostInputOption(strSelectedReportName, _scanProfileName, _scanProfileType)
        End If

        ' Only network input selects the tree option, and every other value selects the
        ' scan-profile option. Setting Checked raises OnScanOptionChanged, which reassigns
        ' _hostInputOption from that button's TabIndex and refreshes the buttons. Because
        ' _activated is still False here, focus is not moved.
        If _hostInputOption = mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then
            optScanOption0.Checked = True
        Else
            optScanOption1.Checked = True
        End If
        ' The add strip is shown only when EnumerationMode is ActiveDirectory and the tree
        ' option is selected.
        If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory And optScanOption0.Checked = True Then
            addstrip.Visible = True
        Else
            addstrip.Visible = False
        End If
    End Sub
    Private Sub OnFormClosed(ByVal sender As Object, _
                             ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Clears the reports tree reference held by the shared report info object when the form
        ' closes.
        gobjReportInfo.ReportsTreeview = Nothing
    End Sub
    ''' <summary>
    ''' Both radio buttons share this handler, and it fires for the button being unchecked as well
    ''' as for the one being checked. Only the checked sender goes on. The sender's TabIndex serves
    ''' as the option index, and index 2 maps to the scan-profile input option.
    ''' </summary>
    Private Sub OnScanOptionChanged(ByVal sender As Object, _
                                     ByVal e As System.EventArgs) Handles optScanOption1.CheckedChanged, optScanOption0.CheckedChanged
        Dim Index As Short
        If sender.Checked Then
            Index = sender.TabIndex
            tvwEnterprise.Enabled = (Index = 0)
            tvwEnterprise.Enabled = True
            cboScanProfiles.Enabled = (Index = 2)
            cmdNewProfile.Enabled = (Index = 2)
            cmdEditProfile.Enabled = (Index = 2)
            If Index = 2 Then
                _hostInputOption = mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile
            Else
                _hostInputOption = Index
            End If
            ' Focus moves only after the first activation. This keeps the Checked changes made
            ' during Load from pulling focus.
            If _activated Then
                If Index = 0 Then
                    If tvwEnterprise.Enabled Then tvwEnterprise.Focus()
                ElseIf Index = 2 Then
                    If cboScanProfiles.Enabled Then cboScanProfiles.Focus()
                End If
            End If
            Call UpdateButtonStates()
        End If
        ' The add strip visibility is recomputed on every change, for the unchecked sender too. It
        ' ends up matching the final state of optScanOption0.
        If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory And optScanOption0.Checked Then
            addstrip.Visible = True
        Else
            addstrip.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Records the collapse so that ToggleNodeCheck can ignore the NodeMouseClick that follows it
    ''' on a checked1/unchecked1 node.
    ''' </summary>
    Private Sub OnTreeNodeAfterCollapse(ByVal sender As Object, _
                                    ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwEnterprise.AfterCollapse
        _nodeCollapsed = True
        _nodeExpanded = False
    End Sub
    Private Sub OnTreeNodeAfterExpand(ByVal sender As Object, _
                                       ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwEnterprise.AfterExpand


        Dim objnode As System.Windows.Forms.TreeNode = e.Node
        ' Only nodes that use the checked1/unchecked1 scheme set the expand flag. ToggleNodeCheck
        ' clears this flag while skipping the click that came with the expand.
        If objnode.ImageKey = "unchecked1" Or objnode.ImageKey = "checked1" Then
            _nodeExpanded = True
            _nodeCollapsed = False
        End If
        If objnode.ImageKey = "net" Then

        Else
            ' When the first child carries the "torch" image key, the node's computers are filled
            ' in on expand. _isProfileChanged chooses between the "unchecked" and "greencomputer"
            ' image schemes for them.
            If objnode.FirstNode.ImageKey = "torch" Then
                If _isProfileChanged Then
                    FillTreeWithComputersEXForShares(tvwEnterprise, objnode, False, "unchecked", "", True)

                Else
                    Call FillTreeWithComputersEXForShares(tvwEnterprise, objnode, True, "greencomputer", "", True)
                End If

                Application.DoEvents()
                ' For a node that is already checked, Checked is inverted, ToggleNodeCheck runs,
                ' and then Checked is inverted back. ToggleNodeCheck therefore sees the opposite
                ' state, while the node keeps its real state.
                If objnode.Checked Then
                    If objnode.Checked Or Not objnode.Checked Then
                        _ignoreNodeClick = False
                        objnode.Checked = IIf(objnode.Checked, False, True)
                        Call ToggleNodeCheck(tvwEnterprise, New TreeNodeMouseClickEventArgs(objnode, MouseButtons.None, 0, 0, 0))
                        objnode.Checked = IIf(objnode.Checked, False, True)
                    End If
                End If
            End If

            ' The "#SHARE#" and "#USER_NAME#" children are removed before real entries are loaded.
            ' The lookup key is "text two levels up\server". For "CORP" two levels above "FS01",
            ' that gives "CORP\FS01".
            If objnode.Tag = "server" And objnode.FirstNode.Tag = "#SHARE#" Then
                If objnode.Nodes.ContainsKey("#SHARE#") Then
                    objnode.Nodes.Item("#SHARE#").Remove()
                End If

                If objnode.Nodes.ContainsKey("#USER_NAME#") Then
                    objnode.Nodes.Item("#USER_NAME#").Remove()
                End If
                Call ProcessManualUserServerInput(objnode.Parent.Parent.Text & "\" & _
                                                  objnode.Text, False, objnode, False)
                Application.DoEvents()
            End If
            ' Scan-profile servers sit one level below their parent, so the key uses the parent's
            ' text. The last argument passes True instead of False.
            If objnode.Tag = "scanserver" Then
                If objnode.Nodes.ContainsKey("#SHARE#") Then
                    objnode.Nodes.Item("#SHARE#").Remove()
                End If

                If objnode.Nodes.ContainsKey("#USER_NAME#") Then
                    objnode.Nodes.Item("#USER_NAME#").Remove()
                End If
                Call ProcessManualUserServerInput(objnode.Parent.Text & "\" & _
                                               objnode.Text, False, objnode, True)
                Application.DoEvents()
            End If
            ' Expanding a checked scan root enumerates shares for each server node beneath it.
            If objnode.Tag = "rootscan" And objnode.ImageKey = "checked1" Then

                Call TraverseEachServerNodeAndEnumerateShares(objnode)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Keys that IgnoreKeyboardInputForNodeSelection rejects leave _ignoreNodeClick True, which
    ''' also makes the next NodeMouseClick exit early. Other keys toggle the selected node through
    ''' ToggleNodeCheck, using the same inversion of Checked as the expand handler.
    ''' </summary>
    Private Sub OnTreeViewKeyDown(ByVal sender As Object, _
                                  ByVal e As System.Windows.Forms.KeyEventArgs) Handles tvwEnterprise.KeyDown

        Dim KeyCode As Short = CShort(e.KeyCode)
        Dim Shift As Short = CShort(e.KeyData \ &H10000)

        _ignoreNodeClick = DomainScanFunctions.IgnoreKeyboardInputForNodeSelection(KeyCode)
        If _ignoreNodeClick = True Then
            Exit Sub
        End If
        KeyCode = 0
        tvwEnterprise.SelectedNode.Checked = IIf(tvwEnterprise.SelectedNode.Checked, False, True)
        Call ToggleNodeCheck(tvwEnterprise, New TreeNodeMouseClickEventArgs(tvwEnterprise.SelectedNode, MouseButtons.None, 0, 0, 0))
        tvwEnterprise.SelectedNode.Checked = IIf(tvwEnterprise.SelectedNode.Checked, False, True)
    End Sub
    Private Sub OnTreeViewMouseDown(ByVal sender As Object, _
                                    ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvwEnterprise.MouseDown

        ' MouseButtons.Right is &H200000, so dividing by &H100000 gives 2, and Left gives 1. A
        ' right-button press therefore sets _ignoreNodeClick, and the NodeMouseClick that follows
        ' exits without toggling anything.
        Dim Button As Short = CShort(e.Button \ &H100000)
        Dim Shift As Short = CShort(Control.ModifierKeys \ &H10000)
        Dim X As Single = VB6.PixelsToTwipsX(e.X)
        Dim Y As Single = VB6.PixelsToTwipsY(e.Y)
        _ignoreNodeClick = (Button = 2)
    End Sub
    ''' <summary>
    ''' Handles NodeMouseClick and is also called directly by the expand, key and select handlers.
    ''' The node's Checked value at entry decides whether _checkedNodeCount goes up or down.
    ''' </summary>
    Private Sub ToggleNodeCheck(ByVal sender As Object, _
                                ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwEnterprise.NodeMouseClick
        Dim Button As Short
        Dim objNode As System.Windows.Forms.TreeNode = e.Node
        ' A runtime error in any statement below, such as reading Parent.Parent on a node that
        ' lacks it, skips only that statement and carries on.
        On Error Resume Next

        If _ignoreNodeClick Then Exit Sub
        ' If a click arrives right after an expand or collapse of a checked1/unchecked1 node, both
        ' flags are cleared and nothing is toggled.
        If objNode.ImageKey = "unchecked1" Or objNode.ImageKey = "checked1" Then
            If _nodeExpanded Then
                _nodeExpanded = False
                _nodeCollapsed = False
                Exit Sub
            End If

            If _nodeCollapsed Then
                _nodeCollapsed = False
                _nodeExpanded = False
                Exit Sub
            End If
        End If
        tvwEnterprise.SelectedNode = objNode
        ' This flips between the two image keys. Both ImageKey and SelectedImageKey are set, so
        ' the node looks the same whether or not it is selected.
        If objNode.ImageKey = "unchecked1" Then
            tvwEnterprise.SelectedNode.ImageKey = "checked1"
            tvwEnterprise.SelectedNode.SelectedImageKey = "checked1"
        ElseIf objNode.ImageKey = "checked1" Then
            tvwEnterprise.SelectedNode.ImageKey = "unchecked1"
            tvwEnterprise.SelectedNode.SelectedImageKey = "unchecked1"
        End If
        ' Server nodes are always re-enumerated, but scan-profile server nodes only once they show
        ' checked1. In each case the entries are rebuilt only while the placeholder child is still
        ' first.
        If objNode.Tag = "server" Or _
            (objNode.Tag = "scanserver" And _
            objNode.ImageKey = "checked1") Then
            If objNode.Tag = "server" And (objNode.FirstNode IsNot Nothing AndAlso objNode.FirstNode.Tag = "#SHARE#") Then

                If objNode.Nodes.ContainsKey("#SHARE#") Then
                    objNode.Nodes.Item("#SHARE#").Remove()
                End If

                If objNode.Nodes.ContainsKey("#USER_NAME#") Then
                    objNode.Nodes.Item("#USER_NAME#").Remove()
                End If
                Call ProcessManualUserServerInput(objNode.Parent.Parent.Text & "\" & _
                                                  objNode.Text, False, objNode, False)
                Application.DoEvents()

            End If

            If objNode.Tag = "scanserver" And (objNode.FirstNode IsNot Nothing AndAlso objNode.FirstNode.Tag = "#USER_NAME#") Then
                If objNode.Nodes.ContainsKey("#SHARE#") Then
                    objNode.Nodes.Item("#SHARE#").Remove()
                End If

                If objNode.Nodes.ContainsKey("#USER_NAME#") Then
                    objNode.Nodes.Item("#USER_NAME#").Remove()
                End If
                Call ProcessManualUserServerInput(objNode.Parent.Text & "\" & _
                                                  objNode.Text, False, objNode, True)
                Application.DoEvents()
            End If
        End If
        If objNode.Tag = "rootscan" And objNode.ImageKey = "checked1" Then
            TraverseEachServerNodeAndEnumerateShares(objNode)

        End If
        ' After every accepted click, OK is enabled only if HasCheckedServers finds a checked
        ' server.
        cmdOK.Enabled = HasCheckedServers()

        ' Nodes outside both image schemes and not DC, WKC or scanserver only adjust the count:
        ' "greencomputer" resets it to 1, any other decrements it down to 0.
        If objNode.ImageKey <> "unchecked" And objNode.ImageKey <> "checked" _
            And objNode.Tag <> "DC" And objNode.Tag <> "WKC" And objNode.Tag <> "scanserver" _
                And objNode.ImageKey <> "unchecked1" And objNode.ImageKey <> "checked1" Then

            If objNode.ImageKey = "greencomputer" Then
                _checkedNodeCount = 1
            ElseIf _checkedNodeCount > 0 Then
                _checkedNodeCount = _checkedNodeCount - 1
            End If
            Exit Sub
        End If
        ' For a leaf node, the parent's check image is updated when domain selection is allowed,
        ' and then the count moves one up or down according to Checked.
        If objNode.GetNodeCount(False) = 0 Then
            If gobjReportInfo.AllowDomainSelection Then SetParentNodeChkImage(objNode)
            If objNode.Checked Then
                _checkedNodeCount = _checkedNodeCount + 1
            Else
                _checkedNodeCount = _checkedNodeCount - 1
            End If
        Else
            ' Checking or unchecking a server or scan server with children copies its new image
            ' state to the direct children only. Grandchildren are left as they are.
            If gobjReportInfo.AllowDomainSelection Then
                If objNode.Tag = "server" Or _
                  objNode.Tag = "scanserver" Then
                    Dim subnode As TreeNode
                    If objNode.ImageKey = "checked1" Then
                        If objNode.Nodes.Count > 0 Then
                            For Each subnode In objNode.Nodes
                                If subnode.ImageKey = "unchecked1" Then
                                    subnode.ImageKey = "checked1"
                                End If
                            Next
                        End If
                    ElseIf objNode.ImageKey = "unchecked1" Then
                        If objNode.Nodes.Count > 0 Then
                            For Each subnode In objNode.Nodes
                                If subnode.ImageKey = "checked1" Then
                                    subnode.ImageKey = "unchecked1"
                                End If
                            Next
                        End If
                    End If
                End If
            End If
            If objNode.Checked Then
                _checkedNodeCount = _checkedNodeCount + Button
            Else
                _checkedNodeCount = _checkedNodeCount - Button
            End If

        End If
    End Sub
    ''' <summary>
    ''' Walks the root nodes from the first through NextNode and acts on the first node whose text
    ''' equals Server. If no node matches, nothing changes. CheckOnly only checks the matching node
    ''' and does not expand it.
    ''' </summary>
    Private Sub SelectDomainNode(ByRef Server As String, _
                                 Optional ByRef CheckOnly As Boolean = False)
        Dim nC As TreeNode
        Dim bolContinue As Boolean
        nC = tvwEnterprise.Nodes.Item(0)
        bolContinue = True
        While bolContinue = True And Not nC Is Nothing
            If nC.Text = Server Then
                If CheckOnly = False Then
                    nC.Expand()
                Else
                    ' Setting Checked to False and then True leaves the node checked whatever its
                    ' earlier state was. ToggleNodeCheck then runs its click handling for it.
                    nC.Checked = False
                    nC.Checked = True
                    Call ToggleNodeCheck(tvwEnterprise, New TreeNodeMouseClickEventArgs(nC, MouseButtons.None, 0, 0, 0))

                End If
                bolContinue = False
            End If
            nC = nC.NextNode
        End While
    End Sub
    ''' <summary>
    ''' Same walk over the root nodes as SelectDomainNode. Without CheckOnly, though, the matching
    ''' node is expanded and also checked, and ToggleNodeCheck is not called.
    ''' </summary>
    Private Sub SelectAndExpandDomainNode(ByRef Server As String, _
                                          Optional ByRef CheckOnly As Boolean = False)
        Dim nC As TreeNode
        Dim bolContinue As Boolean
        nC = tvwEnterprise.Nodes.Item(0)
        bolContinue = True
        While bolContinue = True And Not nC Is Nothing
            If nC.Text = Server Then
                If CheckOnly = False Then
                    nC.Expand()
                    nC.Checked = True
                Else
                    nC.Checked = False
                    nC.Checked = True
                    Call ToggleNodeCheck(tvwEnterprise, New TreeNodeMouseClickEventArgs(nC, MouseButtons.None, 0, 0, 0))
                End If
                bolContinue = False
            End If
            nC = nC.NextNode
        End While
    End Sub
End Class
End Namespace
