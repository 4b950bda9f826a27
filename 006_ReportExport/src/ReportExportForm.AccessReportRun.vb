' Runs one scheduled report job. It picks the sources named by the schedule or by stored criteria,
' records them in the report database, collects the report, and then exports, prints and mails it
' as the job settings ask. CollectAndExportReport does these steps in order and shares the form's
' _dataHandler, _dbRecordset, _connection and source counters with the helpers it calls. Rows for
' the task in tblReportConfig are deleted before new source rows go in, so the table holds only
' this run's sources. A failing statement jumps to a handler that shows the error and closes the
' open recordsets and connection.
Imports System.Drawing.Printing

Imports NTFSAuditorManager

Partial Friend Class ReportExportForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The sendMail and zipFlag parameters act as switches that are on only for "Y". The other mail
    ''' parameters are passed unchanged to SendPowerMail.
    ''' </summary>
    Private Sub CollectAndExportReport(ByVal sendMail As String, ByVal attachmentFormat As String, ByVal mailTo As String, ByVal mailFrom As String, ByVal mailSubject As String, ByVal mailBody As String, ByVal smtpServer As String, ByVal zipFlag As String)
        ' A failing statement ends the job before anything is exported or mailed.
        On Error GoTo ReportFailed

        Dim criteriaRequired, onlyDomainReport As Boolean
        Dim criteriaIndex As Int16
        Dim printerFound As Boolean
        Dim rsCriteria, rsDomains, conn, reportManager, rsSchedule, printer As Object
        Dim serverName, workText, sourceName, criteriaValue, selectedPrinter, reportFileName, reportQuery, criteriaPrefix As String
        Dim domainList(), criteriaList(), serverList() As Object

        ' ReDim to -1 gives zero-length arrays, so CollectReport receives empty lists rather than
        ' Nothing when no branch fills them.
        ReDim domainList(-1)
        ReDim serverList(-1)
        sourceName = ""
        selectedPrinter = ""
        reportQuery = ""

        Dim zipAttachment As Boolean

        If _printerName <> "" Then
            printerFound = False
            For Each printer In PrinterSettings.InstalledPrinters
                If printer = _printerName Then
                    selectedPrinter = printer
                    printerFound = True
                    Exit For
                End If
            Next

            ' If a printer name is configured but not installed, the job returns before touching
            ' any database and sets no status text.
            If printerFound = False Then
                Exit Sub
            End If
        End If

        With _dataHandler
            ' The grid columns are cleared so FillDGrid can rebuild them for this report.
            .GFrm.ReportGrid.ColumnCount = 0

            .GStr_Resource = "Reports"
            .CheckDb(".")

            conn = CreateObject("ADODB.Connection")
            ' This connection serves tblReportConfig and tblDomains, while the schedule and
            ' criteria are read through the form's _connection.
            conn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _dataHandler.DbName("Reports"))

            'To delete the already exists config values
            conn.Execute("Delete from tblReportConfig where TaskName = " & Quotes(_taskName))

            ' These run after the delete above, and the criteria are loaded before tblCriteria2 is
            ' read further down.
            CreateReportConfig()
            LoadReportCriteria()

            rsSchedule = CreateObject("ADODB.RecordSet")
            rsSchedule.CursorLocation = CursorLocation.adUseClient

            ' The task name is compared case-insensitively, and STab must equal the report name.
            rsSchedule.Open("Select * from tblSchedules Where lcase(TaskName)=" & Quotes(LCase(_taskName)) & " And  [STab]=" & Quotes(_dbRecordset("Report Name").value), _connection, CursorType.adOpenDynamic, LockType.adLockOptimistic)

            reportManager = New Reports
            reportManager.gobj_DataHandler = _dataHandler

            ' With no matching schedule row the source lists stay empty and no source rows are
            ' inserted, but collection, export and mail still run.
            If Not rsSchedule.EOF Then

                LblStatus.Text = "Collecting report settings..."

                Me.Refresh()
                'Create a dynamic tab name
                .GStr_Tab = "Reports-" & _dbRecordset("Report Name").value

                ' "All" takes every domain, "Selected" takes each schedule row, and any other
                ' value takes one server from the first schedule row.
                If rsSchedule("Option").value = "All" Then

                    'Initilise vals
                    _serverCount = 0
                    _domainCount = 0

                    onlyDomainReport = reportManager.IsOnlyDomainReport(_dbRecordset("Report Name").value)

                    Application.DoEvents()
                    ' The domain table is refreshed before it is read, and DoEvents keeps the form
                    ' responsive around the refresh.
                    RefreshDomainList(False)
                    Application.DoEvents()

                    'Coding for Domain
                    rsDomains = CreateObject("ADODB.Recordset")

                    'To set the cursor on the client side
                    rsDomains.CursorLocation = CursorLocation.adUseClient
                    rsDomains.Open("Select * from tblDomains", conn, CursorType.adOpenDynamic, LockType.adLockOptimistic)
                    rsDomains.Requery()

                    While Not rsDomains.EOF
                        ' _domainCount counts the domains, and each domain goes in at
                        ' count - 1. For example, the third domain is stored at index 2.
                        _domainCount = _domainCount + 1
                        ReDim Preserve domainList(_domainCount - 1)
                        domainList(_domainCount - 1) = rsDomains("Domain Name").value
                        'Insert the order of columns in tblReportConfig

                        conn.Execute("Insert into tblReportConfig (TaskName,ReportID,Detail1) values(" & Quotes(_taskName) & "," & Quotes(_dbRecordset("Report Name").value) & "," & Quotes(rsDomains("Domain Name").value) & ")")
                        rsDomains.MoveNext()
                    End While

                    rsDomains.Close()
                    rsDomains = Nothing
                Else

                    'Start Coding for selected tab
                    If rsSchedule("Option").value = "Selected" Then

                        'Initilise vals
                        _serverCount = 0
                        _domainCount = 0

                        While Not rsSchedule.EOF
                            ' A Src Name containing a backslash counts as a server, and anything
                            ' else counts as a domain. A null Src Name becomes "" here and is
                            ' taken as a domain.
                            If InStr(Nvl(rsSchedule("Src Name").value, ""), "\") <> 0 Then

                                _serverCount = _serverCount + 1
                                ReDim Preserve serverList(_serverCount - 1)
                                ' This keeps the text after the first backslash. For example,
                                ' "CORP\FS01" gives "FS01", which is stored as "\\FS01".
                                serverName = Mid(rsSchedule("Src Name").value, InStr(rsSchedule("Src Name").value, "\") + 1)
                                serverList(_serverCount - 1) = "\\" & serverName
                                'Insert the order of columns in tblReportConfig
                                conn.Execute("Insert into tblReportConfig (TaskName,ReportID,Detail1) values(" & Quotes(_taskName) & "," & Quotes(_dbRecordset("Report Name").value) & "," & Quotes(serverName) & ")")

                            Else

                                _domainCount = _domainCount + 1
                                ReDim Preserve domainList(_domainCount - 1)
                                domainList(_domainCount - 1) = rsSchedule("Src Name").value
                                ' sourceName keeps the last domain seen and later names the
                                ' exported and mailed file.
                                sourceName = rsSchedule("Src Name").value
                                'Insert the order of columns in tblReportConfig

                                conn.Execute("Insert into tblReportConfig (TaskName,ReportID,Detail1) values(" & Quotes(_taskName) & "," & Quotes(_dbRecordset("Report Name").value) & "," & Quotes(sourceName) & ")")

                            End If
                            rsSchedule.MoveNext()
                        End While

                    Else

                        'Initilise vals
                        _serverCount = 1
                        _domainCount = 0

                        ' ReDim domainList(0) leaves one empty slot while _domainCount stays 0.
                        ReDim serverList(_serverCount - 1)
                        ReDim domainList(_domainCount)
                        serverList(_serverCount - 1) = "\\" & rsSchedule("Src Name").value
                        conn.Execute("Insert into tblReportConfig (TaskName,ReportID,Detail1) values(" & Quotes(_taskName) & "," & Quotes(_dbRecordset("Report Name").value) & "," & Quotes(rsSchedule("Src Name").value) & ")")

                    End If
                End If
            End If

            'Create a dynamic tab name
            .GStr_Tab = "Reports-" & _dbRecordset("Report Name").value

            LblStatus.Text = "Collecting report..."

            Me.Refresh()

            'Set the criteria for a report
            criteriaRequired = reportManager.IsCriteriaRequiredToCollect(_dbRecordset("Report Name").value)

            ' On the criteria path each tblCriteria2 row gets its own source lists and its own
            ' CollectReport call.
            If criteriaRequired Then

                criteriaIndex = 0

                rsCriteria = CreateObject("ADODB.Recordset")
                rsCriteria.Open("Select Criteria2 from tblCriteria2 where TaskName =" & Quotes(_taskName) & " and ReportID = " & Quotes(_dbRecordset("Report Name").value), _connection, CursorType.adOpenDynamic, LockType.adLockOptimistic)

                While Not rsCriteria.EOF

                    ReDim criteriaList(0)

                    'Get left 2 characters in order to split between DSx and Svr
                    criteriaPrefix = Strings.Left(rsCriteria("Criteria2").value, 2)

                    'Catch the DS or S
                    If criteriaPrefix = ".." Then
                        criteriaValue = rsCriteria("Criteria2").value
                    Else
                        ' For "DSabc\xyz" the prefix is "DS" and InStr is 6, so the value becomes
                        ' "DSxyz". A ".." prefix keeps the whole value.
                        criteriaValue = criteriaPrefix & Mid(rsCriteria("Criteria2").value, InStr(rsCriteria("Criteria2").value, "\") + 1)
                    End If

                    criteriaList(0) = criteriaValue

                    ' The string "1" converts to a length of 1, so only the first character is
                    ' compared. A prefix starting with "." matches neither branch, and the lists
                    ' left by earlier rows or by the schedule are reused.
                    If Strings.Left(criteriaPrefix, "1") = "D" Then

                        'Initilise variables
                        _domainCount = 0
                        _serverCount = 0

                        ' For "DSabc\xyz" this takes 3 characters from position 3, giving "abc".
                        ' Without a backslash the length is -3, Mid raises an error and the
                        ' handler takes over.
                        sourceName = Mid(rsCriteria("Criteria2").value, 3, InStr(rsCriteria("Criteria2").value, "\") - 3)

                        sourceName = GetDomainControllerName(sourceName)

                        ' When a controller name comes back, the report runs against that server.
                        ' Otherwise it runs against the domain by name.
                        If Len(Trim(sourceName)) <> 0 Then

                            'Initilise variables
                            _serverCount = 1
                            _domainCount = 0

                            ReDim serverList(0)

                            serverList(0) = "\\" & sourceName

                            conn.Execute("Insert into tblReportConfig (TaskName,ReportID,Detail1) values(" & Quotes(_taskName) & "," & Quotes(_dbRecordset("Report Name").value) & "," & Quotes(sourceName) & ")")
                        Else

                            'Initilise variables
                            _domainCount = 1
                            _serverCount = 0

                            ReDim domainList(_domainCount)
                            domainList(0) = Mid(rsCriteria("Criteria2").value, 3, InStr(rsCriteria("Criteria2").value, "\") - 3)

                            conn.Execute("Insert into tblReportConfig (TaskName,ReportID,Detail1) values(" & Quotes(_taskName) & "," & Quotes(_dbRecordset("Report Name").value) & "," & Quotes(domainList(0)) & ")")

                        End If

                    ElseIf Strings.Left(criteriaPrefix, "1") = "S" Then

                        'Initilise variables
                        _domainCount = 0
                        _serverCount = 1

                        ReDim serverList(0)

                        serverList(0) = "\\" & Mid(rsCriteria("Criteria2").value, 3, InStr(rsCriteria("Criteria2").value, "\") - 3)

                        ' This strips the leading "\\", so "\\FS01" gives "FS01" for the config
                        ' row and file name.
                        sourceName = Mid(serverList(0), 3)

                        conn.Execute("Insert into tblReportConfig (TaskName,ReportID,Detail1) values(" & Quotes(_taskName) & "," & Quotes(_dbRecordset("Report Name").value) & "," & Quotes(sourceName) & ")")

                    End If

                    'For collecting report
                    Call CollectReport(reportManager, True, domainList, serverList, criteriaList)
                    ' The next row replaces criteriaList and, for D or S prefixes, the source
                    ' lists too.
                    rsCriteria.MoveNext()
                End While

                rsCriteria.Close()
                rsCriteria = Nothing

            Else

                'Collecting Reports
                Call CollectReport(reportManager, False, domainList, serverList, Nothing)
            End If

            ' On success the connection is closed here. On error the handler closes it.
            conn.Close()
            conn = Nothing

            ' The progress control advances once after collection and once after mailing.
            _progressControl.Increment()

            LblStatus.Text = "Exporting report..."

            Me.Refresh()

            ' The query is read after the collection calls and feeds the grid, the viewer and the
            ' mail.
            reportQuery = reportManager.Query
            _scheduleName = reportManager.GetGridHeader
            FillDGrid(.GGrid, reportQuery, .DbName("."), reportManager.GetGridHeader, False, True)

            .GStr_Tab = reportManager.GetReportName(_dbRecordset("Report Name").value)

            If _dbRecordset("Export").value = "Y" Then

                'Split report name from path
                If InStr(sourceName, "\") = 0 Then
                    ' sourceName stays empty unless a Selected domain row or a criteria row set
                    ' it, so the "All" and single-server paths pass an empty name. "CORP\FS01"
                    ' would give "FS01".
                    reportFileName = sourceName
                Else
                    reportFileName = Mid(sourceName, InStr(sourceName, "\") + 1)
                End If

                ' The row's Print value goes with selectedPrinter, which is empty when no printer
                ' name was configured.
                ShowReportViewerEX(.GStr_Tab, reportQuery, .DbName("."), .Gstr_ExportPath, .Gstr_ExportFormat, reportFileName, _dbRecordset("Print").value, selectedPrinter, _scheduleName, .GStr_Tab)

            End If

            ' This status is set even when no mail is sent.
            LblStatus.Text = "Emailing report..."

            If sendMail = "Y" Then

                'Split report name from path
                If InStr(sourceName, "\") = 0 Then
                    reportFileName = sourceName
                Else
                    reportFileName = Mid(sourceName, InStr(sourceName, "\") + 1)
                End If

                ' Only "Y" zips the attachment.
                If zipFlag = "Y" Then
                    zipAttachment = True
                Else
                    zipAttachment = False
                End If

                ' The attachment uses the same file name and query as the export above.
                Call SendPowerMail(.Gstr_ExportPath, mailTo, mailFrom, smtpServer, mailSubject, mailBody, attachmentFormat, zipAttachment, reportFileName, .GStr_Tab, reportQuery, .DbName("."), True, _scheduleName, False, Nothing)

            End If

            _progressControl.Increment()

            Me.Refresh()

            workText = ""

            reportManager = Nothing
            ' rsCriteria and rsDomains are already closed and set to Nothing by this point, and
            ' the success path ends at Exit Sub without reaching the cleanup.
            rsSchedule.Close()
            rsSchedule = Nothing

        End With

        Exit Sub

ReportFailed:
        ' The error is shown in the status line, then open recordsets and the connection
        ' are closed.
        LblStatus.Text = "Report failed: " & Err.Description
        ' Resume clears the error state and moves on to the cleanup.
        Resume ReportCleanup

ReportCleanup:
        ' Errors are ignored here, so a close that fails on one object does not stop the remaining
        ' closes.
        On Error Resume Next
        If rsCriteria IsNot Nothing Then rsCriteria.Close()
        If rsDomains IsNot Nothing Then rsDomains.Close()
        If rsSchedule IsNot Nothing Then rsSchedule.Close()
        If conn IsNot Nothing Then conn.Close()

    End Sub

End Class
