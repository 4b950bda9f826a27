' Lets the user pick where account lists come from, either one computer chosen from a domain tree
' or a saved computer scan profile, and which account kinds (users, local groups, global groups)
' to include. The caller may set SelectedUserEnumMode and the Is* properties before showing the
' form. Load fills the domain tree and profile list, then replays that selection by expanding the
' domain and simulating a click on the saved host. Clicking a computer node copies it under the
' "dc" root of the hidden tvwSelected tree, and the OK button's enabled state tracks whether that
' root has a child. OK runs ValidateUserListServerSelection, copies the checkbox states into the
' Is* properties and closes with DialogResult.OK.
#Region "Imports directives"
Imports NTFSAuditorCommon
Imports NTFSAuditorCommon.mGlob
Imports ReportScheduling
#End Region

Namespace NTFSAUDITOR
Public Class frmUserListServerSelection

    ''' <summary>
    ''' Passed to WriteToLog by every handler here as the source tag for logged errors.
    ''' </summary>
    Public Const MODULE_NAME As String = "NTFSAuditor-Main-frmUserListServerSelection"
    ''' <summary>
    ''' Keys and texts of the two root nodes of the hidden tvwSelected tree; only the DC_NODE root
    ''' is filled, with the single chosen host.
    ''' </summary>
    Public Const SHARES_NODE = "shares"
    Public Const DC_NODE = "dc"

    ''' <summary>
    ''' Integer values of these members are the keys of SelectedUserEnumMode: Server is 0,
    ''' ComputerProfile is 1; Load acts only on those two.
    ''' </summary>
    Public Enum UserEnumMode
        Server
        ComputerProfile
        UserGroupProfile
    End Enum

#Region " Windows Form Designer generated code "

    Public Sub new()
        MyBase.new()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

#Region "Local Variables"

    ''' <summary>
    ''' Maps a UserEnumMode value to either the tree key of the chosen host (Server) or the profile
    ''' name (ComputerProfile); an empty map means nothing is restored on Load.
    ''' </summary>
    Private mSelectedUserEnumMode As New Dictionary(Of Integer, String)
    Private blnDrillingDown As Boolean
    Dim FullDrilling As Boolean
    Public Property IsUser As Boolean = False
    Public Property IsLocalGroup As Boolean = False
    Public Property IsGlobalGroup As Boolean = False
    Public Property SelectedUserEnumMode() As Dictionary(Of Integer, String)
        Get
            Return mSelectedUserEnumMode
        End Get
        Set(ByVal value As Dictionary(Of Integer, String))
            mSelectedUserEnumMode = value
        End Set
    End Property

#End Region

    Private Sub cmdok_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OkButton.Click
        If ValidateUserListServerSelection() Then
            ' CheckState 0 is Unchecked, so OK is refused only when all three boxes are clear; the
            ' form stays open and nothing is written back.
            If chkUser.CheckState = 0 And chkGlobalGroup.CheckState = 0 And chkLocalGroup.CheckState = 0 Then
                MsgBox("Select an account type", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                Exit Sub
            End If
            ' Only CheckState 1 (Checked) yields True; an Indeterminate box (2) passes the check
            ' above but sets the property to False.
            IsUser = IIf(chkUser.CheckState = 1, True, False)
            IsLocalGroup = IIf(chkLocalGroup.CheckState = 1, True, False)
            IsGlobalGroup = IIf(chkGlobalGroup.CheckState = 1, True, False)
            DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CancelBtn.Click
        DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub frmUserListServerSelection_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load


        Dim Key As Integer
        Dim value As String
        Dim txtTreeNodeLevel1 As String
        Try
            ' Defaults for a fresh dialog; overwritten below from the Is* properties when a
            ' previous selection is being restored.
            chkUser.CheckState = CheckState.Checked
            chkLocalGroup.CheckState = CheckState.Checked
            chkGlobalGroup.CheckState = CheckState.Checked

            Call InitHiddenHostTreeview(tvwSelected)
            ' The profile combo must be filled before the restore loop, so that setting its Text
            ' can match a loaded profile.
            Call DomainTreeForms.DomainScanFunctions.LoadSavedProfiles(SavedProfilesCombo, NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), NTFSAuditorCommon.mGlob.CurrentPathNew("", True))

            If (tvwUserListServers.Nodes.Count = 0) Or (tvwUserListServers.Nodes.Count <> 0) Then
                ' The domain roots must exist before ScrollThrughNodes runs, because FindAndExpand
                ' searches only top-level nodes by text.
                Call DatabaseHelper.FillTreeWithDomains(tvwUserListServers, False, False, "computers", False)
            End If

            If SelectedUserEnumMode.Count > 0 Then
                ' The Is* properties are read here, so a caller restoring a selection must set
                ' them as well as SelectedUserEnumMode.
                chkUser.CheckState = IIf(IsUser = True, CheckState.Checked, CheckState.Unchecked)
                chkLocalGroup.CheckState = IIf(IsLocalGroup = True, CheckState.Checked, CheckState.Unchecked)
                chkGlobalGroup.CheckState = IIf(IsGlobalGroup = True, CheckState.Checked, CheckState.Unchecked)
                For Each Key In SelectedUserEnumMode.Keys
                    value = String.Empty
                    ' The key comes from Keys, so the lookup always finds a value.
                    SelectedUserEnumMode.TryGetValue(Key, value)

                    If Key = UserEnumMode.Server Then
                        SelectServerRadio.Checked = True
                        txtTreeNodeLevel1 = String.Empty

                        ' Takes the text before the first backslash and drops its first character:
                        ' "DCORP\PC1" gives "DCORP", then "CORP", the domain root to expand. A
                        ' value with no backslash makes Mid get length -1, which raises an error
                        ' that the Catch logs.
                        txtTreeNodeLevel1 = Mid(value, 1, InStr(value, "\") - 1)
                        txtTreeNodeLevel1 = txtTreeNodeLevel1.Remove(0, 1)

                        Call ScrollThrughNodes(value, txtTreeNodeLevel1)

                    ElseIf Key = UserEnumMode.ComputerProfile Then
                        ProfileComputerRadio.Checked = True
                        SavedProfilesCombo.Text = value

                    End If
                Next

            End If

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "frmUserListServerSelection_Load")
        End Try


    End Sub

    ''' <summary>
    ''' Resets the hidden tree to its two empty roots; NodeMouseClick and the OK state rely on the
    ''' DC_NODE root existing.
    ''' </summary>
    Private Sub InitHiddenHostTreeview(ByRef tvw As TreeView)
        Try
            tvw.Nodes.Clear()
            tvw.Nodes.Add(SHARES_NODE, SHARES_NODE)
            tvw.Nodes.Add(DC_NODE, DC_NODE)
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "InitHiddenHostTreeview")
        End Try
    End Sub

    Private Sub cmdNewProfile_Click(ByVal sender As Object, ByVal e As EventArgs) Handles NewProfileButton.Click
        Dim selectedItem As String = String.Empty
        Dim NewlySavedProfile As String = String.Empty

        Try
            ' Runs only with a selected profile; the chosen item text is passed as the starting
            ' profile for the create-new dialog.
            If SavedProfilesCombo.Items.Count > 0 Then
                If SavedProfilesCombo.SelectedIndex >= 0 Then
                    selectedItem = Compatibility.VB6.GetItemString(SavedProfilesCombo, SavedProfilesCombo.SelectedIndex)
                    Call DomainTreeForms.DomainScanFunctions.InvokeScanProfileDialog(SavedProfilesCombo, selectedItem, NTFSAuditorCommon.mVariables.ScanProfileCreationDispositionEnum.spDispositionCreateNew, NewlySavedProfile, NTFSAuditorCommon.mGlob.CurrentPathNew("", True), NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), 1)
                End If
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Newprofile_Click_1")
        End Try
    End Sub

    Private Sub cmdEditProfile_Click(ByVal sender As Object, ByVal e As EventArgs) Handles EditProfileButton.Click
        Dim selectedItem As String = String.Empty
        Dim NewlySavedProfile As String = String.Empty

        Try
            If SavedProfilesCombo.Items.Count > 0 Then
                If SavedProfilesCombo.SelectedIndex >= 0 Then
                    ' Items whose item data is -1 are not offered for editing.
                    If Compatibility.VB6.GetItemData(SavedProfilesCombo, SavedProfilesCombo.SelectedIndex) <> -1 Then
                        selectedItem = Compatibility.VB6.GetItemString(SavedProfilesCombo, SavedProfilesCombo.SelectedIndex)
                        Call DomainTreeForms.DomainScanFunctions.InvokeScanProfileDialog(SavedProfilesCombo, selectedItem, NTFSAuditorCommon.mVariables.ScanProfileCreationDispositionEnum.spDispositionEditExisting, NewlySavedProfile, NTFSAuditorCommon.mGlob.CurrentPathNew("", True), NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), 1)
                    End If
                End If
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Editprofile_Click")
        End Try
    End Sub

    Private Sub cboSavedProfiles_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles SavedProfilesCombo.SelectedIndexChanged
        ' In server mode OK is driven by the tree, so the combo only affects OK while the profile
        ' radio is checked. An empty list leaves OK unchanged, and the placeholder entry or an
        ' empty entry disables it.
        If ProfileComputerRadio.Checked Then
            If SavedProfilesCombo.Items.Count > 0 Then
                If SavedProfilesCombo.SelectedItem.ToString <> "--Select a Profile--" And SavedProfilesCombo.SelectedItem.ToString <> "" Then
                    OkButton.Enabled = True
                Else
                    OkButton.Enabled = False
                End If
            End If
        End If

    End Sub

    Private Sub cmdNewAccountProf_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdNewAccountProf.Click")
        End Try
    End Sub

    Private Sub tvwUserListServers_AfterExpand(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles tvwUserListServers.AfterExpand
        Dim expandedNode As TreeNode
        expandedNode = e.Node
        ' A first child with the "torch" image marks a domain whose computers are not loaded yet;
        ' expanding it replaces that with real computer nodes. The node is expected to have a
        ' first child, since FirstNode is used without a check.
        If expandedNode.FirstNode.ImageKey = "torch" Then
            MainForm.MessageLabel.Text = "Searching servers in '" & expandedNode.Text & "' domain..."
            Call DatabaseHelper.FillTreeWithComputers_OnlyWORKSTATIONS(tvwUserListServers, expandedNode, False, "greencomputer", "", True)
            ' Pumps pending messages so the status text is painted while it is shown, then clears
            ' it.
            Application.DoEvents()
            MainForm.MessageLabel.Text = ""
        End If
    End Sub

    Private Sub tvwUserListServers_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles tvwUserListServers.KeyDown
        Dim KeyCode As Short = e.KeyCode
        Dim Shift As Short = e.KeyData \ &H10000
        ' Clears a pending drilling flag so that the next click or Enter/Space is acted on.
        blnDrillingDown = False
    End Sub

    Private Sub tvwUserListServers_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles tvwUserListServers.KeyPress
        Dim KeyAscii As Short = Asc(e.KeyChar)
        ' Enter (13) or Space (32) acts like a click on the selected node; setting KeyAscii to 0
        ' then turns the key into Chr(0) and marks it handled so the tree does not process it.
        If KeyAscii = 13 Or KeyAscii = 32 Then
            KeyAscii = 0
            blnDrillingDown = False
            tvwUserListServers_NodeMouseClick(tvwUserListServers, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwUserListServers.SelectedNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
        End If
        e.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub


    Private Sub tvwUserListServers_NodeMouseClick(ByVal sender As Object, ByVal e As TreeNodeMouseClickEventArgs) Handles tvwUserListServers.NodeMouseClick
        Dim ClickedNode As System.Windows.Forms.TreeNode = e.Node

        ' Errors in the hidden-tree calls are skipped rather than raised, because this is also
        ' called directly from key and restore code.
        On Error Resume Next

        ' A pending drilling flag swallows exactly one click and is reset.
        If blnDrillingDown = True Then
            blnDrillingDown = False
            Exit Sub
        End If

        Err.Clear()
        ' The hidden "dc" root holds at most one host: it is emptied first and a node is added
        ' only for a computer node, so clicking a domain leaves it empty.
        Call DatabaseHelper.ClearChildNodes(tvwSelected, tvwSelected.Nodes.Item(DC_NODE))
        Err.Clear()
        If ClickedNode.ImageKey = "greencomputer" Then
            tvwSelected.Nodes.Item(DC_NODE).Nodes.Add("DC" & ClickedNode.Name, ClickedNode.Name)
        End If
        ' OK becomes enabled only while a computer is held under the "dc" root; for example,
        ' clicking a domain node disables it.
        OkButton.Enabled = tvwSelected.Nodes.Item(DC_NODE).GetNodeCount(False) > 0

    End Sub

    ''' <summary>
    ''' Shared by both radios: each mode enables only its own controls. In server mode OK follows
    ''' the selected node's image, and with no selected node OK is left unchanged.
    ''' </summary>
    Private Sub optSelectServer_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles SelectServerRadio.CheckedChanged, ProfileComputerRadio.CheckedChanged
        Try
            tvwUserListServers.Enabled = SelectServerRadio.Checked
            SavedProfilesCombo.Enabled = ProfileComputerRadio.Checked
            NewProfileButton.Enabled = ProfileComputerRadio.Checked
            EditProfileButton.Enabled = ProfileComputerRadio.Checked

            If SelectServerRadio.Checked Then
                If tvwUserListServers.SelectedNode IsNot Nothing Then
                    If tvwUserListServers.SelectedNode.ImageKey = "greencomputer" Then
                        OkButton.Enabled = True
                    Else
                        OkButton.Enabled = False
                    End If
                End If
            End If

            ' Reapplies the profile rule for OK, which acts only when the profile radio is
            ' checked.
            Call cboSavedProfiles_SelectedIndexChanged(sender, e)
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "optSelectServer_CheckedChanged")
        End Try
    End Sub

    ''' <summary>
    ''' Returns False by default, so any message path, an error, or neither radio checked means the
    ''' form stays open. The rules differ by GB_FullVersion: without it, the host or profile must
    ''' also pass a domain-restriction check.
    ''' </summary>
    Public Function ValidateUserListServerSelection() As Boolean
        ValidateUserListServerSelection = False
        Try
            If mGlob.GB_FullVersion = False Then
                'application not activated

                If SelectServerRadio.Checked Then
                    If tvwUserListServers.SelectedNode IsNot Nothing Then
                        ' A selected node that fails IsValidHostSelection shows the restriction
                        ' message and returns False.
                        If NTFSAuditorCommon.mGlob.IsValidHostSelection(tvwUserListServers.SelectedNode) = False Then
                            Call DatabaseHelper.ShowAppEvalDomainRestrictionMessage()
                            Exit Function
                        Else
                            ValidateUserListServerSelection = True
                        End If
                    Else
                        Call MessageBox.Show("Select a server to proceed.", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Function
                    End If

                ElseIf ProfileComputerRadio.Checked Then
                    If mGlob.GB_FullVersion = False Then
                        If ProfileComputerRadio.Checked Then
                            ' The placeholder or an empty item shows a message, and the result
                            ' stays False because it is never set to True on that path.
                            If SavedProfilesCombo.SelectedItem.ToString <> "--Select a Profile--" And SavedProfilesCombo.SelectedItem.ToString <> String.Empty Then
                                If DatabaseHelper.IsValidScanProfileDomainList(SavedProfilesCombo.SelectedItem.ToString) = False Then
                                    Call DatabaseHelper.ShowAppEvalDomainRestrictionMessage()
                                    Exit Function
                                Else
                                    ValidateUserListServerSelection = True
                                End If
                            Else
                                Call MessageBox.Show("Select a valid Scan Profile (Computers)", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            End If
                        End If
                    End If

                    ' Restores the normal cursor after the profile checks.
                    System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default

                End If

            Else
                ' application activated
                If SelectServerRadio.Checked Then
                    ' Any selected node below a root counts, so a selected domain root alone is
                    ' refused.
                    If Not IsWorkstationSelected(tvwUserListServers) Then
                        Call MessageBox.Show("Select a server to proceed", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Function
                    Else
                        ValidateUserListServerSelection = True
                    End If

                ElseIf ProfileComputerRadio.Checked Then
                    ' Only the placeholder entry is rejected here; any other item is accepted
                    ' without a domain check.
                    If SavedProfilesCombo.SelectedItem.ToString = "--Select a Profile--" Then
                        Call MessageBox.Show("Select a valid Scan Profile (Computers)", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Function
                    Else
                        ValidateUserListServerSelection = True
                    End If
                End If

            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ValidateUserListServerSelection")
        End Try
    End Function

    ''' <summary>
    ''' Depth-first search for a selected node that has a parent. For example, with domain CORP
    ''' selected the root fails the test and its children are searched without a match, giving
    ''' False; with CORP\PC1 selected the child matches and the result is True.
    ''' </summary>
    Private Function IsWorkstationSelected(ByRef tvw As TreeView) As Boolean
        IsWorkstationSelected = False
        Dim Node As TreeNode
        For Each Node In tvw.Nodes
            If Node.IsSelected = True And Node.Parent IsNot Nothing Then
                IsWorkstationSelected = True
                Exit For
            Else
                FindSelectedNode(Node, IsWorkstationSelected)
                If IsWorkstationSelected = True Then
                    Exit For
                End If
            End If
        Next
        Return IsWorkstationSelected
    End Function

    ''' <summary>
    ''' Recursive helper that sets the ByRef flag and stops scanning siblings as soon as it is True;
    ''' a node that matches is not descended into.
    ''' </summary>
    Private Sub FindSelectedNode(ByVal node As TreeNode, ByRef UIsWorkstationSelected As Boolean)
        Dim tn As TreeNode
        If node.IsSelected = True And node.Parent IsNot Nothing Then
            UIsWorkstationSelected = True
        Else
            For Each tn In node.Nodes
                FindSelectedNode(tn, UIsWorkstationSelected)
                If UIsWorkstationSelected = True Then
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Restores a saved host by expanding its domain, then finding the node by key anywhere in the
    ''' tree and clicking it. Any error, such as a key with no match, is skipped under On Error
    ''' Resume Next.
    ''' </summary>
    Private Sub ScrollThrughNodes(ByRef vNode As Object, ByRef sDomainName As String)
        On Error Resume Next
        Dim tv As TreeView
        Dim tnNote As TreeNode
        Dim sFindNode As String

        sFindNode = String.Empty
        tnNote = Nothing

        Cursor.Current = Cursors.WaitCursor
        ' Passes the form handle to LockWindowUpdate before the search and 0 after it, with a wait
        ' cursor shown meanwhile.
        DatabaseHelper.LockWindowUpdate(Me.Handle.ToInt32)

        FullDrilling = False

        If Not tnNote Is Nothing Then
            tnNote.ImageKey = "unchecked"
            tnNote.SelectedImageKey = "unchecked"
        Else
            ' Expanding the domain fires AfterExpand, which loads its computers; without this the
            ' host key would not yet exist for Find below.
            Call FindAndExpand(sDomainName, False)
        End If

        ' vNode is the saved computer's key ("D" & domain & "\" & host). Find returns an array, and
        ' indexing (0) errors when nothing matches, which is skipped under On Error Resume Next.
        tvwUserListServers.Nodes.Find(Trim(vNode), True)(0).Checked = IIf(tvwUserListServers.Nodes.Find(Trim(vNode), True)(0).IsSelected = True, False, True)
        ' A simulated click puts the host under the hidden "dc" root and enables OK, just as a
        ' real click does.
        Call tvwUserListServers_NodeMouseClick(tvwUserListServers, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwUserListServers.Nodes.Find(Trim(vNode), True)(0), System.Windows.Forms.MouseButtons.None, 0, 0, 0))
        DatabaseHelper.LockWindowUpdate(0)
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Walks only the top-level siblings from the first node and acts on the first whose text
    ''' equals sAct, then stops. No match, or a name that exists only below the roots, leaves the
    ''' tree unchanged. An empty tree makes Nodes(0) raise an error, which the caller's On Error
    ''' Resume Next skips.
    ''' </summary>
    Private Sub FindAndExpand(ByRef sAct As String, Optional ByRef blnFullDrilling As Boolean = False)
        Dim blnSearchNode As Boolean
        Dim NP As TreeNode
        NP = tvwUserListServers.Nodes(0)

        blnSearchNode = True

        While blnSearchNode = True And Not NP Is Nothing
            If NP.Text = sAct Then
                If blnFullDrilling = False Then
                    NP.Expand()
                Else
                    ' With blnFullDrilling set, the node is toggled off and back on so it ends up
                    ' Checked, then clicked as if by the user instead of being expanded.
                    NP.Checked = False
                    NP.Checked = True
                    Call tvwUserListServers_NodeMouseClick(tvwUserListServers, New System.Windows.Forms.TreeNodeMouseClickEventArgs(NP, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
                End If
                blnSearchNode = False
            End If
            NP = NP.NextNode
        End While

    End Sub

End Class
End Namespace
