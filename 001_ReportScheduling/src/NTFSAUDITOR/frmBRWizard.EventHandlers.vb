' Handles the controls of a built-in reports wizard form: it fills the two criteria trees from a
' Reports object, keeps running counts of checked nodes that decide whether cmdCancel (the button
' labelled "&Next" when moving back) is enabled, drives the domain/server tree, and adds or
' removes custom accounts that are also stored in the tbltCustomList table. The counters are form
' fields shared by several handlers. AfterCheck handlers move them up or down by one, and
' CountCheckedCriteria1 and CountCheckedNodes rebuild them from scratch. Nodes checked in code
' also pass through AfterCheck, so LoadCriteria and OnAddAccountClick update the same counters
' that user clicks do. The option-button handlers read the sender's TabIndex to decide which
' controls to enable.
Imports VB = Microsoft.VisualBasic
Imports NTFSAuditorManager
Imports NTFSAuditorCommon
Imports Microsoft.VisualBasic.Compatibility
Imports ReportScheduling

Namespace NTFSAUDITOR
Partial Public Class frmBRWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Becomes True in OnDomServersMouseDown when the right mouse button is pressed, and False for
    ''' any other button.
    ''' </summary>
    Dim _isProcessing As Boolean = False

    ''' <summary>
    ''' Rebuilds both criteria trees for the current report. GStr_Tab must be set on the shared data
    ''' handler before the criteria are requested, because the Reports object is given that handler.
    ''' </summary>
    Private Sub LoadCriteria()
        tvwCriteria1.Nodes.Clear()
        tvwCriteria2.Nodes.Clear()
        Dim blnCriteria2Req As Boolean, arrCriteria() As String, lngCounter As Short

        Dim objReports As Object
        objReports = New NTFSAuditorManager.Reports

        objReports.GObj_DataHandler = GObj_DataHandler
        GObj_DataHandler.GStr_Tab = "Reports-" & _reportSelection.ReportKey

        arrCriteria = VB6.CopyArray(objReports.GetCriteria1)

        For lngCounter = 0 To UBound(arrCriteria)
            tvwCriteria1.Nodes.Add(arrCriteria(lngCounter))
        Next
        Erase arrCriteria
        frCriteria1.Text = objReports.GetCriteria1Caption
        ' Checking a node in code raises OnCriteria1AfterCheck, so _checkedCriteria1Count goes up
        ' by one here without any user input.
        tvwCriteria1.Nodes.Item(0).Checked = True

        ' The report key with "Report" removed is converted to Short, so the key must end in a
        ' number. For example, "Report105" gives 105, which hides the second criteria tree and
        ' returns early.
        Dim BuiltinReportID As Short = Replace(Me._reportSelection.ReportKey, "Report", "")
        If BuiltinReportID > 100 Then
            SetCriteria2Visibility(False)
            objReports = Nothing
            Exit Sub
        End If

        blnCriteria2Req = objReports.IsCriteria2Required(Me._reportSelection.ReportKey)
        SetCriteria2Visibility(blnCriteria2Req)

        If blnCriteria2Req Then
            arrCriteria = VB6.CopyArray(objReports.GetCriteria2)
            For lngCounter = 0 To UBound(arrCriteria)
                tvwCriteria2.Nodes.Add(arrCriteria(lngCounter))
            Next
            frCriteria2.Text = objReports.GetCriteria2Caption
            ' As with the first tree, this programmatic check raises OnServerAfterCheck and adds
            ' one to _accountTypeIndex.
            tvwCriteria2.Nodes.Item(0).Checked = True
        End If
        objReports = Nothing
    End Sub

    Private Sub SetCriteria2Visibility(ByVal blnShowHide As Boolean)
        frCriteria2.Visible = blnShowHide
        tvwCriteria2.Visible = blnShowHide
    End Sub

    ''' <summary>
    ''' Recounts the checked nodes of the first tree from zero rather than trusting the running
    ''' count.
    ''' </summary>
    Private Sub CountCheckedCriteria1()
        Dim lngCounter As Short
        _checkedCriteria1Count = 0
        For lngCounter = 0 To tvwCriteria1.Nodes.Count - 1
            If tvwCriteria1.Nodes.Item(lngCounter).Checked Then _checkedCriteria1Count = _checkedCriteria1Count + 1
        Next
    End Sub

    ''' <summary>
    ''' Stores its count in _accountTypeIndex whichever tree is passed in. OnRemoveAccountClick uses
    ''' it for tvwAccounts.
    ''' </summary>
    Private Sub CountCheckedNodes(ByRef tvwTreeView As System.Windows.Forms.TreeView)
        Dim lngCounter As Short
        _accountTypeIndex = 0
        For lngCounter = 0 To tvwTreeView.Nodes.Count - 1
            If tvwTreeView.Nodes.Item(lngCounter).Checked Then _accountTypeIndex = _accountTypeIndex + 1
        Next
    End Sub

    ''' <summary>
    ''' When the second tree is visible, both trees need a checked node. For example, two checked
    ''' criteria and no checked second-tree node leaves the button disabled.
    ''' </summary>
    Private Sub UpdateCancelEnabled()
        cmdCancel.Enabled = _checkedCriteria1Count > 0

        If tvwCriteria2.Visible Then
            cmdCancel.Enabled = _checkedCriteria1Count > 0 And _accountTypeIndex > 0
        End If
    End Sub

    ''' <summary>
    ''' Shares _accountTypeIndex with OnServerAfterCheck, so checks in tvwAccounts and in
    ''' tvwCriteria2 add to the same counter.
    ''' </summary>
    Private Sub OnCriteria2AfterCheck(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles tvwAccounts.AfterCheck
        Dim Node As System.Windows.Forms.TreeNode = eventArgs.Node

        If Node.Checked Then
            _accountTypeIndex = _accountTypeIndex + 1
        Else
            _accountTypeIndex = _accountTypeIndex - 1
        End If

        'Enable or disable OK button
        cmdCancel.Enabled = _accountTypeIndex > 0
    End Sub

    ''' <summary>
    ''' Only nodes with a non-blank Tag can be removed. OnAddAccountClick gives every node it
    ''' creates a tag, and OnAddAccountClick and OnRemoveAccountClick also call this method directly
    ''' with constructed event arguments.
    ''' </summary>
    Private Sub UpdateRemoveEnabled(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwAccounts.NodeMouseClick
        Dim nodX As System.Windows.Forms.TreeNode = eventArgs.Node

        cmdRemove.Enabled = VB.Len(VB.Trim(nodX.Tag)) > 0
    End Sub

    Private Sub OnCriteria1AfterCheck(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles tvwCriteria1.AfterCheck
        Dim Node As System.Windows.Forms.TreeNode = eventArgs.Node

        If Node.Checked Then
            _checkedCriteria1Count = _checkedCriteria1Count + 1
        Else
            _checkedCriteria1Count = _checkedCriteria1Count - 1
        End If

        'Enable or disable OK button
        UpdateCancelEnabled()
    End Sub

    Private Sub OnServerAfterCheck(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles tvwCriteria2.AfterCheck
        Dim Node As System.Windows.Forms.TreeNode = eventArgs.Node

        If Node.Checked Then
            _accountTypeIndex = _accountTypeIndex + 1
        Else
            _accountTypeIndex = _accountTypeIndex - 1
        End If

        'Enable or disable OK button
        UpdateCancelEnabled()
    End Sub

    ''' <summary>
    ''' Enables the button from the actual check states in the tree instead of from a counter.
    ''' </summary>
    Private Sub OnDomServersAfterSelect(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles tvwDomServers.AfterCheck
        cmdCancel.Enabled = AnyNodeChecked(tvwDomServers)
    End Sub

    Private Sub OnDomainNodeExpanding(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles tvwDomServers.AfterExpand
        Dim tvnExpanded As TreeNode = eventArgs.Node

        ' A first child whose ImageKey is "torch" marks a domain whose servers have not been
        ' loaded yet. Any other image means the children are already real, so nothing is fetched
        ' again.
        If tvnExpanded.FirstNode.ImageKey <> "torch" Then Exit Sub

        MainForm.MessageLabel.Text = "Searching servers in '" & tvnExpanded.Text & "' domain..."
        FillTreeWithComputersEX(tvwDomServers, tvnExpanded, False, "unchecked", "", True)
        ' Pending window messages are processed while the status text is still shown, before it is
        ' cleared.
        System.Windows.Forms.Application.DoEvents()
        MainForm.MessageLabel.Text = ""
    End Sub

    Private Sub OnDomServersKeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles tvwDomServers.KeyDown
        ' Navigational keys do not raise NodeMouseClick, so the flag is cleared for every key.
        _isDirty = False
    End Sub

    ''' <summary>
    ''' Enter (13) and Space (32) act like a click on the selected node. _isDirty is cleared first
    ''' so that OnDomServersNodeMouseClick does not return early.
    ''' </summary>
    Private Sub OnDomServersKeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles tvwDomServers.KeyPress
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        If KeyAscii = 13 Or KeyAscii = 32 Then
            KeyAscii = 0
            _isDirty = False
            OnDomServersNodeMouseClick(tvwDomServers, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwDomServers.SelectedNode, Windows.Forms.MouseButtons.None, 0, 0, 0))
        End If
        eventArgs.KeyChar = Chr(KeyAscii)
        ' Setting KeyAscii to 0 above is what marks the key press as handled here.
        If KeyAscii = 0 Then eventArgs.Handled = True
    End Sub

    Private Sub OnDomServersMouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles tvwDomServers.MouseDown
        ' Dividing by &H100000 turns MouseButtons values into small numbers. The right button
        ' (&H200000) becomes 2, which is the only value that sets _isProcessing.
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim x As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim y As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        _isProcessing = (Button = 2)
    End Sub

    ''' <summary>
    ''' Updates the server counters after a node's check state changes. A node with no children
    ''' under a parent counts as a single server. Any other node also applies the count returned by
    ''' SetChildNodes.
    ''' </summary>
    Private Sub OnDomServersNodeMouseClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwDomServers.NodeMouseClick
        Dim intChildNodeChecked As Short
        Dim Node As System.Windows.Forms.TreeNode = eventArgs.Node

        ' _isDirty makes exactly one click be ignored, and the flag is cleared as it is used.
        If _isDirty Then
            _isDirty = False
            Exit Sub
        End If

        ' Expanding raises AfterExpand, which can load a domain's servers through
        ' OnDomainNodeExpanding. Collapsing right after hides them again, so SetChildNodes has
        ' real children to work on.
        If Node.Checked And Not Node.IsExpanded Then
            Node.Expand()
            Node.Collapse(False)
        End If

        'If node is expanded, and with child nodes, check/uncheck child nodes
        Dim intOldChildNodesCount As Short
        Dim intParentNodeCheckBefore As System.Windows.Forms.CheckState

        ' Comparing the parent's check state before and after SetParentNode shows whether the
        ' parent flipped. Only a flip changes _checkedServerCount, by one.
        If Node.GetNodeCount(False) = 0 And Not Node.Parent Is Nothing Then
            'it is a child node, so there is no need to check child nodes
            'get the parent node check state
            intParentNodeCheckBefore = (Node.Parent.Checked)
            'parent nodes are only verified for their check states after operation
            _checkedNodeTotal = _checkedNodeTotal + IIf(Node.Checked, 1, -1)
            SetParentNode(Node)
            If intParentNodeCheckBefore <> (Node.Parent.Checked) Then
                intChildNodeChecked = IIf(Node.Parent.Checked, 1, -1)
                _checkedServerCount = _checkedServerCount + intChildNodeChecked
            End If
        Else
            ' For example, checking a domain for which SetChildNodes returns 5 adds 1 to
            ' _checkedServerCount and 5 to _checkedNodeTotal, and leaves intChildNodeChecked at 5.
            _checkedServerCount = _checkedServerCount + IIf(Node.Checked, 1, -1)
            intChildNodeChecked = IIf(Node.Checked, 1, -1)
            intOldChildNodesCount = SetChildNodes(Node, Node.Checked)
            intChildNodeChecked = intChildNodeChecked * intOldChildNodesCount
            _checkedNodeTotal = _checkedNodeTotal + intChildNodeChecked
        End If

        ' The raw counters are saved before the clamping below, so the saved copies can be
        ' negative. OnStepOptionChecked restores them when the tree option is chosen again.
        _reportIndex = _checkedServerCount
        _profileIndex = _checkedNodeTotal
        If _checkedServerCount < 0 Then
            _checkedServerCount = 0
            _domainSelectionIndex = 0
        End If
        If _checkedNodeTotal < 0 Then
            _checkedNodeTotal = 0
            _domainSelectionIndex = 0
        End If

        ' A checked child whose parent did not flip adds 1, because intChildNodeChecked stays 0.
        ' The domain example above adds 1 + 5 = 6. Unchecking subtracts in the same way, and the
        ' result never goes below zero.
        _domainSelectionIndex = _domainSelectionIndex + IIf(Node.Checked, 1, -1) + intChildNodeChecked

        If _domainSelectionIndex < 0 Then
            _domainSelectionIndex = 0
        End If

        cmdCancel.Enabled = AnyNodeChecked(tvwDomServers)
    End Sub

    ''' <summary>
    ''' Validates the entry, adds it to tvwAccounts checked and selected, saves it to
    ''' tbltCustomList, then clears the entry fields.
    ''' </summary>
    Private Sub OnAddAccountClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAdd.Click
        Dim ConnectionObject As Object
        Dim NewNode As System.Windows.Forms.TreeNode
        Dim nodekey As String
        Dim nodetag As String = ""
        ConnectionObject = Nothing

        ' Passing False skips the "some account must be checked" rule but keeps the duplicate
        ' checks, and True shows a message box for each failure.
        If ValidateAccountEntry(False, True) Then
            ' The display text is "domain\account". The lowercased form is used as the node key,
            ' which the duplicate check and the removal query also lowercase.
            nodekey = Trim(txtDomName.Text) & "\" & Trim(txtAcctName.Text)
            If optDom0.Checked Then
                ' The tag is built from the first letter of the chosen domain option's caption
                ' followed by the first letter of the chosen account type's caption. For example,
                ' captions starting with D and U give "DU".
                nodetag = VB.Left(optDom0.Text, 1)
            ElseIf optDom1.Checked Then
                nodetag = VB.Left(optDom1.Text, 1)
            End If
            If optAcctType0.Checked Then
                nodetag = nodetag & VB.Left(optAcctType0.Text, 1)
            ElseIf optAcctType1.Checked Then
                nodetag = nodetag & VB.Left(optAcctType1.Text, 1)
            ElseIf optAcctType2.Checked Then
                nodetag = nodetag & VB.Left(optAcctType2.Text, 1)
            End If
            NewNode = tvwAccounts.Nodes.Add(VB.LCase(nodekey), nodekey)
            NewNode.Tag = nodetag
            tvwAccounts.SelectedNode = NewNode
            ' This check raises OnCriteria2AfterCheck, which increments _accountTypeIndex and
            ' enables cmdCancel.
            NewNode.Checked = True
            NewNode.EnsureVisible()

            UpdateRemoveEnabled(tvwAccounts, New System.Windows.Forms.TreeNodeMouseClickEventArgs(NewNode, Windows.Forms.MouseButtons.None, 0, 0, 0))

            System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
            ' An MDB back end uses its own ADODB connection. Any other back end goes through
            ' OpenDBConnectionEx, and its table name gets the prefix from GetTableResName.
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                ConnectionObject = CreateObject("ADODB.Connection")
                If OpenConnection(ConnectionObject, GObj_DataHandler.DbName("Schedule")) Then
                    ' No recordset is returned (adExecuteNoRecords). The node is
                    ' already in the tree, so if the connection does not open, the entry stays
                    ' listed but unsaved.
                    ConnectionObject.Execute("insert into tbltCustomList (ReportID,NodeText,NodeTag) values (" & _
                    "" & Quotes(_reportSelection.ReportKey) & "," & _
                    "" & Quotes(nodekey) & "," & _
                    "" & Quotes(nodetag) & ")", , adExecuteNoRecords)
                    CloseConnection(ConnectionObject)
                End If
            Else
                If NTFSAuditorCommon.mGlob.OpenDBConnectionEx(ConnectionObject, GObj_DataHandler.SingleSQLDbName("Schedule")) Then
                    ConnectionObject.Execute("insert into [" & GObj_DataHandler.GetTableResName("Schedule") & "tbltCustomList] (ReportID,NodeText,NodeTag) values (" & _
                    "" & Quotes(_reportSelection.ReportKey) & "," & _
                    "" & Quotes(nodekey) & "," & _
                    "" & Quotes(nodetag) & ")", , adExecuteNoRecords)
                    NTFSAuditorCommon.mGlob.CloseDBConnectionEx(ConnectionObject)
                End If
            End If
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

            'Clear temp variables
            txtDomName.Text = ""
            txtAcctName.Text = ""
            optAcctType0.Enabled = True
            ' Clearing the tag forgets the account type remembered for the first domain option, so
            ' OnDomainOptionChecked starts with no type selected.
            optDom0.Tag = ""
            optDom0.Checked = False
            optDom1.Checked = False
            optAcctType0.Checked = False
            optAcctType1.Checked = False
            optAcctType2.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Only tagged nodes can be removed. The next sibling, or else the previous one, is chosen as
    ''' the new selection before the node is deleted.
    ''' </summary>
    Private Sub OnRemoveAccountClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRemove.Click
        Dim strNodeKey As String
        Dim strNextNodeKey As String

        If tvwAccounts.SelectedNode Is Nothing Then Exit Sub
        If tvwAccounts.SelectedNode.Tag = "" Then Exit Sub
        strNodeKey = tvwAccounts.SelectedNode.Name
        If tvwAccounts.Nodes.Item(strNodeKey).NextNode Is Nothing Then
            If Not tvwAccounts.Nodes.Item(strNodeKey).PrevNode Is Nothing Then strNextNodeKey = tvwAccounts.Nodes.Item(strNodeKey).PrevNode.Name
        Else
            strNextNodeKey = tvwAccounts.Nodes.Item(strNodeKey).NextNode.Name
        End If

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' Deletes only rows for this report that have no TaskName, matching NodeText without
        ' regard to case against the node key, which is already lowercase.
        Zap("tbltCustomList", GObj_DataHandler.DbName("Schedule"), "[ReportID] = " & Quotes(_reportSelection.ReportKey) & " and [TaskName] is null and lcase([NodeText]) = " & VB.LCase(Quotes(strNodeKey)))
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        tvwAccounts.Nodes.RemoveByKey((strNodeKey))
        ' When no sibling was found, no node ends up selected and the Remove button is disabled
        ' below.
        tvwAccounts.SelectedNode = tvwAccounts.Nodes.Item(strNextNodeKey)

        If tvwAccounts.SelectedNode Is Nothing Then
            cmdRemove.Enabled = False
        Else
            UpdateRemoveEnabled(tvwAccounts, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwAccounts.SelectedNode, Windows.Forms.MouseButtons.None, 0, 0, 0))
        End If

        ' Removing a node raises no AfterCheck, so the checked count is rebuilt here.
        CountCheckedNodes(tvwAccounts)
        cmdCancel.Enabled = AnyNodeChecked(tvwAccounts)
    End Sub

    ''' <summary>
    ''' While the first domain option is selected, its Tag remembers the chosen account type: 0, 1,
    ''' or -1 for the third type.
    ''' </summary>
    Private Sub OnAccountTypeChecked(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optAcctType2.CheckedChanged, optAcctType1.CheckedChanged, optAcctType0.CheckedChanged
        If eventSender.Checked Then
            Dim index As Short = eventSender.TabIndex
            If optDom0.Checked Then
                optDom0.Tag = IIf(optAcctType0.Checked, 0, IIf(optAcctType1.Checked, 1, -1))
            End If
        End If
    End Sub

    ''' <summary>
    ''' A sender with TabIndex 0 restores the type remembered in optDom0.Tag, or clears both types
    ''' when nothing is stored ("" or "-1"). Any other sender forces optAcctType1. optAcctType0 is
    ''' enabled only when the sender's TabIndex is 58.
    ''' </summary>
    Private Sub OnDomainOptionChecked(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optDom0.CheckedChanged, optDom1.CheckedChanged
        If eventSender.Checked Then
            Dim index As Short = eventSender.TabIndex
            optAcctType0.Enabled = (index = 58)
            optAcctType1.Enabled = True
            If index = 0 Then
                If optDom0.Tag = "" Or optDom0.Tag = "-1" Then
                    optAcctType0.Checked = False
                    optAcctType1.Checked = False
                Else
                    If optDom0.Tag = 0 Then optAcctType0.Checked = True
                    If optDom0.Tag = 1 Then optAcctType1.Checked = True
                End If
            Else
                optAcctType1.Checked = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' TabIndex 17 enables the server tree and TabIndex 18 enables the profile controls. Any other
    ''' option disables both and leaves cmdCancel enabled.
    ''' </summary>
    Private Sub OnStepOptionChecked(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optDomServers0.CheckedChanged, optDomServers2.CheckedChanged, optDomServers1.CheckedChanged
        If eventSender.Checked Then
            Dim index As Short = eventSender.TabIndex
            tvwDomServers.Enabled = (index = 17)
            ProfileCombo.Enabled = (index = 18)
            newprofile.Enabled = (index = 18)
            editprofile.Enabled = (index = 18)
            cmdCancel.Enabled = True
            If index = 17 Then
                'restore saved values
                _checkedServerCount = _reportIndex
                _checkedNodeTotal = _profileIndex
                cmdCancel.Enabled = AnyNodeChecked(tvwDomServers)
            ElseIf index = 18 Then
                If ProfileCombo.Items.Count > 0 Then
                    ' The placeholder "--Select a Profile--" and an empty entry both keep the
                    ' button disabled. With no items at all, the button stays enabled from the
                    ' line above.
                    If ProfileCombo.SelectedItem.ToString() <> "--Select a Profile--" And ProfileCombo.SelectedItem.ToString() <> "" Then
                        cmdCancel.Enabled = True
                    Else
                        cmdCancel.Enabled = False
                    End If
                End If
            End If
        End If

        ' This runs on every change, checked or not. The enumeration button shows only in
        ' ActiveDirectory mode and is enabled only with optDomServers1.
        If ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.ActiveDirectory Then
            Me.tsAdDomain.Visible = True
            If optDomServers1.Checked Then
                tsAdDomain.Enabled = True
            Else
                tsAdDomain.Enabled = False
            End If
        Else
            Me.tsAdDomain.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Goes back one step; both branches decrement by one. When the wizard was opened from the
    ''' action pane, both numbers shown are one lower. For example, step 3 of 5 is shown as "Step 2
    ''' of 4".
    ''' </summary>
    Private Sub MoveToPreviousStep(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        If _currentStep = _totalSteps Then
            _currentStep = _currentStep - 1
        Else
            _currentStep = _currentStep - 1
        End If

        If IsInputFromActionPane Then
            lblInfo.Text = "Step " & (_currentStep - 1) & " of " & (_totalSteps - 1)
        Else
            lblInfo.Text = "Step " & _currentStep & " of " & _totalSteps
        End If

        cmdCancel.Text = "&Next"
        cmdCancel.Enabled = True
        ToggleFrames()
    End Sub

    Private Sub OnCancelClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        ' From step 2 on, closing asks for confirmation with No as the default button.
        ' IsDialogCancelled is set before Close either way.
        If _currentStep >= 2 Then
            If MsgBox("Are you sure you want to close the Built-in Reports Wizard?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, _
            "NTFS Security Auditor") = MsgBoxResult.Yes Then
                Me._reportSelection.IsDialogCancelled = True
                Me.Close()
            End If
        Else
            Me._reportSelection.IsDialogCancelled = True
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when a domain or server option is chosen, both names are non-blank and
    ''' contain no backslash, and an account type is chosen. With fRequired False the entry must
    ''' also not already be listed. With fRequired True at least one account must be checked. With
    ''' fRequired True, cmdCancel is disabled first and is not enabled again here.
    ''' </summary>
    Private Function ValidateAccountEntry(Optional ByVal fRequired As Boolean = True, Optional ByVal fDisplayMSG As Boolean = False) As Boolean
        Dim index As Short
        ValidateAccountEntry = False
        If fRequired Then cmdCancel.Enabled = False
        If optDom0.Checked Then
            index = 0
        ElseIf optDom1.Checked Then
            index = 1
        Else
            index = 2
        End If
        If index > 1 Then
            If fDisplayMSG Then MsgBox("Please select either Domain or Server option", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
            Exit Function
        End If
        If VB.Len(VB.Trim(txtDomName.Text)) = 0 Then
            If fDisplayMSG Then
                MsgBox(IIf(optDom0.Checked, "Domain", "Server") & " name cannot be empty", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                txtDomName.Focus()
            End If
            Exit Function
        End If
        If InStr(VB.Trim(txtDomName.Text), "\") <> 0 Then
            If fDisplayMSG Then
                MsgBox("Invalid '\' character in " & IIf(optDom0.Checked, "Domain", "Server") & " name", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                txtDomName.Focus()
            End If
            Exit Function
        End If
        If VB.Len(VB.Trim(txtAcctName.Text)) = 0 Then
            If fDisplayMSG Then
                MsgBox("Account name cannot be empty", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                txtAcctName.Focus()
            End If
            Exit Function
        End If
        If InStr(VB.Trim(txtAcctName.Text), "\") <> 0 Then
            If fDisplayMSG Then
                MsgBox("Invalid '\' character in account name", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                txtAcctName.Focus()
            End If
            Exit Function
        End If
        If optAcctType0.Checked Then
            index = 0
        ElseIf optAcctType1.Checked Then
            index = 1
        ElseIf optAcctType2.Checked Then
            index = 2
        Else
            index = 3
        End If
        If index > 2 Then
            If fDisplayMSG Then MsgBox("Please select an account type", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
            Exit Function
        End If
        If Not fRequired Then
            On Error Resume Next
            Err.Clear()
            ' Nodes.Item returns Nothing for a missing key, so reading .Text raises an error. A
            ' zero Err.Number therefore means the key already exists. This first lookup uses the
            ' account name alone.
            Dim nodekey As String = tvwAccounts.Nodes.Item(VB.Trim(VB.LCase(txtAcctName.Text))).Text
            If Err.Number = 0 Then
                If fDisplayMSG Then MsgBox("The specified account name already exists in the list", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                Exit Function
            End If
            Err.Clear()
            nodekey = Trim(txtDomName.Text) & "\" & Trim(txtAcctName.Text)
            ' The second lookup uses the same lowercased "domain\account" key that
            ' OnAddAccountClick creates.
            nodekey = tvwAccounts.Nodes.Item(VB.LCase(nodekey)).Text
            If Err.Number = 0 Then
                If fDisplayMSG Then MsgBox("The specified account name already exists in the list", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                Exit Function
            End If
        End If
        On Error GoTo 0
        If fRequired Then
            For index = 0 To tvwAccounts.Nodes.Count - 1
                If tvwAccounts.Nodes.Item(index).Checked Then Exit For
            Next
            ' The loop leaves index equal to Count when no node is checked. For example, three
            ' unchecked nodes give index 3, so the function returns False.
            If index >= tvwAccounts.Nodes.Count Then Exit Function
        End If
        ValidateAccountEntry = True
    End Function

    Public Sub New()
        InitializeComponent()
        ' Set only after InitializeComponent, so _isInitialized is True only once the controls
        ' exist.
        _isInitialized = True
    End Sub

End Class
End Namespace
