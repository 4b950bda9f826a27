' Drives the enterprise tree on the domain selection form. On load it reads the shared
' gobjReportInfo settings to choose the prompt, the Apply To state and the stored scan option, and
' on close it drops the shared reports tree reference. Expanding a node fills in placeholder
' children: computers for a domain and shares for a server. Clicks, keys and programmatic
' selections all go through HandleNodeMouseClick, which toggles the image-drawn check marks and
' keeps _checkedNodeCount and the OK button current. The mouse, key, expand and collapse handlers
' set _isRecordLoading, _checkImageClicked and _isProfileEdited, and HandleNodeMouseClick reads
' them to decide whether to ignore a click.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility.VB6
Namespace ReportScheduling
Partial Friend Class DomainTreeForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on form load. Setting optScanOption0 here raises OnScanOptionChanged while _isLoaded is
    ''' False, so no control takes focus yet; the stored host input option chosen below overrides
    ''' this default.
    ''' </summary>
    Private Sub ApplyReportSettings(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        _isLoaded = False
        _domainSelectionMade = False
        _hasPendingServerChange = False
        optScanOption0.Checked = True
        ' The selection type sets the prompt and image list. Custom action keeps check boxes
        ' without images, user-or-group turns check boxes off and uses the main form's 16x16
        ' images, and share resource uses the share prompt.
        If gobjReportInfo.HostSelectionDescriptionType = NTFSAuditorCommon.SearchInfo.PowerExportActionEnum.CustomAction Then
            lblDescription.Text = "Select one or more domains. Click on the Apply To button in order to apply the same list of domains for all the selected Reports."
            tvwEnterprise.ImageList = Nothing
        ElseIf gobjReportInfo.HostSelectionDescriptionType = NTFSAuditorCommon.SearchInfo.PowerExportActionEnum.UserOrGroup Then
            lblDescription.Text = "Select a server to view available users and groups."
            tvwEnterprise.CheckBoxes = False
            tvwEnterprise.ImageList = MainForm.img16by16


        ElseIf gobjReportInfo.HostSelectionDescriptionType = NTFSAuditorCommon.SearchInfo.PowerExportActionEnum.ShareResource Then
            lblDescription.Text = ShareSelectionPrompt
            tvwEnterprise.ImageList = Nothing
        End If
        ' Domain standard reports append extra guidance to whichever prompt was chosen above.
        If gobjReportInfo.IsDomainReport And gobjReportInfo.IsStandardReport Then
            lblDescription.Text = lblDescription.Text & "To generate the report for all servers in a domain, select the domain, or select a set of servers to restrict the domain scan. Or you may select a Scan Profile."
        End If
        If gobjReportInfo.EnableApplyToOption Then
            ' Apply To is enabled only when the reports tree holds more than one top-level node;
            ' for example, two selected reports give Count 2 and enable it.
            cmdApplyTo.Enabled = (gobjReportInfo.ReportsTreeview.Nodes.Count > 1)
        Else
            cmdApplyTo.Enabled = False
        End If
        ApplyReportLayout(gobjReportInfo.IsDomainReport, gobjReportInfo.IsStandardReport, gobjReportInfo.IsPermissionsReport)
        Dim strReportName As String
        If gobjReportInfo.IsSearchReport = False Then
            ' Takes the text after the first '|', so 'Group|Sales' gives 'Sales'. With no '|',
            ' InStr returns 0 and Mid starts at 1, so the whole name is used.
            strReportName = Mid(gobjReportInfo.ReportName, InStr(gobjReportInfo.ReportName, "|") + 1)
        Else
            strReportName = gobjReportInfo.TempReportName
        End If
        ' Operation mode picks which database lookup supplies the host input option, source and
        ' detail for the report name.
        If gobjReportInfo.OperationMode = False Then
            _hostInputOption = DatabaseHelper.GetReportHostInputOption(strReportName, String.Empty, True, _hostInputSource, _hostInputDetail)
        Else
            _hostInputOption = DatabaseHelper.GetPermissionReportHostInputOption(strReportName, _hostInputSource, _hostInputDetail)
        End If

        ' Only the network option selects the first radio button; every other stored option
        ' selects the second.
        If _hostInputOption = ReportConstants.HostInputOption2.HostInputOptionFromNetwork Then
            optScanOption0.Checked = True
        Else
            optScanOption1.Checked = True
        End If

        ' The add strip shows only for ActiveDirectory enumeration mode with the network option.
        ' The same rule is repeated in OnScanOptionChanged and both must stay in step.
        If NTFSAuditorCommon.ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory And optScanOption0.Checked = True Then
            addstrip.Visible = True
        Else
            addstrip.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' When the form closes, this clears the shared report info's reference to the reports tree, so
    ''' later readers of gobjReportInfo see Nothing instead of this form's tree.
    ''' </summary>
    Private Sub ClearReportTreeview(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        gobjReportInfo.ReportsTreeview = Nothing
    End Sub

    ''' <summary>
    ''' Handles AfterExpand and loads children behind placeholder nodes. It fills computers for a
    ''' domain whose first child has the 'torch' image, shares for server and scan server nodes, and
    ''' shares for every server under a checked root scan node.
    ''' </summary>
    Private Sub OnTreeNodeCheckChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles tvwEnterprise.AfterExpand
        Dim objSelectedNode As System.Windows.Forms.TreeNode
        objSelectedNode = eventArgs.Node
        ' An expand on an image-checkbox node sets _checkImageClicked, so HandleNodeMouseClick
        ' ignores the click that caused the expansion and does not flip the check image.
        If objSelectedNode.ImageKey = "unchecked1" Or objSelectedNode.ImageKey = "checked1" Then
            _checkImageClicked = True
            _isProfileEdited = False
        End If
        If objSelectedNode.ImageKey = "net" Then
            Exit Sub
        End If
        ' A 'torch' first child marks a domain whose computers are not loaded yet. Share mode
        ' loads computers with the plain 'unchecked' image; otherwise they get 'greencomputer'.
        If objSelectedNode.FirstNode.ImageKey = "torch" Then
            MainForm.msg.Text = "Searching servers in '" & objSelectedNode.Text & "' domain..."
            If (_isShareMode) Then
                DatabaseHelper.FillTreeWithComputersEXForShares(tvwEnterprise, objSelectedNode, False, "unchecked", "", True)
            Else
                DatabaseHelper.FillTreeWithComputersEXForShares(tvwEnterprise, objSelectedNode, True, "greencomputer", "", True)
            End If

            ' Pumps pending window messages so the form can repaint and respond before the status
            ' text is cleared.
            Application.DoEvents()
            MainForm.msg.Text = ""

            ' Only a checked domain node replays the click logic after its children are loaded.
            If objSelectedNode.Checked = True AndAlso (objSelectedNode.Checked = True Or objSelectedNode.Checked = False) Then
                ' Cleared first, otherwise HandleNodeMouseClick returns at once. Checked is
                ' inverted before the call and put back after it.
                _isRecordLoading = False
                objSelectedNode.Checked = Not objSelectedNode.Checked
                HandleNodeMouseClick(tvwEnterprise, New System.Windows.Forms.TreeNodeMouseClickEventArgs(objSelectedNode, Nothing, 0, 0, 0))
                objSelectedNode.Checked = Not objSelectedNode.Checked
            End If
        End If

        'To display Scan servers in Enterprise view.

        If objSelectedNode.Tag = "server" And objSelectedNode.FirstNode.Tag = "#SHARE#" Then
            ' Server nodes carry placeholder children keyed '#SHARE#' and '#USER_NAME#'. Both are
            ' removed before the real shares are added.
            If objSelectedNode.Nodes.ContainsKey("#SHARE#") Then
                objSelectedNode.Nodes("#SHARE#").Remove()
            End If
            If objSelectedNode.Nodes.ContainsKey("#USER_NAME#") Then
                objSelectedNode.Nodes("#USER_NAME#").Remove()
            End If
            MainForm.msg.Text = "Searching shares inServers/Workstations '" & objSelectedNode.Text & "' ..."

            ' The path is the grandparent's text, a backslash and the server name; for example,
            ' 'CORP\FS01' when the grandparent reads CORP.
            ProcessManualUserServerInput(objSelectedNode.Parent.Parent.Text & "\" & objSelectedNode.Text, False, objSelectedNode, False)

            Application.DoEvents()
            MainForm.msg.Text = ""
        End If

        If objSelectedNode.Tag = "scanserver" Then
            If objSelectedNode.Nodes.ContainsKey("#SHARE#") Then
                objSelectedNode.Nodes("#SHARE#").Remove()
            End If
            If objSelectedNode.Nodes.ContainsKey("#USER_NAME#") Then
                objSelectedNode.Nodes("#USER_NAME#").Remove()
            End If
            MainForm.msg.Text = "Searching shares inServers/Workstations '" & objSelectedNode.Text & "' ..."
            ' A scan server sits directly under its parent, so the path prefix climbs only one
            ' level, and True is passed where the plain server branch passes False.
            ProcessManualUserServerInput(objSelectedNode.Parent.Text & "\" & objSelectedNode.Text, False, objSelectedNode, True)
            Application.DoEvents()
            MainForm.msg.Text = ""
        End If

        ' A root scan node showing the checked image enumerates shares for every server beneath
        ' it.
        If objSelectedNode.Tag = "rootscan" And objSelectedNode.ImageKey = "checked1" Then
            TraverseEachServerNodeAndEnumerateShares(objSelectedNode)
        End If

    End Sub
    ''' <summary>
    ''' Handles AfterCollapse. Setting _isProfileEdited makes HandleNodeMouseClick ignore the click
    ''' on an image-checkbox node that caused the collapse.
    ''' </summary>
    Private Sub MarkNodeCheckPending(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwEnterprise.AfterCollapse
        _isProfileEdited = True
        _checkImageClicked = False
    End Sub

    Private Sub OnTreeKeyDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles tvwEnterprise.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        ' The helper decides whether this key is ignored. Its result goes into _isRecordLoading,
        ' the same flag that makes HandleNodeMouseClick return early.
        _isRecordLoading = DatabaseHelper.IgnoreKeyboardInputForNodeSelection(KeyCode)
        If _isRecordLoading = False Then
            KeyCode = 0
            ' When the key is not ignored, the selected node must exist. Its Checked is inverted,
            ' the click logic runs against that inverted value, and Checked is inverted back, so
            ' the node's own Checked ends unchanged.
            tvwEnterprise.SelectedNode.Checked = IIf(tvwEnterprise.SelectedNode.Checked, False, True)
            HandleNodeMouseClick(tvwEnterprise, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwEnterprise.SelectedNode, Nothing, 0, 0, 0))
            tvwEnterprise.SelectedNode.Checked = IIf(tvwEnterprise.SelectedNode.Checked, False, True)

        End If
    End Sub

    Private Sub OnTreeMouseDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles tvwEnterprise.MouseDown
        ' MouseButtons values are bit flags starting at &H100000, so the integer division gives 1
        ' for Left, 2 for Right and 4 for Middle.
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = PixelsToTwipsX(eventArgs.X)
        Dim Y As Single = PixelsToTwipsY(eventArgs.Y)
        ' A right button press sets _isRecordLoading, so the NodeMouseClick that follows returns
        ' without changing any check state. Any other button clears the flag.
        _isRecordLoading = (Button = 2)

    End Sub

    ''' <summary>
    ''' Central click logic, also called directly with a synthetic event by the expand, key and
    ''' select helpers. It toggles the 'unchecked1'/'checked1' images, loads shares on demand,
    ''' updates cmdOK and adjusts _checkedNodeCount.
    ''' </summary>
    Private Sub HandleNodeMouseClick(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwEnterprise.NodeMouseClick

        Dim cnt As Short
        Dim objNode As System.Windows.Forms.TreeNode
        objNode = eventArgs.Node

        ' From here on, each failing statement is skipped, so a node without children (FirstNode
        ' is Nothing) does not stop the handler.
        On Error Resume Next

        If _isRecordLoading = True Then
            Exit Sub
        End If

        ' A click that follows an expand or collapse of an image-checkbox node is consumed here:
        ' both flags are cleared and the image stays as it was.
        If objNode.ImageKey = "unchecked1" Or objNode.ImageKey = "checked1" Then
            If _checkImageClicked = True Then
                _checkImageClicked = False
                _isProfileEdited = False
                Exit Sub
            ElseIf _isProfileEdited = True Then
                _isProfileEdited = False
                _checkImageClicked = False
                Exit Sub
            End If
        End If

        'Selecting current node.. necessary..
        tvwEnterprise.SelectedNode = objNode

        ' The image check state flips first, so the later tests see the new state. For example,
        ' clicking an unchecked scan server makes it 'checked1', which lets the share loading
        ' below run.
        If objNode.ImageKey = "unchecked1" Then
            tvwEnterprise.SelectedNode.ImageKey = "checked1"
            tvwEnterprise.SelectedNode.SelectedImageKey = "checked1"
        ElseIf objNode.ImageKey = "checked1" Then
            tvwEnterprise.SelectedNode.ImageKey = "unchecked1"
            tvwEnterprise.SelectedNode.SelectedImageKey = "unchecked1"
        End If

        ' Plain servers load shares on any click, and scan servers only when the click has just
        ' checked them. Scan servers look for a '#USER_NAME#' first child, not '#SHARE#'.
        If objNode.Tag = "server" Or (objNode.Tag = "scanserver" And objNode.ImageKey = "checked1") Then
            If objNode.Tag = "server" And objNode.FirstNode.Tag = "#SHARE#" Then
                If objNode.Nodes.ContainsKey("#SHARE#") Then
                    objNode.Nodes("#SHARE#").Remove()
                End If
                If objNode.Nodes.ContainsKey("#USER_NAME#") Then
                    objNode.Nodes("#USER_NAME#").Remove()
                End If
                MainForm.msg.Text = "Searching shares inServers/Workstations '" & objNode.Text & "' ..."

                ProcessManualUserServerInput(objNode.Parent.Parent.Text & "\" & objNode.Text, False, objNode, False)
                Application.DoEvents()
                MainForm.msg.Text = ""
            End If

            If objNode.Tag = "scanserver" And objNode.FirstNode.Tag = "#USER_NAME#" Then
                If objNode.Nodes.ContainsKey("#SHARE#") Then
                    objNode.Nodes("#SHARE#").Remove()
                End If
                If objNode.Nodes.ContainsKey("#USER_NAME#") Then
                    objNode.Nodes("#USER_NAME#").Remove()
                End If
                MainForm.msg.Text = "Searching shares inServers/Workstations '" & objNode.Text & "' ..."
                ProcessManualUserServerInput(objNode.Parent.Text & "\" & objNode.Text, False, objNode, True)

                Application.DoEvents()
                MainForm.msg.Text = ""
            End If
        End If

        If objNode.Tag = "rootscan" And objNode.ImageKey = "checked1" Then
            TraverseEachServerNodeAndEnumerateShares(objNode)
        End If

        ' OK is enabled only while HasCheckedServer reports a checked server.
        cmdOK.Enabled = HasCheckedServer()

        ' Nodes that have no check image and are not tagged DC, WKC or scanserver act as a single
        ' selection. A 'greencomputer' click sets the count to 1, and any other decrements it
        ' without going below zero.
        If objNode.ImageKey <> "unchecked" And objNode.ImageKey <> "checked" And objNode.Tag <> "DC" And objNode.Tag <> "WKC" And objNode.Tag <> "scanserver" And objNode.ImageKey <> "unchecked1" And objNode.ImageKey <> "checked1" Then
            If objNode.ImageKey = "greencomputer" Then
                _checkedNodeCount = 1
            ElseIf _checkedNodeCount > 0 Then
                _checkedNodeCount -= 1
            End If
            Exit Sub
        End If

        ' For a leaf node, the count moves by one according to Checked. When domain selection is
        ' allowed, the parent's check image is also updated from its children.
        If objNode.GetNodeCount(False) = 0 Then
            If gobjReportInfo.AllowDomainSelection Then DatabaseHelper.SetParentNodeChkImage(objNode)
            If objNode.Checked Then
                _checkedNodeCount += 1
            Else
                _checkedNodeCount -= 1
            End If
            Exit Sub
        End If

        ' With domain selection allowed, a server or scan server passes its new check image down
        ' to its direct children only. Grandchildren and SelectedImageKey are left as they are.
        If gobjReportInfo.AllowDomainSelection Then
            If objNode.Tag = "server" Or objNode.Tag = "scanserver" Then
                If objNode.ImageKey = "checked1" Then
                    If objNode.Nodes.Count > 0 Then
                        Dim NChild As System.Windows.Forms.TreeNode
                        For Each NChild In objNode.Nodes
                            If NChild.ImageKey = "unchecked1" Then
                                NChild.ImageKey = "checked1"

                            End If
                        Next

                    End If
                ElseIf objNode.ImageKey = "unchecked1" Then
                    If objNode.Nodes.Count > 0 Then
                        Dim NChild As System.Windows.Forms.TreeNode
                        For Each NChild In objNode.Nodes
                            If NChild.ImageKey = "checked1" Then
                                NChild.ImageKey = "unchecked1"

                            End If
                        Next
                    End If
                End If
            End If

        End If
        If objNode.Checked Then
            _checkedNodeCount += cnt
        Else
            _checkedNodeCount -= cnt
        End If
    End Sub
    ''' <summary>
    ''' Handles both scan option buttons through late binding on the sender. The index comes from
    ''' the button's TabIndex, not its name, and 2 selects scan profiles and enables the profile
    ''' combo and buttons.
    ''' </summary>
    Private Sub OnScanOptionChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optScanOption1.CheckedChanged, optScanOption0.CheckedChanged
        If eventSender.Checked Then
            Dim index As Short = eventSender.TabIndex
            tvwEnterprise.Enabled = index = 0
            tvwEnterprise.Enabled = True
            cboScanProfiles.Enabled = index = 2
            cmdNewProfile.Enabled = index = 2
            cmdEditProfile.Enabled = index = 2
            If index = 2 Then
                _hostInputOption = ReportConstants.HostInputOption2.HostInputOptionFromScanProfile
            Else
                ' Other indexes are stored directly as the host input option value; for example,
                ' TabIndex 0 gives option value 0.
                _hostInputOption = index
            End If
            ' Focus moves only once _isLoaded is True, so the default set during form load does
            ' not take focus.
            If _isLoaded = True Then
                If index = 0 Then
                    If tvwEnterprise.Enabled Then
                        tvwEnterprise.Focus()
                    End If
                ElseIf index = 2 Then
                    If cboScanProfiles.Enabled Then
                        cboScanProfiles.Focus()
                    End If
                End If
            End If
            UpdateScanOptionButtons()
        End If
        ' Runs for both the button being checked and the one being cleared, recomputing the add
        ' strip with the same rule as form load.
        If NTFSAuditorCommon.ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory And optScanOption0.Checked = True Then
            addstrip.Visible = True
        Else
            addstrip.Visible = False
        End If
    End Sub


    ''' <summary>
    ''' Searches only top-level nodes starting at Nodes(0), so the tree needs at least one root. The
    ''' first node with matching text is either expanded or checked and passed to the click logic,
    ''' and later matches are not visited.
    ''' </summary>
    Private Sub SelectNodeByText(ByRef strActiveParentNodeName As String, Optional ByRef blnExpandOrSelect As Boolean = False)
        Dim objHostNode As System.Windows.Forms.TreeNode
        Dim IsSearchComplete As Boolean 'Variable to hold whether the scanning has found the servers or not
        objHostNode = tvwEnterprise.Nodes(0)
        IsSearchComplete = True
        While IsSearchComplete And Not objHostNode Is Nothing
            If objHostNode.Text = strActiveParentNodeName Then
                If Not blnExpandOrSelect Then
                    objHostNode.Expand()
                Else
                    ' Clearing and then setting Checked forces a change of state even when the
                    ' node was already checked, before the click logic runs on it.
                    objHostNode.Checked = False
                    objHostNode.Checked = True
                    HandleNodeMouseClick(tvwEnterprise, New System.Windows.Forms.TreeNodeMouseClickEventArgs(objHostNode, Nothing, 0, 0, 0))
                End If
                IsSearchComplete = False
            End If
            objHostNode = objHostNode.NextNode
        End While
    End Sub
    ''' <summary>
    ''' Uses the same search as SelectNodeByText, but the expand path also checks the matching node.
    ''' </summary>
    Private Sub CheckNodeByText(ByRef strActiveParentNodeName As String, Optional ByRef blnExpandOrSelect As Boolean = False)
        Dim objHostNode As System.Windows.Forms.TreeNode
        Dim IsSearchComplete As Boolean
        objHostNode = tvwEnterprise.Nodes(0)
        IsSearchComplete = True
        While IsSearchComplete And Not objHostNode Is Nothing
            If objHostNode.Text = strActiveParentNodeName Then
                If Not blnExpandOrSelect Then
                    objHostNode.Expand()
                    objHostNode.Checked = True
                Else
                    objHostNode.Checked = False
                    objHostNode.Checked = True
                    HandleNodeMouseClick(tvwEnterprise, New System.Windows.Forms.TreeNodeMouseClickEventArgs(objHostNode, Nothing, 0, 0, 0))
                End If
                IsSearchComplete = False
            End If
            objHostNode = objHostNode.NextNode
        End While
    End Sub
End Class
End Namespace
