' Keeps per-domain lists of Active Directory servers cached in a tblADServers table, and reads
' connection details back from the shared ConnectionTable and TempProfileTable.
' EnumerateADComputersForDomain and StoredADComputersForDomain first resolve binding options for
' the domain. If that fails they delete the domain's cached rows; otherwise they read the cached
' rows, or query the directory through EnumerateComputersTreeNode when none are cached.
' SaveADComputersInDomainToDB appends host names and server types to the same table. Background
' work is started by name through ProcessUpdater's ProcessStart event, which takes its arguments
' from shared ADConnectionManager members that must be set before the process starts.
#Region "Imports"

Imports NTFSAuditorCommon.mGlob
Imports System.Windows.Forms
Imports NTFSAuditorCommon.ProfileManagment

#End Region

Partial Public Class ADConnectionManager

#Region " Declarations "

    ''' <summary>
    ''' Holds the last result of EnumerateADComputersForDomain, keyed by host name. It is assigned
    ''' on every run of that method that does not throw, including the empty dictionary returned
    ''' when binding fails.
    ''' </summary>
    Private Shared LastEnumeratedServers As Dictionary(Of String, String)

#End Region
#Region " Class helper Functions "

    ''' <summary>
    ''' Only appends rows, one per non-empty key of dcComputerItems, with the key as Host Name and
    ''' the value as Server Type. Rows already stored for the domain are not removed here.
    ''' strDatabaseName is passed unchanged to whichever open routine the backend uses.
    ''' </summary>
    Public Shared Sub SaveADComputersInDomainToDB(ByVal strDomainName As String, ByVal strDatabaseName As String, ByVal dcComputerItems As Dictionary(Of String, String))
        Dim cnMain As Object = Nothing
        Dim rcMain As Object = Nothing
        ' The code goes on to use the connection only when this is True.
        Dim blnNoDataBase As Boolean = False
        Dim blnOpenRecordSet As Boolean = False
        Try
            ' BackEndDatabase MDB uses the local ARKMain.lst file through ADODB. SQL uses
            ' the server database named NTFSSecurityAuditor- plus the machine name, whose
            ' table names carry the MainDB prefix.
            If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                cnMain = CreateObject("ADODB.Connection")
                rcMain = CreateObject("ADODB.Recordset")
                blnNoDataBase = mGlob.OpenConnection(cnMain, strDatabaseName)
            ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then
                blnNoDataBase = mGlob.OpenDBConnectionEx(cnMain, strDatabaseName)
            End If
            If blnNoDataBase Then

                If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    ' The filter 1=2 matches no rows. This gives an empty, updatable recordset
                    ' whose fields can take AddNew without fetching existing data.
                    blnOpenRecordSet = mGlob.OpenRecordSet(rcMain, "Select * from [tblADServers] where 1=2", cnMain, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockOptimistic, mGlob.CursorLocationEnum.adUseClient)

                ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then

                    blnOpenRecordSet = mGlob.OpenRecordsetEx(cnMain, rcMain, "Select * from [MainDBtblADServers] where 1=2")
                End If
                If blnOpenRecordSet Then
                    For Each strServerName As String In dcComputerItems.Keys
                        Dim strServerType As String = String.Empty
                        dcComputerItems.TryGetValue(strServerName, strServerType)
                        ' A Dictionary key can never be Nothing, so this only skips an
                        ' empty-string key.
                        If Not String.IsNullOrEmpty(strServerName) Then
                            rcMain.Addnew()
                            rcMain("Domain Name") = strDomainName
                            rcMain("Host Name") = strServerName
                            rcMain("Server Type") = strServerType
                            ' Each row is committed before the next AddNew starts a new one.
                            rcMain.Update()
                        End If
                    Next
                End If

                ' The recordset is closed inside the connection block, so it is closed only if the
                ' connection opened. The connection is closed below in either case.
                If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mGlob.CloseRecordset(rcMain, True)
                Else
                    mGlob.CloseRecordsetEx(rcMain)
                End If

            End If
            If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(cnMain)
            Else
                mGlob.CloseDBConnectionEx(cnMain)
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SaveADComputersInDomainToDB")
            ' Closes whichever of the recordset and connection were opened before the failure,
            ' because the normal close calls above were skipped.
            mGlob.CloseRecordsetAndConnection(rcMain, cnMain)
        Finally
            ' The Finally only drops the references. After an exception, the recordset and
            ' connection are closed by the Catch, not here.
            If Not (cnMain Is Nothing) Then cnMain = Nothing
            If Not (rcMain Is Nothing) Then rcMain = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Reads rows for a domain or enumerates the domain's computers, but does not write them to the
    ''' table; storing them is left to SaveADComputersInDomainToDB. For example, if binding succeeds
    ''' and tblADServers already holds two rows for the domain, the result has those two host names,
    ''' each mapped to strDomainName, and the directory is not queried.
    ''' </summary>
    Public Shared Sub EnumerateADComputersForDomain(ByVal strDomainName As String, ByRef dctServerItems As Dictionary(Of String, String))
        Dim blnWithAlternateCredentials As Boolean = False
        Dim blnNoDataBase As Boolean = False
        Dim blnOpenRecordSet As Boolean
        Dim blnHasData As Boolean = False
        ' Starts empty, so a failed binding gives the caller an empty dictionary rather than
        ' Nothing.
        Dim dcComputerItems As Dictionary(Of String, String) = New Dictionary(Of String, String)
        Dim cnMain As Object = Nothing
        Dim rcMain As Object = Nothing
        Dim strDBName As String = String.Empty
        Dim strSQLQuery As String
        Dim strLstName As String
        Dim strDatabaseName As String
        Try
            ProcessUpdater.OnProcessStatusUpdate("Enumerating servers...")
            ProcessUpdater.OnProcessStatusUpdate("Enumerating servers for:" + Space(1) + strDomainName)
            ' strDBName becomes the table prefix, so the query reads tblADServers for MDB and
            ' MainDBtblADServers for SQL.
            If BackEndDatabase = mGlob.DatabaseOption.SQL Then strDBName = "MainDB"
            If GetBindingOptions(strDomainName, blnWithAlternateCredentials, ProcessUpdater.UpdaterUI) Then
                ' Single quotes are doubled to keep the literal valid. For example, O'Neil
                ' becomes 'O''Neil'. The table name gets the MainDB prefix only when
                ' BackEndDatabase is SQL.
                strSQLQuery = "Select * from [" & strDBName & "tblADServers] where [Domain Name]='" & Replace(strDomainName, "'", "''") & "'"
                ' IIf evaluates both branches, so CurrentPath and My.Computer.Name are both
                ' computed whichever backend is in use. The Object result is converted to the
                ' String variable.
                strLstName = IIf(BackEndDatabase = mGlob.DatabaseOption.MDB, CurrentPath("ARKMain.lst", True), "NTFSSecurityAuditor-" & My.Computer.Name)
                ' HasData receives the query and the database to run it against. A False result
                ' means nothing is cached for this domain, so the directory is queried instead.
                If HasData(strSQLQuery, strLstName) = False Then
                    ProcessUpdater.OnProcessStatusUpdate("Enumerating servers for:" + Space(1) + strDomainName)
                    ' The directory query uses the shared ServerEnumUserName and
                    ' ServerEnumPassword, not the domain's ConnectionTable entry.
                    ' blnWithAlternateCredentials comes from GetBindingOptions above.
                    dcComputerItems = EnumerateComputersTreeNode(strDomainName, ADConnectionManager.ServerEnumUserName, ADConnectionManager.ServerEnumPassword, blnWithAlternateCredentials)
                Else
                    If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        cnMain = CreateObject("ADODB.Connection")
                        rcMain = CreateObject("ADODB.Recordset")
                        strDatabaseName = "ARKMain.lst"
                        blnNoDataBase = mGlob.OpenConnection(cnMain, mGlob.CurrentPath(strDatabaseName, True))
                    ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        blnNoDataBase = mGlob.OpenDBConnectionEx(cnMain, "NTFSSecurityAuditor-" & My.Computer.Name)
                    End If
                    If blnNoDataBase Then
                        If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            ' Opens a forward-only, read-only recordset, since rows are only read
                            ' once from first to last.
                            blnOpenRecordSet = mGlob.OpenRecordSet(rcMain, "Select * from tblADServers where [Domain Name]='" & Replace(strDomainName, "'", "''") & "'", cnMain, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly, mGlob.CursorLocationEnum.adUseClient)

                        ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then
                            blnOpenRecordSet = mGlob.OpenRecordsetEx(cnMain, rcMain, "Select * from [MainDBtblADServers] where [Domain Name]='" & Replace(strDomainName, "'", "''") & "'")

                        End If
                        If blnOpenRecordSet Then
                            Do While Not rcMain.EOF
                                ProcessUpdater.OnProcessStatusUpdate("Enumerating servers for:" + Space(1) + strDomainName)
                                ' Dictionary.Add throws on a duplicate Host Name. The Catch
                                ' then logs it, skips the remaining rows, and leaves both
                                ' dctServerItems and LastEnumeratedServers as they were. The connection is then
                                ' closed. Here the value stored is the domain name, not the
                                ' server type.
                                dcComputerItems.Add(rcMain("Host Name").value, strDomainName)
                                rcMain.MoveNext()
                            Loop
                        End If
                        If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            mGlob.CloseRecordset(rcMain, True)

                        Else

                            mGlob.CloseRecordsetEx(rcMain)

                        End If

                    End If

                    If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        mGlob.CloseConnection(cnMain)

                    Else

                        mGlob.CloseDBConnectionEx(cnMain)
                    End If

                End If
            Else

                If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    ' Removes the domain's cached rows. The next successful call then finds no
                    ' data through HasData and enumerates the directory again.
                    mGlob.Zap("tblADServers", CurrentPath("ARKMain.lst", True), "[Domain Name]=" & mGlob.Quotes(strDomainName))
                ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    mGlob.ZapSQLTable("[MainDBtblADServers]", "NTFSSecurityAuditor-" & My.Computer.Name, "[Domain Name]=" & mGlob.Quotes(strDomainName))
                End If
            End If
            ' The result is also kept in the shared field LastEnumeratedServers. The "AllDomains" task passes LastEnumeratedServers
            ' itself ByRef, so that field is replaced by whichever result this method
            ' produces.
            LastEnumeratedServers = dcComputerItems
            dctServerItems = dcComputerItems
        Catch ex As Exception
            ' Any exception leaves dctServerItems and LastEnumeratedServers as they were, because
            ' both are assigned only as the last steps of the Try.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "EnumerateADComputersForDomain")
            mGlob.CloseRecordsetAndConnection(rcMain, cnMain)
        End Try
    End Sub
    ''' <summary>
    ''' Outputs are assigned only when a source supplies a value, so parameters not found keep what
    ''' the caller passed in. The user name comes from ConnectionTable. The password comes from the
    ''' saved profile for that user if one exists; otherwise, for a connection that is not the logon
    ''' context, it comes from TempProfileTable.
    ''' </summary>
    Public Shared Sub GetBindingCredentials(ByVal StrDomainName As String, ByRef strUserName As String, ByRef strPassword As String, ByRef blnLocalConnect As Boolean)
        Dim blnIsLocal As Boolean = False
        Try
            ' If the domain has no ConnectionTable row, strUserName keeps the caller's value, and
            ' that value is what IsProfileExists checks.
            FindUserNameFromConnectionTable(StrDomainName, strUserName, blnIsLocal)
            blnLocalConnect = blnIsLocal
            If IsProfileExists(strUserName) Then
                strPassword = GetPasswordForProfile(strUserName)
            ElseIf Not blnIsLocal Then

                If TempProfileTable.Rows.Count > 0 Then
                    ' Rows.Contains and Rows.Find search by primary key, so TempProfileTable must
                    ' be keyed by domain name. Without a primary key they throw, and the Catch
                    ' logs the error.
                    If TempProfileTable.Rows.Contains(StrDomainName) Then
                        Dim tempRowOrder As DataRow = TempProfileTable.Rows.Find(StrDomainName)
                        If Not tempRowOrder Is Nothing Then
                            ' The password is read by position from the row's third column.
                            strPassword = tempRowOrder(2).ToString
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetBindingCredentials")
        End Try

    End Sub
    ''' <summary>
    ''' Rows.Find searches ConnectionTable's primary key, so the table must be keyed by domain name.
    ''' If no row matches, Find returns Nothing and IndexOf returns -1, and both outputs keep the
    ''' caller's values.
    ''' </summary>
    Public Shared Sub FindUserNameFromConnectionTable(ByVal strDomainName As String, ByRef strUsername As String, ByRef blnIsLocal As Boolean)
        Dim intRowIndex As Integer
        Try
            If Not String.IsNullOrEmpty(strDomainName) Then
                If ConnectionTable.Rows.Count > 0 Then
                    intRowIndex = ConnectionTable.Rows.IndexOf(ConnectionTable.Rows.Find(strDomainName))
                    If intRowIndex > -1 Then
                        ' The cell values are converted to the ByRef types. A DBNull cell makes
                        ' the conversion throw, and the Catch logs it. If the throw comes at Is
                        ' LogonContext, strUsername has already been set.
                        strUsername = ConnectionTable.Rows(intRowIndex)("User Name")
                        blnIsLocal = ConnectionTable.Rows(intRowIndex)("Is LogonContext")
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FindUserNameFromConnectionTable")
        End Try
    End Sub
    ''' <summary>
    ''' Uses the same primary-key lookup as FindUserNameFromConnectionTable, but sets only the
    ''' logon-context flag.
    ''' </summary>
    Public Shared Sub FindLogonContextFromConnectionTable(ByVal strDomainName As String, ByRef blnIsLocal As Boolean)
        Dim intRowIndex As Integer
        Try
            If Not String.IsNullOrEmpty(strDomainName) Then
                If ConnectionTable.Rows.Count > 0 Then
                    intRowIndex = ConnectionTable.Rows.IndexOf(ConnectionTable.Rows.Find(strDomainName))
                    If intRowIndex > -1 Then
                        blnIsLocal = ConnectionTable.Rows(intRowIndex)("Is LogonContext")
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FindLogonContextFromConnectionTable")
        End Try
    End Sub
    ''' <summary>
    ''' Uses the same primary-key lookup, but returns the row's DCName. strDCName is left unchanged
    ''' when the domain is empty or not found.
    ''' </summary>
    Public Shared Sub FindDCNameFromConnectionTable(ByVal strDomainName As String, ByRef strDCName As String)
        Dim intRowIndex As Integer
        Try
            If Not String.IsNullOrEmpty(strDomainName) Then
                If ConnectionTable.Rows.Count > 0 Then
                    intRowIndex = ConnectionTable.Rows.IndexOf(ConnectionTable.Rows.Find(strDomainName))
                    If intRowIndex > -1 Then
                        strDCName = ConnectionTable.Rows(intRowIndex)("DCName")
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FindDCNameFromConnectionTable")
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the grid from ConnectionTable, one grid row per connection that has a domain name.
    ''' Each row shows the domain, the user, the password value produced by SetPassWordChar, and the
    ''' connection status.
    ''' </summary>
    Public Shared Sub LoadPresentConnections(ByRef dgStore As DataGridView)
        Dim Selection() As DataRow
        Try
            Dim cnt As Integer
            Dim itmDrow As DataRow
            Dim strPassword As String
            Dim column As Object()
            ProcessUpdater.OnProcessStatusUpdate("Collecting existing connections...")
            ' With an empty ConnectionTable the method returns before the grid is cleared, so the
            ' grid keeps the rows it already shows.
            If ConnectionTable.Rows.Count <= 0 Then Exit Sub
            dgStore.Rows.Clear()
            ' Only rows whose Domain Name passes the filter built from Quotes("") are listed. The
            ' empty strings concatenated around it add nothing to the expression.
            Selection = ConnectionTable.Select("" & "[Domain Name]<>" & Quotes("") & "")
            cnt = 0
            For Each itmDrow In Selection
                If Not dgStore Is Nothing Then
                    ' Reset for each row so a value set for one connection cannot carry over to
                    ' the next.
                    strPassword = String.Empty
                    ' strPassword is handed over with the row's user and domain names and then
                    ' placed in the grid's third column.
                    SetPassWordChar(itmDrow("User Name").ToString, strPassword, itmDrow("Domain Name").ToString)
                    ' The array order is the order in which the values are handed to AddRow.
                    column = New Object() {itmDrow("Domain Name").ToString, itmDrow("User Name").ToString, strPassword, itmDrow("Connection Status").ToString}
                    ' Control.Invoke runs AddRow on the thread that owns the grid's handle and
                    ' waits for it to finish before the loop continues.
                    dgStore.Invoke(New AddGridViewRowCallBack(AddressOf AddRow), New Object() {dgStore, column})
                    ProcessUpdater.OnProcessStatusUpdate(itmDrow("Domain Name").ToString)
                End If
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadPresentConnections")
        Finally
            Selection = Nothing
        End Try
    End Sub

#End Region
#Region " Enumerate ADComputers for Domains "

    ''' <summary>
    ''' This follows the same cache-or-directory rule as EnumerateADComputersForDomain. It
    ''' resolves binding options before choosing the table prefix and does not update the shared
    ''' field LastEnumeratedServers.
    ''' </summary>
    Public Shared Sub StoredADComputersForDomain(ByVal strDomainName As String, ByRef dctServerItems As Dictionary(Of String, String))
        Dim blnWithAlternateCredentials As Boolean = False
        Dim blnNoDataBase As Boolean = False
        Dim blnOpenRecordSet As Boolean
        Dim blnHasData As Boolean = False
        ' Starts empty, so failed binding returns an empty dictionary to the caller.
        Dim dcComputerItems As Dictionary(Of String, String) = New Dictionary(Of String, String)
        Dim cnMain As Object = Nothing
        Dim rcMain As Object = Nothing
        Dim strDBName As String = String.Empty
        Try
            ProcessUpdater.OnProcessStatusUpdate("Enumerating servers...")
            ProcessUpdater.OnProcessStatusUpdate("Enumerating servers for:" + Space(1) + strDomainName)
            If GetBindingOptions(strDomainName, blnWithAlternateCredentials, ProcessUpdater.UpdaterUI) Then
                If BackEndDatabase = mGlob.DatabaseOption.SQL Then strDBName = "MainDB"
                ' A False result from HasData means the domain has no cached rows. The same test
                ' also chooses between the directory and the table.
                If HasData("Select * from [" & strDBName & "tblADServers] where [Domain Name]='" & Replace(strDomainName, "'", "''") & "'", IIf(BackEndDatabase = mGlob.DatabaseOption.MDB, CurrentPath("ARKMain.lst", True), "NTFSSecurityAuditor-" & My.Computer.Name)) = False Then
                    ProcessUpdater.OnProcessStatusUpdate("Enumerating servers for:" + Space(1) + strDomainName)
                    dcComputerItems = EnumerateComputersTreeNode(strDomainName, ADConnectionManager.ServerEnumUserName, ADConnectionManager.ServerEnumPassword, blnWithAlternateCredentials)
                Else
                    If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        cnMain = CreateObject("ADODB.Connection")
                        rcMain = CreateObject("ADODB.Recordset")
                        blnNoDataBase = mGlob.OpenConnection(cnMain, mGlob.CurrentPath("ARKMain.lst", True))
                    ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        blnNoDataBase = mGlob.OpenDBConnectionEx(cnMain, "NTFSSecurityAuditor-" & My.Computer.Name)
                    End If
                    If blnNoDataBase = True Then
                        If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            blnOpenRecordSet = mGlob.OpenRecordSet(rcMain, "Select * from tblADServers where [Domain Name]='" & Replace(strDomainName, "'", "''") & "'", cnMain, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly, mGlob.CursorLocationEnum.adUseClient)
                        ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then
                            blnOpenRecordSet = mGlob.OpenRecordsetEx(cnMain, rcMain, "Select * from [MainDBtblADServers] where [Domain Name]='" & Replace(strDomainName, "'", "''") & "'")

                        End If
                        If blnOpenRecordSet = True Then
                            Do While Not rcMain.EOF
                                ProcessUpdater.OnProcessStatusUpdate("Enumerating servers for:" + Space(1) + strDomainName)
                                ' The value stored for each host is the domain name. A duplicate
                                ' Host Name makes Add throw, which ends the read and leaves
                                ' dctServerItems unassigned.
                                dcComputerItems.Add(rcMain("Host Name").value, strDomainName)
                                rcMain.MoveNext()
                            Loop
                        End If
                        If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            mGlob.CloseRecordset(rcMain, True)
                        Else
                            mGlob.CloseRecordsetEx(rcMain)

                        End If
                    End If
                    If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        mGlob.CloseConnection(cnMain)
                    Else
                        mGlob.CloseDBConnectionEx(cnMain)
                    End If

                End If
            Else
                If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    ' Reached when GetBindingOptions returns False. The domain's cached rows are
                    ' deleted so the next successful call enumerates the directory again.
                    mGlob.Zap("tblADServers", CurrentPath("ARKMain.lst", True), "[Domain Name]=" & mGlob.Quotes(strDomainName))
                ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    mGlob.ZapSQLTable("[MainDBtblADServers]", "NTFSSecurityAuditor-" & My.Computer.Name, "[Domain Name]=" & mGlob.Quotes(strDomainName))
                End If
            End If
            ' Assigned only when nothing above throws. After an exception the caller's dictionary
            ' is left unchanged.
            dctServerItems = dcComputerItems
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "StoredADComputersForDomain")
            mGlob.CloseRecordsetAndConnection(rcMain, cnMain)
        Finally
            If Not (cnMain Is Nothing) Then cnMain = Nothing
            If Not (rcMain Is Nothing) Then rcMain = Nothing

        End Try
    End Sub

#End Region

#Region "Thread"

    ''' <summary>
    ''' A cancel request raised by the updater is passed straight back to it as CancelProcess.
    ''' </summary>
    Private Shared Sub ProcessUpdater_ProcessCancel(ByVal sender As Object, ByVal e As Pelvera.Office.Application.UI.ProcessCancelEventArgs) Handles ProcessUpdater.ProcessCancel
        ProcessUpdater.CancelProcess()
    End Sub

    ''' <summary>
    ''' Dispatches on the process name, with each branch reading its arguments from shared
    ''' ADConnectionManager members. A name that matches no Case does nothing beyond setting the
    ''' updater's marquee style and enabling cancel, which happen before the dispatch.
    ''' </summary>
    Private Shared Sub ProcessUpdater_ProcessStart(ByVal sender As Object, ByVal e As Pelvera.Office.Application.UI.ProcessStartEventArgs) Handles ProcessUpdater.ProcessStart
        ProcessUpdater.MarqueeStyle = True
        ProcessUpdater.CanCancel = True
        Try

            Select Case e.ProcessName
                Case "LoadExistingConnections"
                    ' Fills the shared CommonGrid from ConnectionTable.
                    LoadPresentConnections(ADConnectionManager.CommonGrid)

                Case "enumerate"
                    ' This branch and "enumerateex" pass the same nine shared arguments but call
                    ' different methods. "enumerateCombo" uses ANodeDomainName in place of ATree
                    ' and ANodeDomain and passes True as a final argument.
                    GetADComputersInDomain(ADConnectionManager.UserName, ADConnectionManager.Password, ADConnectionManager.LocalBinding, ADConnectionManager.ATree, ADConnectionManager.ANodeDomain, ADConnectionManager.ABWithSelectedPicture, ADConnectionManager.AStr_SelPict, ADConnectionManager.AStr_DomainName, ADConnectionManager.ABWithRoot)

                Case "enumerateCombo"
                    GetADComputersInDomainForCombo(ADConnectionManager.UserName, ADConnectionManager.Password, ADConnectionManager.LocalBinding, ADConnectionManager.ANodeDomainName, ADConnectionManager.ABWithSelectedPicture, ADConnectionManager.AStr_SelPict, ADConnectionManager.AStr_DomainName, ADConnectionManager.ABWithRoot, True)

                Case "enumerateex"
                    GetADComputersInDomainsEx(ADConnectionManager.UserName, ADConnectionManager.Password, ADConnectionManager.LocalBinding, ADConnectionManager.ATree, ADConnectionManager.ANodeDomain, ADConnectionManager.ABWithSelectedPicture, ADConnectionManager.AStr_SelPict, ADConnectionManager.AStr_DomainName, ADConnectionManager.ABWithRoot)

                Case "AllDomains"
                    ' The result replaces the shared field LastEnumeratedServers through the ByRef argument.
                    EnumerateADComputersForDomain(ADConnectionManager.BuiltDomainName, LastEnumeratedServers)

                Case "LDAPCONNECTION"
                    EstablishLDAPConnection(ADConnectionManager.CommonGrid)

                Case "BIND"
                    ' Binds using the shared BuiltDomainName, UserName and Password.
                    MakeBinding(ADConnectionManager.BuiltDomainName, ADConnectionManager.UserName, ADConnectionManager.Password, False, ProcessUpdater.UpdaterUI, Nothing)
                Case "LDAPFORESTCONNECTION"
                    EstablishLDAPForestConnection(ADConnectionManager.CommonGrid)

                Case "FORESTBIND"
                    ' Makes the same MakeBinding call as the "BIND" case.
                    MakeBinding(ADConnectionManager.BuiltDomainName, ADConnectionManager.UserName, ADConnectionManager.Password, False, ProcessUpdater.UpdaterUI, Nothing)

                Case "IVMODE"
                    MakeBackGroundConnections()

                Case "DOMENUM"
                    MakeDomainEnumeration()

            End Select

        Catch ex As Exception
            ' Logs any exception a branch lets escape, so a failing process does not propagate out
            ' of the event handler.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "processupdater_ProcessStart")
        End Try
    End Sub

#End Region
End Class
