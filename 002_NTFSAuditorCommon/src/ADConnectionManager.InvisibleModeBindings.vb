' Checks whether Active Directory domains and forest domain controllers can be bound over LDAP,
' and keeps a cached table of domains that feeds domain lists and forest combo boxes. Every
' database step branches on the shared BackEndDatabase setting: it uses either the Access file
' located by CurrentPath("ARKMain.lst") with plain table names, or the SQL Server connection named
' after the machine with tables prefixed "MainDB". Domains flow from forest enumeration, through
' NetBIOS name lookup, into tblADDomains, and are then read back into a List or a ComboBox. The
' readers reload that table whenever it is empty, and they wipe it first when a forced refresh is
' requested.
Imports System.DirectoryServices
Imports System.DirectoryServices.ActiveDirectory
Imports System.Windows.Forms
Imports Vssut.AuditReports
Imports System.IO
Imports System.Object
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports Microsoft.Win32
Imports System.Drawing.Bitmap


Partial Public Class ADConnectionManager

    ''' <summary>
    ''' Appends each distinct "Domain Name" from the cached domain table to DomainList. If the table
    ''' is empty, it is filled first. Names already in the list are kept, and no duplicates are
    ''' added. Errors are logged and then closing still runs.
    ''' </summary>
    Public Shared Function GetDomainsADForScanProfile(ByRef DomainList As List(Of String), ByRef ABForced As Boolean) As Boolean
        On Error GoTo ErrLabs
        Dim insConnection As Object = Nothing
        Dim insRecordset As Object = Nothing
        Dim ABOK As Boolean = False
        Dim bOpenRecordSet As Boolean = False
        Dim strBackEndDatabase As Object = String.Empty
        Dim lRecords As Long


        ' The result is set to True here and never changed, so callers get True even when nothing
        ' was read or an error was logged.
        GetDomainsADForScanProfile = True

        ' A forced refresh empties both the domain and server tables. The HasData check below then
        ' finds no rows and triggers a full reload.
        If ABForced Then
            If BackEndDatabase = mGlob.DatabaseOption.MDB Then  'Access Database
                Zap("tblADDomains", CurrentPath("ARKMain.lst", True), "")
                Zap("tblADServers", CurrentPath("ARKMain.lst", True), "")
            ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then    ' Sql Server Database 
                ZapSQLTable("[MainDBtblADDomains]", "NTFSSecurityAuditor-" & My.Computer.Name, "")
                ZapSQLTable("[MainDBtblADServers]", "NTFSSecurityAuditor-" & My.Computer.Name, "")
            End If
        End If

        ' The prefix turns the shared query text into "[tblADDomains]" for Access and
        ' "[MainDBtblADDomains]" for SQL Server. It stays empty for Access.
        If BackEndDatabase = mGlob.DatabaseOption.SQL Then    ' Sql Server Database 
            strBackEndDatabase = "MainDB"
        End If

        ' The table is reloaded only when it is completely empty. Existing rows are never
        ' refreshed here unless ABForced wiped them.
        If HasData("Select * from [" & strBackEndDatabase & "tblADDomains]", IIf(BackEndDatabase = mGlob.DatabaseOption.MDB, CurrentPath("ARKMain.lst", True), "NTFSSecurityAuditor-" & My.Computer.Name)) = False Then
            Call LoadADDomainList()
        End If

        ' If BackEndDatabase is neither option, ABOK stays False and the function skips straight
        ' to cleanup with nothing read.
        If BackEndDatabase = mGlob.DatabaseOption.MDB Then
            insConnection = CreateObject("ADODB.Connection")
            insRecordset = CreateObject("ADODB.Recordset")
            ABOK = OpenConnection(insConnection, CurrentPath("ArkMain.lst", True))
        ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then
            ABOK = OpenDBConnectionEx(insConnection, "NTFSSecurityAuditor-" & My.Computer.Name)
        End If

        If ABOK Then
            If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ' DISTINCT applies to all columns. A domain name that appears with two different
                ' forest names still comes back twice, which is why the Contains check below
                ' exists.
                bOpenRecordSet = OpenRecordSet(insRecordset, "Select distinct * from tblADDomains", insConnection, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly, CursorLocationEnum.adUseClient)
            ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then
                bOpenRecordSet = OpenRecordsetEx(insConnection, insRecordset, "Select distinct * from [" & strBackEndDatabase & "tblADDomains]")
            End If

            If bOpenRecordSet Then
                lRecords = 0
                While Not insRecordset.EOF
                    ' DomainList is passed ByRef and may already hold entries from the caller.
                    ' Contains keeps each name once across both sources.
                    If Not DomainList.Contains(insRecordset("Domain Name").Value) Then
                        DomainList.Add(insRecordset("Domain Name").Value)
                    End If
                    insRecordset.MoveNext()
                End While
            End If
        End If
' Both the normal path and the error handler arrive here, so the recordset and connection are
' closed on every exit.
ErrHelper:
        If BackEndDatabase = mGlob.DatabaseOption.MDB Then
            Call CloseRecordset(insRecordset, True)
        Else
            Call CloseRecordsetEx(insRecordset)
        End If

        If BackEndDatabase = mGlob.DatabaseOption.MDB Then
            Call CloseConnection(insConnection)
        Else
            Call CloseDBConnectionEx(insConnection)
        End If

        Exit Function
ErrLabs:
        ' The module label passed to the log differs from MODULE_NAME, so these entries are filed
        ' under that fixed text.
        Call WriteToLog(Err.Number, Err.Description, "NTFS AUDTIOR-mGlob", "GetDomainsADForScanProfile")
        ' Resume clears the error and jumps back to the shared cleanup block. It does not retry
        ' the failing statement.
        Resume ErrHelper
    End Function

    ''' <summary>
    ''' Validate the Binding for Domain Names
    ''' </summary>
    ''' <param name="strDomainName"> String</param>
    ''' <param name="Username"></param>
    ''' <param name="Password"></param>
    ''' <param name="IsLocal"></param>
    ''' <param name="ParentWindow"></param>
    ''' <returns>Boolean </returns>
    ''' <remarks></remarks>
    Public Shared Function MakeBindingInvisibleMode(ByVal strDomainName As String, ByVal Username As String, ByVal Password As String, Optional ByVal IsLocal As Boolean = False, Optional ByVal ParentWindow As IWin32Window = Nothing) As Boolean
        ' Returns True only when an LDAP bind to the domain's primary domain controller succeeds.
        ' Every failure path leaves this flag False.
        Dim ADCheck As Boolean = False          'Used as Flag
        Dim RootDSE As DirectoryEntry = Nothing     'Directory Entry for forest
        Dim strDomainServer As String = String.Empty    'Domain Server
        Dim bUpdateDomain As Boolean            'Flag to update domain
        Try
            strDomainServer = GetPDCName(strDomainName, bUpdateDomain)
            If Not String.IsNullOrEmpty(strDomainServer) Then
                strDomainServer = strDomainServer.Replace("\\", "").Trim
            End If
            'If Error occur while fetching DC name, log error and return false
            If String.IsNullOrEmpty(strDomainServer) Then
                ' Exit Function returns the default False. The Finally block still runs, with
                ' RootDSE still Nothing.
                WriteToLog(0, "The specified domain does not exist or cannot be contacted.", MODULE_NAME, "MakeBindingInVisibleMode for domain=" & strDomainName)
                Exit Function
            End If
            'Create Directory Entry for Domain 
            'Get entries from Imported Connection Profile
            If IsLocal = False Then
                If Not String.IsNullOrEmpty(strDomainServer) Then
                    ' The explicit credentials from the connection profile are used with
                    ' DirectoryEntry's default authentication flags.
                    RootDSE = New DirectoryEntry("LDAP://" & strDomainServer, Username, Password)
                End If
            Else
                If Not String.IsNullOrEmpty(strDomainServer) Then
                    ' A local binding passes no credentials, so the bind runs under the current
                    ' process identity.
                    RootDSE = New DirectoryEntry("LDAP://" & strDomainServer)
                End If
            End If
            If RootDSE IsNot Nothing Then
                ' DirectoryEntry connects lazily. Reading Guid forces the actual bind, so a bad
                ' server or bad credentials surface here as an exception that lands in the Catch
                ' block.
                If RootDSE.Guid.ToString IsNot Nothing Then
                    If Not String.IsNullOrEmpty(RootDSE.Guid.ToString) Then
                        ADCheck = True
                    End If
                End If
            End If
        Catch ex As System.Exception
            If Err.Number = -2147467259 Then
            ElseIf Err.Number = -2147023677 Then
                If String.IsNullOrEmpty(strDomainServer) Then
                    Dim StrCheckServerNameTemp As String = String.Empty
                    StrCheckServerNameTemp = strDomainServer
                    If Not String.IsNullOrEmpty(StrCheckServerNameTemp) Then
                        ADCheck = WindowsNetwork.Mpr.WNetCancelConnection2("\\" & StrCheckServerNameTemp, 0, True) <> 0
                    End If
                End If
            Else
            End If
            ' Whichever error branch runs, the failure is logged with the domain name and the
            ' result is forced to False.
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MakeBindingInvisibleMode for domain=" & strDomainName)
            ADCheck = False
        Finally
            If RootDSE IsNot Nothing Then
                ' The entry is disposed on success, failure and early exit alike, so no LDAP
                ' connection handle outlives the check.
                RootDSE.Dispose()
            End If
        End Try
        Return ADCheck
    End Function

    ''' <summary>
    ''' Validate the Binding for Forest DC Names
    ''' </summary>
    ''' <param name="strDCName">String </param>
    ''' <param name="Username"></param>
    ''' <param name="Password"></param>
    ''' <param name="IsLocal"></param>
    ''' <param name="ParentWindow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function MakeForestBindingInvisibleMode(ByVal strDCName As String, ByVal Username As String, ByVal Password As String, Optional ByVal IsLocal As Boolean = False, Optional ByVal ParentWindow As IWin32Window = Nothing) As Boolean
        Dim ADCheck As Boolean = False  'Flag helps to get Forest Checking status
        Dim RootDSE As DirectoryEntry = Nothing   'Directory Entry for forest
        ' Binds to the RootDSE of a given domain controller rather than to a domain's PDC, so the
        ' result depends only on that one server being reachable and accepting the bind.
        Try
            If IsLocal = False Then 'If it is not local domain 

                'Check if domain name is not null
                If Not String.IsNullOrEmpty(strDCName) Then
                    'Bind using Credential specified in Connection Profile
                    If Not String.IsNullOrEmpty(Username) AndAlso Not String.IsNullOrEmpty(Password) Then
                        ' Credentials are used only when both user name and password are
                        ' non-empty, with secure authentication pinned to the named server. If
                        ' either is missing, the bind falls back to the current identity.
                        RootDSE = New DirectoryEntry("LDAP://" & strDCName & "/RootDSE", Username, Password, AuthenticationTypes.Secure Or AuthenticationTypes.ServerBind)
                    Else
                        RootDSE = New DirectoryEntry("LDAP://" & strDCName & "/RootDSE")
                    End If
                Else
                    ' With no DC name, a serverless RootDSE path lets ADSI pick a domain
                    ' controller for the current domain.
                    RootDSE = New DirectoryEntry("LDAP://RootDSE")
                End If
            Else

                ' Local mode ignores Username and Password even when they are supplied.
                RootDSE = New DirectoryEntry("LDAP://" & strDCName & "/RootDSE")
            End If

            If RootDSE IsNot Nothing Then
                If RootDSE.Guid.ToString IsNot Nothing Then
                    If Not String.IsNullOrEmpty(RootDSE.Guid.ToString) Then
                        ' As in the domain check, getting a Guid back proves the bind worked. Any
                        ' bind failure throws before this point instead.
                        ADCheck = True
                    End If
                End If
            End If
        Catch ex As System.Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MakeForestBindingInvisibleMode for DC=" & strDCName)
            ADCheck = False
        Finally
            If RootDSE IsNot Nothing Then
                RootDSE.Dispose()
            End If
        End Try
        Return ADCheck
    End Function

    Public Shared Sub ShowStatusForExistingBindings()
        Try
            ' Hands the "IVMODE" operation to processupdater. Any exception is logged and
            ' swallowed, so the caller gets no signal of failure.
            processupdater.StartProcess(Nothing, "IVMODE", Nothing)
        Catch ex As System.Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ShowStatusForExistingBindings")
        End Try
    End Sub


    Public Shared Sub ShowStatusForDomainEnumeration()
        Try
            ' Same pattern as above, with the "DOMENUM" operation name.
            processupdater.StartProcess(Nothing, "DOMENUM", Nothing)
        Catch ex As System.Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ShowStatusForDomainEnumeration")
        End Try
    End Sub

    Public Shared Sub MakeDomainEnumeration()
        Try
            ' Status text is posted before and after the reload. If LoadADDomainList throws, the
            ' closing message is never posted and the error is only logged.
            processupdater.OnProcessStatusUpdate("Initializing domain enumeration....")
            Call LoadADDomainList()
            processupdater.OnProcessStatusUpdate("Finishing domain enumeration....")
        Catch ex As System.Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MakeDomainEnumeration")
        End Try
    End Sub

    ''' <summary>
    ''' Adds each domain of the current forest to tblADDomains when its NetBIOS name is not already
    ''' stored, then adds entries for connected forests. Rows already in the table are left
    ''' untouched.
    ''' </summary>
    Public Shared Sub LoadADDomainListWithUpdater()
        Dim RootDSE As New DirectoryEntry()
        Dim insConnection As Object = Nothing
        Dim insRecordset As Object = Nothing
        Dim ABOK As Boolean = False
        Dim bOpenRecordSet As Boolean = False
        Dim strDomain As String
        Dim strFilter As String = String.Empty

        Try
            If BackEndDatabase = mGlob.DatabaseOption.MDB Then  'Access Database
                insConnection = CreateObject("ADODB.Connection")
                insRecordset = CreateObject("ADODB.Recordset")
                ABOK = OpenConnection(insConnection, CurrentPath("ARKMain.lst", True))
            ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then    ' Sql Server Database 

                ABOK = OpenDBConnectionEx(insConnection, "NTFSSecurityAuditor-" & My.Computer.Name)
            End If

            If ABOK Then
                If BackEndDatabase = mGlob.DatabaseOption.MDB Then  'Access Database
                    ' The "where 1=2" filter returns no rows but still gives an updatable
                    ' recordset with the table's columns, which is all AddNew needs. The
                    ' optimistic lock is what permits the inserts on the Access path.
                    bOpenRecordSet = OpenRecordSet(insRecordset, "select * from [tblADDomains] where 1=2", insConnection, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockOptimistic, CursorLocationEnum.adUseClient)
                ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then    ' Sql Server Database 
                    bOpenRecordSet = OpenRecordsetEx(insConnection, insRecordset, "select * from [MainDBtblADDomains] where 1=2")
                End If

                If bOpenRecordSet Then
                    Dim forestCollection As DomainCollection
                    Dim forestDomain As Domain
                    ' Enumerates the forest the current machine and user belong to. If it cannot
                    ' be contacted, the exception goes to the Catch block and no rows are added.
                    Dim objForest As Forest = Forest.GetCurrentForest

                    forestCollection = objForest.Domains
                    For Each forestDomain In forestCollection
                        strDomain = String.Empty
                        ' Domain Name holds the NetBIOS name from GetNetBiosDomainName. Forest
                        ' Name receives forestDomain.Name, the DNS name of the domain itself.
                        strDomain = GetNetBiosDomainName(forestDomain.Name.ToString, "", "", "", Nothing)
                        If BackEndDatabase = mGlob.DatabaseOption.MDB Then   'Access Database
                            strFilter = "Select * from [tblADDomains] where [Domain Name]=" & Quotes(strDomain)
                        Else
                            strFilter = "Select * from [MainDBtblADDomains] where [Domain Name]=" & Quotes(strDomain)
                        End If

                        ' Each domain is checked with a separate query before inserting. Running
                        ' this method twice therefore adds no duplicate rows, but it costs one
                        ' lookup per domain.
                        If HasData(strFilter, IIf(BackEndDatabase = mGlob.DatabaseOption.MDB, CurrentPath("ARKMain.lst", True), "NTFSSecurityAuditor-" & My.Computer.Name)) = False Then
                            ' A domain whose NetBIOS lookup returns an empty string is skipped
                            ' rather than stored with a blank key.
                            If Not String.IsNullOrEmpty(strDomain) Then
                                insRecordset.Addnew()
                                insRecordset("Domain Name") = strDomain
                                insRecordset("Forest Name") = forestDomain.Name.ToString
                                ' Each row is committed on its own. A failure partway through
                                ' keeps the domains already written.
                                insRecordset.Update()
                            End If
                        End If
                    Next
                    ' Runs only after the current forest's domains are stored, and only when the
                    ' recordset opened.
                    GetConnectedForestEntries()
                End If

                'Close all connections
                If BackEndDatabase = mGlob.DatabaseOption.MDB Then   'Access Database
                    Call CloseRecordset(insRecordset, True)
                Else
                    Call CloseRecordsetEx(insRecordset)
                End If
            End If
            If BackEndDatabase = mGlob.DatabaseOption.MDB Then   'Access Database
                Call CloseConnection(insConnection)
            Else
                Call CloseDBConnectionEx(insConnection)
            End If
        Catch ex As Exception
            ' The same close calls as the normal path are repeated here, because the exception may
            ' have skipped them. Finally then drops both references whichever path was taken.
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadADDomainListWithUpdater")
            If BackEndDatabase = mGlob.DatabaseOption.MDB Then   'Access Database
                Call CloseRecordset(insRecordset, True)
                Call CloseConnection(insConnection)
            Else
                Call CloseRecordsetEx(insRecordset)
                Call CloseDBConnectionEx(insConnection)
            End If
        Finally
            If Not insConnection Is Nothing Then
                insConnection = Nothing
            End If
            If Not insRecordset Is Nothing Then
                insRecordset = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Walks ForestConnectionTable by column position: 0 is the forest name, 2 the SSL flag, 3 the
    ''' user name and 5 the detection mode. Only rows marked "Connected" with complete credentials
    ''' are enumerated.
    ''' </summary>
    Public Shared Sub GetConnectedForestEntriesWithUpdater()
        Dim sAutoDetect As String = String.Empty
        Dim bIsSSL As Boolean = False
        Dim sForestName As String = String.Empty
        Try
            If ForestConnectionTable.Rows.Count > 0 Then
                For Each dr As System.Data.DataRow In ForestConnectionTable.Rows
                    If Not dr Is Nothing Then
                        ' ForestEnumUserName and ForestEnumPassword are shared fields. Each row
                        ' overwrites them, so after the loop they hold the last row's values.
                        ForestEnumUserName = dr.Item(3).ToString
                        sAutoDetect = dr.Item(5).ToString
                        ' CBool accepts only text that converts to a Boolean. Any other value
                        ' throws, which ends the loop for all remaining rows via the Catch block.
                        bIsSSL = CBool(dr.Item(2).ToString)
                        sForestName = dr.Item(0).ToString
                        ' The password is cleared for each row so a previous forest's password
                        ' cannot be reused if the credential lookup finds none.
                        ForestEnumPassword = String.Empty
                        ' String.Equals is case-sensitive here, so only the exact text "Connected"
                        ' qualifies.
                        If String.Equals(sAutoDetect, "Connected") Then
                            FindCredentialsofForestConnectionManager(sForestName, ForestEnumUserName, ForestEnumPassword)
                            If Not String.IsNullOrEmpty(ForestEnumUserName) AndAlso Not String.IsNullOrEmpty(ForestEnumPassword) Then
                                GetADDomainListForConnectedEntries(False, bIsSSL, sForestName, ForestEnumUserName, ForestEnumPassword)
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As System.Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetConnectedForestEntriesWithUpdater")
        End Try
    End Sub

    ''' <summary>
    ''' Fills cboForest with each distinct forest name from the cached domain table, reloading the
    ''' table first when it is empty or when ABForced wipes it. It reads only ABForced among its
    ''' flags and always returns True.
    ''' </summary>
    Public Shared Function GetDomainsandForestComboAD(ByRef cboForest As Windows.Forms.ComboBox, ByRef ABOnlyDomains As Boolean, ByRef ABWithRoot As Boolean, ByRef AStr_SelPict As String, ByRef ABForced As Boolean) As Boolean
        On Error GoTo ErrLabs
        Dim insConnection As Object = Nothing
        Dim insRecordset As Object = Nothing
        Dim ABOK As Boolean = False
        Dim bOpenRecordSet As Boolean = False
        Dim strBackEndDatabase As Object = String.Empty


        GetDomainsandForestComboAD = True

        If ABForced Then
            If BackEndDatabase = mGlob.DatabaseOption.MDB Then  'Access Database
                Zap("tblADDomains", CurrentPath("ARKMain.lst", True), "")
                Zap("tblADServers", CurrentPath("ARKMain.lst", True), "")
            ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then    ' Sql Server Database 
                ZapSQLTable("[MainDBtblADDomains]", "NTFSSecurityAuditor-" & My.Computer.Name, "")
                ZapSQLTable("[MainDBtblADServers]", "NTFSSecurityAuditor-" & My.Computer.Name, "")
            End If
        End If

        If BackEndDatabase = mGlob.DatabaseOption.SQL Then    ' Sql Server Database 
            strBackEndDatabase = "MainDB"
        End If

        If HasData("Select * from [" & strBackEndDatabase & "tblADDomains]", IIf(BackEndDatabase = mGlob.DatabaseOption.MDB, CurrentPath("ARKMain.lst", True), "NTFSSecurityAuditor-" & My.Computer.Name)) = False Then
            Call LoadADDomainList()
        End If

        If BackEndDatabase = mGlob.DatabaseOption.MDB Then
            insConnection = CreateObject("ADODB.Connection")
            insRecordset = CreateObject("ADODB.Recordset")
            ABOK = OpenConnection(insConnection, CurrentPath("ArkMain.lst", True))
        ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then
            ABOK = OpenDBConnectionEx(insConnection, "NTFSSecurityAuditor-" & My.Computer.Name)
        End If

        If ABOK Then
            If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                bOpenRecordSet = OpenRecordSet(insRecordset, "Select distinct * from tblADDomains", insConnection, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly, CursorLocationEnum.adUseClient)
            ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then
                bOpenRecordSet = OpenRecordsetEx(insConnection, insRecordset, "Select distinct * from [" & strBackEndDatabase & "tblADDomains]")
            End If

            If bOpenRecordSet Then
                While Not insRecordset.EOF
                    ' Several domains often share one forest, so the Contains check keeps one
                    ' combo item per forest name. Items already in the combo are also not added
                    ' again.
                    If Not cboForest.Items.Contains(insRecordset("Forest Name").Value) Then
                        cboForest.Items.Add(insRecordset("Forest Name").Value)
                    End If
                    insRecordset.MoveNext()
                End While
            End If
        End If
ErrHelper:
        If BackEndDatabase = mGlob.DatabaseOption.MDB Then
            Call CloseRecordset(insRecordset, True)
        Else
            Call CloseRecordsetEx(insRecordset)
        End If

        If BackEndDatabase = mGlob.DatabaseOption.MDB Then
            Call CloseConnection(insConnection)
        Else
            Call CloseDBConnectionEx(insConnection)
        End If

        Exit Function
ErrLabs:
        ' Errors are logged under the same fixed module label as GetDomainsADForScanProfile.
        ' Resume then runs the shared cleanup.
        Call WriteToLog(Err.Number, Err.Description, "NTFS AUDTIOR-mGlob", "GetDomainsandForestComboAD")
        Resume ErrHelper
    End Function


End Class
