' Runs one scheduled report task from start to finish. It picks the configured printer and
' rebuilds this task's rows in tblReportConfig. It turns either the schedule's source names or
' each saved criterion into server and local-source lists, and collects the report with them. It
' then fills the grid from the report's query and may export, print and mail the result. The form
' fields _taskName, _printerName, _dbRecordset and _connection supply the inputs. Writes to the
' config table go through conn, which is opened here, while schedules and criteria are read
' through _connection.
Imports Microsoft.Win32
Imports System.GC
Imports System.Security.Principal
Imports NTFSAuditorManager
Imports NTFSAuditorCommon.ADConnectionManager
Imports System.DirectoryServices
Imports System.xml

Partial Friend Class ReportExportForm
    Inherits System.Windows.Forms.Form

#Region "Methods"
    ''' <summary>
    ''' Works only through side effects. sendMail and zipFlag act as flags only when they equal "Y".
    ''' The mail parameters are passed unchanged to SendPowerMail.
    ''' </summary>
    Private Sub RunReportExport(ByVal sendMail As String, ByVal attachmentFormat As String, ByVal mailTo As String, ByVal mailFrom As String, ByVal mailSubject As String, ByVal mailBody As String, ByVal smtpServer As String, ByVal zipFlag As String)
        ' A failing statement ends the report, skipping the steps after it (export, mail), and the
        ' error is written to the log file.
        On Error GoTo ErrHandler
        Dim criteriaRequired As Boolean
        Dim printerFound As Boolean
        Dim rsCriteria As Object, conn As Object, report As Object, rsSchedule As Object, printer As Object
        Dim serverName As String, sourceName As String, criteria As String, selectedPrinter As String
        Dim displayName As String, query As String, criteriaPrefix As String, reportDbName As String
        Dim localSources() As Object, criteriaList() As Object, servers() As Object
        ReDim localSources(-1)
        ReDim servers(-1)
        sourceName = ""
        rsSchedule = Nothing
        conn = Nothing
        rsCriteria = Nothing
        selectedPrinter = ""
        query = ""

        ' If a printer name is configured but is not installed, the run stops here with no log
        ' entry. An empty _printerName leaves selectedPrinter as "", which is then passed on to
        ' the viewer.
        If _printerName <> "" Then
            printerFound = False
            For Each printer In System.Drawing.Printing.PrinterSettings.InstalledPrinters
                If printer = _printerName Then
                    selectedPrinter = printer
                    printerFound = True
                    Exit For
                End If
            Next
            If printerFound = False Then Exit Sub
        End If

        With _dataHandler
            ' Clears the grid's columns so that FillDGrid later builds only this report's header.
            .GFrm.ReportGrid.ColumnCount = 0
            .GStr_Resource = "Reports"
            ' The MDB back end is the Jet database file. Any other value means SQL Server, where
            ' table names carry the Gstr_TableTimeStamp prefix.
            If BackEndDatabase = DatabaseKind.MDB Then
                .CheckDb(".")
                conn = CreateObject("ADODB.Connection")
                conn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _dataHandler.DbName("Reports"))
            Else
                .CheckScheduleSQLDB(".", _dataHandler.Gstr_TableTimeStamp)
                OpenDBConnectionEx(conn, _dataHandler.SingleSQLDbName("Reports"))
            End If
            ' Deletes this task's rows before new ones are inserted, so rows from an earlier run
            ' of the same task do not stay beside the new ones.
            conn.Execute("Delete from [" & _dataHandler.Gstr_TableTimeStamp & "tblReportConfig] where TaskName = " & Quotes(_taskName))
            CreateReportConfig()
            LoadReportCriteria()
            If BackEndDatabase = DatabaseKind.MDB Then
                rsSchedule = CreateObject("ADODB.RecordSet")
                rsSchedule.CursorLocation = CursorLocation.adUseClient
                ' Lowercases both sides so the task name matches case-insensitively. STab must
                ' match the report name from _dbRecordset.
                rsSchedule.Open("Select * from tblSchedules Where lcase(TaskName)=" & Quotes(LCase(_taskName)) & _
                            " And  [STab]=" & Quotes(_dbRecordset("Report Name").value), _connection, CursorType.adOpenDynamic, LockType.adLockOptimistic)
            Else
                OpenRecordsetEx_WithLocation(_connection, rsSchedule, "Select * from [InfotblSchedules] Where LOWER(TaskName)=" & Quotes(LCase(_taskName)) & _
                            " And  [STab]=" & Quotes(_dbRecordset("Report Name").value), CursorLocation.adUseClient)
            End If
            report = New Reports
            report.gobj_DataHandler = _dataHandler
            ' Copies the ScheduleHelpers back-end and login settings into the shared
            ' ADConnectionManager properties, so both hold the same values.
            NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = ScheduleHelpers.BackEndDatabase
            NTFSAuditorCommon.ADConnectionManager.SQLServerName = ScheduleHelpers.SQLServerName
            NTFSAuditorCommon.ADConnectionManager.SQLServerUserName = ScheduleHelpers.SQLServerUserName
            NTFSAuditorCommon.ADConnectionManager.SQLServerUserPassword = ScheduleHelpers.SQLServerUserPassword
            NTFSAuditorCommon.ADConnectionManager.CurrentAuthMode = ScheduleHelpers.CurrentAuthMode
            ' When no schedule rows match, servers and localSources stay the empty arrays created
            ' by ReDim(-1), and no config rows are inserted.
            If Not rsSchedule.EOF Then
                LblStatus.Text = "Collecting report settings..."
                Refresh()
                .GStr_Tab = "Reports-" & _dbRecordset("Report Name").value
                _serverCount = 0
                _domainCount = 0
                Do While Not rsSchedule.EOF
                    ' A source containing a backslash is a server, and only the text after the
                    ' first backslash is kept. For example, "CORP\FS01" gives serverName "FS01"
                    ' and the servers entry "\\FS01". Any other name goes into localSources
                    ' unchanged, and sourceName keeps only the last such name for the display
                    ' name.
                    If InStr(Nvl(rsSchedule("Src Name").value, ""), "\") <> 0 Then
                        ' _serverCount counts servers and _domainCount counts local sources. Each one
                        ' is also the length of its array.
                        _serverCount = _serverCount + 1
                        ReDim Preserve servers(_serverCount - 1)
                        serverName = Mid(rsSchedule("Src Name").value, InStr(rsSchedule("Src Name").value, "\") + 1)
                        servers(_serverCount - 1) = "\\" & serverName
                        conn.Execute("Insert into [" & _dataHandler.Gstr_TableTimeStamp & "tblReportConfig] (TaskName,ReportID,Detail1) " & _
                                      "values(" & Quotes(_taskName) & "," & Quotes(_dbRecordset("Report Name").value) & "," & Quotes(serverName) & ")")
                    Else
                        _domainCount = _domainCount + 1
                        ReDim Preserve localSources(_domainCount - 1)
                        localSources(_domainCount - 1) = rsSchedule("Src Name").value
                        sourceName = rsSchedule("Src Name").value
                        conn.Execute("Insert into [" & _dataHandler.Gstr_TableTimeStamp & "tblReportConfig] (TaskName,ReportID,Detail1) " & _
                                    "values(" & Quotes(_taskName) & "," & Quotes(_dbRecordset("Report Name").value) & "," & Quotes(sourceName) & ")")
                    End If
                    rsSchedule.MoveNext()
                Loop
            End If
            .GStr_Tab = "Reports-" & _dbRecordset("Report Name").value
            LblStatus.Text = "Collecting report..."
            Refresh()
            ' This decides whether the report is collected once with the schedule's lists or once
            ' for each saved criterion.
            criteriaRequired = report.IsCriteriaRequiredToCollect(_dbRecordset("Report Name").value)
            If criteriaRequired Then
                If BackEndDatabase = DatabaseKind.MDB Then
                    rsCriteria = CreateObject("ADODB.Recordset")
                    rsCriteria.Open("Select Criteria2 from [tblCriteria2] where TaskName =" & Quotes(_taskName) _
                    & " and ReportID = " & Quotes(_dbRecordset("Report Name").value), _connection, CursorType.adOpenDynamic, LockType.adLockOptimistic)
                Else
                    OpenRecordsetEx_WithLocation(_connection, rsCriteria, "Select Criteria2 from [InfotblCriteria2] where TaskName =" & Quotes(_taskName) _
                        & " and ReportID = " & Quotes(_dbRecordset("Report Name").value), CursorLocation.adUseClient)
                End If
                ' State 0 is the ADO closed state, so a recordset that is closed or was never
                ' opened ends the loop. Each criterion row leads to its own CollectReport call.
                Do While rsCriteria IsNot Nothing AndAlso rsCriteria.State <> 0 AndAlso Not rsCriteria.EOF
                    ReDim criteriaList(0)
                    ' A Criteria2 value starts with a two-character prefix. ".." keeps the value
                    ' whole. Otherwise the prefix is joined to the text after the first backslash,
                    ' so "SXFS01\Data" becomes "SXData".
                    criteriaPrefix = Microsoft.VisualBasic.Left(rsCriteria("Criteria2").value, 2)
                    If criteriaPrefix = ".." Then
                        criteria = rsCriteria("Criteria2").value
                    Else
                        criteria = criteriaPrefix & Mid(rsCriteria("Criteria2").value, InStr(rsCriteria("Criteria2").value, "\") + 1)
                    End If
                    criteriaList(0) = criteria
                    ' For a "D" prefix, the text between the prefix and the first backslash is a
                    ' domain: "DXCORP\Data" gives "CORP". Each criterion resets both counts, so it
                    ' replaces the lists set by the schedule rows.
                    If Microsoft.VisualBasic.Left(criteriaPrefix, 1) = "D" Then
                        _domainCount = 0
                        _serverCount = 0
                        sourceName = Mid(rsCriteria("Criteria2").value, 3, InStr(rsCriteria("Criteria2").value, "\") - 3)
                        ' If the domain resolves to a non-blank controller name, the report runs
                        ' against that single server. Otherwise the domain name itself becomes the
                        ' only local source.
                        sourceName = GetDomainControllerName(sourceName)
                        If Len(Trim(sourceName)) <> 0 Then
                            _serverCount = 1
                            _domainCount = 0
                            ReDim servers(0)
                            servers(0) = "\\" & sourceName
                            conn.Execute("Insert into [" & _dataHandler.Gstr_TableTimeStamp & "tblReportConfig] (TaskName,ReportID,Detail1) " & _
                                    "values(" & Quotes(_taskName) & "," & Quotes(_dbRecordset("Report Name").value) & "," & Quotes(sourceName) & ")")
                        Else
                            _domainCount = 1
                            _serverCount = 0
                            ReDim localSources(_domainCount)
                            localSources(0) = Mid(rsCriteria("Criteria2").value, 3, InStr(rsCriteria("Criteria2").value, "\") - 3)
                            conn.Execute("Insert into [" & _dataHandler.Gstr_TableTimeStamp & "tblReportConfig] (TaskName,ReportID,Detail1) " & _
                                        "values(" & Quotes(_taskName) & "," & Quotes(_dbRecordset("Report Name").value) & "," & Quotes(localSources(0)) & ")")
                        End If
                    ElseIf Microsoft.VisualBasic.Left(criteriaPrefix, 1) = "S" Then
                        ' For an "S" prefix, the same middle text is a server. For example,
                        ' "SXFS01\Data" gives servers(0) "\\FS01", and Mid(…,3) strips the leading
                        ' backslashes to give sourceName "FS01". Any other first letter, including
                        ' "..", leaves the lists as the schedule or the previous criterion set
                        ' them.
                        _domainCount = 0
                        _serverCount = 1
                        ReDim servers(0)
                        servers(0) = "\\" & Mid(rsCriteria("Criteria2").value, 3, InStr(rsCriteria("Criteria2").value, "\") - 3)
                        sourceName = Mid(servers(0), 3)
                        conn.Execute("Insert into [" & _dataHandler.Gstr_TableTimeStamp & "tblReportConfig] (TaskName,ReportID,Detail1) " & _
                                    "values(" & Quotes(_taskName) & "," & Quotes(_dbRecordset("Report Name").value) & "," & Quotes(sourceName) & ")")
                    End If
                    ' criteriaList always holds exactly one criterion for each call.
                    CollectReport(report, True, localSources, servers, criteriaList)
                    rsCriteria.MoveNext()
                Loop

                rsCriteria.Close()
                rsCriteria = Nothing
            Else
                CollectReport(report, False, localSources, servers, Nothing)
            End If
            ' conn is closed before export and mail, so only _connection is still open for the
            ' steps below.
            conn.Close()
            conn = Nothing
            ' The progress control moves one step after collection and one more after the mail
            ' step.
            _progressControl.Increment()
            LblStatus.Text = "Exporting report..."
            Refresh()
            query = report.Query
            ' The grid header is also stored in _scheduleName and passed to both the viewer and
            ' the mail.
            _scheduleName = report.GetGridHeader
            ' IIf evaluates both arguments, so DbName(".") and SingleSQLDbName(".") are both
            ' called whichever back end is in use.
            FillDGrid(.GGrid, query, IIf(BackEndDatabase = DatabaseKind.MDB, .DbName("."), .SingleSQLDbName(".")), report.GetGridHeader(), False, True)
            .GStr_Tab = report.GetReportName(_dbRecordset("Report Name").value)

            ' Export runs only when the report row's Export column is "Y". The row's Print value
            ' and the selected printer are passed to the viewer along with the export path and
            ' format.
            If _dbRecordset("Export").value = "Y" Then
                ' displayName is the text after the first backslash in sourceName. When no local
                ' source or criterion set sourceName, it stays "".
                If InStr(sourceName, "\") = 0 Then
                    displayName = sourceName
                Else
                    displayName = Mid(sourceName, InStr(sourceName, "\") + 1)
                End If
                reportDbName = String.Empty
                If BackEndDatabase = DatabaseKind.MDB Then
                    reportDbName = .DbName(".")
                Else
                    reportDbName = .SingleSQLDbName(".")
                End If
                ShowReportViewerEX(.GStr_Tab, query, reportDbName, .Gstr_ExportPath,
                .Gstr_ExportFormat, displayName, _dbRecordset("Print").value, selectedPrinter, _scheduleName, .GStr_Tab)
            End If
            ' The status text changes even when no mail is sent.
            LblStatus.Text = "Emailing report..."
            If sendMail = "Y" Then
                If InStr(sourceName, "\") = 0 Then
                    displayName = sourceName
                Else
                    displayName = Mid(sourceName, InStr(sourceName, "\") + 1)
                End If
                Dim zipAttachment As Boolean
                If zipFlag = "Y" Then
                    zipAttachment = True
                Else
                    zipAttachment = False
                End If
                Dim mailDbName As String
                mailDbName = String.Empty
                If BackEndDatabase = DatabaseKind.MDB Then
                    mailDbName = .DbName(".")
                Else
                    mailDbName = .SingleSQLDbName(".")
                End If
                ' The mail uses the same query, tab name and header as the export above, so it
                ' sends the report that was just collected.
                SendPowerMail(.Gstr_ExportPath, mailTo, mailFrom, smtpServer, mailSubject, mailBody, attachmentFormat, zipAttachment, displayName, _
                           .GStr_Tab, query, mailDbName, True, _scheduleName, False, Nothing)
            End If
            _progressControl.Increment()
            Refresh()
            report = Nothing
            ' The schedule recordset is closed only on this path. An error jumps past it to the
            ' handler.
            rsSchedule.Close()
            rsSchedule = Nothing
        End With
        Exit Sub
ErrHandler:
        ' The handler logs the error number and description with the task name and does not raise
        ' it again, so the caller sees a normal return.
        WriteToLogFile(ReportExportFolderPath("NTFSSecurityAuditorErrorLog.Log"), Err.Number, Err.Description, "Schedule", "RunReportExport", _taskName)
    End Sub
#End Region
End Class
