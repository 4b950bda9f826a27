' Writes host lists into the tblHostsListForObjectEnum table for reports, and fetches the computer
' or domain list of a scan profile. Every writer follows the same order: pick a database by
' ADConnectionManager.BackEndDatabase, delete the old rows for the report (or search task) and
' object type, open an empty recordset, add one row per host, then close the recordset and the
' connection. Two writers fill every report node of a tree in the TempScheduleInfo database. The
' other two fill one named report in the Reports or Power Search database, chosen by
' gobjReportInfo.IsSearchReport. The two getters wrap ScanProfile and log errors instead of
' raising them.
Imports NTFSAuditorCommon
Imports NTFSAuditorDomainScanner

Namespace ReportScheduling
    Partial Friend Class EnterpriseForm
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' Gives every report node in reportTree the same host set, taken from the Name of each
        ''' node in hostTree. For example, 3 report nodes and 4 host nodes give 12 rows, 4 per
        ''' report. If BackEndDatabase is neither MDB nor SQL, isConnected stays False and nothing
        ''' is deleted, written or saved.
        ''' </summary>
        Private Sub SaveNodeHostsToTempTable(ByRef reportTree As Object, ByRef hostTree As Object, ByRef enumObjectType As String)
            ''This function adds the hosts in the host tree into the table for each report in the report tree
            Dim isConnected As Boolean, reportIndex As Short, hostIndex As Short
            Dim connection As Object = Nothing, recordset As Object = Nothing, isRecordsetOpen As Boolean
            Dim hostName As String, reportName As String = String.Empty, shortHostName As String
            isConnected = False : isRecordsetOpen = False
            Dim tablePrefix As String = String.Empty

            ' For MDB, tablePrefix stays empty, so the bracketed table names below reduce to the
            ' bare table name. Only the SQL branch resolves a prefix.
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                connection = CreateObject("ADODB.Connection")
                isConnected = NTFSAuditorCommon.mGlob.OpenConnection(connection, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))
            ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                isConnected = DatabaseHelper.OpenDBConnectionEx(connection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
                ' The prefix is put in front of the table name inside the brackets of every
                ' statement, so all of them address the same prefixed table.
                tablePrefix = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")
            End If

            If isConnected = True Then
                For reportIndex = 0 To reportTree.Nodes.Count - 1
                    reportName = reportTree.Nodes(reportIndex).name 'The report name
                    ' Existing rows for this report and object type are deleted first, so the
                    ' inserts below replace the list rather than add to it. The delete has
                    ' already run if the recordset then fails to open, which leaves this report
                    ' with no hosts for this object type.
                    connection.Execute("Delete from [" + tablePrefix + "tblHostsListForObjectEnum] where [Report Name] = " & NTFSAuditorCommon.mGlob.Quotes(reportName) & " and [Enum Object Type] = " & NTFSAuditorCommon.mGlob.Quotes(enumObjectType), , adExecuteNoRecords)
                    ' A recordset is opened afresh for each report and closed before the next one.
                    ' The same variable therefore never holds two open recordsets.
                    If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                        recordset = CreateObject("ADODB.Recordset")
                        ' The condition 1=2 matches no row, so the recordset opens empty but
                        ' carries the table's columns, ready for AddNew. Forward-only with
                        ' optimistic locking is enough, because rows are only appended.
                        isRecordsetOpen = NTFSAuditorCommon.mGlob.OpenRecordSet(recordset, "Select * from tblHostsListForObjectEnum where 1=2", connection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockOptimistic)
                    ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                        isRecordsetOpen = mGlob.OpenRecordsetEx(connection, recordset, "Select * from [" + tablePrefix + "tblHostsListForObjectEnum] where 1=2")
                    End If
                    ' If the open fails, this report gets no host rows, but the loop goes on to
                    ' the next report and still saves its input option below.
                    If isRecordsetOpen = True Then
                        For hostIndex = 0 To hostTree.Nodes.Count - 1
                            shortHostName = Nothing
                            'Gets the hostname in the host tree
                            hostName = hostTree.Nodes(hostIndex).Name
                            ' InStr gives the 1-based position of the first backslash, or 0 if
                            ' there is none. For "CORP\SRV01" it gives 5, and Mid from 6 yields
                            ' "SRV01". For "SRV01" it gives 0, and Mid from 1 keeps the whole
                            ' name.
                            shortHostName = Mid(hostName, InStr(hostName, "\") + 1)
                            ' AddNew starts a blank row and Update commits it. The three fields
                            ' must be set between the two calls, or the row is committed without
                            ' them.
                            recordset.AddNew()
                            recordset("Host Name") = hostName
                            recordset("Report Name") = reportName
                            recordset("Enum Object Type") = enumObjectType
                            recordset.Update()
                        Next
                        ' The recordset is closed by the helper that matches the back end it was
                        ' opened with.
                        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                            NTFSAuditorCommon.mGlob.CloseRecordset(recordset, True)
                        Else
                            DatabaseHelper.CloseRecordsetEx(recordset)
                        End If
                    End If
                    ' Saved under the Name of every report node, as its hosts are.
                    DatabaseHelper.SaveReportHostInputOption(reportName, Nothing, True, NTFSAuditorCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork, Nothing, 0)
                Next
                ' The connection is closed once, after all reports, and only on the path where it
                ' opened.
                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    NTFSAuditorCommon.mGlob.CloseConnection(connection)
                Else
                    DatabaseHelper.CloseDBConnectionEx(connection)
                End If

            End If
        End Sub

        ''' <summary>
        ''' Works like SaveNodeHostsToTempTable, but takes the hosts from hostList instead of tree
        ''' nodes and saves no report host input option. An empty hostList still runs the delete, so
        ''' each report is left with no rows for this object type. A hostList of Nothing makes the
        ''' For Each throw, and nothing here catches it.
        ''' </summary>
        Private Sub StoreHostListForTempSchedule(ByRef reportTree As Object, ByRef enumObjectType As String, ByRef hostList As List(Of String))
            ''This function adds the hosts in the host list into the table for each report in the report tree
            Dim isConnected As Boolean
            Dim reportIndex As Short
            Dim connection As Object = Nothing, recordset As Object = Nothing
            isConnected = False
            Dim isRecordsetOpen As Boolean = False
            Dim hostName As String, reportName As String
            Dim tablePrefix As String = String.Empty
            Dim shortHostName As String, listItem As String

            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                connection = CreateObject("ADODB.Connection")
                isConnected = NTFSAuditorCommon.mGlob.OpenConnection(connection, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))
            ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                isConnected = DatabaseHelper.OpenDBConnectionEx(connection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
                tablePrefix = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")
            End If

            If isConnected = True Then
                For reportIndex = 0 To reportTree.Nodes.Count - 1
                    reportName = reportTree.Nodes(reportIndex).name
                    ' As in SaveNodeHostsToTempTable, the rows for this report and object type are
                    ' removed before the inserts, so a second call replaces the list rather than
                    ' doubling it.
                    connection.Execute("Delete from [" + tablePrefix + "tblHostsListForObjectEnum] where [Report Name] = " & NTFSAuditorCommon.mGlob.Quotes(reportName) & " and [Enum Object Type] = " & NTFSAuditorCommon.mGlob.Quotes(enumObjectType), , adExecuteNoRecords)
                    If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                        recordset = CreateObject("ADODB.Recordset")
                        isRecordsetOpen = NTFSAuditorCommon.mGlob.OpenRecordSet(recordset, "Select * from tblHostsListForObjectEnum where 1=2", connection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockOptimistic)
                    ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                        isRecordsetOpen = mGlob.OpenRecordsetEx(connection, recordset, "Select * from [" + tablePrefix + "tblHostsListForObjectEnum] where 1=2")
                    End If
                    If isRecordsetOpen = True Then
                        ' Each string is written once per report, in list order. Nothing here
                        ' removes duplicates from hostList.
                        For Each listItem In hostList
                            shortHostName = Nothing
                            hostName = listItem
                            ' Same split as in SaveNodeHostsToTempTable: the text after the first
                            ' backslash, or the whole string if there is no backslash.
                            shortHostName = Mid(hostName, InStr(hostName, "\") + 1)
                            recordset.AddNew()
                            recordset("Host Name") = hostName
                            recordset("Report Name") = reportName
                            recordset("Enum Object Type") = enumObjectType
                            recordset.Update()
                        Next
                        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                            NTFSAuditorCommon.mGlob.CloseRecordset(recordset, True)
                        Else
                            DatabaseHelper.CloseRecordsetEx(recordset)
                        End If
                    End If
                Next
                ' Reached only when the connection opened. A failed recordset open for some report
                ' does not stop the connection from being closed here.
                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    NTFSAuditorCommon.mGlob.CloseConnection(connection)
                Else
                    DatabaseHelper.CloseDBConnectionEx(connection)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Returns True only if ScanProfile.Initialize succeeds and GetProfileComputerList returns
        ''' True. The list and its entry count come back through the ByRef varComputerList and
        ''' varEntriesRead arguments, filled by ScanProfile.
        ''' </summary>
        Public Function GetComputerListForScanProfile(ByVal strProfileName As String, _
        ByVal strDomainName As String, ByRef varComputerList As Object, ByRef varEntriesRead As Object) As Boolean

            On Error GoTo ErrHandler

            Dim strLogFileName As String = Nothing
            Dim strLogFile As String
            Dim objScanProfile As New ScanProfile()
            ' Set to False first, so both a failed Initialize and the error path return False,
            ' unless GetProfileComputerList had already set a value before a later error.
            GetComputerListForScanProfile = False

            strLogFile = mGlob.CurrentPath(strLogFileName, True)

            ' The first argument comes from CurrentPath with an unset file name. The second names
            ' the error log file in the same folder.
            If objScanProfile.Initialize(strLogFile, mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), "") = True Then
                GetComputerListForScanProfile = objScanProfile.GetProfileComputerList(strProfileName, strDomainName, _
                                                                            varComputerList, varEntriesRead)
            End If
ExitHandler:
            ' Both the normal path and the error path pass through here, so the profile reference
            ' is released either way.
            objScanProfile = Nothing
            Exit Function

ErrHandler:
            ' Logs the error number, its description and this method's name, then resumes at
            ' ExitHandler, so callers see a return value instead of an exception.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmEnterprise", "GetComputerListForScanProfile")
            Resume ExitHandler
        End Function

        ''' <summary>
        ''' Same flow as GetComputerListForScanProfile, but without a domain argument. It fills
        ''' varDomainList and varEntriesRead from GetProfileDomainList.
        ''' </summary>
        Public Function GetDomainListForScanProfile(ByVal strProfileName As String, ByRef varDomainList As Object, ByRef varEntriesRead As Object) As Boolean

            On Error GoTo ErrHandler

            Dim strLogFileName As String = Nothing
            Dim strLogFile As String
            Dim objScanProfile As New ScanProfile()
            GetDomainListForScanProfile = False

            strLogFile = mGlob.CurrentPath(strLogFileName, True)

            If objScanProfile.Initialize(strLogFile, mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), "") = True Then
                GetDomainListForScanProfile = objScanProfile.GetProfileDomainList(strProfileName, varDomainList, varEntriesRead)
            End If
ExitHandler:
            objScanProfile = Nothing
            Exit Function

ErrHandler:
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmEnterprise", "GetDomainListForScanProfile")
            Resume ExitHandler
        End Function

        ''' <summary>
        ''' Writes the hosts of hostTree for the single report reportNameValue. The database is
        ''' chosen by gobjReportInfo.IsSearchReport: Reports for a normal report, Power Search for a
        ''' search. For a search, rows are keyed by TaskName = TempReportName. After the connection
        ''' is closed, the host input option is saved with the same search flag and task name.
        ''' </summary>
        Private Sub SavePermissionReportHostNodes(ByRef hostTree As Object, ByRef enumObjectType As String, ByVal reportNameValue As String)
            ''This function adds the hosts in the host tree into the table for the report
            Dim isConnected As Boolean, hostIndex As Short
            Dim connection As Object = Nothing, recordset As Object = Nothing, isRecordsetOpen As Boolean
            Dim hostName As String, reportName As String = String.Empty, shortHostName As String

            isConnected = False : isRecordsetOpen = False
            Dim tablePrefix As String = String.Empty

            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                connection = CreateObject("ADODB.Connection")
                ' IsSearchReport is read again at the connection, the delete, the row fill and the
                ' final save. Its value has to stay the same for the whole call, so that all four
                ' steps target the same database and key.
                If gobjReportInfo.IsSearchReport = False Then
                    isConnected = NTFSAuditorCommon.mGlob.OpenConnection(connection, StartupHelpers.GObj_DataHandler.DbName("Reports"))
                Else
                    isConnected = NTFSAuditorCommon.mGlob.OpenConnection(connection, StartupHelpers.GObj_DataHandler.DbName("Power Search"))
                End If
            ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                If gobjReportInfo.IsSearchReport = False Then
                    isConnected = DatabaseHelper.OpenDBConnectionEx(connection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Reports"))
                    tablePrefix = StartupHelpers.GObj_DataHandler.GetTableResName("Reports")
                Else
                    isConnected = DatabaseHelper.OpenDBConnectionEx(connection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
                    tablePrefix = StartupHelpers.GObj_DataHandler.GetTableResName("Power Search")
                End If
            End If

            If isConnected = True Then
                reportName = reportNameValue

                If gobjReportInfo.IsSearchReport = False Then
                    connection.Execute("Delete from [" + tablePrefix + "tblHostsListForObjectEnum] where [Report Name] = " & NTFSAuditorCommon.mGlob.Quotes(reportName) & " and [Enum Object Type] = " & NTFSAuditorCommon.mGlob.Quotes(enumObjectType), , adExecuteNoRecords)
                Else
                    ' For a search, the delete matches on TaskName instead of Report Name. This
                    ' removes all rows of this task for the object type under any report name, and
                    ' keeps rows of other tasks that share the report name.
                    connection.Execute("Delete from [" + tablePrefix + "tblHostsListForObjectEnum] where [TaskName] = " & NTFSAuditorCommon.mGlob.Quotes(gobjReportInfo.TempReportName) & " and [Enum Object Type] = " & NTFSAuditorCommon.mGlob.Quotes(enumObjectType), , adExecuteNoRecords)
                End If

                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    recordset = CreateObject("ADODB.Recordset")
                    ' Here the MDB query also carries tablePrefix. For MDB the prefix is still
                    ' empty, so the text is the same as in the other writers.
                    isRecordsetOpen = NTFSAuditorCommon.mGlob.OpenRecordSet(recordset, "Select * from [" + tablePrefix + "tblHostsListForObjectEnum] where 1=2", connection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockOptimistic)
                ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                    isRecordsetOpen = mGlob.OpenRecordsetEx(connection, recordset, "Select * from [" + tablePrefix + "tblHostsListForObjectEnum] where 1=2")
                End If

                If isRecordsetOpen = True Then
                    For hostIndex = 0 To hostTree.Nodes.Count - 1
                        shortHostName = Nothing
                        hostName = hostTree.Nodes(hostIndex).Name
                        shortHostName = Mid(hostName, InStr(hostName, "\") + 1)
                        recordset.AddNew()
                        ' TaskName is filled only for search reports. This matches the key used by
                        ' the delete above, so the next save of the same task finds and replaces
                        ' these rows.
                        If gobjReportInfo.IsSearchReport = True Then
                            recordset("TaskName") = gobjReportInfo.TempReportName
                        End If
                        recordset("Host Name") = hostName
                        recordset("Report Name") = reportName
                        recordset("Enum Object Type") = enumObjectType
                        recordset.Update()
                    Next
                    If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                        NTFSAuditorCommon.mGlob.CloseRecordset(recordset, True)
                    Else
                        DatabaseHelper.CloseRecordsetEx(recordset)
                    End If
                End If
                ' The connection is closed before the input option is saved, so that save does not
                ' run on this connection.
                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    NTFSAuditorCommon.mGlob.CloseConnection(connection)
                Else
                    DatabaseHelper.CloseDBConnectionEx(connection)
                End If

                ' Runs only when the connection opened, but also when the recordset failed to
                ' open. In that case the option is stored even though the old host rows were
                ' deleted and no new ones were written.
                DatabaseHelper.SavePermissionReportHostInputOption(reportName, NTFSAuditorCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork, Nothing, 0, 0, gobjReportInfo.IsSearchReport, gobjReportInfo.TempReportName)

            End If
        End Sub

        ''' <summary>
        ''' Works like SavePermissionReportHostNodes, but takes the hosts from hostList and saves no
        ''' host input option. An empty list leaves the report or task with no rows for this object
        ''' type, because the delete still runs.
        ''' </summary>
        Private Sub SavePermissionReportHostList(ByRef enumObjectType As String, ByRef hostList As List(Of String), ByVal reportNameValue As String)
            ''This function adds the hosts in the host list into the table for the report
            Dim isConnected As Boolean
            Dim connection As Object = Nothing, recordset As Object = Nothing
            isConnected = False
            Dim isRecordsetOpen As Boolean = False
            Dim hostName As String, reportName As String, tablePrefix As String = String.Empty, listItem As String
            Dim shortHostName As String

            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                connection = CreateObject("ADODB.Connection")
                If gobjReportInfo.IsSearchReport = False Then
                    isConnected = NTFSAuditorCommon.mGlob.OpenConnection(connection, StartupHelpers.GObj_DataHandler.DbName("Reports"))
                Else
                    isConnected = NTFSAuditorCommon.mGlob.OpenConnection(connection, StartupHelpers.GObj_DataHandler.DbName("Power Search"))
                End If
            ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                ' The same IsSearchReport switch as in SavePermissionReportHostNodes decides both
                ' the SQL database and the table prefix resolved for it.
                If gobjReportInfo.IsSearchReport = False Then
                    isConnected = DatabaseHelper.OpenDBConnectionEx(connection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Reports"))
                    tablePrefix = StartupHelpers.GObj_DataHandler.GetTableResName("Reports")
                Else
                    isConnected = DatabaseHelper.OpenDBConnectionEx(connection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
                    tablePrefix = StartupHelpers.GObj_DataHandler.GetTableResName("Power Search")
                End If
            End If

            If isConnected = True Then
                reportName = reportNameValue

                If gobjReportInfo.IsSearchReport = False Then
                    connection.Execute("Delete from [" + tablePrefix + "tblHostsListForObjectEnum] where [Report Name] = " & NTFSAuditorCommon.mGlob.Quotes(reportName) & " and [Enum Object Type] = " & NTFSAuditorCommon.mGlob.Quotes(enumObjectType), , adExecuteNoRecords)
                Else
                    ' The search branch deletes by TaskName, to match the TaskName written into
                    ' each row further down.
                    connection.Execute("Delete from [" + tablePrefix + "tblHostsListForObjectEnum] where [TaskName] = " & NTFSAuditorCommon.mGlob.Quotes(gobjReportInfo.TempReportName) & " and [Enum Object Type] = " & NTFSAuditorCommon.mGlob.Quotes(enumObjectType), , adExecuteNoRecords)
                End If

                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    recordset = CreateObject("ADODB.Recordset")
                    isRecordsetOpen = NTFSAuditorCommon.mGlob.OpenRecordSet(recordset, "Select * from tblHostsListForObjectEnum where 1=2", connection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockOptimistic)
                ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                    isRecordsetOpen = mGlob.OpenRecordsetEx(connection, recordset, "Select * from [" + tablePrefix + "tblHostsListForObjectEnum] where 1=2")
                End If

                If isRecordsetOpen = True Then
                    ' A hostList of Nothing throws here, after the delete has already run and with
                    ' the connection still open.
                    For Each listItem In hostList
                        shortHostName = Nothing
                        hostName = listItem
                        shortHostName = Mid(hostName, InStr(hostName, "\") + 1)
                        recordset.AddNew()
                        ' Only search rows get a TaskName, so the rows of a normal report can be
                        ' found by Report Name alone.
                        If gobjReportInfo.IsSearchReport = True Then
                            recordset("TaskName") = gobjReportInfo.TempReportName
                        End If
                        recordset("Host Name") = hostName
                        recordset("Report Name") = reportName
                        recordset("Enum Object Type") = enumObjectType
                        recordset.Update()
                    Next
                    If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                        NTFSAuditorCommon.mGlob.CloseRecordset(recordset, True)
                    Else
                        DatabaseHelper.CloseRecordsetEx(recordset)
                    End If
                End If
                ' Reached whenever the connection opened, whether or not any rows were written.
                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    NTFSAuditorCommon.mGlob.CloseConnection(connection)
                Else
                    DatabaseHelper.CloseDBConnectionEx(connection)
                End If

            End If
        End Sub

    End Class
End Namespace
