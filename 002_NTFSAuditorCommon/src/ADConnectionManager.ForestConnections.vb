' Manages connections to Active Directory forests. It resolves a domain's NetBIOS name through the
' crossRef objects of the configuration partition, tests a bind to a domain controller's RootDSE,
' and keeps two shared in-memory tables: connection profiles and session-only credentials, both
' keyed by DC name. The save methods create the table schema on first use, replace any existing
' row for the same DC name, and then accept changes. The grid loader, the credential lookups and
' the connected-entry walker read those rows back, some by column position, so the column order
' set here matters. Most errors are caught, logged through WriteToLog with the method name, and
' not rethrown.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.LINQ
Imports System.Xml.LINQ
Imports System.ComponentModel
Imports System.Data
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Math
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports System.DirectoryServices
Imports System.Security.Cryptography

Imports Accounts
Imports ShellLib

Imports System.Management
Imports Pelvera.Office.Application.WindowsManagement.WindowsAPI.NetAPIFunctions


Partial Public Class ADConnectionManager

    ''' <summary>
    ''' Looks up a domain's NetBIOS name by searching the crossRef objects under cn=Partitions of
    ''' the configuration naming context. When strForestName is given, both binds go to the PDC
    ''' resolved for that forest; otherwise they use the default RootDSE of the current identity. If
    ''' no crossRef matches, the DNS name is returned unchanged. If any step throws, the error is
    ''' shown and logged and an empty string is returned. Example: "sales.local" matches the
    ''' crossRef with dnsRoot=sales.local, which yields its netbiosname, such as "SALES".
    ''' </summary>
    Public Shared Function GetNetBiosDomainName(ByVal dnsDomainName As String, ByVal strForestName As String, ByVal UserName As String, ByVal Password As String, Optional ByVal ParentWindow As IWin32Window = Nothing) As String
        Dim netBiosName As String = String.Empty

        Dim searcher As DirectorySearcher
        Dim partitions As DirectoryEntry
        Dim DirectoryEntries As DirectoryEntry

        Dim ServerName As String = String.Empty
        Dim rootDse As String = String.Empty

        Dim DsResults As SearchResult

        Try

            If Not String.IsNullOrEmpty(strForestName) Then
                ServerName = GetPDCName(strForestName, False)
                If Not String.IsNullOrEmpty(ServerName) Then
                    ' Removes backslashes from the name GetPDCName returns, so a value like
                    ' "\\DC01" becomes the bare host "DC01" that can be placed inside an LDAP
                    ' path.
                    ServerName = ServerName.Replace("\\", "").Trim
                End If
            End If

            If Not String.IsNullOrEmpty(ServerName) Then
                ' Explicit credentials are used only when both the user name and the password are
                ' non-empty; otherwise the bind runs under the caller's logged-on identity.
                If Not String.IsNullOrEmpty(UserName) AndAlso Not String.IsNullOrEmpty(Password) Then
                    DirectoryEntries = New DirectoryEntry("LDAP://" & ServerName & "/RootDSE", UserName, Password, AuthenticationTypes.Secure Or AuthenticationTypes.ServerBind)
                Else
                    DirectoryEntries = New DirectoryEntry("LDAP://" & ServerName & "/RootDSE")
                End If
            Else
                DirectoryEntries = New DirectoryEntry("LDAP://RootDSE")
            End If

            ' Reading a property makes the entry actually contact the server, so bind and logon
            ' failures are raised here and reach the Catch. The value, for example
            ' "CN=Configuration,DC=sales,DC=local", is the base under which cn=Partitions lives.
            rootDse = DirectoryEntries.Properties("configurationNamingContext").Item(0).ToString()

            If Not String.IsNullOrEmpty(ServerName) Then
                If Not String.IsNullOrEmpty(UserName) AndAlso Not String.IsNullOrEmpty(Password) Then
                    ' This bind passes the credentials with the default authentication type, not
                    ' the Secure/ServerBind flags used for RootDSE above.
                    partitions = New DirectoryEntry("LDAP://" & ServerName & "/cn=Partitions," + rootDse, UserName, Password)
                Else
                    partitions = New DirectoryEntry("LDAP://" & ServerName & "/cn=Partitions," + rootDse)
                End If
            Else
                partitions = New DirectoryEntry("LDAP://cn=Partitions," + rootDse)
            End If

            searcher = New DirectorySearcher(partitions)
            ' OneLevel is enough because crossRef objects are direct children of cn=Partitions.
            searcher.SearchScope = SearchScope.OneLevel
            searcher.PropertiesToLoad.Add("netbiosname")
            ' Requiring netBIOSName=* excludes crossRefs that have no NetBIOS name. dnsDomainName
            ' is inserted into the filter exactly as passed.
            searcher.Filter = "(&(objectcategory=Crossref)(dnsRoot=" & dnsDomainName & ")(netBIOSName=*))"
            DsResults = searcher.FindOne()

            If DsResults IsNot Nothing Then
                netBiosName = DsResults.Properties("netbiosname").Item(0).ToString
            Else
                ' Falls back to the DNS name so callers still get a usable, non-empty label when
                ' no crossRef matches.
                netBiosName = dnsDomainName
            End If

        Catch ex As Exception
            If ParentWindow IsNot Nothing Then
                MessageBox.Show(ParentWindow, ex.Message, "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show(ex.Message, "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            ' Err.Number and Err.Description are filled in by the VB runtime when the Catch runs,
            ' so they describe the exception just caught.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetNetbiosDomainName")
        End Try

        Return netBiosName

    End Function

    ''' <summary>
    ''' Opens the forest enumeration dialog in create mode. The grid is reloaded from
    ''' ForestConnectionTable only when the dialog returns OK, so a cancelled dialog leaves the grid
    ''' as it was.
    ''' </summary>
    Public Shared Sub MakeNewForestConnection(ByVal dgGrid As DataGridView)
        Try
            Dim frm As New frmForestEnumeration
            frm.OperationMode = frmForestEnumeration.Mode.Create
            If frm.ShowDialog = DialogResult.OK Then
                LoadExistingForestConnection(dgGrid)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MakeNewForestConnection")
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the grid from ForestConnectionTable, one grid row per profile with a non-empty DC
    ''' Name. The password cell shows whatever SetPassWordChar returns for that user and DC, not a
    ''' value read from this table. The status cell is green for "Connected" and red otherwise.
    ''' </summary>
    Public Shared Sub LoadExistingForestConnection(ByRef dgStore As DataGridView)
        Dim foundRows() As DataRow = Nothing
        Dim drFoundRow As DataRow
        Try

            ' With no rows the grid is only cleared. The table's columns are created by the first
            ' save, so the Select on [DC Name] below would fail on a table that has never been
            ' saved to.
            If ForestConnectionTable.Rows.Count <= 0 Then
                dgStore.Rows.Clear()
                Exit Sub
            End If
            dgStore.Rows.Clear()
            foundRows = ForestConnectionTable.Select("[DC Name]<>" & Quotes(""))
            ' index follows Rows.Add because the grid was just cleared, so the n-th added row sits
            ' at position n.
            Dim index As Integer = 0
            For Each drFoundRow In foundRows
                dgStore.Rows.Add()
                dgStore.Rows(index).Cells("forestDCName").Value = drFoundRow("DC Name").ToString
                dgStore.Rows(index).Cells("forestUserName").Value = drFoundRow("User Name").ToString
                Dim strPassword As String = String.Empty
                SetPassWordChar(drFoundRow("User Name").ToString, strPassword, drFoundRow("DC Name").ToString)
                dgStore.Rows(index).Cells("forestPassword").Value = strPassword
                dgStore.Rows(index).Cells("forestConnectionStatus").Value = drFoundRow("Connection Status").ToString
                ' The comparison is exact and case-sensitive, so any other status, including an
                ' empty one, is shown in red.
                If String.Equals(drFoundRow("Connection Status").ToString, "Connected") Then
                    dgStore.Rows(index).Cells("forestConnectionStatus").Style.ForeColor = Color.Green
                Else
                    dgStore.Rows(index).Cells("forestConnectionStatus").Style.ForeColor = Color.Red
                End If
                index = index + 1
            Next
            dgStore.Refresh()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadExistingForestConnection")
        Finally
            foundRows = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Tests whether a DC's RootDSE can be bound. It returns True only when the entry's Guid can be
    ''' read. With IsLocal set, it always binds to strDCName under the logged-on identity and
    ''' ignores Username and Password. With IsLocal not set, it uses the same credential rule as
    ''' GetNetBiosDomainName, and an empty strDCName binds to the default RootDSE. On failure it
    ''' shows a message and returns False.
    ''' </summary>
    Public Shared Function MakeForestBinding(ByVal strDCName As String, ByVal Username As String, ByVal Password As String, Optional ByVal IsLocal As Boolean = False, Optional ByVal ParentWindow As IWin32Window = Nothing) As Boolean
        Dim ForestdomainEntry As DirectoryEntry = Nothing
        Dim success As Boolean = False
        Try
            If Not IsLocal Then
                If Not String.IsNullOrEmpty(strDCName) Then
                    If Not String.IsNullOrEmpty(Username) AndAlso Not String.IsNullOrEmpty(Password) Then
                        ForestdomainEntry = New DirectoryEntry("LDAP://" & strDCName & "/RootDSE", Username, Password, AuthenticationTypes.Secure Or AuthenticationTypes.ServerBind)
                    Else
                        ForestdomainEntry = New DirectoryEntry("LDAP://" & strDCName & "/RootDSE")
                    End If
                Else
                    ForestdomainEntry = New DirectoryEntry("LDAP://RootDSE")
                End If
            Else
                ForestdomainEntry = New DirectoryEntry("LDAP://" & strDCName & "/RootDSE")
            End If

            If Not ForestdomainEntry Is Nothing Then
                ' Accessing Guid is what forces the bind, so a bad server or bad credentials throw
                ' here rather than produce an empty value.
                If Not ForestdomainEntry.Guid.ToString Is Nothing Then
                    If Not String.IsNullOrEmpty(ForestdomainEntry.Guid.ToString) Then
                        success = True
                    End If
                End If
            End If
        Catch ex As Exception
            ' Two COM error numbers are mapped to fixed messages: -2147467259 to the "domain does
            ' not exist" text and -2147023677 to the logon failure text. Any other error shows the
            ' exception message.
            If Err.Number = -2147467259 Then
                If Not ParentWindow Is Nothing Then
                    MessageBox.Show(ParentWindow, "The specified domain does not exist. Specify a valid domain name.", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show("The specified domain does not exist. Specify a valid domain name.", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            ElseIf Err.Number = -2147023677 Then
                If Not ParentWindow Is Nothing Then
                    MessageBox.Show(ParentWindow, "Logon failure : unknown username or bad password", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show("Logon failure : unknown username or bad password", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If

            Else
                If Not ParentWindow Is Nothing Then
                    MessageBox.Show(ParentWindow, ex.Message, "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show(ex.Message, "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MakeForestBinding for DC=" & strDCName)
            success = False
        End Try
        Return success
    End Function

    ''' <summary>
    ''' Deletes the session credential row for the given DC name, if the temp table has one.
    ''' </summary>
    Public Shared Sub RemoveEntryFromForestTempTable(ByVal DomainName As String)
        Dim Success As Boolean = True
        Try
            Dim foundRows() As DataRow = Nothing
            Dim foundrow As DataRow
            If Not ForestTempProfileTable Is Nothing Then
                If ForestTempProfileTable.Rows.Count > 0 Then
                    ' Rows.Contains needs a primary key, so the key is set on every call. Setting
                    ' it throws if duplicate DC Names exist; that error is caught and logged.
                    ForestTempProfileTable.PrimaryKey = New DataColumn() {ForestTempProfileTable.Columns("DC Name")}
                    If ForestTempProfileTable.Rows.Contains(DomainName) Then
                        foundRows = Nothing
                        foundRows = ForestTempProfileTable.Select("[DC Name]=" & Quotes(DomainName))
                        For Each foundrow In foundRows
                            ForestTempProfileTable.Rows.Remove(foundrow)
                        Next foundrow
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "RemoveEntryFromForestTempTable")
        End Try
    End Sub

    ''' <summary>
    ''' Inserts or replaces a connection profile row keyed by DomainName. The password is never
    ''' stored in this table. It goes to the temp table only when IsSaveAplet is False. Returns True
    ''' on a normal save. Returns False when the user declines to overwrite an existing profile, and
    ''' also when an exception is caught, because the return value is assigned only at the end of
    ''' the Try.
    ''' </summary>
    Public Shared Function SaveInForestConnectionTable(ByVal parent As System.Windows.Forms.IWin32Window, ByVal DomainName As String, ByVal OptionSelected As Integer, ByVal IsLogonContext As Boolean, ByVal Username As String, ByVal IsSaveAplet As Boolean, ByVal Status As String, ByVal password As String, Optional ByVal IsEditMode As Boolean = False) As Boolean
        Dim DNRow As DataRow
        Dim Success As Boolean = True
        Dim foundrows() As DataRow = Nothing
        Dim foundrow As DataRow
        Try
            If ForestConnectionTable.Rows.Count <= 0 Then
                ' The schema is built only when the table has no columns. The primary key is set
                ' right after the DC Name column is added, so later Rows.Contains and Rows.Find
                ' calls work. The column order fixes the positions used by
                ' GetConnectedForestEntries: 0 DC Name, 2 Is LogonContext, 3 User Name, 5
                ' Connection Status.
                If ForestConnectionTable.Columns.Count = 0 Then
                    ForestConnectionTable.Columns.Add("DC Name", Type.GetType("System.String"))
                    ForestConnectionTable.PrimaryKey = New DataColumn() {ForestConnectionTable.Columns("DC Name")}
                    ForestConnectionTable.Columns.Add("Option Selected", Type.GetType("System.Int32"))
                    ForestConnectionTable.Columns.Add("Is LogonContext", Type.GetType("System.Boolean"))
                    ForestConnectionTable.Columns.Add("User Name", Type.GetType("System.String"))
                    ForestConnectionTable.Columns.Add("Is Credential Saved", Type.GetType("System.Boolean"))
                    ForestConnectionTable.Columns.Add("Connection Status", Type.GetType("System.String"))
                End If
                DNRow = ForestConnectionTable.NewRow
                DNRow.Item("DC Name") = DomainName
                DNRow.Item("Option Selected") = OptionSelected
                DNRow.Item("Is LogonContext") = IsLogonContext
                DNRow.Item("User Name") = Username
                DNRow.Item("Is Credential Saved") = IsSaveAplet
                DNRow.Item("Connection Status") = Status
                ForestConnectionTable.Rows.Add(DNRow)
                DNRow = Nothing
                ' When credentials are not flagged as saved, the password is kept in the session
                ' temp table, where FindCredentialsofForestConnectionManager can find it.
                If Not IsSaveAplet Then
                    SaveInForestTempTable(DomainName, Username, password, IsLogonContext)
                End If
            Else
                ForestConnectionTable.PrimaryKey = New DataColumn() {ForestConnectionTable.Columns("DC Name")}
                If ForestConnectionTable.Rows.Contains(DomainName) Then
                    ' Edit mode replaces the row silently. Otherwise the user is asked first, and
                    ' answering No keeps the existing row unchanged and makes the method return
                    ' False.
                    If IsEditMode Then
                        foundrows = Nothing
                        foundrows = ForestConnectionTable.Select("[DC Name]=" & Quotes(DomainName))
                        For Each foundrow In foundrows
                            ForestConnectionTable.Rows.Remove(foundrow)
                        Next foundrow
                    Else
                        If MessageBox.Show(parent, "The profile already exist. Do you want to update it?", "NTFS Security Auditor", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.No Then
                            Success = False
                        Else
                            foundrows = Nothing
                            foundrows = ForestConnectionTable.Select("[DC Name]=" & Quotes(DomainName))
                            For Each foundrow In foundrows
                                ForestConnectionTable.Rows.Remove(foundrow)
                            Next foundrow
                        End If
                    End If
                End If
                ' The new row is added only after any old row with the same DC Name has been
                ' removed, because adding a duplicate key to a keyed table would throw.
                If Success Then
                    DNRow = ForestConnectionTable.NewRow
                    DNRow.Item("DC Name") = DomainName
                    DNRow.Item("Option Selected") = OptionSelected
                    DNRow.Item("Is LogonContext") = IsLogonContext
                    DNRow.Item("User Name") = Username
                    DNRow.Item("Is Credential Saved") = IsSaveAplet
                    DNRow.Item("Connection Status") = Status
                    ForestConnectionTable.Rows.Add(DNRow)
                    DNRow = Nothing
                    If Not IsSaveAplet Then
                        SaveInForestTempTable(DomainName, Username, password, IsLogonContext)
                    End If
                End If
            End If
            ' Commits the pending changes, so removed rows are detached and the new row becomes
            ' Unchanged.
            ForestConnectionTable.AcceptChanges()
            SaveInForestConnectionTable = Success
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SaveInForestConnectionTable")
        End Try
    End Function

    ''' <summary>
    ''' Inserts or replaces the session credential row for DcName. It uses the same pattern as
    ''' SaveInForestConnectionTable: create the schema on first use, remove any row with the same DC
    ''' name, add the new row, then accept changes. IsLocal is written into a String column, so it
    ''' is stored as "True" or "False". The password sits in column 2, which is where
    ''' FindCredentialsofForestConnectionManager reads it.
    ''' </summary>
    Public Shared Sub SaveInForestTempTable(ByVal DcName As String, ByVal Username As String, ByVal strpassword As String, ByVal IsLocal As Boolean)
        Dim DNRow As DataRow
        Dim Success As Boolean
        Dim foundRows() As DataRow
        Dim foundrow As DataRow
        Try
            If ForestTempProfileTable.Rows.Count <= 0 Then
                If ForestTempProfileTable.Columns.Count <= 0 Then
                    ForestTempProfileTable.Columns.Add("DC Name", Type.GetType("System.String"))
                    ForestTempProfileTable.PrimaryKey = New DataColumn() {ForestTempProfileTable.Columns("DC Name")}
                    ForestTempProfileTable.Columns.Add("User Name", Type.GetType("System.String"))
                    ForestTempProfileTable.Columns.Add("Password", Type.GetType("System.String"))
                    ForestTempProfileTable.Columns.Add("IsLocal", Type.GetType("System.String"))
                End If
                DNRow = ForestTempProfileTable.NewRow
                DNRow.Item("DC Name") = DcName
                DNRow.Item("User Name") = Username
                DNRow.Item("Password") = strpassword
                DNRow.Item("IsLocal") = IsLocal
                ForestTempProfileTable.Rows.Add(DNRow)
                DNRow = Nothing
            Else
                ' Success is set to True unconditionally in this branch, so a new row is always
                ' added after any old one is removed.
                Success = True
                ForestTempProfileTable.PrimaryKey = New DataColumn() {ForestTempProfileTable.Columns("DC Name")}
                If ForestTempProfileTable.Rows.Contains(DcName) Then
                    foundRows = Nothing
                    foundRows = ForestTempProfileTable.Select("[DC Name]=" & Quotes(DcName))
                    For Each foundrow In foundRows
                        ForestTempProfileTable.Rows.Remove(foundrow)
                    Next foundrow
                End If
                If Success Then
                    DNRow = ForestTempProfileTable.NewRow
                    DNRow.Item("DC Name") = DcName
                    DNRow.Item("User Name") = Username
                    DNRow.Item("Password") = strpassword
                    DNRow.Item("IsLocal") = IsLocal
                    ForestTempProfileTable.Rows.Add(DNRow)
                    DNRow = Nothing
                End If
            End If
            ForestTempProfileTable.AcceptChanges()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SaveInForestTempTable")
        End Try
    End Sub

    ''' <summary>
    ''' Sets blnIsLocal from the stored "Is LogonContext" flag for the given DC name. Rows.Find
    ''' depends on the primary key set by the save methods. When no row matches, Find returns
    ''' Nothing, IndexOf gives -1, and blnIsLocal keeps the value the caller passed in.
    ''' </summary>
    Public Shared Sub FindLogonContextFromForestConnectionTable(ByVal strDcName As String, ByRef blnIsLocal As Boolean)
        Dim index As Integer
        Try
            If Not String.IsNullOrEmpty(strDcName) Then
                If ForestConnectionTable.Rows.Count > 0 Then
                    index = ForestConnectionTable.Rows.IndexOf(ForestConnectionTable.Rows.Find(strDcName))
                    If index > -1 Then
                        blnIsLocal = CType(ForestConnectionTable.Rows(index).Item("Is LogonContext"), Boolean)
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FindLogonContextFromForestConnectionTable")
        End Try
    End Sub

    ''' <summary>
    ''' Finds a password in two places. A stored profile matching the user name is checked first; if
    ''' there is none, the temp table row for the DC name is used. When neither source has an entry,
    ''' strPassword keeps its incoming value.
    ''' </summary>
    Public Shared Sub FindCredentialsofForestConnectionManager(ByVal strDcName As String, ByVal strUserName As String, ByRef strPassword As String)
        Dim ProfileRow As DataRow
        Try
            If ProfileManagment.IsProfileExists(strUserName) Then
                strPassword = ProfileManagment.GetPasswordForProfile(strUserName)
            Else
                If ForestTempProfileTable.Rows.Count > 0 Then
                    If ForestTempProfileTable.Rows.Contains(strDcName) Then
                        ProfileRow = ForestTempProfileTable.Rows.Find(strDcName)
                        If Not ProfileRow Is Nothing Then
                            ' Column index 2 is "Password" in the schema created by
                            ' SaveInForestTempTable.
                            strPassword = ProfileRow.Item(2).ToString
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FindCredentialsofForestConnectionManager")
        End Try
    End Sub

    ''' <summary>
    ''' Adds a row to the domains table for each domain of the current forest whose NetBIOS name is
    ''' not already listed. Each row stores the NetBIOS name as Domain Name and the DNS name as
    ''' Forest Name. It works against either backend, using late-bound ADODB objects for the file
    ''' database. An empty recordset is opened only to append through AddNew, and a separate HasData
    ''' query checks each domain for an existing entry.
    ''' </summary>
    Public Sub LoadADDomainListFromConnectedEntries()
        Dim oDirEntry As New DirectoryEntry
        Dim oConnection As Object = Nothing
        Dim oRecordSet As Object = Nothing
        Dim Success As Boolean = False
        Dim bCreate As Boolean = False
        Dim strsql As String = String.Empty
        Try
            If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                oConnection = CreateObject("ADODB.Connection")
                oRecordSet = CreateObject("ADODB.Recordset")
                Success = OpenConnection(oConnection, CurrentPath("ARKMain.lst", True))
            ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then
                Success = OpenDBConnectionEx(oConnection, "NTFSSecurityAuditor-" & My.Computer.Name)
            End If

            If Success Then
                If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    ' The always-false condition 1=2 returns no rows but still exposes the table's
                    ' columns, which AddNew needs.
                    bCreate = OpenRecordSet(oRecordSet, "select * from [tblADDomains] where 1=2", oConnection, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockOptimistic, CursorLocationEnum.adUseClient)
                ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    bCreate = OpenRecordsetEx(oConnection, oRecordSet, "select * from [MainDBtblADDomains] where 1=2")
                End If

                If bCreate Then
                    Dim Domain As Domain
                    Dim Domains As DomainCollection

                    ' Domains are enumerated for the forest of the current security context, not
                    ' for any saved forest connection.
                    Dim ThisForest As Forest = Forest.GetCurrentForest()
                    Domains = ThisForest.Domains
                    For Each Domain In Domains
                        Dim CurrentDomainName As String = String.Empty
                        ' Passing empty forest, user and password binds to the default RootDSE
                        ' under the caller's identity. If the lookup fails, the result is an empty
                        ' string.
                        CurrentDomainName = GetNetBiosDomainName(Domain.Name.ToString, String.Empty, String.Empty, String.Empty)
                        Dim strQuery As String = String.Empty
                        If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            strQuery = "Select * from [tblADDomains] where [Domain Name]=" & Quotes(CurrentDomainName)
                        Else
                            strQuery = "Select * from [MainDBtblADDomains] where [Domain Name]=" & Quotes(CurrentDomainName)
                        End If

                        ' The existence check is sent to the same store that the recordset writes
                        ' to, chosen by the backend setting.
                        If Not HasData(strQuery, IIf(BackEndDatabase = mGlob.DatabaseOption.MDB, CurrentPath("ARKMain.lst", True), "NTFSSecurityAuditor-" & My.Computer.Name)) Then
                            ' A domain whose NetBIOS lookup came back empty is skipped rather than
                            ' written as a blank row.
                            If Not String.IsNullOrEmpty(CurrentDomainName) Then
                                oRecordSet.Addnew()
                                oRecordSet("Domain Name") = CurrentDomainName
                                oRecordSet("Forest Name") = Domain.Name.ToString
                                oRecordSet.Update()
                            End If
                        End If

                    Next Domain
                End If

                If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(oRecordSet, True)
                Else
                    CloseRecordsetEx(oRecordSet)
                End If
            End If

            ' The connection is closed on the normal path even when opening it did not succeed.
            If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(oConnection)
            Else
                CloseDBConnectionEx(oConnection)
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadADDomainListFromConnectedEntries")
        Finally
            ' The Finally block only releases the references; the close calls run only when the
            ' Try body reaches them.
            If Not oConnection Is Nothing Then
                oConnection = Nothing
            End If

            If Not oRecordSet Is Nothing Then
                oRecordSet = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' For each profile row with the status "Connected", this loads credentials into the shared
    ''' ForestEnumUserName and ForestEnumPassword and passes them to
    ''' GetADDomainListForConnectedEntries. Rows for which no user name or password can be found are
    ''' skipped. Columns are read by position, matching the schema order created in
    ''' SaveInForestConnectionTable.
    ''' </summary>
    Public Shared Sub GetConnectedForestEntries()
        Dim ForestConnectionRow As DataRow
        Dim strStatus As String = String.Empty
        Dim LogonContext As Boolean = False
        Dim DomainName As String = String.Empty
        Try
            If ForestConnectionTable.Rows.Count > 0 Then
                For Each ForestConnectionRow In ForestConnectionTable.Rows
                    If Not ForestConnectionRow Is Nothing Then
                        ForestEnumUserName = ForestConnectionRow.Item(3).ToString
                        strStatus = ForestConnectionRow.Item(5).ToString
                        ' The stored flag is converted from its text form. Text other than a
                        ' Boolean string would throw and end the whole loop through the outer
                        ' Catch.
                        LogonContext = CType((ForestConnectionRow.Item(2).ToString), Boolean)
                        DomainName = ForestConnectionRow.Item(0).ToString
                        ' The password is cleared before each lookup so that a previous row's
                        ' password is never reused when this row's lookup finds nothing.
                        ForestEnumPassword = String.Empty
                        If String.Equals(strStatus, "Connected") Then
                            FindCredentialsofForestConnectionManager(DomainName, ForestEnumUserName, ForestEnumPassword)
                            If Not String.IsNullOrEmpty(ForestEnumUserName) AndAlso Not String.IsNullOrEmpty(ForestEnumPassword) Then
                                GetADDomainListForConnectedEntries(False, LogonContext, DomainName, ForestEnumUserName, ForestEnumPassword)
                            End If
                        End If

                    End If
                Next
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetConnectedForestEntries")
        End Try
    End Sub

End Class
