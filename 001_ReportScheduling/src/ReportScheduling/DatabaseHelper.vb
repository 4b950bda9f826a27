Imports NTFSAuditorCommon

Namespace ReportScheduling
    Partial Module DatabaseHelper

        'Constants used for DB QUeries
        Public Const NTFS_MDB_DOMAIN_QUERY As String = "Select * from [tblDomains]"

        Public TreeLastRefreshed As Date

        Public Function GetDomains(ByRef ATree As Windows.Forms.TreeView, ByRef ABOnlyDomains As Boolean, ByRef ABWithRoot As Boolean, ByRef AStr_SelPict As String, ByRef ABForced As Boolean) As Boolean
            'This function gets the domains and constructs the tree
            On Error GoTo L1
            Dim domainsRecordset As Object = Nothing
            Dim domainListConnection As Object = Nothing
            Dim arkInfo As Object
            Dim dbStarted As Boolean
            Dim rsExist As Boolean
            Dim TempNode As New TreeNode

            Dim StrCriteria As String = String.Empty
            Dim TempConnection As Object
            Dim tempRecordset As Object

            TempConnection = Nothing
            tempRecordset = Nothing

            dbStarted = False
            rsExist = False
            GetDomains = True

            'Set the SQL Query to be used
            If ABForced Then
                ' A forced refresh empties both the domain and server tables, so the HasData check
                ' below finds nothing and the cache is rebuilt.
                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    Call Zap("tblDomains", CurrentPath("ARKMain.lst", True), "")
                    Call Zap("tblServers", CurrentPath("ARKMain.lst", True), "")
                    StrCriteria = NTFS_MDB_DOMAIN_QUERY
                ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                    ZapSQLTable("[MainDBtblDomains]", "NTFSSecurityAuditor-" & My.Computer.Name, "")
                    ZapSQLTable("[MainDBtblServers]", "NTFSSecurityAuditor-" & My.Computer.Name, "")
                    StrCriteria = "Select * from [MainDBtblDomains]"
                End If
            Else
                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    StrCriteria = NTFS_MDB_DOMAIN_QUERY
                ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                    StrCriteria = "Select * from [MainDBtblDomains]"
                End If
            End If

            'Check if the file is already populated or not
            If Not HasData(StrCriteria, IIf(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL, "NTFSSecurityAuditor-" & My.Computer.Name, CurrentPath("ARKMain.lst", True))) Then
                ' TreeLastRefreshed is stamped only when the cache is rebuilt and the caller
                ' passes the "greencomputer" picture.
                If AStr_SelPict = "greencomputer" Then TreeLastRefreshed = Now
                'Call the support component to populate the file.
                arkInfo = CreateObject("NTFSSecurityAuditorSupport.ARKInfo")
                arkInfo.ErrorLogFileName = CurrentPath("NTFSSecurityAuditorErrorLog.Log", True)

                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    arkInfo.IsMDB = True
                Else
                    arkInfo.IsMDB = False
                    ' The "where 1=2" filter returns no rows, giving the component an empty
                    ' recordset with the table's columns to fill. If it cannot be opened, the
                    ' function returns False without filling the tree.
                    If Not GetSQLRecordSet(TempConnection, tempRecordset, "NTFSSecurityAuditor-" & My.Computer.Name, "Select * from [MainDBtblDomains] where 1=2") Then GetDomains = False : Exit Function
                    arkInfo.rsSQLConnct = tempRecordset
                End If

                arkInfo.GetDomainList(CurrentPath("ARKMain.lst", True))

                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                    Call CloseRecordsetEx(tempRecordset)
                    Call CloseDBConnectionEx(TempConnection)
                    tempRecordset = Nothing
                    TempConnection = Nothing
                End If
                arkInfo = Nothing
            End If

            'Open the db now. Use the same database to  populate the tree as well
            'as used for other stuff
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                domainListConnection = CreateObject("ADODB.Connection")
                domainsRecordset = CreateObject("ADODB.Recordset")

                'Call OpenConnection for Connection ONLY
                dbStarted = OpenConnection(domainListConnection, GObj_DataHandler.DbName("DomainList"))

                If dbStarted Then
                    rsExist = OpenRecordSet(domainsRecordset, NTFS_MDB_DOMAIN_QUERY, domainListConnection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)
                End If

            ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                dbStarted = OpenDBConnectionEx(domainListConnection, GObj_DataHandler.SingleSQLDbName("DomainList"))
                If dbStarted Then rsExist = OpenRecordsetEx(domainListConnection, domainsRecordset, "Select * from [MainDBtblDomains]")
            End If

            'Do only if db is connected
            If dbStarted Then
                If rsExist Then
                    Do While domainsRecordset.EOF = False
                        ' With a root, the tree must already have a node at index 0; otherwise the
                        ' error handler takes over.
                        If ABWithRoot Then
                            ' If the domain is already present, TempNode keeps the node from an
                            ' earlier row (or the initial unattached node), and the steps below
                            ' act on that node.
                            If ATree.Nodes.Item(0).Nodes.ContainsKey(domainsRecordset("Domain Name").Value) = False Then TempNode = ATree.Nodes.Item(0).Nodes.Add(domainsRecordset("Domain Name").Value, domainsRecordset("Domain Name").Value, AStr_SelPict, AStr_SelPict)
                        Else
                            ' Without a root, the node is added with the domain name as its key.
                            If ATree.Nodes.ContainsKey(domainsRecordset("Domain Name").Value) = False Then TempNode = ATree.Nodes.Add(domainsRecordset("Domain Name").Value, domainsRecordset("Domain Name").Value, AStr_SelPict, AStr_SelPict)
                        End If
                        If ABOnlyDomains = False Then
                            ' A placeholder child gives the domain node an expand marker.
                            If Not TempNode.Nodes.ContainsKey("Searching computers...") Then TempNode.Nodes.Add("Searching computers...", "Searching computers...")
                            ' On frmChooseComputers domain names get a "D" prefix, e.g. "CORP"
                            ' becomes "DCORP".
                            If ATree.FindForm.Name = "frmChooseComputers" Then TempNode.Name = "D" & TempNode.Text
                        Else
                            TempNode.Name = TempNode.Text
                        End If
                        domainsRecordset.MoveNext()
                    Loop
                End If
            End If

L0:
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                Call CloseRecordset(domainsRecordset, True)
                Call CloseConnection(domainListConnection)
            ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                'Close RecordSet
                Call CloseRecordsetEx(domainsRecordset)

                'Close Connection
                Call CloseDBConnectionEx(domainListConnection)

                'Close the temporary recordset and connection if still open
                If Not tempRecordset Is Nothing Then Call CloseRecordsetEx(tempRecordset)
                If Not TempConnection Is Nothing Then Call CloseDBConnectionEx(TempConnection)
            End If

            Exit Function
' Any runtime error is logged and control resumes at the cleanup, and the function returns
' False.
L1:
            WriteToLog(Err.Number, Err.Description, "mGlob", "GetDomains")
            GetDomains = False
            Resume L0
        End Function

    End Module
End Namespace
