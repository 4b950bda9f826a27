' Builds a selectable tree of shared folders, grouped by domain, then host, then share path, and
' closes with OK or Cancel so the caller can read which shares were checked. Each loader reads
' host names for a task from tblHostsListForObjectEnum and checks tblStatus for an existing
' shares-enumeration row per host. If a host lacks one, or on refresh, the enumerator runs;
' tblShares rows for those hosts are then added to the tree, and each newly added share is also
' recorded in colSharedFoldersInfo. Every database step branches on the Access (MDB) or SQL
' backend, and SQL table names get a resource prefix. Check-state propagation between parents and
' children is handed to DatabaseHelper, and the OK button is recomputed after every change.
Imports ReportScheduling

Namespace NTFSAUDITOR
Public Class frmShareFolderSelection

    ''' <summary>
    ''' Source identifier passed to WriteToLog by most handlers here; two methods further down pass
    ''' the same text as a literal instead.
    ''' </summary>
    Private Const THIS_FILE_NAME As String = "NTFSPermAuditor-frmShareFolderSelection"
    ''' <summary>
    ''' Holds one SharedFolderInfo per share node added by AddSharestoRespectiveDomain, keyed by the
    ''' lower-cased share path. ProcessSpecicUserShareInput replaces it with a new Collection on
    ''' every call, while the other paths create it only when it is Nothing.
    ''' </summary>
    Public colSharedFoldersInfo As Collection
    Private blnOptionRestored As Boolean = False ' To find whether result opitons restored from previous session
    ''' <summary>
    ''' KeyDown sets this flag and the next NodeMouseClick clears it and returns early, so one
    ''' keyboard action and the click that follows it are not both treated as check toggles.
    ''' </summary>
    Private blnFlarPressedForChildLoad As Boolean = False ' To load child nodes only once when '+' is pressed
    ''' <summary>
    ''' Report settings read by the loaders: ReportName and IsSearchLoaded gate the Activated
    ''' handler, IsSearchReport picks the loader, and TempReportName or SearchReportName give the
    ''' task whose host list is read. It starts as a new SearchInfo and is replaced through
    ''' OBJReportInfo.
    ''' </summary>
    Private mobjReportInfo As New NTFSAuditorCommon.SearchInfo
    Private strTempReportName As String = String.Empty ' To store category reports in temp report name
    Private strSearchReportName As String = String.Empty ' To store category reports in temp report name
    ''' <summary>
    ''' Read only in cmdAddServer_Click; while it stays False, closing the enterprise dialog always
    ''' reloads the tree.
    ''' </summary>
    Private blnIsSharedModuleLoaded As Boolean = False
    ''' <summary>
    ''' Scratch holder for the SharedFolderInfo being added in AddSharestoRespectiveDomain; it is
    ''' set back to Nothing right after it is added to the collection.
    ''' </summary>
    Private objSharedFolderInfo As NTFSAuditorCommon.SharedFolderInfo
    ''' <summary>
    ''' Backing field for ReferenceListView. Form_Load restores checks from
    ''' OBJReportInfo.ReferenceListView instead, not from this field.
    ''' </summary>
    Private mlstViwReference As ListView

#Region " Treeview Handling "

    ''' <summary>
    ''' Fires for user clicks and for every programmatic Checked change, including those made by
    ''' SelectAllNodes and the DatabaseHelper propagation calls, so the OK button always reflects
    ''' the current tree.
    ''' </summary>
    Private Sub trvShares_AfterCheck(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles ShareTree.AfterCheck
        OkButton.Enabled = IsAnyNodeCheckedbyTreeview(ShareTree)
    End Sub

    ''' <summary>
    ''' The selected node's check state is flipped, the propagation helpers run against the flipped
    ''' value, and then the flip is undone. The node ends as it started, while its children and
    ''' ancestors are updated as if it had been toggled.
    ''' </summary>
    Private Sub trvShares_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ShareTree.KeyDown

        Dim nodSelectedNode As Windows.Forms.TreeNode
        Dim intWparam As Short = e.KeyCode
        ' Integer division by 65536 drops the low 16 bits of KeyData, where the key code lives,
        ' and keeps the modifier flags. For example, Ctrl+A is 0x20041, which gives 2.
        Dim intLparam As Short = e.KeyData \ 65536 '65536 = 2^16

        ' Cleared first so a value left over from an earlier key cannot suppress the next mouse
        ' click.
        blnFlarPressedForChildLoad = False

        ' With nothing selected there is no node to toggle.
        If Me.ShareTree.SelectedNode Is Nothing Then Exit Sub

        ' skip foderIcon key
        If Me.ShareTree.SelectedNode.ImageKey = "Report" Then
            Exit Sub
        End If

        ' The helper decides from the key code alone whether this key should be ignored as a
        ' toggle. A True result also makes the following NodeMouseClick return without
        ' propagating.
        blnFlarPressedForChildLoad = DatabaseHelper.IgnoreKeyboardInputForNodeSelection(intWparam)

        If Not blnFlarPressedForChildLoad Then

            intWparam = 0

            nodSelectedNode = ShareTree.SelectedNode
            ' Change the check state of the node
            nodSelectedNode.Checked = IIf(nodSelectedNode.Checked, False, True)

            ' A leaf only needs its ancestors updated. A branch first pushes its own state down to
            ' every child, then updates its ancestors if it has a parent.
            If nodSelectedNode.GetNodeCount(False) = 0 Then
                DatabaseHelper.SetParentNode(nodSelectedNode)
            Else

                ' The extra parentheses pass Checked by value, so the helper cannot change the
                ' node's own state through this argument.
                Call DatabaseHelper.SetChildNodes(nodSelectedNode, (nodSelectedNode.Checked))

                If nodSelectedNode.Parent IsNot Nothing Then
                    ' Set the state of the current group
                    Call DatabaseHelper.SetParentNode(nodSelectedNode)
                End If

            End If

            ' Get back to its original check state
            nodSelectedNode.Checked = IIf(nodSelectedNode.Checked, False, True)
        End If

    End Sub

    ''' <summary>
    ''' By the time this runs, the click has already set the node's own Checked value. This handler
    ''' only pushes that value to children and updates ancestors, and it mirrors the leaf and branch
    ''' split used in KeyDown.
    ''' </summary>
    Private Sub trvShares_NodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles ShareTree.NodeMouseClick

        Dim CurrentNode As Windows.Forms.TreeNode = e.Node

        ' Clearing the flag here means a KeyDown suppresses exactly one click.
        If blnFlarPressedForChildLoad Then
            blnFlarPressedForChildLoad = False
            Exit Sub
        End If

        ' skip foderIcon key
        If CurrentNode.ImageKey = "Report" Then

            ' A "Report" node gets focus and selection only; its check state is not propagated.
            ShareTree.Focus()
            ShareTree.SelectedNode = CurrentNode

        Else

            ' A leaf updates its ancestors and stops, because it has no children to set.
            If CurrentNode.GetNodeCount(False) = 0 Then
                DatabaseHelper.SetParentNode(CurrentNode)
                Exit Sub
            End If

            DatabaseHelper.SetChildNodes(CurrentNode, (CurrentNode.Checked))

            If Not CurrentNode.Parent Is Nothing Then
                DatabaseHelper.SetParentNode(CurrentNode)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Walks the tree depth first and stops at the first checked node at any depth. A tree with no
    ''' nodes returns False, which disables OK.
    ''' </summary>
    Private Function IsAnyNodeCheckedbyTreeview(ByRef trvCtl As System.Windows.Forms.TreeView) As Boolean

        Dim blnIsNodeSelected As Boolean = False
        Dim nodNode As Windows.Forms.TreeNode

        For Each nodNode In trvCtl.Nodes
            If nodNode.Checked Then
                blnIsNodeSelected = True
                Exit For
            Else
                ' The helper can only turn the flag from False to True, so testing it after each
                ' top-level node lets the outer loop stop early.
                Call ScanForChildNodeStastus(nodNode, blnIsNodeSelected)
                If blnIsNodeSelected Then Exit For
            End If
        Next

        Return blnIsNodeSelected

    End Function

    ''' <summary>
    ''' Recursive search. A checked node ends its branch at once without visiting its children, and
    ''' callers must start blnFound as False because this method never resets it.
    ''' </summary>
    Private Sub ScanForChildNodeStastus(ByVal nodRefNode As System.Windows.Forms.TreeNode, ByRef blnFound As Boolean)

        Dim nodChildNode As Windows.Forms.TreeNode

        If nodRefNode.Checked Then
            blnFound = True
        Else
            For Each nodChildNode In nodRefNode.Nodes
                ScanForChildNodeStastus(nodChildNode, blnFound)
                If blnFound Then Exit For
            Next

        End If

    End Sub

#End Region

    ''' <summary>
    ''' Acts only for ReportName "Report255" with no search loaded, input not yet given, and the
    ''' form visible. If the tree is empty at that point, the global flag is set so later
    ''' activations of the form skip this path.
    ''' </summary>
    Private Sub frmShareFolderSelection_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        If mobjReportInfo.ReportName = "Report255" And mobjReportInfo.IsSearchLoaded = False Then
            If NTFSAuditorCommon.mGlob.IsInputAlreadyGiven = False Then

                If Me.Visible Then

                    ' From here to the end of the method, errors are skipped instead of raised.
                    On Error Resume Next
                    Dim objEvent As New Object

                    If ShareTree.Nodes.Count = 0 Then
                        NTFSAuditorCommon.mGlob.IsInputAlreadyGiven = True
                        Exit Sub
                    End If

                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs the user-specific loader (which exits early unless the report number is above 220),
    ''' then restores the checks recorded in the caller's list view. Any failure is logged and the
    ''' form still opens.
    ''' </summary>
    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim lsvItem As ListViewItem
        Dim strNodeName As String
        Dim nodTempNode As TreeNode

        Try

            ' The loader expands the tree again after filling it; this call covers nodes that
            ' already exist when the form loads.
            ShareTree.ExpandAll()

            Call ProcessSpecicUserShareInput(False)

            If OBJReportInfo.ReferenceListView IsNot Nothing Then
                For Each lsvItem In OBJReportInfo.ReferenceListView.CheckedItems
                    nodTempNode = New TreeNode
                    strNodeName = String.Empty
                    strNodeName = lsvItem.Text
                    ' Checked list items are matched to share nodes by the prefixed key at any
                    ' depth. A name with no node is skipped, and the remaining items are restored.
                    Dim arrFoundNodes() As TreeNode = ShareTree.Nodes.Find("*$^&@" & strNodeName, True)
                    If arrFoundNodes.Length > 0 Then
                        nodTempNode = arrFoundNodes(0)
                        ' Setting Checked raises AfterCheck, so the OK button is recomputed for
                        ' each restored item.
                        nodTempNode.Checked = True
                        ' Only ancestors are updated, because a matched share node is a leaf under
                        ' its host.
                        Call DatabaseHelper.SetParentNode(nodTempNode)
                    End If
                Next
            End If

        Catch ex As Exception
            Call NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, THIS_FILE_NAME, "frmShareFolderSelection_Load")
        End Try

    End Sub

    ''' <summary>
    ''' Setting DialogResult tells a modal caller that the user confirmed; the checked nodes stay
    ''' readable from ShareTree after the form closes.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Applies the check box state to every node at every depth. Each change raises AfterCheck, so
    ''' the OK button follows the result.
    ''' </summary>
    Private Sub chkSelectAll_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectAllCheckBox.CheckedChanged
        Try
            If SelectAllCheckBox.Checked = True Then
                SelectAllNodes(ShareTree, True)
            Else
                SelectAllNodes(ShareTree, False)
            End If
        Catch ex As Exception
            Call NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, THIS_FILE_NAME, "chkSelectAll_CheckedChanged")
        End Try

    End Sub

    ''' <summary>
    ''' Sets each top-level node and then recurses into its children. An error is logged and stops
    ''' the loop, which leaves the remaining top-level nodes unchanged.
    ''' </summary>
    Public Sub SelectAllNodes(ByRef trvReference As System.Windows.Forms.TreeView, ByVal blnState As Boolean)

        Dim nodReferenceNode As Windows.Forms.TreeNode

        Try
            For Each nodReferenceNode In trvReference.Nodes
                nodReferenceNode.Checked = blnState
                If nodReferenceNode.Nodes.Count > 0 Then
                    SelectAllSubNodes(nodReferenceNode, blnState)
                End If
            Next
        Catch ex As Exception
            Call NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, THIS_FILE_NAME, "SelectAllNodes")
        End Try

    End Sub

    ''' <summary>
    ''' Recursive depth-first setter. Each call has its own Try, so an error deep in one branch is
    ''' logged there and the parent's loop carries on with the next sibling.
    ''' </summary>
    Public Sub SelectAllSubNodes(ByRef trvReferenceNode As Windows.Forms.TreeNode, ByVal blnState As Boolean)

        Dim nodReferenceNode As Windows.Forms.TreeNode

        Try
            If trvReferenceNode.Nodes.Count > 0 Then
                For Each nodReferenceNode In trvReferenceNode.Nodes
                    nodReferenceNode.Checked = blnState
                    SelectAllSubNodes(nodReferenceNode, blnState)
                Next
            End If
        Catch ex As Exception
            Call NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, THIS_FILE_NAME, "SelectAllSubNodes")
        End Try

    End Sub

#Region " Public Propertised "

    Public Property ReferenceListView() As ListView
        Get
            Return mlstViwReference
        End Get
        Set(ByVal value As ListView)
            mlstViwReference = value
        End Set
    End Property

    ''' <summary>
    ''' The loaders and cmdAddServer_Click read the object held here. Assigning a new object
    ''' redirects all of them to it.
    ''' </summary>
    Public Property OBJReportInfo() As NTFSAuditorCommon.SearchInfo
        Get
            Return mobjReportInfo
        End Get
        Set(ByVal value As NTFSAuditorCommon.SearchInfo)
            mobjReportInfo = value
        End Set
    End Property

    ''' <summary>
    ''' Stored on the form only; the loaders read the TempReportName and SearchReportName of
    ''' OBJReportInfo, not these properties.
    ''' </summary>
    Public Property TempReportName() As String
        Get
            Return strTempReportName
        End Get
        Set(ByVal Value As String)
            strTempReportName = Value
        End Set
    End Property

    Public Property SearchReportName() As String
        Get
            Return strSearchReportName
        End Get
        Set(ByVal Value As String)
            strSearchReportName = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Shows the enterprise dialog for share-folder host selection, reloads the tree with the
    ''' search or server loader once it closes, and recomputes OK. Any error from here on is skipped
    ''' instead of raised.
    ''' </summary>
    Private Sub cmdAddServer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddServerButton.Click

        On Error Resume Next

        NTFSAuditorCommon.mGlob.IsInputAlreadyGiven = True ' flag for dont display AD server display in frmEnterprize

        ' To load server enumeration report
        mobjReportInfo.HostSelectionDescriptionType = NTFSAuditorCommon.SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection
        ' Enum object type matching the task type the loaders pass to the status check.
        mobjReportInfo.EnumObjectType = "Reports-Enumeration-Shares"

        ' The enterprise form receives the same report info object this form uses.
        EnterpriseForm.gobjReportInfo = OBJReportInfo
        EnterpriseForm.ShowDialog()
        EnterpriseForm = Nothing

        If Not blnIsSharedModuleLoaded Then
            If mobjReportInfo.IsSearchReport Then
                Call ProcessSpecicUserShareInput(False)
            Else
                Call ProcessServerShareInput(False)
            End If
        End If

        OkButton.Enabled = IsAnyNodeCheckedbyTreeview(ShareTree)

    End Sub

    ''' <summary>
    ''' Turns the host list into a quoted, comma-separated IN list of "\\host" names, reads the
    ''' matching tblShares rows, and adds each row to the tree. An empty or Nothing list skips the
    ''' database entirely.
    ''' </summary>
    Private Function IsHostNodeAlreadyScanned(ByVal lstReference As List(Of String), ByVal trvCtrl As System.Windows.Forms.TreeView, _
                                                    ByVal strDbName As String, ByVal strBackendResName As String, _
                                                    ByVal blnIsManualServerAdd As Boolean) As Boolean

        Dim blnIsHostScanned As Boolean = False
        Dim blnIsUsingSharedModule As Boolean = False
        Dim objADOConnection As Object = Nothing
        Dim objADORecordset As Object = Nothing
        Dim blnIsDBconnectionOK As Boolean = False

        Dim strServerNames As String
        Dim strDomainName As String
        Dim strHostName As String
        Dim strQuotedServerNames As String = String.Empty
        Dim strHostNametoLookFor As System.String
        Dim strShareFolerName As String = String.Empty
        Dim strFormatedName As String = String.Empty
        Dim strDomainNameForBackend As String

        Try

            If Not lstReference Is Nothing AndAlso lstReference.Count > 0 Then

                ' Construct server names
                For Each strHostName In lstReference
                    strServerNames = String.Empty
                    strServerNames = strHostName
                    ' InStr returns the 1-based position, and any nonzero value counts as True.
                    ' Mid then keeps everything after the first backslash, so "CORP\FS01" becomes
                    ' "FS01" and "A\B\C" becomes "B\C".
                    If InStr(strServerNames, "\", CompareMethod.Binary) Then
                        strServerNames = Mid(strServerNames, InStr(strServerNames, "\", CompareMethod.Binary) + 1)
                    End If
                    ' Each host adds its quoted name plus a comma, for example Quotes("\\FS01")
                    ' followed by ","; the trailing comma is removed below.
                    strQuotedServerNames += NTFSAuditorCommon.mGlob.Quotes("\\" & strServerNames) & ","
                Next

            End If

            ' A nonzero length means at least one host name was added.
            If Len(strQuotedServerNames) Then

                If strQuotedServerNames.EndsWith(",") Then strQuotedServerNames = strQuotedServerNames.Remove(Len(strQuotedServerNames) - 1, 1)

                ' Only shares that get a new tree node are added to this collection. Shares
                ' already shown before this call keep their entries.
                If colSharedFoldersInfo Is Nothing Then colSharedFoldersInfo = New Collection

                ' BackEnd MS Access
                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase() = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then

                    objADOConnection = CreateObject("ADODB.Connection")
                    ' On the Access backend, a late-bound ADODB connection is opened against the
                    ' database name the caller passed.
                    blnIsDBconnectionOK = NTFSAuditorCommon.mGlob.OpenConnection(objADOConnection, strDbName)

                    If blnIsDBconnectionOK Then

                        ' Open resources
                        objADORecordset = CreateObject("ADODB.Recordset")
                        ' A forward-only, read-only cursor is enough because each row is read
                        ' once, in order.
                        blnIsDBconnectionOK = NTFSAuditorCommon.mGlob.OpenRecordSet(objADORecordset, "Select * from [tblShares] where [ServerName] in (" & strQuotedServerNames & ")", objADOConnection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)

                        If blnIsDBconnectionOK Then
                            With objADORecordset
                                Do While Not .EOF

                                    ' The DomainName, ServerName and Share Path columns become one
                                    ' tree path. The last argument turns on the first-character
                                    ' removal in GetDomianName.
                                    Call AddSharestoRespectiveDomain(objADORecordset("DomainName").Value, objADORecordset("ServerName").Value, _
                                                                        objADORecordset("Share Path").Value, ShareTree, blnIsManualServerAdd)
                                    .MoveNext()
                                Loop

                            End With

                            ' Close resources
                            Call NTFSAuditorCommon.mGlob.CloseRecordset(objADORecordset, True)

                        End If

                        ' Close connection
                        Call NTFSAuditorCommon.mGlob.CloseConnection(objADOConnection)

                    End If

                ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase() = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then

                    ' On the SQL backend, table names are prefixed with strBackendResName.
                    blnIsDBconnectionOK = DatabaseHelper.OpenDBConnectionEx(objADOConnection, strDbName)

                    If blnIsDBconnectionOK Then

                        If NTFSAuditorCommon.mGlob.OpenRecordsetEx(objADOConnection, objADORecordset, "Select * from [" & strBackendResName & "tblShares] where [ServerName] in (" & strQuotedServerNames & ")") Then
                            With objADORecordset
                                Do While Not .EOF
                                    Call AddSharestoRespectiveDomain(objADORecordset("DomainName").Value, objADORecordset("ServerName").Value, _
                                                                            objADORecordset("Share Path").Value, ShareTree, blnIsManualServerAdd)
                                    .MoveNext()
                                Loop

                            End With

                            ' Close resources
                            Call DatabaseHelper.CloseRecordsetEx(objADORecordset)

                        End If

                        ' The connection is closed whether or not the recordset opened.
                        Call DatabaseHelper.CloseDBConnectionEx(objADOConnection)

                    End If

                End If

            End If

        Catch ex As Exception
            Call NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, THIS_FILE_NAME, "")
        End Try

        Return blnIsHostScanned

    End Function

    ''' <summary>
    ''' Reads the hosts recorded for a task name and enum object type from the Power Search
    ''' database. It returns True at the first host that has no tblStatus row in strDbName for the
    ''' part of the type after its first dash, and False when every host has one or the connection
    ''' fails.
    ''' </summary>
    Private Function WasNodeScanned(ByRef strSelectedNodeName As String, ByRef strSelectedNodeType As String, ByRef strDbName As String) As Boolean

        Dim objADOConnection As Object = Nothing
        Dim objADORecordset As Object = Nothing

        Dim strBackendTableResName As String = String.Empty
        Dim blnIsConnectionOK As Boolean = False
        Dim blnIsScanned As Boolean = False
        Dim strDomainScanned As String
        Dim blnFoundScannedNode As Boolean = False
        Dim strScannedObjectPath As String
        Dim strQuery As String = String.Empty

        ' "Reports-Enumeration-Shares" has its first dash at position 8, so Mid from 9 gives
        ' "Enumeration-Shares", which is matched against ReportName.
        strScannedObjectPath = Mid(strSelectedNodeType, InStr(strSelectedNodeType, "-") + 1)

        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase() = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then

            objADOConnection = CreateObject("ADODB.Connection")
            blnIsConnectionOK = NTFSAuditorCommon.mGlob.OpenConnection(objADOConnection, StartupHelpers.GObj_DataHandler.DbName("Power Search"))

        ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase() = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then

            blnIsConnectionOK = DatabaseHelper.OpenDBConnectionEx(objADOConnection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
            ' The prefix is set only on the SQL backend; on Access the status query uses the bare
            ' table name.
            strBackendTableResName = StartupHelpers.GObj_DataHandler.GetTableResName("Power Search")

        End If

        If blnIsConnectionOK Then

            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase() = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then

                objADORecordset = CreateObject("ADODB.Recordset")
                blnIsScanned = NTFSAuditorCommon.mGlob.OpenRecordSet(objADORecordset, "Select * from [tblHostsListForObjectEnum] where [TaskName] = " & NTFSAuditorCommon.mGlob.Quotes(strSelectedNodeName) & " And [Enum Object Type] = " & NTFSAuditorCommon.mGlob.Quotes(strSelectedNodeType), objADOConnection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)

            ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase() = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then

                strQuery = "Select * from [" & strBackendTableResName & "tblHostsListForObjectEnum] where [TaskName] = " & NTFSAuditorCommon.mGlob.Quotes(strSelectedNodeName) & " And [Enum Object Type] = " & NTFSAuditorCommon.mGlob.Quotes(strSelectedNodeType)
                blnIsScanned = NTFSAuditorCommon.mGlob.OpenRecordsetEx(objADOConnection, objADORecordset, strQuery)

            End If

            If blnIsScanned Then

                With objADORecordset

                    Do While Not .EOF

                        strDomainScanned = objADORecordset("Host Name").Value

                        ' Drops a "domain\" prefix so the status lookup uses "\\host".
                        If InStr(strDomainScanned, "\", CompareMethod.Binary) Then strDomainScanned = Mid(strDomainScanned, InStr(strDomainScanned, "\", CompareMethod.Binary) + 1)

                        strQuery = "Select * from [" & strBackendTableResName & "tblStatus] where [Src] = " & NTFSAuditorCommon.mGlob.Quotes("\\" & strDomainScanned) & "  And [ReportName] = " & NTFSAuditorCommon.mGlob.Quotes(strScannedObjectPath)

                        ' No matching status row means this host has not been enumerated yet.
                        If Not DatabaseHelper.HasData(strQuery, strDbName) Then
                            blnFoundScannedNode = True
                            Exit Do
                        End If

                        .MoveNext()

                    Loop

                    ' close recordset
                    If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase() = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                        Call NTFSAuditorCommon.mGlob.CloseRecordset(objADORecordset, True)
                    Else
                        Call DatabaseHelper.CloseRecordsetEx(objADORecordset)
                    End If

                End With

            End If

            ' close Connection
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase() = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                Call NTFSAuditorCommon.mGlob.CloseConnection(objADOConnection)
            Else
                Call DatabaseHelper.CloseDBConnectionEx(objADOConnection)
            End If

        End If

        Return blnFoundScannedNode

    End Function

    ''' <summary>
    ''' Collects every non-empty host that has no tblStatus row for the scanned object into
    ''' lstOfSelectedHosts and reports whether any was found. Errors are logged, and the flag keeps
    ''' whatever value it had reached.
    ''' </summary>
    Private Function HostSelChangedForObjectEnumeration_Profile(ByVal lstOFServers As List(Of String), ByRef strScannedObjectName As String, ByRef strDbName As String, _
                                                                ByRef lstOfSelectedHosts As List(Of String), ByVal strBackendTableResName As String) As Boolean

        Dim blnHostsSelChanged As Boolean
        Dim blnIsConnectionOK As Boolean = False
        Dim strComputerName As String
        Dim strScannedObjectPath As String
        Dim strQuery As String

        Try
            blnHostsSelChanged = False

            ' The prefix parameter is ByVal, so clearing it for Access changes only this call's
            ' copy.
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase() = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                strBackendTableResName = String.Empty
            End If

            strScannedObjectPath = Mid(strScannedObjectName, InStr(strScannedObjectName, "-") + 1)

            If lstOFServers.Count > 0 Then

                For Each strComputerName In lstOFServers

                    If Not String.IsNullOrEmpty(strComputerName) Then

                        ' Unlike ScanThisHostForSpecificActions, names are used as given, with no
                        ' "domain\" part removed before building "\\name".
                        strQuery = "Select * from [" & strBackendTableResName & "tblStatus] where [Src] = " & NTFSAuditorCommon.mGlob.Quotes("\\" & strComputerName) & "  And [ReportName] = " & NTFSAuditorCommon.mGlob.Quotes(strScannedObjectPath)

                        If Not DatabaseHelper.HasData(strQuery, strDbName) Then
                            blnHostsSelChanged = True
                            ' The Contains check keeps the output list free of duplicates, even
                            ' when the caller passes a list that already holds hosts.
                            If Not String.IsNullOrEmpty(strComputerName) AndAlso Not lstOfSelectedHosts.Contains(strComputerName) Then lstOfSelectedHosts.Add(strComputerName)
                        End If
                    End If

                Next
            End If
        Catch ex As Exception
            Call NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, THIS_FILE_NAME, "HostSelChangedForObjectEnumeration_Profile")
        End Try

        Return blnHostsSelChanged

    End Function

    ''' <summary>
    ''' Loader for the server report path. It runs only when the number in REPORT_ID is below 220,
    ''' reads that report's host list, enumerates when needed, and then adds the shares to the tree
    ''' without clearing the nodes already there.
    ''' </summary>
    Public Sub ProcessServerShareInput(ByVal blnIsRefresh As Boolean)

        Dim lstHosts As List(Of String)

        ' The "Report" text is removed and the rest is converted to Short, so "Report123" gives
        ' 123. The remainder must be numeric for CShort to succeed.
        Dim intDigit As Short = CShort(Replace(DatabaseHelper.REPORT_ID, "Report", ""))

        If intDigit >= 220 Then Exit Sub

        lstHosts = New List(Of String)
        Call GetUserModifiedServerList(DatabaseHelper.REPORT_ID, lstHosts)

        Cursor.Current = Cursors.WaitCursor

        ' Scan this server list.
        If Not blnIsRefresh Then
            ' IIf evaluates both of its value arguments, so DbName and SingleSQLDbName are both
            ' called before one result is chosen. Enumeration runs only if at least one host lacks
            ' a status row.
            If (ScanThisHostForSpecificActions(lstHosts, "Reports-Enumeration-Shares", IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase() = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")), StartupHelpers.GObj_DataHandler.GetTableResName("Enumerator"))) Then
                ProcessShareModule(lstHosts, False)
            End If
        Else
            ' A refresh runs the enumerator for all hosts with its refresh flag, without checking
            ' status first.
            ProcessShareModule(lstHosts, True)
        End If

        ' Adds the shares found in the Enumerator database for these hosts to the tree, and to the
        ' collection when the collection exists.
        IsHostNodeAlreadyScanned(lstHosts, ShareTree, IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase() = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")), StartupHelpers.GObj_DataHandler.GetTableResName("Enumerator"), True)

        ' The OK state comes from a different DatabaseHelper check than the one AfterCheck uses.
        OkButton.Enabled = DatabaseHelper.IsAnySharedFolderSelectedInTreeview(ShareTree)
        Cursor.Current = Cursors.Default

        ShareTree.ExpandAll()

    End Sub

    ''' <summary>
    ''' Loader for the user-specific and search report path. It runs only when the number in
    ''' REPORT_ID is above 220, so a value of exactly 220 passes neither this gate nor the one in
    ''' ProcessServerShareInput. On refresh, the tree is emptied after enumeration and then rebuilt
    ''' from tblShares.
    ''' </summary>
    Public Sub ProcessSpecicUserShareInput(ByVal blnIsRefresh As Boolean)

        Dim lstHosts As List(Of String)

        ' The reset happens before the report-number gate, so even a call that exits early leaves
        ' the collection empty.
        colSharedFoldersInfo = New Collection
        Dim intDigit As Short = CShort(Replace(DatabaseHelper.REPORT_ID, "Report", ""))

        If intDigit <= 220 Then Exit Sub

        lstHosts = New List(Of String)
        ' A loaded search takes its host list from the search report name; otherwise the temporary
        ' report name is used.
        If mobjReportInfo.IsSearchLoaded = False Then
            Call GetUserModifiedServerList(mobjReportInfo.TempReportName, lstHosts)
        Else
            Call GetUserModifiedServerList(mobjReportInfo.SearchReportName, lstHosts)
        End If

        Cursor.Current = Cursors.WaitCursor

        ' Scan this server list.
        If Not blnIsRefresh Then
            If (ScanThisHostForSpecificActions(lstHosts, "Reports-Enumeration-Shares", IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase() = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")), StartupHelpers.GObj_DataHandler.GetTableResName("Enumerator"))) Then
                ProcessShareModule(lstHosts, False)
            End If
        Else
            ProcessShareModule(lstHosts, True)
        End If

        If blnIsRefresh Then
            ' Clearing after enumeration, and before the reload below, removes shares that are no
            ' longer in tblShares.
            ShareTree.Nodes.Clear()
        End If

        IsHostNodeAlreadyScanned(lstHosts, ShareTree, IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase() = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")), StartupHelpers.GObj_DataHandler.GetTableResName("Enumerator"), True)

        OkButton.Enabled = DatabaseHelper.IsAnySharedFolderSelectedInTreeview(ShareTree)
        Cursor.Current = Cursors.Default

        ShareTree.ExpandAll()

    End Sub

    ''' <summary>
    ''' Appends to the caller's list every non-empty Host Name recorded for the task in the Power
    ''' Search database. The list is not cleared first, and List.Contains compares case-sensitively,
    ''' so "FS01" and "fs01" are both kept.
    ''' </summary>
    Private Sub GetUserModifiedServerList(ByVal strTaskName As String, ByRef lstServers As List(Of String))

        Dim blnIsConnectionOK As Boolean = False
        Dim objADOConnection As Object = Nothing
        Dim objADORecordset As Object = Nothing
        Dim blnIsRecordsetOK As Boolean = False
        Dim strHostName As String
        Dim strBackendTableresName As String = String.Empty

        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase() = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then

            objADOConnection = CreateObject("ADODB.Connection")
            blnIsConnectionOK = NTFSAuditorCommon.mGlob.OpenConnection(objADOConnection, StartupHelpers.GObj_DataHandler.DbName("Power Search"))

        ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase() = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then

            blnIsConnectionOK = DatabaseHelper.OpenDBConnectionEx(objADOConnection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
            strBackendTableresName = StartupHelpers.GObj_DataHandler.GetTableResName("Power Search")

        End If

        If blnIsConnectionOK Then ' Open a Task "Reports-Enumeration-Share"

            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase() = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then

                objADORecordset = CreateObject("ADODB.Recordset")
                blnIsRecordsetOK = NTFSAuditorCommon.mGlob.OpenRecordSet(objADORecordset, "Select * from tblHostsListForObjectEnum where [TaskName] = " & NTFSAuditorCommon.mGlob.Quotes(strTaskName), objADOConnection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)

            ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase() = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then

                blnIsRecordsetOK = NTFSAuditorCommon.mGlob.OpenRecordsetEx(objADOConnection, objADORecordset, "Select * from [" & strBackendTableresName & "tblHostsListForObjectEnum] where [TaskName] = " & NTFSAuditorCommon.mGlob.Quotes(strTaskName))

            End If


            If blnIsRecordsetOK Then

                Do While Not objADORecordset.eof

                    strHostName = String.Empty
                    ' The column value is read as stored; any "domain\" prefix is kept for the
                    ' later steps to strip.
                    strHostName = objADORecordset("Host Name").value

                    If Not DatabaseHelper.ISEmpty(strHostName) Then
                        If Not lstServers.Contains(strHostName) Then lstServers.Add(strHostName)
                    End If

                    objADORecordset.MoveNext()

                Loop

                ' close recordset
                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase() = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    Call NTFSAuditorCommon.mGlob.CloseRecordset(objADORecordset, True)
                Else
                    Call DatabaseHelper.CloseRecordsetEx(objADORecordset)
                End If

            End If

            ' close Connection
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase() = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                Call NTFSAuditorCommon.mGlob.CloseConnection(objADOConnection)
            Else
                Call DatabaseHelper.CloseDBConnectionEx(objADOConnection)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Returns True at the first host without a tblStatus row for the scanned object, which makes
    ''' the caller run the enumerator. An empty list returns False.
    ''' </summary>
    Private Function ScanThisHostForSpecificActions(ByRef lstHosts As List(Of String), ByRef strScannedObjectName As String, _
                                                    ByRef strDbName As String, ByVal strBackendTableResName As String) As Boolean

        Dim blnScanRequired As Boolean
        Dim strServerName As String
        Dim strQuery As String = String.Empty

        blnScanRequired = False

        Dim strScannedObjectPath As String = Mid(strScannedObjectName, InStr(strScannedObjectName, "-") + 1)
        Dim strHostName As String

        If lstHosts.Count > 0 Then

            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase() = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                strBackendTableResName = String.Empty
            End If

            For Each strHostName In lstHosts

                ' A name with a backslash keeps what follows the first one, so "CORP\FS01" becomes
                ' "FS01". A name without a backslash loses its first character, so "XFS01" becomes
                ' "FS01".
                If InStr(strHostName, "\", CompareMethod.Binary) Then
                    strServerName = Mid(strHostName, InStr(strHostName, "\", CompareMethod.Binary) + 1)
                Else
                    strServerName = Mid(strHostName, 2)
                End If

                strQuery = "Select * from [" & strBackendTableResName & "tblStatus]where [Src] = " & NTFSAuditorCommon.mGlob.Quotes("\\" & strServerName) & "  And [ReportName] = " & NTFSAuditorCommon.mGlob.Quotes(strScannedObjectPath)

                If Not DatabaseHelper.HasData(strQuery, strDbName) Then
                    blnScanRequired = True
                    Exit For
                End If

            Next

        End If

        Return blnScanRequired

    End Function

    ''' <summary>
    ''' Returns True at the first non-empty host without a tblStatus row for the given report name,
    ''' and False otherwise. After a logged exception the function returns the False assigned at the
    ''' start.
    ''' </summary>
    Private Function IsNewNodeSelected(ByVal lstSelectedHosts As List(Of String), _
                                            ByRef strScannedObjectPath As String, ByVal strBackendTableResName As String, ByVal strDbName As String) As Boolean

        Dim strComputerName As String
        Dim blnAtleastOneHostSelected As Boolean = False
        Dim strForwardSlashedServerName As String
        Dim bln As Boolean

        Dim strQuery As String = String.Empty

        Try

            IsNewNodeSelected = False

            If (NTFSAuditorCommon.ADConnectionManager.BackEndDatabase() = NTFSAuditorCommon.mGlob.DatabaseOption.MDB) Then strDbName = strDbName

            If lstSelectedHosts.Count > 0 Then

                For Each strComputerName In lstSelectedHosts
                    If Not String.IsNullOrEmpty(strComputerName) Then

                        strQuery = "Select * from [" & strBackendTableResName & "tblStatus] where [Src] = " & NTFSAuditorCommon.mGlob.Quotes("\\" & strComputerName) & "  And [ReportName] = " & NTFSAuditorCommon.mGlob.Quotes(strScannedObjectPath)

                        If Not DatabaseHelper.HasData(strQuery, strDbName) Then
                            Return True
                        End If

                    End If

                Next

            End If

            Return False

        Catch ex As Exception
            Call NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, THIS_FILE_NAME, "IsNewNodeSelected")
        End Try

    End Function

    ''' <summary>
    ''' Runs the shares enumerator. It builds one credential entry per host, makes sure the
    ''' Enumerator database or tables exist, and then collects with the refresh flag. A Nothing list
    ''' skips all of this, while an empty list still checks the database and collects with an empty
    ''' list.
    ''' </summary>
    Private Sub ProcessShareModule(ByVal lstServerNames As List(Of String), ByVal blnIsServerListRefesh As Boolean)

        Dim objEnumerator As NTFSAuditorManager.Enumerator

        Dim arrComputerFolderNames() As String = Nothing
        Dim lstDomainNameUserNamePassword As List(Of NTFSAuditorCommon.DomainUserNameandPasswordInfo)
        lstDomainNameUserNamePassword = New List(Of NTFSAuditorCommon.DomainUserNameandPasswordInfo)

        ' The shared data handler gets its resource and tab set before it is handed to the new
        ' enumerator, so the enumerator works on this report type.
        StartupHelpers.GObj_DataHandler.GStr_Resource = "Reports"
        StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-Shares"

        objEnumerator = New NTFSAuditorManager.Enumerator
        objEnumerator.GObj_DataHandler = StartupHelpers.GObj_DataHandler

        If Not lstServerNames Is Nothing Then

            If lstServerNames.Count > 0 Then ReDim arrComputerFolderNames(lstServerNames.Count - 1)

            For iCount As Integer = 0 To lstServerNames.Count - 1

                Dim OBJNetShareInfo As NTFSAuditorCommon.DomainUserNameandPasswordInfo
                Dim strDomainName As String = String.Empty

                Dim strDomainNameWithHostName As String = String.Empty
                strDomainNameWithHostName = lstServerNames(iCount).ToString

                Dim strDomainNameForBackend As String = String.Empty
                strDomainNameForBackend = strDomainNameWithHostName

                ' For "CORP\FS01" the host becomes "FS01", and the domain is taken from the
                ' untouched copy as "CORP". A name without a backslash yields no domain text.
                If InStr(strDomainNameWithHostName, "\", CompareMethod.Binary) Then strDomainNameWithHostName = Mid(strDomainNameWithHostName, InStr(strDomainNameWithHostName, "\", CompareMethod.Binary) + 1)

                arrComputerFolderNames(iCount) = strDomainNameWithHostName

                strDomainName = String.Empty
                If InStr(strDomainNameForBackend, "\") Then strDomainName = Mid(strDomainNameForBackend, 1, InStr(strDomainNameForBackend, "\") - 1)

                OBJNetShareInfo = New NTFSAuditorCommon.DomainUserNameandPasswordInfo
                ' The credential entry comes from the helper, keyed by host and domain, and the
                ' form's window handle is passed as a 32-bit integer.
                OBJNetShareInfo = DatabaseHelper.GetComputerDomainNameUserNamePasswordList(strDomainNameWithHostName, Me.Handle.ToInt32, strDomainName)

                lstDomainNameUserNamePassword.Add(OBJNetShareInfo)

            Next

            ' Ensures the Enumerator store is present for the current backend before collecting.
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase() = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                StartupHelpers.GObj_DataHandler.CheckDb("Enumerator")
            ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase() = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If

            Call objEnumerator.CollectFolderWithDictionary(lstDomainNameUserNamePassword, blnIsServerListRefesh)

        End If

        objEnumerator = Nothing
        arrComputerFolderNames = Nothing

    End Sub

    ''' <summary>
    ''' Finds or creates the domain node and the host node, then adds the share under the host with
    ''' the prefixed path as both its key and its Tag. Only a newly created share node produces a
    ''' collection entry, so calling this twice for one share adds it once.
    ''' </summary>
    Private Sub AddSharestoRespectiveDomain(ByVal strDomainName As String, ByVal strServerName As String, ByVal strSharePath As String, _
                ByRef trvShareTree As System.Windows.Forms.TreeView, ByVal blnRemoveFirstName As Boolean)

        Dim nodTempDomainNode As Windows.Forms.TreeNode
        Dim nodTempHostNode As Windows.Forms.TreeNode

        Dim gblnIncludeSubFoldersforPathOption As Boolean = False
        Dim gstrSubFolderValue As Integer = 0

        Dim strFormattedDomainName As String = String.Empty
        Dim strHostname As String = String.Empty

        Try

            ' With blnRemoveFirstName True, the domain node text loses its first character as well
            ' as anything after the first backslash.
            strFormattedDomainName = GetDomianName(strDomainName, blnRemoveFirstName)

            ' "\\FS01" becomes "FS01", which is used as the host node's key and text.
            If strServerName.StartsWith("\\") Then
                strHostname = strServerName.Remove(0, 2)
            End If

            ' Domain check
            If (trvShareTree.Nodes.ContainsKey(strFormattedDomainName) = False) Then

                trvShareTree.Nodes.Add(strFormattedDomainName, strFormattedDomainName)

            End If

            If trvShareTree.Nodes(strFormattedDomainName).Nodes.ContainsKey(strHostname) = False Then

                trvShareTree.Nodes(strFormattedDomainName).Nodes.Add(strHostname, strHostname)

            End If

            If Not trvShareTree.Nodes(strFormattedDomainName).Nodes(strHostname).Nodes.ContainsKey("*$^&@" & strSharePath) Then
                ' The prefixed key is what Form_Load and UncheckAllchileds search for with
                ' Nodes.Find, and it keeps share keys apart from the domain and host keys.
                trvShareTree.Nodes(strFormattedDomainName).Nodes(strHostname).Nodes.Add("*$^&@" & strSharePath, strSharePath).Tag = ("*$^&@" & strSharePath)

                objSharedFolderInfo = New NTFSAuditorCommon.SharedFolderInfo
                objSharedFolderInfo.SharedFolderName = strSharePath
                gblnIncludeSubFoldersforPathOption = objSharedFolderInfo.IncludeSubFolders
                gstrSubFolderValue = objSharedFolderInfo.SubFolderLevel
                ' If the lower-cased path is already a key in the collection, Add raises an error.
                ' It is logged, and the node just added stays on the tree without a collection
                ' entry.
                colSharedFoldersInfo.Add(objSharedFolderInfo, LCase(strSharePath))
                objSharedFolderInfo = Nothing

            End If

        Catch ex As Exception
            Call NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSPermAuditor-frmShareFolderSelection", "AddSharestoRespectiveDomain")
        End Try

    End Sub

#Region " Utility Functions "

    ''' <summary>
    ''' Keeps the text before the first backslash and, when asked, drops its first character. For
    ''' example, "XCORP\FS01" with True gives "XCORP" and then "CORP". Errors are logged, and the
    ''' value reached so far is returned.
    ''' </summary>
    Public Function GetDomianName(ByVal strFormattedName As String, ByVal blnRemoveFirstName As Boolean) As String

        Dim strDomainName As String = String.Empty

        Try

            strDomainName = strFormattedName

            If InStr(strDomainName, "\") Then
                strDomainName = Mid(strDomainName, 1, InStr(strDomainName, "\") - 1)
            End If

            ' Some situation even reports need the old formatation
            If blnRemoveFirstName = True Then strDomainName = strDomainName.Remove(0, 1)

        Catch ex As Exception
            Call NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSPermAuditor-frmShareFolderSelection", "GetDomianName")
        End Try

        Return strDomainName

    End Function

#End Region

    ''' <summary>
    ''' Returns Cancel to the modal caller.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Re-runs the active loader in refresh mode, then re-adds any computer still typed in the text
    ''' box, so a manual host is not lost when the tree is rebuilt.
    ''' </summary>
    Private Sub cmdRefreshSharesCollection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RefreshSharesButton.Click

        If mobjReportInfo.IsSearchReport Then

            Call ProcessSpecicUserShareInput(True)

        Else
            Call ProcessServerShareInput(True)
        End If

        If Not String.IsNullOrEmpty(txtComputer.Text.Trim()) Then
            ' The Add handler is called directly; it validates the text again and may show the
            ' format message.
            cmdAdd_Click(New Object(), New System.EventArgs())
        End If


        OkButton.Enabled = IsAnyNodeCheckedbyTreeview(ShareTree)

    End Sub

    ''' <summary>
    ''' Checks every tree node whose prefixed key matches a Folder Path saved for the given task in
    ''' tblSharedFoldersList. Errors are skipped throughout.
    ''' </summary>
    Private Sub UncheckAllchileds(ByRef tvTree As TreeView, ByRef strNodeName As String)

        On Error Resume Next

        Dim blnIsConnectionOK As Boolean = False
        Dim objADORecordset As Object = Nothing
        Dim objADOConnection As Object = Nothing
        Dim blnIsRecordsetOK As Boolean = False
        Dim strTaskName As String
        Dim strBackendTableresName As String = String.Empty

        Dim nodNode As System.Windows.Forms.TreeNode
        Dim strFolderName As String

        Cursor.Current = Cursors.WaitCursor

        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase() = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            objADOConnection = CreateObject("ADODB.Connection")
            blnIsConnectionOK = NTFSAuditorCommon.mGlob.OpenConnection(objADOConnection, StartupHelpers.GObj_DataHandler.DbName("Power Search"))
        ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase() = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
            blnIsConnectionOK = DatabaseHelper.OpenDBConnectionEx(objADOConnection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
            strBackendTableresName = StartupHelpers.GObj_DataHandler.GetTableResName("Power Search")
        End If

        ' Despite its name, this variable holds the full SELECT text used for either backend.
        strTaskName = "Select * from [" & strBackendTableresName & "tblSharedFoldersList] where [TaskName] = " & NTFSAuditorCommon.mGlob.Quotes(strNodeName)

        If blnIsConnectionOK Then

            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase() = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then

                objADORecordset = CreateObject("ADODB.Recordset")
                blnIsRecordsetOK = NTFSAuditorCommon.mGlob.OpenRecordSet(objADORecordset, strTaskName, objADOConnection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)

            ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase() = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                blnIsRecordsetOK = NTFSAuditorCommon.mGlob.OpenRecordsetEx(objADOConnection, objADORecordset, strTaskName)
            End If


            If blnIsRecordsetOK Then

                Dim blnIsEOF As Boolean = objADORecordset.EOF

                Do While Not objADORecordset.EOF

                    strFolderName = objADORecordset("Folder Path").Value

                    nodNode = New Windows.Forms.TreeNode
                    ' Find searches all depths. A path with no node makes the index fail;
                    ' execution moves on, so the check on the next line lands on the detached node
                    ' created just before, and the loop continues.
                    nodNode = tvTree.Nodes.Find("*$^&@" & strFolderName, True)(0)

                    nodNode.Checked = True
                    objADORecordset.MoveNext()

                Loop

                ' close recordset
                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase() = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    Call NTFSAuditorCommon.mGlob.CloseRecordset(objADORecordset, True)
                Else
                    Call DatabaseHelper.CloseRecordsetEx(objADORecordset)
                End If

            End If

            ' close Connection
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase() = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                Call NTFSAuditorCommon.mGlob.CloseConnection(objADOConnection)
            Else
                Call DatabaseHelper.CloseDBConnectionEx(objADOConnection)
            End If

        End If

        Call DatabaseHelper.LockWindowUpdate(0)
        Cursor.Current = Cursors.Default

    End Sub

    ''' <summary>
    ''' A name is valid when it has no spaces and exactly one backslash that is neither its first
    ''' nor its last character. For example, "CORP\FS01" passes, while "\FS01", "CORP\", "A\B\C" and
    ''' "CORP FS01" fail.
    ''' </summary>
    Public Function IsValidHostName(ByVal strHostName As String) As Boolean

        Dim shtPosition As Short
        shtPosition = 0

        If IsNothing(Trim(strHostName)) Then
            IsValidHostName = False
        Else
            shtPosition = CShort(InStr(strHostName, " ", CompareMethod.Binary))
            ' A nonzero Short counts as True, so any space found rejects the name.
            If shtPosition Then
                IsValidHostName = False
            Else
                'At least one \ should be present in the name
                shtPosition = 0
                shtPosition = CShort(InStr(strHostName, "\", CompareMethod.Binary))

                If shtPosition = 0 Then
                    IsValidHostName = False
                Else
                    ' A backslash at position 1 leaves no domain, and one at the last position
                    ' leaves no computer name.
                    If shtPosition = 1 Or shtPosition = Len(strHostName) Then
                        IsValidHostName = False
                    Else
                        ' The search resumes just after the first backslash; finding a second one
                        ' rejects the name.
                        shtPosition = CShort(InStr(shtPosition + 1, strHostName, "\", CompareMethod.Binary))
                        If shtPosition Then
                            IsValidHostName = False
                        Else
                            IsValidHostName = True
                        End If
                    End If
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns True only for names that IsValidHostName accepts. Otherwise it shows the format
    ''' message and puts focus back in the text box when that box is enabled.
    ''' </summary>
    Public Function VerifyInputServerName(ByVal strComputerName As String) As Boolean

        Dim strErrString As String = String.Empty

        VerifyInputServerName = False

        Try

            'Check for a valid domain\computer name
            If IsValidHostName(strComputerName) = False Then
                strErrString = "Enter a valid computer name in Domain\Computer format."
                MessageBox.Show(strErrString, "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
                If txtComputer.Enabled Then
                    txtComputer.Focus()
                End If
                Exit Function
            End If

            VerifyInputServerName = True

        Catch ex As Exception
            Call NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, THIS_FILE_NAME, "VerifyInputServerName")
        End Try

    End Function

    ''' <summary>
    ''' The trimmed entry is validated, prefixed with "D", and loaded as a single host. For example,
    ''' "CORP\FS01" becomes "DCORP\FS01"; the status lookup and the tblShares query still use
    ''' "\\FS01" because they keep only the text after the backslash.
    ''' </summary>
    Private Sub cmdAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAdd.Click

        Dim strComputerName As String = String.Empty

        Try

            strComputerName = txtComputer.Text.Trim()

            If VerifyInputServerName(strComputerName) Then

                Dim strName As String = strComputerName

                strName = "D" & strName

                ProcessManualUserServerInput(strName, False)

            End If

        Catch ex As Exception
            Call NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, THIS_FILE_NAME, "cmdAdd_Click")
        End Try

    End Sub

    ''' <summary>
    ''' Add stays disabled while the box is empty or holds only spaces.
    ''' </summary>
    Private Sub txtComputer_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtComputer.TextChanged

        If Len(Trim(txtComputer.Text)) > 0 Then
            cmdAdd.Enabled = True
        Else
            cmdAdd.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Each typed character is replaced by its upper-case form, so 'a' (97) is stored as 'A' (65).
    ''' Only a character code of 0 is swallowed.
    ''' </summary>
    Private Sub txtComputer_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtComputer.KeyPress
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)

        KeyAscii = Asc(UCase(Chr(KeyAscii)))
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Loads shares for one manually entered host. It runs only when the report number is above 220
    ''' and creates the collection only if it is missing, so existing entries and tree nodes are
    ''' kept.
    ''' </summary>
    Public Sub ProcessManualUserServerInput(ByVal strServerName As String, ByVal blnIsRefresh As Boolean)

        If colSharedFoldersInfo Is Nothing Then colSharedFoldersInfo = New Collection

        Dim lstHosts As List(Of String)

        Dim intDigit As Short = CShort(Replace(DatabaseHelper.REPORT_ID, "Report", ""))

        If intDigit <= 220 Then Exit Sub

        lstHosts = New List(Of String)

        If Not lstHosts.Contains(strServerName) Then lstHosts.Add(strServerName)

        Cursor.Current = Cursors.WaitCursor

        ' Scan this server list.
        If Not blnIsRefresh Then
            If (ScanThisHostForSpecificActions(lstHosts, "Reports-Enumeration-Shares", IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase() = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")), StartupHelpers.GObj_DataHandler.GetTableResName("Enumerator"))) Then
                ProcessShareModule(lstHosts, False)
            End If
        Else
            ProcessShareModule(lstHosts, True)
        End If

        ' Because the tree is not cleared, AddSharestoRespectiveDomain adds only the shares of
        ' this host that are not already on it.
        IsHostNodeAlreadyScanned(lstHosts, ShareTree, IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase() = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")), StartupHelpers.GObj_DataHandler.GetTableResName("Enumerator"), True)

        OkButton.Enabled = DatabaseHelper.IsAnySharedFolderSelectedInTreeview(ShareTree)
        Cursor.Current = Cursors.Default

        ShareTree.ExpandAll()

    End Sub

End Class
End Namespace
