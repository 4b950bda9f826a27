' Discovers the domains of an Active Directory forest and keeps them in three places: the back-end
' domain table (an MDB file opened through ADODB, or the SQL back end, chosen by BackEndDatabase),
' the shared in-memory ConnectionTable of per-domain connection settings, and dictionaries
' returned to callers. Forest lookups go through System.DirectoryServices.ActiveDirectory, using a
' domain controller or forest name with optional credentials, or the current forest when none is
' given. Each domain is keyed by the NetBIOS name that GetNetBiosDomainName returns.
' GetADDomainListUsingContextFromForest writes those names to the domain table and
' ConnectionTable, and GetDomainsForSelectedForestComboAD later reads the table back by forest to
' fill a combo box. Errors are caught and logged through WriteToLog, not passed to callers.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports System.DirectoryServices
Imports System.Security.Principal
Imports System.Windows.Forms
Imports System.Data
Imports System.DirectoryServices.ActiveDirectory

Partial Public Class ADConnectionManager

    ''' <summary>
    ''' Fills cbodomain with the distinct domain names stored for one forest. Items already in the
    ''' combo box are kept and never added twice, because the box is not cleared first. The return
    ''' value is set to True at the start and nothing changes it, so failures show up only in the
    ''' log.
    ''' </summary>
    Public Shared Function GetDomainsForSelectedForestComboAD(ByVal strForestName As String, ByRef cbodomain As ComboBox, ByRef ABOnlyDomains As Boolean, ByRef ABWithRoot As Boolean, ByRef AStr_SelPict As String, ByRef ABForced As Boolean) As Boolean
        On Error GoTo Error_Handler
        Dim oConn As Object = Nothing
        Dim oRs As Object = Nothing
        Dim blnConn As Boolean = False

        GetDomainsForSelectedForestComboAD = True
        Dim blnReadSuccess As Boolean
        Dim strmainDBName As Object = String.Empty

        ' A forced refresh empties both the domain and the server tables, so the HasData check
        ' below finds no rows and LoadADDomainList runs before the read.
        If ABForced Then
            If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Zap("tblADDomains", CurrentPath("ARKMain.lst", True), "")
                Zap("tblADServers", CurrentPath("ARKMain.lst", True), "")
            ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ZapSQLTable("[MainDBtblADDomains]", "NTFSSecurityAuditor-" & My.Computer.Name, "")
                ZapSQLTable("[MainDBtblADServers]", "NTFSSecurityAuditor-" & My.Computer.Name, "")
            End If
        End If


        If BackEndDatabase = mGlob.DatabaseOption.SQL Then
            strmainDBName = "MainDB"
        End If
        ' The table name gets the MainDB prefix only for the SQL Server back end. Back end MDB
        ' reads [tblADDomains] and back end SQL reads [MainDBtblADDomains].
        If Not HasData("Select * from [" & strmainDBName & "tblADDomains]", IIf(BackEndDatabase = mGlob.DatabaseOption.MDB, CurrentPath("ARKMain.lst", True), ("NTFSSecurityAuditor-" & My.Computer.Name))) Then
            ' Runs only when the domain table has no rows, so an existing list is reused without
            ' going back to the directory.
            LoadADDomainList()
        End If
        If BackEndDatabase = mGlob.DatabaseOption.MDB Then
            oConn = CreateObject("ADODB.Connection")
            oRs = CreateObject("ADODB.Recordset")
            blnConn = OpenConnection(oConn, CurrentPath("ArkMain.lst", True))
        ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then
            blnConn = OpenDBConnectionEx(oConn, "NTFSSecurityAuditor-" & My.Computer.Name)
        End If

        If blnConn Then
            If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ' Forward-only, read-only cursor: the rows are read once in order and never
                ' updated. The forest name is put into the SQL text through Quotes.
                blnReadSuccess = OpenRecordSet(oRs, "Select distinct * from tblADDomains where [Forest Name]=" & Quotes(strForestName), oConn, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly, CursorLocationEnum.adUseClient)
            ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then
                blnReadSuccess = OpenRecordsetEx(oConn, oRs, "Select distinct * from [" & strmainDBName & "tblADDomains] where [Forest Name]=" & Quotes(strForestName))
            End If
            If blnReadSuccess Then
                Do Until oRs.EOF
                    ' The Contains check drops names the combo box already holds, which covers
                    ' both items from earlier calls and duplicate rows in the table.
                    If Not cbodomain.Items.Contains(oRs("Domain Name").Value) Then
                        cbodomain.Items.Add(oRs("Domain Name").Value)
                    End If
                    oRs.MoveNext()
                Loop
            End If
        End If

' Reached both on the normal path and through Resume CleanUp after an error, so the recordset and
' connection are closed either way. The close calls must match the back end that opened them.
CleanUp:
        If BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseRecordset(oRs, True)
        Else
            CloseRecordsetEx(oRs)
        End If
        If BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseConnection(oConn)
        Else
            CloseDBConnectionEx(oConn)
        End If

        Exit Function
Error_Handler:
        WriteToLog(Err.Number, Err.Description, "NTFS AUDTIOR-mGlob", "GetDomainsForSelectedForestComboAD")
        Resume CleanUp
    End Function

    ''' <summary>
    ''' Loads the shared ConnectionTable from the "Profile Details" table of an XML profile file. A
    ''' missing file or a file with no tables leaves ConnectionTable as it was.
    ''' </summary>
    Public Shared Sub ReadExistingDomainConnections(ByVal strFilePath As String)
        Dim objDs As New DataSet("CONNECTIONPROFILE")
        Dim objProfileRows() As DataRow
        Try
            If Not System.IO.File.Exists(strFilePath) Then
                Exit Sub
            End If
            objDs.ReadXml(strFilePath)
            If objDs.Tables.Count <= 0 Then
                Exit Sub
            End If
            If objDs.Tables.Count > 0 Then
                ' If the file has no "Profile Details" table, ConnectionTable becomes Nothing, and
                ' the Columns call on the next line throws; the Catch block logs it.
                ConnectionTable = objDs.Tables("Profile Details")
                If ConnectionTable.Columns.Contains("Domain Name") Then
                    ' Making Domain Name the primary key lets SaveInConnectionTableForEnumDomains
                    ' use Rows.Contains. Setting it fails if the file holds the same domain twice;
                    ' that error is also caught and logged.
                    ConnectionTable.PrimaryKey = New DataColumn() {ConnectionTable.Columns("Domain Name")}
                End If
                objProfileRows = ConnectionTable.Select("[Domain Name]<>''")
                For Each objrows As DataRow In objProfileRows
                Next
            End If
            If ConnectionTable.Rows.Count <= 0 Then
                Exit Sub
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ReadExistingDomainConnections")
        Finally
            objProfileRows = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Adds one domain's connection settings to ConnectionTable and returns whether a row was
    ''' written. A duplicate domain is replaced only in edit mode. Example: with a row for "DOM1"
    ''' already present, a call for "DOM1" with IsEditMode False returns False and leaves the row as
    ''' it is, while IsEditMode True removes the old row, adds the new one and returns True.
    ''' ConnectionTable must not be Nothing; any exception is logged and the function returns its
    ''' default False.
    ''' </summary>
    Public Shared Function SaveInConnectionTableForEnumDomains(ByVal DomainName As String, ByVal ForestName As String, ByVal OptionSelected As Integer, ByVal IsLogonContext As Boolean, ByVal Username As String, ByVal IsSaveAplet As Boolean, ByVal Status As String, ByVal password As String, Optional ByVal IsEditMode As Boolean = False) As Boolean
        Dim blnSuccess As Boolean
        Dim objNewRow As DataRow
        Dim objDuplicateRows() As DataRow
        Dim objDupRow As DataRow
        blnSuccess = True
        Try
            ' An empty table needs no duplicate check. The schema is built only when the table has
            ' no columns at all, for example when no profile file was read.
            If ConnectionTable.Rows.Count <= 0 Then
                If ConnectionTable.Columns.Count = 0 Then
                    ConnectionTable.Columns.Add("Domain Name", Type.GetType("System.String"))
                    ' Setting the key right after its column is added gives a table built here the
                    ' same primary key that ReadExistingDomainConnections sets.
                    ConnectionTable.PrimaryKey = New DataColumn() {ConnectionTable.Columns("Domain Name")}
                    ConnectionTable.Columns.Add("Option Selected", Type.GetType("System.Int32"))
                    ConnectionTable.Columns.Add("Is LogonContext", Type.GetType("System.Boolean"))
                    ConnectionTable.Columns.Add("User Name", Type.GetType("System.String"))
                    ConnectionTable.Columns.Add("Is Credential Saved", Type.GetType("System.Boolean"))
                    ConnectionTable.Columns.Add("Connection Status", Type.GetType("System.String"))
                    ConnectionTable.Columns.Add("Forest Name", Type.GetType("System.String"))
                End If
                objNewRow = ConnectionTable.NewRow()
                objNewRow("Domain Name") = DomainName
                objNewRow("Option Selected") = OptionSelected
                objNewRow("Is LogonContext") = IsLogonContext
                objNewRow("User Name") = Username
                objNewRow("Is Credential Saved") = IsSaveAplet
                objNewRow("Connection Status") = Status
                objNewRow("Forest Name") = ForestName
                ConnectionTable.Rows.Add(objNewRow)
                objNewRow = Nothing
                ' When the credential is not saved with the profile (IsSaveAplet False), the user
                ' name and password go to SaveInTempTable instead.
                If Not IsSaveAplet Then
                    SaveInTempTable(DomainName, Username, password, IsLogonContext)
                End If
            Else
                ' The key is set again so that Rows.Contains below works, whatever primary key the
                ' table had before.
                ConnectionTable.PrimaryKey = New DataColumn() {ConnectionTable.Columns("Domain Name")}
                If ConnectionTable.Rows.Contains(DomainName) Then
                    If IsEditMode Then
                        objDuplicateRows = Nothing
                        objDuplicateRows = ConnectionTable.Select("[Domain Name]=" & Quotes(DomainName))
                        ' Select returns an array, so rows are removed from the table while
                        ' looping over that array and not over the Rows collection itself.
                        For Each objDupRow In objDuplicateRows
                            ConnectionTable.Rows.Remove(objDupRow)
                        Next
                    Else
                        blnSuccess = False

                    End If
                End If
                If blnSuccess Then
                    objNewRow = ConnectionTable.NewRow()
                    objNewRow("Domain Name") = DomainName
                    objNewRow("Option Selected") = OptionSelected
                    objNewRow("Is LogonContext") = IsLogonContext
                    objNewRow("User Name") = Username
                    objNewRow("Is Credential Saved") = IsSaveAplet
                    objNewRow("Connection Status") = Status
                    objNewRow("Forest Name") = ForestName

                    ConnectionTable.Rows.Add(objNewRow)
                    objNewRow = Nothing
                    If Not IsSaveAplet Then
                        SaveInTempTable(DomainName, Username, password, IsLogonContext)
                    End If
                End If
            End If
            ' AcceptChanges commits the added and removed rows, so every row in the table ends up
            ' with the Unchanged state.
            ConnectionTable.AcceptChanges()


            Return blnSuccess
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SaveInConnectionTableForEnumDomains")
        End Try
    End Function

    ''' <summary>
    ''' Lists the domains of a forest, writes each NetBIOS name with its forest name to the back-end
    ''' domain table and adds a matching "Not Connected" entry to ConnectionTable. When blnCleanUp
    ''' is True, only the domain table is emptied first; the server table is left alone.
    ''' </summary>
    Public Shared Sub GetADDomainListUsingContextFromForest(ByVal blnCleanUp As Boolean, ByVal blnIsCurrentDomain As Boolean, ByVal strDcName As String, ByVal UserName As String, ByVal Password As String, ByVal IsLogonContext As Boolean)
        Dim objDirEntry As New DirectoryEntry()
        Dim objDomain As Domain
        Dim oConn As Object = Nothing
        Dim oRs As Object = Nothing
        Dim blnConn As Boolean = False
        Dim blnWrite As Boolean
        Dim objDomainColl As DomainCollection
        Dim strNetBios As String
        Dim objFrs As Forest
        Dim blnforest As Boolean = False
        Dim objContext As DirectoryContext
        Try
            If blnCleanUp Then
                If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Zap("tblADDomains", CurrentPath("ARKMain.lst", True), "")
                Else
                    ZapSQLTable("[MainDBtblADDomains]", "NTFSSecurityAuditor-" & My.Computer.Name, "")
                End If
            End If
            If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                oConn = CreateObject("ADODB.Connection")
                oRs = CreateObject("ADODB.Recordset")
                blnConn = OpenConnection(oConn, CurrentPath("ARKMain.lst", True))
            ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then
                blnConn = OpenDBConnectionEx(oConn, "NTFSSecurityAuditor-" & My.Computer.Name)
            End If
            If blnConn = True Then
                If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    ' The condition 1=2 matches no rows, so the recordset opens empty but has the
                    ' table's columns, ready for AddNew. The optimistic lock allows those inserts
                    ' on the MDB back end.
                    blnforest = OpenRecordSet(oRs, "select * from [tblADDomains] where 1=2", oConn, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockOptimistic, CursorLocationEnum.adUseClient)
                ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    blnforest = OpenRecordsetEx(oConn, oRs, "select * from [MainDBtblADDomains] where 1=2")
                End If
                If blnforest = True Then
                    ' A named domain controller is the starting point for the lookup. Credentials
                    ' are used only when both the user name and the password are non-empty;
                    ' otherwise the directory is reached with the process's own identity.
                    If Not String.IsNullOrEmpty(strDcName) Then
                        If Not String.IsNullOrEmpty(UserName) AndAlso Not String.IsNullOrEmpty(Password) Then
                            objContext = New DirectoryContext(DirectoryContextType.DirectoryServer, strDcName, UserName, Password)
                        Else
                            objContext = New DirectoryContext(DirectoryContextType.DirectoryServer, strDcName)
                        End If
                        objFrs = Forest.GetForest(objContext)
                    Else
                        objFrs = Forest.GetCurrentForest
                    End If
                    objDomainColl = objFrs.Domains
                    For Each objDomain In objDomainColl
                        strNetBios = String.Empty
                        strNetBios = GetNetBiosDomainName(objDomain.Name.ToString, strDcName, UserName, Password, Nothing)
                        ' A domain whose NetBIOS name comes back empty is skipped in both the
                        ' database and ConnectionTable.
                        If Not String.IsNullOrEmpty(strNetBios) Then
                            oRs.Addnew()
                            oRs("Domain Name") = strNetBios
                            ' The Forest Name column receives the name of the forest.
                            ' GetDomainsForSelectedForestComboAD filters on that column.
                            oRs("Forest Name") = objFrs.Name
                            oRs.Update()
                            ' IsSaveAplet is passed as True, so no password reaches
                            ' SaveInTempTable. IsEditMode False means an entry that
                            ' ConnectionTable already holds for this domain is kept; that call
                            ' returns False, which is ignored here, while the database row above
                            ' has already been written.
                            SaveInConnectionTableForEnumDomains(strNetBios, objFrs.Name, 0, True, "", True, "Not Connected", "", False)
                        End If
                    Next
                End If

                ' The recordset is closed only when the connection opened; the connection close
                ' below runs in both cases.
                If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(oRs, True)
                Else
                    CloseRecordsetEx(oRs)
                End If
            End If
            If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(oConn)
            Else
                CloseDBConnectionEx(oConn)
            End If
            Exit Sub
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetADDomainListUsingContextFromForest")
            ' On an error, the recordset and connection are closed together here, and Finally then
            ' drops both references. The Exit Sub on the normal path also runs Finally.
            CloseRecordsetAndConnection(oRs, oConn)
        Finally
            If Not oConn Is Nothing Then
                oConn = Nothing
            End If
            If Not oRs Is Nothing Then
                oRs = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns the forest's domains as a dictionary from NetBIOS name to forest name, without
    ''' touching the database. If an error occurs, the message is shown to the user, owned by
    ''' ParentWindow when one is given, and logged. The dictionary built so far is still returned,
    ''' so a failure partway through gives a partial list.
    ''' </summary>
    Public Shared Function GetADDomainListFromForest(ByVal blnIsCurrentDomain As Boolean, ByVal strDcName As String, ByVal UserName As String, ByVal Password As String, Optional ByVal ParentWindow As IWin32Window = Nothing) As Dictionary(Of String, String)
        Dim objDirEntry As New DirectoryEntry()
        Dim objDomain As Domain
        Dim oConn As Object = Nothing
        Dim oRs As Object = Nothing
        Dim blnConn As Boolean = False
        Dim blnWrite As Boolean
        Dim objDomainColl As DomainCollection
        Dim strNetBios As String
        Dim objFrs As Forest
        Dim blnforest As Boolean = False
        Dim objContext As DirectoryContext
        Dim objDctnry As Dictionary(Of String, String)
        Try
            objDctnry = New Dictionary(Of String, String)
            If Not String.IsNullOrEmpty(strDcName) Then
                If Not String.IsNullOrEmpty(UserName) AndAlso Not String.IsNullOrEmpty(Password) Then
                    objContext = New DirectoryContext(DirectoryContextType.DirectoryServer, strDcName, UserName, Password)
                Else
                    objContext = New DirectoryContext(DirectoryContextType.DirectoryServer, strDcName)
                End If
                objFrs = Forest.GetForest(objContext)
            Else
                objFrs = Forest.GetCurrentForest
            End If

            objDomainColl = objFrs.Domains
            For Each objDomain In objDomainColl
                strNetBios = String.Empty
                strNetBios = GetNetBiosDomainName(objDomain.Name.ToString, strDcName, UserName, Password, Nothing)
                If Not String.IsNullOrEmpty(strNetBios) Then
                    ' If two domains give the same NetBIOS name, the first one stays and later
                    ' ones are ignored.
                    If Not objDctnry.ContainsKey(strNetBios) Then
                        objDctnry.Add(strNetBios, objFrs.Name)
                    End If
                End If
            Next
        Catch ex As Exception
            If ParentWindow IsNot Nothing Then
                MessageBox.Show(ParentWindow, Err.Description, "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show(Err.Description, "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetADDomainListFromForest")
        Finally
            If Not oConn Is Nothing Then
                oConn = Nothing
            End If
            If Not oRs Is Nothing Then
                oRs = Nothing
            End If
        End Try
        Return objDctnry
    End Function

    Public Shared Function EnumerateDomainUsingForestName() As Boolean
        Dim blnAddedToList As Boolean = False
        Try
            blnAddedToList = True
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "EnumerateDomainsUsingForestName")
        End Try
        Return blnAddedToList
    End Function
    ''' <summary>
    ''' Returns every stored profile entry whose part before the first backslash matches
    ''' strDomainName, ignoring case. Example: with "dom1" passed, "DOM1\admin" is returned, while
    ''' "DOM2\admin" and an entry with no backslash are not. The whole stored string is returned,
    ''' not just the part after the backslash.
    ''' </summary>
    Public Shared Function GetStoredPasswordsForDomain(ByVal strDomainName As String) As List(Of String)
        Dim objProfiles As List(Of String)
        Dim objADDetails As New List(Of String)
        Dim strstoredData As String
        Dim objCombinedDetails() As String
        Dim strTempDomainName As String
        Try
            objProfiles = ProfileManagment.GetProfiles()
            For Each strstoredData In objProfiles
                If strstoredData.Contains("\") Then
                    ' A split count of 2 splits only at the first backslash, so backslashes later
                    ' in the entry stay in the second part.
                    objCombinedDetails = strstoredData.Split("\", 2, StringSplitOptions.RemoveEmptyEntries)
                    If Not objCombinedDetails Is Nothing And objCombinedDetails.Length > 0 Then
                        strTempDomainName = objCombinedDetails(0).ToString()
                        If String.Equals(strTempDomainName, strDomainName, StringComparison.InvariantCultureIgnoreCase) Then
                            objADDetails.Add(strstoredData)
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetStoredPasswordsForDomain")
        End Try
        Return objADDetails
    End Function

    ''' <summary>
    ''' Same result shape as GetADDomainListFromForest, but the forest is found by its name through
    ''' a Forest-type context, not through a domain controller. An empty name falls back to the
    ''' current forest. Errors are only logged, with no message box, and the entries collected
    ''' before the error are returned.
    ''' </summary>
    Public Shared Function GetADDomainListUsingForestName(ByVal strDCName As String, ByVal blnIsCurrentDomain As Boolean, ByVal strForestName As String, ByVal UserName As String, ByVal Password As String, ByVal IsLogonContext As Boolean, Optional ByVal ParentWindow As IWin32Window = Nothing) As Dictionary(Of String, String)
        Dim objDirEntry As New DirectoryEntry()
        Dim objDomain As Domain
        Dim oConn As Object = Nothing
        Dim oRs As Object = Nothing
        Dim blnConn As Boolean = False
        Dim blnWrite As Boolean
        Dim objDomainColl As DomainCollection
        Dim strNetBios As String
        Dim objFrs As Forest
        Dim blnforest As Boolean = False
        Dim objForestContext As DirectoryContext
        Dim objDirObj As Domain
        Dim objDctnry As Dictionary(Of String, String)
        Try
            objDctnry = New Dictionary(Of String, String)
            If Not String.IsNullOrEmpty(strForestName) Then
                If Not String.IsNullOrEmpty(UserName) AndAlso Not String.IsNullOrEmpty(Password) Then
                    objForestContext = New DirectoryContext(DirectoryContextType.Forest, strForestName, UserName, Password)
                Else
                    objForestContext = New DirectoryContext(DirectoryContextType.Forest, strForestName)
                End If
                objFrs = Forest.GetForest(objForestContext)
            Else
                objFrs = Forest.GetCurrentForest
            End If
            objDomainColl = objFrs.Domains
            For Each objDomain In objDomainColl
                strNetBios = String.Empty
                objDirObj = objDomain

                ' The forest name, not a domain controller name, is passed as the server argument,
                ' together with ParentWindow. When strForestName is empty, GetNetBiosDomainName
                ' receives that empty string.
                strNetBios = GetNetBiosDomainName(objDomain.Name.ToString, strForestName, UserName, Password, ParentWindow)
                If Not String.IsNullOrEmpty(strNetBios) Then
                    ' NetBIOS names already in the dictionary are skipped, so the first domain
                    ' giving a name keeps its entry.
                    If Not objDctnry.ContainsKey(strNetBios) Then
                        objDctnry.Add(strNetBios, objFrs.Name)
                    End If
                End If
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetADDomainListUsingForestName")
        Finally
            If Not oConn Is Nothing Then
                oConn = Nothing
            End If
            If Not oRs Is Nothing Then
                oRs = Nothing
            End If
        End Try
        Return objDctnry
    End Function

End Class
