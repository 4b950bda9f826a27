' Runs one scheduled report for a scan profile and then hands the result to export, print and
' mail. The method first confirms the configured printer is installed and clears the task's rows
' in the report config table. It then builds the target lists and config rows, either from the
' profile's computer list or once per stored criteria row. Collection goes through a `Reports`
' manager object, and its query and grid header then feed the grid fill, the report viewer export
' and the mail step. The run shares state through form fields: `_serverCount` and `_domainCount`
' size the target arrays, `_taskName` and `_dbRecordset` identify the schedule, and `_dataHandler`
' carries the database names and export settings.
Partial Friend Class ReportExportForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Flags such as `Str_SendMail` and `ZipReport` count as set only when they equal "Y".
    ''' `ProfileName`, `ArgProfileType` and `ArgHostOption` choose which profile computer list is
    ''' prepared and read.
    ''' </summary>
    Private Sub ExecuteScheduledReport(ByVal Str_SendMail As String, ByVal AttachmentFormat As String, ByVal Toaddress As String, ByVal FromAddress As String, ByVal Subject As String, ByVal Body As String, ByVal SmtpServer As String, ByVal ZipReport As String, ByVal ProfileName As String, ByVal ArgProfileType As ScheduleHelpers.ProfileType2, ByVal ArgHostOption As ScheduleHelpers.HostInputOption)
        ' A failing statement stops the run and the error is written to the log file, so a failed
        ' open or query skips the collect, export and mail steps.
        On Error GoTo ErrHandler
        Dim IsCriteriaRequired As Boolean
        Dim CriteriaFlag As Short
        Dim PrinterExists As Boolean = False
        Dim rsCriteria As Object = Nothing
        Dim reportsConnection As Object = Nothing
        Dim reportManager As Object
        Dim rsTemp As Object = Nothing
        Dim varPrinter As Object
        Dim QuestionText As String
        Dim DomainName As String = ""
        Dim rsProfile As Object = Nothing
        Dim RstProfileList As Object = Nothing
        Dim CriteriaValue As String
        Dim PrinterName As String = ""
        Dim ReportSuffix As String
        Dim Query As String = ""
        Dim CriteriaPrefix As String
        Dim DomainList() As Object = {}
        Dim CriteriaItem() As Object
        Dim ComputerList() As Object = {}
        Dim HasHostConfig, HasDomainConfig As Boolean
        Dim IsSingleDomainLimit As Boolean = False

        ' An empty printer name skips this check entirely. A named printer must match an installed
        ' printer, or the method returns here before any database work and without writing to the
        ' log.
        If _printerName <> "" Then
            For Each varPrinter In Drawing.Printing.PrinterSettings.InstalledPrinters

                'Printer Name may not be found
                If varPrinter = _printerName Then

                    PrinterName = varPrinter
                    PrinterExists = True

                    Exit For

                End If

            Next

            If PrinterExists = False Then

                'Stop further execution as printer not exist
                Exit Sub

            End If

        End If

        Dim DataHandler As NTFSAuditorManager.DataHandler = _dataHandler
        ' Clears the grid's columns so that the later `FillDGrid` call builds them from this
        ' report's header.
        DataHandler.GFrm.ReportGrid.ColumnCount = 0
        DataHandler.GStr_Resource = ("Reports") 'the database type is not known yet, so the Reports resource is used for both MS Access and SQL
        ' MDB back ends open the Reports database through a Jet OLE DB connection, and SQL back
        ' ends use the shared helper. Either way `reportsConnection` receives the config inserts
        ' below.
        If BackEndDatabase = DatabaseKind.MDB Then
            DataHandler.CheckDb(".")
            reportsConnection = CreateObject("ADODB.Connection")
            reportsConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _dataHandler.DbName("Reports"))
        Else
            DataHandler.CheckScheduleSQLDB(".", _dataHandler.Gstr_TableTimeStamp)
            Call OpenDBConnectionEx(reportsConnection, _dataHandler.SingleSQLDbName("Reports"))
        End If
        ' Removing the task's earlier config rows first keeps a rerun of the same task from adding
        ' its targets a second time.
        reportsConnection.Execute("Delete from [" & _dataHandler.Gstr_TableTimeStamp & "tblReportConfig] where TaskName = " & Quotes(_taskName))

        CreateReportConfig()

        LoadReportCriteria()

        ' Finds the schedule row for this task and report, matching the task name
        ' case-insensitively through `lcase` or `LOWER`. If no row matches, the target-loading
        ' block below is skipped, but collection and export still run with empty target lists.
        If BackEndDatabase = DatabaseKind.MDB Then
            rsTemp = CreateObject("ADODB.RecordSet")
            rsTemp.CursorLocation = CursorLocation.adUseClient
            rsTemp.Open("Select * from tblSchedules Where lcase(TaskName)=" & Quotes(LCase(_taskName)) & " And  [STab]=" & Quotes(_dbRecordset("Report Name").value), _connection, CursorType.adOpenDynamic, LockType.adLockOptimistic)
        Else
            Call OpenRecordsetEx_WithLocation(_connection, rsTemp, "Select * from [InfotblSchedules] Where LOWER(TaskName)=" & Quotes(LCase(_taskName)) & " And  [STab]=" & Quotes(_dbRecordset("Report Name").value), ScheduleHelpers.CursorLocation.adUseClient)
        End If
        ' The manager gets the form's data handler, and the shared connection settings are copied
        ' onto `ADConnectionManager`. This lets collection reach the same back end and credentials
        ' as this form.
        reportManager = New NTFSAuditorManager.Reports()
        reportManager.gobj_DataHandler = _dataHandler
        NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = BackEndDatabase
        NTFSAuditorCommon.ADConnectionManager.SQLServerName = SQLServerName
        NTFSAuditorCommon.ADConnectionManager.SQLServerUserName = SQLServerUserName
        NTFSAuditorCommon.ADConnectionManager.SQLServerUserPassword = SQLServerUserPassword
        NTFSAuditorCommon.ADConnectionManager.CurrentAuthMode = CurrentAuthMode

        If Not rsTemp.EOF Then
            LblStatus.Text = "Collecting report settings..."
            Me.Refresh()
            DataHandler.GStr_Tab = "Reports-" & _dbRecordset("Report Name").value

            ' Both counters restart at zero because the arrays below are grown from them. Leftover
            ' counts would leave empty leading slots.
            _serverCount = 0

            _domainCount = 0
            ' Runs before `tblProfileComputerList` is read, with the Reports database name picked
            ' by back end in the same way as above.
            Call EnsureProfileComputerLists(IIf(BackEndDatabase = DatabaseKind.MDB, _dataHandler.DbName("Reports"), _dataHandler.SingleSQLDbName("Reports")), _dbRecordset("Report Name").value, ArgHostOption, ProfileName, ArgProfileType)
            HasHostConfig = False
            HasDomainConfig = False
            If BackEndDatabase = DatabaseKind.MDB Then
                RstProfileList = CreateObject("ADODB.Connection")
                rsProfile = CreateObject("ADODB.Recordset")
                ' `HasHostConfig` records whether the connection opened and `HasDomainConfig`
                ' whether the profile query opened. Rows are walked only when both succeed, and
                ' otherwise the target lists stay empty.
                HasHostConfig = OpenConnection(RstProfileList, _dataHandler.DbName("Reports"))
            Else
                HasHostConfig = OpenDBConnectionEx(RstProfileList, _dataHandler.SingleSQLDbName("Reports"))
            End If

            If HasHostConfig = True Then
                If BackEndDatabase = DatabaseKind.MDB Then
                    HasDomainConfig = OpenRecordSet(rsProfile, "SELECT * FROM [tblProfileComputerList] WHERE [Profile Name] = " & Quotes(ProfileName), RstProfileList, ScheduleHelpers.CursorType.adOpenForwardOnly, ScheduleHelpers.LockType.adLockReadOnly, ScheduleHelpers.CursorLocation.adUseServer)
                Else
                    HasDomainConfig = OpenRecordsetEx(RstProfileList, rsProfile, "SELECT * FROM [" & _dataHandler.Gstr_TableTimeStamp & "tblProfileComputerList] WHERE [Profile Name] = " & Quotes(ProfileName))
                End If
                If HasDomainConfig = True Then

                    Dim StrDomainNameAr As String = String.Empty

                    ' `List.Contains` compares strings exactly, so "Corp" and "CORP" would count
                    ' as two domains.
                    Dim CheckedDomainArray As New System.Collections.Generic.List(Of String)()

                    While Not rsProfile.EOF

                        If IsSingleDomainLimit = False Then

                            ' Host reports add one "\\host" entry per profile row, counted by
                            ' _serverCount. Domain-only reports add each domain once, counted by
                            ' _domainCount. Rows (A,d1),(B,d1),(C,d2) give three computers or two
                            ' domains.
                            If Not IsOnlyDomainReport(_dbRecordset("Report Name").value) Then
                                _serverCount = _serverCount + 1
                                ' Each row extends the array by one slot, keeping earlier entries,
                                ' so `ComputerList` always holds exactly `_serverCount` items.
                                ReDim Preserve ComputerList(_serverCount - 1)
                                ComputerList(_serverCount - 1) = "\\" & rsProfile("Host Name").Value
                                reportsConnection.Execute("Insert into [" & _dataHandler.Gstr_TableTimeStamp & "tblReportConfig] (TaskName,ReportID,Detail1) values(" & Quotes(_taskName) & "," & Quotes(_dbRecordset("Report Name").value) & "," & Quotes(rsProfile("Host Name").Value) & ")")
                            Else
                                If Not CheckedDomainArray.Contains(rsProfile("Domain Name").Value) Then
                                    CheckedDomainArray.Add(rsProfile("Domain Name").Value)
                                    _domainCount = _domainCount + 1
                                    ReDim Preserve DomainList(_domainCount - 1)
                                    DomainList(_domainCount - 1) = rsProfile("Domain Name").Value
                                    reportsConnection.Execute("Insert into [" & _dataHandler.Gstr_TableTimeStamp & "tblReportConfig] (TaskName,ReportID,Detail1) values(" & Quotes(_taskName) & "," & Quotes(_dbRecordset("Report Name").value) & "," & Quotes(rsProfile("Domain Name").Value) & ")")
                                End If
                            End If

                        Else

                            Call WriteToLogFile(ReportExportFolderPath("NTFSSecurityAuditorErrorLog.Log"), 0, "This evaluation version of NTFS Security Auditor generates reports for a single domain only. This version generates reports only for the " & Quotes(StrDomainNameAr) & " domain (based on the domain you had selected during the first run of the application", "Schedule", "CollectBuiltinReportDataForScanProfile", rsProfile("Domain Name").Value)

                        End If
                        ' Advances for every row, including rows that add nothing because their
                        ' domain was already listed.
                        rsProfile.MoveNext()
                    End While
                    rsProfile.Close()
                End If
                RstProfileList.Close()
            End If

        End If

        ' Set again here because the block above is skipped when no schedule row matched.
        DataHandler.GStr_Tab = "Reports-" & _dbRecordset("Report Name").value
        LblStatus.Text = "Collecting report..."
        Me.Refresh()
        ' The report name decides the path. Criteria reports are collected once per stored
        ' criteria row, and the rest are collected once from the profile-derived lists.
        IsCriteriaRequired = reportManager.IsCriteriaRequiredToCollect(_dbRecordset("Report Name").value)
        If IsCriteriaRequired = True Then
            CriteriaFlag = 0

            'collect the type of target computer criteria and the value by which the report will be generated
            If BackEndDatabase = DatabaseKind.MDB Then
                rsCriteria = CreateObject("ADODB.Recordset")
                rsCriteria.Open("Select Criteria2 from tblCriteria2 where TaskName =" & Quotes(_taskName) & " and ReportID = " & Quotes(_dbRecordset("Report Name").value), _connection, CursorType.adOpenDynamic, LockType.adLockOptimistic)
            Else
                Call OpenRecordsetEx_WithLocation(_connection, rsCriteria, "Select Criteria2 from [InfotblCriteria2] where TaskName =" & Quotes(_taskName) & " and ReportID = " & Quotes(_dbRecordset("Report Name").value), ScheduleHelpers.CursorLocation.adUseClient)
            End If

            ' Every criteria row resets the counters and rebuilds the target arrays without
            ' `Preserve`. Each `CollectReport` call therefore sees only that row's target, and
            ' `DomainName` keeps the last row's value for the export suffix.
            While Not rsCriteria.EOF
                CriteriaItem = New Object(0) {}
                ' Values starting with ".." are passed on whole. Other values keep their
                ' two-character prefix plus the text after the first backslash, so "S:host1\share"
                ' becomes "S:share".
                CriteriaPrefix = Microsoft.VisualBasic.Left(rsCriteria("Criteria2").value, 2)
                If CriteriaPrefix = ".." Then
                    CriteriaValue = rsCriteria("Criteria2").value
                Else
                    CriteriaValue = CriteriaPrefix & Mid(rsCriteria("Criteria2").value, InStr(rsCriteria("Criteria2").value, "\") + 1)
                End If

                CriteriaItem(0) = CriteriaValue

                If Microsoft.VisualBasic.Left(CriteriaPrefix, 1) = "D" Then 'for all domain selected
                    _domainCount = 0
                    _serverCount = 0
                    ' Takes the characters from position 3 up to the first backslash: in
                    ' "D:corp\x" `InStr` gives 7, so `Mid(...,3,4)` yields "corp". A value without
                    ' a backslash gives a negative length, which raises an error and jumps to the
                    ' handler.
                    DomainName = Mid(rsCriteria("Criteria2").value, 3, InStr(rsCriteria("Criteria2").value, "\") - 3)
                    DomainName = GetDomainControllerName(DomainName)

                    ' If a controller name comes back, the report targets that one computer. An
                    ' empty or blank result falls back to treating the text as a domain target.
                    If Len(Trim(DomainName)) <> 0 Then
                        _serverCount = 1
                        _domainCount = 0
                        ReDim ComputerList(0)
                        ComputerList(0) = "\\" & DomainName
                        reportsConnection.Execute("Insert into[" & _dataHandler.Gstr_TableTimeStamp & "tblReportConfig] (TaskName,ReportID,Detail1) values(" & Quotes(_taskName) & "," & Quotes(_dbRecordset("Report Name").value) & "," & Quotes(DomainName) & ")")

                    Else
                        _domainCount = 1
                        _serverCount = 0
                        ' `DomainList` is rebuilt here, so any domains left from the profile loop
                        ' or an earlier criteria row are dropped.
                        ReDim DomainList(_domainCount)
                        DomainList(0) = Mid(rsCriteria("Criteria2").value, 3, InStr(rsCriteria("Criteria2").value, "\") - 3)
                        reportsConnection.Execute("Insert into[" & _dataHandler.Gstr_TableTimeStamp & "tblReportConfig] (TaskName,ReportID,Detail1) values(" & Quotes(_taskName) & "," & Quotes(_dbRecordset("Report Name").value) & "," & Quotes(DomainList(0)) & ")")
                    End If

                ElseIf Microsoft.VisualBasic.Left(CriteriaPrefix, 1) = "S" Then ' particular domain selected

                    _domainCount = 0
                    _serverCount = 1
                    ReDim ComputerList(0)
                    ' For "S:host1\share" this yields "\\host1", and the next line strips the two
                    ' backslashes so `DomainName` is "host1". That name goes into the config row
                    ' and later into the file suffix.
                    ComputerList(0) = "\\" & Mid(rsCriteria("Criteria2").value, 3, InStr(rsCriteria("Criteria2").value, "\") - 3)
                    DomainName = Mid(CStr(ComputerList(0)), 3)
                    reportsConnection.Execute("Insert into[" & _dataHandler.Gstr_TableTimeStamp & "tblReportConfig] (TaskName,ReportID,Detail1) values(" & Quotes(_taskName) & "," & Quotes(_dbRecordset("Report Name").value) & "," & Quotes(DomainName) & ")")
                End If

                ' `True` tells the collector that `CriteriaItem` holds this row's single criteria
                ' value.
                Call CollectReport(reportManager, True, DomainList, ComputerList, CriteriaItem)

                rsCriteria.MoveNext()
            End While

            rsCriteria.Close()

            rsCriteria = Nothing
        Else

            ' Non-criteria reports pass whatever the profile loop built, which may be empty arrays
            ' when the schedule or profile rows were not found.
            Call CollectReport(reportManager, False, DomainList, ComputerList, Nothing)
        End If
        reportsConnection.Close()
        reportsConnection = Nothing
        ' The progress control advances once after collection and once more after export and mail.
        _progressControl.Increment()

        LblStatus.Text = "Exporting report..."

        Me.Refresh()

        ' The query and header are read only after collection, so the grid shows the data just
        ' gathered.
        Query = reportManager.Query
        _scheduleName = reportManager.GetGridHeader
        FillDGrid(DataHandler.GGrid, Query, IIf(BackEndDatabase = DatabaseKind.MDB, DataHandler.DbName("."), DataHandler.SingleSQLDbName(".")), reportManager.GetGridHeader, False, True)

        ' `GStr_Tab` switches from the internal "Reports-" key to the manager's report name, and
        ' that name is what the export and mail steps receive.
        DataHandler.GStr_Tab = reportManager.GetReportName(_dbRecordset("Report Name").value)

        If _dbRecordset("Export").value = "Y" Then
            ' The suffix is the text after the first backslash, so "CORP\dc1" gives "dc1" and a
            ' plain name is used as is. For profile-only runs `DomainName` is still "", so the
            ' suffix is empty.
            If InStr(DomainName, "\") = 0 Then
                ReportSuffix = DomainName
            Else
                ReportSuffix = Mid(DomainName, InStr(DomainName, "\") + 1)
            End If

            Dim strDbNameExport As String = String.Empty
            If BackEndDatabase = DatabaseKind.MDB Then
                strDbNameExport = DataHandler.DbName(".")
            Else
                strDbNameExport = DataHandler.SingleSQLDbName(".")
            End If

            ShowReportViewerEX(DataHandler.GStr_Tab, Query, strDbNameExport, DataHandler.Gstr_ExportPath, DataHandler.Gstr_ExportFormat, ReportSuffix, _dbRecordset("Print").value, PrinterName, _scheduleName, DataHandler.GStr_Tab)
        End If
        ' The status text changes even when mail is not requested.
        LblStatus.Text = "Emailing report..."
        If Str_SendMail = "Y" Then
            If InStr(DomainName, "\") = 0 Then
                ReportSuffix = DomainName
            Else
                ReportSuffix = Mid(DomainName, InStr(DomainName, "\") + 1)
            End If

            Dim blnZipReport As Boolean

            ' Any value other than "Y", including empty, sends the attachment unzipped.
            If ZipReport = "Y" Then
                blnZipReport = True
            Else
                blnZipReport = False
            End If

            Dim strDbNameMail As String = String.Empty
            If BackEndDatabase = DatabaseKind.MDB Then
                strDbNameMail = DataHandler.DbName(".")
            Else
                strDbNameMail = DataHandler.SingleSQLDbName(".")
            End If
            Call SendPowerMail(DataHandler.Gstr_ExportPath, Toaddress, FromAddress, SmtpServer, Subject, Body, AttachmentFormat, blnZipReport, ReportSuffix, DataHandler.GStr_Tab, Query, strDbNameMail, True, _scheduleName, False, Nothing)
        End If
        _progressControl.Increment()

        Me.Refresh()

        QuestionText = ""
        reportManager = Nothing

        rsTemp.Close()
        rsTemp = Nothing

        DataHandler = Nothing
        Exit Sub
ErrHandler:
        ' The error's description is logged with the task name under the "Schedule" category, and
        ' the method then ends without retrying.
        Call WriteToLogFile(ReportExportFolderPath("NTFSSecurityAuditorErrorLog.Log"), 0, Err.Description, "Schedule", "ExecuteScheduledReport", _taskName)
    End Sub

End Class
