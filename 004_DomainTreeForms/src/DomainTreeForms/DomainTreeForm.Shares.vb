' Lets the user pick shared folders from a domain tree and loads the shares of the chosen servers
' into that tree. For a server, ProcessManualUserServerInput decides from status rows whether
' shares must be enumerated. If so, CollectSharedFolders gathers them through the enumerator.
' LoadSharesIntoTree then reads the stored share rows from the MDB or SQL backend and adds one
' node per share through AddShareNode. The traversal methods run that sequence for every node
' tagged "scanserver". FillTreeWithComputersEX fills a domain node with computers according to the
' configured enumeration mode.
#Region " Options / Imports "
Option Strict Off
Option Explicit On
#End Region 'Options/Imports
Namespace DomainTreeForms
Partial Public Class DomainTreeForm
    Inherits System.Windows.Forms.Form
#Region " Variable Declarations "
#End Region 'Variable Declaration

#Region " Search the nodes for selected computers (recursive)"
    ''' <summary>
    ''' Walks the subtree depth-first and passes each checked node to
    ''' AddSelecetedPermisisonstoDictionary. Errors are logged rather than raised.
    ''' </summary>
    Public Sub SearchSubNodes(ByRef PresentNode As System.Windows.Forms.TreeNode, ByRef SelectedComputers As Dictionary(Of String, String))

        Dim SubNode As System.Windows.Forms.TreeNode

        Try
            If PresentNode.Checked = True Then
                AddSelecetedPermisisonstoDictionary(PresentNode, SelectedComputers)
            End If


            If PresentNode.Nodes.Count > 0 Then
                For Each SubNode In PresentNode.Nodes

                    If SubNode.Checked = True Then
                        AddSelecetedPermisisonstoDictionary(SubNode, SelectedComputers)
                    End If
                    ' The recursive call also handles grandchildren, so checked nodes at any depth
                    ' reach the dictionary.
                    SearchSubNodes(SubNode, SelectedComputers)
                Next SubNode
            End If

        Catch ex As Exception
            Call NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmEnterpriseWithShare", "SearchSubNodes")
        End Try

    End Sub
#End Region 'Recursively load nodes

#Region " Process manual user server input "
    ''' <summary>
    ''' strServerName is expected as "DOMAIN\SERVER". With blnIsRefresh False, shares are enumerated
    ''' only when ShareStatusExists reports a server with no status row. With True, enumeration
    ''' always runs in refresh mode. In both cases the stored shares are then loaded under
    ''' ReferenceNode.
    ''' </summary>
    Public Sub ProcessManualUserServerInput(ByVal strServerName As String, ByVal blnIsRefresh As Boolean, _
    ByVal ReferenceNode As System.Windows.Forms.TreeNode, ByVal ISProfile As Boolean)

        Dim TableExists As Boolean
        Dim eReportNumber As Short
        Dim dictSharedComputers As Dictionary(Of String, String)
        Dim strListOfSharedServers As List(Of String)
        Dim strTempDBName As String
        Dim strTempTableName As String

        ' LoadSharesIntoTree replaces this collection whenever it has servers to query. This line
        ' only guarantees a non-Nothing collection before that point.
        If colSharedFoldersInfo Is Nothing Then colSharedFoldersInfo = New Microsoft.VisualBasic.Collection

        ' Stripping "Report" from "Report255" leaves "255". Option Strict Off converts it
        ' implicitly to the Short 255, which is greater than 220, so the block below runs.
        eReportNumber = Replace("Report255", "Report", "")
        If eReportNumber > 220 Then
            strListOfSharedServers = New List(Of String)
            dictSharedComputers = New Dictionary(Of String, String)

            ' The list was just created empty, so it ends up holding exactly this one server.
            If strListOfSharedServers.Contains(strServerName) = False Then strListOfSharedServers.Add(strServerName)

            Cursor.Current = Cursors.WaitCursor

            If blnIsRefresh = False Then
                strTempTableName = "Reports-Enumeration-Shares"
                ' IIf is an ordinary function, so DbName and SingleSQLDbName are both called
                ' before the backend decides which result is used.
                strTempDBName = IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, _dataHandler.DbName("Enumerator"), _dataHandler.SingleSQLDbName("Enumerator"))
                ' The second argument yields the report name "Enumeration-Shares" inside
                ' ShareStatusExists. Despite the function's name, a True result means at least one
                ' server lacks a status row.
                TableExists = ShareStatusExists(strListOfSharedServers, strTempTableName, strTempDBName, _dataHandler.GetTableResName("Enumerator"))
                If TableExists = True Then

                    CollectSharedFolders(strListOfSharedServers, False)
                End If
            Else
                CollectSharedFolders(strListOfSharedServers, True)
            End If
            ' blnIsNew is passed as True. ISProfile controls whether AddShareNode drops the first
            ' character of each domain name.
            LoadSharesIntoTree(strListOfSharedServers, ReferenceNode, IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, _dataHandler.DbName("Enumerator"), _dataHandler.SingleSQLDbName("Enumerator")), _dataHandler.GetTableResName("Enumerator"), True, ISProfile)
            ' The OK button is enabled only while some share in the enterprise tree is selected.
            cmdOK.Enabled = IsAnySharedFolderSelectedInTreeview(tvwEnterprise)
            Cursor.Current = Cursors.Default
        End If

    End Sub
#End Region 'Process Manual Computer Name

#Region " Check Status and Log table "

    'Checking whether the scanning for selected server is completed
    Private Function ShareStatusExists(ByRef StrServerbListName As List(Of String), ByRef ModuleName As String, ByRef DBName As String, ByVal TablePrefix As String) As Boolean

        ' Returns True as soon as one server has no matching row in tblStatus. It returns False
        ' when every server has a row or when the list is empty.
        Dim strTempServer As List(Of String).Enumerator
        Dim Query As String
        Dim ServerName As String
        Dim ReportName As String

        Query = String.Empty
        ShareStatusExists = False
        ' The report name is everything after the first "-". For "Reports-Enumeration-Shares" the
        ' "-" is at position 8, so Mid starts at 9 and gives "Enumeration-Shares".
        ReportName = Mid(ModuleName, InStr(ModuleName, "-") + 1)

        If StrServerbListName.Count > 0 Then
            ' MDB tables carry no prefix, so the SQL prefix is discarded for that backend.
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then TablePrefix = String.Empty
            strTempServer = StrServerbListName.GetEnumerator
            Do While strTempServer.MoveNext

                ' "CORP\FS01" becomes "FS01". A name without a backslash loses only its first
                ' character, so "XFS01" also becomes "FS01".
                If InStr(strTempServer.Current, "\") <> 0 Then
                    ServerName = Mid(strTempServer.Current, InStr(strTempServer.Current, "\") + 1)
                Else
                    ServerName = Mid(strTempServer.Current, 2)
                End If

                ' Src is stored with a leading "\\". The example server is therefore matched as
                ' "\\FS01" together with the report name.
                Query = "Select * from [" & TablePrefix & "tblStatus]where [Src] = " & DomainScanFunctions.Quotes("\\" & ServerName) & "  And [ReportName] = " & DomainScanFunctions.Quotes(ReportName)

                If NTFSAuditorCommon.mGlob.HasData(Query, DBName) = False Then
                    ' Exit Do stops at the first server without status. The remaining servers are
                    ' not queried.
                    ShareStatusExists = True
                    Exit Do
                End If

            Loop

        End If

    End Function

#End Region 'Check Status and Log table

#Region " Create Dictionary with computers for shares "
    ''' <summary>
    ''' Builds one credential record per server and makes sure the Enumerator database tables exist
    ''' for the active backend. The whole list is then handed to the enumerator in a single
    ''' CollectFolderWithDictionary call.
    ''' </summary>
    Private Sub CollectSharedFolders(ByVal strListOfSharedServers As List(Of String), ByVal blnIsRefresh As Boolean)

        Dim objEnumeration As NTFSAuditorManager.Enumerator = Nothing
        Dim Indx As Integer
        Dim ServerNames() As String = Nothing
        Dim lstDomainUserNamePassword As List(Of NTFSAuditorCommon.DomainUserNameandPasswordInfo)
        Dim sTempDomain As String
        Dim udtDomainName As NTFSAuditorCommon.DomainUserNameandPasswordInfo
        Dim strTempserver As String
        Dim strServerWithDomain As String

        lstDomainUserNamePassword = New List(Of NTFSAuditorCommon.DomainUserNameandPasswordInfo)
        ' The resource and tab names are set on the shared data handler before the enumerator
        ' receives that handler.
        _dataHandler.GStr_Resource = "Reports"
        _dataHandler.GStr_Tab = "Reports-Enumeration-Shares"
        objEnumeration = New NTFSAuditorManager.Enumerator
        objEnumeration.GObj_DataHandler = _dataHandler

        If strListOfSharedServers Is Nothing = False Then
            ' The array is sized only when there are servers. With an empty list the For loop runs
            ' zero times, so the Nothing array is never indexed.
            If strListOfSharedServers.Count > 0 Then ReDim ServerNames(strListOfSharedServers.Count - 1)
            For Indx = 0 To strListOfSharedServers.Count - 1

                strTempserver = String.Empty
                strTempserver = strListOfSharedServers.Item(Indx).ToString
                strServerWithDomain = String.Empty
                strServerWithDomain = strTempserver
                udtDomainName = New NTFSAuditorCommon.DomainUserNameandPasswordInfo
                If InStr(strTempserver, "\") <> 0 Then strTempserver = Mid(strTempserver, InStr(strTempserver, "\") + 1)
                ServerNames(Indx) = strTempserver
                sTempDomain = String.Empty
                ' For "CORP\FS01" the domain is "CORP" and the server is "FS01". Without a
                ' backslash the domain stays empty and the whole string is used as the server.
                If InStr(strServerWithDomain, "\") <> 0 Then sTempDomain = Mid(strServerWithDomain, 1, InStr(strServerWithDomain, "\") - 1)
                ' The form handle is passed as a 32-bit integer together with the split server and
                ' domain names.
                udtDomainName = GetComputerDomainNameUserNamePasswordList(strTempserver, Me.Handle.ToInt32, sTempDomain)
                lstDomainUserNamePassword.Add(udtDomainName)
            Next
            ' Only the MDB and SQL backends get a table check. Any other backend value reaches the
            ' enumerator without one.
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                _dataHandler.CheckDb("Enumerator")
            ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                _dataHandler.CheckSQLDBTables("Enumerator")
            End If
            objEnumeration.CollectFolderWithDictionary(lstDomainUserNamePassword, blnIsRefresh)
        End If
        objEnumeration = Nothing
        ServerNames = Nothing

    End Sub

    ''' <summary>
    ''' Adds a share as a child of ParentNode unless a node keyed by the prefixed share name already
    ''' exists there. Each new share is also registered in colSharedFoldersInfo.
    ''' </summary>
    Private Sub AddShareNode(ByVal domain_name As String, ByVal Server_name As String, _
    ByVal ShareName As String, ByRef ParentNode As System.Windows.Forms.TreeNode, ByVal blnIsProfile As Boolean, ByVal blnIsRefresh As Boolean)
        Dim blnIncludeSubfolder As Boolean
        Dim IntSubFolderLevel As Integer
        Dim strDomainName As String = String.Empty
        Dim strTempString As String = String.Empty

        blnIncludeSubfolder = False
        IntSubFolderLevel = 0
        Try
            ' blnIsProfile doubles as the flag that removes the first character of the domain
            ' part.
            strDomainName = Me.GetDomianName(domain_name, blnIsProfile)
            If Server_name.StartsWith("\\") = True Then strTempString = Server_name.Remove(0, 2)
            'Check whether the share is already added.
            If ParentNode.Nodes.ContainsKey("*$^&@" & ShareName) = False Then
                ' The node key is the share name behind a fixed prefix. The existence check above
                ' uses the same key, so repeated rows for one share produce a single node under
                ' this parent.
                ParentNode.Nodes.Add("*$^&@" & ShareName, ShareName, "unchecked1", "unchecked1")
                ' The Tag holds the same prefix followed by the domain, so share nodes never match
                ' the "scanserver" tag used by the traversal methods.
                ParentNode.Nodes.Item("*$^&@" & ShareName).Tag = "*$^&@" & strDomainName
                _currentShareInfo = New NTFSAuditorCommon.SharedFolderInfo
                _currentShareInfo.SharedFolderName = ShareName
                blnIncludeSubfolder = _currentShareInfo.IncludeSubFolders
                IntSubFolderLevel = _currentShareInfo.SubFolderLevel

                ' The collection is keyed by the lower-cased share name. Adding a key that is
                ' already present raises an error, which the Catch logs after the tree node has
                ' already been added.
                colSharedFoldersInfo.Add(_currentShareInfo, LCase(ShareName))
                _currentShareInfo = Nothing

            End If

        Catch ex As Exception
            Call NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmEnterpriseWithShare", "AddSharestoRespectiveDomain")
        End Try
    End Sub

    ''' <summary>
    ''' Returns the text before the first backslash, or the whole string if there is none. When
    ''' blnRemoveFirstName is True, the first character is also removed. "XCORP\FS01" gives "XCORP",
    ''' or "CORP" with the flag set. An empty result with the flag set makes Remove throw, so the
    ''' error is logged and an empty string is returned.
    ''' </summary>
    Public Function GetDomianName(ByVal strFormattedName As String, ByVal blnRemoveFirstName As Boolean) As String

        Dim strDomainName As String = String.Empty

        Try

            strDomainName = strFormattedName
            If InStr(strDomainName, "\") <> 0 Then
                strDomainName = Mid(strDomainName, 1, InStr(strDomainName, "\") - 1)
            End If
            If blnRemoveFirstName = True Then
                strDomainName = strDomainName.Remove(0, 1)
            End If
        Catch ex As Exception
            Call NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmEnterpriseWithShare", "GetDomianName")
        End Try

        Return strDomainName

    End Function

#End Region

#Region " Load shares to treeview "
    ''' <summary>
    ''' Queries tblShares for all listed servers in one IN clause and adds a node for each row under
    ''' ReferenceNode. It returns True unless an exception occurs, even when a connection or
    ''' recordset does not open.
    ''' </summary>
    Private Function LoadSharesIntoTree(ByVal strListOfSharedServers As List(Of String), ByVal ReferenceNode As System.Windows.Forms.TreeNode, _
    ByVal DBName As String, ByVal SourceName As String, ByVal blnIsNew As Boolean, ByVal blnIsProfile As Boolean) As Boolean

        Dim strTempServer As List(Of String).Enumerator
        Dim blnServerExists As Boolean = False
        Dim blnComputerExists As Boolean = False
        Dim oDTAdo As Object = Nothing
        Dim adoCon As Object = Nothing
        Dim bOpen As Boolean = False
        Dim bClose As Boolean = False
        Dim strServerName As String = String.Empty
        Dim templist As String = String.Empty
        Dim strTempComputer As String = String.Empty
        Dim strTempDomain As String = String.Empty

        Try

            If strListOfSharedServers Is Nothing = False Then
                If strListOfSharedServers.Count > 0 Then
                    strTempServer = strListOfSharedServers.GetEnumerator
                    Do While strTempServer.MoveNext
                        strServerName = strTempServer.Current
                        strTempComputer = strServerName
                        If InStr(strTempComputer, "\") <> 0 Then
                            strTempComputer = Mid(strTempComputer, InStr(strTempComputer, "\") + 1)
                        End If
                        ' "CORP\FS01" contributes the quoted "\\FS01" plus a comma. Three servers
                        ' therefore give three quoted names separated by commas.
                        templist = templist & DomainScanFunctions.Quotes("\\" & strTempComputer) & ","
                    Loop
                End If
            End If
            If Len(templist) <> 0 Then

                ' Removing the trailing comma keeps the IN list valid.
                If templist.EndsWith(",") = True Then
                    templist = templist.Remove(Len(templist) - 1, 1)
                End If

                ' The collection is reset here, so AddShareNode's duplicate keys are checked only
                ' against shares loaded in this call.
                colSharedFoldersInfo = New Microsoft.VisualBasic.Collection

                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    ' The MDB path uses late-bound ADODB objects, which Option Strict Off permits.
                    ' The query reads tblShares without a prefix.
                    adoCon = CreateObject("ADODB.Connection")
                    bOpen = NTFSAuditorCommon.mGlob.OpenConnection(adoCon, DBName)
                    If bOpen = True Then
                        oDTAdo = CreateObject("ADODB.Recordset")
                        ' Uses a forward-only, read-only cursor with client-side location, because
                        ' the rows are read once in order.
                        bOpen = NTFSAuditorCommon.mGlob.OpenRecordSet(oDTAdo, "Select * from [tblShares] where [ServerName] in (" & templist & ")", adoCon, _
                        NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly, _
                        NTFSAuditorCommon.mGlob.CursorLocationEnum.adUseClient)
                        If bOpen Then
                            Do While Not oDTAdo.EOF
                                ' The "Share Path" column becomes the share name and therefore the
                                ' node text and key.
                                AddShareNode(oDTAdo("DomainName").Value, oDTAdo("ServerName").Value, oDTAdo("Share Path").Value, ReferenceNode, blnIsProfile, blnIsNew)
                                oDTAdo.MoveNext()
                            Loop
                            bClose = True
                            Call NTFSAuditorCommon.mGlob.CloseRecordset(oDTAdo, bClose)
                        End If
                        Call NTFSAuditorCommon.mGlob.CloseConnection(adoCon)
                    End If
                ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                    bOpen = NTFSAuditorCommon.mGlob.OpenDBConnectionEx(adoCon, DBName)
                    If bOpen = True Then
                        ' The SQL path uses the Ex helpers and puts SourceName in front of the
                        ' table name.
                        bOpen = NTFSAuditorCommon.mGlob.OpenRecordsetEx(adoCon, oDTAdo, "Select * from [" & SourceName & "tblShares] where [ServerName] in (" & templist & ")")
                        If bOpen Then
                            Do While Not oDTAdo.EOF
                                AddShareNode(oDTAdo("DomainName").Value, oDTAdo("ServerName").Value, oDTAdo("Share Path").Value, ReferenceNode, blnIsProfile, blnIsNew)
                                oDTAdo.MoveNext()
                            Loop
                            Call NTFSAuditorCommon.mGlob.CloseRecordsetEx(oDTAdo)
                        End If
                        Call NTFSAuditorCommon.mGlob.CloseDBConnectionEx(adoCon)
                    End If
                End If
            End If

            LoadSharesIntoTree = True
        Catch ex As Exception
            Call NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmEnterpriseWithShare", "LoadSharesToTreeView")
            ' State 0 means closed in ADO, so only objects that are still open are closed after a
            ' failure.
            If oDTAdo IsNot Nothing AndAlso oDTAdo.State <> 0 Then oDTAdo.Close()
            If adoCon IsNot Nothing AndAlso adoCon.State <> 0 Then adoCon.Close()
        End Try

    End Function

    ''' <summary>
    ''' For each direct child of RootNode tagged "scanserver", removes the placeholder children and
    ''' loads that server's shares. It then descends through all grandchildren with
    ''' TraverseSubNodeAndEnumerateShares.
    ''' </summary>
    Public Sub TraverseEachServerNodeAndEnumerateShares(ByRef RootNode As System.Windows.Forms.TreeNode)

        Dim SubNode As System.Windows.Forms.TreeNode
        Try
            If RootNode.Nodes.Count > 0 Then
                For Each SubNode In RootNode.Nodes
                    If SubNode.Tag = "scanserver" Then
                        ' The "#SHARE#" and "#USER_NAME#" placeholders are removed before the real
                        ' share nodes are added under the server node.
                        If SubNode.Nodes.ContainsKey("#SHARE#") Then SubNode.Nodes("#SHARE#").Remove()
                        If SubNode.Nodes.ContainsKey("#USER_NAME#") Then SubNode.Nodes("#USER_NAME#").Remove()
                        ' The parent node's text serves as the domain, giving "DOMAIN\SERVER".
                        ' ISProfile is True, so each domain name loses its first character.
                        ProcessManualUserServerInput(SubNode.Parent.Text & "\" & SubNode.Text, False, SubNode, True)
                        ' DoEvents keeps the form repainting between servers. It also lets other
                        ' UI events run while the loop is still in progress.
                        System.Windows.Forms.Application.DoEvents()
                    End If
                    For Each ChildNode As System.Windows.Forms.TreeNode In SubNode.Nodes
                        TraverseSubNodeAndEnumerateShares(ChildNode)
                    Next
                Next
            End If
        Catch ex As Exception
            Call NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmEnterpriseWithShare", "LoadSharesToTreeView")
        End Try

    End Sub

    ''' <summary>
    ''' Does the same per-node work as the root traversal and then recurses into every child. Unlike
    ''' the root version, it has no Try/Catch, so errors reach the caller.
    ''' </summary>
    Public Sub TraverseSubNodeAndEnumerateShares(ByRef SubNode As System.Windows.Forms.TreeNode)

        Dim ServerNode As System.Windows.Forms.TreeNode

        If SubNode.Tag = "scanserver" Then
            If SubNode.Nodes.ContainsKey("#SHARE#") Then SubNode.Nodes("#SHARE#").Remove()
            If SubNode.Nodes.ContainsKey("#USER_NAME#") Then SubNode.Nodes("#USER_NAME#").Remove()
            ProcessManualUserServerInput(SubNode.Parent.Text & "\" & SubNode.Text, False, SubNode, True)
            System.Windows.Forms.Application.DoEvents()
        End If

        If SubNode.Nodes.Count > 0 Then
            For Each ServerNode In SubNode.Nodes
                TraverseSubNodeAndEnumerateShares(ServerNode)
            Next
        End If

    End Sub
#End Region

#Region "Fill Treeview With computers EX"
    ''' <summary>
    ''' Fills ANodeDomain with computers according to EnumerationMode. Active Directory,
    ''' browser-service enumeration and a fallback mode that only calls AddNodes are handled
    ''' separately. Redraw locking, the wait cursor and the Processing flag are always undone in
    ''' Finally.
    ''' </summary>
    Public Sub FillTreeWithComputersEX(ByRef ATTreeView As System.Windows.Forms.TreeView, ByRef ANodeDomain As System.Windows.Forms.TreeNode, Optional ByRef ABWithSelectedPicture As Boolean = True, Optional ByRef AStr_SelPict As String = "greencomputer", Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True)

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ATTreeView.Refresh()
        ' Locks redraw of the whole form window while nodes are added. LockWindowUpdate(0) in
        ' Finally releases it.
        DomainScanFunctions.LockWindowUpdate(ATTreeView.FindForm.Handle.ToInt32)
        NTFSAuditorCommon.mGlob.Processing = True
        Try

        If NTFSAuditorCommon.ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.ActiveDirectory Then
            LoadDomainServers(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)

        ElseIf NTFSAuditorCommon.ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.BrowserService Then
            Dim userName As String, l_domain As Boolean, ok As Boolean
            Dim sTempDomain As String

            sTempDomain = String.Empty
            ' The domain comes from the node text when a root node is used and present. Otherwise
            ' the AStr_DomainName parameter supplies it.
            If ABWithRoot = True And Not ANodeDomain Is Nothing Then
                sTempDomain = ANodeDomain.Text
            Else
                sTempDomain = AStr_DomainName
            End If
            userName = sTempDomain
            l_domain = False
            ' server enumeration 
            If NTFSAuditorCommon.ADConnectionManager.GetBindingOptions(userName, l_domain, Nothing) Then

                ' The stored enumeration credentials are cleared before GetBindingCredentials is
                ' called with them for this domain.
                NTFSAuditorCommon.ADConnectionManager.ServerEnumUserName = ""
                NTFSAuditorCommon.ADConnectionManager.ServerEnumPassword = ""
                ok = False
                NTFSAuditorCommon.ADConnectionManager.GetBindingCredentials(sTempDomain, NTFSAuditorCommon.ADConnectionManager.ServerEnumUserName, NTFSAuditorCommon.ADConnectionManager.ServerEnumPassword, ok)

                ' The ok result from GetBindingCredentials becomes the local-binding flag passed
                ' to the enumeration step.
                NTFSAuditorCommon.ADConnectionManager.IsLocalBinding = ok
                NTFSAuditorCommon.ADConnectionManager.ShowStatusEnumeration("enumerateex", NTFSAuditorCommon.ADConnectionManager.ServerEnumUserName, NTFSAuditorCommon.ADConnectionManager.ServerEnumPassword, NTFSAuditorCommon.ADConnectionManager.IsLocalBinding, ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                NTFSAuditorCommon.mGlob.AddNodes(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
            Else
                ' When binding options are not available, the rows for this domain in tblADServers
                ' are deleted. AddNodes then builds the tree from whatever remains.
                NTFSAuditorCommon.mGlob.Zap("tblADServers", NTFSAuditorCommon.mGlob.CurrentPath("ARKMain.lst", True), "[Domain Name]=" & DomainScanFunctions.Quotes(sTempDomain))
                NTFSAuditorCommon.mGlob.AddNodes(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                ' When AddNodes marked the domain with the "domainerror" image, the first child is
                ' relabelled and given error images. This requires ANodeDomain to have at least
                ' one child node.
                If ANodeDomain.ImageKey = "domainerror" Then
                    ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                    ANodeDomain.ImageKey = "domainerror"
                    ANodeDomain.FirstNode.ImageKey = "computererror"
                    ANodeDomain.FirstNode.SelectedImageKey = "computererror"
                End If
            End If
        Else


            NTFSAuditorCommon.mGlob.AddNodes(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
            If ANodeDomain.ImageKey = "domainerror" Then
                ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                ANodeDomain.ImageKey = "domainerror"
                ANodeDomain.FirstNode.ImageKey = "computererror"
                ANodeDomain.FirstNode.SelectedImageKey = "computererror"
            End If

        End If
        Finally
        ' The form is re-enabled on every exit, including after an error in one of the enumeration
        ' branches.
        ATTreeView.FindForm.Enabled = True
        NTFSAuditorCommon.mGlob.Processing = False
        DomainScanFunctions.LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End Try

    End Sub
#End Region
End Class
End Namespace
