' Runs collection passes over servers and records which have finished. Each public method first
' checks a status table keyed by Src ("\\" plus the server name) and report name. It gathers the
' servers that have no status row, hands them to a collector object, then asks DatabaseHelpers to
' report the status. A forced run first deletes a server's data rows and its status row, so that
' server is collected again. ADConnectionManager.BackEndDatabase picks the branch: MDB uses plain
' table names and DbName, while SQL uses "Enumeration"-prefixed tables, SingleSQLDbName and shared
' recordsets. GObj_DataHandler must be set before Tables or any Collect method is used, since each
' dereferences moDataHandler.
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports NTFSAuditorCommon
Imports App.SystemReport
<ProgId("Enumerator_NET.Enumerator")> Public Class Enumerator

    ''' <summary>
    ''' Passed to DbName and SingleSQLDbName so the data handler can choose the database this module
    ''' writes to.
    ''' </summary>
    Private Const MstrModuleName As String = "Enumerator"
    ''' <summary>
    ''' The first two keys are compared with the data handler's tab name after "Reports-" is
    ''' stripped; the DC key is also written as ReportName on status rows by CollectUsersAndGroups.
    ''' </summary>
    Private Const MSTR_ENUMERATION_SHARE_KEY As String = "Enumeration-Shares"
    Private Const MSTR_ENUMERATION_USERGROUP_KEY As String = "Enumeration-UserGroups"
    Private Const MSTR_ENUMERATION_USERGROUPDC_KEY As String = "Enumeration-UserGroupsDC"

    ''' <summary>
    ''' Set only through GObj_DataHandler, whose setter takes Object; the value is converted to
    ''' DataHandler on assignment, so an object of another type fails there at run time.
    ''' </summary>
    Private moDataHandler As DataHandler
    ''' <summary>
    ''' Never used here except to be handed to ADObjectEnumeration in CollectUsersAndGroups.
    ''' </summary>
    Private moConnectionMGR As Object
    ''' <summary>
    ''' Forwarded as MainWindowHandle to the user/group searcher; this class does nothing else with
    ''' it.
    ''' </summary>
    Private mintPermissionsReportFolderNameWindowHandle As Integer
    Public Property PermissionsReportFolderNameWindowHandle() As Integer
        Get
            Return mintPermissionsReportFolderNameWindowHandle
        End Get
        Set(ByVal Value As Integer)
            mintPermissionsReportFolderNameWindowHandle = Value
        End Set
    End Property
    Public WriteOnly Property ConnectionMGRObject() As Object
        Set(ByVal Value As Object)
            moConnectionMGR = Value
        End Set
    End Property
    Public WriteOnly Property GObj_DataHandler() As Object
        Set(ByVal Value As Object)
            moDataHandler = Value
        End Set
    End Property
    ''' <summary>
    ''' Rebuilt on every read from the current tab. Example: GStr_Tab "Reports-Enumeration-Shares"
    ''' becomes "Enumeration-Shares", giving "[EnumerationtblShares]" on SQL or "[tblShares]"
    ''' otherwise. For any other tab the array stays Nothing, so callers that take UBound(Tables)
    ''' need the tab to be one of the two keys.
    ''' </summary>
    Private ReadOnly Property Tables() As String()
        Get
            Dim mStr_DATABASE_TABLES() As String = Nothing
            Dim mstrTableBaseName As String = Replace(moDataHandler.GStr_Tab, "Reports-", "")
            Select Case mstrTableBaseName

                Case MSTR_ENUMERATION_USERGROUP_KEY
                    ReDim mStr_DATABASE_TABLES(0)
                    ' Only the SQL option gets the prefixed name; every other backend value falls
                    ' to the unprefixed table.
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        mStr_DATABASE_TABLES(0) = "[EnumerationtblAllAccounts]"
                    Else
                        mStr_DATABASE_TABLES(0) = "[tblAllAccounts]"
                    End If

                Case MSTR_ENUMERATION_SHARE_KEY
                    ReDim mStr_DATABASE_TABLES(0)
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        mStr_DATABASE_TABLES(0) = "[EnumerationtblShares]"
                    Else
                        mStr_DATABASE_TABLES(0) = "[tblShares]"
                    End If
            End Select
            Return Support.CopyArray(mStr_DATABASE_TABLES)
        End Get
    End Property

    ''' <summary>
    ''' varServers, varServerUserNames and varServersPasswords are parallel arrays read at the same
    ''' index. The result is set to True at the start and never set to False, so early exits also
    ''' return True; with no Try block, errors reach the caller.
    ''' </summary>
    Public Function Collect(ByRef varServers As Object, ByRef varServerUserNames As Object, ByRef varServersPasswords As Object, ByVal ABForced As Boolean) As Boolean
        Dim lintCounter1 As Short
        Dim lintCounter2 As Short
        Dim lintArrayRowCounter As Short
        Dim objARKInfo As Object
        Dim rsADAllAccounts As Object
        Dim rsDBConnct As Object
        Dim rsStatus As Object
        Dim rsErrorInfo As Object
        Dim rsTemp As Object
        Dim strSQL As String
        Dim strDBConnct As String
        Dim strMessage As String
        Dim varDBs() As String = Nothing
        Dim varDBsUsernames() As String = Nothing
        Dim varDBsPasswords() As String = Nothing
        Dim lobjADConnManager As Object
        strSQL = String.Empty
        strDBConnct = String.Empty
        lobjADConnManager = Nothing

        rsADAllAccounts = Nothing
        rsDBConnct = Nothing
        rsStatus = Nothing
        rsErrorInfo = Nothing
        rsTemp = Nothing
        strMessage = String.Empty

        With moDataHandler
            Collect = True
            ' -1 marks an empty queue; the queue index is raised before each append, so the first
            ' queued server lands at 0.
            lintArrayRowCounter = -1

            ' Forced runs delete, for each listed server, its rows in every table from Tables and
            ' its status row for the current CollectionKey. The status check below then finds
            ' nothing and queues each of these servers.
            If ABForced Then
                'Forced.
                'These tables will be zapped for existing servers only in the passed list.
                For lintCounter1 = 0 To UBound(varServers)
                    'Zap those servers if they are being collected now.
                    For lintCounter2 = 0 To UBound(Tables)
                        ' This block tests for MDB and sends every other backend to the SQL
                        ' helpers, unlike the later blocks, which test for each option by name.
                        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            Call DatabaseHelpers.Zap(Tables(lintCounter2), .DbName(MstrModuleName), "[ServerName]=" & DatabaseHelpers.Quotes("\\" & varServers(lintCounter1)))
                        Else
                            Call DatabaseHelpers.ZapSQLTable(Tables(lintCounter2), .SingleSQLDbName(MstrModuleName), "[ServerName]=" & DatabaseHelpers.Quotes("\\" & varServers(lintCounter1)))
                        End If
                    Next
                    'Remove the status record of this server because the collection is forced.
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        Call DatabaseHelpers.Zap("tblStatus", .DbName(MstrModuleName), "Src=" & DatabaseHelpers.Quotes("\\" & varServers(lintCounter1)) & " And ReportName=" & DatabaseHelpers.Quotes(.CollectionKey))
                    Else
                        Call DatabaseHelpers.ZapSQLTable("[EnumerationtblStatus]", .SingleSQLDbName(MstrModuleName), "Src=" & DatabaseHelpers.Quotes("\\" & varServers(lintCounter1)) & " And ReportName=" & DatabaseHelpers.Quotes(.CollectionKey))
                    End If
                Next
            End If

            ' A server is skipped when a status row already exists for it under CollectionKey.
            ' Example: server "FS1" is looked up with Src "\\FS1".
            For lintCounter1 = 0 To UBound(varServers)
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    strSQL = "Select [ReportStatus] from tblstatus where [Src] = " & DatabaseHelpers.Quotes("\\" & varServers(lintCounter1)) & _
                    " And [ReportName] = " & DatabaseHelpers.Quotes(moDataHandler.CollectionKey)
                    strDBConnct = moDataHandler.DbName(MstrModuleName)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    strSQL = "Select [ReportStatus] from [Enumerationtblstatus] where [Src] = " & DatabaseHelpers.Quotes("\\" & varServers(lintCounter1)) & _
                    " And [ReportName] = " & DatabaseHelpers.Quotes(moDataHandler.CollectionKey)
                    strDBConnct = moDataHandler.SingleSQLDbName(MstrModuleName)
                End If
                ' Each server that has no status row is appended with ReDim Preserve. Its user
                ' name and password are copied at the same index, keeping the three queue arrays
                ' aligned for EnumerateObjectsEx.
                If DatabaseHelpers.HasData(strSQL, strDBConnct) = False Then
                    lintArrayRowCounter = lintArrayRowCounter + 1

                    ReDim Preserve varDBs(lintArrayRowCounter)
                    ReDim Preserve varDBsUsernames(lintArrayRowCounter)
                    ReDim Preserve varDBsPasswords(lintArrayRowCounter)

                    varDBs(lintArrayRowCounter) = varServers(lintCounter1)
                    varDBsUsernames(lintArrayRowCounter) = varServerUserNames(lintCounter1)
                    varDBsPasswords(lintArrayRowCounter) = varServersPasswords(lintCounter1)

                End If
            Next

            ' When every server already has a status row, the method returns before creating the
            ' collector and without reporting status.
            If lintArrayRowCounter = -1 Then Exit Function

            ' Late-bound COM object created from its ProgID for this call only and released once
            ' all queued servers are processed.
            objARKInfo = CreateObject("NTFSSecurityAuditorSupport.ARKInfo")
            objARKInfo.bstrInteractive = moDataHandler.GStr_Interactive
            objARKInfo.ErrorLogFileName = moDataHandler.GStr_Path & "NTFSSecurityAuditorErrorLog.Log"

            ' On SQL, three recordsets are opened over one connection held in rsTemp, each with
            ' "where 1=2" so they bring the table layout and no rows. They are handed to the
            ' collector, and a failure to open any of them ends the method early.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ' Tables(0) follows the tab: the all-accounts table on the user/group tab or the
                ' shares table on the shares tab.
                If mGlob.GetSQLRecordSet(rsTemp, rsADAllAccounts, "NTFSSecurityAuditor-" & My.Computer.Name, "Select * from " & Tables(0) & " where 1=2") = False Then Exit Function

                If mGlob.GetSQLRecordSet(rsTemp, rsStatus, "NTFSSecurityAuditor-" & My.Computer.Name, "Select * from [EnumerationtblStatus] where 1=2") = False Then Exit Function

                If mGlob.GetSQLRecordSet(rsTemp, rsErrorInfo, "NTFSSecurityAuditor-" & My.Computer.Name, "Select * from [EnumerationtblError] where 1=2") = False Then Exit Function
                objARKInfo.IsMDB = False
                objARKInfo.rsSQLConnct = rsADAllAccounts
                objARKInfo.rsStatus = rsStatus
                objARKInfo.rsErrorInfo = rsErrorInfo
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objARKInfo.IsMDB = True
            End If


            ' Only queued servers are enumerated here, each with the credentials copied beside it;
            ' DbName is passed even when the backend is SQL.
            For lintCounter1 = 0 To UBound(varDBs)
                objARKInfo.EnumerateObjectsEx(varDBs(lintCounter1), moDataHandler.CollectionKey, moDataHandler.DbName(MstrModuleName), varDBsUsernames(lintCounter1), varDBsPasswords(lintCounter1))
            Next
            objARKInfo = Nothing

            ' Recordsets are closed before the connection they share, and only after the collector
            ' has been released.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                Call mGlob.CloseRecordsetEx(rsADAllAccounts)
                Call mGlob.CloseRecordsetEx(rsStatus)
                Call mGlob.CloseRecordsetEx(rsErrorInfo)
                Call mGlob.CloseDBConnectionEx(rsTemp)
            End If

            ' Status is reported only for the first queued server, using strDBConnct as left by
            ' the last pass of the status loop; that value depends only on the backend.
            Call DatabaseHelpers.GetReportStatusWithTableName("\\" & varDBs(0), moDataHandler.CollectionKey, strDBConnct, (moDataHandler.GStr_Interactive = "Y"), "EnumerationtblError", "EnumerationtblStatus", strMessage)

            varDBs = Nothing
        End With
    End Function
    ''' <summary>
    ''' Same flow as Collect, but each list entry carries the server's name, credentials and domain,
    ''' and shares rows are updated with the domain after each enumeration. Exceptions are caught
    ''' and logged through Err, and the result stays True.
    ''' </summary>
    Public Function CollectFolderWithDictionary(ByRef varServers As Generic.List(Of NTFSAuditorCommon.DomainUserNameandPasswordInfo), ByVal ABForced As Boolean) As Boolean
        Dim lintServersMax As Short = Nothing
        Dim lintCounter1 As Short
        Dim lintArrayRowCounter As Short
        Dim objARKInfo As Object
        Dim rsADAllAccounts As Object
        Dim rsDBConnct As Object
        Dim rsStatus As Object
        Dim rsErrorInfo As Object
        Dim rsTemp As Object
        Dim strSQL As String
        Dim strDBConnct As String
        Dim strMessage As String
        Dim varDBs() As String = Nothing
        Dim lobjADConnManager As Object
        Dim strServerName As String

        strServerName = String.Empty
        lobjADConnManager = Nothing
        rsADAllAccounts = Nothing
        rsDBConnct = Nothing
        rsStatus = Nothing
        rsErrorInfo = Nothing
        rsTemp = Nothing
        strSQL = String.Empty
        strDBConnct = String.Empty
        strMessage = String.Empty
        Try
            With moDataHandler
                CollectFolderWithDictionary = True
                lintArrayRowCounter = -1

                ' Same forced cleanup as Collect, reading the server name from each list entry.
                If ABForced Then
                    'Forced.
                    'These tables will be zapped for existing servers only in the passed list.
                    For Each lServer As NTFSAuditorCommon.DomainUserNameandPasswordInfo In varServers

                        strServerName = String.Empty
                        strServerName = lServer.ServerName
                        'Zap those servers if they are being collected now.
                        For lintCounter1 = 0 To UBound(Tables)
                            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                                Call DatabaseHelpers.Zap(Tables(lintCounter1), .DbName(MstrModuleName), "[ServerName]=" & DatabaseHelpers.Quotes("\\" & strServerName))
                            Else
                                Call DatabaseHelpers.ZapSQLTable(Tables(lintCounter1), .SingleSQLDbName(MstrModuleName), "[ServerName]=" & DatabaseHelpers.Quotes("\\" & strServerName))
                            End If
                        Next
                        'Remove the status record of this server because the collection is forced.
                        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            Call DatabaseHelpers.Zap("tblStatus", .DbName(MstrModuleName), "Src=" & DatabaseHelpers.Quotes("\\" & strServerName) & " And ReportName=" & DatabaseHelpers.Quotes(.CollectionKey))
                        Else
                            Call DatabaseHelpers.ZapSQLTable("[EnumerationtblStatus]", .SingleSQLDbName(MstrModuleName), "Src=" & DatabaseHelpers.Quotes("\\" & strServerName) & " And ReportName=" & DatabaseHelpers.Quotes(.CollectionKey))
                        End If
                    Next
                End If
                ' Builds the queue of server names with no status row for CollectionKey;
                ' credentials stay in the list entries instead of parallel arrays.
                For Each lServer As NTFSAuditorCommon.DomainUserNameandPasswordInfo In varServers

                    strServerName = String.Empty
                    strServerName = lServer.ServerName

                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        strSQL = "Select [ReportStatus] from tblstatus where [Src] = " & DatabaseHelpers.Quotes("\\" & strServerName) & _
                        " And [ReportName] = " & DatabaseHelpers.Quotes(moDataHandler.CollectionKey)
                        strDBConnct = moDataHandler.DbName(MstrModuleName)
                    ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        strSQL = "Select [ReportStatus] from [Enumerationtblstatus] where [Src] = " & DatabaseHelpers.Quotes("\\" & strServerName) & _
                        " And [ReportName] = " & DatabaseHelpers.Quotes(moDataHandler.CollectionKey)
                        strDBConnct = moDataHandler.SingleSQLDbName(MstrModuleName)
                    End If
                    If DatabaseHelpers.HasData(strSQL, strDBConnct) = False Then
                        lintArrayRowCounter = lintArrayRowCounter + 1

                        ReDim Preserve varDBs(lintArrayRowCounter)

                        varDBs(lintArrayRowCounter) = strServerName

                    End If
                Next
                ' An empty queue ends the method before the collector is created.
                If lintArrayRowCounter = -1 Then Exit Function

                objARKInfo = CreateObject("NTFSSecurityAuditorSupport.ARKInfo")
                objARKInfo.bstrInteractive = moDataHandler.GStr_Interactive
                objARKInfo.ErrorLogFileName = moDataHandler.GStr_Path & "NTFSSecurityAuditorErrorLog.Log"

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    ' Unlike Collect, the first recordset always uses the shares table, whatever
                    ' the current tab is.
                    If Not mGlob.GetSQLRecordSet(rsTemp, rsADAllAccounts, "NTFSSecurityAuditor-" & My.Computer.Name, "Select * from [EnumerationtblShares] where 1=2") Then Exit Function
                    If Not mGlob.GetSQLRecordSet(rsTemp, rsStatus, "NTFSSecurityAuditor-" & My.Computer.Name, "Select * from [EnumerationtblStatus] where 1=2") Then Exit Function
                    If Not mGlob.GetSQLRecordSet(rsTemp, rsErrorInfo, "NTFSSecurityAuditor-" & My.Computer.Name, "Select * from  [EnumerationtblError] where 1=2") Then Exit Function
                    objARKInfo.IsMDB = False
                    objARKInfo.rsSQLConnct = rsADAllAccounts
                    objARKInfo.rsStatus = rsStatus
                    objARKInfo.rsErrorInfo = rsErrorInfo
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    objARKInfo.IsMDB = True
                End If

                ' Walks the whole input list, not only the queued servers. The queue decides only
                ' whether this loop runs at all and which server gets its status reported at the
                ' end.
                For Each lServer As NTFSAuditorCommon.DomainUserNameandPasswordInfo In varServers

                    strServerName = lServer.ServerName
                    objARKInfo.EnumerateObjectsEx(strServerName, moDataHandler.CollectionKey, moDataHandler.DbName(MstrModuleName), lServer.UserName, lServer.Password)
                    ' IIf evaluates both arguments, so DbName and SingleSQLDbName are both called
                    ' on each pass before one is chosen by backend.
                    DatabaseHelpers.UpdateSharesWithDomainInfo(strServerName, moDataHandler.CollectionKey, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, moDataHandler.DbName(MstrModuleName), moDataHandler.SingleSQLDbName(MstrModuleName)), lServer.DomainName, "Enumeration")
                Next
                objARKInfo = Nothing

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    Call mGlob.CloseRecordsetEx(rsADAllAccounts)
                    Call mGlob.CloseRecordsetEx(rsStatus)
                    Call mGlob.CloseRecordsetEx(rsErrorInfo)
                    Call mGlob.CloseDBConnectionEx(rsTemp)
                End If

                ' As in Collect, the status report covers only the first queued server, via the
                ' connection string left by the queue loop.
                Call DatabaseHelpers.GetReportStatusWithTableName("\\" & varDBs(0), moDataHandler.CollectionKey, strDBConnct, (moDataHandler.GStr_Interactive = "Y"), "EnumerationtblError", "EnumerationtblStatus", strMessage)

                varDBs = Nothing
            End With
        Catch ex As Exception
            ' Inside the Catch, Err carries the caught exception's number and description, so the
            ' log receives them without rethrowing.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAudtor-Manager-modglob", "CollectFolderWithDictionary")
        End Try
    End Function
    ''' <summary>
    ''' Handles one server and always uses the fixed DC user/group key as ReportName instead of the
    ''' data handler's CollectionKey. The result is set to True and never changed; errors are not
    ''' caught here.
    ''' </summary>
    Public Function CollectUsersAndGroups(ByRef strServerName As String, ByVal strDomainName As String, ByVal strUserName As String, ByVal strPassword As String, ByVal ABForced As Boolean) As Boolean
        Dim lintServersMax As Short
        Dim objADCSearcher As NTFSAuditorDataCom.ADObjectEnumeration
        Dim strMessage As String
        Dim strSQL As String
        Dim strDBConnct As String
        strDBConnct = String.Empty
        strSQL = String.Empty
        strMessage = String.Empty

        With moDataHandler
            CollectUsersAndGroups = True
            lintServersMax = -1

            ' Forced runs delete this server's DC account rows and its status row under the DC
            ' key, so the status check below finds nothing.
            If ABForced Then
                'Forced.
                'These tables will be zapped for existing servers only in the passed list.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Call DatabaseHelpers.Zap("tblDcAllAccounts", moDataHandler.DbName(MstrModuleName), "[ServerName]=" & DatabaseHelpers.Quotes("\\" & strServerName))
                    Call DatabaseHelpers.Zap("tblStatus", moDataHandler.DbName(MstrModuleName), "Src=" & DatabaseHelpers.Quotes("\\" & strServerName) & " And ReportName=" & DatabaseHelpers.Quotes(MSTR_ENUMERATION_USERGROUPDC_KEY))
                Else
                    Call DatabaseHelpers.ZapSQLTable("[EnumerationtblDcAllAccounts]", moDataHandler.SingleSQLDbName(MstrModuleName), "[ServerName]=" & DatabaseHelpers.Quotes("\\" & strServerName))
                    Call DatabaseHelpers.ZapSQLTable("[EnumerationtblStatus]", moDataHandler.SingleSQLDbName(MstrModuleName), "Src=" & DatabaseHelpers.Quotes("\\" & strServerName) & " And ReportName=" & DatabaseHelpers.Quotes(MSTR_ENUMERATION_USERGROUPDC_KEY))
                End If
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                strSQL = "Select [ReportStatus] from tblstatus where [Src] = " & DatabaseHelpers.Quotes("\\" & strServerName) & _
                " And [ReportName] = " & DatabaseHelpers.Quotes(MSTR_ENUMERATION_USERGROUPDC_KEY)
                strDBConnct = moDataHandler.DbName(MstrModuleName)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                strSQL = "Select [ReportStatus] from [Enumerationtblstatus] where [Src] = " & DatabaseHelpers.Quotes("\\" & strServerName) & _
                " And [ReportName] = " & DatabaseHelpers.Quotes(MSTR_ENUMERATION_USERGROUPDC_KEY)
                strDBConnct = moDataHandler.SingleSQLDbName(MstrModuleName)
            End If
            ' Collection runs only when no status row exists for this server under the DC key.
            If DatabaseHelpers.HasData(strSQL, strDBConnct) = False Then

                objADCSearcher = New NTFSAuditorDataCom.ADObjectEnumeration
                ' The searcher gets the interactive setting as the raw string, while the status
                ' call below turns it into a Boolean by comparing it with "Y".
                objADCSearcher.IsInteractive = moDataHandler.GStr_Interactive
                objADCSearcher.ErrorLogFileName = moDataHandler.GStr_Path & "NTFSSecurityAuditorErrorLog.Log"
                objADCSearcher.AppPath = moDataHandler.GStr_Path
                objADCSearcher.ConnectionMGRObject = moConnectionMGR
                objADCSearcher.MainWindowHandle = PermissionsReportFolderNameWindowHandle

                ' The searcher receives the server, domain and credentials straight from the
                ' caller, with the connection manager and window handle set above.
                objADCSearcher.CollectObjects(strServerName, strDomainName, strUserName, strPassword)

                objADCSearcher = Nothing

            End If

            ' Status is reported whether or not collection ran, unlike the other two methods,
            ' which return before reporting when nothing is queued.
            Call DatabaseHelpers.GetReportStatusWithTableName("\\" & strServerName, MSTR_ENUMERATION_USERGROUPDC_KEY, strDBConnct, (moDataHandler.GStr_Interactive = "Y"), "EnumerationtblError", "EnumerationtblStatus", strMessage)
        End With
    End Function
End Class
