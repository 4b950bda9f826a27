' Implements a wizard page where the user chooses what to audit: either computers ticked in a
' domain tree (tvwEnterprise) or a saved scan profile picked from cboScanprofiles. The choice is
' stored on the shared UserProfileInfo. On first activation the tree gets one node per domain,
' each holding a 'torch' placeholder child. Expanding a domain replaces that placeholder with
' computers read from a hosts list, a database, or a directory-fed table. Every check change,
' whether from a click, a key or a programmatic replay, goes through tvwEnterprise_NodeMouseClick.
' That handler pushes check state down with SetChildNodes, re-evaluates ancestors with
' SetParentNode and keeps the selection counters. Save then turns the checked nodes tagged
' 'server' into domain\host entries.
Imports NTFSAuditorCommon
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports Pelvera.Office.Application.UI
Imports DomainTreeForms

Namespace NTFSAuditorDomainScanner
''' <summary>
''' The page offers Next and Cancel only. Validate gates leaving the page forward, and Deactivate
''' runs Validate again, so the profile is saved on the way out as well.
''' </summary>
Public Class ServerSelection

    Inherits FormView
    Implements IWizardViewTransition
    ''' <summary>
    ''' Shared across all instances. Each constructor adds a WeakReference to its own instance, so
    ''' this list never keeps a page alive by itself. Additions are serialized with SyncLock on the
    ''' list object.
    ''' </summary>
    Private Shared _children As New ArrayList

    ''' <summary>
    ''' Set on the first Activate, so the domain tree and profile contents are built only once.
    ''' CheckProfile does nothing until this is True.
    ''' </summary>
    Private mActivated As Boolean
    Private Const mClassName As String = "ServerSelectionView"
    Private mProfileName As String
    ''' <summary>
    ''' One-shot suppression flag. When it is True, the next tvwEnterprise_NodeMouseClick call
    ''' clears it and returns without touching any counter or check state. KeyDown and the replay
    ''' helpers reset it to False before they call the handler themselves.
    ''' </summary>
    Private IsNodeClicked As Boolean
    Private bllist As ListBox
    ''' <summary>
    ''' Created in LoadContents with the profile's application path, log file and user profile.
    ''' GetComputersInDomainex and HandlePreExpandedNodes pass it on to load computer lists, so
    ''' LoadContents must run before any domain is expanded through the hosts-list route.
    ''' </summary>
    Private objCOComputerListView As AuditDataUtility
    Dim SubSel As Short 'selection from subnodes of Domains or selection of Domain(s)
    Dim gblNSubSelcount As Short 'Global SubSelection count
    Dim gblNSelFromChild As Short 'sum of selections from children of Domains
    ''' <summary>
    ''' Counts checked descendants. A leaf click moves it by one, and a domain or group click moves
    ''' it by the number of nodes SetChildNodes actually changed. tvwEnterprise_NodeMouseClick
    ''' clamps it at zero.
    ''' </summary>
    Dim gblNSelCount As Short 'Global Selection count
    Dim gblNSelCountCopy As Short 'copy of the Global Selection count
    Private mobjUserProfileInfo As UserProfileInfo

    ''' <summary>
    ''' These five IWizardViewTransition answers are constants: Back and Finish are not offered,
    ''' Next and Cancel are, and no validation runs on Back.
    ''' </summary>
    Public ReadOnly Property SupportsBack() As Boolean Implements IWizardViewTransition.SupportsBack
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property SupportsCancel() As Boolean Implements IWizardViewTransition.SupportsCancel
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property SupportsFinish() As Boolean Implements IWizardViewTransition.SupportsFinish
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property SupportsNext() As Boolean Implements IWizardViewTransition.SupportsNext
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property ValidateOnBack() As Boolean Implements IWizardViewTransition.ValidateOnBack
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Each instance registers itself in the shared weak-reference list. It then stores the profile
    ''' object before InitializeComponent, so any handler raised while the designer sets up controls
    ''' can already read UserProfInfoObject.
    ''' </summary>
    Public Sub New(ByVal viewName As String, ByVal objUserInfo As UserProfileInfo)
        MyBase.New(viewName)

        ' SyncLock ensures that no other thread can execute the enclosed code at the same time
        '
        ' The garbage collector will finalize an instance of this object on its own thread.  
        ' Having the object on multiple threads could cause a deadlock without the SyncLock statement.
        SyncLock (_children)

            ' A WeakReference does not prevent the CLR from collecting the object
            _children.Add(New WeakReference(Me))

        End SyncLock

        UserProfInfoObject = objUserInfo
        'this call is required by the Windows Form Designer.
        InitializeComponent()


    End Sub
    ''' <summary>
    ''' Nearly every method in this class dereferences this object, including its error-logging
    ''' paths, so the constructor is expected to receive a non-null UserProfileInfo.
    ''' </summary>
    Public Property UserProfInfoObject() As UserProfileInfo

        Get

            Return mobjUserProfileInfo

        End Get

        Set(ByVal objProfileInfo As UserProfileInfo)

            mobjUserProfileInfo = objProfileInfo

        End Set

    End Property
    ''' <summary>
    ''' Rebuilds objTreeView from the profile's domain list, with window redraw locked and a wait
    ''' cursor. Any run-time error is logged and control resumes at LoadContinue, so the redraw lock
    ''' and cursor are restored on both the normal and the error path.
    ''' </summary>
    Private Sub LoadDomainsToTree(ByRef objTreeView As TreeView)
        On Error GoTo LoadErrHandler
        Dim lndex As Integer
        Dim lindex_end As Integer
        Dim strDomains As String
        Dim TNode As TreeNode
        Dim varDomain, varReturn

        varDomain = Nothing
        varReturn = Nothing

        TNode = Nothing


        Cursor.Current = Cursors.WaitCursor
        DomainScanFunctions.LockWindowUpdate(Me.Handle.ToInt32)
        objTreeView.Nodes.Clear()
        ' GetDomains fills varDomain with an array of names and varReturn with their count. With a
        ' count of 3 the loop visits indices 0, 1 and 2. With a count of 0, lindex_end is -1 and
        ' no node is added.
        If UserProfInfoObject.mobjUserProfile.GetDomains(varDomain, varReturn) Then
            If Not IsNothing(varDomain) Then
                lindex_end = varReturn - 1
                For lndex = 0 To lindex_end
                    strDomains = varDomain(lndex)
                    ' The key is lower-cased and the text upper-cased, so a domain 'Lab' gets key
                    ' 'lab' and shows as 'LAB'. The node starts with the 'unchecked' image.
                    TNode = objTreeView.Nodes.Add(LCase(strDomains), UCase(strDomains), "unchecked", "unchecked")
                    ' The placeholder child makes the domain expandable before any computer is
                    ' known. tvwEnterprise_AfterExpand recognises it by its 'torch' image key and
                    ' only then loads the real computers.
                    TNode.Nodes.Add("", "Searching for Computers...", "torch", "torch")
                Next
            End If

        End If

' Reached both by falling through and by Resume from the error handler. Passing 0 to
' LockWindowUpdate releases the lock taken at the start.
LoadContinue:
        DomainScanFunctions.LockWindowUpdate(0&)
        Cursor.Current = Cursors.Default
        If Not IsNothing(varDomain) Then
            varDomain = Nothing
        End If
        Exit Sub

' The error is logged only when the profile names a log file. The routine then carries on with
' cleanup instead of propagating the error.
LoadErrHandler:
        If Not DomainScanFunctions.ISEmpty(UserProfInfoObject.ErrorLogFileName) Then
            DomainScanFunctions.WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, mClassName, "LoadDomainsToTree", Nothing)
        End If
        Resume LoadContinue
    End Sub

    ''' <summary>
    ''' Replays an earlier tree state held in tvwHiddenSource. For each child of that tree's first
    ''' root, the node with the same Name is looked up in tvwEnterprise, its computers are loaded,
    ''' and HandlePreExpandedSubNodes re-applies the checks recorded beneath it. Node Names
    ''' therefore have to match between the two trees.
    ''' </summary>
    Private Sub HandlePreExpandedNodes()
        Dim oCheckNode As TreeNode = Nothing
        Dim oCompNode As TreeNode = Nothing
        Dim oNode As TreeNode = Nothing
        Dim sNodeName As String
        Dim nCount As Integer

        nCount = tvwHiddenSource.Nodes.Count
        If nCount > 0 Then


            ' Starts at the first child of the hidden tree's first root and moves through siblings
            ' with NextNode. Neither the root itself nor any later roots are matched.
            oNode = tvwHiddenSource.Nodes(0).FirstNode
            Do Until oNode Is Nothing
                sNodeName = oNode.Name
                ' GetTreeNode searches tvwEnterprise by node Name and returns the match through
                ' oCompNode, which is passed by reference.
                DomainScanFunctions.GetTreeNode(sNodeName, tvwEnterprise, oCompNode)

                If oCompNode IsNot Nothing Then

                    ' EnumerationMode BrowserService loads from the hosts list or database
                    ' named below. Any other value goes through LoadComputersToTreeForAD.
                    If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService Then

                        Dim nBackEndDatabase As Boolean

                        Dim strFoundResult As String


                        nBackEndDatabase = NTFSAuditorCommon.ADConnectionManager.BackEndDatabase
                        Dim strHostListFileName As String = "Hosts.lst"
                        ' IIf picks the data source. File mode uses Hosts.lst resolved against the
                        ' application path, and database mode uses a database name made of a fixed
                        ' prefix plus the local computer name. LoadContents and
                        ' GetComputersInDomainex use the same pair.
                        strFoundResult = IIf(nBackEndDatabase = False, mGlob.CurrentPath(strHostListFileName, True), "NTFSSecurityAuditor-" & My.Computer.Name)
                        DomainScanFunctions.LoadComputersToTree(strFoundResult, oCompNode, objCOComputerListView, tvwEnterprise, UserProfInfoObject.ErrorLogFileName, "SCPRUSER")
                    Else
                        DomainScanFunctions.LoadComputersToTreeForAD(oCompNode, tvwEnterprise, UserProfInfoObject.ErrorLogFileName, "SCPRUSER")
                    End If

                    ' Computers have to be in the tree first, because the sub-node replay looks
                    ' each one up by Name in tvwEnterprise.
                    HandlePreExpandedSubNodes(oCompNode)
                End If
                oNode = oNode.NextNode
            Loop

        End If


    End Sub

    ''' <summary>
    ''' Finds oNode's twin in tvwHiddenSource by Name. For each child of that twin, the matching
    ''' tvwEnterprise node is fed through the click handler, so counters and parent/child checks are
    ''' updated as if the user had clicked it. The handler reads the node's current Checked value;
    ''' it does not change that value itself.
    ''' </summary>
    Private Sub HandlePreExpandedSubNodes(ByRef oNode As TreeNode)
        Dim oCheckNode As TreeNode = Nothing
        Dim oSubNode As TreeNode
        Dim oCompNode As TreeNode = Nothing
        Dim sNodeName As String

        DomainScanFunctions.GetTreeNode(oNode.Name, tvwHiddenSource, oCheckNode)
        If Not oCheckNode Is Nothing Then
            If oCheckNode.GetNodeCount(False) > 0 Then

                oSubNode = oCheckNode.FirstNode
                Do Until oSubNode Is Nothing

                    sNodeName = oSubNode.Name
                    DomainScanFunctions.GetTreeNode(sNodeName, tvwEnterprise, oCompNode)
                    If Not oCompNode Is Nothing Then
                        ' A synthetic click: MouseButtons.None and zero coordinates.
                        ' tvwEnterprise_NodeMouseClick only reads eventArgs.Node, so button and
                        ' position do not matter.
                        Call tvwEnterprise_NodeMouseClick(tvwEnterprise, New TreeNodeMouseClickEventArgs(oCompNode, Windows.Forms.MouseButtons.None, 0, 0, 0))


                    End If
                    oSubNode = oSubNode.NextNode
                Loop
            End If
        End If

        Exit Sub

    End Sub

    ''' <summary>
    ''' The root node with the 'net' image is left alone. For a domain, the computers are loaded
    ''' only while its first child is still the 'torch' placeholder, so expanding an already-filled
    ''' domain again does no work. The form caption shows progress during the fill.
    ''' </summary>
    Public Sub tvwEnterprise_AfterExpand(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles tvwEnterprise.AfterExpand
        Dim Enumerate As Boolean = True
        Dim oCheckNode As TreeNode
        oCheckNode = eventArgs.Node


        If oCheckNode.ImageKey = "net" Then

        Else
            If oCheckNode.FirstNode.ImageKey = "torch" Then
                Me.Text = "Searching servers in '" & oCheckNode.Text & "' domain..."
                ' Enumerate is set True above, so computers are added with the 'unchecked' image
                ' and without the 'greencomputersel' selected image.
                If Enumerate = True Then

                    FillTreeWithComputersEX(tvwEnterprise, oCheckNode, False, "unchecked")
                Else
                    FillTreeWithComputersEX(tvwEnterprise, oCheckNode, True, "greencomputer")
                End If
                ' DoEvents lets pending paint and input messages run before the caption is
                ' cleared.
                Application.DoEvents()

                Me.Text = ""
                ' When the domain was already ticked before its computers existed, the click logic
                ' is re-run with the domain checked. SetChildNodes then ticks every newly added
                ' computer and the counters include them. IsNodeClicked is cleared first so the
                ' handler cannot be skipped.
                If oCheckNode.Checked = True Then
                    If oCheckNode.Checked = True Or Not oCheckNode.Checked Then
                        IsNodeClicked = False
                        oCheckNode.Checked = True
                        Call tvwEnterprise_NodeMouseClick(tvwEnterprise, New TreeNodeMouseClickEventArgs(oCheckNode, Windows.Forms.MouseButtons.None, 0, 0, 0))
                    End If
                End If

            End If
        End If


    End Sub
    ''' <summary>
    ''' Takes the form's window-redraw lock and releases it straight away.
    ''' </summary>
    Public Sub ManualExpand(ByVal Node As TreeNode)
        DomainScanFunctions.LockWindowUpdate(Me.Handle.ToInt32)

        DomainScanFunctions.LockWindowUpdate(0&)
    End Sub
    ''' <summary>
    ''' Keys go through the same bookkeeping as clicks. When IgnoreKeyboardInputForNodeSelection
    ''' returns True, the key is ignored and the flag is cleared again.
    ''' </summary>
    Private Sub tvwEnterprise_KeyDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles tvwEnterprise.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        ' KeyData keeps the modifier keys above the low 16 bits, so integer division by &H10000
        ' isolates them. Shift+A has KeyData &H10041, which gives 1; Control gives 2 and Alt gives
        ' 4.
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        IsNodeClicked = False
        If Not tvwEnterprise.SelectedNode Is Nothing Then

            ' Only runs when a node is selected. IgnoreKeyboardInputForNodeSelection decides from
            ' the key code alone whether the key should leave the selection bookkeeping untouched.
            IsNodeClicked = DomainScanFunctions.IgnoreKeyboardInputForNodeSelection(KeyCode)

            If IsNodeClicked = False Then
                KeyCode = 0
                ' Keys that are not ignored run the selected node through the same bookkeeping as
                ' a mouse click, using the node's current Checked value.
                Call tvwEnterprise_NodeMouseClick(tvwEnterprise, New TreeNodeMouseClickEventArgs(tvwEnterprise.SelectedNode, Windows.Forms.MouseButtons.None, 0, 0, 0))
            End If
            ' Cleared in both paths, so a True result for an ignored key cannot suppress the next
            ' real click.
            IsNodeClicked = False
        End If

    End Sub
    ''' <summary>
    ''' Does not toggle anything: it reads the node's current Checked state, so the TreeView or the
    ''' caller must already have changed it. A childless node under a parent counts as a leaf. Every
    ''' other node, including a childless top-level domain, is treated as a domain or group and
    ''' cascades its state downward.
    ''' </summary>
    Private Sub tvwEnterprise_NodeMouseClick(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwEnterprise.NodeMouseClick
        Dim lp As Short
        Dim snodeCheckState As CheckState
        Dim oCheck As TreeNode
        Dim lnCount As Short


        If IsNodeClicked = True Then
            IsNodeClicked = False
            GoTo CheckExit
        End If
        oCheck = eventArgs.Node


        If ((oCheck.GetNodeCount(False) = 0) And (Not oCheck.Parent Is Nothing)) Then 'Click on Subnodes
            ' Snapshot of the parent's state before SetParentNode, so the code below can tell
            ' whether this leaf completed or broke the parent's full selection.
            snodeCheckState = oCheck.Parent.Checked
            ' IIf yields +1 for a checked leaf and -1 for an unchecked one.
            gblNSelCount += IIf((oCheck.Checked = True), 1, -1)
            SetParentNode(oCheck)
            ' lp stays 0 unless the parent flipped. Example: a parent has three children and two
            ' are ticked; ticking the third makes SetParentNode tick the parent, so lp is 1 and
            ' gblNSubSelcount goes up by one.
            If snodeCheckState <> oCheck.Parent.Checked Then
                lp = IIf(oCheck.Parent.Checked, 1, -1)
                gblNSubSelcount += lp
            End If
        Else 'Click on Domains
            gblNSubSelcount += IIf((oCheck.Checked = True), 1, -1)
            ' SetChildNodes returns how many descendants really changed state, group nodes
            ' included. Ticking an untouched domain that holds Domain Controller(s) with 2 hosts
            ' and Workstation(s) with 3 hosts returns 7, so gblNSelCount rises by 7. Unticking it
            ' gives -7.
            lnCount = Me.SetChildNodes(oCheck, oCheck.Checked)
            lp = IIf(oCheck.Checked, 1, -1) * lnCount
            gblNSelCount += lp
        End If
        ' Snapshots taken before clamping, so these copies can keep a negative value for this
        ' call.
        gblNSelFromChild = gblNSubSelcount
        gblNSelCountCopy = gblNSelCount
        ' Counters are not allowed to stay below zero. A negative value resets it, together with
        ' SubSel, to zero.
        If (gblNSubSelcount < 0) Then
            gblNSubSelcount = 0
            SubSel = 0
        End If
        If (gblNSelCount < 0) Then
            gblNSelCount = 0
            SubSel = 0
        End If
        ' SubSel moves by ±1 for the clicked node plus lp. Ticking the domain above gives 1 + 7 =
        ' 8, and ticking a leaf that completes its parent gives 1 + 1 = 2.
        SubSel = SubSel + IIf(oCheck.Checked, 1, -1) + lp


        If (SubSel < 0) Then
            SubSel = 0
        End If

' Target of the early exit taken when IsNodeClicked suppresses a call.
CheckExit:

    End Sub
    ''' <summary>
    ''' No Handles clause is attached to this handler. It selects the clicked node and uses the
    ''' 'checked'/'unchecked' image keys to decide whether the node is a check-box node. It adjusts
    ''' only SubSel, by ±1 for a leaf or ±the SetChildNodes change count for a parent. On Error
    ''' Resume Next carries on past any failing statement.
    ''' </summary>
    Private Sub tvwEnterprise_NodeMouseClick1(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs)
        Dim lp As Short
        Dim oCheck As TreeNode
        Dim lnCount As Short


        oCheck = eventArgs.Node
        If IsNodeClicked = True Then
            IsNodeClicked = False
            Exit Sub
        End If
        On Error Resume Next
        tvwEnterprise.SelectedNode = oCheck
        If ((oCheck.ImageKey = "unchecked") Or (oCheck.ImageKey = "checked")) Then
            If (oCheck.GetNodeCount(False) = 0) Then
                SetParentNode(oCheck)
                If oCheck.Checked = True Then
                    SubSel = SubSel + 1
                Else
                    SubSel = SubSel - 1
                End If
            Else
                lnCount = Me.SetChildNodes(oCheck, oCheck.Checked)

                lp = lnCount
                If Not oCheck.Parent Is Nothing Then
                    SetParentNode(oCheck)
                End If

                If oCheck.Checked = True Then
                    SubSel = SubSel + lp
                Else
                    SubSel = SubSel - lp
                End If

            End If
        Else
            ' For nodes without a check image, 'greencomputer' resets SubSel to 1 and any other
            ' image decrements it.
            If (oCheck.ImageKey = "greencomputer") Then
                SubSel = 1
            Else
                SubSel = SubSel - 1
            End If
        End If
    End Sub

    'Change the check status of the child nodes
    Public Function SetChildNodes(ByRef ANode As TreeNode, ByRef blnCheck As Boolean) As Short
        Dim tnode As TreeNode
        Dim lpnode As TreeNode
        Dim subnode As TreeNode
        Dim lnCount As Short

        ' Walks at most three levels below ANode: children, grandchildren and great-grandchildren.
        ' Each node is set to blnCheck and counted only when its state actually changes, so
        ' re-applying the same state returns 0.
        tnode = ANode.FirstNode
        Do While Not tnode Is Nothing
            If (tnode.GetNodeCount(False) > 0) Then
                If (tnode.Checked = True) Or (tnode.Checked = False) Then
                    ' IIf(blnCheck, True, False) is just blnCheck, so a node is counted only when
                    ' its state differs from the target.
                    If (tnode.Checked <> IIf(blnCheck, True, False)) Then
                        lnCount = lnCount + 1
                    End If
                    tnode.Checked = IIf(blnCheck, True, False)
                End If
                lpnode = tnode.FirstNode
                Do While Not lpnode Is Nothing
                    If (lpnode.Checked = True) Or (lpnode.Checked = False) Then
                        If (lpnode.Checked <> IIf(blnCheck, True, False)) Then
                            lnCount = lnCount + 1
                        End If
                        lpnode.Checked = IIf(blnCheck, True, False)
                    End If
                    If (lpnode.GetNodeCount(False) > 0) Then
                        subnode = lpnode.FirstNode
                        Do While Not subnode Is Nothing
                            If (subnode.Checked = True) Or (subnode.Checked = False) Then
                                If (subnode.Checked <> IIf(blnCheck, True, False)) Then
                                    lnCount = lnCount + 1
                                End If
                                subnode.Checked = IIf(blnCheck, True, False)
                            End If
                            subnode = subnode.NextNode
                        Loop
                    Else
                        If (lpnode.Checked = True) Or (lpnode.Checked = False) Then
                            If (lpnode.Checked <> IIf(blnCheck, True, False)) Then
                                lnCount = lnCount + 1
                            End If
                            lpnode.Checked = IIf(blnCheck, True, False)
                        End If
                    End If
                    lpnode = lpnode.NextNode
                Loop
            Else
                If (tnode.Checked = True) Or (tnode.Checked = False) Then
                    If (tnode.Checked <> IIf(blnCheck, True, False)) Then
                        lnCount = lnCount + 1
                    End If
                    tnode.Checked = IIf(blnCheck, True, False)
                End If
            End If
            tnode = tnode.NextNode
        Loop
        ' Example: checking a domain whose five hosts are all already checked, under unchecked
        ' group nodes, returns only the number of groups that changed.
        SetChildNodes = lnCount
    End Function
    'Check the check status of the parent node
    Public Sub SetParentNode(ByRef ANode As TreeNode)
        ' Walks up from ANode's parent to the top-level node. Each ancestor becomes checked only
        ' when all of its direct children are checked, so unticking one host unticks its group
        ' and, in turn, the domain. A node without a parent returns at once.
        Dim lpnode As TreeNode
        If (ANode.Parent Is Nothing) Then
            Exit Sub
        End If
        If (ANode.Checked = True) And (Not ANode.Checked) Then
            Exit Sub
        End If
        lpnode = ANode.Parent
        Do While Not lpnode Is Nothing
            ' Example: a group has 3 children and 2 are checked; the counts differ, so the group
            ' is unchecked. The next ancestor up then sees that group unchecked as well.
            If lpnode.GetNodeCount(False) = GetChildSelCount(lpnode) Then
                lpnode.Checked = True
            Else
                lpnode.Checked = False
            End If
            lpnode = lpnode.Parent
        Loop
    End Sub
    ''' <summary>
    ''' Counts the checked direct children. Do ... Loop While runs the body before testing, so ANode
    ''' must have at least one child. SetParentNode only calls this on ancestors, which always have
    ''' one.
    ''' </summary>
    Public Function GetChildSelCount(ByRef ANode As TreeNode) As Short
        Dim tnode As TreeNode
        Dim lnCount As Short
        tnode = ANode.FirstNode
        Do
            If tnode.Checked = True Then
                lnCount = lnCount + 1
            End If
            tnode = tnode.NextNode
        Loop While Not tnode Is Nothing
        GetChildSelCount = lnCount
    End Function

    ''' <summary>
    ''' Image-based variant: sets the 'checked' or 'unchecked' image on every direct child of o,
    ''' following r. It does so only when the first child already uses one of those two images. o
    ''' must have at least one child.
    ''' </summary>
    Private Sub SetChildNodeCollection(ByRef o As TreeNode, ByVal r As Boolean)
        Dim n As TreeNode
        If Not o Is Nothing Then
            n = o.FirstNode()
            If n.ImageKey = "checked" Or n.ImageKey = "unchecked" Then
                Do While Not n Is Nothing
                    If r Then
                        n.ImageKey = "checked"
                        n.SelectedImageKey = "checked"
                    Else
                        n.ImageKey = "unchecked"
                        n.SelectedImageKey = "unchecked"

                    End If
                    n = n.NextNode()
                Loop


            End If
        End If
    End Sub

    Public Property ProfileName() As String

        Get
            Return mProfileName
        End Get

        Set(ByVal objProfileName As String)
            mProfileName = objProfileName
        End Set

    End Property

    ''' <summary>
    ''' Image-based counterpart of SetParentNode, one level only. The parent gets the 'checked'
    ''' image when every direct child shows 'checked', and 'unchecked' otherwise. A node without a
    ''' parent is left as it is.
    ''' </summary>
    Private Sub SetParentNodeCheckStatus(ByRef oNode As TreeNode)
        Dim nCount As Integer
        Dim nTotalSelCount As Integer
        Dim oSelNode As TreeNode = oNode.Parent

        If Not oSelNode Is Nothing Then


            nCount = CountSelectedSubNodes(oSelNode)
            nTotalSelCount = oSelNode.GetNodeCount(False)

            If nTotalSelCount = nCount Then
                oSelNode.ImageKey = "checked"
                oSelNode.SelectedImageKey = "checked"
            Else
                oSelNode.ImageKey = "unchecked"
                oSelNode.SelectedImageKey = "unchecked"

            End If
        End If
    End Sub
    ''' <summary>
    ''' Counts the direct children whose image key is 'checked'. Nothing gives 0. The Integer total
    ''' is returned as Short.
    ''' </summary>
    Private Function CountSelectedSubNodes(ByRef oNode As TreeNode) As Short
        Dim nSelCount As Integer = 0
        Dim oSubNode As TreeNode
        If Not oNode Is Nothing Then
            oSubNode = oNode.FirstNode
            Do Until oSubNode Is Nothing
                If oSubNode.ImageKey = "checked" Then
                    nSelCount += 1
                End If

                oSubNode = oSubNode.NextNode
            Loop
        End If
        CountSelectedSubNodes = nSelCount

    End Function
    ''' <summary>
    ''' On the first activation the tree is cleared and refilled with domains, then LoadContents
    ''' restores the saved selection or profile. The base activation runs on every call, followed by
    ''' CheckProfile, which re-selects the saved profile name.
    ''' </summary>
    Public Overrides Sub Activate()

        'Fill the tree with the list of domains on the first activation

        If Not mActivated Then
            mActivated = True

            Me.tvwEnterprise.Nodes.Clear()
            ' No root node and no forced clear: domains go straight to the top level with the
            ' 'unchecked' image. ABOnlyDomains False gives each domain a placeholder when the
            ' domains come from the user profile.
            FillTreeWithDomainsEX(Me.tvwEnterprise, False, False, "unchecked", False)
            ' Must run after the domains exist, because SelectServers inside it finds domain nodes
            ' by their text and expands them to reach saved hosts.
            Call LoadContents()


        End If

        MyBase.Activate()

        CheckProfile()


    End Sub
    ''' <summary>
    ''' Acts only after activation, in Create mode, for a scan-profile selection with the profile
    ''' option on and a non-empty combo. A saved name with no exact match raises a message box and a
    ''' log entry.
    ''' </summary>
    Public Sub CheckProfile()

        If mActivated Then


            If UserProfInfoObject.OperationMode = UserProfileInfo.Modes.Create Then
                If UserProfInfoObject.ScanProfileMode = UserProfileInfo.ProfileType.ScanProfile Then
                    If optSelectProfile.Checked Then

                        Dim nProfileIndex As Integer

                        If cboScanprofiles.Items.Count > 0 Then

                            ' FindStringExact matches the whole item text without regard to case
                            ' and returns -1 when nothing matches.
                            nProfileIndex = cboScanprofiles.FindStringExact(UserProfInfoObject.SelectedScanProfileName.ToString)

                            If nProfileIndex >= 0 Then
                                cboScanprofiles.SelectedIndex = nProfileIndex
                            Else

                                MessageBox.Show("The Profile" & Space(1) & "'" & UserProfInfoObject.SelectedScanProfileName & "' was not found.", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                DomainScanFunctions.WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, "The Profile" & Space(1) & "'" & UserProfInfoObject.SelectedScanProfileName & "' was not found.", mClassName, "Load", String.Empty)

                            End If
                        End If

                    End If
                End If
            End If


        End If

    End Sub
    ''' <summary>
    ''' Prepares objCOComputerListView from the profile and clears cached server rows when a store
    ''' already exists, so computer lists are read fresh. It then fills the profile combo. In Create
    ''' mode it either re-ticks the saved servers or selects the saved profile. IsNodeClicked is
    ''' reset first so the replayed clicks are not swallowed.
    ''' </summary>
    Public Sub LoadContents()
        Dim oCon As Object = Nothing
        IsNodeClicked = False
        Dim bln As Boolean = False
        Dim HostsFileName As String
        Dim ComputerTableName As String
        Dim nBackEendDatabase As Boolean
        ComputerTableName = String.Empty
        Me.objCOComputerListView = New AuditDataUtility
        objCOComputerListView.AppPath = UserProfInfoObject.AppPath
        objCOComputerListView.ErrorLogFileName = UserProfInfoObject.ErrorLogFileName
        objCOComputerListView.UserProfileObject = UserProfInfoObject.mobjUserProfile

        nBackEendDatabase = NTFSAuditorCommon.ADConnectionManager.BackEndDatabase()
        ' The Boolean backend flag compared with 0: False takes the file route (Hosts.lst and
        ' [tblServers]), True the database route ([SCPRCOMPtblServers]).
        If nBackEendDatabase = 0 Then
            HostsFileName = "Hosts.lst"
            ' Dir returns a zero-length name when no matching file exists; the system, read-only
            ' and hidden attributes let it also find a file carrying them. bln is True when
            ' Hosts.lst is missing. With the file present the length is above zero, so bln is
            ' False.
            bln = 0 = Len(Dir(mGlob.CurrentPath(HostsFileName, True), FileAttribute.System + FileAttribute.ReadOnly + FileAttribute.Hidden))
            ComputerTableName = "[tblServers]"
        Else
            ' Database route: bln is True when CheckSQLExistence reports that the database does
            ' not exist.
            bln = Not DomainScanFunctions.CheckSQLExistence("NTFSSecurityAuditor-" & My.Computer.Name, UserProfInfoObject.ErrorLogFileName)
            ComputerTableName = "[SCPRCOMPtblServers]"
        End If

        ' Runs only when the store exists. DeleteRecords is given the table name, the same
        ' file-or-database choice as elsewhere, and empty criteria.
        If bln = False Then
            HostsFileName = "Hosts.lst"
            objCOComputerListView.DeleteRecords(ComputerTableName, IIf(nBackEendDatabase = False, mGlob.CurrentPath(HostsFileName, True), "NTFSSecurityAuditor-" & My.Computer.Name), "")
        End If

        ' Fills cboScanprofiles before either branch below tries to select an entry in it.
        DomainScanFunctions.LoadSavedProfiles(cboScanprofiles, UserProfInfoObject.ErrorLogFileName, UserProfInfoObject.AppPath)


        If UserProfInfoObject.OperationMode = UserProfileInfo.Modes.Create Then

            ' Server mode: each saved domain\host key is located and ticked again through
            ' SelectServers.
            If UserProfInfoObject.ScanProfileMode = UserProfileInfo.ProfileType.Server Then
                SelectServers()
            ElseIf UserProfInfoObject.ScanProfileMode = UserProfileInfo.ProfileType.ScanProfile Then
                ' Profile mode with a saved name: the profile option is switched on and the name
                ' matched exactly. A missing name is logged and shown as a balloon on the combo,
                ' not as the message box CheckProfile uses.
                If Not String.IsNullOrEmpty(UserProfInfoObject.SelectedScanProfileName) Then
                    optSelectProfile.Checked = True
                    Dim nProfileIndex As Integer

                    If cboScanprofiles.Items.Count > 0 Then
                        nProfileIndex = cboScanprofiles.FindStringExact(UserProfInfoObject.SelectedScanProfileName.ToString)

                        If nProfileIndex >= 0 Then
                            cboScanprofiles.SelectedIndex = nProfileIndex

                        Else
                            DomainScanFunctions.WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, "The Profile" & Space(1) & "'" & UserProfInfoObject.SelectedScanProfileName & "'was not found.", mClassName, "Load", String.Empty)
                            DomainScanFunctions.ShowBaloonTooltip(info, "The Profile" & Space(1) & "'" & UserProfInfoObject.SelectedScanProfileName & "'was not found.", cboScanprofiles, "NTFS Security Auditor", ToolTipIcon.Warning)


                            DomainScanFunctions.ShowBaloonTooltip(info, "The Profile" & Space(1) & "'" & UserProfInfoObject.SelectedScanProfileName & "'was not found.", cboScanprofiles, "NTFS Security Auditor", ToolTipIcon.Warning)


                        End If
                    End If
                End If


            End If
        End If


    End Sub

    ''' <summary>
    ''' Add Domains is offered only when EnumerationMode is ActiveDirectory and the server
    ''' option is chosen. optServers_CheckedChanged keeps this in step afterwards.
    ''' </summary>
    Public Overrides Sub Load()

        If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory And optServers.Checked = True Then
            tspAdd.Visible = True
        Else
            tspAdd.Visible = False
        End If
        MyBase.Load()

    End Sub
    ''' <summary>
    ''' Server mode passes only when ServersSelected finds a ticked node below the top level; it
    ''' then saves and hides any balloon. Profile mode passes for any entry other than the
    ''' placeholder and does not save here. Leaving the Try without a Return, for example with
    ''' neither option on or after a logged exception, yields False.
    ''' </summary>
    Public Overrides Function Validate() As Boolean


        Try
            If optServers.Checked Then
                If ServersSelected(tvwEnterprise) Then
                    Save()
                    If info.Active Then
                        info.Hide(Me)
                    End If
                    Return True
                Else
                    MessageBox.Show("Select a domain/server", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return False
                End If

            ElseIf optSelectProfile.Checked Then
                ' With no item selected, SelectedItem is Nothing, so ToString throws. The Catch
                ' logs it and Validate returns False.
                If Not cboScanprofiles.SelectedItem.ToString = "--Select a Profile--" Then
                    If info.Active Then
                        info.Hide(Me)
                    End If

                    Return True
                Else

                    DomainScanFunctions.ShowBaloonTooltip(info, "Select a valid scan profile.", cboScanprofiles, "NTFS Security Auditor", ToolTipIcon.Info)
                    DomainScanFunctions.ShowBaloonTooltip(info, "Select a valid scan profile.", cboScanprofiles, "NTFS Security Auditor", ToolTipIcon.Info)
                    Return False
                End If
            End If


        Catch ex As Exception
            DomainScanFunctions.WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, mClassName, "Validate", String.Empty)

        Finally
            ' Runs on every call, whether validation passed or failed.
            IsDirty = True
        End Try


    End Function


    ''' <summary>
    ''' Returns True once any checked node that has a parent is found, searching depth first and
    ''' stopping at the first hit. A checked top-level domain alone does not count, nor does the
    ''' 'torch' placeholder child of an unexpanded domain, which SetChildNodes checks too.
    ''' </summary>
    Private Function ServersSelected(ByRef o As Object) As Boolean
        Dim r As Boolean = False
        ' o is late-bound, so o.nodes resolves at run time; the caller passes tvwEnterprise.
        For Each n As TreeNode In o.nodes

            If n.Checked And Not n.Parent Is Nothing And n.ImageKey <> "torch" Then
                r = True
                Exit For
            End If

            GetPresentNodes(n, r)

            If r = True Then
                Exit For
            End If
        Next
        Return r

    End Function
    ''' <summary>
    ''' Recursive, depth-first. Once rb is True the search stops descending and stops visiting
    ''' siblings, and a node that matches has its own children skipped.
    ''' </summary>
    Private Sub GetPresentNodes(ByVal Snode As TreeNode, ByRef rb As Boolean)
        Dim n As TreeNode

        If Snode.Checked And Not Snode.Parent Is Nothing And Snode.ImageKey <> "torch" Then
            rb = True
        Else

            For Each n In Snode.Nodes
                GetPresentNodes(n, rb)
                If rb = True Then
                    Exit For

                End If
            Next n
        End If


    End Sub


    ''' <summary>
    ''' Opens the scan-profile dialog in create-new mode. The text of the selected combo entry is
    ''' handed to it as ItemData. Nothing happens when the combo is empty or has no selection, and
    ''' errors are logged.
    ''' </summary>
    Private Sub CmdNewprofile_Click_1(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNewProfile.Click
        Dim ItemData As String = String.Empty
        Dim outProfileName As String = String.Empty

        Try
            If cboScanprofiles.Items.Count > 0 Then
                If cboScanprofiles.SelectedIndex >= 0 Then
                    ItemData = VB6.GetItemString(cboScanprofiles, cboScanprofiles.SelectedIndex)
                    Call DomainScanFunctions.InvokeScanProfileDialog(cboScanprofiles, ItemData, ScanProfile.ScanProfileCreationDispositionEnum.spDispositionCreateNew, outProfileName, UserProfInfoObject.AppPath, UserProfInfoObject.ErrorLogFileName, 1)
                End If
            End If


        Catch ex As Exception
            DomainScanFunctions.WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, mClassName, "CmdNewprofile_Click_1", String.Empty)
        End Try
    End Sub


    ''' <summary>
    ''' Like CmdNewprofile_Click_1, but in edit-existing mode, and it skips entries whose ItemData
    ''' is -1.
    ''' </summary>
    Private Sub cmdEditProfile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEditProfile.Click
        Dim ItemData As String = String.Empty
        Dim outProfileName As String = String.Empty
        Try
            If cboScanprofiles.Items.Count > 0 Then
                If cboScanprofiles.SelectedIndex >= 0 Then
                    If VB6.GetItemData(cboScanprofiles, cboScanprofiles.SelectedIndex) <> -1 Then
                        ItemData = VB6.GetItemString(cboScanprofiles, cboScanprofiles.SelectedIndex)
                        Call DomainScanFunctions.InvokeScanProfileDialog(cboScanprofiles, ItemData, ScanProfile.ScanProfileCreationDispositionEnum.spDispositionEditExisting, outProfileName, UserProfInfoObject.AppPath, UserProfInfoObject.ErrorLogFileName, 1)
                    End If
                End If
            End If
        Catch ex As Exception
            DomainScanFunctions.WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, mClassName, "cmdEditProfile_Click", String.Empty)
        End Try
    End Sub

    ''' <summary>
    ''' The Edit button is enabled for any entry except the '--Select a Profile--' placeholder. In
    ''' Edit mode every change is saved at once, so the profile always reflects the combo.
    ''' </summary>
    Private Sub cboScanprofiles_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboScanprofiles.SelectedIndexChanged
        Try

            If cboScanprofiles.Items.Count > 0 Then

                If cboScanprofiles.SelectedItem.ToString = "--Select a Profile--" Then
                    cmdEditProfile.Enabled = False


                Else
                    cmdEditProfile.Enabled = True
                End If
            End If


            If UserProfInfoObject.OperationMode = UserProfileInfo.Modes.Edit Then
                Save()
            End If


        Catch ex As Exception
            DomainScanFunctions.WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, mClassName, "cboScanprofiles_SelectedIndexChanged", String.Empty)
        End Try

    End Sub

    ''' <summary>
    ''' Handles both option buttons, so one switch raises it twice: once for the button turning off
    ''' and once for the button turning on. On Error Resume Next lets the remaining enable and
    ''' visibility updates run even when a step fails.
    ''' </summary>
    Private Sub optServers_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optServers.CheckedChanged, optSelectProfile.CheckedChanged


        On Error Resume Next

        If cboScanprofiles.Items.Count > 0 Then
            cboScanprofiles_SelectedIndexChanged(eventSender, eventArgs)
        End If

        Me.cboScanprofiles.Enabled = optSelectProfile.Checked
        ' Assigned after the combo handler above has run, so this line decides the final enabled
        ' state of the Edit button.
        Me.cmdEditProfile.Enabled = optSelectProfile.Checked
        Me.cmdNewProfile.Enabled = optSelectProfile.Checked

        Me.tvwEnterprise.Enabled = optServers.Checked

        ' The same rule Load applies: Add Domains shows only in ActiveDirectory mode with the
        ' server option on.
        If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory And optServers.Checked = True Then
            tspAdd.Visible = True
        Else
            tspAdd.Visible = False
        End If

        ' In Edit mode the profile is saved after each switch, which can happen twice per user
        ' action because both buttons raise this event.
        If UserProfInfoObject.OperationMode = UserProfileInfo.Modes.Edit Then
            Save()
        End If

    End Sub

    ''' <summary>
    ''' Visits every top-level node. A checked one is offered to the dictionary, and SearchSubNodes
    ''' then covers all descendants. A node can be offered more than once, but the ContainsKey test
    ''' keeps one entry per key. Errors are logged and whatever was collected so far stays in
    ''' Serverlist.
    ''' </summary>
    Public Sub GetSelectedServers(ByVal Serverlist As Dictionary(Of String, String))

        Dim HostName As String = String.Empty
        Dim strCollectionofAttsSelected As String() = Nothing
        Dim oNode As TreeNode

        Try
            For Each oNode In tvwEnterprise.Nodes
                If oNode.Checked Then
                    AddSelecetedPermisisonstoDictionary(oNode, Serverlist)
                End If
                SearchSubNodes(oNode, Serverlist)

            Next

        Catch ex As Exception
            DomainScanFunctions.WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, mClassName, "GetSelectedServers", String.Empty)
        End Try

    End Sub

    ''' <summary>
    ''' Only nodes tagged 'server' are added; domains, groups and placeholders are ignored. The key
    ''' is domain\host, with the domain taken from the grandparent, which matches the domain, group,
    ''' computer layout built by AddNodes. Example: DC1 under 'Domain Controller(s)' under LABDOMAIN
    ''' gives key 'LABDOMAIN\DC1' and value 'DC1'. In a flat domain, computer layout there is no
    ''' grandparent, and the domain is taken from the parent instead.
    ''' </summary>
    Public Sub AddSelecetedPermisisonstoDictionary(ByVal CurrentNode As TreeNode, ByRef SelectedComputers As Dictionary(Of String, String))

        Dim HostName As String = String.Empty
        Dim NodeType As String = String.Empty
        Dim Domainname As String = String.Empty

        Try


            NodeType = CurrentNode.Tag
            If String.Equals("server", NodeType, System.StringComparison.InvariantCultureIgnoreCase) Then
                HostName = CurrentNode.Text
                ' Assumes the node has a parent. Nodes added by AddNodes sit two levels down
                ' (domain, group, host) and take the grandparent. Hosts added directly under a
                ' domain take the parent.
                If CurrentNode.Parent.Parent IsNot Nothing Then
                    Domainname = CurrentNode.Parent.Parent.Text
                Else
                    Domainname = CurrentNode.Parent.Text
                End If
                If Not SelectedComputers.ContainsKey(Domainname & "\" & HostName) Then
                    SelectedComputers.Add(Domainname & "\" & HostName, HostName)
                End If
            End If


        Catch ex As Exception
            ' Logs through mGlob.WriteToLog, not the profile's log file. A failing node is skipped
            ' and the caller carries on.
            mGlob.WriteToLog(Err.Number, Err.Description, mClassName, "AddSelecetedPermisisonstoList")
        End Try


    End Sub
    ''' <summary>
    ''' Recursive walk. The node itself and each checked child are offered to the dictionary before
    ''' recursing, so a checked host is offered twice. The dictionary's ContainsKey test absorbs the
    ''' repeat.
    ''' </summary>
    Public Sub SearchSubNodes(ByRef PresentNode As TreeNode, ByRef SelectedComputers As Dictionary(Of String, String))
        Dim oNode As TreeNode
        Try
            If PresentNode.Checked Then
                Call AddSelecetedPermisisonstoDictionary(PresentNode, SelectedComputers)
            End If
            If PresentNode.Nodes.Count > 0 Then
                For Each oNode In PresentNode.Nodes
                    If oNode.Checked Then
                        Call AddSelecetedPermisisonstoDictionary(oNode, SelectedComputers)
                    End If
                    SearchSubNodes(oNode, SelectedComputers)

                Next
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, mClassName, "CollectSelectedPermissions")

        End Try

    End Sub


    ''' <summary>
    ''' Runs Validate and discards the result, so leaving the page saves the selection in server
    ''' mode and can still show its warning message or balloon.
    ''' </summary>
    Public Overrides Sub Deactivate()
        Try

            Me.Validate()


        Catch ex As Exception
            DomainScanFunctions.WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, mClassName, "GetSelectedServers", String.Empty)
        End Try

    End Sub

    ''' <summary>
    ''' Server mode rebuilds SelectedServers from the tree and records the Server profile type.
    ''' Profile mode fills SelectedServers from the chosen profile's computer list, which stays
    ''' empty for the placeholder entry, and records the profile name with the ScanProfile type.
    ''' Either way the dictionary is replaced, never merged.
    ''' </summary>
    Public Overrides Sub Save()

        Dim Serverlist As Dictionary(Of String, String)
        If optServers.Checked = True Then
            Serverlist = New Dictionary(Of String, String)
            Call GetSelectedServers(Serverlist)
            UserProfInfoObject.SelectedServers = Serverlist

            ' Server mode keeps no profile name.
            UserProfInfoObject.SelectedScanProfileName = String.Empty
            UserProfInfoObject.ScanProfileMode = IIf(optServers.Checked = True, UserProfileInfo.ProfileType.Server, UserProfileInfo.ProfileType.ScanProfile)
        Else
            Serverlist = New Dictionary(Of String, String)
            If Not cboScanprofiles.SelectedItem.ToString = "--Select a Profile--" Then
                DomainScanFunctions.GetComputerListView(cboScanprofiles.SelectedItem.ToString, Serverlist, UserProfInfoObject.AppPath, UserProfInfoObject.ErrorLogFileName)
            End If
            UserProfInfoObject.SelectedServers = Serverlist

            ' In this branch optServers is not checked, so the name always comes from the selected
            ' combo entry.
            UserProfInfoObject.SelectedScanProfileName = IIf(optServers.Checked = True, String.Empty, cboScanprofiles.SelectedItem.ToString)
            UserProfInfoObject.ScanProfileMode = IIf(optServers.Checked = True, UserProfileInfo.ProfileType.Server, UserProfileInfo.ProfileType.ScanProfile)
        End If


    End Sub


    ''' <summary>
    ''' Finds the first top-level node whose Text equals doName exactly, matching case, and stops
    ''' there. Without chkNode it only expands the node, which raises AfterExpand and loads its
    ''' computers. With chkNode it forces the node checked and runs the click logic. The tree must
    ''' have at least one node.
    ''' </summary>
    Private Sub CollapseTreeAfterServerSelection(ByRef doName As String, Optional ByRef chkNode As Boolean = False)

        Dim i As Boolean = True
        Dim ftNode As TreeNode = tvwEnterprise.Nodes(0)

        Do While i And Not ftNode Is Nothing

            If ftNode.Text = doName Then
                If Not chkNode Then

                    ' Expanding runs tvwEnterprise_AfterExpand, which fills the domain while its
                    ' placeholder is still present. SelectSelectedServers relies on this to find
                    ' host nodes.
                    ftNode.Expand()
                Else

                    ' Setting False and then True raises the check events even when the node was
                    ' already checked, and leaves it checked.
                    ftNode.Checked = False
                    ftNode.Checked = True

                    tvwEnterprise_NodeMouseClick(tvwEnterprise, New TreeNodeMouseClickEventArgs(ftNode, Windows.Forms.MouseButtons.None, 0, 0, 0))

                End If
                i = False
            End If
            ftNode = ftNode.NextNode
        Loop

    End Sub
    ''' <summary>
    ''' Each key has the domain\host form written by AddSelecetedPermisisonstoDictionary, for
    ''' example 'LAB\PC7'. Every key is handled by SelectSelectedServers, and any exception ends the
    ''' loop and is logged.
    ''' </summary>
    Public Sub SelectServers()
        Dim HostName As String
        Try


            If Not tvwEnterprise Is Nothing Then

                For Each HostName In UserProfInfoObject.SelectedServers.Keys
                    Call SelectSelectedServers(tvwEnterprise, HostName)

                Next
            End If
        Catch ex As Exception
            DomainScanFunctions.WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, mClassName, "SelectServers", String.Empty)
        End Try

    End Sub

    ''' <summary>
    ''' Always clears the tree and always takes domains from the user profile through
    ''' AddDomainNodes, whatever the enumeration mode. When a root is requested and added, it is
    ''' made bold, expanded and selected.
    ''' </summary>
    Public Sub FillTreeWithDomainsEXii(ByRef ATTreeView As TreeView, ByRef ABOnlyDomains As Boolean, Optional ByRef ABWithRoot As Boolean = True, Optional ByRef AStr_SelPict As String = "computers", Optional ByRef AB_Forced As Boolean = False)
        Dim rootNode As TreeNode = Nothing
        Cursor.Current = Cursors.WaitCursor
        ATTreeView.Refresh()
        DomainScanFunctions.LockWindowUpdate(ATTreeView.FindForm.Handle.ToInt32())
        Dim bAddRoot As Boolean
        bAddRoot = True 'Disabling Add Root Treeview node functionality
        ATTreeView.Nodes.Clear()
        If ABWithRoot Then
            If AddRootTreeNode(ATTreeView, "", rootNode, "net") Then
                ' Only the form named frmChooseComputers gets the plain 'Enterprise' root caption.
                If ATTreeView.FindForm.Name = "frmChooseComputers" Then
                    rootNode.Text = "Enterprise"
                End If
                rootNode.ForeColor = SystemColors.Highlight
                rootNode.NodeFont = New Font(Control.DefaultFont, FontStyle.Bold)
                With rootNode
                    .Text = .Text & vbNullString
                End With

            End If

        End If
        AddDomainNodes(ATTreeView, ABOnlyDomains, ABWithRoot, AStr_SelPict, AB_Forced)

        If ABWithRoot Then
            If rootNode IsNot Nothing Then
                rootNode.Expand()
                ATTreeView.SelectedNode = rootNode
            End If

        End If
        bAddRoot = False
        DomainScanFunctions.LockWindowUpdate(0&)
        Cursor.Current = Cursors.Default

    End Sub

    ''' <summary>
    ''' Same as FillTreeWithDomainsEX except that the tree is always cleared, so AB_Forced affects
    ''' only what is passed on to the domain loaders.
    ''' </summary>
    Public Sub FillTreeWithDomainsEX1(ByRef ATTreeView As TreeView, ByRef ABOnlyDomains As Boolean, Optional ByRef ABWithRoot As Boolean = True, Optional ByRef AStr_SelPict As String = "computers", Optional ByRef AB_Forced As Boolean = False)
        Dim rootNode As TreeNode = Nothing
        Cursor.Current = Cursors.WaitCursor
        ATTreeView.Refresh()
        DomainScanFunctions.LockWindowUpdate(ATTreeView.FindForm.Handle.ToInt32())
        at = True
        ATTreeView.Nodes.Clear()
        If ABWithRoot Then
            If AddRootTreeNode(ATTreeView, "", rootNode, "net") Then
                If ATTreeView.FindForm.Name = "frmChooseComputers" Then
                    rootNode.Text = "Enterprise"
                End If
                rootNode.ForeColor = SystemColors.Highlight
                rootNode.NodeFont = New Font(Control.DefaultFont, FontStyle.Bold)
                With rootNode
                    .Text = .Text & vbNullString
                End With

            End If

        End If
        ' BrowserService takes domains from the user profile, ActiveDirectory asks the directory,
        ' and any other mode adds no domains.
        If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService Then
            AddDomainNodes(ATTreeView, ABOnlyDomains, ABWithRoot, AStr_SelPict, AB_Forced)
        ElseIf ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then
            NTFSAuditorCommon.ADConnectionManager.GetADDomainsEX(ATTreeView, ABOnlyDomains, ABWithRoot, AStr_SelPict, AB_Forced)
        End If
        If ABWithRoot Then
            If rootNode IsNot Nothing Then
                rootNode.Expand()
                ATTreeView.SelectedNode = rootNode
            End If

        End If
        at = False
        DomainScanFunctions.LockWindowUpdate(0&)
        Cursor.Current = Cursors.Default


    End Sub
    ''' <summary>
    ''' Adds a top-level node captioned 'Enterprise - ' plus a title picked from the resource name,
    ''' compared without regard to case. For example, 'registrys' gives 'Enterprise - REGISTRY', and
    ''' an unlisted name such as 'Files' gives 'Enterprise - FILES'. Returns True only when a node
    ''' was added. Errors are logged, and False comes back with RootNodeReference set to Nothing.
    ''' </summary>
    Public Function AddRootTreeNode(ByRef objTreeview As Windows.Forms.TreeView, ByVal strInternalResourceName As String, ByRef RootNodeReference As TreeNode, Optional ByVal strNodeImage As String = "net") As Boolean
        On Error GoTo AddRootTreeNodeErrorHandler
        Dim bReturnValue As Boolean
        'If no root node is given the method will return FALSE

        RootNodeReference = Nothing
        bReturnValue = False

        'It will try to Add a Node to Treeview control specified
        If Not objTreeview Is Nothing And Not DomainScanFunctions.ISEmpty(Trim(strInternalResourceName)) Then
            If UCase(strInternalResourceName) = UCase("SystemInfos") Then
                RootNodeReference = objTreeview.Nodes.Add("", "Enterprise" & " - " & UCase("SystemInfo"), strNodeImage, strNodeImage)
            ElseIf UCase(strInternalResourceName) = UCase("Registrys") Then
                RootNodeReference = objTreeview.Nodes.Add("", "Enterprise" & " - " & UCase("Registry"), strNodeImage, strNodeImage)
            ElseIf UCase(strInternalResourceName) = UCase("Users") Then
                RootNodeReference = objTreeview.Nodes.Add("", "Enterprise" & " - " & UCase("Users and Groups"), strNodeImage, strNodeImage)
            ElseIf UCase(strInternalResourceName) = UCase("Resources") Then
                RootNodeReference = objTreeview.Nodes.Add("", "Enterprise" & " - " & UCase("Shares and Resources"), strNodeImage, strNodeImage)
            Else
                RootNodeReference = objTreeview.Nodes.Add("", "Enterprise" & " - " & UCase(strInternalResourceName), strNodeImage, strNodeImage)
            End If
            bReturnValue = True

        End If
AddRootTreeNodeContinue:
        AddRootTreeNode = bReturnValue

        Exit Function
AddRootTreeNodeErrorHandler:
        DomainScanFunctions.WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, mClassName, "AddRootTreeNode", String.Empty)
        bReturnValue = False
        Resume AddRootTreeNodeContinue
    End Function
    ''' <summary>
    ''' True while one of the fill methods holds the window-redraw lock; each fill sets it on entry
    ''' and clears it before unlocking.
    ''' </summary>
    Dim at As Boolean
    ''' <summary>
    ''' Adds one node per profile domain, under the first root node when ABWithRoot is set and at
    ''' the top level otherwise. That root must then already exist. Returns True whether or not any
    ''' domain was found.
    ''' </summary>
    Private Function AddDomainNodes(ByRef objTree As TreeView, ByRef ABOnlyDomains As Boolean, ByRef ABWithRoot As Boolean, ByRef AStr_SelPict As String, ByRef AB_Forced As Boolean) As Boolean

        Dim strDomains As String = String.Empty
        Dim lndex As Integer
        Dim lindex_end As Integer
        Dim returnVal As Boolean
        'Enumerate Current domain
        returnVal = True
        Dim subNode As TreeNode
        Dim varDomain As Object = Nothing
        Dim varReturn As Object = Nothing

        If UserProfInfoObject.mobjUserProfile.GetDomains(varDomain, varReturn) Then
            If Not IsNothing(varDomain) Then
                lindex_end = varReturn - 1
                For lndex = 0 To lindex_end
                    strDomains = varDomain(lndex)
                    If ABWithRoot Then
                        subNode = objTree.Nodes.Item(0).Nodes.Add("", strDomains, AStr_SelPict, AStr_SelPict)
                    Else
                        subNode = objTree.Nodes.Add("", strDomains, AStr_SelPict, AStr_SelPict)
                    End If
                    If Not ABOnlyDomains Then
                        ' The placeholder text must stay 'Searching computers...', because
                        ' GetComputersInDomainex removes a leftover first child only when it has
                        ' both this text and the 'torch' image.
                        subNode.Nodes.Add("", "Searching computers...", "torch", "torch")

                        If objTree.FindForm.Name = "frmChooseComputers" Then
                            ' Only frmChooseComputers gives domain nodes a 'D' + text Name.
                            ' Domains-only trees use the bare text as Name.
                            subNode.Name = "D" & subNode.Text
                        End If

                    Else
                        subNode.Name = subNode.Text
                    End If


                Next
            End If

        End If
        Return returnVal
    End Function


    ''' <summary>
    ''' Always reads computers from the hosts list or database through GetComputersInDomainex,
    ''' whatever the enumeration mode. The form is re-enabled and the redraw lock released at the
    ''' end.
    ''' </summary>
    Public Sub FillTreeWithComputersEXii(ByRef ATTreeView As TreeView, ByRef ANodeDomain As TreeNode, Optional ByRef ABWithSelectedPicture As Boolean = True, Optional ByRef AStr_SelPict As String = "greencomputer", Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True)
        Cursor.Current = Cursors.WaitCursor
        ATTreeView.Refresh()
        DomainScanFunctions.LockWindowUpdate(ATTreeView.FindForm.Handle.ToInt32())
        at = True
        GetComputersInDomainex(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)

        ATTreeView.FindForm().Enabled = True

        at = False
        DomainScanFunctions.LockWindowUpdate(0&)

        Cursor.Current = Cursors.Default

    End Sub
    ''' <summary>
    ''' EnumerationMode BrowserService reads the host list or database. ActiveDirectory goes through
    ''' directory binding and then reads the cached rows with AddNodes. Any other mode reads the
    ''' cached rows directly.
    ''' Drawing stays locked for the whole fill, and the form is re-enabled at the end.
    ''' </summary>
    Public Sub FillTreeWithComputersEX(ByRef ATTreeView As TreeView, ByRef ANodeDomain As TreeNode, Optional ByRef ABWithSelectedPicture As Boolean = True, Optional ByRef AStr_SelPict As String = "greencomputer", Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True)
        Dim blnShowBindStatus As Boolean = False
        Dim strDomainName As String = String.Empty
        Dim strUserName As String = String.Empty
        Dim strPassword As String = String.Empty
        Dim bIsLocalBind As Boolean = False
        Cursor.Current = Cursors.WaitCursor
        ATTreeView.Refresh()
        DomainScanFunctions.LockWindowUpdate(ATTreeView.FindForm.Handle.ToInt32())
        at = True
        If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService Then
            GetComputersInDomainex(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
        ElseIf ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then
            Dim sDomain As String = String.Empty
            Dim blnLocalBinding As Boolean = False
            Dim sTemp As String
            ' The domain name comes from the node's text when a domain node is given under root
            ' mode, and from AStr_DomainName otherwise. tvwEnterprise_AfterExpand uses the first
            ' route.
            If ABWithRoot And (ANodeDomain Is Nothing) = False Then
                sDomain = ANodeDomain.Text
            Else
                sDomain = AStr_DomainName
            End If
            ' With binding options available, the domain's credentials and binding kind are
            ' fetched. ShowStatusEnumeration then runs the 'enumerateex' pass with them before
            ' AddNodes reads the resulting rows.
            If NTFSAuditorCommon.ADConnectionManager.GetBindingOptions(sDomain, blnLocalBinding, Nothing) Then
                strUserName = String.Empty
                strPassword = String.Empty
                blnShowBindStatus = False
                NTFSAuditorCommon.ADConnectionManager.GetBindingCredentials(sDomain, strUserName, strPassword, bIsLocalBind)
                NTFSAuditorCommon.ADConnectionManager.IsLocalBinding = bIsLocalBind
                NTFSAuditorCommon.ADConnectionManager.ShowStatusEnumeration("enumerateex", strUserName, strPassword, NTFSAuditorCommon.ADConnectionManager.IsLocalBinding, ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                AddNodes(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
            Else
                sTemp = "tblADServers"
                ' Without binding options, Zap is called on tblADServers in ARKMain.lst with a
                ' filter for this domain before AddNodes reads the table.
                NTFSAuditorCommon.mGlob.Zap(sTemp, NTFSAuditorCommon.mGlob.CurrentPath(CStr("ARKMain.lst"), True), "[Domain Name]=" & DomainScanFunctions.Quotes(sDomain))
                AddNodes(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                ' AddNodes sets 'domainerror' only when it found no rows. In that case it left the
                ' placeholder in place, so FirstNode is that placeholder and can be relabelled as
                ' an error entry.
                If ANodeDomain.ImageKey = "domainerror" Then
                    ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                    ANodeDomain.ImageKey = "domainerror" 'enhance
                    ANodeDomain.FirstNode.ImageKey = "computererror"
                    ANodeDomain.FirstNode.SelectedImageKey = "computererror"
                End If
            End If

        Else
            AddNodes(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
            If ANodeDomain.ImageKey = "domainerror" Then
                ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                ANodeDomain.ImageKey = "domainerror" 'enhance
                ANodeDomain.FirstNode.ImageKey = "computererror"
                ANodeDomain.FirstNode.SelectedImageKey = "computererror"

            End If
        End If
        ATTreeView.FindForm().Enabled = True

        at = False
        DomainScanFunctions.LockWindowUpdate(0&)

        Cursor.Current = Cursors.Default

    End Sub

    ''' <summary>
    ''' Flat variant of AddNodes. Each host row for the domain becomes a direct child keyed 'D' +
    ''' domain + '\' + host, with no Domain Controller or Workstation grouping and no 'server' tag.
    ''' Without a root node, the whole tree is cleared and hosts become top-level nodes. Exceptions
    ''' only drop the object references.
    ''' </summary>
    Public Sub AddNodes_temp(ByRef ATree As TreeView, ByRef ANodeDomain As TreeNode, ByRef ABWithSelectedPicture As Boolean, ByRef AStr_SelPict As String, Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True)
        Dim bl As Boolean = False
        Dim Srns As Short
        Dim cn = New Object
        Dim oRst As Object = Nothing
        Dim n As TreeNode
        Dim TableRow As Object
        Dim DC As Boolean = False
        Dim L_DoWork As Boolean = False
        Dim strSQL As String
        Dim strDomainName As String = String.Empty
        bl = False
        L_DoWork = False
        Try


            If ABWithRoot And ANodeDomain IsNot Nothing Then
                strDomainName = ANodeDomain.Text
            Else
                strDomainName = AStr_DomainName
            End If

            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase() = 0 Then
                cn = CreateObject("ADODB.Connection")
                oRst = CreateObject("ADODB.Recordset")
                bl = mGlob.OpenConnection(cn, mGlob.CurrentPath("ARKMain.lst", True))
            Else
                bl = NTFSAuditorCommon.mGlob.OpenDBConnectionEx(cn, "NTFSSecurityAuditor-" & My.Computer.Name)
            End If

            If bl = True Then

                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    ' Single quotes in the domain name are doubled before being embedded in the
                    ' SQL literal, so a domain A'B is queried as 'A''B'.
                    L_DoWork = mGlob.OpenRecordSet(oRst, "Select * from tblADServers where [Domain Name]='" & Replace(strDomainName, "'", "''") & "'", cn, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly, mGlob.CursorLocationEnum.adUseServer)
                Else
                    L_DoWork = NTFSAuditorCommon.mGlob.OpenRecordsetEx(cn, oRst, "Select * from [MainDBtblADServers] where [Domain Name]='" & Replace(strDomainName, "'", "''") & "'")
                End If

                If L_DoWork = True Then
                    Srns = 0
                    If ABWithRoot And ANodeDomain IsNot Nothing Then
                        If oRst.EOF Then
                            ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                            ANodeDomain.ImageKey = "domainerror" 'enhance
                            ANodeDomain.FirstNode.ImageKey = "computererror"
                            ANodeDomain.FirstNode.SelectedImageKey = "computererror"
                        Else
                            ' The first child, the placeholder, is removed only when at least one
                            ' row exists. With no rows it stays as the error marker.
                            ANodeDomain.Nodes.Item(0).Remove()
                            While Not oRst.EOF
                                n = ANodeDomain.Nodes.Add("D" & ANodeDomain.Text & "\" & oRst.Item("Host Name").value, oRst.Item("Host Name").value, AStr_SelPict, AStr_SelPict)
                                If ABWithSelectedPicture Then
                                    n.SelectedImageKey = "greencomputersel"
                                End If
                                oRst.MoveNext()
                            End While
                        End If
                    Else
                        ATree.Nodes.Clear()
                        If oRst.EOF Then
                            ATree.Nodes.Add("", "No Servers/Workstations found", "domainerror")
                        Else
                            While Not oRst.EOF
                                n = ATree.Nodes.Add("D" & strDomainName & "\" & oRst.Item("Host Name").Value, oRst.Item("Host Name").Value, AStr_SelPict, AStr_SelPict)
                                If ABWithSelectedPicture Then
                                    n.SelectedImageKey = "greencomputersel"
                                End If
                                oRst.MoveNext()
                            End While
                        End If

                    End If


                End If

                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase() = 0 Then
                    DC = True
                    mGlob.CloseRecordset(oRst, DC)
                Else
                    NTFSAuditorCommon.mGlob.CloseRecordsetEx(oRst)
                End If

            End If

            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(cn)
            Else
                NTFSAuditorCommon.mGlob.CloseDBConnectionEx(cn)
            End If

            Exit Sub

        Catch ex As Exception
            If Not cn Is Nothing Then
                cn = Nothing
            End If
            If Not oRst Is Nothing Then
                oRst = Nothing
            End If

        Finally


        End Try


    End Sub
    ''' <summary>
    ''' Reads the cached directory rows for one domain and files each host under a group node:
    ''' 'Domain Controller(s)' with key DC when Server Type is exactly 'DC', and 'Workstation(s)'
    ''' with key WKC for any other value. Example: rows (DC1, DC) and (PC7, other) in LAB give LAB
    ''' &gt; Domain Controller(s) &gt; DC1 and LAB &gt; Workstation(s) &gt; PC7, keyed 'DLAB\DC1'
    ''' and 'DLAB\PC7'.
    ''' </summary>
    Public Sub AddNodes(ByRef ATree As TreeView, ByRef ANodeDomain As TreeNode, ByRef ABWithSelectedPicture As Boolean, ByRef AStr_SelPict As String, Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True)
        Dim bl As Boolean = False
        Dim Srns As Short
        Dim cn = New Object
        Dim oRst As Object = Nothing
        Dim n As TreeNode
        Dim TableRow As Object
        Dim DC As Boolean = False
        Dim L_DoWork As Boolean = False
        Dim strSQL As String
        Dim strDomainName As String = String.Empty
        bl = False
        L_DoWork = False
        Dim sTemp As String
        Dim strValue As String
        Dim newkey As TreeNode
        Try


            If ABWithRoot And ANodeDomain IsNot Nothing Then
                strDomainName = ANodeDomain.Text
            Else
                strDomainName = AStr_DomainName
            End If

            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase() = 0 Then
                cn = CreateObject("ADODB.Connection")
                oRst = CreateObject("ADODB.Recordset")
                sTemp = "ARKMain.lst"
                bl = mGlob.OpenConnection(cn, mGlob.CurrentPath(sTemp, True))
            Else
                bl = NTFSAuditorCommon.mGlob.OpenDBConnectionEx(cn, "NTFSSecurityAuditor-" & My.Computer.Name)
            End If

            If bl = True Then

                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    L_DoWork = mGlob.OpenRecordSet(oRst, "Select * from tblADServers where [Domain Name]='" & Replace(strDomainName, "'", "''") & "'", cn, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly, mGlob.CursorLocationEnum.adUseServer)
                Else
                    L_DoWork = NTFSAuditorCommon.mGlob.OpenRecordsetEx(cn, oRst, "Select * from [MainDBtblADServers] where [Domain Name]='" & Replace(strDomainName, "'", "''") & "'")
                End If


                If L_DoWork = True Then
                    Srns = 0
                    If ABWithRoot And ANodeDomain IsNot Nothing Then
                        If oRst.EOF Then
                            ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                            ANodeDomain.ImageKey = "domainerror" 'enhance
                            ANodeDomain.FirstNode.ImageKey = "computererror"
                            ANodeDomain.FirstNode.SelectedImageKey = "computererror"
                        Else
                            ANodeDomain.Nodes.Item(0).Remove()
                            While Not oRst.EOF
                                ' The comparison is exact and case-sensitive, so 'dc' or a blank
                                ' type goes to Workstation(s).
                                strValue = oRst.Item("Server Type").value.ToString
                                If strValue = "DC" Then
                                    If Not ANodeDomain.Nodes.ContainsKey("DC") Then
                                        newkey = ANodeDomain.Nodes.Add("DC", "Domain Controller(s)")
                                    End If
                                    ' The key test skips repeated rows for the same host. The
                                    ' group nodes themselves get no image key and no 'server' tag,
                                    ' so they are never saved as computers.
                                    If Not ANodeDomain.Nodes.Item("DC").Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & oRst.Item("Host Name").value) Then
                                        n = ANodeDomain.Nodes.Item("DC").Nodes.Add("D" & ANodeDomain.Text & "\" & oRst.Item("Host Name").value, oRst.Item("Host Name").value, AStr_SelPict, AStr_SelPict)
                                        ' The 'server' tag is what
                                        ' AddSelecetedPermisisonstoDictionary looks for when
                                        ' collecting the selection.
                                        n.Tag = "server"
                                        If ABWithSelectedPicture Then
                                            n.SelectedImageKey = "greencomputersel"
                                        End If
                                    End If
                                Else
                                    If Not ANodeDomain.Nodes.ContainsKey("WKC") Then
                                        newkey = ANodeDomain.Nodes.Add("WKC", "Workstation(s)")
                                    End If
                                    If Not ANodeDomain.Nodes.Item("WKC").Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & oRst.Item("Host Name").value) Then
                                        n = ANodeDomain.Nodes.Item("WKC").Nodes.Add("D" & ANodeDomain.Text & "\" & oRst.Item("Host Name").value, oRst.Item("Host Name").value, AStr_SelPict, AStr_SelPict)
                                        n.Tag = "server"
                                        If ABWithSelectedPicture Then
                                            n.SelectedImageKey = "greencomputersel"
                                        End If
                                    End If
                                End If
                                oRst.MoveNext()
                            End While
                        End If
                    Else
                        ' Without a root node, the tree is cleared first. When no rows come back,
                        ' a single 'No Servers/Workstations found' node is left.
                        ATree.Nodes.Clear()
                        If oRst.EOF Then
                            ATree.Nodes.Add("", "No Servers/Workstations found", "domainerror")
                        Else
                            While Not oRst.EOF
                                strValue = oRst.Item("Server Type").value.ToString
                                If strValue = "DC" Then
                                    If Not ANodeDomain.Nodes.ContainsKey("DC") Then
                                        newkey = ANodeDomain.Nodes.Add("DC", "Domain Controller(s)")
                                    End If
                                    If Not ANodeDomain.Nodes.Item("DC").Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & oRst.Item("Host Name").value) Then
                                        n = ANodeDomain.Nodes.Item("DC").Nodes.Add("D" & ANodeDomain.Text & "\" & oRst.Item("Host Name").value, oRst.Item("Host Name").value, AStr_SelPict, AStr_SelPict)
                                        n.Tag = "server"
                                        If ABWithSelectedPicture Then
                                            n.SelectedImageKey = "greencomputersel"
                                        End If
                                    End If
                                Else
                                    If Not ANodeDomain.Nodes.ContainsKey("WKC") Then
                                        newkey = ANodeDomain.Nodes.Add("WKC", "Workstation(s)")
                                    End If
                                    If Not ANodeDomain.Nodes.Item("WKC").Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & oRst.Item("Host Name").value) Then
                                        n = ANodeDomain.Nodes.Item("WKC").Nodes.Add("D" & ANodeDomain.Text & "\" & oRst.Item("Host Name").value, oRst.Item("Host Name").value, AStr_SelPict, AStr_SelPict)
                                        n.Tag = "server"
                                        If ABWithSelectedPicture Then
                                            n.SelectedImageKey = "greencomputersel"
                                        End If
                                    End If
                                End If
                                oRst.MoveNext()
                            End While
                        End If

                    End If


                End If

                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase() = 0 Then
                    DC = True
                    mGlob.CloseRecordset(oRst, DC)
                Else
                    NTFSAuditorCommon.mGlob.CloseRecordsetEx(oRst)
                End If

            End If

            ' The connection is closed whether or not the recordset opened. The file or database
            ' choice is made again here with the same backend setting.
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(cn)
            Else
                NTFSAuditorCommon.mGlob.CloseDBConnectionEx(cn)
            End If

            Exit Sub

        Catch ex As Exception
            ' On an exception, the recordset and connection are closed together before the
            ' references are dropped.
            mGlob.CloseRecordsetAndConnection(oRst, cn)
            If Not cn Is Nothing Then
                cn = Nothing
            End If
            If Not oRst Is Nothing Then
                oRst = Nothing
            End If

        Finally


        End Try


    End Sub
    ''' <summary>
    ''' Asks objCOComputerListView to gather the domain's computers into the hosts file or database,
    ''' then reads back the Host Name values for that domain. Each host becomes a child keyed 'D' +
    ''' domain + '\' + host and tagged 'server'. The return value is set True at the start and not
    ''' changed afterwards.
    ''' </summary>
    Private Function GetComputersInDomainex(ByRef myTree As TreeView, ByRef myDoNode As TreeNode, ByRef myWithSelectedPicture As Boolean, ByRef myStr_SelPict As String, Optional ByRef myStr_DomainName As String = "", Optional ByRef myWithRoot As Boolean = True) As Boolean
        On Error GoTo ByMeErrorHandler

        Dim ln_Srns As Short
        Dim myDatabase = New Object
        Dim myRst = New Object
        Dim myn As TreeNode
        Dim myL_DoWork As Boolean
        Dim bConOpen As Boolean = False
        Dim bRstOpen As Boolean = False
        Dim mystrDomainName As String = String.Empty
        GetComputersInDomainex = True
        myL_DoWork = False

        If myWithRoot And myDoNode IsNot Nothing Then
            mystrDomainName = myDoNode.Text
        Else
            mystrDomainName = myStr_DomainName
        End If
        If objCOComputerListView.GetComputerListForUserProfile(IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, mGlob.CurrentPath("Hosts.lst", True), "NTFSSecurityAuditor-" & My.Computer.Name), mystrDomainName) Then
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase() = 0 Then
                myL_DoWork = objCOComputerListView.OpenConnection(myDatabase, mGlob.CurrentPath("Hosts.lst", True))
            Else
                myL_DoWork = NTFSAuditorCommon.mGlob.OpenDBConnectionEx(myDatabase, "NTFSSecurityAuditor-" & My.Computer.Name)
            End If
            ' bConOpen and bRstOpen record what actually opened, so the exit block closes only
            ' those, even when an error handler jumped there.
            bConOpen = myL_DoWork


            If myL_DoWork = True Then
                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    ' Quotes wraps the domain name as a SQL literal for the [Domain Name] filter.
                    myL_DoWork = objCOComputerListView.OpenRecordSet(myRst, "SELECT [Host Name] FROM [tblServers] WHERE [Domain Name]=" & DomainScanFunctions.Quotes(mystrDomainName), myDatabase, ScanConstants.CursorTypeEnum.adOpenForwardOnly, ScanConstants.LockTypeEnum.adLockReadOnly, ScanConstants.CursorLocationEnum.adUseServer)
                Else
                    myL_DoWork = mGlob.OpenRecordsetEx(myDatabase, myRst, "SELECT [Host Name] FROM [SCPRCOMPtblServers] WHERE [Domain Name]=" & DomainScanFunctions.Quotes(mystrDomainName))
                End If
                bRstOpen = myL_DoWork
                If myL_DoWork = True Then
                    ln_Srns = 0

                    If myWithRoot And myDoNode IsNot Nothing Then
                        If myRst.EOF Then
                            myDoNode.FirstNode.Text = "No Servers/Workstations found"
                            myDoNode.ImageKey = "domainerror" 'enhance
                            myDoNode.FirstNode.ImageKey = "computererror"
                            myDoNode.FirstNode.SelectedImageKey = "computererror"
                        Else
                            myDoNode.Nodes.Item(0).Remove()
                            While Not myRst.EOF
                                myn = myDoNode.Nodes.Add("D" & myDoNode.Text & "\" & myRst.Item("Host Name").value, myRst.Item("Host Name").value, myStr_SelPict, myStr_SelPict)
                                ' New hosts start checked only when the image key passed in is
                                ' 'checked'. tvwEnterprise_AfterExpand passes 'unchecked', so they
                                ' start unticked and the parent-click replay ticks them.
                                myn.Checked = IIf(myStr_SelPict = "checked", True, False)

                                myn.Tag = "server"
                                If myWithSelectedPicture Then
                                    myn.SelectedImageKey = "greencomputersel"
                                End If
                                myRst.MoveNext()
                            End While
                        End If
                    Else
                        myTree.Nodes.Clear()
                        If myRst.EOF Then
                            myTree.Nodes.Add("", "No Servers/Workstations found", "domainerror")
                        Else
                            While Not myRst.EOF
                                myn = myTree.Nodes.Add("D" & mystrDomainName & "\" & myRst.Item("Host Name").Value, myRst.Item("Host Name").Value, myStr_SelPict, myStr_SelPict)
                                myn.Checked = IIf(myStr_SelPict = "checked", True, False)

                                myn.Tag = "server"
                                If myWithSelectedPicture Then
                                    myn.SelectedImageKey = "greencomputersel"
                                End If

                                myRst.MoveNext()
                            End While
                        End If

                    End If

                End If

            End If


        End If
        If myWithRoot And myDoNode IsNot Nothing Then
            ' A placeholder still reading 'Searching computers...' means no host was added and no
            ' error text was set, for example when gathering the list failed. It is removed so the
            ' domain does not keep a stale placeholder. The relabelled 'No Servers/Workstations
            ' found' child stays.
            If myDoNode.Nodes.Item(0).Text = "Searching computers..." And myDoNode.Nodes.Item(0).ImageKey = "torch" Then
                myDoNode.Nodes.Item(0).Remove()
            End If
        End If
GetComputersInDomainexExit:
        ' Cleanup ignores errors, so a failing recordset close cannot stop the connection from
        ' being closed.
        On Error Resume Next
        If bRstOpen Then
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase() = 0 Then
                mGlob.CloseRecordset(myRst, True)
            Else
                NTFSAuditorCommon.mGlob.CloseRecordsetEx(myRst)
            End If
        End If
        If bConOpen Then
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase() = 0 Then
                mGlob.CloseConnection(myDatabase)
            Else
                NTFSAuditorCommon.mGlob.CloseDBConnectionEx(myDatabase)
            End If
        End If

        Exit Function

' Logs with the literal class label 'Server Selection' and then resumes at the cleanup block.
ByMeErrorHandler:
        DomainScanFunctions.WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, "Server Selection", "GetComputersInDomainex", String.Empty)
        Resume GetComputersInDomainexExit

    End Function
    ''' <summary>
    ''' DoName is a domain\host key such as 'LAB\PC7'. n is Nothing, so the Else branch runs: InStr
    ''' finds the backslash at 4, Mid takes 'LAB', and that domain is expanded to load its hosts.
    ''' The host node keyed 'DLAB\PC7' is then found at any depth, its Checked value is inverted,
    ''' and the click logic runs on it.
    ''' </summary>
    Private Sub SelectSelectedServers(ByRef lObj As Object, ByRef DoName As String)
        On Error Resume Next
        Dim n As TreeNode = Nothing
        Cursor.Current = Cursors.WaitCursor
        Dim lp = Me.Handle()
        DomainScanFunctions.LockWindowUpdate(lp.ToInt32)
        IsNodeClicked = False


        If Not n Is Nothing Then
            n.ImageKey = "unchecked"
            n.SelectedImageKey = "unchecked"
        Else
            ' Only the text before the first backslash is used, and it must equal the domain
            ' node's Text exactly.
            Call CollapseTreeAfterServerSelection(Mid(DoName, 1, (InStr(DoName, "\", CompareMethod.Binary)) - 1))

        End If
        ' Inverts the current state rather than forcing True, so a host that is already checked
        ' ends up unchecked. With On Error Resume Next, a key with no matching node makes the
        ' indexing fail and the statement is skipped.
        Me.tvwEnterprise.Nodes.Find(Trim("D" & DoName), True)(0).Checked = IIf(Me.tvwEnterprise.Nodes.Find(Trim("D" & DoName), True)(0).Checked = True, False, True)
        tvwEnterprise_NodeMouseClick(tvwEnterprise, New TreeNodeMouseClickEventArgs(tvwEnterprise.Nodes.Find(Trim("D" & DoName), True)(0), Windows.Forms.MouseButtons.None, 0, 0, 0))

        DomainScanFunctions.LockWindowUpdate(0&)

        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' This button is hidden in the designer. In ActiveDirectory mode, it refreshes the
    ''' domains after a successful forest enumeration, without clearing the tree first.
    ''' </summary>
    Private Sub cmdNewDirectoryContext_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNewContext.Click
        Try
            If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then
                Dim rc As Boolean = ADConnectionManager.EnumerateDomainsInForest()
                If rc = True Then
                    FillTreeWithDomainsEX(Me.tvwEnterprise, False, False, "unchecked", False)
                End If

            End If
        Catch ex As Exception
            If Not DomainScanFunctions.ISEmpty(UserProfInfoObject.ErrorLogFileName) Then
                DomainScanFunctions.WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, mClassName, "cmdNewDirectoryContext_Click", Nothing)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' No Handles clause is attached here. The body is the same as tspAdd_Click, which is the
    ''' handler wired to tspAdd.
    ''' </summary>
    Private Sub tsbAdd_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try
            If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then
                Dim a As Boolean = False
                ADConnectionManager.GetBindingOptions(String.Empty, a, Nothing)
                FillTreeWithDomainsEX(Me.tvwEnterprise, False, False, "unchecked", False)
            End If
        Catch ex As Exception
            If Not DomainScanFunctions.ISEmpty(UserProfInfoObject.ErrorLogFileName) Then
                DomainScanFunctions.WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, mClassName, "tsbAdd_Click", Nothing)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Clears the tree only when AB_Forced is set; otherwise domain nodes are appended to what is
    ''' already there. EnumerationMode BrowserService lists domains from the user profile, and
    ''' ActiveDirectory lists them from the directory.
    ''' </summary>
    Public Sub FillTreeWithDomainsEX(ByRef ATTreeView As TreeView, ByRef ABOnlyDomains As Boolean, Optional ByRef ABWithRoot As Boolean = True, Optional ByRef AStr_SelPict As String = "computers", Optional ByRef AB_Forced As Boolean = False)
        Dim rootNode As TreeNode = Nothing
        Cursor.Current = Cursors.WaitCursor
        ATTreeView.Refresh()
        DomainScanFunctions.LockWindowUpdate(ATTreeView.FindForm.Handle.ToInt32())
        at = True
        ' Activate and the Add handlers pass False, so existing domain nodes stay; Activate clears
        ' the tree itself just before its call.
        If AB_Forced Then
            ATTreeView.Nodes.Clear()
        End If
        If ABWithRoot Then
            If AddRootTreeNode(ATTreeView, "", rootNode, "net") Then
                If ATTreeView.FindForm.Name = "frmChooseComputers" Then
                    rootNode.Text = "Enterprise"
                End If
                rootNode.ForeColor = SystemColors.Highlight
                rootNode.NodeFont = New Font(Control.DefaultFont, FontStyle.Bold)
                With rootNode
                    .Text = .Text & vbNullString
                End With

            End If

        End If
        If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService Then
            AddDomainNodes(ATTreeView, ABOnlyDomains, ABWithRoot, AStr_SelPict, AB_Forced)
        ElseIf ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then
            ' In ActiveDirectory mode the directory-side loader receives the same tree and
            ' options, AB_Forced included.
            NTFSAuditorCommon.ADConnectionManager.GetADDomainsEX(ATTreeView, ABOnlyDomains, ABWithRoot, AStr_SelPict, AB_Forced)
        End If
        If ABWithRoot Then
            If rootNode IsNot Nothing Then
                rootNode.Expand()
                ATTreeView.SelectedNode = rootNode
            End If

        End If
        at = False
        DomainScanFunctions.LockWindowUpdate(0&)
        Cursor.Current = Cursors.Default

    End Sub

    ''' <summary>
    ''' In ActiveDirectory mode, calls GetBindingOptions with no domain, then refills the domains.
    ''' Existing nodes are kept because AB_Forced is False.
    ''' </summary>
    Private Sub tspAdd_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tspAdd.Click
        Try
            If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then
                Dim a As Boolean = False
                ' The binding options are requested with an empty domain and the result is
                ' discarded; the refill happens whatever it returns.
                ADConnectionManager.GetBindingOptions(String.Empty, a, Nothing)
                FillTreeWithDomainsEX(Me.tvwEnterprise, False, False, "unchecked", False)
            End If
        Catch ex As Exception
            If Not DomainScanFunctions.ISEmpty(UserProfInfoObject.ErrorLogFileName) Then
                DomainScanFunctions.WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, mClassName, "tsbAdd_Click", Nothing)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Shows the 'no profiles' hint as a tooltip anchored to the profile combo.
    ''' </summary>
    Private Sub cmdInfo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdInfo.Click

        ShowTipForComputerProfile(info, cboScanprofiles)

    End Sub

    ''' <summary>
    ''' Shows the same fixed informational text through mGlob.ShowTip, anchored to the given window.
    ''' ShowTipForUserProfile below shows the identical text.
    ''' </summary>
    Public Sub ShowTipForComputerProfile(ByVal infotip As Windows.Forms.ToolTip, ByRef Control As System.Windows.Forms.IWin32Window)

        mGlob.ShowTip(infotip, "No Profiles found. Click Scan Profile Manager in the toolbar to create new profile", Control, "NTFS Security Auditor", ToolTipIcon.Info)

        mGlob.ShowTip(infotip, "No Profiles found. Click Scan Profile Manager in the toolbar to create new profile", Control, "NTFS Security Auditor", ToolTipIcon.Info)

    End Sub
    Public Sub ShowTipForUserProfile(ByVal infotip As Windows.Forms.ToolTip, ByRef Control As System.Windows.Forms.IWin32Window)

        mGlob.ShowTip(infotip, "No Profiles found. Click Scan Profile Manager in the toolbar to create new profile", Control, "NTFS Security Auditor", ToolTipIcon.Info)

        mGlob.ShowTip(infotip, "No Profiles found. Click Scan Profile Manager in the toolbar to create new profile", Control, "NTFS Security Auditor", ToolTipIcon.Info)

    End Sub

End Class
End Namespace
