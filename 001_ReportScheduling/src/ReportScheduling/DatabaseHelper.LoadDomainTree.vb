' Fills a TreeView with one node per domain read from the domain table of the back-end store,
' which is either an MDB file or a SQL database, as chosen by ADConnectionManager.BackEndDatabase.
' When a reload is requested, the domain and server tables are emptied first. If the domain query
' then finds no rows, a COM support object is asked to produce the domain list, using the MDB path
' or, for SQL, an empty recordset on the domain table. The table is then read forward-only, and
' each domain's node is added or reused, either under the tree's first root or at top level.
' Errors are logged, set the result to False and resume at the shared cleanup that closes every
' connection and recordset.
Imports NTFSAuditorCommon
Imports NTFSAuditorManager

Namespace ReportScheduling
Partial Module DatabaseHelper



    ''' <summary>
    ''' All arguments are ByRef, but none of them is assigned here. The result stays True unless the
    ''' SQL template recordset cannot be opened or an error is trapped.
    ''' </summary>
    Private Function LoadDomainTree(ByRef MyTree As TreeView, _
                                    ByRef ShowComputers As Boolean, _
                                    ByRef AddNode As Boolean, _
                                    ByRef ImageKey As String, _
                                    ByRef ReloadDomainsFromForest As Boolean) _
                                    As Boolean
        On Error GoTo ErrHand
        Dim cnDomains As Object
        Dim rsDomains As Object
        Dim OpenedConnection, OpenedRecordset As Boolean
        Dim DomainObject As Object
        Dim NewNodeR As New TreeNode
        Dim RecSql, strConn As String
        Dim cnSQL As Object
        Dim rsSQL As Object
        RecSql = String.Empty
        cnSQL = Nothing
        rsSQL = Nothing
        OpenedConnection = False
        OpenedRecordset = False
        LoadDomainTree = True
        ' Emptying both tables before choosing the query makes HasData below report no rows, so a
        ' reload always re-enumerates domains.
        If ReloadDomainsFromForest = True Then
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                Call Zap("tblDomains", CurrentPath("ARKMain.lst", True), "")
                Call Zap("tblServers", CurrentPath("ARKMain.lst", True), "")
                RecSql = NTFS_MDB_DOMAIN_QUERY
            ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                Call ZapSQLTable("[MainDBtblDomains]", "NTFSSecurityAuditor-" & My.Computer.Name, "")
                Call ZapSQLTable("[MainDBtblServers]", "NTFSSecurityAuditor-" & My.Computer.Name, "")
                RecSql = "Select * from [MainDBtblDomains]"
            End If
        Else
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                RecSql = NTFS_MDB_DOMAIN_QUERY
            ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                RecSql = "Select * from [MainDBtblDomains]"
            End If
        End If
        ' For SQL this is the per-machine database name; otherwise it is the full path of
        ' ARKMain.lst. It is used only by the HasData check.
        strConn = CStr(IIf(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL, "NTFSSecurityAuditor-" & My.Computer.Name, CurrentPath("ARKMain.lst", True)))

        If Not HasData(RecSql, strConn) Then

            ' The refresh time is stamped only for trees that use the greencomputer image, and
            ' only when the domain list has to be rebuilt.
            If ImageKey = "greencomputer" Then TreeLastRefreshed = Now

            DomainObject = CreateObject("NTFSSecurityAuditorSupport.ARKInfo")
            DomainObject.ErrorLogFileName = CurrentPath("NTFSSecurityAuditorErrorLog.Log", True)
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                DomainObject.IsMDB = True
            Else
                DomainObject.IsMDB = False
                ' The 1=2 condition returns no rows but still exposes the table's columns, and the
                ' support object receives that recordset. On failure the function returns False at
                ' once.
                If Not GetSQLRecordSet(cnSQL, rsSQL, "NTFSSecurityAuditor-" & My.Computer.Name, "Select * from [MainDBtblDomains] where 1=2") Then
                    LoadDomainTree = False
                    Exit Function
                Else
                    DomainObject.rsSQLConnct = rsSQL
                End If
            End If

            DomainObject.GetDomainList(CurrentPath("ARKMain.lst", True))
            ' The SQL objects are closed here after enumeration. The cleanup block closes them
            ' again only if the variables are not Nothing.
            If ADConnectionManager.BackEndDatabase <> NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                CloseRecordsetEx(rsSQL)
                CloseDBConnectionEx(cnSQL)
            End If
            DomainObject = Nothing
        End If

        cnDomains = CreateObject("ADODB.Connection")
        rsDomains = CreateObject("ADODB.Recordset")
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            cnDomains = CreateObject("ADODB.Connection")
            rsDomains = CreateObject("ADODB.Recordset")
            OpenedConnection = OpenConnection(cnDomains, StartupHelpers.GObj_DataHandler.DbName("DomainList"))
            If OpenedConnection = True Then
                OpenedRecordset = OpenRecordSet(rsDomains, NTFS_MDB_DOMAIN_QUERY, cnDomains, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)
            End If
        ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
            OpenedConnection = OpenDBConnectionEx(cnDomains, StartupHelpers.GObj_DataHandler.SingleSQLDbName("DomainList"))
            If OpenedConnection = True Then
                OpenedRecordset = mGlob.OpenRecordsetEx(cnDomains, rsDomains, "Select * from [MainDBtblDomains]")
            End If
        End If
        If OpenedConnection = False Then GoTo CleanUp
        If OpenedRecordset = False Then GoTo CleanUp
        Do While Not rsDomains.EOF
            Dim DomainKey As String = CStr(rsDomains("Domain Name").Value)
            ' On frmChooseComputers without computers, the lookup key gets a D prefix to match
            ' nodes renamed at the end of the loop. For example, domain CORP is looked up as
            ' DCORP.
            If ShowComputers = False AndAlso MyTree.FindForm.Name = "frmChooseComputers" Then DomainKey = "D" & DomainKey
            If AddNode = True Then
                If AddNode = True Then
                    ' The domain goes under the first root node. If that node already has a child
                    ' with this key, the existing child is reused, so repeated loads do not
                    ' duplicate domains.
                    If Not MyTree.Nodes(0).Nodes.ContainsKey(DomainKey) Then _
                        NewNodeR = MyTree.Nodes(0).Nodes.Add(CStr(rsDomains("Domain Name").Value), _
                        CStr(rsDomains("Domain Name").Value), ImageKey, ImageKey) Else NewNodeR = MyTree.Nodes(0).Nodes(DomainKey)
                Else
                    If Not MyTree.Nodes.ContainsKey(CStr(rsDomains("Domain Name").Value)) Then _
                        NewNodeR = MyTree.Nodes.Add("", CStr(rsDomains("Domain Name").Value), ImageKey, ImageKey) Else NewNodeR = MyTree.Nodes(CStr(rsDomains("Domain Name").Value))
                End If
            Else
                ' Without AddNode, the domain is added at top level, keyed by its name.
                If Not MyTree.Nodes.ContainsKey(DomainKey) Then _
                    NewNodeR = MyTree.Nodes.Add(CStr(rsDomains("Domain Name").Value), CStr(rsDomains("Domain Name").Value), ImageKey, ImageKey) Else NewNodeR = MyTree.Nodes(DomainKey)
            End If
            If ShowComputers = False Then
                ' A single placeholder child with the torch image is added, and the key check
                ' stops it from being added twice when a node is reused.
                If Not NewNodeR.Nodes.ContainsKey("Searching computers...") Then _
                    Call NewNodeR.Nodes.Add("Searching computers...", "Searching computers...", "torch", "torch")
                ' The node is renamed to the prefixed form, so the next load's ContainsKey on
                ' DomainKey finds it.
                If MyTree.FindForm.Name = "frmChooseComputers" Then NewNodeR.Name = "D" & NewNodeR.Text
            Else
                ' When computers are shown, the node name is kept equal to its displayed text.
                NewNodeR.Name = NewNodeR.Text
            End If
            rsDomains.MoveNext()
        Loop

' This block is reached from the normal end, from a failed open, or from the error handler through
' Resume.
CleanUp:
        If rsSQL IsNot Nothing Then CloseRecordsetEx(rsSQL)
        If cnSQL IsNot Nothing Then CloseDBConnectionEx(cnSQL)
        ' The MDB objects and the SQL objects are closed through different helper pairs, which
        ' match the pair used to open them.
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            CloseRecordset(rsDomains, True)
            CloseConnection(cnDomains)
        Else
            CloseRecordsetEx(rsDomains)
            CloseDBConnectionEx(cnDomains)
        End If
        Exit Function
ErrHand:
        ' The log entry is labelled with mGlob and GetDomainEx, not with this function's own name.
        WriteToLog(Err.Number, Err.Description, "mGlob", "GetDomainEx")
        LoadDomainTree = False
        Resume CleanUp
    End Function


End Module
End Namespace
