' Runs a scheduled report task with no user input. When the form is first activated or shown, it
' reads the task's rows, builds a non-interactive data handler bound to this form and its grid,
' and runs one export routine chosen by task type and report category; then it logs the end and
' closes the form. ExportSchedule works through each scheduled source for one task and tab: it
' collects data with a collector chosen by resource type, fills the grid, then exports, prints or
' emails the report. PrintReport sends a grid to a late-bound printing component. The backend kind
' in ScheduleHelpers chooses between MDB table names and SQL Server table names in every query.
Option Strict Off
Option Explicit On

Imports System.Drawing.Printing
Imports Microsoft.VisualBasic.Compatibility
Imports VB = Microsoft.VisualBasic
Partial Friend Class ReportExportForm
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Every yes/no argument counts as set only when it equals "Y". Under On Error Resume Next a
	''' failing step is skipped and the loop carries on with the next statement. So a failed
	''' collection still goes on to export and email, using whatever the collector's query returns.
	''' </summary>
	Private Sub ExportSchedule(ByRef taskName As String, ByRef tabName As String, ByRef exportFlag As String, ByRef exportFormat As String, ByRef printFlag As String, ByRef printerName As String, ByRef resourceType As String, ByRef reportCategory As String, ByRef dbName As String, ByVal emailFlag As String, ByVal attachmentFormat As String, ByVal mailTo As String, ByVal mailFrom As String, ByVal mailSubject As String, ByVal mailBody As String, ByVal smtpServer As String, ByVal zipFlag As String)
		'**************************************************************************************************
		'   Name         : ExportSchedule
		'   Description  : Report Export Function
		'**************************************************************************************************
		On Error Resume Next
        Dim reportObject, collector, recordset, printer As Object
        Dim errorText, collectMessage, sourceName, targetName, fileTitle, sourceLabel, extraText As String
		Dim domainOption As Short
		Dim collected, printerFound As Boolean
		errorText = String.Empty
		collectMessage = String.Empty
		recordset = Nothing
		sourceName = String.Empty
		targetName = String.Empty
		fileTitle = String.Empty
		sourceLabel = String.Empty
		extraText = String.Empty
		' An empty printer name skips this check. A name that is not among the installed printers
		' ends the method before any collection runs.
		If printerName <> "" Then
			printerFound = False
            For Each printer In PrinterSettings.InstalledPrinters
                If printer = printerName Then
                    printerFound = True
                    Exit For
                End If
            Next printer
			If Not printerFound Then
				Exit Sub
			End If
		End If
        With _dataHandler
            ' The grid columns are cleared here so that each run builds its columns again from its
            ' own query.
            .GFrm.ReportGrid.ColumnCount = 0
            If ScheduleHelpers.BackEndDatabase = DatabaseKind.MDB Then
                recordset = CreateObject("ADODB.RecordSet")
                recordset.CursorLocation = CursorLocation.adUseClient
                recordset.Open("Select * from tblSchedules Where lcase(TaskName)=" & Quotes(LCase(taskName)) & " And  [STab]=" & Quotes(tabName), _connection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
            Else
                OpenRecordsetEx_WithLocation(_connection, recordset, "Select * from [InfotblSchedules] Where LOWER(TaskName)=" & Quotes(LCase(taskName)) & " And  [STab]=" & Quotes(tabName), CursorLocation.adUseClient)
            End If
            ' A failed open leaves the recordset Nothing or closed, because errors are suppressed
            ' above. In that case the method ends quietly.
            If recordset Is Nothing OrElse recordset.State = 0 Then
                Exit Sub
            End If
            ' Each schedule row is one source. It goes through collect, grid fill, export and
            ' email, and advances the progress control twice.
            Do While (Not recordset.EOF)
                LblStatus.Text = "Collecting..."
                .GStr_Resource = resourceType
                sourceName = recordset("Src Name").Value
                ' A name with no backslash is a domain only, and no host domain is kept.
                If InStr(sourceName, "\") = 0 Then
                    .GStr_Domain = sourceName
                    .GStr_Host = ""
                    _hostDomain = ""
                Else
                    ' The host is everything after the first backslash. The host domain drops the
                    ' first character and ends before that backslash, so "XDOM\PC1" gives host
                    ' "PC1" and domain "DOM".
                    .GStr_Host = Mid(sourceName, InStr(sourceName, "\") + 1)
                    ' Index 0 is dropped before the cut is taken. A backslash in the first
                    ' position would give a negative length, so that step fails and is skipped.
                    _hostDomain = sourceName.Substring(1).Substring(0, sourceName.IndexOf("\") - 1)
                    ' Only "Users" reports scope by that host domain; other types clear the
                    ' domain so the host is used.
                    If resourceType = "Users" Then
                        .GStr_Domain = _hostDomain
                    Else
                        .GStr_Domain = ""
                    End If
                End If
                If ScheduleHelpers.BackEndDatabase = DatabaseKind.MDB Then
                    ' The database check uses the data handler's state, and on SQL Server also its
                    ' table timestamp. It runs before the collector is made.
                    .CheckDb(".")
                Else
                    .CheckScheduleSQLDB(".", .Gstr_TableTimeStamp)
                End If
                If resourceType = "Users and Groups" Then
                    collector = CreateObjectForARKManager("User")
                ElseIf resourceType = "Shares and Resources" Then
                    collector = CreateObjectForARKManager("Resource")
                Else
                    ' For other types the last character is removed to get the collector name, so
                    ' "Domains" asks for "Domain".
                    collector = CreateObjectForARKManager(VB.Left(resourceType, Len(resourceType) - 1))
                End If
                collector.gobj_DataHandler = _dataHandler
                ' These settings are copied from ScheduleHelpers again for every row, just before
                ' Collect runs.
                NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = ScheduleHelpers.BackEndDatabase
                NTFSAuditorCommon.ADConnectionManager.SQLServerName = ScheduleHelpers.SQLServerName
                NTFSAuditorCommon.ADConnectionManager.SQLServerUserName = ScheduleHelpers.SQLServerUserName
                NTFSAuditorCommon.ADConnectionManager.SQLServerUserPassword = ScheduleHelpers.SQLServerUserPassword
                NTFSAuditorCommon.ADConnectionManager.CurrentAuthMode = ScheduleHelpers.CurrentAuthMode
                If .GStr_Resource = "Events" Then
                    collected = collector.Collect(collectMessage, False, "")
                ElseIf ((.GStr_Resource = "Domains") And ((.GStr_Tab = "Domains-Summary") Or (.GStr_Tab = "Domains-Shares") Or (.GStr_Tab = "Domains-Applications"))) Then
                    domainOption = 0
                    domainOption = GetScanOption(.GStr_Domain, .GStr_Tab, _taskName)
                    If ScheduleHelpers.BackEndDatabase = DatabaseKind.MDB Then
                        ' With option 1, the stored hosts list for this domain is deleted and then
                        ' saved again before collecting, so the scan works from a fresh list.
                        If domainOption = 1 Then
                            Zap("tblDomainSummaryHostsList", .DbName(.GStr_Resource), "lcase([Domain Name]) = " & Quotes(LCase(.GStr_Domain)))
                            SaveDomainSummaryHosts(.GStr_Domain, .GStr_Resource)
                        End If
                    Else
                        If domainOption = 1 Then
                            ' On SQL Server the table name is the handler's timestamp followed
                            ' directly by tblDomainSummaryHostsList, wrapped in brackets.
                            ZapSQLTable("[" & .Gstr_TableTimeStamp & "" & "tblDomainSummaryHostsList]", .SingleSQLDbName(.GStr_Resource), "LOWER([Domain Name]) = " & Quotes(LCase(.GStr_Domain)))
                            SaveDomainSummaryHosts(.GStr_Domain, .GStr_Resource)
                        End If
                    End If
                    collected = collector.Collect("", "", collectMessage, False, domainOption)
                ElseIf .GStr_Resource = "EnvironmentInfos" Then
                    domainOption = 0
                    domainOption = GetScanOption(.GStr_Domain, .GStr_Tab, _taskName)
                    If domainOption = 1 Then
                        If ScheduleHelpers.BackEndDatabase = DatabaseKind.MDB Then
                            Zap("tblDomainSummaryHostsList", .DbName(.GStr_Resource), "lcase([Domain Name]) = " & Quotes(LCase(.GStr_Domain)))
                        Else
                            ZapSQLTable("[" & .Gstr_TableTimeStamp & "" & "tblDomainSummaryHostsList]", .SingleSQLDbName(.GStr_Resource), "LOWER([Domain Name]) = " & Quotes(LCase(.GStr_Domain)))
                        End If
                        SaveDomainSummaryHosts(.GStr_Domain, .GStr_Resource)
                    End If
                    ' The connection object and the connect-as user and password are cleared
                    ' before environment collection, so the collector does not use the ones set on
                    ' it before.
                    collector.ConnectionMGRObject = Nothing
                    collector.ConnectAsUserName = Nothing
                    collector.ConnectAsUserPassword = Nothing
                    collected = collector.Collect(collectMessage, False, 0, domainOption)
                Else
                    collected = collector.Collect(collectMessage, False)
                End If
                _progressControl.Increment()
                LblStatus.Text = "Exporting..."
                ' The grid is filled only after a successful collection. Export and email below do
                ' not depend on this result.
                If collected Then
                    Call Me.FillDGrid(.GGrid, collector.DefaultQuery, dbName, "", False, True)
                End If
                If exportFlag = "Y" Then
                    If resourceType <> "Users" Then
                        ' Example: source "XDOM\PC1" with a non-Users type clears the domain, so
                        ' the target is "PC1". The host domain is "DOM", and the title becomes
                        ' "PC1 (DOM)-" followed by the file name. Source "CORP" gives the target
                        ' "CORP" and the title "CORP-" followed by the file name.
                        targetName = IIf(Len(.GStr_Domain) <> 0, .GStr_Domain, .GStr_Host)
                    Else
                        ' For "Users" the target is always the host. A source with no backslash
                        ' has an empty host, so the title starts with "-".
                        targetName = .GStr_Host
                    End If
                    fileTitle = ""
                    sourceLabel = ""
                    If Not ISEmpty(_hostDomain) Then
                        sourceLabel = _hostDomain
                        fileTitle = targetName & " (" & _hostDomain & ")-" & _dataHandler.GStr_FileName
                    Else
                        fileTitle = targetName & "-" & _dataHandler.GStr_FileName
                        sourceLabel = targetName
                    End If
                    ' Export and print both go through this one call, which passes the print flag
                    ' and the printer name along with the export format.
                    ShowReportViewerEX(fileTitle, collector.DefaultQuery, dbName, .Gstr_ExportPath, exportFormat, targetName, printFlag, printerName, "", _dataHandler.GStr_FileName)
                End If
                ' This builds the target name and title the same way as the export block, so the
                ' emailed file is named like the exported one.
                If emailFlag = "Y" Then
                    If resourceType <> "Users" Then
                        targetName = IIf(Len(.GStr_Domain) <> 0, .GStr_Domain, .GStr_Host)
                    Else
                        targetName = .GStr_Host
                    End If
                    fileTitle = ""
                    sourceLabel = ""
                    If Not ISEmpty(_hostDomain) Then
                        sourceLabel = _hostDomain
                        fileTitle = targetName & " (" & _hostDomain & ")-" & _dataHandler.GStr_FileName
                    Else
                        fileTitle = targetName & "-" & _dataHandler.GStr_FileName
                        sourceLabel = targetName
                    End If
                    LblStatus.Text = "Emailing " & Space(1) & fileTitle
                    Dim zipAttachment As Boolean
                    If (zipFlag = "Y") Then
                        zipAttachment = True
                    Else
                        zipAttachment = False
                    End If
                    ' The zip choice is decided by zipFlag alone, whatever the attachment format
                    ' is.
                    SendPowerMail(.Gstr_ExportPath, mailTo, mailFrom, smtpServer, mailSubject, mailBody, attachmentFormat, zipAttachment, targetName, fileTitle, collector.DefaultQuery, dbName, True, "", False, Nothing)
                End If
                collectMessage = ""
                _progressControl.Increment()
                ' The collector is released at the end of each row, so every source gets a new
                ' object made for its resource type.
                collector = Nothing
				recordset.MoveNext()
			Loop
            If printFlag = "Y" Then
                reportObject = Nothing
            End If
            ' The schedule recordset is closed only after every row has been handled.
            recordset.Close()
            recordset = Nothing
        End With
    End Sub
	''' <summary>
	''' Builds a report from the grid through a late-bound COM component and prints it.
	''' </summary>
	Public Sub PrintReport(ByRef strReportTitle As String, ByRef objGrid As Object)
		'**************************************************************************************************
		'   Name         : PrintReport
		'   Description  : Generates RPT Report
		'**************************************************************************************************
		On Error GoTo ErrPrint
		Dim ReportObjct As Object
		' The component is created from a ProgID. If it cannot be created, control goes straight
		' to the error handler.
		ReportObjct = CreateObject("ARKPreview_MSH.IobjARKPrinter_MSH")
        ReportObjct.ProductName = "NTFSSecurityAuditor"
		ReportObjct.EvalMsg = _evalMessage
		ReportObjct.Evalversion = False
		ReportObjct.FixedColShade = True
		ReportObjct.FixedRowShade = True

		' Title1 is the product name padded with a space on each side at size 14. Title2 is the
		' caller's report title, and Title3 is today's date.
		ReportObjct.Title1(Space(1) & "NTFSSecurityAuditor" & Space(1), , , 14)
		ReportObjct.Title3("Date :" & Today, 1, , 10)
		ReportObjct.TitleSeprator = True
		ReportObjct.SourceGrid = objGrid
		ReportObjct.Title2(strReportTitle, , , 10)
		' The grid columns are sized after the grid is attached and before printing, so the report
		' uses the adjusted widths.
		Call AutoSizeGridColumns(objGrid)
		ReportObjct.PrintReport()
ExitHere:
		ReportObjct = Nothing
		Exit Sub
' A failure is written to the error log with its number and description. Then control resumes at
' ExitHere, which releases the component.
ErrPrint:
        WriteToLogFile(ReportExportFolderPath("NTFSSecurityAuditorErrorLog.Log"), Err.Number, Err.Description, "Schedule", "PrintReport", Nothing)
        Resume ExitHere
    End Sub
	' Shown as well: without a window manager (Xvfb) a form is never activated; _activated keeps it to one run.
	Private Sub HandleActivated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated, Me.Shown
        ' Errors are suppressed so that the end log entry and Close are still reached even when an
        ' export step fails.
        On Error Resume Next
		' If the form may not close, End stops the whole application at once, and no report runs.
		If Not _allowClose Then
			End
		End If
		If _activated Then Exit Sub
		_activated = True
        WriteToLogFile(NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), 0, "Schedule Start - " & _taskName, "Schedule", "Activate", Nothing)
		Call HideCaret(txtStatus.Handle.ToInt32)
		Call HideCaret(txtFolderName.Handle.ToInt32)
		If ScheduleHelpers.BackEndDatabase = DatabaseKind.MDB Then
			' The task's scheduled-report rows are opened into the form field _dbRecordset before
			' the export routines run.
			_dbRecordset.Open("Select * From tblScheduledReports Where lcase(TaskName) = " & Quotes(LCase(_taskName)), _connection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
		Else
			_dbRecordset.Open("Select * From [InfotblScheduledReports] Where LOWER(TaskName) = " & Quotes(LCase(_taskName)), _connection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
		End If
        ' A new data handler is made for every run and released at the end. Its interactive flag
        ' is "N", and its form and grid are this form and its report grid.
        _dataHandler = New NTFSAuditorManager.DataHandler
        NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = ScheduleHelpers.BackEndDatabase
        NTFSAuditorCommon.ADConnectionManager.SQLServerName = ScheduleHelpers.SQLServerName
        NTFSAuditorCommon.ADConnectionManager.SQLServerUserName = ScheduleHelpers.SQLServerUserName
        NTFSAuditorCommon.ADConnectionManager.SQLServerUserPassword = ScheduleHelpers.SQLServerUserPassword
        NTFSAuditorCommon.ADConnectionManager.CurrentAuthMode = ScheduleHelpers.CurrentAuthMode
        With _dataHandler
            .GStr_Interactive = "N"
            .GFrm = Me
            .GGrid = Me.ReportGrid
        End With
        ' "Standard" takes priority over the report category. Categories other than 1 or 2 run nothing
        ' but still log the end and close.
        If _taskType = "Standard" Then
            ExportReports()
        ElseIf _reportCategory = BuiltinReportCategory.BuiltinReportCategory_DOMAIN_USER_RESOURCE_REPORTS Then
            If ScheduleHelpers.BackEndDatabase = DatabaseKind.SQL Then
                ' The timestamp is 14 characters: date as yyyymmdd, then 24-hour time as HHmmss. It is set
                ' only for SQL Server, where it prefixes table names.
                _dataHandler.Gstr_TableTimeStamp = VB6.Format(Today, "yyyymmdd").Trim & Format$(TimeOfDay, "HHmmss")
            End If
            ExportReports2()
        ElseIf _reportCategory = BuiltinReportCategory.BuiltinReportCategory_PERMISSIONS_REPORTS Then
            If ScheduleHelpers.BackEndDatabase = DatabaseKind.SQL Then
                ' Permissions reports get the same SQL Server table timestamp as the domain, user
                ' and resource reports.
                _dataHandler.Gstr_TableTimeStamp = VB6.Format(Today, "yyyymmdd").Trim & Format$(TimeOfDay, "HHmmss")
            End If
            RunReportExport()
        End If
        _dataHandler = Nothing
        WriteToLogFile(NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), 0, "Schedule End - " & _taskName, "Schedule", "Activate", Nothing)
        ' Closing the form ends the scheduled run once the export and the end log entry are done.
        Me.Close()
    End Sub
End Class
