' Looks up report-export settings and host data in the auditor's databases, using Jet files when
' BackEndDatabase is MDB and SQL Server otherwise. Each routine opens its own ADO connection
' through late-bound COM objects, runs one filtered query and closes everything before returning.
' The lookups filter on the form's _taskName together with a domain or report name.
' GetDomainControllerName fills the server list on first use through an external ARKInfo
' component. SaveDomainSummaryHosts copies host rows into the report's own database.
' LoadScheduledReportSelections reports back, through optional ByRef arguments, whether a
' scheduled report needs user or share lists.
Imports NTFSAuditorManager
Imports NTFSAuditorCommon
Partial Friend Class ReportExportForm
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Returns the host name of the first 'DC' row for the domain in tblServers, or "" when no such
    ''' row exists or a connection or recordset fails to open. domainName is passed ByRef but is
    ''' never assigned here.
    ''' </summary>
    Private Function GetDomainControllerName(ByRef domainName As String) As String
        Dim serversConnection As Object = Nothing
        Dim controllers As Object = Nothing
        Dim hostName As String = ""
        Dim arkInfo As Object
        Dim SQLQuery As String
        ' Doubling each apostrophe keeps a domain name such as O'Neil inside the quoted SQL
        ' literal.
        SQLQuery = "Select * from tblServers where [Domain Name]='" & Replace(domainName, "'", "''") & "'"
        ' When the server list has no rows for this domain, ARKInfo enumerates the domain's
        ' computers into ArkMain.lst first, so the query below has data to find.
        If RecordExists(SQLQuery, CurrentPath("ArkMain.lst", True)) = False Then
            arkInfo = CreateObject("NTFSSecurityAuditorSupport.ARKInfo")
            With arkInfo
                .ErrorLogFileName = CurrentPath("NTFSSecurityAuditorErrorLog.Log", True)
                .GetComputersInDomain(domainName, CurrentPath("ArkMain.lst", True))
            End With
            arkInfo = Nothing
        End If
        serversConnection = CreateObject("ADODB.Connection")
        controllers = CreateObject("ADODB.Recordset")
        ' The file is opened from the application directory here, while the existence check above
        ' goes through CurrentPath.
        serversConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & My.Application.Info.DirectoryPath & "\" & "ArkMain.lst")
        ' ADO State is non-zero when open, so a failed open skips the query and the empty host
        ' name is returned.
        If serversConnection.State Then
            ' A forward-only, read-only recordset is enough for reading one row.
            controllers.Open("Select * from tblServers where [Domain Name]='" & Replace(domainName, "'", "''") & "' and [Server Type] = " & "'" & "DC" & "'", serversConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
            If controllers.State Then
                If Not controllers.EOF Then
                    ' Only the first matching row is read; any further domain controllers are
                    ' ignored.
                    hostName = controllers("Host Name").value
                End If
                controllers.Close()
                controllers = Nothing
            End If
            serversConnection.Close()
            serversConnection = Nothing
        End If
        Return hostName
    End Function
    ''' <summary>
    ''' Copies the host rows stored for the current _taskName and domain into the report's own
    ''' database. The MDB back end uses Jet files; any other value means SQL Server,
    ''' where the target table name carries the Gstr_TableTimeStamp prefix.
    ''' </summary>
    Private Sub SaveDomainSummaryHosts(ByVal domainName As String, ByVal reportName As String)
        ' Any runtime error is written to the error log and then jumps to the cleanup block. Rows
        ' inserted before the error stay in the target.
        On Error GoTo ErrLine
        Dim infoConnection As Object = Nothing
        Dim targetConnection As Object = Nothing
        Dim hostsRecordset As Object = Nothing
        Dim targetTable As String = String.Empty
        ' When ISEmpty reports either argument as empty, nothing is opened and execution falls
        ' through to CleanUp with all three objects still Nothing.
        If ISEmpty(domainName) = False And ISEmpty(reportName) = False Then
            If BackEndDatabase = DatabaseKind.MDB Then
                infoConnection = CreateObject("ADODB.Connection")
                targetConnection = CreateObject("ADODB.Connection")
                hostsRecordset = CreateObject("ADODB.Recordset")
                infoConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & CurrentPath("ARKInfo.src", True))

                targetConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _dataHandler.DbName(reportName))
                targetTable = "tblDomainSummaryHostsList"
            Else
                ' If this connection cannot be opened, the target is never opened and targetTable
                ' stays empty.
                If OpenDBConnectionEx(infoConnection, "NTFSSecurityAuditor-" & My.Computer.Name) = True Then
                    OpenDBConnectionEx(targetConnection, _dataHandler.SingleSQLDbName(reportName))
                    ' On SQL Server, each report's hosts table name starts with the timestamp
                    ' prefix, so it is bracketed as a whole.
                    targetTable = "[" & _dataHandler.Gstr_TableTimeStamp & "tblDomainSummaryHostsList" & "]"
                End If
            End If
            If infoConnection.State Then
                If BackEndDatabase = DatabaseKind.MDB Then
                    ' Both the column and the value are lower-cased, so TaskName and domain match
                    ' without regard to case.
                    hostsRecordset.Open("Select * from tblDomainSummaryHostsList where lcase(TaskName) = " & LCase(Quotes(_taskName)) & " and lcase([Domain Name]) = " & Quotes(LCase(domainName)), infoConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
                Else
                    OpenRecordsetEx(infoConnection, hostsRecordset, "Select * from " & "[Infot" & "blDomainSummaryHostsList" & "]" & " where LOWER(TaskName) = " & LCase(Quotes(_taskName)) & " and LOWER([Domain Name]) = " & Quotes(LCase(domainName)))
                End If
                If hostsRecordset.State Then
                    ' When the target did not open, no rows are copied, but the source recordset
                    ' is still closed.
                    If targetConnection.State Then
                        Do While Not hostsRecordset.EOF
                            ' Each source row becomes one separate INSERT, and only Domain Name
                            ' and Host Name are carried over.
                            targetConnection.Execute("Insert into " & targetTable & "([Domain Name],[Host Name]) values (" & Quotes(hostsRecordset("Domain Name").value) & "," & Quotes(hostsRecordset("Host Name").value) & ")")
                            hostsRecordset.MoveNext()
                        Loop
                    End If
                    hostsRecordset.Close()
                End If
                infoConnection.Close()
            End If
        End If
' Reached both after a normal run and through Resume after an error. Only objects that are still
' open are closed, because the normal path has already closed some of them.
CleanUp:
        If Not hostsRecordset Is Nothing Then
            If hostsRecordset.State Then
                hostsRecordset.Close()
            End If
        End If
        If Not infoConnection Is Nothing Then
            If infoConnection.State Then
                infoConnection.Close()
            End If
        End If
        If Not targetConnection Is Nothing Then
            If targetConnection.State Then
                targetConnection.Close()
            End If
        End If
        infoConnection = Nothing
        hostsRecordset = Nothing
        targetConnection = Nothing
        Exit Sub
ErrLine:
        ' The log goes to the export folder's error log, and Resume CleanUp clears the error
        ' before resources are released.
        WriteToLogFile(ReportExportFolderPath("NTFSSecurityAuditorErrorLog.Log"), Err.Number, Err.Description, "ReportExportForm", "SaveDomainSummaryHosts", "")
        Resume CleanUp
    End Sub
    ''' <summary>
    ''' Returns the Scan Option of the first row matching the task, domain and report, or 0 when no
    ''' row matches or the connection fails, since scanOption keeps its Short default.
    ''' </summary>
    Private Function GetScanOption(ByRef domainName As String, ByRef reportName As String, ByVal reserved As String) As Short
        Dim scanConnection As Object = Nothing
        Dim scanRecordset As Object = Nothing
        Dim scanOption As Short
        If BackEndDatabase = DatabaseKind.MDB Then
            scanConnection = CreateObject("ADODB.Connection")
            scanConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & CurrentPath("ARKInfo.src", True))
        Else
            OpenDBConnectionEx(scanConnection, "NTFSSecurityAuditor-" & My.Computer.Name)
        End If
        If scanConnection.State Then
            If BackEndDatabase = DatabaseKind.MDB Then
                scanRecordset = CreateObject("ADODB.Recordset")
                ' TaskName and domain are lower-cased on both sides. The report name value is
                ' quoted without LCase, so it matches only when the caller passes it in lower
                ' case.
                scanRecordset.Open("Select * from tblDomainScanOption Where lcase(TaskName) = " & LCase(Quotes(_taskName)) & " and lcase([Domain Name]) = " & Quotes(LCase(domainName)) & " and lcase([Report Name]) = " & Quotes(reportName), scanConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
            Else
                OpenRecordsetEx(scanConnection, scanRecordset, "Select * from " & "[Infot" & "blDomainScanOption]" & " Where LOWER(TaskName) = " & LCase(Quotes(_taskName)) & " and LOWER([Domain Name]) = " & Quotes(LCase(domainName)) & " and LOWER([Report Name]) = " & Quotes(reportName))
            End If
            If scanRecordset.State Then
                If Not scanRecordset.EOF Then
                    scanOption = scanRecordset("Scan Option").Value
                End If
                scanRecordset.Close()
            End If
            scanConnection.Close()
        End If
        ' The result is assigned before the objects are released. If an earlier call fails, the
        ' exception propagates, because this function has no handler.
        GetScanOption = scanOption
        scanRecordset = Nothing
        scanConnection = Nothing
    End Function
    ''' <summary>
    ''' Reads the task's scheduled reports ordered by Report Name and uses only the first row, so
    ''' the alphabetically first report decides what is written back.
    ''' </summary>
    Private Sub LoadScheduledReportSelections(ByRef taskName As String, ByRef reportName As String, Optional ByRef reportCategory As Object = Nothing, Optional ByRef usersListRequired As Object = Nothing, Optional ByRef sharesListRequired As Object = Nothing)
        Dim infoConnection As Object = Nothing
        Dim reportsManager As NTFSAuditorManager.Reports
        Dim reportRecordset As Object = Nothing
        Try
            If BackEndDatabase = DatabaseKind.MDB Then
                infoConnection = CreateObject("ADODB.Connection")
                infoConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & CurrentPath("ARKInfo.src", True))
            Else
                OpenDBConnectionEx(infoConnection, "NTFSSecurityAuditor-" & My.Computer.Name)
            End If
            If infoConnection.State Then
                If BackEndDatabase = DatabaseKind.MDB Then
                    reportRecordset = CreateObject("ADODB.Recordset")
                    reportRecordset.Open("Select [TaskName], [Report Name], [Export], [Export Path], [Export Format], [Print], [Printer] from [tblScheduledReports]" & " where taskname=" & Quotes(taskName) & " order by [Report Name]", infoConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
                Else
                    OpenRecordsetEx(infoConnection, reportRecordset, "Select [TaskName], [Report Name], [Export], [Export Path], [Export Format], [Print], [Printer] from " & "[Infot" & "blScheduledReports]" & " where taskname=" & Quotes(taskName) & " order by [Report Name]")
                End If

                If reportRecordset.State Then

                    If Not reportRecordset.EOF Then
                        reportsManager = New NTFSAuditorManager.Reports


                        ' The form's back-end and SQL Server settings are copied onto the shared
                        ' ADConnectionManager before any Reports lookup runs below.
                        ADConnectionManager.BackEndDatabase = BackEndDatabase
                        ADConnectionManager.SQLServerName = SQLServerName
                        ADConnectionManager.SQLServerUserName = SQLServerUserName
                        ADConnectionManager.SQLServerUserPassword = SQLServerUserPassword
                        ADConnectionManager.CurrentAuthMode = CurrentAuthMode
                        Dim category As BuiltinReportCategory

                        category = BuiltinReportCategory.BuiltinReportCategory_Unknown

                        category = reportsManager.GetReportCategoryIDForReport(reportRecordset("Report Name").Value)

                        ' IsNothing lets the caller leave out an optional output, and an omitted
                        ' output is never written.
                        If Not IsNothing(reportCategory) Then
                            reportCategory = category
                        End If

                        ' Unknown and domain-user-resource categories need no selection lists, so
                        ' both flags are forced to False without asking reportsManager.
                        If (category = BuiltinReportCategory.BuiltinReportCategory_Unknown) Or (category = BuiltinReportCategory.BuiltinReportCategory_DOMAIN_USER_RESOURCE_REPORTS) Then

                            If Not IsNothing(usersListRequired) Then
                                usersListRequired = False
                            End If
                            If Not IsNothing(sharesListRequired) Then
                                sharesListRequired = False

                            End If
                        Else

                            If Not IsNothing(usersListRequired) Then
                                ' The flag is set to False before the lookup. If
                                ' IsUsersListSelectionRequired throws, the caller is left with
                                ' False and the exception is logged by the Catch block.
                                usersListRequired = False
                                usersListRequired = reportsManager.IsUsersListSelectionRequired(reportRecordset("Report Name").Value)
                            End If
                            If Not IsNothing(sharesListRequired) Then
                                ' The same pre-set applies here: if the shares lookup throws, the
                                ' flag stays False.
                                sharesListRequired = False
                                sharesListRequired = reportsManager.IsSharesListSelectionRequired(reportRecordset("Report Name").Value)
                            End If

                        End If
                        reportsManager = Nothing
                    End If

                    reportRecordset.Close()
                End If
                infoConnection.Close()
            End If

        Catch ex As Exception
            ' Exceptions are logged rather than rethrown, so the caller sees whatever flags were
            ' already assigned.
            WriteToLogFile(ReportExportFolderPath("NTFSSecurityAuditorErrorLog.Log"), Err.Number, Err.Description, "Mglob", "GetScheduledReportUserAndShareListSelectionProperties", "")
        Finally
            ' The Finally block repeats the closes so that objects left open by an exception are
            ' released. Objects already closed are skipped by checking State.
            If Not reportRecordset Is Nothing Then
                If reportRecordset.State Then
                    reportRecordset.Close()
                End If
                reportRecordset = Nothing
            End If
            If infoConnection.State Then
                infoConnection.Close()
            End If
            infoConnection = Nothing
            reportsManager = Nothing
        End Try

    End Sub
End Class
