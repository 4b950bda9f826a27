Option Strict Off
Option Explicit On
Imports NTFSAuditorCommon
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace ReportScheduling
Partial Friend Class DomainSelectionForm2
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' This is set through DomainSelectionObject. The Cancel path tolerates Nothing.
	''' </summary>
	Dim DomainSelectionObj As cNTFSDomainSelection
	Const THISMODULE As String = "NTFSAUDITOR-Main-frmAppEvalDomainSelection"
	
	Const NO_OF_IMAGES As Short = - 1
	
	Const DEFAULT_FIRST_NODE_TEXT As String = "---Select a domain---"
	Const NO_DOMAIN_DEFINED As String = "---No domain found---"
	Const HEADING_MESSAGE As String = "This evaluation version of NTFSSecurityAuditor generates reports for a single domain only. Select a domain from the drop-down list for evaluating the application."
	
	Dim mbFormActivated As Boolean
	Dim mbBrowseLastClick As Boolean
	
	Public WriteOnly Property DomainSelectionObject() As Object
		Set(ByVal Value As Object)
			DomainSelectionObj = Value
		End Set
	End Property
	
	Private Sub cmdCancelSelection_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		EnableSave()
	End Sub
	
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		If Not DomainSelectionObj Is Nothing Then
			'initialize the DialogCanceled reference to true
			DomainSelectionObj.IsDialogCanceled = True
		End If
		Me.Close()
		' Cancel closes the form and also ends the whole application. IsDialogCanceled is set
		' before that so the caller can see it.
		System.Windows.Forms.Application.Exit()
	End Sub

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Dim NewDomain As String
        NewDomain = String.Empty
        EvalSelection()
    End Sub

    Public Sub EvalSelection()
        Dim DomainName As String = String.Empty
        ' The dictionary is cleared first, so picks from an earlier press of OK do not count
        ' toward the three.
        Call ReportConstants.EvalComputers.Clear()
        Call CollectSelectedEvalServers()
        ' Exactly three computers are required. Because EvalComputers is keyed by computer name,
        ' the same name checked under two domains counts once.
        If ReportConstants.EvalComputers.Count = 3 Then
            If MsgBox("This evaluation version of NTFS Security Auditor generates reports for three computers only. The computers you select now will be used by this application for evaluation purposes." & vbCrLf & vbCrLf & "Do you wish to select " & DatabaseHelper.Quotes(DatabaseHelper.MakeFormattedEvalServerName()) & " computers for evaluating NTFS Security Auditor?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "NTFS Security Auditor") = MsgBoxResult.Yes Then
                If Not ReportConstants.EvalComputers Is Nothing Then
                    If DatabaseHelper.SaveEvaluationComputersName(ReportConstants.EvalComputers) Then
                        ' IsDialogCanceled is cleared and the form is closed only after the save
                        ' succeeds. On failure the dialog stays open for another try.
                        DomainSelectionObj.IsDialogCanceled = False
                        Me.Close()
                    Else
                        MsgBox("An error occurred saving your settings.", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                    End If
                End If
            End If
        Else
            MsgBox("This evaluation version of NTFS Security Auditor generates reports for three computers only.", MsgBoxStyle.Information, "NTFS Security Auditor")
        End If
    End Sub
	
    Private Sub cmdRefreshDomains_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRefreshDomains.Click
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' Window redraw is frozen while the tree is reloaded. It must be released with
        ' LockWindowUpdate(0) below.
        DatabaseHelper.LockWindowUpdate(Me.Handle.ToInt32)
        ' When BackEndDatabase is MDB, the local ARKMain.lst file is used. Any other value
        ' uses "NTFSSecurityAuditor-" plus this computer's name, the same name LoadAllDomains
        ' opens through OpenDBConnectionEx.
        DatabaseHelper.GetDomainList(CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, mGlob.CurrentPath("ARKMain.lst", True), "NTFSSecurityAuditor-" & My.Computer.Name)), True)
        LoadAllDomains(CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, mGlob.CurrentPath("ARKMain.lst", True), "NTFSSecurityAuditor-" & My.Computer.Name)))
        DatabaseHelper.LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub
	
    Private Sub frmAppEvalDomainSelection_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated

        On Error GoTo PROC_ERR

        ' Activated fires each time the form regains focus, so the tree is filled only the first
        ' time.
        If Not mbFormActivated Then
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            mbFormActivated = True
            Me.Refresh()
            DatabaseHelper.LockWindowUpdate(Me.Handle.ToInt32)
            DatabaseHelper.FillTreeWithDomains(Me.DomainTree, False, False, "computers", False)
        End If

        EnableSave()

PROC_EXIT:
        ' PROC_EXIT runs on every path, including after an error or when already activated, so the
        ' redraw lock and the wait cursor are always released.
        DatabaseHelper.LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Exit Sub

PROC_ERR:
        ' The error is logged, and Resume PROC_EXIT then restores the window and the cursor.
        mGlob.WriteToLog(Err.Number, Err.Description, THISMODULE, "frmAppEvalDomainSelectionForm_Activate")
        Resume PROC_EXIT

    End Sub
	
    Private Sub frmAppEvalDomainSelection_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
	lblBanner.Text = HEADING_MESSAGE
	' Resetting the flag makes the next Activated event fill the tree.
	mbFormActivated = False
	End Sub
	
	
	Private Sub LoadAllDomains(ByVal p_sFileName As String)

        On Error GoTo PROC_ERR

        Dim bSucceed As Boolean
        Dim objADOC As Object
        Dim objADOR As Object
        Dim sSQLString As String
        Dim bMDBSucceed As Boolean
        Dim lcl_sAppName As Object

        objADOC = Nothing
        objADOR = Nothing
        bSucceed = False
        bMDBSucceed = False

        sSQLString = String.Empty
        lcl_sAppName = String.Empty

        ' With BackEndDatabase SQL, table names get the "MainDB" prefix, for example
        ' [MainDBtblDomains].
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            lcl_sAppName = "MainDB"
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

            objADOC = CreateObject("ADODB.Connection")
            objADOR = CreateObject("ADODB.Recordset")

            bSucceed = DatabaseHelper.OpenConnection(objADOC, mGlob.CurrentPath("ARKMain.lst", True))

            'open the database first
            If bSucceed Then
                ' EnumerationMode BrowserService reads tblDomains; any other value reads
                ' tblADDomains.
                If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService Then
                    bMDBSucceed = DatabaseHelper.OpenRecordSet(objADOR, "Select * from [tblDomains]", objADOC, DatabaseHelper.CursorType.adOpenForwardOnly, DatabaseHelper.LockType.adLockReadOnly)
                Else
                    bMDBSucceed = DatabaseHelper.OpenRecordSet(objADOR, "Select * from [tblADDomains]", objADOC, DatabaseHelper.CursorType.adOpenForwardOnly, DatabaseHelper.LockType.adLockReadOnly)
                End If
            End If

        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

            bSucceed = DatabaseHelper.OpenDBConnectionEx(objADOC, "NTFSSecurityAuditor-" & My.Computer.Name)

            'open the database first
            If bSucceed Then
                If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService Then
                    bMDBSucceed = mGlob.OpenRecordsetEx(objADOC, objADOR, "Select * from [" & lcl_sAppName & "tblDomains]")
                Else
                    bMDBSucceed = mGlob.OpenRecordsetEx(objADOC, objADOR, "Select * from [" & lcl_sAppName & "tblADDomains]")
                End If
            End If

        End If

        If bSucceed Then
            If bMDBSucceed Then
            End If
        End If

PROC_EXIT:
        ' The recordset and the connection are closed on every path, including after a logged
        ' error.
        Call DatabaseHelper.CloseRecordset(objADOR, True)
        Call DatabaseHelper.CloseConnection(objADOC)

        Exit Sub

PROC_ERR:
        mGlob.WriteToLog(Err.Number, Err.Description, THISMODULE, "LoadAllDomains")
        Resume PROC_EXIT

    End Sub
	
	Private Sub EnableSave()
        cmdOK.Enabled = IsNodeChecked(DomainTree)
    End Sub
	
    ''' <summary>
    ''' This enables OK when any node at any depth is checked, domain nodes included. The
    ''' three-computer rule is enforced later, in EvalSelection.
    ''' </summary>
    Private Function IsNodeChecked(ByRef tvwDomains As Object) As Boolean
        'this fn checks the state of nodes in the treeview & returns true
        'when at least one node at the root or just one of n sub levels is checked
        Dim mcoNode As System.Windows.Forms.TreeNode
        Dim bCheckedNodeFound As Boolean
        bCheckedNodeFound = False
        For Each mcoNode In tvwDomains.nodes
            If mcoNode.Checked Then
                bCheckedNodeFound = True
                Exit For
            Else
                Call DoesChildNodeExist(mcoNode, bCheckedNodeFound)
                If bCheckedNodeFound Then
                    Exit For
                End If
            End If
        Next
        IsNodeChecked = bCheckedNodeFound
    End Function
	
	''' <summary>
	''' The result is passed back through the ByRef flag, and the search stops at the first checked
	''' node.
	''' </summary>
	Private Sub DoesChildNodeExist(ByVal mcoNode As System.Windows.Forms.TreeNode, ByRef bCheckedNodeFound As Boolean)
		'this sub checks recursively if even one of n nodes is checked
		Dim msNode As System.Windows.Forms.TreeNode
		If mcoNode.Checked Then
			bCheckedNodeFound = True
		Else
			For Each msNode In mcoNode.Nodes
				Call DoesChildNodeExist(msNode, bCheckedNodeFound)
				If bCheckedNodeFound Then
					Exit For
				End If
			Next 
		End If
	End Sub
	
    'brings up listing of computers inside a domain
    Private Sub tvwEvalDomains_AfterExpand(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles DomainTree.AfterExpand
        Dim objTVNode As System.Windows.Forms.TreeNode
        objTVNode = eventArgs.Node
        My.Forms.MainForm.msg.Text = "Searching servers in '" & objTVNode.Text & "' domain..."
        ' Computers are loaded only while the first child still carries the "torch" image key.
        If objTVNode.FirstNode.ImageKey = "torch" Then
            'expand computers 
            Call DatabaseHelper.FillTreeWithComputers(DomainTree, objTVNode, False, "greencomputer", "", True)
        End If
        ' Pending window messages are processed before the status text is cleared.
        System.Windows.Forms.Application.DoEvents()
        My.Forms.MainForm.msg.Text = ""
        If (objTVNode.Checked = True) AndAlso ((objTVNode.Checked = True) Or (Not objTVNode.Checked) = True) Then
            mbBrowseLastClick = False
            objTVNode.Checked = True
            tvwEvalDomains_NodeMouseClick(DomainTree, New System.Windows.Forms.TreeNodeMouseClickEventArgs(objTVNode, MouseButtons.None, 0, 0, 0))
        End If
    End Sub
    Private Sub tvwEvalDomains_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles DomainTree.KeyDown
        'on each keystroke in the treeview we need to check the keycode in order to neglect the effect
        'of a keystroke done on any node other than modifying any node checks against that node
        Dim KeyCode As Short = eventArgs.KeyCode
        ' KeyData keeps the modifier keys in its high bits, so dividing by &H10000 yields the VB6
        ' Shift mask: Shift = 1, Control = 2, Alt = 4. For example, Ctrl+Shift gives &H30000 \
        ' &H10000 = 3.
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        mbBrowseLastClick = DatabaseHelper.IgnoreKeyboardInputForNodeSelection(KeyCode)
        If Not mbBrowseLastClick AndAlso DomainTree.SelectedNode IsNot Nothing Then
            KeyCode = 0
            DomainTree.SelectedNode.Checked = CBool(IIf(DomainTree.SelectedNode.Checked, False, True))
            tvwEvalDomains_NodeMouseClick(DomainTree, New System.Windows.Forms.TreeNodeMouseClickEventArgs(DomainTree.SelectedNode, MouseButtons.None, 0, 0, 0))
            DomainTree.SelectedNode.Checked = CBool(IIf(DomainTree.SelectedNode.Checked, False, True))
        End If
    End Sub

    Private Sub tvwEvalDomains_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles DomainTree.KeyPress
    End Sub
	
    Private Sub tvwEvalDomains_MouseDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles DomainTree.MouseDown
        ' MouseButtons.Left is &H100000 and Right is &H200000, so integer division maps them to 1
        ' and 2. That lets the result be compared with VB6.MouseButtonConstants below: a right
        ' click gives &H200000 \ &H100000 = 2.
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim Y As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        'we define the variable mbBrowseLastClick to alert other event handles firing after the 2 clicks viz. the
        'click & the doubleclick
        'mbBrowseLastClick is initialized to TRUE if the button pressed at the time of a mousedown is vbRightButton
        mbBrowseLastClick = Button = VB6.MouseButtonConstants.RightButton
    End Sub
	
    Private Sub tvwEvalDomains_NodeMouseClick(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles DomainTree.NodeMouseClick
        Dim objTVNode As System.Windows.Forms.TreeNode
        Dim iNodeCounter As Short
        objTVNode = eventArgs.Node
        ' Any error raised while cascading is skipped, so the OK button state is still refreshed
        ' below.
        On Error Resume Next 'turn this on coz we dont want to trap an error here
        'mbbrowseLastClick tells us that the last click was a RightClick.
        If Not mbBrowseLastClick Then
            Dim eventSenderTmp As System.Windows.Forms.TreeView = DomainTree
            eventSenderTmp.SelectedNode = objTVNode
            ' For a leaf, only its parent is updated. Otherwise its children take this node's
            ' check state first, and then the parent is updated if there is one.
            If objTVNode.GetNodeCount(True) = 0 Then
                Call DatabaseHelper.SetParentNode(objTVNode)
            Else
                With objTVNode
                    iNodeCounter = DatabaseHelper.SetChildNodes(objTVNode, .Checked)
                End With
                If Not objTVNode.Parent Is Nothing Then
                    Call DatabaseHelper.SetParentNode(objTVNode)
                End If
            End If
        End If
        cmdOK.Enabled = IsNodeChecked(DomainTree)
    End Sub

    'Fucntion to collect the evaluation computer names and their domain name and store in a dictionary
    Public Sub CollectSelectedEvalServers()
        Try
            Dim node As System.Windows.Forms.TreeNode 'root node

            For Each node In DomainTree.Nodes
                If node.Checked = True Then
                    'Add the root node only for the checked domains
                    AddSelecetedPermisisonstoDictionary(node)
                End If
                ' Subnodes are searched under every root, checked or not, so computers checked
                ' under an unchecked domain are still collected.
                Call SearchSubNodes(node)
            Next node
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, THISMODULE, "CollectSelectedEvalServers")
        End Try

    End Sub

    'This function will add the selected evaluation servers and there domain names to dictionary
    Public Sub AddSelecetedPermisisonstoDictionary(ByVal CurrentNode As TreeNode)
        Dim nType As String = String.Empty                     'For image key
        Dim ComputerName As String = String.Empty          'For Evaluation server Name
        Dim ParentNameToAdd As String = String.Empty       'For Evaluation servers domain
        Try
            nType = CurrentNode.SelectedImageKey
            ' Only nodes whose SelectedImageKey is "greencomputer" are collected, so a checked
            ' domain node adds nothing by itself.
            If String.Equals("greencomputer", nType, StringComparison.InvariantCultureIgnoreCase) Then
                ComputerName = CurrentNode.Text
                ' A computer node at the root has no parent, and it is stored with an empty domain
                ' name.
                If Not CurrentNode.Parent Is Nothing Then
                    ParentNameToAdd = CurrentNode.Parent.Text
                End If
                'Add the computer name and the name of its domain
                If Not ReportConstants.EvalComputers.ContainsKey(ComputerName) Then
                    ReportConstants.EvalComputers.Add(ComputerName, ParentNameToAdd)
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, THISMODULE, "AddSelecetedPermisisonstoDictionary")
        End Try
    End Sub
	
    'Function to Search the Sub Nodes
    Public Sub SearchSubNodes(ByRef PresentNode As TreeNode)
        Try
            'If the Present Node Object is Selected then add it to the Dictionary Object
            If PresentNode.Checked = True Then
                AddSelecetedPermisisonstoDictionary(PresentNode)
            End If

            'If the Result for the Node is more than zero Then find all the Sub Nodes and repeat the Process.
            If PresentNode.Nodes.Count > 0 Then
                Dim subNode As System.Windows.Forms.TreeNode 'child nodes
                For Each subNode In PresentNode.Nodes
                    If subNode.Checked = True Then
                        AddSelecetedPermisisonstoDictionary(subNode)
                    End If
                    Call SearchSubNodes(subNode)
                Next subNode
            Else
                Exit Sub
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, THISMODULE, "SearchSubNodes")
        End Try
    End Sub
End Class
End Namespace
