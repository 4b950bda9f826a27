' Keeps a cached list of Active Directory domain NetBIOS names, and of computers per domain, in
' back-end tables stored either in a local MDB file or in a SQL database named after this
' computer. It fills UI controls from that cache. Each method first branches on the shared
' BackEndDatabase setting to pick table names, connection helpers and recordset helpers; the SQL
' tables carry a MainDB prefix. GetDomainsComboAD reads the domain table into a combo box and
' calls LoadADDomainList only when the table is empty, so AD is queried once and later calls read
' the cache. GetADComputersInDomainForCombo does the same for each domain's server rows. The three
' loaders walk Forest.Domains, resolve each domain to a NetBIOS name and insert rows through an
' empty recordset opened with a where 1=2 query.
Imports Pelvera.Win32.WindowsManagement
Imports Pelvera.Win32.WindowsManagement.ActiveDirectoryManagement
Imports System.IO
Imports System.DirectoryServices
Imports System.DirectoryServices.ActiveDirectory

Partial Public Class ADConnectionManager
#Region "Active Directory"

    ''' <summary>
    ''' Fills cboReference with domain names from the cached domain table, building that table from
    ''' AD first when it is empty or when ABForced has cleared it. The combo is never cleared here,
    ''' so repeated calls only append names it does not already hold. The result is set to True at
    ''' the start and no path changes it, so failures show up only in the log.
    ''' </summary>
    Public Shared Function GetDomainsComboAD(ByRef cboReference As System.Windows.Forms.ComboBox, ByRef ABOnlyDomains As Boolean, _
                                             ByRef ABWithRoot As Boolean, ByRef AStr_SelPict As String, _
                                             ByRef ABForced As Boolean) As Boolean

        'ABForced is passed to rebuild domaisn list from active directory
        Dim connection As Object = Nothing
        Dim Recordset As Object = Nothing
        Dim ret As Boolean = False
        Dim dbRet As Boolean = False
        GetDomainsComboAD = True
        Dim strFilter As Object = String.Empty
        Dim strSQL As String

        ' Any runtime error below jumps to ErrHandler, which logs it and resumes at ExitHandler,
        ' so the recordset and connection are closed on both the normal path and the error path.
        On Error GoTo ErrHandler

        '>>>>>> (Back-End changes):Remove the Domain and Server List text file and create a table to save the list

        If ABForced Then
            ' Clearing both tables forces a full rebuild. The empty domain table makes the HasData
            ' check below call LoadADDomainList, and the empty server table makes
            ' GetADComputersInDomainForCombo enumerate computers again for each domain it is asked
            ' about.
            If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Zap("tblADDomains", NTFSAuditorCommon.mGlob.CurrentPath("ARKMain.lst"))
                Zap("tblADServers", NTFSAuditorCommon.mGlob.CurrentPath("ARKMain.lst"))
            ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ' On SQL the database name is built from a fixed prefix plus My.Computer.Name, so
                ' each machine reads and writes its own database.
                ZapSQLTable("[MainDBtblADDomains]", "NTFSSecurityAuditor-" + My.Computer.Name)
                ZapSQLTable("[MainDBtblADServers]", "NTFSSecurityAuditor-" + My.Computer.Name)
            End If
        End If


        If BackEndDatabase = mGlob.DatabaseOption.SQL Then
            ' SQL table names carry a MainDB prefix, so strFilter turns [tblADDomains] into
            ' [MainDBtblADDomains]; for MDB it stays empty and the plain name is used.
            strFilter = "MainDB"
        End If
        strSQL = "Select * from [" & strFilter & "tblADDomains]"
        ' IIf passes either the MDB file path or the SQL database name as HasData's target. When
        ' HasData returns False for the domain table, LoadADDomainList fills it before it is read
        ' below. IIf evaluates both of its branches, so CurrentPath runs even on the SQL back end.
        If Not (HasData(strSQL, IIf(BackEndDatabase = mGlob.DatabaseOption.MDB, NTFSAuditorCommon.mGlob.CurrentPath("ARKMain.lst"), "NTFSSecurityAuditor-" + My.Computer.Name))) Then
            LoadADDomainList()
        End If

        If BackEndDatabase = mGlob.DatabaseOption.MDB Then


            ' Only the MDB branch creates the ADO objects here. On SQL, connection and Recordset
            ' start as Nothing and are handed to OpenDBConnectionEx and OpenRecordsetEx.
            connection = CreateObject("ADODB.Connection")
            Recordset = CreateObject("ADODB.Recordset")
            ret = NTFSAuditorCommon.mGlob.OpenConnection(connection, NTFSAuditorCommon.mGlob.CurrentPath("ArkMain.lst"))
        ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then
            ret = NTFSAuditorCommon.mGlob.OpenDBConnectionEx(connection, "NTFSSecurityAuditor-" + My.Computer.Name)
        End If



        If ret Then


            If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ' A forward-only, read-only, client-side cursor is enough because the rows are
                ' read once, in order, and never changed.
                dbRet = OpenRecordSet(Recordset, "Select distinct * from tblADDomains", connection, _
                CursorTypeEnum.adOpenForwardOnly, _
                LockTypeEnum.adLockReadOnly, CursorLocationEnum.adUseClient)

            ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then

                ' The SQL branch runs the same DISTINCT-over-all-columns query as the MDB branch,
                ' against the prefixed table name.
                dbRet = OpenRecordsetEx(connection, Recordset, "Select distinct * from [" & strFilter & "tblADDomains]")


            End If

            If dbRet Then

                Do While Not Recordset.EOF

                    ' Items.Contains checks what the combo already holds, so names repeated across
                    ' calls or added earlier by the caller appear only once. For example, if the
                    ' combo holds CORP and the table holds CORP and SALES, only SALES is added.
                    If Not cboReference.Items.Contains(Recordset("Domain Name").Value) Then
                        cboReference.Items.Add(Recordset("Domain Name").Value)
                    End If

                    Recordset.MoveNext()

                Loop

            End If

        End If

ExitHandler:
        ' Reached by falling through after the read and by Resume from ErrHandler. The close
        ' helper is chosen per back end, and the Exit Function below keeps control from running
        ' into ErrHandler.
        If BackEndDatabase = mGlob.DatabaseOption.MDB Then
            NTFSAuditorCommon.mGlob.CloseRecordset(Recordset)
        ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then
            NTFSAuditorCommon.mGlob.CloseRecordsetEx(Recordset)
        End If
        If BackEndDatabase = mGlob.DatabaseOption.MDB Then
            NTFSAuditorCommon.mGlob.CloseConnection(connection)
        ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then
            NTFSAuditorCommon.mGlob.CloseDBConnectionEx(connection)
        End If
        Exit Function
ErrHandler:
        ' Logs the error under this procedure's name; Resume then clears the error state and jumps
        ' to the cleanup block.
        WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetDomainsComboAD")
        Resume ExitHandler

    End Function

    '==================================================================
    'Procedure Name          :   GetADComputersInDomainForCombo
    'Description             :   This procedure will populate all the computers in selected domain
    'Arguments passing       :   strDCName - Domain Name
    '                            UserName - User Name
    '                            Password - Password of the user
    '                            LocalBinding - Binding option passed to the enumeration
    '                            ANodeDomain - Selected Domains
    '                            ABWithSelectedPicture - Domain icon
    '                            AStr_SelPict - Selected Picture
    '                            AStr_DomainName - Shows the name of the Current Domain
    '                            ABWithRoot - Shows whether the node with the root or not
    'Parameters Passed       :   strDCName, UserName<String>, Password<String>, LocalBinding<BOOLEAN>, ANodeDomain<String>, _
    '                            ABWithSelectedPicture<BOOLEAN>, AStr_SelPict<String>,AStr_DomainName <String>, ABWithRoot <BooLEAN>
    'Return Type             :   Boolean
    '==================================================================
    Public Shared Function GetADComputersInDomainForCombo(ByVal strDCName As String, ByVal UserName As String, _
                            ByVal Password As String, _
                            ByVal LocalBinding As Boolean, _
                            ByRef ANodeDomain As String, _
                            ByRef ABWithSelectedPicture As Boolean, _
                            ByRef AStr_SelPict As String, Optional ByRef AStr_DomainName As String = "", _
                            Optional ByRef ABWithRoot As Boolean = True) As Boolean
        Dim bReturn As Boolean
        Dim cnnComputers As Object
        Dim rstComputers As Object
        Dim strDomainName As String
        Dim strFilter As Object
        Dim strSQL As String
        Dim objNode As System.Windows.Forms.TreeNode
        objNode = New System.Windows.Forms.TreeNode()
        Dim dictComputers As Dictionary(Of String, String) = Nothing
        Dim blnNoData As Boolean

        Try
            ' The ANodeDomain value names the domain only when ABWithRoot is True and ANodeDomain
            ' is not Nothing. Otherwise AStr_DomainName is used, which defaults to an empty
            ' string.
            If ABWithRoot And ANodeDomain IsNot Nothing Then
                strDomainName = ANodeDomain
            Else
                strDomainName = AStr_DomainName
            End If
            ' bReturn is set to True and never changed, so the function returns True even when the
            ' Catch logs an error.
            bReturn = True
            processupdater.OnProcessStatusUpdate("Enumerating servers....")
            processupdater.OnProcessStatusUpdate("Enumerating servers in domain" & Space(1) & strDomainName)

            strFilter = String.Empty
            If BackEndDatabase = mGlob.DatabaseOption.SQL Then
                strFilter = "MainDB"
            End If
            ' The domain name is embedded as a SQL literal with each single quote doubled. For
            ' example, DEV'LAB becomes 'DEV''LAB', which keeps the quote inside the string.
            strSQL = "Select * from " & _
                     "[" & strFilter & "tblADServers] where [Domain Name]=" & "'" & Replace(strDomainName, "'", "''") & "'"
            ' Computers are enumerated only when the server table has no rows for this domain, so
            ' after the first load later calls go straight to the stored list.
            blnNoData = Not HasData(strSQL, IIf(BackEndDatabase = mGlob.DatabaseOption.MDB, NTFSAuditorCommon.mGlob.CurrentPath("ARKMain.lst"), "NTFSSecurityAuditor-" + My.Computer.Name))
            'It will get the computers from the selected domain and save in database table. this table will read when ever user clicking the domain node and view computer objects.
            If blnNoData Then
                ' The dictionary returned here is passed straight to SaveADComputerListToDB and
                ' then released; nothing else in this method keeps it.
                dictComputers = EnumerateComputersTreeNode(strDomainName, UserName, Password, LocalBinding)
                ' isCancelled is checked after enumeration, so a cancelled run saves nothing. The
                ' table then stays empty for that domain, and the next call enumerates again
                ' rather than keeping a partial list.
                If Not isCancelled Then
                    SaveADComputerListToDB(strDomainName, dictComputers)
                End If
                dictComputers = Nothing
            End If

            ' Only the status text changes here; this method reads no computer rows itself.
            processupdater.OnProcessStatusUpdate("Loading computers...")


        Catch ex As Exception
            ' Inside a VB.NET Catch the Err object reflects the caught exception, so Err.Number
            ' and Err().Description report it in the same form as the On Error handler above.
            WriteToLog(Err.Number, Err().Description, MODULE_NAME, "GetADComputersInDomainForCombo")
        End Try

        Return bReturn
    End Function

    ''' <summary>
    ''' Fills the domain table from the current machine's forest and then from the shared
    ''' ConnectionTable. Each name is inserted only when a lookup of its upper-case form finds no
    ''' row. Every forest domain is also recorded through SaveInConnectionTableForEnumDomains as
    ''' checked and not connected. GetDomainsComboAD calls this when the domain table is empty.
    ''' </summary>
    Public Shared Sub LoadADDomainList()
        Dim ObjDirEntry As New DirectoryEntry
        Dim connection As Object = Nothing
        Dim Recordset As Object = Nothing
        Dim ret As Boolean = False
        Dim dbRet As Boolean = False
        Dim DomainDataRow() As DataRow
        Dim strPartialSQL As String = String.Empty
        Dim strXMLPath As String = String.Empty
        Dim dtrDomain As DataRow
        Dim strDomainName As String
        Dim blnNoData As Boolean
        Try

            strXMLPath = System.IO.Path.Combine(mGlob.CurrentPath("Settings", True), "ConnectionDetails.xml")

            If BackEndDatabase = mGlob.DatabaseOption.MDB Then

                connection = CreateObject("ADODB.Connection")
                Recordset = CreateObject("ADODB.Recordset")
                ret = NTFSAuditorCommon.mGlob.OpenConnection(connection, NTFSAuditorCommon.mGlob.CurrentPath("ARKMain.lst", True))
            ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ret = NTFSAuditorCommon.mGlob.OpenDBConnectionEx(connection, "NTFSSecurityAuditor-" + My.Computer.Name)
            End If

            If ret Then
                If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    ' The where 1=2 condition never matches, so this opens an empty, updatable
                    ' recordset that serves only as an insert cursor for AddNew and Update;
                    ' optimistic locking permits those writes.
                    dbRet = OpenRecordSet(Recordset, "select * from [" & "tblADDomains" & "] where 1=2", connection, _
                    CursorTypeEnum.adOpenForwardOnly, _
                    LockTypeEnum.adLockOptimistic, CursorLocationEnum.adUseClient)

                ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then

                    dbRet = OpenRecordsetEx(connection, Recordset, "select * from [" & "MainDBtblADDomains" & "] where 1=2")

                End If
                If dbRet Then
                    ''Get all the domains of the forest and save it permanently
                    Dim strDomainNameNetbios As String
                    ' Forest.GetCurrentForest uses the forest of the current security context and
                    ' throws if it cannot reach one. That lands in the Catch, and the rows already
                    ' inserted for earlier domains stay in place.
                    Dim objForest As Forest = Forest.GetCurrentForest()

                    For Each dmn As Domain In objForest.Domains
                        strDomainNameNetbios = String.Empty
                        ' Each domain's DNS name is turned into a NetBIOS name without a server or
                        ' credentials. An empty result is not inserted, but it is still passed to
                        ' SaveInConnectionTableForEnumDomains below.
                        strDomainNameNetbios = GetNetBiosDomainName(dmn.Name.ToString, String.Empty, String.Empty, String.Empty, Nothing)

                        If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            ' The existence check compares the upper-case NetBIOS name, while the
                            ' insert below stores the name in the case it was returned.
                            strPartialSQL = "Select * from [" & "tblADDomains" & "] where [Domain Name]=" & Quotes(strDomainNameNetbios.ToUpper)
                        Else
                            strPartialSQL = "Select * from [" & "MainDBtblADDomains" & "] where [Domain Name]=" & Quotes(strDomainNameNetbios.ToUpper)
                        End If
                        ' HasData runs its own query for each domain, and a row is added only when
                        ' that query finds none, so running this again does not duplicate names
                        ' already stored in the matching case.
                        blnNoData = Not HasData(strPartialSQL, IIf(BackEndDatabase = mGlob.DatabaseOption.MDB, NTFSAuditorCommon.mGlob.CurrentPath("ARKMain.lst", True), "NTFSSecurityAuditor-" + My.Computer.Name))
                        If blnNoData Then
                            If Not String.IsNullOrEmpty(strDomainNameNetbios) Then
                                Recordset.Addnew()
                                Recordset("Domain Name") = strDomainNameNetbios
                                Recordset.Update()
                            End If
                        End If

                        'Save the forest entries into the connection table with Checked status as true

                        SaveInConnectionTableForEnumDomains(strDomainNameNetbios, dmn.Name.ToString, 0, True, "", True, "Not Connected", "", False)

                    Next
                    'Load contents from forest xml  [if exists] To  tblConnectionTable
                    If ConnectionTable.Rows.Count > 0 Then
                        ' Setting PrimaryKey on Domain Name requires unique, non-null values in
                        ' that column. A duplicate throws here, and the Catch then skips the rest
                        ' of the method.
                        If ConnectionTable.Columns.Contains("Domain Name") Then ConnectionTable.PrimaryKey = New DataColumn() {ConnectionTable.Columns("Domain Name")}
                        ' The filter drops rows with an empty domain name, so only named entries
                        ' are considered for insertion.
                        DomainDataRow = ConnectionTable.Select("[Domain Name]<>''")
                        For Each dtrDomain In DomainDataRow
                            strDomainName = dtrDomain("Domain Name")
                            If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                                strPartialSQL = "Select * from [" & "tblADDomains" & "] where [Domain Name]=" & Quotes(strDomainName.ToUpper)
                            Else
                                strPartialSQL = "Select * from [" & "MainDBtblADDomains" & "] where [Domain Name]=" & Quotes(strDomainName.ToUpper)
                            End If
                            blnNoData = Not HasData(strPartialSQL, IIf(BackEndDatabase = mGlob.DatabaseOption.MDB, NTFSAuditorCommon.mGlob.CurrentPath("ARKMain.lst", True), "NTFSSecurityAuditor-" + My.Computer.Name))
                            If blnNoData Then
                                If Not String.IsNullOrEmpty(strDomainName) Then
                                    Recordset.Addnew()
                                    ' Names from ConnectionTable are stored upper-cased, matching
                                    ' the form used in the lookup just above.
                                    Recordset("Domain Name") = strDomainName.ToUpper
                                    Recordset.Update()
                                End If
                            End If
                        Next
                    End If

                End If

                'Close the Recordset
                If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    ' This close sits inside If ret, so it runs only when the connection opened;
                    ' the connection itself is closed below in every non-error case.
                    NTFSAuditorCommon.mGlob.CloseRecordset(Recordset, True)
                Else
                    NTFSAuditorCommon.mGlob.CloseRecordsetEx(Recordset)
                End If
            End If
            'Close the connection
            If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                NTFSAuditorCommon.mGlob.CloseConnection(connection)
            Else
                NTFSAuditorCommon.mGlob.CloseDBConnectionEx(connection)
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err().Description, MODULE_NAME, "LoadADDomainList")
            ' On error the combined helper closes whatever was opened; the Finally block only
            ' drops the local references.
            NTFSAuditorCommon.mGlob.CloseRecordsetAndConnection(Recordset, connection)
        Finally
            If connection IsNot Nothing Then connection = Nothing
            If Recordset IsNot Nothing Then Recordset = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Follows the same flow as LoadADDomainList with four differences. Each inserted row also
    ''' stores the domain's DNS name in Forest Name. Names are looked up and stored without
    ''' upper-casing. No connection-table entries are written. GetConnectedForestEntries runs after
    ''' the forest loop instead of the ConnectionTable pass.
    ''' </summary>
    Public Shared Sub LoadADDomainList_te()
        Dim ObjDirEntry As New DirectoryEntry
        Dim connection As Object = Nothing
        Dim Recordset As Object = Nothing
        Dim ret As Boolean = False
        Dim dbRet As Boolean = False
        Dim strSQL As String = String.Empty
        Dim blnNoData As Boolean

        Try

            If BackEndDatabase = mGlob.DatabaseOption.MDB Then

                connection = CreateObject("ADODB.Connection")
                Recordset = CreateObject("ADODB.Recordset")
                ret = NTFSAuditorCommon.mGlob.OpenConnection(connection, NTFSAuditorCommon.mGlob.CurrentPath("ARKMain.lst", True))
            ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ret = NTFSAuditorCommon.mGlob.OpenDBConnectionEx(connection, "NTFSSecurityAuditor-" + My.Computer.Name)
            End If

            If ret Then
                If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    dbRet = OpenRecordSet(Recordset, "select * from [" & "tblADDomains" & "] where 1=2", connection, _
                    CursorTypeEnum.adOpenForwardOnly, _
                    LockTypeEnum.adLockOptimistic, CursorLocationEnum.adUseClient)

                ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then

                    dbRet = OpenRecordsetEx(connection, Recordset, "select * from [" & "MainDBtblADDomains" & "] where 1=2")

                End If
                If dbRet Then
                    ''Get all the domains of the forest and save it permanently
                    Dim strDomainName As String
                    Dim objForest As Forest = Forest.GetCurrentForest()

                    For Each dmn As Domain In objForest.Domains
                        strDomainName = String.Empty
                        strDomainName = GetNetBiosDomainName(dmn.Name.ToString, String.Empty, String.Empty, String.Empty, Nothing)

                        If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            ' The lookup uses the name exactly as returned, so the existence check
                            ' matches a stored row only when the case is the same.
                            strSQL = "Select * from [" & "tblADDomains" & "] where [Domain Name]=" & Quotes(strDomainName)
                        Else
                            strSQL = "Select * from [" & "MainDBtblADDomains" & "] where [Domain Name]=" & Quotes(strDomainName)
                        End If
                        blnNoData = Not HasData(strSQL, IIf(BackEndDatabase = mGlob.DatabaseOption.MDB, NTFSAuditorCommon.mGlob.CurrentPath("ARKMain.lst", True), "NTFSSecurityAuditor-" + My.Computer.Name))
                        If blnNoData Then
                            If Not String.IsNullOrEmpty(strDomainName) Then
                                Recordset.Addnew()
                                Recordset("Domain Name") = strDomainName
                                ' Forest Name receives dmn.Name, which is this domain's own DNS
                                ' name rather than the forest root's.
                                Recordset("Forest Name") = dmn.Name.ToString
                                Recordset.Update()
                            End If
                        End If

                    Next
                    'Load contents from forest xml  [if exists] To  tblConnectionTable
                    GetConnectedForestEntries()

                End If
                'Close the recordset
                If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    NTFSAuditorCommon.mGlob.CloseRecordset(Recordset, True)
                Else
                    NTFSAuditorCommon.mGlob.CloseRecordsetEx(Recordset)
                End If
            End If
            'Close the connection
            If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                NTFSAuditorCommon.mGlob.CloseConnection(connection)
            Else
                NTFSAuditorCommon.mGlob.CloseDBConnectionEx(connection)
            End If
        Catch ex As Exception
            ' The log entry carries LoadADDomainList as the procedure name, so errors from both
            ' loaders are logged under one label.
            WriteToLog(Err.Number, Err().Description, MODULE_NAME, "LoadADDomainList")
            NTFSAuditorCommon.mGlob.CloseRecordsetAndConnection(Recordset, connection)
        Finally
            If connection IsNot Nothing Then connection = Nothing
            If Recordset IsNot Nothing Then Recordset = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Writes the domains of a chosen forest into the domain table. With strDcName set, the forest
    ''' is found through that domain controller; otherwise the current forest is used. Rows are
    ''' inserted without any existence check, so only blnCleanUp guarantees that each domain appears
    ''' once. blnIsCurrentDomain is not read here.
    ''' </summary>
    Public Shared Sub GetADDomainListUsingContext(ByVal blnCleanUp As Boolean, ByVal blnIsCurrentDomain As Boolean, ByVal strDcName As String, ByVal UserName As String, ByVal Password As String)
        Dim ObjDirEntry As New DirectoryEntry
        Dim connection As Object = Nothing
        Dim Recordset As Object = Nothing
        Dim ret As Boolean = False
        Dim dbRet As Boolean = False
        Try

            ' Clearing happens before the connection opens and before the forest is looked up, so
            ' a failure later leaves the table empty.
            If blnCleanUp Then
                If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Zap("tblADDomains", NTFSAuditorCommon.mGlob.CurrentPath("ARKMain.lst", True), "")
                Else
                    ZapSQLTable("[MainDBtblADDomains]", "NTFSSecurityAuditor-" + My.Computer.Name, "")
                End If
            End If
            'This code is added to connect through availableForest.
            'And read and add the all domains of forest 
            If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                connection = CreateObject("ADODB.Connection")
                Recordset = CreateObject("ADODB.Recordset")
                ret = NTFSAuditorCommon.mGlob.OpenConnection(connection, NTFSAuditorCommon.mGlob.CurrentPath("ARKMain.lst", True))
            ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ret = NTFSAuditorCommon.mGlob.OpenDBConnectionEx(connection, "NTFSSecurityAuditor-" + My.Computer.Name)
            End If

            If ret Then
                If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    dbRet = OpenRecordSet(Recordset, "select * from [" & "tblADDomains" & "] where 1=2", connection, _
                    CursorTypeEnum.adOpenForwardOnly, _
                    LockTypeEnum.adLockOptimistic, CursorLocationEnum.adUseClient)

                ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then

                    dbRet = OpenRecordsetEx(connection, Recordset, "select * from [" & "MainDBtblADDomains" & "] where 1=2")

                End If
                If dbRet Then
                    ''Get all the domains of the forest and save it permanently
                    Dim strDomainName As String

                    Dim objForest As Forest
                    If Not String.IsNullOrEmpty(strDcName) Then

                        Dim dirContext As DirectoryContext

                        Dim blnCredn As Boolean = True
                        ' Credentials are used only when both UserName and Password are non-empty.
                        ' If either is missing, the context binds to strDcName as the current
                        ' user.
                        If String.IsNullOrEmpty(UserName) OrElse String.IsNullOrEmpty(Password) Then
                            blnCredn = False
                        End If

                        If blnCredn Then
                            ' With the DirectoryServer context type, strDcName must name a server,
                            ' and Forest.GetForest returns the forest that server belongs to.
                            dirContext = New DirectoryContext(DirectoryContextType.DirectoryServer, strDcName, UserName, Password)
                        Else
                            dirContext = New DirectoryContext(DirectoryContextType.DirectoryServer, strDcName)
                        End If
                        objForest = Forest.GetForest(dirContext)
                    Else
                        ' Without a DC name the forest comes from the current security context, as
                        ' in LoadADDomainList.
                        objForest = Forest.GetCurrentForest()
                    End If

                    For Each dmn As Domain In objForest.Domains
                        strDomainName = String.Empty
                        ' The DC name and credentials are passed on here, unlike in the other
                        ' loaders, so the NetBIOS lookup can reach a forest outside the current
                        ' one.
                        strDomainName = GetNetBiosDomainName(dmn.Name.ToString, strDcName, UserName, Password, Nothing)
                        ' Domains whose NetBIOS name comes back empty are skipped, leaving no row
                        ' for them.
                        If Not String.IsNullOrEmpty(strDomainName) Then
                            Recordset.Addnew()
                            Recordset("Domain Name") = strDomainName
                            Recordset("Forest Name") = dmn.Name.ToString
                            Recordset.Update()
                        End If
                    Next

                End If
                'Close the recordset
                If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    ' The recordset is closed only when the connection opened; on the MDB path the
                    ' extra True argument matches the other loaders.
                    NTFSAuditorCommon.mGlob.CloseRecordset(Recordset, True)
                Else
                    NTFSAuditorCommon.mGlob.CloseRecordsetEx(Recordset)
                End If
            End If
            'Close the connection
            If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                NTFSAuditorCommon.mGlob.CloseConnection(connection)
            Else
                NTFSAuditorCommon.mGlob.CloseDBConnectionEx(connection)
            End If
        Catch ex As Exception
            ' Logs under this procedure's name, then closes the recordset and connection if they
            ' were opened.
            WriteToLog(Err.Number, Err().Description, MODULE_NAME, "GetADDomainListUsingContext")
            NTFSAuditorCommon.mGlob.CloseRecordsetAndConnection(Recordset, connection)
        Finally
            If connection IsNot Nothing Then connection = Nothing
            If Recordset IsNot Nothing Then Recordset = Nothing
        End Try
    End Sub

#End Region


End Class
