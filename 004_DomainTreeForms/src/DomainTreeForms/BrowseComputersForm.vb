' Lets the user pick servers for a scan profile by checking them in a domain and computer tree,
' and writes the picks back into a caller-supplied ListBox as upper-case DOMAIN\SERVER entries.
' The caller sets ProfileObject, SourceComputerListBox, AppPath and ErrorLogFileName before the
' form loads. Load builds the AuditDataUtility from those properties and deletes the server
' table's records. The first Activated fills tvwEnterprise with the profile's domains, each
' holding a placeholder child whose image key is "torch"; a domain whose first child still has
' that key is treated as not yet loaded. The ListBox's existing entries are copied into
' tvwHiddenSource so their domains get their computers loaded at once, click and key handlers keep
' parent and child check boxes in step, and OK loads any checked domain that is still unloaded
' before reading the checked servers back into the ListBox.
Option Explicit On
Imports NTFSAuditorCommon
Imports NTFSAuditorDomainScanner
Namespace DomainTreeForms
Friend Class BrowseComputersForm
	Inherits System.Windows.Forms.Form

    ' *************************************************************************************** '
    '                           NTFS SECURITY AUDITOR MANAGER                                 '
    ' *************************************************************************************** '
    ' ***************************** MODULE INFORMATION SECTION ****************************** '
    ' Description   : This Module acts as container form for simulating the Browse Dialog 
    '                 existing in older versions of NTFS Security Auditor Manager.
    '                 It provides an alternative way of selecting target locations for scanning.
    ' *************************************************************************************** '
    ' ******************************** FORMS , CONTROLS AND VARIABLES ************************ ' 
    ' BrowseComputersForm   : Form
    '
    ' cmdOK                 : CommandButton 
    '                           - Loads the records selected by the end-user i.e. Servers currently
    '                           checked into the ListBox control on the parent form. 
    ' cmdCancel             : CommandButton 
    '                           - Abandon All Actions and returns to the parent form.
    ' tvwEnterprise         : TreeView
    '                           - Displays a tree structure of Domains and Servers.
    ' img16by16             : System.Windows.Forms.ImageList 
    '  
    ' ************************************************************************************************************ ' 
    '                               EVENTS -  NTFS SECURITY AUDITOR MANAGER
    ' ************************************************************************************************************ '
    ' Form_Activate         : Loads the Domains of the Scan Profile and the Servers already selected, to allow
    '                         for multiple selection of Servers from the same Domain.  
    ' Form_Load             : Prepares the data access object and clears the list of Servers.

    ' *************************************************************************************** ' 
    ' *************************** VARIABLE DECLARATION SECTION ****************************** ' 

    ' -------------------------------------------------------------------------------------------------------------------- '
    ' -----------------------------PURELY INTERNAL VARIABLES DELARED AT THE PROGRAM/FORM LEVEL---------------------------- '
    ' -------------------------------------------------------------------------------------------------------------------- '

    Dim TgTObj As ScanProfile
    ''' <summary>
    ''' Handed to the AuditDataUtility in Load, so AppPath must be assigned before the form is
    ''' shown.
    ''' </summary>
    Private mstrAppPath As String
    ''' <summary>
    ''' Log file used by every error handler in this form; when ISEmpty reports it empty, the
    ''' handlers skip logging and only run their cleanup.
    ''' </summary>
    Private mstrErrLogFileName As String
    ''' <summary>
    ''' The caller's ListBox of DOMAIN\SERVER entries. It is read once on first activation to
    ''' rebuild the previous selection, and OK clears and refills it, so it must be assigned before
    ''' the form is activated.
    ''' </summary>
    Private mPControlSource As ListBox

    Dim mProfileName As String
    ''' <summary>
    ''' Set by KeyDown and cleared again before KeyDown returns.
    ''' </summary>
    Dim mblnSelection As Boolean
    ''' <summary>
    ''' False until the first Activated event. Activated fires again each time the form regains
    ''' focus, and rebuilding the trees then would clear them and lose the user's checks, so the
    ''' build runs only once.
    ''' </summary>
    Dim mblnFormCreationStatus As Boolean

    ' *************************************************************************************** ' 
    ' ****************************** CONSTANT DECLARATION SECTION *************************** ' 
    ' ******************************* MODULE SPECIFIC CONSTANTS ***************************** ' 
    Const mstrThisFormCaption As String = "frmBrowseComputers"
    ' *************************************************************************************** ' 
    ' ***************************** VARIABLE DECLARATION SECTION **************************** ' 
    ' *************************** CLASS TYPE VARIABLE DECLARATION SECTION ******************* '

    Dim clsADO As AuditDataUtility

    ' *************************************************************************************** ' 
    Private Shared formList As New ArrayList()
    ''' <summary>
    ''' Each instance registers a WeakReference in the shared formList under a lock, so the list by
    ''' itself does not keep a closed form alive.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()

        MyBase.New()

        ' ****************************************************************************************** '
        ' ******* Adding the Newly instantiated Form Instance into the Form Instances List ************* '
        '*********************************************************************************************** '

        SyncLock (formList)
            formList.Add(New WeakReference(Me))
        End SyncLock

        ' ****************************************************************************************** ' 
        ' ********************************* FORM INITIALIZATION ************************************ ' 
        ' ****************************************************************************************** ' 
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Must be set before Load: Load hands it to the AuditDataUtility, and the first Activated
    ''' calls its GetDomains to fill the tree in browser-service mode.
    ''' </summary>
    Public WriteOnly Property ProfileObject() As ScanProfile
        Set(ByVal Value As ScanProfile)
            TgTObj = Value
        End Set
    End Property

    Public Property ProfileName() As String
        Get
            Return mProfileName
        End Get
        Set(ByVal Value As String)
            mProfileName = Value
        End Set
    End Property

    Public Property AppPath() As String
        Get
            AppPath = mstrAppPath
        End Get
        Set(ByVal Value As String)
            mstrAppPath = Value
        End Set
    End Property

    ''' <summary>
    ''' The form keeps a reference to the caller's own ListBox rather than a copy, so OK changes the
    ''' caller's list directly.
    ''' </summary>
    Public WriteOnly Property SourceComputerListBox() As ListBox
        Set(ByVal Value As ListBox)
            mPControlSource = Value
        End Set
    End Property

    ''' <summary>
    ''' Read both by the AuditDataUtility created in Load and by this form's error handlers.
    ''' </summary>
    Public Property ErrorLogFileName() As String
        Get
            ErrorLogFileName = mstrErrLogFileName
        End Get
        Set(ByVal Value As String)
            mstrErrLogFileName = Value
        End Set
    End Property

    ''' <summary>
    ''' Closes without touching mPControlSource, so the caller's list keeps the entries it had
    ''' before the form opened.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Walks only the direct children of the Enterprise root, which are the domain nodes. A checked
    ''' domain that still holds its torch placeholder is loaded first and all its children are
    ''' checked; then every checked child of every domain is appended. If the tree is empty, the
    ''' caller's list is left unchanged.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Dim lnode As System.Windows.Forms.TreeNode

        If tvwEnterprise.Nodes.Count > 0 Then
            ' The list is rebuilt from scratch, so previous entries whose domain is not in
            ' tvwEnterprise are dropped.
            mPControlSource.Items.Clear()

            lnode = tvwEnterprise.Nodes.Item(0).FirstNode    'Get the First Domain
            While Not lnode Is Nothing
                If lnode.Checked Then
                    If lnode.GetNodeCount(False) > 0 Then
                        ' A torch first child means this domain's computers were never fetched,
                        ' for example when it was checked without being expanded, so they are
                        ' loaded here before its checked children are read.
                        If lnode.FirstNode.ImageKey = "torch" Then

                            If ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.BrowserService Then
                                ' Passes the AuditDataUtility and the same source argument Load
                                ' used when deleting records: the Hosts.lst path for an MDB back
                                ' end, and otherwise a name built from this machine's name.
                                LoadComputersToTree(IIf(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, mGlob.CurrentPath("Hosts.lst", True), "NTFSSecurityAuditor-" & My.Computer.Name), lnode, clsADO, tvwEnterprise, mstrErrLogFileName, "SCPRCOMP")
                            ElseIf ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.ActiveDirectory Then
                                LoadComputersToTreeForAD(lnode, tvwEnterprise, mstrErrLogFileName, "SCPRCOMP")
                            End If

                            ' Checks every direct child, so a checked domain contributes all of
                            ' its computers.
                            CheckOrUncheckChildNodes(lnode, True)
                        End If
                    End If
                End If

                'This extracts the checked Records in the ListBox
                Call AddRecordsFromTreeToListBox(lnode)

                lnode = lnode.NextNode
            End While

            ' Selects the first entry only when something was added; setting SelectedIndex to 0 on
            ' an empty ListBox throws ArgumentOutOfRangeException.
            If mPControlSource.Items.Count > 0 Then
                mPControlSource.SelectedIndex = 0
            End If
        End If

        Me.Close()

    End Sub

    ''' <summary>
    ''' Builds each entry from the domain node's text and the checked child's text, then upper-cases
    ''' it. For example, domain text corp and child text fs01 give CORP\FS01. Only direct children
    ''' are read.
    ''' </summary>
    Private Sub AddRecordsFromTreeToListBox(ByRef pNode As TreeNode)
        Dim lnode As System.Windows.Forms.TreeNode
        lnode = pNode.FirstNode
        While Not lnode Is Nothing
            If lnode.Checked = True Then
                mPControlSource.Items.Add(UCase(pNode.Text & "\" & lnode.Text))
            End If
            lnode = lnode.NextNode
        End While
    End Sub

    ''' <summary>
    ''' Counts checked direct children only, ignoring grandchildren. It returns 0 for Nothing or for
    ''' a node without children.
    ''' </summary>
    Private Function GetCheckedSubNodeCount(ByRef pNode As TreeNode) As Short
        Dim lnode As System.Windows.Forms.TreeNode
        GetCheckedSubNodeCount = 0

        If Not pNode Is Nothing Then
            lnode = pNode.FirstNode
            While Not lnode Is Nothing
                If lnode.Checked = True Then
                    GetCheckedSubNodeCount = GetCheckedSubNodeCount + 1
                End If
                lnode = lnode.NextNode
            End While
        End If

    End Function

    ''' <summary>
    ''' Recomputes the parent's check box from its children: it is checked only when every direct
    ''' child is checked. For example, a domain with 3 servers of which 2 are checked gives 2
    ''' &lt;&gt; 3 and stays unchecked, while checking the third gives 3 = 3 and checks it. A node
    ''' with no parent is left alone.
    ''' </summary>
    Private Sub CheckParentNodeIfAllChildNodesAreChecked(ByRef pNode As TreeNode)
        Dim lnode As System.Windows.Forms.TreeNode

        lnode = pNode.Parent
        If Not lnode Is Nothing Then
            'Test If All Child Nodes Are Checked
            Dim intCheckedCount As Integer
            Dim intNodeCount As Integer
            intCheckedCount = GetCheckedSubNodeCount(lnode)
            intNodeCount = lnode.GetNodeCount(False)

            If intCheckedCount = intNodeCount Then
                lnode.Checked = True
            Else
                lnode.Checked = False
            End If

        End If
    End Sub

    ''' <summary>
    ''' Sets every direct child of pNode to pChecked and leaves deeper levels untouched. Applied to
    ''' the Enterprise root, it therefore toggles the domain nodes but not their computers.
    ''' </summary>
    Private Sub CheckOrUncheckChildNodes(ByRef pNode As TreeNode, ByVal pChecked As Boolean)
        Dim lnode As System.Windows.Forms.TreeNode

        If Not pNode Is Nothing Then
            lnode = pNode.FirstNode
            If lnode.Checked = True Or lnode.Checked = False Then
                While Not lnode Is Nothing
                    If pChecked = True Then
                        lnode.Checked = True
                    Else
                        lnode.Checked = False
                    End If

                    lnode = lnode.NextNode
                End While
            End If
        End If
    End Sub

    ''' <summary>
    ''' Order matters here. tvwEnterprise is filled with domains first, then tvwHiddenSource is
    ''' built from the caller's list, and the post-processing step matches the two trees by node
    ''' key, so it needs both in place.
    ''' </summary>
    Private Sub BrowseComputersForm_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        If Not mblnFormCreationStatus Then
            mblnFormCreationStatus = True
            'Transfer the Domains of the Scan Profile into The TreeView
            If ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.ActiveDirectory Then
                TransferSelectedServersForAD(tvwEnterprise)
            Else
                TransferSelectedServers(tvwEnterprise)
            End If
            Call LoadDomainsToTree(mPControlSource, tvwHiddenSource)
            Call PerformPostProcessingForTreeView()
        End If
    End Sub

    Private Sub BrowseComputersForm_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim FileName As String

        Dim SubKey As Object
        SubKey = Nothing

        FileName = String.Empty

        ' Cleared here so the next Activated event builds the trees.
        mblnSelection = False
        mblnFormCreationStatus = False

        ' Only the hidden tree gets its ImageList here; tvwEnterprise receives it when the domain
        ' tree is built.
        tvwHiddenSource.ImageList = img16by16

        clsADO = New AuditDataUtility
        clsADO.AppPath = AppPath
        clsADO.ErrorLogFileName = ErrorLogFileName
        clsADO.ProfileObject = TgTObj

        ' The button that rebinds to another directory is shown only in Active Directory mode,
        ' which matches the guard in cmdNewDirectoryContext_Click.
        If ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.ActiveDirectory Then
            cmdNewDirectoryContext.Visible = True
        Else
            cmdNewDirectoryContext.Visible = False
        End If

        Dim DatabaseName As String
        ' The table name depends on the back end: tblServers for MDB, and the SCPRCOMP-prefixed
        ' table otherwise. Both names are bracketed.
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            DatabaseName = "[tblServers]"
        Else
            DatabaseName = "[SCPRCOMPtblServers]"
        End If

        'Clear All Records in tblServers 
        Call clsADO.DeleteRecords(DatabaseName, IIf(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, mGlob.CurrentPath("Hosts.lst", True), "NTFSSecurityAuditor-" & My.Computer.Name), "")

    End Sub


    Private Sub BrowseComputersForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Releases the form's reference to the data utility once the form has closed.
        clsADO = Nothing
    End Sub


    ''' <summary>
    ''' Rebuilds the caller's DOMAIN\SERVER entries as a tree under an Enterprise root. Each
    ''' distinct domain gets one node keyed in lower case, and each server node is keyed by the
    ''' whole lower-cased entry. For example, CORP\FS01 gives InStr 5, parent CORP and child FS01,
    ''' which yields domain key corp and a server node keyed corp\fs01 with text FS01.
    ''' </summary>
    Private Sub LoadDomainsToTree(ByRef pControlSource As ListBox, ByRef pHiddenTreeView As TreeView)
        On Error GoTo ErrLine

        ' ********************************************************************************************************************** '
        '   Parameters      : pControlSource is the ListBox Control containing the List of   
        '                     selected Servers in the form DOMAIN\SERVER.
        '                     pHiddenTreeView is the TreeView that receives the Domains and
        '                     Servers of that List.
        ' ********************************************************************************************************************** '

        Dim i As Integer
        Dim strNew As String
        Dim lCount As Integer
        Dim startPos As Short
        Dim strParent As String
        Dim strChild As String
        Dim mNode As System.Windows.Forms.TreeNode
        Dim iNode As System.Windows.Forms.TreeNode

        iNode = Nothing
        mNode = Nothing

        ' With an empty list no root is added, so PerformPostProcessingForTreeView finds no nodes
        ' and loads nothing.
        If pControlSource.Items.Count > 0 Then
            lCount = pControlSource.Items.Count - 1

            'Add the Enterprise Branch
            iNode = pHiddenTreeView.Nodes.Add("Enterprise")

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            For i = 0 To lCount
                'Get the Name Of The Domain From The List
                strNew = Microsoft.VisualBasic.Compatibility.VB6.Support.GetItemString(pControlSource, i)
                ' For an entry without a backslash, InStr returns 0 and Mid with a length of -1
                ' raises an error. That jumps to ErrLine, so the remaining entries are not added.
                startPos = InStr(strNew, "\")
                strParent = Mid(strNew, 1, startPos - 1)
                strChild = Mid(strNew, startPos + 1)

                ' Looks up the domain by its lower-case key, so several servers of the same domain
                ' share one domain node.
                Call GetTreeNode(LCase(strParent), pHiddenTreeView, mNode)

                If mNode Is Nothing Then
                    'Add the Domain Node
                    mNode = iNode.Nodes.Add(LCase(strParent), UCase(strParent))
                End If

                ' Find searches the whole hidden tree for the domain key and uses the first match;
                ' the server is added under that match with the full entry as its key.
                If Not mNode Is Nothing Then
                    'Add the Server Node
                    pHiddenTreeView.Nodes.Find(mNode.Name, True)(0).Nodes.Add(LCase(strNew), UCase(strChild))
                End If
            Next
        End If

' Reached both on success and after an error has been logged, so the wait cursor is restored
' either way.
CloseNow:
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Exit Sub
ErrLine:
        If ISEmpty(mstrErrLogFileName) = False Then
            WriteToLogFile(mstrErrLogFileName, Err.Number, Err.Description, "frmBrowseComputers", "TransferSelectedServers", Nothing)
        End If
        Resume CloseNow

    End Sub

    ''' <summary>
    ''' For each domain named in the caller's list, finds the tvwEnterprise domain node with the
    ''' same lower-case key and loads its computers at once, so the user does not have to expand
    ''' those domains first. Domains that are absent from the domain tree get no match and are
    ''' skipped.
    ''' </summary>
    Private Sub PerformPostProcessingForTreeView()
        Dim ichildNode As System.Windows.Forms.TreeNode
        ichildNode = Nothing

        Dim lnode As System.Windows.Forms.TreeNode
        lnode = Nothing

        Dim strKey As String

        If tvwHiddenSource.Nodes.Count > 0 Then
            ichildNode = tvwHiddenSource.Nodes.Item(0).FirstNode

            While Not ichildNode Is Nothing
                'Find the Domain Node and load its Computers.
                strKey = ichildNode.Name
                Call GetTreeNode(strKey, tvwEnterprise, lnode)
                If Not lnode Is Nothing Then
                    ' In browser-service mode the AuditDataUtility-based loader is used; in any
                    ' other mode the Active Directory loader is used.
                    If ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.BrowserService Then
                        LoadComputersToTree(IIf(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, mGlob.CurrentPath("Hosts.lst", True), "NTFSSecurityAuditor-" & My.Computer.Name), lnode, clsADO, tvwEnterprise, mstrErrLogFileName, "SCPRCOMP")
                    Else
                        LoadComputersToTreeForAD(lnode, tvwEnterprise, mstrErrLogFileName, "SCPRCOMP")
                    End If
                End If
                ichildNode = ichildNode.NextNode
            End While
        End If
    End Sub

    ''' <summary>
    ''' A key that is not ignored replays the click logic on the selected node, so toggling a check
    ''' box from the keyboard cascades like a mouse click. When the key is ignored, nothing is
    ''' replayed and mblnSelection is cleared before KeyDown returns.
    ''' </summary>
    Private Sub tvwEnterprise_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles tvwEnterprise.KeyDown

        ' KeyCode is narrowed to Short before it is passed to IgnoreKeyboardInputForNodeSelection.
        Dim KeyAscii As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        mblnSelection = False
        If Not tvwEnterprise.SelectedNode Is Nothing Then
            mblnSelection = IgnoreKeyboardInputForNodeSelection(KeyAscii)

            If mblnSelection = False Then
                KeyAscii = 0
                ' The replay passes the selected node with no mouse button. mblnSelection is False
                ' at this point, so the early-exit guard in NodeMouseClick does not stop it.
                Call tvwEnterprise_NodeMouseClick(tvwEnterprise, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwEnterprise.SelectedNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
            End If
            mblnSelection = False
        End If

    End Sub

    ''' <summary>
    ''' A leaf node updates its parent's check box from its siblings, while a node with children
    ''' pushes its own check state down to its direct children. Because the node comes from the
    ''' event arguments, the same logic serves real clicks and the replays made by KeyDown and
    ''' SelectTreeNodeForHiddenControl.
    ''' </summary>
    Private Sub tvwEnterprise_NodeMouseClick(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwEnterprise.NodeMouseClick

        'Check/Uncheck SubNodes
        Dim lnode As System.Windows.Forms.TreeNode

        lnode = eventArgs.Node

        ' When mblnSelection is set, the call is consumed: the flag is reset and nothing
        ' propagates.
        If mblnSelection = True Then
            mblnSelection = False
            Exit Sub
        End If

        ' A domain that still holds only its torch placeholder has one child, so it takes the
        ' propagating branch and not the leaf branch.
        If lnode.GetNodeCount(False) = 0 Then
            'Check Parent Node Status
            CheckParentNodeIfAllChildNodesAreChecked(lnode)
        Else
            If lnode.Checked = True Then
                Call CheckOrUncheckChildNodes(lnode, True)
            Else
                Call CheckOrUncheckChildNodes(lnode, False)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Matching is done only by node Name, so it reaches only those tvwEnterprise nodes whose keys
    ''' equal the hidden tree's lower-case keys; children without a match are skipped.
    ''' </summary>
    Private Sub SelectTreeNodeForHiddenControl(ByRef pTreeNode As TreeNode)
        ' ********************************************************************************************************************** '
        '   Parameters      : pTreeNode is the Treenode Object containing the corresponding 
        '                     Domain or Machine being highlighted in tvwEnterprise 
        '                     TreeView Control
        '   Activity        : For each child of the corresponding Treenode in tvwHiddenSource,
        '                     the matching Treenode in tvwEnterprise propagates its check state.
        ' ********************************************************************************************************************** '

        Dim eTreeNode As System.Windows.Forms.TreeNode
        Dim iTreeNode As System.Windows.Forms.TreeNode
        Dim qTreeNode As System.Windows.Forms.TreeNode

        eTreeNode = Nothing
        iTreeNode = Nothing
        qTreeNode = Nothing


        Call GetTreeNode(pTreeNode.Name, tvwHiddenSource, iTreeNode)

        'Check the New Corresponding Node
        If Not iTreeNode Is Nothing Then

            If iTreeNode.GetNodeCount(False) > 0 Then
                qTreeNode = iTreeNode.FirstNode
                While Not qTreeNode Is Nothing
                    'Call the tvwEnterprise Routine to Perform the Necessary Node Assignments for Check Propogation
                    Call GetTreeNode(qTreeNode.Name, tvwEnterprise, eTreeNode)
                    If Not eTreeNode Is Nothing Then
                        Call tvwEnterprise_NodeMouseClick(tvwEnterprise, New System.Windows.Forms.TreeNodeMouseClickEventArgs(eTreeNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
                    End If
                    qTreeNode = qTreeNode.NextNode
                End While
            End If
        End If

    End Sub

    ''' <summary>
    ''' Window redraw is suspended with LockWindowUpdate while the tree is cleared and refilled, and
    ''' it is released at CloseNow on both the normal path and the error path.
    ''' </summary>
    Private Sub TransferSelectedServers(ByRef pTreeView As TreeView)
        ' ********************************************************************************************************************** '
        '   Parameters      : pTreeView is the TreeView that receives the Domains of the Scan Profile.
        '   Activity        : This Routine transfers the Domains of the Scan Profile into the TreeView,
        '                     each with a placeholder node until its Servers are loaded.
        ' ********************************************************************************************************************** '

        On Error GoTo ErrLine
        Dim lnode As Windows.Forms.TreeNode
        Dim intCounter As Integer
        Dim intUBound As Integer

        Dim iNode As System.Windows.Forms.TreeNode

        Dim strDomainName As String
        Dim ServerNode As Object
        Dim ShareNode As Object
        ServerNode = Nothing
        ShareNode = Nothing
        iNode = Nothing
        lnode = Nothing

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        LockWindowUpdate(Me.Handle.ToInt32)

        ' Clearing discards any computers already loaded and any checks, so each rebuild restarts
        ' the selection.
        pTreeView.Nodes.Clear()

        'Set the Image List
        pTreeView.ImageList = img16by16

        'Add Enterprise Node
        iNode = pTreeView.Nodes.Add("", "Enterprise", "net", "net")


        ' ServerNode is indexed as the array of domain names and ShareNode is used as their count,
        ' so the loop runs from 0 to count - 1 and a count of 0 adds no domains.
        If TgTObj.GetDomains(ServerNode, ShareNode) Then
            If Not IsNothing(ServerNode) = True Then
                intUBound = ShareNode - 1
                ' Each domain is keyed by its lower-case name and shown in upper case; that
                ' lower-case key is what PerformPostProcessingForTreeView matches against the
                ' hidden tree.
                For intCounter = 0 To intUBound
                    strDomainName = ServerNode(intCounter)

                    'Add the Domain Node to the TreeView
                    lnode = iNode.Nodes.Add(LCase(strDomainName), UCase(strDomainName), "aunchecked", "aunchecked")
                    'Add Torch Image
                    lnode.Nodes.Add("", "Searching for Computers...", "torch", "torch")
                Next

                ' Only the root is expanded, so domains stay collapsed and their computers are
                ' fetched when tvwEnterprise_AfterExpand sees the torch child.
                pTreeView.Nodes(0).Expand()
                pTreeView.Nodes(0).ForeColor = SystemColors.Highlight

            End If
        End If

' Reached after success or after a logged error, so window updates are always unlocked and the
' cursor restored.
CloseNow:
        LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        If Not IsNothing(ServerNode) Then
            ServerNode = Nothing
        End If
        Exit Sub
ErrLine:
        If ISEmpty(mstrErrLogFileName) = False Then
            WriteToLogFile(mstrErrLogFileName, Err.Number, Err.Description, "frmBrowseComputers", "LoadDomainsToTree", Nothing)
        End If
        Resume CloseNow

    End Sub

    ''' <summary>
    ''' Builds the same tree shape as TransferSelectedServers, but takes the domain names from
    ''' ADConnectionManager.GetDomainsADForScanProfile. If that call returns False, the tree keeps
    ''' only the Enterprise root.
    ''' </summary>
    Private Sub TransferSelectedServersForAD(ByRef pTreeView As TreeView)
        On Error GoTo ErrLine
        Dim lnode As System.Windows.Forms.TreeNode
        Dim DomainList As New List(Of String)
        Dim iNode As System.Windows.Forms.TreeNode
        iNode = Nothing
        lnode = Nothing

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Dim strDomainName As String
        LockWindowUpdate(Me.Handle.ToInt32)

        pTreeView.Nodes.Clear()

        'Set the Image List
        pTreeView.ImageList = img16by16

        'Add Enterprise Node
        iNode = pTreeView.Nodes.Add("", "Enterprise", "net", "net")

        If ADConnectionManager.GetDomainsADForScanProfile(DomainList, True) Then
            For Each strDomainName In DomainList
                'Add the Domain Node to the TreeView
                lnode = iNode.Nodes.Add(LCase(strDomainName), UCase(strDomainName), "aunchecked", "aunchecked")
                'Add Torch Image
                lnode.Nodes.Add("", "Searching for Computers...", "torch", "torch")
            Next

            pTreeView.Nodes(0).Expand()
            pTreeView.Nodes(0).ForeColor = SystemColors.Highlight
        End If

CloseNow:
        LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Exit Sub
ErrLine:
        If ISEmpty(mstrErrLogFileName) = False Then
            WriteToLogFile(mstrErrLogFileName, Err.Number, Err.Description, "frmBrowseComputers", "LoadDomainsToTreeForAD", Nothing)
        End If
        Resume CloseNow

    End Sub

    ''' <summary>
    ''' Asks ADConnectionManager for new binding options, then rebuilds the domain tree. The rebuild
    ''' clears tvwEnterprise, so loaded computers and checks are lost, and tvwHiddenSource is not
    ''' applied again.
    ''' </summary>
    Private Sub cmdNewDirectoryContext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNewDirectoryContext.Click
        Try
            If ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.ActiveDirectory Then
                ADConnectionManager.GetBindingOptions("", False, Nothing)
                TransferSelectedServersForAD(tvwEnterprise)
            End If

        Catch ex As Exception
            If ISEmpty(mstrErrLogFileName) = False Then
                WriteToLogFile(mstrErrLogFileName, Err.Number, Err.Description, "frmBrowseComputers", "cmdNewDirectoryContext_Click", Nothing)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Loads a domain's computers on expansion, but only while its first child carries the torch
    ''' image. Expanding the Enterprise root also reaches this handler, but the root's first child
    ''' is a domain node, so nothing is loaded.
    ''' </summary>
    Public Sub tvwEnterprise_AfterExpand(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles tvwEnterprise.AfterExpand
        Dim lnode As System.Windows.Forms.TreeNode

        lnode = eventArgs.Node
        ' Selecting the expanded node makes it the SelectedNode that the KeyDown handler replays
        ' clicks on.
        tvwEnterprise.SelectedNode = lnode

        If lnode.GetNodeCount(False) > 0 Then
            If lnode.FirstNode.ImageKey = "torch" Then
                'Post The Torch
                System.Windows.Forms.Application.DoEvents()
                LockWindowUpdate(Me.Handle.ToInt32)

                If ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.BrowserService Then
                    LoadComputersToTree(IIf(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, mGlob.CurrentPath("Hosts.lst", True), "NTFSSecurityAuditor-" & My.Computer.Name), lnode, clsADO, tvwEnterprise, mstrErrLogFileName, "SCPRCOMP")
                Else
                    LoadComputersToTreeForAD(lnode, tvwEnterprise, mstrErrLogFileName, "SCPRCOMP")
                End If

                ' Releases the redraw lock once the load has finished, so the tree repaints with
                ' its new children.
                LockWindowUpdate(0)
            End If
        End If
    End Sub
End Class
End Namespace
