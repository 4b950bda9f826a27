Imports NTFSAuditorManager
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports ReportScheduling
Imports Pelvera.Office.Application.UI

Namespace NTFSAUDITOR
''' <summary>
''' Modal dialog for picking user and group accounts from a tree of domains, scan-profile computers
''' and servers. Expanding a server-type node first runs an Enumerator that writes that server's
''' accounts to the "Enumerator" database. It then reads those rows back and adds them as child
''' nodes with checkbox images. OK is only accepted while some qualifying node carries the
''' "checked1" image.
''' </summary>
Public Class frmAccLoadDlg

    ''' <summary>
    ''' Passed as the module argument to every WriteToLog call in this class, so log entries can be
    ''' traced back here.
    ''' </summary>
    Public Const MODULE_NAME As String = "frmAccLoadDlg"

    ''' <summary>
    ''' Backing field for SelectedOption. Within this class it is only read and written through that
    ''' property.
    ''' </summary>
    Private _strEnumerationOption As String = String.Empty
    ''' <summary>
    ''' When True, the node click handler returns at once. AfterExpand resets it to False before it
    ''' replays a click on a re-checked node.
    ''' </summary>
    Private blnSkipExpand As Boolean
    ''' <summary>
    ''' Running count adjusted by the click handler: plus or minus one for a clicked leaf, depending
    ''' on its Checked state.
    ''' </summary>
    Private intchildnodeCount As Short
    ''' <summary>
    ''' Set by AfterCollapse. The next click on a checkbox-image node consumes it, so the click that
    ''' caused the collapse does not also toggle the image.
    ''' </summary>
    Private isDblClickAfterExpand As Boolean
    ''' <summary>
    ''' Set by AfterExpand and consumed in the same way as isDblClickAfterExpand. Whichever flag is
    ''' consumed, both are cleared together.
    ''' </summary>
    Private isClkChkBoxImg As Boolean

    ''' <summary>
    ''' Captions for the three account-loading modes. They are public so other forms can compare
    ''' against them.
    ''' </summary>
    Public Const SERVER_PROFILE As String = "Load Accounts from Server"
    Public Const SCAN_PROFILE_SERVERS As String = "Load Accounts from a Scan Profile (Computers)"
    Public Const SCAN_PROFILE_USERS As String = "Load Accounts from a Scan Profile (Users/Groups)"
    ''' <summary>
    ''' Status updater created with True. Its ProcessStart event is handled below, which runs a load
    ''' job chosen by the process name.
    ''' </summary>
    Private WithEvents objStatusUpdater As New ProcessStatusUpdater(True)
    ''' <summary>
    ''' Checked once per row in both record loops. When True, a loop stops before adding the next
    ''' account.
    ''' </summary>
    Private IsCancel As Boolean = False
    Private blnIsScanProfile As Boolean = False
    ''' <summary>
    ''' Matches AddItem's signature so that Me.Invoke can run AddItem on the thread that owns the
    ''' tree.
    ''' </summary>
    Public Delegate Sub AddNodeToTree(ByVal RefeNode As TreeNode, ByVal values As String, ByVal Type As String, ByVal isProfile As Boolean)
    ''' <summary>
    ''' Parent node under which the next account load adds its children. It is set together with
    ''' ServerName and ISScanProfile before each load, because ProcessStart reads all three.
    ''' </summary>
    Private ReferenceTN As New TreeNode()
    ''' <summary>
    ''' Backing field for ServerName. The traversal methods read this field directly as the server
    ''' to enumerate.
    ''' </summary>
    Private strServerName As String = String.Empty

    Public Property ServerName() As String
        Get
            Return strServerName
        End Get
        Set(ByVal value As String)
            strServerName = value
        End Set
    End Property

    Public Property ReferenceTreeNode() As TreeNode
        Get
            Return ReferenceTN
        End Get
        Set(ByVal value As TreeNode)
            ReferenceTN = value
        End Set
    End Property

    Public Property ISScanProfile() As Boolean
        Get
            Return blnIsScanProfile
        End Get
        Set(ByVal value As Boolean)
            blnIsScanProfile = value
        End Set
    End Property

    Public Property SelectedOption() As String
        Get
            Return _strEnumerationOption
        End Get
        Set(ByVal value As String)
            _strEnumerationOption = value
        End Set
    End Property

    ''' <summary>
    ''' Re-checks the tree instead of trusting OkButton.Enabled, so the dialog only closes with OK
    ''' when a qualifying node is checked.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                Handles OkButton.Click

        If CanOKButtonBeEnabled Then
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Else
            MessageBox.Show("Select at least one user/group account.", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If


    End Sub

    ''' <summary>
    ''' Closes with Cancel without touching the tree or any loaded data.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                Handles CancelButton.Click

        Me.DialogResult = DialogResult.Cancel
        Me.Close()

    End Sub

    ''' <summary>
    ''' Shows the add-domains button only in Active Directory enumeration mode, then rebuilds the
    ''' tree from scratch. Any failure is logged and the dialog still opens.
    ''' </summary>
    Private Sub frmAccLoadDlg_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                Handles MyBase.Load
        Try
            If NTFSAuditorCommon.ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.ActiveDirectory Then
                AddDomainsButton.Visible = True
            Else
                AddDomainsButton.Visible = False
            End If
            tvwUserListServers.Nodes.Clear()
            ' Scan-profile computers are filled before the domains, so they appear first among the
            ' top-level nodes.
            DatabaseHelper.FillTreeWithScanProfileComputersWithDomains(tvwUserListServers, False, False, "computers", True, True)
            DatabaseHelper.FillTreeWithDomainsEXWithSeperator(tvwUserListServers, False, False, "computers", False)
            ' Sets the initial OK state from whatever the fills left checked.
            OkButton.Enabled = CanOKButtonBeEnabled()
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "frmAccLoadDlg_Load")
        End Try
    End Sub

    ''' <summary>
    ''' Arms the flag that makes the click that caused this collapse a no-op in NodeMouseClick.
    ''' </summary>
    Private Sub tvwUserListServers_AfterCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwUserListServers.AfterCollapse
        isDblClickAfterExpand = True
        isClkChkBoxImg = False
    End Sub

    ''' <summary>
    ''' Handles lazy loading. A domain whose first child is the "torch" placeholder gets its
    ''' computers loaded. A "server" or "scanserver" node gets its accounts collected into the
    ''' database and then added as child nodes. The parent node's tag decides between
    ''' domain-controller and workstation collection.
    ''' </summary>
    Private Sub tvwUserListServers_AfterExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwUserListServers.AfterExpand

        Dim Node As TreeNode
        Node = e.Node
        ' The expand click reaches NodeMouseClick after this handler, and isClkChkBoxImg makes
        ' that click leave the checkbox image unchanged.
        isDblClickAfterExpand = False
        isClkChkBoxImg = True
        'if the node is a root node do not perform any action just expand/collapse = do the default action
        If Node.ImageKey = "net" Then
        Else
            'if the node is wks root then the first child of the wksroot will be a place holder node
            If Node.FirstNode.ImageKey = "torch" Then
                ' Status text shown in the main form while computers are loaded. DoEvents gives
                ' the label a chance to repaint before it is cleared.
                MainForm.MessageLabel.Text = "Searching servers in '" & Node.Text & "' domain..."
                DatabaseHelper.FillTreeWithComputersEXForShares(tvwUserListServers, Node, False, "unchecked", "", True)
                Application.DoEvents()
                MainForm.MessageLabel.Text = ""

                ' The whole condition reduces to Node.Checked being True. The node's Checked value
                ' is flipped and the click handler is replayed with a synthetic event, so the
                ' click logic runs again now that the children exist.
                If Node.Checked = True AndAlso (Node.Checked = True Or Node.Checked = False) Then
                    blnSkipExpand = False
                    Node.Checked = IIf(Node.Checked = True, False, True)
                    tvwUserListServers_NodeMouseClick(tvwUserListServers, New System.Windows.Forms.TreeNodeMouseClickEventArgs(Node, Windows.Forms.MouseButtons.None, 0, 0, 0))
                End If
            End If
            'if subnode server/workstation is loaded then server computer, call
            'the collect function of the enumerator and load all user and group accounts
            If Node.Tag = "server" And Node.FirstNode.Tag = "#SHARE#" Then
                'remove the #Share# if it is present. that is added by some other function
                If Node.Nodes.ContainsKey("#SHARE#") Then
                    Node.Nodes("#SHARE#").Remove()
                End If
                'if the node is a server or a workstation
                'call the collect function
                MainForm.MessageLabel.Text = "Searching shares inServers/Workstations '" & Node.Text & "' ..."
                If Node.Tag = "server" Then

                    Dim strServerToSend As String
                    Dim strDCToSend As String

                    ' For "server" nodes, the domain or workgroup name is taken from the
                    ' grandparent node's text. The parent only tells which kind of container it
                    ' is.
                    strServerToSend = Node.Text
                    'if the parent held by dc/wkc node 
                    If Not Node.Parent Is Nothing Then
                        If Node.Parent.Tag = "DC" Then
                            If Not Node.Parent.Parent Is Nothing Then
                                strDCToSend = Node.Parent.Parent.Text
                                Me.ServerName = strServerToSend
                                ' Collection must run before the read below, because
                                ' AddDCAllAccountsListToListView only shows rows already written
                                ' for this server.
                                CollectAllUserAndGroupAccounts(strServerToSend, strDCToSend, False)
                                Me.ReferenceTreeNode = Node
                                Me.ISScanProfile = False

                                ' IIf evaluates both arguments, so both DbName and SingleSQLDbName
                                ' are called every time. The MDB or SQL database name is then
                                ' chosen by the back end.
                                Me.AddDCAllAccountsListToListView(Node, strServerToSend, IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), False)
                            Else
                                ' This branch runs only when the grandparent is missing, so wksDC
                                ' stays empty and credentials are looked up for an empty domain
                                ' name.
                                Dim wksDC As String = String.Empty
                                If Not Node.Parent.Parent Is Nothing Then wksDC = Node.Parent.Parent.Text
                                CollectAllPrincipalAccounts(wksDC, strServerToSend, False)
                                Me.ServerName = strServerToSend
                                Me.ReferenceTreeNode = Node
                                Me.ISScanProfile = False

                                Me.AddAllWksAccountsListToListView(Node, strServerToSend, IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), False)
                            End If
                        ElseIf Node.Parent.Tag = "WKC" Then
                            Dim strWKC As String = String.Empty
                            If Not Node.Parent.Parent Is Nothing Then
                                strWKC = Node.Parent.Parent.Text
                            End If
                            CollectAllPrincipalAccounts(strWKC, strServerToSend, False)
                            Me.ServerName = strServerToSend
                            Me.ReferenceTreeNode = Node
                            Me.ISScanProfile = False

                            Me.AddAllWksAccountsListToListView(Node, strServerToSend, IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), False)
                        End If

                    End If

                End If
                System.Windows.Forms.Application.DoEvents()
                MainForm.MessageLabel.Text = ""
            End If

            ' Scan-profile server nodes hang one level lower in their container than "server"
            ' nodes do. Their parent's text is therefore used as the domain, and loaded accounts
            ' are flagged as profile items.
            If Node.Tag = "scanserver" Then
                ' Removes the "#USER_NAME#" placeholder so that only real account nodes remain
                ' under the server.
                If Node.Nodes.ContainsKey("#USER_NAME#") Then
                    Node.Nodes("#USER_NAME#").Remove()
                End If
                'if the node is a server or a workstation
                'call the collect function
                MainForm.MessageLabel.Text = "Searching shares inServers/Workstations '" & Node.Text & "' ..."
                If Node.Tag = "scanserver" Then
                    Dim strServerToSend As String
                    Dim strDCToSend As String
                    Dim strWKC As String

                    strServerToSend = Node.Text
                    If Not Node.Parent Is Nothing Then
                        If Node.Parent.Tag = "DC" Then
                            If Not Node.Parent Is Nothing Then
                                strDCToSend = Node.Parent.Text
                                Me.ServerName = strServerToSend
                                CollectAllUserAndGroupAccounts(strServerToSend, strDCToSend, False)
                                Me.ReferenceTreeNode = Node
                                Me.ISScanProfile = True

                                Me.AddDCAllAccountsListToListView(Node, strServerToSend, IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), True)
                            Else
                                Dim wksDC As String = String.Empty
                                If Not Node.Parent Is Nothing Then wksDC = Node.Parent.Text
                                CollectAllPrincipalAccounts(wksDC, strServerToSend, False)
                                Me.ServerName = strServerToSend
                                Me.ReferenceTreeNode = Node
                                Me.ISScanProfile = True

                                Me.AddAllWksAccountsListToListView(Node, strServerToSend, IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), True)
                            End If
                        ElseIf Node.Parent.Tag = "WKC" Then
                            strWKC = String.Empty
                            If Not Node.Parent Is Nothing Then
                                strWKC = Node.Parent.Text
                            End If
                            CollectAllPrincipalAccounts(strWKC, strServerToSend, False)
                            Me.ServerName = strServerToSend
                            Me.ReferenceTreeNode = Node
                            Me.ISScanProfile = True
                            Me.AddAllWksAccountsListToListView(Node, strServerToSend, IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), True)
                        Else
                            strWKC = String.Empty
                            If Not Node.Parent Is Nothing Then
                                strWKC = Node.Parent.Text
                            End If
                            CollectAllPrincipalAccounts(strWKC, strServerToSend, False)
                            Me.ServerName = strServerToSend
                            Me.ReferenceTreeNode = Node
                            Me.ISScanProfile = True
                            Me.AddAllWksAccountsListToListView(Node, strServerToSend, IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), True)
                        End If
                    End If
                End If
                'when scan profile is loaded and each server are expanded do the below
                If Node.Tag = "rootscan" Then
                    TraverseEachServerNodeAndEnumerateUsers(Node)
                End If
                System.Windows.Forms.Application.DoEvents()
                MainForm.MessageLabel.Text = ""
            End If
        End If

    End Sub

    ''' <summary>
    ''' Toggles a node between the "unchecked1" and "checked1" images, enumerates a checked
    ''' scan-profile root, and pushes the new state to direct children and to the parent. On Error
    ''' Resume Next makes any failing statement fall through to the next one.
    ''' </summary>
    Private Sub tvwUserListServers_NodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwUserListServers.NodeMouseClick
        Dim nde As TreeNode
        Dim snde As TreeNode
        Dim intReverseChildNodeCount As Short
        Dim Node As TreeNode
        Node = e.Node
        On Error Resume Next
        If blnSkipExpand Then
            Exit Sub
        End If

        ' Only checkbox-image nodes consume the expand/collapse flags. Other nodes always go on to
        ' be selected.
        If (Node.ImageKey = "unchecked1") Or (Node.ImageKey = "checked1") Then
            If isClkChkBoxImg Then
                isClkChkBoxImg = False
                isDblClickAfterExpand = False
                Exit Sub
            End If
            If isDblClickAfterExpand Then
                isDblClickAfterExpand = False
                isClkChkBoxImg = False
                Exit Sub
            End If
        End If
        tvwUserListServers.SelectedNode = Node

        ' ImageKey and SelectedImageKey are switched together so the selected node shows the same
        ' state as the others.
        If Node.ImageKey = "unchecked1" Then
            tvwUserListServers.SelectedNode.ImageKey = "checked1"
            tvwUserListServers.SelectedNode.SelectedImageKey = "checked1"
        ElseIf Node.ImageKey = "checked1" Then
            tvwUserListServers.SelectedNode.ImageKey = "unchecked1"
            tvwUserListServers.SelectedNode.SelectedImageKey = "unchecked1"

        End If
        ' OK is re-evaluated after every toggle so it reflects the new image state at once.
        OkButton.Enabled = CanOKButtonBeEnabled()

        'if the node is selected and scan profile(users) the we have to collect users for
        'each child server and works
        If Node.Tag = "rootscan" And Node.ImageKey = "checked1" Then
            TraverseEachServerNodeAndEnumerateUsers(Node)
        End If

        ' Leaf nodes only update their parent's image and the running count.
        If Node.GetNodeCount(False) = 0 Then
            Call SetParentNodeChkImage(Node)

            If Node.Checked = True Then intchildnodeCount = intchildnodeCount + 1 Else intchildnodeCount = intchildnodeCount - 1
        Else

            ' Cascades the server's new image to its direct children only. Deeper levels and the
            ' children's SelectedImageKey are left unchanged.
            If Node.Tag = "server" Or Node.Tag = "scanserver" Then
                If Node.ImageKey = "checked1" Then
                    If Node.Nodes.Count > 0 Then

                        For Each nde In Node.Nodes
                            If nde.ImageKey = "unchecked1" Then
                                nde.ImageKey = "checked1"
                            End If
                        Next
                    End If
                ElseIf Node.ImageKey = "unchecked1" Then
                    If Node.Nodes.Count > 0 Then

                        For Each snde In Node.Nodes
                            If snde.ImageKey = "checked1" Then
                                snde.ImageKey = "unchecked1"
                            End If
                        Next
                    End If
                End If
            End If

            If Not Node.Parent Is Nothing Then
                Call SetParentNodeChkImage(Node)
            End If

            ' intReverseChildNodeCount is a local that starts at 0, so this line adds or subtracts
            ' that value.
            If Node.Checked = True Then intchildnodeCount = intchildnodeCount + intReverseChildNodeCount Else intchildnodeCount = intchildnodeCount - intReverseChildNodeCount
        End If

    End Sub

    Private Function CanOKButtonBeEnabled() As Boolean

        Dim TN As TreeNode
        Dim sTag As String

        'check for any new node which is in checked status and which is of user/server/workstation menu 
        For Each TN In tvwUserListServers.Nodes
            sTag = TN.Tag
            If TN.ImageKey = "checked1" Then
                If (TN.Tag = "server" Or TN.Tag = "scanserver" Or TN.Tag = "rootscan" Or TN.Tag = "scanuserserver" Or sTag.StartsWith("*$^&@")) Then
                    Return True
                End If
            End If

            'if parent nodes are scanned then the status is in checked state. so check its child nodes. if any one is checked and of user/server/workstation menu  which is of user/workstation/server enable ok button
            CheckSubNodeChecked(TN, CanOKButtonBeEnabled)
            If CanOKButtonBeEnabled Then Exit Function

        Next
        ' Reached only when no node in the whole tree qualifies.
        Return False
    End Function

    ''' <summary>
    ''' Pre-order depth-first search that only ever sets result to True. It stops descending as soon
    ''' as result is True, including a True passed in by the caller.
    ''' </summary>
    Private Sub CheckSubNodeChecked(ByVal Node As TreeNode, ByRef result As Boolean)
        Dim sNode As TreeNode
        Dim sTag As String = Node.Tag
        If Node.ImageKey = "checked1" Then
            If (Node.Tag = "server" Or Node.Tag = "scanserver" Or Node.Tag = "rootscan" Or Node.Tag = "scanuserserver" Or sTag.StartsWith("*$^&@")) Then
                result = True
                Exit Sub
            End If
        End If
        For Each sNode In Node.Nodes
            CheckSubNodeChecked(sNode, result)
            If result Then Exit Sub 'exit process as soon the condtion satisfies.
        Next
    End Sub


    ''' <summary>
    ''' The report number is taken from REPORT_ID with "Report" removed and converted to Short. For
    ''' example, "Report221" gives 221, which enters the block. A value that is not numeric makes
    ''' the conversion throw.
    ''' </summary>
    Public Sub ProcessManualUserServerInput(ByVal strServerName As String, ByVal blnIsRefresh As Boolean, ByVal ReferenceNode As TreeNode)

        Dim strReportID As Short
        strReportID = Replace(REPORT_ID, "Report", "")
        If strReportID > 220 Then
            Dim objServersToAdd As List(Of String)

            objServersToAdd = New List(Of String)

            If Not objServersToAdd.Contains(strServerName) Then
                objServersToAdd.Add(strServerName)
            End If
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Enumerates one server's users and groups into the "Enumerator" store. It sets the shared
    ''' data handler's context, makes sure the database or tables exist for the current back end,
    ''' looks up credentials for the domain, and then calls CollectUsersAndGroups. Errors are logged
    ''' and not rethrown, so the caller reads whatever rows exist.
    ''' </summary>
    Private Sub CollectAllUserAndGroupAccounts(ByVal strServerName As String, ByVal strDomain As String, ByVal blnIsProfile As Boolean)
        Try

            Dim oEnumerator As Enumerator



            ' These are set on the shared GObj_DataHandler, so the values stay in place for any
            ' later user of that handler.
            GObj_DataHandler.GStr_Resource = "Reports"
            GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"


            oEnumerator = New Enumerator
            oEnumerator.GObj_DataHandler = GObj_DataHandler

            oEnumerator.ConnectionMGRObject = NTFSAuditorCommon.mVariables.gobjConnectionMGR
            ' The dialog's window handle is passed as a 32-bit integer.
            oEnumerator.PermissionsReportFolderNameWindowHandle = Me.Handle.ToInt32()
            ' Neither check runs for a back end other than MDB or SQL.
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                GObj_DataHandler.CheckDb("Enumerator")
            ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If
            Dim strUserName As String = String.Empty
            Dim strPassword As String = String.Empty
            ' Fills strUserName and strPassword through ByRef arguments, using the credentials
            ' stored for this domain.
            NTFSAuditorCommon.ADConnectionManager.GetUserNamePasswordForDomain(strDomain, strUserName, strPassword)

            oEnumerator.CollectUsersAndGroups(strServerName, strDomain, strUserName, strPassword, blnIsProfile)
            oEnumerator = Nothing

        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CollectAllUserAndGroupAccounts")
        End Try

    End Sub


    Public Sub AddAllItems()
        Try

        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddAllItems")
        End Try
    End Sub


    ''' <summary>
    ''' Runs the job named by e.ProcessName with cancelling disabled and a marquee progress bar. The
    ''' account loads use ReferenceTreeNode, ServerName and ISScanProfile, so those must be set
    ''' before the process starts.
    ''' </summary>
    Private Sub objStatusUpdater_ProcessStart(ByVal sender As Object, ByVal e As ProcessStartEventArgs) Handles objStatusUpdater.ProcessStart

        objStatusUpdater.CanCancel = False
        objStatusUpdater.MarqueeStyle = True
        Try
            Select Case e.ProcessName
                Case "AddItems"
                    AddAllItems()
                Case "AddAllDCAccounts"
                    Me.AddDCAllAccountsListToListView(Me.ReferenceTreeNode, Me.ServerName, IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), Me.ISScanProfile)
                Case "AddAllWKAccounts"
                    Me.AddAllWksAccountsListToListView(Me.ReferenceTreeNode, Me.ServerName, IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), Me.ISScanProfile)


            End Select
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "objStatusUpdater_ProcessStart")
        End Try

    End Sub

    ''' <summary>
    ''' Copies each row of the first list into the second unless an item with the same text already
    ''' exists there. The row's second column (text and Tag) is carried over as the new item's
    ''' column at index 1.
    ''' </summary>
    Private Sub FillListView_FromListView(ByRef objchklistview As ListView, ByRef objlistview As ListView)
        Dim objItem As New ListViewItem
        Dim strUserName As String = String.Empty
        Dim objRow As ListViewItem
        Dim objSubItem As ListViewItem.ListViewSubItem
        Dim strUserNameTag As String = String.Empty

        Try
            For Each objRow In objchklistview.Items
                If Not ListItemPresent(objlistview, objRow.Text) Then
                    ' Items.Add with key, text and image key creates the item with one subitem,
                    ' its own text. The Else branch therefore inserts the copied column after it.
                    objItem = objlistview.Items.Add(objRow.Text, objRow.Text, "")
                    If objItem.SubItems.Count > 2 Then
                        strUserName = objRow.SubItems(1).Text
                        strUserNameTag = objRow.SubItems(1).Tag
                        objItem.SubItems(0).Text = strUserName
                        objItem.SubItems(0).Tag = strUserNameTag
                    Else
                        objSubItem = New ListViewItem.ListViewSubItem
                        strUserName = objRow.SubItems(1).Text
                        objSubItem.Text = strUserName
                        objSubItem.Tag = objRow.SubItems(1).Tag
                        objItem.SubItems.Insert(1, objSubItem)
                    End If
                End If
            Next
        Catch ex As Exception
            ' Failures here are logged under the name "AllSelectedEnumAccounts".
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AllSelectedEnumAccounts")
        End Try

    End Sub

    ''' <summary>
    ''' Reads the DC-account rows stored for one server and adds each account as a child of
    ''' ReferenceNode through AddItem. Each row also sends a progress message. On Error Resume Next
    ''' means a failing open or read simply skips ahead, and the connection is still closed.
    ''' </summary>
    Public Sub AddDCAllAccountsListToListView(ByVal ReferenceNode As TreeNode, ByRef strServerName As String, ByRef strDBName As String, ByVal IsProfile As Boolean)
        'if something naughty happens dont worry continue what u r doing
        On Error Resume Next
        Dim strSelectQuery As String = String.Empty
        Dim objADOConObject As Object
        Dim objADORecObject As Object
        objADOConObject = Nothing
        objADORecObject = Nothing
        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            ' Stored server names carry a leading double backslash. For example, server "FS01" is
            ' matched as Quotes("\\FS01"). The SQL form qualifies the table with the database name
            ' given by the caller.
            strSelectQuery = "Select [Account Name],[Account Type],[ServerName] from [tblDCAllAccounts] where [ServerName] = " & NTFSAuditorCommon.mGlob.Quotes("\\" & strServerName)
        ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
            strSelectQuery = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblDCAllAccounts] where [ServerName] = " & NTFSAuditorCommon.mGlob.Quotes("\\" & strServerName)
        End If
        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            ' ADO is used through late-bound COM objects, so every member access below is resolved
            ' at run time.
            objADOConObject = CreateObject("ADODB.Connection")
            objADORecObject = CreateObject("ADODB.Recordset")

            If OpenConnection(objADOConObject, strDBName) Then
                If OpenRecordSet(objADORecObject, strSelectQuery, objADOConObject, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockBatchOptimistic) Then
                    Do While objADORecObject.EOF = False
                        If IsCancel Then Exit Do
                        Me.objStatusUpdater.OnProcessStatusUpdate("Loading account: " & objADORecObject("Account Name").value.ToString)
                        ' Invoke runs AddItem on the tree's owning thread and waits for it to
                        ' finish. When the caller is already on that thread, AddItem runs
                        ' directly.
                        Me.Invoke(New AddNodeToTree(AddressOf AddItem), ReferenceNode, objADORecObject("Account Name").value.ToString, objADORecObject("Account Type").value.ToString, IsProfile)
                        objADORecObject.MoveNext()

                    Loop

                End If

            End If

            ' Called whether or not the open succeeded.
            CloseConnection(objADOConObject)
        ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then

            ' Unlike the MDB path, the SQL connection is closed only when OpenDBConnectionEx
            ' succeeded.
            If OpenDBConnectionEx(objADOConObject, strDBName) Then
                If NTFSAuditorCommon.mGlob.OpenRecordsetEx(objADOConObject, objADORecObject, strSelectQuery) Then

                    Do While objADORecObject.EOF = False
                        If IsCancel Then Exit Do
                        Me.objStatusUpdater.OnProcessStatusUpdate("Loading account: " & objADORecObject("Account Name").value.ToString)
                        Me.Invoke(New AddNodeToTree(AddressOf AddItem), ReferenceNode, objADORecObject("Account Name").value.ToString, objADORecObject("Account Type").value.ToString, IsProfile)
                        objADORecObject.MoveNext()

                    Loop


                End If

                CloseDBConnectionEx(objADOConObject)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds an account keyed and titled by its name. The account type becomes the column at index 1
    ''' and keeps the full path in that column's Tag.
    ''' </summary>
    Private Sub FillChkListView(ByRef objChkListView As ListView, ByVal strAccName As String, ByVal strAccType As String, ByVal strAccFullPath As String)

        Dim objItem As ListViewItem
        objItem = objChkListView.Items.Add(strAccName, strAccName, "")
        If objItem.SubItems.Count > 1 Then
            objItem.SubItems(0).Text = strAccType
            objItem.SubItems(0).Tag = strAccFullPath
        Else
            Dim objSub As New ListViewItem.ListViewSubItem
            objSub.Text = strAccType
            objSub.Tag = strAccFullPath
            objItem.SubItems.Insert(1, objSub)
        End If
    End Sub

    ''' <summary>
    ''' Same flow as AddDCAllAccountsListToListView, but it reads the workstation/all-accounts table
    ''' filled by CollectAllPrincipalAccounts.
    ''' </summary>
    Public Sub AddAllWksAccountsListToListView(ByVal ReferenceNode As TreeNode, ByRef ServerName As String, ByRef strDBName As String, ByVal IsProfile As Boolean)
        On Error Resume Next

        Dim strSelectQuery As String = String.Empty
        Dim objADOConObject As Object
        Dim objADORecObject As Object
        objADOConObject = Nothing
        objADORecObject = Nothing

        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            ' The same "\\" prefix applies here. The table is tblAllAccounts for MDB and
            ' EnumerationtblAllAccounts in the named database for SQL.
            strSelectQuery = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName]= " & NTFSAuditorCommon.mGlob.Quotes("\\" & ServerName)
        ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
            strSelectQuery = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblAllAccounts] where [ServerName]= " & NTFSAuditorCommon.mGlob.Quotes("\\" & ServerName)
        End If
        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            objADOConObject = CreateObject("ADODB.Connection")
            objADORecObject = CreateObject("ADODB.Recordset")

            If OpenConnection(objADOConObject, strDBName) Then
                If OpenRecordSet(objADORecObject, strSelectQuery, objADOConObject, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockBatchOptimistic) Then
                    Do While objADORecObject.EOF = False
                        If IsCancel Then Exit Do
                        Me.objStatusUpdater.OnProcessStatusUpdate("Loading account: " & objADORecObject("Account Name").value.ToString)
                        Me.Invoke(New AddNodeToTree(AddressOf AddItem), ReferenceNode, objADORecObject("Account Name").value.ToString, objADORecObject("Account Type").value.ToString, IsProfile)
                        objADORecObject.MoveNext()

                    Loop

                End If

            End If

            CloseConnection(objADOConObject)
        ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then

            If OpenDBConnectionEx(objADOConObject, strDBName) Then
                If NTFSAuditorCommon.mGlob.OpenRecordsetEx(objADOConObject, objADORecObject, strSelectQuery) Then

                    Do While objADORecObject.EOF = False
                        If IsCancel Then Exit Do
                        Me.objStatusUpdater.OnProcessStatusUpdate("Loading account: " & objADORecObject("Account Name").value.ToString)
                        Me.Invoke(New AddNodeToTree(AddressOf AddItem), ReferenceNode, objADORecObject("Account Name").value.ToString, objADORecObject("Account Type").value.ToString, IsProfile)
                        objADORecObject.MoveNext()
                    Loop

                End If

                CloseDBConnectionEx(objADOConObject)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Enumerates all local principals of one machine through Enumerator.Collect, which takes
    ''' parallel arrays of targets, user names and passwords. Only slot 0 is filled. strDomain only
    ''' selects which stored credentials are used.
    ''' </summary>
    Private Sub CollectAllPrincipalAccounts(ByVal strDomain As String, ByVal strServer As String, ByVal blnIsProfile As Boolean)

        Dim strUserNames() As String = Nothing
        Dim strDomainNames() As String = Nothing
        Dim strPasswords() As String = Nothing
        Dim iIndex As Short = 0
        Dim oEnumerator As Enumerator

        Try
            GObj_DataHandler.GStr_Resource = "Power Search"
            GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"


            'Create object of type enumerator class

            oEnumerator = New Enumerator

            oEnumerator.GObj_DataHandler = GObj_DataHandler

            iIndex = 0
            ' ReDim to upper bound 1 gives each array two elements. Index 1 is left Nothing.
            ReDim strDomainNames(iIndex + 1), strUserNames(iIndex + 1), strPasswords(iIndex + 1)
            Dim strServerFullPath As String = strServer
            ' Drops everything up to and including the first backslash. For example, "CORP\FS01"
            ' becomes "FS01", while "\\FS01" becomes "\FS01" because only the first backslash is
            ' removed.
            If InStr(strServerFullPath, "\") Then
                strServerFullPath = Mid(strServerFullPath, InStr(strServerFullPath, "\") + 1)

            End If

            ' The first entry of the target array is the server name, not a domain name.
            strDomainNames(iIndex) = strServerFullPath
            Dim strUserName As String = String.Empty
            Dim strPassword As String = String.Empty
            NTFSAuditorCommon.ADConnectionManager.GetUserNamePasswordForDomain(strDomain, strUserName, strPassword)
            strUserNames(iIndex) = strUserName
            strPasswords(iIndex) = strPassword

            ' The Enumerator store must exist before Collect writes to it, as in
            ' CollectAllUserAndGroupAccounts.
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                GObj_DataHandler.CheckDb("Enumerator")
            ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If
            oEnumerator.Collect(strDomainNames, strUserNames, strPasswords, blnIsProfile)
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CollectAllPrincipalAccounts")
        Finally
            ' Runs after both success and a logged failure.
            oEnumerator = Nothing
            strDomainNames = Nothing

        End Try

    End Sub

    ''' <summary>
    ''' Loads DC accounts for several servers into a grid. strServerName is placed unchanged inside
    ''' IN (...), so the caller must pass an already quoted, comma-separated list such as
    ''' '\\FS01','\\FS02'. Rows already bound to the grid are merged into the new result, so
    ''' repeated calls build up the set.
    ''' </summary>
    Public Sub LoadDCAllAccountsListToListView(ByRef objgrdview As DataGridView, ByRef strServerName As String, ByRef strDBName As String)
        On Error Resume Next

        Dim objOleDBDataAdapter As OleDb.OleDbDataAdapter
        Dim objOLEConnection As OleDb.OleDbConnection
        Dim objSQLConnection As SqlConnection
        Dim objDataSet As DataSet
        Dim objSQLDataAdapter As SqlDataAdapter
        Dim strSelectQuery As String = String.Empty

        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            strSelectQuery = "Select [Account Name],[Account Type],[ServerName] as [Server Name] from [tblDCAllAccounts] where [ServerName] in  (" + strServerName + ")"
        ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
            strSelectQuery = "Select [Account Name],[Account Type],[ServerName] as [Server Name]  from [" + strDBName + "].dbo.[EnumerationtblDCAllAccounts] where [ServerName] in  (" + strServerName + ")"
        End If

        objOLEConnection = Nothing
        objOleDBDataAdapter = Nothing
        objSQLConnection = Nothing
        Dim objtable = New DataTable
        ' When the grid already has a data source, it is kept so its rows can be merged after the
        ' fill.
        If Not objgrdview.DataSource Is Nothing Then
            objtable = objgrdview.DataSource
        Else
            objgrdview.DataSource = Nothing
        End If
        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then

            If DomainTreeForms.DomainScanFunctions.OpenOLEDBConnection(objOLEConnection, strDBName) Then
                objOleDBDataAdapter = New OleDb.OleDbDataAdapter(strSelectQuery, objOLEConnection)
                objDataSet = New DataSet()
                objOleDBDataAdapter.Fill(objDataSet, "ResultTable")
                'if datagridview have result in datatable_before then merge the datatable_before and result datatable
                If Not objtable Is Nothing And objtable.Rows.Count > 0 Then
                    objDataSet.Tables("ResultTable").Merge(objtable)
                End If
                objgrdview.DataSource = objDataSet.Tables("ResultTable")
            End If
            DomainTreeForms.DomainScanFunctions.CloseOLEDBConnection(objOLEConnection)

        ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then


            ' Opened with an empty name. The query itself qualifies the table with strDBName.
            If DatabaseHelper.OpenSQLConnection(objSQLConnection, "") Then
                objSQLDataAdapter = New SqlClient.SqlDataAdapter(strSelectQuery, objSQLConnection)
                objDataSet = New DataSet()
                objSQLDataAdapter.Fill(objDataSet, "ResultTable")
                'if datagridview have result in datatable_before then merge the datatable_before and result datatable
                If Not objtable Is Nothing And objtable.Rows.Count > 0 Then
                    objDataSet.Tables("ResultTable").Merge(objtable)
                End If
                objgrdview.DataSource = objDataSet.Tables("ResultTable")

                objSQLDataAdapter = Nothing

            End If
            DatabaseHelper.CloseSQLConnection(objSQLConnection, False)
        End If

    End Sub


    Private Sub cmdOption_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub


    ''' <summary>
    ''' In Active Directory mode, gets the binding options and then refills the tree with domains.
    ''' No Handles clause ties it to a control.
    ''' </summary>
    Private Sub optMode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If NTFSAuditorCommon.ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.ActiveDirectory Then
            Dim strDomainNames As String = ""
            Dim realcall As Boolean = False
            NTFSAuditorCommon.ADConnectionManager.GetBindingOptions(strDomainNames, realcall, Nothing)
            Call FillTreeWithDomains(tvwUserListServers, False, False, "computers", False)
        End If
    End Sub

    Public Shared Sub AddItem(ByVal ReferenceNode As TreeNode, ByVal values As String, ByVal Type As String, ByVal isProfile As Boolean)
        Try
            If Not ReferenceNode.Nodes.ContainsKey("*$^&@" & values) Then
                ReferenceNode.Nodes.Add("*$^&@" & values, values, "unchecked1", "unchecked1")
                ReferenceNode.Nodes.Item("*$^&@" & values).Tag = "*$^&@" & Type
            End If
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddItem")
        End Try
    End Sub

    Private Sub cmdFind_Click(ByVal sender As Object, ByVal e As EventArgs) Handles FindButton.Click
        ' The blank check uses the trimmed text, but the untrimmed text is what gets searched.
        If Not String.IsNullOrEmpty(SearchTextBox.Text.Trim()) Then
            Call FindTreeViewItem(SearchTextBox.Text, tvwUserListServers, False)
        End If
    End Sub


    ''' <summary>
    ''' Highlights matching nodes in yellow and resets non-matching ones to white. Only nodes with
    ''' the "checked1", "unchecked1" or "users" image are tested, though every node's subtree is
    ''' searched.
    ''' </summary>
    Public Function FindTreeViewItem(ByVal strItemText As String, _
            ByRef tvwItem As TreeView, ByVal blnIgnore As Boolean) As Object
        Dim blnFindItem As Boolean = False
        Try
            Dim childnde As TreeNode
            For Each childnde In tvwItem.Nodes

                If childnde.ImageKey = "checked1" Or childnde.ImageKey = "unchecked1" Or childnde.ImageKey = "users" Then

                    ' Contains is case-sensitive, while the Equals test ignores case. So "ADMIN"
                    ' matches a node named "admin" but not one named "Administrators".
                    If childnde.Text.Contains(strItemText) Or childnde.Text.StartsWith(strItemText) Or String.Equals(childnde.Text, strItemText, StringComparison.InvariantCultureIgnoreCase) Then
                        childnde.BackColor = Color.Yellow
                    Else
                        childnde.BackColor = Color.White
                    End If

                End If


                ' Descends into every top-level node, whatever its image.
                SearchSubNodes(childnde, strItemText, blnIgnore)
            Next

        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FindTreeViewItem")
        End Try
        Return blnFindItem
    End Function

    ''' <summary>
    ''' Applies the same match and highlight rule to this node, then recurses into all of its
    ''' children.
    ''' </summary>
    Public Sub SearchSubNodes(ByRef Node As TreeNode, ByVal strSearchText As String, ByVal blnIgnore As Boolean)
        Try
            Dim str As String
            If Node.ImageKey = "checked1" Or Node.ImageKey = "unchecked1" Or Node.ImageKey = "users" Then



                str = Node.Text

                If str.Contains(strSearchText) Or str.StartsWith(strSearchText) Or String.Equals(Node.Text, strSearchText, StringComparison.InvariantCultureIgnoreCase) Then
                    Node.BackColor = Color.Yellow
                Else
                    Node.BackColor = Color.White
                End If


            End If
            'do this for all nodes
            If Node.Nodes.Count > 0 Then
                Dim childnde As TreeNode
                For Each childnde In Node.Nodes
                    SearchSubNodes(childnde, strSearchText, blnIgnore)
                Next
            End If
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SearchSubNodes")
        End Try
    End Sub

    ''' <summary>
    ''' Only the search text is cleared. Yellow highlights stay until the next search.
    ''' </summary>
    Private Sub cmdClear_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ClearButton.Click
        SearchTextBox.Clear()
    End Sub

    ''' <summary>
    ''' Empties the tree and sets the add-domains button's visibility by enumeration mode. No
    ''' Handles clause ties it to a control.
    ''' </summary>
    Private Sub cboHostOption_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            tvwUserListServers.Nodes.Clear()
            If NTFSAuditorCommon.ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.ActiveDirectory Then
                AddDomainsButton.Visible = True
            Else
                AddDomainsButton.Visible = False
            End If
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cboHostOption_SelectedIndexChanged")
        End Try
    End Sub

    ''' <summary>
    ''' Repeats Load's two fill calls after getting the binding options, but does not clear the tree
    ''' first.
    ''' </summary>
    Private Sub cmdAddRoot_Click(sender As Object, e As EventArgs) Handles AddDomainsButton.Click
        If NTFSAuditorCommon.ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.ActiveDirectory Then
            Dim strDomainNames As String = ""
            Dim realcall As Boolean = False
            NTFSAuditorCommon.ADConnectionManager.GetBindingOptions(strDomainNames, realcall, Nothing)

            Call FillTreeWithScanProfileComputersWithDomains(tvwUserListServers, False, False, "computers", True, True)
            Call FillTreeWithDomainsEXWithSeperator(tvwUserListServers, False, False, "computers", False)
        End If
    End Sub
    ''' <summary>
    ''' Enumerates accounts under each direct child tagged "scanserver", then walks each child's
    ''' subtree with TraverseSubNodeAndEnumerateUsers. Errors from the whole walk are caught here
    ''' and logged under "LoadSharesToTreeView".
    ''' </summary>
    Public Sub TraverseEachServerNodeAndEnumerateUsers(ByRef RootNode As TreeNode)
        Try
            If RootNode.Nodes.Count > 0 Then
                Dim ChildTN As TreeNode
                For Each ChildTN In RootNode.Nodes
                    Dim strWKC As String
                    Dim strDC As String
                    If ChildTN.Tag = "scanserver" Then
                        If Not (ChildTN.Parent Is Nothing) Then
                            If ChildTN.Parent.Tag = "DC" Then

                                If Not (ChildTN.Parent Is Nothing) Then
                                    strDC = ChildTN.Parent.Text
                                    ' The server enumerated is the dialog's current ServerName
                                    ' field, left by the last expand or load, not ChildTN.Text.
                                    Me.ServerName = Me.strServerName
                                    CollectAllUserAndGroupAccounts(Me.strServerName, strDC, False)
                                    Me.ReferenceTreeNode = ChildTN
                                    Me.ISScanProfile = True
                                    Me.AddDCAllAccountsListToListView(ChildTN, Me.strServerName, IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), True)
                                Else
                                    strWKC = String.Empty
                                    If Not ChildTN.Parent Is Nothing Then
                                        strWKC = ChildTN.Parent.Text
                                    End If
                                    CollectAllPrincipalAccounts(strWKC, Me.strServerName, False)
                                    Me.ServerName = Me.strServerName
                                    Me.ReferenceTreeNode = ChildTN

                                    Me.AddAllWksAccountsListToListView(ChildTN, Me.strServerName, IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), True)
                                End If

                            ElseIf ChildTN.Parent.Tag = "WKC" Then

                                strWKC = String.Empty
                                If Not ChildTN.Parent Is Nothing Then
                                    strWKC = ChildTN.Parent.Text
                                End If
                                CollectAllPrincipalAccounts(strWKC, Me.strServerName, False)
                                Me.ServerName = Me.strServerName
                                Me.ReferenceTreeNode = ChildTN
                                Me.AddAllWksAccountsListToListView(ChildTN, Me.strServerName, IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), True)
                            Else
                                strWKC = String.Empty
                                If Not ChildTN.Parent Is Nothing Then
                                    strWKC = ChildTN.Parent.Text
                                End If
                                CollectAllPrincipalAccounts(strWKC, Me.strServerName, False)
                                Me.ServerName = Me.strServerName
                                Me.ReferenceTreeNode = ChildTN
                                Me.AddAllWksAccountsListToListView(ChildTN, Me.strServerName, IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), True)

                            End If
                        End If
                    End If
                    Call TraverseSubNodeAndEnumerateUsers(ChildTN)

                Next
            End If
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadSharesToTreeView")

        End Try
    End Sub
    ''' <summary>
    ''' Depth-first walk that enumerates accounts for each "scanserver" node, using its parent's
    ''' text as the domain and the dialog's ServerName field as the server. It has no handler of its
    ''' own, so an exception goes to the caller's Catch.
    ''' </summary>
    Public Sub TraverseSubNodeAndEnumerateUsers(ByRef SubNode As TreeNode)
        Dim strWKC As String
        If SubNode.Tag = "scanserver" Then
            If Not (SubNode.Parent Is Nothing) Then
                Dim strDC As String
                If SubNode.Parent.Tag = "DC" Then
                    If Not (SubNode.Parent Is Nothing) Then
                        strDC = SubNode.Parent.Text
                        Me.ServerName = Me.strServerName
                        CollectAllUserAndGroupAccounts(Me.strServerName, strDC, False)
                        Me.ReferenceTreeNode = SubNode
                        Me.AddDCAllAccountsListToListView(SubNode, Me.strServerName, IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), True)
                    Else
                        strWKC = String.Empty
                        If Not SubNode.Parent Is Nothing Then
                            strWKC = SubNode.Parent.Text
                        End If
                        CollectAllPrincipalAccounts(strWKC, Me.strServerName, False)
                        Me.ServerName = Me.strServerName
                        Me.ReferenceTreeNode = SubNode
                        Me.AddAllWksAccountsListToListView(SubNode, Me.strServerName, IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), True)
                    End If
                ElseIf SubNode.Parent.Tag = "WKC" Then
                    strWKC = String.Empty
                    If Not SubNode.Parent Is Nothing Then
                        strWKC = SubNode.Parent.Text
                    End If
                    CollectAllPrincipalAccounts(strWKC, Me.strServerName, False)
                    Me.ServerName = Me.strServerName
                    Me.ReferenceTreeNode = SubNode
                    Me.AddAllWksAccountsListToListView(SubNode, Me.strServerName, IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), True)
                Else
                    strWKC = String.Empty
                    If Not SubNode.Parent Is Nothing Then
                        strWKC = SubNode.Parent.Text
                    End If
                    CollectAllPrincipalAccounts(strWKC, Me.strServerName, False)
                    Me.ServerName = Me.strServerName
                    Me.ReferenceTreeNode = SubNode
                    Me.AddAllWksAccountsListToListView(SubNode, Me.strServerName, IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), True)
                End If
            End If
        End If
        ' Recurses into every child, whether or not this node was enumerated.
        If SubNode.Nodes.Count > 0 Then
            Dim TempNode As TreeNode
            For Each TempNode In SubNode.Nodes
                Call TraverseSubNodeAndEnumerateUsers(TempNode)
            Next
        End If
    End Sub

End Class
End Namespace
