' Builds the dialog's domain tree and walks it to load accounts.
' FillTreeWithDomainsEXWithSeperator prepares the TreeView and fills it with domains, either
' through LoadDomainTree or through ADConnectionManager, depending on the enumeration mode.
' LoadDomainTree reads domain rows from an MDB file or a SQL source, asking an ARKInfo COM object
' to fetch the list first when the table is empty, and adds one node per domain tagged
' "scanserver" near a bold "Domains" node. The two traversal methods walk the tree in pre-order.
' For each node tagged "scanserver" they call Collect and then a list-view loader chosen by the
' parent node's tag, setting ServerName and ReferenceTreeNode (and, on one branch, ISScanProfile)
' before the loader runs. Option Strict Off allows the late-bound ADO and COM calls and the Object
' comparisons on node tags.
Option Strict Off
Option Explicit On

Imports NTFSAuditorCommon
Imports NTFSAuditorCommon.mGlob
Imports DomainTreeForms

Namespace NTFSAuditorDomainScanner
Partial Public Class frmAccLoadDlg
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Walks each direct child of RootNode, and through TraverseSubNodeAndEnumerateUsers all their
    ''' descendants, so every node tagged "scanserver" that has a parent is enumerated once;
    ''' RootNode itself is never tested. The Try covers the whole walk, so the first exception from
    ''' Collect, a loader or the recursion stops all remaining nodes and is only logged.
    ''' </summary>
    Public Sub TraverseEachServerNodeAndEnumerateUsers(ByRef RootNode As TreeNode)

        Dim Domain As String

        Dim ServerDomainR As String

        Dim ServerDomainW As String

        Try
            If (RootNode.Nodes.Count > 0) Then

                For Each NewDomainNode As TreeNode In RootNode.Nodes

                    ' Tag is an Object compared late-bound. A node that fails this test is not
                    ' enumerated, but its children are still visited below.
                    If (NewDomainNode.Tag = "scanserver") Then
                        If Not NewDomainNode.Parent Is Nothing Then
                            ' The parent's tag picks the loader: DC_KEY leads to
                            ' AddDCAllAccountsListToListView, while WK_KEY and any other parent
                            ' tag lead to AddAllWksAccountsListToListView with the same arguments.
                            If NewDomainNode.Parent.Tag = DC_KEY Then

                                If Not (NewDomainNode.Parent Is Nothing) Then
                                    Domain = NewDomainNode.Parent.Text
                                    ' ServerName and ReferenceTreeNode are not locals, so they
                                    ' hold the node currently being processed and are overwritten
                                    ' for each matching node.
                                    ServerName = NewDomainNode.Text
                                    Collect(NewDomainNode.Text, Domain, RetrieveDataFromConfiguration, CurrentPath("NTFSSecurityAuditorErrorLog.Log", True))
                                    ReferenceTreeNode = NewDomainNode
                                    ' ISScanProfile is set only on this DC branch and is never
                                    ' reset in this file.
                                    ISScanProfile = True
                                    ' IIf evaluates both arguments, so CurrentPath(ENUMERATION,
                                    ' True) runs even for SQL; the value passed is the MDB path or
                                    ' the SQL source name built from the machine name, e.g.
                                    ' "NTFSSecurityAuditor-PC01" on a computer named PC01.
                                    AddDCAllAccountsListToListView(NewDomainNode, NewDomainNode.Text, IIf(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, CurrentPath(ENUMERATION, True), "NTFSSecurityAuditor-" & My.Computer.Name), True)
                                Else
                                    ServerDomainR = String.Empty
                                    If Not (NewDomainNode.Parent Is Nothing) Then ServerDomainR = NewDomainNode.Parent.Text
                                    Collect(NewDomainNode.Text, ServerDomainR, RetrieveDataFromConfiguration, CurrentPath("NTFSSecurityAuditorErrorLog.Log", True))
                                    ServerName = NewDomainNode.Text
                                    ReferenceTreeNode = NewDomainNode
                                    AddAllWksAccountsListToListView(NewDomainNode, NewDomainNode.Text, IIf(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, CurrentPath(ENUMERATION, True), "NTFSSecurityAuditor-" & My.Computer.Name), True)
                                End If


                            ElseIf NewDomainNode.Parent.Tag = WK_KEY Then

                                ' The parent's Text is the domain given to Collect, e.g. a server
                                ' node under a node titled CORP is collected with domain CORP.
                                ServerDomainW = String.Empty
                                If Not (NewDomainNode.Parent Is Nothing) Then ServerDomainW = NewDomainNode.Parent.Text
                                Collect(NewDomainNode.Text, ServerDomainW, RetrieveDataFromConfiguration, CurrentPath("NTFSSecurityAuditorErrorLog.Log", True))
                                ServerName = NewDomainNode.Text
                                ReferenceTreeNode = NewDomainNode
                                AddAllWksAccountsListToListView(NewDomainNode, NewDomainNode.Text, IIf(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, CurrentPath(ENUMERATION, True), "NTFSSecurityAuditor-" & My.Computer.Name), True)

                            Else
                                ServerDomainW = String.Empty
                                If Not (NewDomainNode.Parent Is Nothing) Then ServerDomainW = NewDomainNode.Parent.Text
                                Collect(NewDomainNode.Text, ServerDomainW, RetrieveDataFromConfiguration, CurrentPath("NTFSSecurityAuditorErrorLog.Log", True))
                                ServerName = NewDomainNode.Text
                                ReferenceTreeNode = NewDomainNode
                                AddAllWksAccountsListToListView(NewDomainNode, NewDomainNode.Text, IIf(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, CurrentPath(ENUMERATION, True), "NTFSSecurityAuditor-" & My.Computer.Name), True)
                            End If

                        End If
                    End If
                    ' The whole subtree of this node is walked next. That walk applies the same
                    ' tag test to every descendant in pre-order.
                    For Each ChildNode As TreeNode In NewDomainNode.Nodes
                        TraverseSubNodeAndEnumerateUsers(ChildNode)
                    Next

                Next

            End If

        Catch excpError As Exception
            ' VB fills Err from the caught exception inside a Catch block, so the log gets its
            ' number and message without reading excpError.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadSharesToTreeView")

        End Try

    End Sub

    ''' <summary>
    ''' Recursive pre-order step: tests SubNode with the same rules as the root walk, then recurses
    ''' into each child, so recursion depth equals the subtree height. It has no error handling of
    ''' its own; an exception propagates to the caller, which in the root walk ends the whole walk.
    ''' </summary>
    Public Sub TraverseSubNodeAndEnumerateUsers(ByRef SubNode As TreeNode)
        Dim Domain As String

        Dim ServerDomainR As String

        Dim ServerDomainW As String


        If (SubNode.Tag = "scanserver") Then
            If Not SubNode.Parent Is Nothing Then
                ' Same three-way choice as the root walk; only the DC_KEY branch sets
                ' ISScanProfile.
                If SubNode.Parent.Tag = DC_KEY Then

                    If Not (SubNode.Parent Is Nothing) Then
                        Domain = SubNode.Parent.Text
                        ServerName = SubNode.Text
                        Collect(SubNode.Text, Domain, RetrieveDataFromConfiguration, CurrentPath("NTFSSecurityAuditorErrorLog.Log", True))
                        ReferenceTreeNode = SubNode
                        AddDCAllAccountsListToListView(SubNode, SubNode.Text, IIf(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, CurrentPath(ENUMERATION, True), "NTFSSecurityAuditor-" & My.Computer.Name), True)

                    Else
                        ServerDomainR = String.Empty
                        If Not (SubNode.Parent Is Nothing) Then ServerDomainR = SubNode.Parent.Text
                        Collect(SubNode.Text, ServerDomainR, RetrieveDataFromConfiguration, CurrentPath("NTFSSecurityAuditorErrorLog.Log", True))
                        ServerName = SubNode.Text
                        ReferenceTreeNode = SubNode
                        AddAllWksAccountsListToListView(SubNode, SubNode.Text, IIf(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, CurrentPath(ENUMERATION, True), "NTFSSecurityAuditor-" & My.Computer.Name), True)

                    End If

                Else
                    If SubNode.Parent.Tag = WK_KEY Then
                        ServerDomainW = String.Empty
                        If Not (SubNode.Parent Is Nothing) Then ServerDomainW = SubNode.Parent.Text
                        Collect(SubNode.Text, ServerDomainW, RetrieveDataFromConfiguration, CurrentPath("NTFSSecurityAuditorErrorLog.Log", True))
                        ServerName = SubNode.Text
                        ReferenceTreeNode = SubNode
                        AddAllWksAccountsListToListView(SubNode, SubNode.Text, IIf(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, CurrentPath(ENUMERATION, True), "NTFSSecurityAuditor-" & My.Computer.Name), True)

                    Else
                        ServerDomainW = String.Empty
                        If Not (SubNode.Parent Is Nothing) Then ServerDomainW = SubNode.Parent.Text
                        Collect(SubNode.Text, ServerDomainW, RetrieveDataFromConfiguration, CurrentPath("NTFSSecurityAuditorErrorLog.Log", True))
                        ServerName = SubNode.Text
                        ReferenceTreeNode = SubNode
                        AddAllWksAccountsListToListView(SubNode, SubNode.Text, IIf(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, CurrentPath(ENUMERATION, True), "NTFSSecurityAuditor-" & My.Computer.Name), True)
                    End If
                End If
            End If
        End If

        ' Children are visited after SubNode's own enumeration, so a server is collected before
        ' any server nested beneath it.
        If SubNode.Nodes.Count > 0 Then
            For Each FolderNode_ As TreeNode In SubNode.Nodes
                TraverseSubNodeAndEnumerateUsers(FolderNode_)
            Next

        End If

    End Sub

    ''' <summary>
    ''' A mode other than BrowserService or ActiveDirectory adds no domains, only the optional root.
    ''' ABWithRoot decides whether a "Users" root exists, which LoadDomainTree relies on through
    ''' Nodes(0).
    ''' </summary>
    Public Sub FillTreeWithDomainsEXWithSeperator(ByRef ATTreeView As TreeView, ByRef ABOnlyDomains As Boolean, Optional ByRef ABWithRoot As Boolean = True, Optional ByRef AStr_SelPict As String = "computers", Optional ByRef AB_Forced As Boolean = False)
        Dim tNode As TreeNode = Nothing

        Cursor.Current = Cursors.WaitCursor
        ATTreeView.Refresh()
        ' LockWindowUpdate on the form's handle suppresses repainting while nodes are added; the
        ' lock and the Processing flag are released only by the final steps of this method.
        DomainScanFunctions.LockWindowUpdate(ATTreeView.FindForm().Handle.ToInt32())
        mGlob.Processing = True
        If AB_Forced Then
            ' Without AB_Forced existing nodes are kept, and LoadDomainTree reuses nodes whose
            ' keys already match instead of adding new ones.
            ATTreeView.Nodes.Clear()
        End If
        ATTreeView.ImageList = img16by16
        If ABWithRoot Then
            ' The root is expanded and selected below only if tNode is no longer Nothing after
            ' this call.
            AddRootTreeNode(ATTreeView, "Users", tNode)
        End If

        If (ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.BrowserService) Then
            LoadDomainTree(ATTreeView, ABOnlyDomains, ABWithRoot, AStr_SelPict, AB_Forced)

        ElseIf (ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.ActiveDirectory) Then
            ADConnectionManager.GetADDomainsEXWithSeperator(ATTreeView, ABOnlyDomains, ABWithRoot, AStr_SelPict, AB_Forced)

        End If

        If ABWithRoot Then
            If tNode IsNot Nothing Then
                tNode.Expand()
                ATTreeView.SelectedNode = tNode

            End If

        End If

        mGlob.Processing = False
        DomainScanFunctions.LockWindowUpdate(0)
        Cursor.Current = Cursors.Default
    End Sub

    '***********************************************************************
    '* LoadDomainTree
    '***********************************************************************'

    Private Function LoadDomainTree(ByRef oTREEVW As TreeView, ByRef ABOnlyDomains As Boolean, ByRef ABWithRoot As Boolean, ByRef AStr_SelPict As String, ByRef AB_Forced As Boolean) As Boolean
        ' Both nodes start as detached placeholders; oDomNodeSlash is replaced only when this call
        ' creates the Domains node.
        Dim oDomNode As New System.Windows.Forms.TreeNode()
        Dim oDomNodeSlash As New System.Windows.Forms.TreeNode()
        Dim StrSQL As String = String.Empty
        Dim oDBConnection As Object = Nothing
        Dim oRecordset As Object = Nothing

        Dim oCnn As Object
        Dim oRs As Object

        Dim lb_OpenConnectionSucceeds As Boolean = False
        Dim lb_OpenRecordsetSucceeds As Boolean = True

        ' The result is lb_OpenRecordsetSucceeds, which starts True and changes only at the
        ' attempt to open the domain recordset, so any path ending before that attempt, including
        ' an error or a failed connection, returns True.
        LoadDomainTree = lb_OpenRecordsetSucceeds

        ' Errors from here on jump to Err_Handler, which logs them and resumes at ExitProc so the
        ' ADO objects are still closed.
        On Error GoTo Err_Handler

        ' A forced load empties both the domain and server tables first, so the HasData test below
        ' finds no rows and the list is fetched again through ARKInfo.
        If AB_Forced Then
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                Zap("tblDomains", CurrentPath("ARKMain.lst", True), "")
                Zap("tblServers", CurrentPath("ARKMain.lst", True), "")

                StrSQL = "Select * from [tblDomains]"

            ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                ZapSQLTable("[MainDBtblDomains]", "NTFSSecurityAuditor-" & My.Computer.Name, "")
                ZapSQLTable("[MainDBtblServers]", "NTFSSecurityAuditor-" & My.Computer.Name, "")

                StrSQL = "Select * from [MainDBtblDomains]"
            End If

        Else
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                StrSQL = "Select * from [tblDomains]"

            ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                StrSQL = "Select * from [MainDBtblDomains]"
            End If
        End If

        ' Only an empty domain table, e.g. after a forced load or on first use, triggers the
        ' ARKInfo fetch; the check targets ARKMain.lst for MDB or the machine-named SQL source
        ' otherwise.
        If Not HasData(StrSQL, IIf(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, CurrentPath("ARKMain.lst", True), "NTFSSecurityAuditor-" & My.Computer.Name)) Then
            ' TreeLastRefreshed is stamped only when the caller asked for the "greencomputer"
            ' image.
            If AStr_SelPict = "greencomputer" Then TreeLastRefreshed = Now

            Dim ADInfo As Object = CreateObject("NTFSSecurityAuditorSupport.ARKInfo")
            With ADInfo
                .ErrorLogFileName = CurrentPath("NTFSSecurityAuditorErrorLog.Log", True)

                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    .IsMDB = True
                Else
                    .IsMDB = False
                    ' The "where 1=2" filter returns no rows; the open recordset is handed to
                    ' ARKInfo through rsSQLConnct. If it cannot be opened, both the fetch and the
                    ' tree fill are skipped.
                    If Not GetSQLRecordSet(oDBConnection, oRecordset, "NTFSSecurityAuditor-" & My.Computer.Name, "Select * from [MainDBtblDomains] where 1=2") Then
                        lb_OpenConnectionSucceeds = False
                        GoTo ExitProc
                    Else
                        .rsSQLConnct = oRecordset
                    End If
                End If

                ' GetDomainList always receives the ARKMain.lst path, even when IsMDB is False;
                ' the domain table is then read back below.
                .GetDomainList(CurrentPath("ARKMain.lst", True))
                If ADConnectionManager.BackEndDatabase <> NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    ' The SQL pair is closed right after the fetch; ExitProc passes the same
                    ' variables, by then Nothing, to the close helpers again.
                    CloseRecordsetEx(oRecordset)
                    CloseDBConnectionEx(oDBConnection)
                    oRecordset = Nothing
                    oDBConnection = Nothing
                End If
            End With

            ADInfo = Nothing
        End If

        oCnn = CreateObject("ADODB.Connection")
        oRs = CreateObject("ADODB.Recordset")

        ' For a back end other than MDB or SQL neither branch opens a connection,
        ' lb_OpenConnectionSucceeds stays False and no rows are read.
        If (ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB) Then
            oCnn = CreateObject("ADODB.Connection")
            oRs = CreateObject("ADODB.Recordset")

            lb_OpenConnectionSucceeds = OpenConnection(oCnn, CurrentPath("Arkmain.lst", True))

            If lb_OpenConnectionSucceeds Then
                ' A forward-only, read-only recordset suffices because the loop below makes a
                ' single pass.
                lb_OpenRecordsetSucceeds = OpenRecordSet(oRs, "Select * from [tblDomains]", oCnn, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly, mGlob.CursorLocationEnum.adUseClient)
            End If

        ElseIf (ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL) Then
            lb_OpenConnectionSucceeds = OpenDBConnectionEx(oCnn, "NTFSSecurityAuditor-" & My.Computer.Name)

            If lb_OpenConnectionSucceeds Then
                lb_OpenRecordsetSucceeds = OpenRecordsetEx(oCnn, oRs, "Select * from [MainDBtblDomains]")
            End If

        End If

        If lb_OpenConnectionSucceeds Then
            If lb_OpenRecordsetSucceeds Then
                Do While Not oRs.EOF

                    ' With ABOnlyDomains and ABWithRoot, the Domains node and the domain nodes are
                    ' siblings under the first top-level node; in every other case the domains go
                    ' under a top-level Domains node keyed "Slash".
                    If ABOnlyDomains Then
                        If ABWithRoot Then

                            ' Nodes(0) must exist here; the caller adds the Users root when
                            ' ABWithRoot is set, but on an unforced reload index 0 is whichever
                            ' node is first.
                            If Not (oTREEVW.Nodes(0).Nodes.ContainsKey("Slash")) Then
                                oDomNodeSlash = oTREEVW.Nodes(0).Nodes.Add("Slash", "Domains", AStr_SelPict, AStr_SelPict)

                                oDomNodeSlash.ImageKey = "dots"
                                oDomNodeSlash.SelectedImageKey = "dots"
                                ' The Domains node is set apart by the "dots" image and a bold
                                ' font; appending "" leaves its text unchanged.
                                oDomNodeSlash.NodeFont = New Font("Tahoma", 8, FontStyle.Bold)
                                oDomNodeSlash.Text &= ""

                            End If

                            ' ContainsKey on a TreeNodeCollection ignores case, so rows "CORP" and
                            ' "corp" share one node and the second row only reselects it.
                            If Not (oTREEVW.Nodes(0).Nodes.ContainsKey(oRs("Domain Name").Value)) Then
                                oDomNode = oTREEVW.Nodes(0).Nodes.Add(oRs("Domain Name").Value, oRs("Domain Name").Value, AStr_SelPict, AStr_SelPict)
                                oDomNode.Tag = "scanserver"
                            Else
                                oDomNode = oTREEVW.Nodes(0).Nodes(CStr(oRs("Domain Name").Value))
                            End If

                        Else
                            If Not (oTREEVW.Nodes.ContainsKey("Slash")) Then
                                oDomNodeSlash = oTREEVW.Nodes.Add("Slash", "Domains", AStr_SelPict, AStr_SelPict)

                                oDomNodeSlash.ImageKey = "dots"
                                oDomNodeSlash.SelectedImageKey = "dots"
                                oDomNodeSlash.NodeFont = New Font("Tahoma", 8, FontStyle.Bold)
                                oDomNodeSlash.Text &= ""
                            End If
                            If Not (oTREEVW.Nodes("Slash").Nodes.ContainsKey(oRs("Domain Name").Value)) Then
                                ' The node is keyed by its domain name, so the duplicate check
                                ' matches it unless its Name is changed further down.
                                oDomNode = oTREEVW.Nodes("Slash").Nodes.Add(oRs("Domain Name").Value, oRs("Domain Name").Value, AStr_SelPict, AStr_SelPict)
                                oDomNode.Tag = "scanserver"
                            Else
                                oDomNode = oTREEVW.Nodes("Slash").Nodes(CStr(oRs("Domain Name").Value))
                            End If
                        End If

                    Else

                        If Not (oTREEVW.Nodes.ContainsKey("Slash")) Then
                            oDomNodeSlash = oTREEVW.Nodes.Add("Slash", "Domains", AStr_SelPict, AStr_SelPict)

                            oDomNodeSlash.ImageKey = "dots"
                            oDomNodeSlash.SelectedImageKey = "dots"
                            oDomNodeSlash.NodeFont = New Font("Tahoma", 8, FontStyle.Bold)
                            oDomNodeSlash.Text &= ""

                        End If

                        If Not (oTREEVW.Nodes("Slash").Nodes.ContainsKey(oRs("Domain Name").Value)) Then
                            oDomNode = oTREEVW.Nodes("Slash").Nodes.Add(oRs("Domain Name").Value, oRs("Domain Name").Value, AStr_SelPict, AStr_SelPict)
                            oDomNode.Tag = "scanserver"
                        Else
                            oDomNode = oTREEVW.Nodes("Slash").Nodes(CStr(oRs("Domain Name").Value))
                        End If

                    End If

                    ' When a row adds no node, oDomNode refers to the domain's existing node.
                    If Not AB_Forced Then
                        ' The key check keeps repeated rows from adding a second "Searching
                        ' computers..." child, which gives the domain node a child before any
                        ' computers are loaded under it.
                        If Not oDomNode.Nodes.ContainsKey("Searching computers...") Then
                            oDomNode.Nodes.Add("Searching computers...", "Searching computers...", "torch", "torch")
                        End If

                        If (oTREEVW.FindForm.Name = "frmChooseComputers") Then
                            ' On frmChooseComputers the key gets a "D" prefix, e.g. CORP becomes
                            ' "DCORP".
                            oDomNode.Name = "D" & oDomNode.Text

                        End If

                    Else
                        ' A forced load adds no placeholder child and keys the node by its text.
                        oDomNode.Name = oDomNode.Text

                    End If

                    oRs.MoveNext()
                Loop
            End If
        End If

        ' Because of the placeholder made at declaration, only a Domains node created during this
        ' call is expanded; one that already existed is left as it was.
        oDomNodeSlash.Expand()

        GoTo ExitProc
Err_Handler:
        Call WriteToLog(Err.Number, Err.Description, "mGlob", "GetDomainsEXWithSeperator")
        ' Resume clears the error state and continues with the cleanup at ExitProc.
        Resume ExitProc
ExitProc:
        ' The MDB objects use the plain close helpers; the SQL path also closes the pair opened
        ' for ARKInfo, which covers the jump to ExitProc taken when that recordset failed to open.
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            CloseRecordset(oRs, True)
            CloseConnection(oCnn)
        Else
            CloseRecordsetEx(oRs)
            CloseDBConnectionEx(oCnn)
            CloseRecordsetEx(oRecordset)
            CloseDBConnectionEx(oDBConnection)
        End If

        LoadDomainTree = lb_OpenRecordsetSucceeds

    End Function

End Class
End Namespace
