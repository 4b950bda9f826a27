' Discovers Active Directory domains and their computers, caches them in a back-end store and
' shows the domains in a TreeView. BackEndDatabase selects the store: an Access MDB file or a SQL
' Server database. GetADDomainsEX reads the cached domain table into tree nodes.
' GetADComputersInDomain and GetADComputersInDomainsEx check whether the server table already has
' rows for a domain; only if it has none do they call EnumerateComputersTreeNode to query the
' directory and SaveADComputerListToDB to store the result. SaveInTempTable keeps per-domain
' credentials in the shared TempProfileTable, one row per domain.
Imports Microsoft.VisualBasic

Imports System
Imports System.Data
Imports System.Runtime.InteropServices

Imports System.Data.SqlClient


Imports System.Collections
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports System.DirectoryServices

Imports System.IO
Imports System.Security
Imports System.Security.Permissions

Imports System.ComponentModel
Imports System.DirectoryServices.ActiveDirectory

Imports Microsoft.Win32


Partial Public Class ADConnectionManager

#Region "Class Members"
#End Region

    ''' <summary>
    ''' Fills ATree with one node per domain in the cached domain table and returns True on every
    ''' path. ABForced empties both cached tables first. ABWithRoot puts the nodes under the tree's
    ''' first node instead of at top level. ABOnlyDomains suppresses the placeholder child.
    ''' </summary>
    Public Shared Function GetADDomainsEX(ByRef ATree As TreeView, ByRef ABOnlyDomains As Boolean, ByRef ABWithRoot As Boolean, ByRef AStr_SelPict As String, ByRef ABForced As Boolean) As Boolean
        On Error GoTo L1
        Dim AOpenSuccessful As Boolean
        Dim AADDConnection As Object = Nothing
        Dim ADomainsRecordset As Object = Nothing
        Dim Anode As New TreeNode

        AOpenSuccessful = False
        Dim HasData As Boolean = False
        GetADDomainsEX = True

        If ABForced Then


            ' Any other BackEndDatabase value opens no connection and adds no nodes.
            If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ' Both the domain and server tables are cleared, so the computer list of any
                ' domain is enumerated again on its next lookup, because the cache checks below
                ' then find no rows.
                mGlob.Zap("tblADDomains", mGlob.CurrentPath("ARKMain.lst", True), "")
                mGlob.Zap("tblADServers", mGlob.CurrentPath("ARKMain.lst", True), "")
            Else
                If BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    mGlob.ZapSQLTable("[MainDBtblADDomains]", "NTFSSecurityAuditor-" & My.Computer.Name, "")
                    mGlob.ZapSQLTable("[MainDBtblADServers]", "NTFSSecurityAuditor-" & My.Computer.Name, "")
                End If

            End If

        End If
        ' SQL table names carry a "MainDB" prefix, so tblADDomains becomes [MainDBtblADDomains];
        ' with the MDB back end the prefix stays empty.
        Dim PrefixBackendTable As Object = String.Empty
        If BackEndDatabase = mGlob.DatabaseOption.SQL Then

            PrefixBackendTable = "MainDB"
        End If
        LoadADDomainList()
        If BackEndDatabase = mGlob.DatabaseOption.MDB Then
            AADDConnection = CreateObject("ADODB.Connection")
            ADomainsRecordset = CreateObject("ADODB.Recordset")
            AOpenSuccessful = mGlob.OpenConnection(AADDConnection, mGlob.CurrentPath("ArkMain.lst", True))

        Else
            If BackEndDatabase = mGlob.DatabaseOption.SQL Then

                ' For SQL no ADODB objects are created here; the connection and recordset
                ' variables are handed to the mGlob SQL helpers as they stand.
                AOpenSuccessful = mGlob.OpenDBConnectionEx(AADDConnection, "NTFSSecurityAuditor-" & My.Computer.Name)
            End If

        End If

        If AOpenSuccessful Then

            If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                HasData = mGlob.OpenRecordSet(ADomainsRecordset, "Select distinct * from tblADDomains", AADDConnection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly, mGlob.CursorLocationEnum.adUseClient)
            Else
                If BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    HasData = mGlob.OpenRecordsetEx(AADDConnection, ADomainsRecordset, "Select distinct * from [" & PrefixBackendTable & "tblADDomains]")
                End If
            End If
            ' SELECT DISTINCT drops exact duplicate rows, and the ContainsKey checks below keep a
            ' domain already in the tree from being added twice by reusing its existing node.
            If HasData Then
                Do While Not ADomainsRecordset.EOF
                    If ABWithRoot Then
                        ' ABWithRoot requires the tree to already hold a first node, whose
                        ' children receive the domains.
                        If Not ATree.Nodes(0).Nodes.ContainsKey(ADomainsRecordset("Domain Name").Value) Then
                            Anode = ATree.Nodes(0).Nodes.Add(ADomainsRecordset("Domain Name").Value, ADomainsRecordset("Domain Name").Value, AStr_SelPict, AStr_SelPict)
                        Else
                            Anode = ATree.Nodes(0).Nodes(CStr(ADomainsRecordset("Domain Name").Value))
                        End If
                    Else
                        If Not ATree.Nodes.ContainsKey(ADomainsRecordset("Domain Name").Value) Then
                            Anode = ATree.Nodes.Add(ADomainsRecordset("Domain Name").Value, ADomainsRecordset("Domain Name").Value, AStr_SelPict, AStr_SelPict)
                        Else
                            Anode = ATree.Nodes(CStr(ADomainsRecordset("Domain Name").Value))
                        End If
                    End If



                    If Not ABOnlyDomains Then

                        ' The placeholder child is keyed by its own text, so repeated calls add it
                        ' at most once per domain node.
                        If Not Anode.Nodes.ContainsKey("Searching computers...") Then
                            Anode.Nodes.Add("Searching computers...", "Searching computers...", "torch", "torch")

                        End If

                        ' On the frmChooseComputers form the node key becomes "D" plus the domain,
                        ' so CORP gets the key DCORP while its text stays CORP; elsewhere the key
                        ' equals the text.
                        If ATree.FindForm.Name = "frmChooseComputers" Then

                            Anode.Name = "D" + Anode.Text

                        End If


                    Else
                        Anode.Name = Anode.Text

                    End If

                    ADomainsRecordset.MoveNext()
                Loop

            End If

        End If
' Reached both after normal completion and through Resume L0 after an error. The close helpers
' chosen match the back end that opened the objects, so an error while loading still releases
' them.
L0:
        If BackEndDatabase = mGlob.DatabaseOption.MDB Then
            mGlob.CloseRecordset(ADomainsRecordset, True)
        Else
            mGlob.CloseRecordsetEx(ADomainsRecordset)
        End If
        If BackEndDatabase = mGlob.DatabaseOption.MDB Then
            mGlob.CloseConnection(AADDConnection)
        Else
            mGlob.CloseDBConnectionEx(AADDConnection)
        End If

        Exit Function
L1:
        mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetDomainex")
        Resume L0


    End Function

#Region " Computers from domain "


    ''' <summary>
    ''' Makes sure the server table holds computers for one domain, querying the directory only when
    ''' the table has none. The result is BSuccess, which is set True before any directory work, so
    ''' later failures are logged but still return True.
    ''' </summary>
    Public Shared Function GetADComputersInDomain(ByVal UserName As String, ByVal Password As String, ByVal LocalBinding As Boolean, ByRef ATree As System.Windows.Forms.TreeView, ByRef ANodeDomain As System.Windows.Forms.TreeNode, _
                                                       ByRef ABWithSelectedPicture As Boolean, ByRef AStr_SelPict As String, Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True) As Boolean

        Dim BSuccess As Boolean
        Dim AServerDictionary As Generic.Dictionary(Of String, String)
        Dim str_Domain As String

        Dim ADomainsRecordset As Object = Nothing
        Dim NodeServer As New TreeNode
        Dim AADDConnection As Object = Nothing

        Try

            ' The domain name comes from the node's text when ABWithRoot is set and a node is
            ' given; otherwise it comes from AStr_DomainName.
            If (ABWithRoot And ANodeDomain IsNot Nothing) Then
                str_Domain = ANodeDomain.Text
            Else
                str_Domain = AStr_DomainName
            End If

            BSuccess = True


            processupdater.OnProcessStatusUpdate("Enumerating servers....")
            processupdater.OnProcessStatusUpdate("Enumerating servers in domain" & Space(1) & str_Domain)



            Dim PrefixBackendTable As Object = String.Empty
            If BackEndDatabase = mGlob.DatabaseOption.SQL Then

                PrefixBackendTable = "MainDB"
            End If
            ' Single quotes are doubled for the SQL literal, so O'Hare becomes O''Hare. With SQL
            ' the table is [MainDBtblADServers]; with MDB it is [tblADServers].
            Dim strSelectCommand As String = "Select * from [" & PrefixBackendTable & "tblADServers] where [Domain Name]='" & Replace(str_Domain, "'", "''") & "'"


            ' Acts as a cache check: if any row exists for this domain, the directory is not
            ' queried at all. The list therefore stays as stored until GetADDomainsEX runs with
            ' ABForced. The second argument is the MDB file path or the SQL connection name,
            ' picked by back end.
            If Not mGlob.HasData(strSelectCommand, IIf(BackEndDatabase = mGlob.DatabaseOption.MDB, mGlob.CurrentPath("ARKMain.lst", True), "NTFSSecurityAuditor-" & My.Computer.Name)) Then
                AServerDictionary = EnumerateComputersTreeNode(str_Domain, UserName, Password, LocalBinding)
                ' isCancelled is shared state. A cancel during enumeration stores nothing for this
                ' domain, so the next call enumerates again.
                If Not isCancelled Then
                    SaveADComputerListToDB(str_Domain, AServerDictionary)

                End If
            End If


            processupdater.OnProcessStatusUpdate("Loading computers...")


        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetADComputersInDomain")
        Finally


        End Try

        Return BSuccess

    End Function

    ''' <summary>
    ''' Queries the directory for computer objects in a domain and returns a dictionary mapping each
    ''' computer name to "Member", "DC" or an empty string. It keeps only accounts whose lastlogon
    ''' is within seven days and whose useraccountcontrol lacks bit value 2. Any exception is
    ''' logged, and the entries gathered until then are returned.
    ''' </summary>
    Public Shared Function EnumerateComputersTreeNode(ByVal strDomainName As String, ByVal UserName As String, ByVal Password As String, _
             ByVal IsLocalBinding As Boolean) As Generic.Dictionary(Of String, String)
        Dim strServerType As String = String.Empty
        Dim strServerName As String = String.Empty

        Dim dcComputerItems As Generic.Dictionary(Of String, String) = New Generic.Dictionary(Of String, String)
        Dim strDomainController As String = String.Empty
        Dim mdcontext As DirectoryContext
        Dim mDomain As Domain
        Dim rooDSE As DirectoryEntry
        Dim deSearchRoot As DirectoryEntry
        Dim search As DirectorySearcher
        Dim results As SearchResultCollection
        Dim result As SearchResult
        Dim mult As Integer
        Dim value_Renamed As Long
        Dim lastLogon As DateTime
        Dim llValue As Long
        Dim timeSinceLastLogon As TimeSpan
        Dim mflag As Integer = 0

        Try

            processupdater.OnProcessStatusUpdate("Binding to domain:" & Space(1) & strDomainName)
            ' Binding goes through the name GetPDCName returns, with its leading backslash pair
            ' removed, so \\DC01 becomes DC01.
            strDomainController = mGlob.GetPDCName(strDomainName, False)
            ' Remote binding passes the given user name and password; local binding builds the
            ' context without credentials, so the current process identity is used.
            If Not IsLocalBinding Then
                If Not String.IsNullOrEmpty(strDomainController) Then
                    If Not String.IsNullOrEmpty(strDomainController) Then
                        strDomainController = strDomainController.Replace("\\", "").Trim()
                    End If


                    mdcontext = New DirectoryContext(DirectoryContextType.DirectoryServer, strDomainController, UserName, Password)
                End If

            Else
                If Not String.IsNullOrEmpty(strDomainController) Then
                    strDomainController = strDomainController.Replace("\\", "").Trim()
                End If

                mdcontext = New DirectoryContext(DirectoryContextType.DirectoryServer, strDomainController)
            End If


            If Not isCancelled Then

                ' The domain's directory entry is the search root, and DirectorySearcher searches
                ' the subtree by default, so every computer object in the domain is returned.
                mDomain = Domain.GetDomain(mdcontext)
                rooDSE = mDomain.GetDirectoryEntry
                If rooDSE IsNot Nothing Then
                    If Not String.IsNullOrEmpty(rooDSE.Path) Then
                        ' Only these three attributes are requested; the loops below read them by
                        ' the same lowercase names.
                        Dim propertiesToLoad() As String = New String(2) {"useraccountcontrol", "name", "lastlogon"}
                        deSearchRoot = rooDSE
                        search = New DirectorySearcher(deSearchRoot, "(&(objectcategory=computer))", propertiesToLoad)

                        results = search.FindAll()

                        For Each result In results

                            strServerType = String.Empty
                            strServerName = String.Empty


                            Dim direntries As ResultPropertyCollection = result.Properties

                            ' Attributes are multi-valued collections; this loop leaves the last
                            ' useraccountcontrol value in mflag.
                            For Each mult In direntries("useraccountcontrol")
                                mflag = mult
                            Next

                            Dim hasLastLogon As Boolean = False
                            ' Reset for each result, so a missing lastlogon gives zero, which
                            ' FromFileTime maps to the FILETIME epoch; that is far beyond seven
                            ' days, so such computers are dropped.
                            value_Renamed = 0

                            For Each llValue In direntries("lastlogon")
                                value_Renamed = llValue
                                hasLastLogon = True
                            Next

                            lastLogon = System.DateTime.FromFileTime(value_Renamed)

                            ' Days counts whole days: a logon six days and 23 hours ago gives 6
                            ' and is kept, while one eight days ago is dropped.
                            timeSinceLastLogon = DateTime.Now - lastLogon

                            ' Accounts whose flag has bit value 2 set are skipped entirely and
                            ' never reach the dictionary.
                            If Not ((mflag And 2) = 2) Then
                                ' The branches are tested in order, so an account with the 0x1000
                                ' bit is "Member" unless it also has the 0x4000000 bit.
                                If (mflag And &H1000) = &H1000 AndAlso (mflag And &H4000000) <> &H4000000 Then 'WORKSTATION_TRUST_ACCOUNT 
                                    ' A flag of &H1000 alone, for example, gives Member.
                                    strServerType = "Member"
                                ElseIf (mflag And &H82010) = &H82010 Then ' DCs
                                    strServerType = "DC"
                                ElseIf (mflag And &H2000) = &H2000 Then
                                    strServerType = "DC"

                                ElseIf (mflag And &H4001000) = &H4001000 Then ' DCs
                                    strServerType = "DC"

                                End If


                                ' The last value of the name attribute becomes the dictionary key.
                                For Each srvc As String In direntries("name")
                                    strServerName = srvc.ToString
                                Next

                                ' A repeated name makes Add throw; the Catch then logs it, and the
                                ' dictionary is returned with the entries added before that point.
                                If Not String.IsNullOrEmpty(strServerName) And timeSinceLastLogon.Days <= 7 Then

                                    dcComputerItems.Add(strServerName, strServerType)

                                End If

                            End If

                        Next
                    End If
                End If
            End If


        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "EnumerateComputersTreeNode for domain=" & strDomainName)
        Finally

            ' Directory objects are disposed whether or not the search succeeded; the Domain and
            ' context objects are only dereferenced.
            mdcontext = Nothing
            If results IsNot Nothing Then results.Dispose()
            results = Nothing
            mDomain = Nothing
            If rooDSE IsNot Nothing Then rooDSE.Dispose()
            rooDSE = Nothing
            If search IsNot Nothing Then search.Dispose()
            search = Nothing

        End Try

        Return dcComputerItems

    End Function

    ''' <summary>
    ''' Appends one row per dictionary entry to the server table for the given domain. It deletes no
    ''' existing rows, and both callers invoke it only when the domain has none.
    ''' </summary>
    Public Shared Sub SaveADComputerListToDB(ByVal strDomainName As String, ByVal dcComputerItems As Generic.Dictionary(Of String, String))
        Dim ASuccess As Boolean
        Dim AConnection As Object = Nothing
        Dim ARs As Object = Nothing
        Dim AOpenSuccessful As Boolean

        Dim AStr As String
        Dim strServerType As String


        AOpenSuccessful = False
        ASuccess = False

        Try

            If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                AConnection = CreateObject("ADODB.Connection")
                ARs = CreateObject("ADODB.Recordset")
                AOpenSuccessful = mGlob.OpenConnection(AConnection, mGlob.CurrentPath("ARKMain.lst", True))
            Else
                If BackEndDatabase = mGlob.DatabaseOption.SQL Then

                    AOpenSuccessful = mGlob.OpenDBConnectionEx(AConnection, "NTFSSecurityAuditor-" & My.Computer.Name)
                End If

            End If
            If AOpenSuccessful Then

                If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    ' The always-false where 1=2 returns no rows but gives a recordset with the
                    ' table's columns, which AddNew and Update then append to. The MDB path opens
                    ' it with optimistic locking so those appends are allowed.
                    ASuccess = mGlob.OpenRecordSet(ARs, "Select * from [tblADServers] where 1=2", AConnection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockOptimistic, mGlob.CursorLocationEnum.adUseClient)
                Else
                    If BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        ASuccess = mGlob.OpenRecordsetEx(AConnection, ARs, "Select * from [MainDBtblADServers] where 1=2")
                    End If

                End If
                If ASuccess Then
                    For Each AStr In dcComputerItems.Keys

                        processupdater.OnProcessStatusUpdate("Loading computers...")
                        strServerType = String.Empty

                        ' TryGetValue on a key taken from Keys always finds it, so strServerType
                        ' receives the stored type, which may be empty.
                        dcComputerItems.TryGetValue(AStr, strServerType)

                        If Not String.IsNullOrEmpty(AStr) Then

                            ARs.Addnew()
                            ARs("Domain Name") = strDomainName
                            ARs("Host Name") = AStr
                            ARs("Server Type") = strServerType
                            ARs.Update()

                        End If
                    Next

                End If

                ' The recordset is closed only inside the branch where the connection opened,
                ' while the connection helper below runs either way.
                If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mGlob.CloseRecordset(ARs, True)
                Else
                    mGlob.CloseRecordsetEx(ARs)
                End If

            End If

            If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(AConnection)
            Else
                mGlob.CloseDBConnectionEx(AConnection)
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SaveADComputerListToDB")
            ' On error both objects are closed together, and the Finally block then drops the
            ' references.
            mGlob.CloseRecordsetAndConnection(ARs, AConnection)
        Finally

            If Not (AConnection Is Nothing) Then
                AConnection = Nothing

            End If
            If Not (ARs Is Nothing) Then
                ARs = Nothing

            End If

        End Try
    End Sub

    ''' <summary>
    ''' Performs the same cache check, enumeration and save as GetADComputersInDomain, but uses On
    ''' Error handling. The function value is set True before any directory work.
    ''' </summary>
    Public Shared Function GetADComputersInDomainsEx(ByVal UserName As String, ByVal Password As String, ByVal LocalBinding As Boolean, ByRef ATree As System.Windows.Forms.TreeView, ByRef ANodeDomain As System.Windows.Forms.TreeNode, _
                                                ByRef ABWithSelectedPicture As Boolean, ByRef AStr_SelPict As String, Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True) As Boolean
        On Error GoTo L0

        Dim AServerDictionary As Generic.Dictionary(Of String, String)
        Dim str_Domain As String


        If (ABWithRoot And ANodeDomain IsNot Nothing) Then
            str_Domain = ANodeDomain.Text
        Else
            str_Domain = AStr_DomainName
        End If


        GetADComputersInDomainsEx = True

        processupdater.OnProcessStatusUpdate("Enumerating servers....")
        processupdater.OnProcessStatusUpdate("Enumerating servers in" & Space(1) & str_Domain)

        Dim PrefixBackendTable As Object = String.Empty
        If BackEndDatabase = mGlob.DatabaseOption.SQL Then

            PrefixBackendTable = "MainDB"
        End If
        Dim strSelectCommand As String = "Select * from [" & PrefixBackendTable & "tblADServers] where [Domain Name]='" & Replace(str_Domain, "'", "''") & "'"
        If Not mGlob.HasData(strSelectCommand, IIf(BackEndDatabase = mGlob.DatabaseOption.MDB, mGlob.CurrentPath("ARKMain.lst", True), "NTFSSecurityAuditor-" & My.Computer.Name)) Then

            AServerDictionary = EnumerateComputersTreeNode(str_Domain, UserName, Password, LocalBinding)
            If Not isCancelled Then
                SaveADComputerListToDB(str_Domain, AServerDictionary)
            End If

        End If
L0:
        mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetADComputersInDomainEx")


    End Function
#End Region


    ''' <summary>
    ''' Records the credentials and binding mode for a domain in the shared TempProfileTable,
    ''' replacing any earlier row for that domain so the table holds at most one row per domain
    ''' name.
    ''' </summary>
    Public Shared Sub SaveInTempTable(ByVal DomainName As String, ByVal Username As String, ByVal strpassword As String, ByVal IsLocal As Boolean)

        Dim ADr As DataRow
        Dim ABFind As Boolean
        Dim AllDataToDelete As DataRow()
        Dim ARow As DataRow

        Try
            ' The schema is built the first time the table has no columns. Domain Name becomes the
            ' primary key so that Rows.Contains can look a domain up.
            If TempProfileTable.Rows.Count <= 0 Then
                If TempProfileTable.Columns.Count <= 0 Then
                    TempProfileTable.Columns.Add("Domain Name", Type.GetType("System.String"))
                    TempProfileTable.PrimaryKey = New DataColumn() {TempProfileTable.Columns("Domain Name")}

                    TempProfileTable.Columns.Add("User Name", Type.GetType("System.String"))
                    TempProfileTable.Columns.Add("Password", Type.GetType("System.String"))
                    TempProfileTable.Columns.Add("IsLocal", Type.GetType("System.String"))

                End If

                ADr = TempProfileTable.NewRow
                ADr("Domain Name") = DomainName
                ADr("User Name") = Username
                ADr("Password") = strpassword
                ' The Boolean is assigned to a string column, so it is stored as its text form,
                ' True or False.
                ADr("IsLocal") = IsLocal
                TempProfileTable.Rows.Add(ADr)
                ADr = Nothing
            Else


                ABFind = True

                ' The key is set again before Contains, which needs a primary key to be defined.
                TempProfileTable.PrimaryKey = New DataColumn() {TempProfileTable.Columns("Domain Name")}

                ' Existing rows for the domain are removed first and the new row is added below,
                ' so saving again replaces the earlier entry; ABFind is always True here.
                If TempProfileTable.Rows.Contains(DomainName) Then
                    AllDataToDelete = Nothing
                    AllDataToDelete = TempProfileTable.Select("[Domain Name]=" & mGlob.Quotes(DomainName))

                    For Each ARow In AllDataToDelete
                        TempProfileTable.Rows.Remove(ARow)

                    Next

                End If
                If ABFind Then
                    ADr = TempProfileTable.NewRow
                    ADr("Domain Name") = DomainName
                    ADr("User Name") = Username
                    ADr("Password") = strpassword
                    ADr("IsLocal") = IsLocal
                    TempProfileTable.Rows.Add(ADr)
                    ADr = Nothing
                End If

            End If


            ' AcceptChanges marks every row unchanged, so no pending inserts or deletes carry over
            ' between calls.
            TempProfileTable.AcceptChanges()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SaveInTempTable")
        End Try

    End Sub

End Class
