' Keeps a shared in-memory table of domain connection profiles, keyed by domain name, and uses it
' to decide how to bind to Active Directory for a domain. SaveInConnectionTable creates the
' table's columns on first use and adds or replaces profile rows. UpdateConnectionTable changes a
' row's status, LoadExistingConnection shows the rows in a grid, and DeleteConnectionEntry removes
' them. GetBindingOptions and EstablishLDAPConnection look up a domain's row and get a password
' from a saved profile, the temporary profile table or the user. They then bind through
' MakeBinding, an invisible-mode helper, ConnectToServer or a dialog. The shared
' ServerEnumUserName and ServerEnumPassword fields carry the chosen credentials out of these
' methods, and CollectADComputersInDomain reads them right after GetBindingOptions returns to
' enumerate computers into the database.
Imports System.DirectoryServices.ActiveDirectory
Imports System.DirectoryServices
Imports System.Data.SqlTypes
Imports System.Resources
Imports System.Runtime.InteropServices
Imports System.Security.Principal
Imports System.Runtime.CompilerServices


Partial Public Class ADConnectionManager


#Region " Variables "

#End Region

#Region "Save to Connection Table"
    ''' <summary>
    ''' Saves Information to Connection Manager  Table for Logon Option Selected
    ''' </summary>
    Public Shared Function SaveInConnectionTable(ByVal parent As IWin32Window, ByVal DomainName As String, ByVal ForestName As String, ByVal OptionSelected As Integer, _
                                                 ByVal IsLogonContext As Boolean, ByVal Username As String, ByVal IsSaveAplet As Boolean, ByVal Status As String, _
                                                 ByVal password As String, Optional ByVal IsEditMode As Boolean = False) As Boolean
        Const [METHOD_NAME] As String = "SaveInConnectionTable"
        Dim newRow As DataRow
        ' Starts True, so a new or unchanged profile is saved. Only a No answer to the update
        ' prompt turns it False and skips the insert.
        Dim saveret As Boolean = True
        Dim EditRowArr As DataRow()

        ' Any exception is logged in the Catch, and the function then returns False, because that
        ' block has no Return and a Boolean function defaults to False.
        Try
            ' An empty table takes the first-insert path. The columns are created only when none
            ' exist, so a table emptied by deletes keeps its schema and just gets the new row.
            If ConnectionTable.Rows.Count <= 0 Then
                If ConnectionTable.Columns.Count = 0 Then
                    ' Column order matters because GetBindingOptions reads rows by position: index
                    ' 2 is Is LogonContext, 3 is User Name and 5 is Connection Status. Inserting a
                    ' column before these would shift them.
                    ConnectionTable.Columns.Add("Domain Name", Type.GetType("System.String"))
                    ' Domain Name is the primary key, so Rows.Contains and Rows.Find elsewhere
                    ' look up by domain, and adding a second row with the same domain raises a
                    ' constraint error.
                    ConnectionTable.PrimaryKey = New DataColumn() {ConnectionTable.Columns("Domain Name")}
                    ConnectionTable.Columns.Add("Option Selected", Type.GetType("System.Int32"))
                    ConnectionTable.Columns.Add("Is LogonContext", Type.GetType("System.Boolean"))
                    ConnectionTable.Columns.Add("User Name", Type.GetType("System.String"))
                    ConnectionTable.Columns.Add("Is Credential Saved", Type.GetType("System.Boolean"))
                    ConnectionTable.Columns.Add("Connection Status", Type.GetType("System.String"))
                    ConnectionTable.Columns.Add("Forest Name", Type.GetType("System.String"))
                End If

                newRow = ConnectionTable.NewRow()
                newRow("Domain Name") = DomainName
                newRow("Option Selected") = OptionSelected
                newRow("Is LogonContext") = IsLogonContext
                newRow("User Name") = Username
                newRow("Is Credential Saved") = IsSaveAplet
                newRow("Connection Status") = Status
                newRow("Forest Name") = ForestName
                ConnectionTable.Rows.Add(newRow)
                newRow = Nothing
                ' When credentials are not saved as a profile, the domain, user name, password and
                ' logon flag go to the temporary table instead. FindCredentailsOfConnectionManager
                ' and EstablishLDAPConnection later search that table by domain.
                If IsSaveAplet = False Then
                    SaveInTempTable(DomainName, Username, password, IsLogonContext)
                End If
            Else
                ' Rows.Contains works only on a table with a primary key and throws otherwise, so
                ' the key on Domain Name is applied again before the lookup.
                ConnectionTable.PrimaryKey = New DataColumn() {ConnectionTable.Columns("Domain Name")}
                If ConnectionTable.Rows.Contains(DomainName) = True Then
                    ' An existing row for the domain is removed before the new one is added, since
                    ' a second row with the same key would fail to add. Edit mode replaces it
                    ' silently; otherwise the user is asked first.
                    If IsEditMode = True Then
                        EditRowArr = Nothing
                        EditRowArr = ConnectionTable.Select("[Domain Name]=" & Quotes(DomainName))
                        For Each CurrentDataRow As DataRow In EditRowArr
                            ConnectionTable.Rows.Remove(CurrentDataRow)
                        Next
                    Else
                        If (MessageBox.Show(parent, "The profile already exist. Do you want to update it?", "NTFS Security Auditor", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = Windows.Forms.DialogResult.No) Then
                            ' Declining keeps the old row and returns False, and the new values,
                            ' password included, are dropped.
                            saveret = False
                        Else
                            EditRowArr = Nothing
                            EditRowArr = ConnectionTable.Select("[Domain Name]=" & Quotes(DomainName))
                            For Each CurrentDataRow As DataRow In EditRowArr
                                ConnectionTable.Rows.Remove(CurrentDataRow)
                            Next
                        End If
                    End If
                End If

                If saveret = True Then
                    newRow = ConnectionTable.NewRow()
                    newRow("Domain Name") = DomainName
                    newRow("Option Selected") = OptionSelected
                    newRow("Is LogonContext") = IsLogonContext
                    newRow("User Name") = Username
                    newRow("Is Credential Saved") = IsSaveAplet
                    newRow("Connection Status") = Status
                    newRow("Forest Name") = ForestName
                    ConnectionTable.Rows.Add(newRow)
                    newRow = Nothing
                    If IsSaveAplet = False Then
                        SaveInTempTable(DomainName, Username, password, IsLogonContext)
                    End If
                End If
            End If
            ' AcceptChanges commits the additions and removals, so every remaining row is left in
            ' the Unchanged state.
            ConnectionTable.AcceptChanges()
            Return saveret
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, METHOD_NAME)
        Finally
        End Try
    End Function
#End Region

#Region "Establishing and opening LDAP Connection with Binding "
    ''' <summary>
    ''' This function is used to make LDAP connection with the help of AD classes
    ''' </summary>
    Public Shared Function MakeBinding(ByRef strDomainName As String, ByVal Username As String, ByVal Password As String, Optional ByVal IsLocal As Boolean = False, Optional ByVal ParentWindow As IWin32Window = Nothing, Optional ByRef strCuurentForestName As String = Nothing) As Boolean
        Const [METHOD_NAME] As String = "MakeBinding"
        ' Stays False on every early exit and becomes True only after the forest lookup succeeds.
        Dim returnValue As Boolean = False
        Dim ldapEnrty As DirectoryEntry = Nothing
        Dim strpdcserver As String = String.Empty
        Dim IsServerName As Boolean = False
        Try
            ' strpdcserver starts empty, so the domain controller lookup through mGlob.GetPDCName
            ' runs on each call.
            If String.IsNullOrEmpty(strpdcserver) = True Then
                strpdcserver = mGlob.GetPDCName(strDomainName, IsServerName)
                If Not String.IsNullOrEmpty(strpdcserver) = True Then
                    strpdcserver = strpdcserver.Replace("\\", "").Trim
                End If
            End If

            ' When no controller is found, the user is told the domain does not exist and the
            ' function returns False. The Finally block still runs but has no entry to dispose.
            If String.IsNullOrEmpty(strpdcserver) Then
                If ParentWindow IsNot Nothing Then
                    MessageBox.Show(ParentWindow, "The specified domain does not exist. Specify a valid domain name.", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show("The specified domain does not exist. Specify a valid domain name.", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If

                Exit Function
            End If

            ' With IsLocal True the bind uses the current Windows logon and ignores the supplied
            ' user name and password. Otherwise both are passed to the entry and to the directory
            ' context below.
            If IsLocal = False Then
                If Not String.IsNullOrEmpty(strpdcserver) Then
                    ldapEnrty = New DirectoryEntry("LDAP://" & strpdcserver, Username, Password)
                End If
            Else
                If Not String.IsNullOrEmpty(strpdcserver) Then
                    ldapEnrty = New DirectoryEntry("LDAP://" & strpdcserver)
                End If
            End If
            If ldapEnrty IsNot Nothing Then
                ' DirectoryEntry binds lazily, so reading Guid forces the actual LDAP bind. Bad
                ' credentials or an unreachable server throw here and land in the Catch.
                If ldapEnrty.Guid.ToString() IsNot Nothing Then
                    If Not String.IsNullOrEmpty(ldapEnrty.Guid.ToString()) Then
                        Dim objctxt As DirectoryContext
                        If IsLocal = False Then
                            objctxt = New DirectoryContext(DirectoryContextType.DirectoryServer, strpdcserver, Username, Password)
                        Else
                            objctxt = New DirectoryContext(DirectoryContextType.DirectoryServer, strpdcserver)
                        End If

                        ' Forest.GetForest contacts the same server with the same credentials. Its
                        ' name is passed back through the ByRef strCuurentForestName, and the
                        ' Forest object is disposed right away.
                        Dim objForest As Forest = Forest.GetForest(objctxt)
                        Dim ErrorMSg As String = String.Empty
                        strCuurentForestName = objForest.Name
                        objForest.Dispose()
                        returnValue = True
                    End If
                End If
            End If
        Catch ex As Exception
            ' The error number from Err selects the message. This value is shown as an unknown
            ' domain and the next one as a logon failure; any other error shows the exception's
            ' own text.
            If Err.Number = -2147467259 Then
                If ParentWindow IsNot Nothing Then
                    MessageBox.Show(ParentWindow, "The specified domain does not exist. Specify a valid domain name.", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show("The specified domain does not exist. Specify a valid domain name.", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            ElseIf Err.Number = -2147023677 Then
                If ParentWindow IsNot Nothing Then
                    MessageBox.Show(ParentWindow, "Logon failure : unknown username or bad password", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show("Logon failure : unknown username or bad password", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
                If String.IsNullOrEmpty(strpdcserver) = True Then
                    Dim pdcServer As String = String.Empty
                    pdcServer = strpdcserver
                    If Not String.IsNullOrEmpty(pdcServer) Then
                        Dim remoteName As String = "\\" & pdcServer
                        returnValue = WindowsNetwork.Mpr.WNetCancelConnection2(remoteName, 0, True) <> 0
                    End If
                End If
            Else
                If ParentWindow IsNot Nothing Then
                    MessageBox.Show(ParentWindow, ex.Message, "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show(ex.Message, "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
            ' Each caught failure is logged with the domain appended to the method name, and the
            ' result is forced to False.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, METHOD_NAME & " for domain=" & strDomainName)
            returnValue = False
        Finally
            ' The entry is disposed on every path, success included, so callers get only the
            ' Boolean and the forest name, never an open connection.
            If ldapEnrty IsNot Nothing Then
                ldapEnrty.Dispose()
            End If
        End Try
        Return returnValue
    End Function

    ''' <summary>
    ''' This function will used to open LDAP connection with bind it
    ''' </summary>
    Public Shared Function OpenLDAPBinding(ByVal DomainName As String, ByVal UserName As String, ByVal Password As String, ByRef objEntry As DirectoryEntry) As Boolean
        Dim IsReturn As Boolean = False
        Dim context As DirectoryContext
        Dim currentDomain1 As Domain
        Dim thisDomainEntry1 As DirectoryEntry
        Try
            ' The shared IsLocalBinding flag chooses between the supplied credentials and the
            ' current logon. The context here is a Domain context, unlike the DirectoryServer
            ' context in MakeBinding.
            If Not IsLocalBinding Then
                context = New DirectoryContext(DirectoryContextType.Domain, DomainName, UserName, Password)
            Else
                context = New DirectoryContext(DirectoryContextType.Domain, DomainName)
            End If
            ' Create current Domain
            currentDomain1 = Domain.GetDomain(context)
            ' GetDirectoryEntry returns the domain's root entry. It is handed to the caller
            ' through objEntry only when its Path is non-empty, and nothing here disposes it
            ' afterwards.
            thisDomainEntry1 = currentDomain1.GetDirectoryEntry()

            If thisDomainEntry1 IsNot Nothing Then
                If Not String.IsNullOrEmpty(thisDomainEntry1.Path) Then
                    IsReturn = True
                    objEntry = thisDomainEntry1
                End If
            End If
        Catch ex As Exception
            ' On failure objEntry keeps whatever value the caller passed in.
            IsReturn = False
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "OpenLDAPBinding")
        Finally
            ' Clearing these locals only drops references; it does not dispose the entry already
            ' assigned to objEntry.
            context = Nothing
            currentDomain1 = Nothing
            thisDomainEntry1 = Nothing
        End Try
        Return IsReturn
    End Function
    ''' <summary>
    ''' This function will be used to open the connection with the specified domain 
    ''' in UI mode as well as in Invisible mode
    ''' </summary>
    Public Shared Function GetBindingOptions(ByVal strDomainName As String, Optional ByRef blnIsLocal As Boolean = False, _
                                             Optional ByVal parent As IWin32Window = Nothing) As Boolean
        Const [METHOD_NAME] As String = "GetBindingOptions"
        ' Starts True: a new bind is needed unless the table shows a Connected row that has either
        ' logon context or a recoverable password.
        Dim makebindingForDomain As Boolean = True
        Dim returnvalue As Boolean = False
        Dim currentConnectionState As String = String.Empty
        Dim IslogonContext As Boolean = False
        ' The dialog is created up front so the Finally block can dispose it on every path, even
        ' when it is never shown.
        Dim objConnectioManager As New frmConnectionManager
        Dim ConnectionRow As DataRow


        Try
            If ConnectionTable.Rows.Count > 0 Then
                'Check the selected domain has an entry or not
                If ConnectionTable.Rows.Contains(strDomainName) = True Then
                    ConnectionRow = ConnectionTable.Rows.Find(strDomainName)
                    If ConnectionRow IsNot Nothing Then
                        ' Reads the row by position: 3 is User Name, 5 is Connection Status and 2
                        ' is Is LogonContext, matching the column order SaveInConnectionTable
                        ' creates. The password is cleared so a value left from an earlier domain
                        ' is not reused.
                        ServerEnumUserName = ConnectionRow(3).ToString
                        currentConnectionState = ConnectionRow(5).ToString
                        IslogonContext = CBool(ConnectionRow(2).ToString)
                        ServerEnumPassword = String.Empty
                        ' A Connected row is used without rebinding when it has logon context, or
                        ' when both a user name and a password are found for it. A Connected row
                        ' with no recoverable password still goes on to a new bind.
                        If String.Equals(currentConnectionState, "Connected") Then
                            If IslogonContext = False Then
                                'Check the selected domain has an entry at temp table 
                                'and also connection is available
                                FindCredentailsOfConnectionManager(strDomainName, ServerEnumUserName, ServerEnumPassword)
                                If Not String.IsNullOrEmpty(ServerEnumUserName) AndAlso Not String.IsNullOrEmpty(ServerEnumPassword) Then
                                    makebindingForDomain = False
                                End If
                            Else
                                makebindingForDomain = False
                            End If
                        Else
                            'Actually the connection status is not connected so need to make new connection
                            makebindingForDomain = True
                        End If
                    End If
                Else
                    'No entry for this so make new binding
                    makebindingForDomain = True
                End If

            Else
                'Very first time and no connection is established 
                makebindingForDomain = True
            End If

            If makebindingForDomain = True Then
                ' IslogonContext is handed to FindLogonContextFromConnectionTable for this domain
                ' before the flag chooses between the two silent binds below.
                FindLogonContextFromConnectionTable(strDomainName, IslogonContext)
                'No connection is present so try to open binding in invisible mode
                'with current login information
                If IslogonContext = True Then
                    ' MakeBindingInvisibleMode gets the updater window, cast to Form, as its
                    ' parent.
                    If MakeBindingInvisibleMode(strDomainName, ServerEnumUserName, ServerEnumPassword, True, DirectCast(processupdater.UpdaterUI, Form)) Then
                        makebindingForDomain = False
                    End If
                Else
                    Dim profilename As String = String.Empty
                    ' Without logon context, a silent bind is tried only when a saved profile
                    ' matches ServerEnumUserName. That field holds the row's user name or, when no
                    ' row matched, whatever it already held. Success marks the row Connected.
                    If ProfileManagment.IsProfileExists(ServerEnumUserName) Then
                        ServerEnumPassword = ProfileManagment.GetPasswordForProfile(ServerEnumUserName)
                        If MakeBindingInvisibleMode(strDomainName, ServerEnumUserName, ServerEnumPassword, False, DirectCast(processupdater.UpdaterUI, Form)) Then
                            UpdateConnectionTable(strDomainName, "Connected")
                            makebindingForDomain = False
                        End If
                    End If
                End If
            End If

            If makebindingForDomain = True Then
                'Make connection in visible mode
                objConnectioManager.DomainToProcess = strDomainName
                If parent IsNot Nothing Then
                    Dim dlgRes As DialogResult = objConnectioManager.ShowDialog(parent)
                    If dlgRes = DialogResult.OK Then
                        returnvalue = True
                    ElseIf dlgRes = DialogResult.Retry Then
                        returnvalue = True
                    End If
                Else
                    Dim dlgRes As DialogResult = objConnectioManager.ShowDialog(parent)
                    If dlgRes = DialogResult.OK Then
                        returnvalue = True
                    ElseIf dlgRes = DialogResult.Retry Then
                        returnvalue = True
                    End If
                End If
                ' The flag is passed to FindLogonContextFromConnectionTable again after the dialog
                ' closes, before it is copied to blnIsLocal below.
                FindLogonContextFromConnectionTable(strDomainName, IslogonContext)
            Else
                'Connction is already 
                'available..........
                If IslogonContext = False Then
                    ' With explicit credentials, success needs both a user name and a password in
                    ' the shared fields. With logon context, no credentials are required.
                    If Not String.IsNullOrEmpty(ServerEnumUserName) AndAlso Not String.IsNullOrEmpty(ServerEnumPassword) Then
                        returnvalue = True
                    End If
                Else
                    returnvalue = True
                End If
            End If

            ' blnIsLocal is assigned only when no exception occurred. After an exception it keeps
            ' the caller's value and the function returns False.
            blnIsLocal = IslogonContext
        Catch ex As Exception
            WriteToLog(Err.Number, "Domain=" & strDomainName & Space(1) & Err.Description, MODULE_NAME, METHOD_NAME)

        Finally
            ' The dialog is disposed here whether or not it was shown.
            objConnectioManager.Dispose()
        End Try
        Return returnvalue
    End Function
    ''' <summary>
    ''' This function will search for the requested domain with user entered username 
    ''' so if any entry if found then it will return back the credentail from the temp table
    ''' </summary>
    Public Shared Sub FindCredentailsOfConnectionManager(ByVal strDomainName As String, ByVal strUserName As String, ByRef strPassword As String)
        Const [METHOD_NAME] As String = "FindCredentailsOfConnectionManager"
        Dim TempProfileRow As DataRow
        Try
            ' A saved profile for the user name takes priority over the temporary table. The
            ' temporary row is found by domain, not by user, and its column 2 is read as the
            ' password. strPassword is left untouched when neither source has an entry.
            If ProfileManagment.IsProfileExists(strUserName) = True Then
                strPassword = ProfileManagment.GetPasswordForProfile(strUserName)
            ElseIf TempProfileTable.Rows.Count > 0 Then
                If TempProfileTable.Rows.Contains(strDomainName) = True Then
                    TempProfileRow = TempProfileTable.Rows.Find(strDomainName)
                    If TempProfileRow IsNot Nothing Then
                        strPassword = TempProfileRow(2).ToString()
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, METHOD_NAME)
        End Try
    End Sub
    ''' <summary>
    ''' This function is used to update connection status into Conenction table
    ''' </summary>
    Public Shared Sub UpdateConnectionTable(ByVal strDomainName As String, ByVal ConnectionState As String)
        Const [METHOD_NAME] As String = "UpdateConnectionTable"
        Try
            If Not String.IsNullOrEmpty(strDomainName) Then
                If ConnectionTable.Rows.Count > 0 Then
                    Dim row As Integer = 0
                    ' When no row has the domain, Find returns Nothing, IndexOf gives -1 and the
                    ' indexer throws, so the Catch logs it and nothing changes. An empty domain
                    ' name or an empty table is skipped without logging.
                    row = ConnectionTable.Rows.IndexOf(ConnectionTable.Rows.Find(strDomainName))
                    ConnectionTable.Rows(row)("Connection Status") = ConnectionState
                    ConnectionTable.AcceptChanges()
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, METHOD_NAME)
        End Try
    End Sub
#End Region

#Region "Loading Connection Table View"
    ''' <summary>
    ''' Rebuilds the grid from the connection table. The grid must define the DomainName, UserName,
    ''' Password, ConnectionStatus and ForestName columns used below.
    ''' </summary>
    Public Shared Sub LoadExistingConnection(ByRef dgStore As DataGridView)
        Dim EditRowArr As DataRow()

        Try
            If ConnectionTable.Rows.Count <= 0 Then
                dgStore.Rows.Clear()
                Exit Try
            End If
            ' The grid is cleared first so that iCount, which counts added rows from zero, stays
            ' equal to the index of the row just added.
            dgStore.Rows.Clear()

            EditRowArr = ConnectionTable.Select("[Domain Name]<>" & Quotes((""))) 'where Domain name column is not null
            Dim iCount As Integer = 0
            For Each currentdatarow As DataRow In EditRowArr
                dgStore.Rows.Add()
                dgStore.Rows.Item(iCount).Cells("DomainName").Value = currentdatarow.Item("Domain Name").ToString()
                dgStore.Rows.Item(iCount).Cells("UserName").Value = currentdatarow.Item("User Name").ToString()
                Dim strpwd As String = String.Empty
                ' The connection table has no password column, so the Password cell gets whatever
                ' SetPassWordChar places in strpwd for the row's user and domain.
                SetPassWordChar(currentdatarow.Item("User Name").ToString(), strpwd, currentdatarow.Item("Domain Name").ToString())
                dgStore.Rows.Item(iCount).Cells("Password").Value = strpwd
                dgStore.Rows.Item(iCount).Cells("ConnectionStatus").Value = currentdatarow.Item("Connection Status").ToString()
                ' Only the exact text Connected is shown in green; any other status, an empty one
                ' included, is shown in red.
                If String.Equals(currentdatarow.Item("Connection Status").ToString(), "Connected") Then
                    dgStore.Rows.Item(iCount).Cells("ConnectionStatus").Style.ForeColor = Color.Green
                Else
                    dgStore.Rows.Item(iCount).Cells("ConnectionStatus").Style.ForeColor = Color.Red
                End If
                dgStore.Rows.Item(iCount).Cells("ForestName").Value = currentdatarow.Item("Forest Name").ToString()
                iCount = iCount + 1
            Next
            dgStore.Refresh()

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadExistingConnection")

        Finally
            EditRowArr = Nothing
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Delete the entry from the Connection Table for the specified domain
    ''' </summary>
    Public Shared Sub DeleteConnectionEntry(ByVal DomainName As String, ByVal dgGrid As System.Windows.Forms.DataGridView)
        Dim EditRowArr As DataRow()
        Try
            ' An empty table exits without prompting and without reloading the grid.
            If ConnectionTable.Rows.Count <= 0 Then
                Exit Try
            End If
            ' The prompt has no owner window. Rows.Remove drops the matching rows at once, and the
            ' grid is reloaded even when the user answers No.
            If (MessageBox.Show("Do you want to delete '" & DomainName & "' from the list?", "NTFS Security Auditor", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = Windows.Forms.DialogResult.Yes) Then
                EditRowArr = ConnectionTable.Select("[Domain Name]=" & Quotes(DomainName))
                For Each CurrentDataRow As DataRow In EditRowArr
                    ConnectionTable.Rows.Remove(CurrentDataRow)
                Next
            End If
            LoadExistingConnection(dgGrid)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "DeleteConnectionEntry")
        Finally
            EditRowArr = Nothing
        End Try
    End Sub

#Region "Make NEW CONNECTION "
    ''' <summary>
    ''' Making entry for the domain which will enumerate the connection
    ''' and save back information into the connectio manager table
    ''' </summary>
    Public Shared Sub MakeNewConnection(ByVal dgGrid As DataGridView)
        Try
            Dim objPasswordReq As New frmEnumeration
            objPasswordReq.Text = "Add domain"
            objPasswordReq.OperationMode = frmEnumeration.Mode.Create
            ' The frmEnumeration dialog in Create mode adds the domain. The grid is reloaded only
            ' when it closes with OK, so a cancelled dialog leaves the grid as it was.
            If objPasswordReq.ShowDialog() = DialogResult.OK Then
                LoadExistingConnection(dgGrid)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MakeNewConnection")
        End Try
    End Sub

#End Region
    Public Shared Function EstablishLDAPConnection(ByVal dgConnectEntries As DataGridView) As Boolean
        Dim isLogonContext As Boolean = False
        Dim returnvalue As Boolean
        Dim isconnected As Boolean = False
        Try
            processupdater.OnProcessStatusUpdate("Connecting...")
            processupdater.OnProcessStatusUpdate("Initializing connection....")
            ' The shared credentials are cleared first so values from a previous domain cannot
            ' carry over into this connection.
            ServerEnumUserName = String.Empty
            ServerEnumPassword = String.Empty
            If dgConnectEntries.Rows.Count > 0 Then

                ' Only the first selected row is used. With no selection, the method does nothing
                ' and returns False.
                If dgConnectEntries.SelectedRows.Count > 0 Then
                    Dim selectedDomain As String = dgConnectEntries.SelectedRows(0).Cells("DomainName").Value.ToString()
                    Dim selectedusername As String = dgConnectEntries.SelectedRows(0).Cells("UserName").Value.ToString()
                    Dim strpwd As String = String.Empty

                    ' A saved profile goes through MakeBinding with explicit credentials. On
                    ' success, the grid cell, the shared credentials and the table status are all
                    ' set to Connected. This is the only path that sets isconnected, so the method
                    ' returns True only here.
                    If ProfileManagment.IsProfileExists(selectedusername) = True Then
                        strpwd = ProfileManagment.GetPasswordForProfile(selectedusername)
                        If MakeBinding(selectedDomain, selectedusername, strpwd, False, processupdater.UpdaterUI) = True Then
                            processupdater.OnProcessStatusUpdate("Binding to domain:" & Space(1) & selectedDomain)
                            dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Value = "Connected"
                            dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Style.ForeColor = Color.Green

                            ServerEnumUserName = selectedusername
                            ServerEnumPassword = strpwd
                            processupdater.OnProcessStatusUpdate("Updating connection information....")
                            UpdateConnectionTable(selectedDomain, "Connected")
                            isconnected = True
                        Else
                            dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Value = "Not Connected"
                            dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Style.ForeColor = Color.Red
                        End If
                    Else
                        FindLogonContextFromConnectionTable(selectedDomain, isLogonContext)
                        ServerEnumUserName = selectedusername
                        If TempProfileTable IsNot Nothing Then
                            If TempProfileTable.Rows.Count > 0 Then
                                ' The temporary table is searched by domain. When a row exists,
                                ' its user name, password and logon flag replace the grid's user
                                ' name and the flag found above. Column 3 is compared as the text
                                ' TRUE, ignoring case.
                                Dim TempProfileRow As DataRow = TempProfileTable.Rows.Find(selectedDomain)
                                If TempProfileRow IsNot Nothing Then
                                    ServerEnumUserName = TempProfileRow(1).ToString()
                                    ServerEnumPassword = TempProfileRow(2).ToString()
                                    If String.Equals(TempProfileRow(3).ToString(), "TRUE", StringComparison.InvariantCultureIgnoreCase) Then
                                        isLogonContext = True
                                    End If
                                End If
                            End If
                        Else
                            FindLogonContextFromConnectionTable(selectedDomain, isLogonContext)
                        End If
                        ' Without logon context and without a password, the user is asked for one.
                        ' Cancelling leaves the password empty, and the check below then skips
                        ' connecting.
                        If isLogonContext = False Then
                            If String.IsNullOrEmpty(ServerEnumPassword) Then
                                Dim objPasswordReq As New frmPasswordConnect(selectedDomain, selectedusername)

                                If objPasswordReq.ShowDialog(processupdater.UpdaterUI) = Windows.Forms.DialogResult.OK Then
                                    ServerEnumUserName = selectedusername
                                    ServerEnumPassword = objPasswordReq.txtPassword.Text
                                End If
                                objPasswordReq.Dispose()
                            End If
                        End If

                        If isLogonContext = False Then
                            If Not String.IsNullOrEmpty(ServerEnumUserName) AndAlso Not String.IsNullOrEmpty(ServerEnumPassword) Then
                                ' ConnectToServer is called with credentials only when both shared
                                ' fields are filled. Logon context connects with no credential
                                ' check.
                                ConnectToServer(selectedDomain, isLogonContext, processupdater.UpdaterUI, dgConnectEntries)
                            End If
                        Else
                            ConnectToServer(selectedDomain, isLogonContext, processupdater.UpdaterUI, dgConnectEntries)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "EstablishLDAPConnection")
        End Try
        returnvalue = isconnected
        Return returnvalue
    End Function
    Public Shared Function CollectADComputersInDomain(ByVal strDomainName As String, ByVal strDatabaseName As String) As Boolean
        Dim blnRetVal As Boolean = False
        Dim ADComputersOptCollection As New Dictionary(Of String, String)
        Dim IsLocalBind As Boolean = False
        Dim strPrefixTableName As String = String.Empty
        Try

            ' When BackEndDatabase is SQL, the table name gets the "MainDB" prefix. For
            ' example, the query reads [MainDBtblADServers] instead of [tblADServers].
            If BackEndDatabase = mGlob.DatabaseOption.SQL Then
                strPrefixTableName = "MainDB"
            End If

            ' Single quotes in the domain name are doubled, so a'b becomes a''b inside the SQL
            ' literal.
            Dim strEntireSql As String = "Select * from [" & strPrefixTableName & "tblADServers] where [Domain Name]=" & "'" & Replace(strDomainName, "'", "''") & "'"
            ' Enumeration happens only when the table has no rows for this domain yet. If rows
            ' already exist, the method returns False without binding.
            If Not HasData(strEntireSql, strDatabaseName) Then
                ' GetBindingOptions must run first, because it sets IsLocalBind and the shared
                ' ServerEnumUserName and ServerEnumPassword that EnumerateComputersTreeNode
                ' receives.
                If GetBindingOptions(strDomainName, IsLocalBind) = True Then
                    Dim strADCompSql As String = "Select * from [" & strPrefixTableName & "tblADServers] where [Domain Name]=" & "'" & Replace(strDomainName, "'", "''") & "'"
                    ' The same query is checked again after binding, which can show a dialog, and
                    ' enumeration goes ahead only if the domain still has no rows.
                    If Not HasData(strADCompSql, strDatabaseName) Then
                        ADComputersOptCollection = EnumerateComputersTreeNode(strDomainName, ServerEnumUserName, ServerEnumPassword, IsLocalBind)
                        ' True is returned once the enumerated collection has been passed to
                        ' SaveADComputersInDomainToDB.
                        SaveADComputersInDomainToDB(strDomainName, strDatabaseName, ADComputersOptCollection)
                        blnRetVal = True
                    End If
                Else
                    ' When binding fails, rows for the domain are targeted through Zap with the
                    ' plain table name on the non-SQL back end, or through ZapSQLTable with the
                    ' bracketed, prefixed name on SQL. The method then returns False.
                    If Not BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        Zap("tblADServers", strDatabaseName, "[Domain Name]=" & Quotes(strDomainName))
                    Else
                        ZapSQLTable("[" & strPrefixTableName & "tblADServers]", strDatabaseName, "[Domain Name]=" & Quotes(strDomainName))
                    End If
                    blnRetVal = False
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CollectADComputersInDomain")
        End Try
        Return blnRetVal
    End Function

End Class
