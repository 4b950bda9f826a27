' Runs one scheduled report task by walking every row of `_dbRecordset` and, for each row,
' building, exporting, printing and mailing one report into a fresh time-stamped folder.
' `RunReportExport` sets the shared `_dataHandler` paths and format plus `_printerName`, then
' calls `GenerateAndDeliverReport`, which reads the same recordset row, so the recordset must stay
' on that row until the call returns. `BuildAccountsList` copies the task's account rows into the
' time-stamped report tables before the report is prepared. Under On Error Resume Next a failing
' step is skipped and the loop carries on.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Friend Class ReportExportForm
	Inherits System.Windows.Forms.Form

#Region "DECLARATION"
#End Region
#Region "EXPORT_OPERATION"
	Private Sub RunReportExport()

		On Error Resume Next
		Dim objReports As New NTFSAuditorManager.Reports
		Dim strExportPath As String
		With _dataHandler
			' The base folder comes only from the row current at entry, so every row's output goes
			' below this one task folder.
			strExportPath = _dbRecordset("Export Path").value & "\" & _taskName
			MkDir(strExportPath)
			' MkDir raises an error when the folder already exists, as on a second run of the same
			' task, so the error is cleared and the folder is reused.
			Err.Clear()
			' Each run gets its own subfolder named by date and time, with colons swapped for dots
			' because Windows folder names cannot hold them, so 14:05:09 becomes 14.05.09.
			.Gstr_ExportPath = strExportPath & "\" & VB6.Format(Today(), "yyyy-mm-dd") & " " & Replace(TimeOfDay, ":", ".")
			MkDir(.Gstr_ExportPath)
			Do While Not _dbRecordset.EOF
				' The connection settings are copied to the shared manager again on every row,
				' before the report name lookup that may depend on them.
				objReports.GObj_DataHandler = _dataHandler
				NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = ScheduleHelpers.BackEndDatabase
				NTFSAuditorCommon.ADConnectionManager.SQLServerName = ScheduleHelpers.SQLServerName
				NTFSAuditorCommon.ADConnectionManager.SQLServerUserName = ScheduleHelpers.SQLServerUserName
				NTFSAuditorCommon.ADConnectionManager.SQLServerUserPassword = ScheduleHelpers.SQLServerUserPassword
				NTFSAuditorCommon.ADConnectionManager.CurrentAuthMode = ScheduleHelpers.CurrentAuthMode
				.GStr_FileName = objReports.GetReportName(_dbRecordset("Report Name").value)
				.GStr_Path = .Gstr_ExportPath & "\"
				.Gstr_ExportFormat = _dbRecordset("Export Format").value
				' Only the exact value "Y" turns on printing; `GenerateAndDeliverReport` treats an
				' empty `_printerName` as no print.
				If _dbRecordset("Print").value = "Y" Then
					_printerName = _dbRecordset("Printer").value
				Else
					_printerName = ""
				End If
				Call GenerateAndDeliverReport(_dbRecordset("Email").value, _dbRecordset("Email Format").value, _dbRecordset("To Address").value, _dbRecordset("From Address").value, _dbRecordset("Mail Subject").value, _dbRecordset("Mail Body").value, _dbRecordset("SMTP Server").value, _dbRecordset("Is Zip").value)
				' Removes the .ark temp files left in the run folder, such as the file handed to
				' the mailer, before moving to the next row.
				Kill(.GStr_Path & "*.ark")
				_dbRecordset.MoveNext()
			Loop
			objReports = Nothing
			' Runs once, after the last row, to drop the task's SQL tables.
			Call DropTaskSQLTables_test(_dataHandler.SingleSQLDbName("."))
		End With
	End Sub

	Private Sub GenerateAndDeliverReport(ByVal strEmail As String, ByVal strEmailFormat As String, ByVal strToAddress As String, ByVal strFromAddress As String, ByVal strSubject As String, ByVal strBody As String, ByVal strSmtpServer As String, ByVal strIsZip As String)
		On Error Resume Next
		Dim blnSharesRequired As Boolean
		Dim blnUsersRequired As Boolean
		Dim blnPrinterFound As Boolean
		Dim objPrinter As Object
		Dim objReports As NTFSAuditorManager.Reports
		Dim strPrinterName As String
		Dim strServerName As String = ""
		strPrinterName = ""
		' The requested printer must match an installed printer name exactly; if none matches, the
		' whole row is skipped, with no export and no mail.
		If _printerName <> "" Then
			blnPrinterFound = False
			For Each objPrinter In Printing.PrinterSettings.InstalledPrinters
				If objPrinter = _printerName Then
					strPrinterName = CStr(objPrinter)
					blnPrinterFound = True
					Exit For
				End If
			Next
			If Not blnPrinterFound Then Exit Sub
		End If
		With _dataHandler
			' Clears the grid columns so no columns remain from the previous row's report.
			.GFrm.Grd1.ColumnCount = 0
			.GStr_Resource = "Reports"
			ScheduleHelpers.ReportExportPath = .Gstr_ExportPath
			txtStatus.Text = "Collecting report settings..."
			Refresh()
			objReports = New NTFSAuditorManager.Reports
			objReports.GObj_DataHandler = _dataHandler
			NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = ScheduleHelpers.BackEndDatabase
			NTFSAuditorCommon.ADConnectionManager.SQLServerName = ScheduleHelpers.SQLServerName
			NTFSAuditorCommon.ADConnectionManager.SQLServerUserName = ScheduleHelpers.SQLServerUserName
			NTFSAuditorCommon.ADConnectionManager.SQLServerUserPassword = ScheduleHelpers.SQLServerUserPassword
			NTFSAuditorCommon.ADConnectionManager.CurrentAuthMode = ScheduleHelpers.CurrentAuthMode
			' An MDB back end is checked by name only, while SQL also needs the table timestamp
			' that prefixes this run's tables.
			If ScheduleHelpers.BackEndDatabase = DatabaseKind.MDB Then
				.CheckDb("Reports")
			Else
				.CheckScheduleSQLDB("Reports", .Gstr_TableTimeStamp)
			End If
			blnUsersRequired = objReports.IsUsersListSelectionRequired(_dbRecordset("Report Name").Value)
			blnSharesRequired = objReports.IsSharesListSelectionRequired(_dbRecordset("Report Name").Value)
			' The option tables are written before `PrepareFolderPermissionsReport`: folder
			' options always, accounts and shares only when the report needs them.
			Call WriteFolderPermOptions()
			If blnUsersRequired = True Then
				Call BuildAccountsList()
			End If
			' Each row that passes the printer check advances the progress control exactly six
			' times.
			_progressControl.Increment()
			If blnSharesRequired = True Then
				Call WriteSharedFoldersOptions()
			End If
			_progressControl.Increment()
			txtStatus.Text = "Collecting report..."
			Refresh()
			' IIf evaluates both branches, so `DbName` and `SingleSQLDbName` are both called
			' whatever the back end.
			Call PrepareFolderPermissionsReport(_dbRecordset("Report Name").Value, _taskName, IIf(ScheduleHelpers.BackEndDatabase = DatabaseKind.MDB, .DbName("Reports"), .SingleSQLDbName("Reports")), .Gstr_TableTimeStamp)
			_progressControl.Increment()
			txtStatus.Text = "Exporting report..."
			Refresh()
			_progressControl.Increment()
			.GStr_Tab = objReports.GetReportName(_dbRecordset("Report Name").value)
			If _dbRecordset("Export").value = "Y" Then
				' A domain name wins over a host name; if both are empty, the server name stays
				' empty.
				If Not ScheduleHelpers.ISEmpty(.GStr_Domain) Then
					strServerName = .GStr_Domain
				ElseIf Not ScheduleHelpers.ISEmpty(.GStr_Host) Then
					strServerName = .GStr_Host
				End If
				Dim dtblRecords As New DataTable
				SavePermissionDataInTableForReportViwer(ReportGrid, dtblRecords)
				Call ShowReportFromDataTable(.GStr_Tab, dtblRecords, .Gstr_ExportPath, .Gstr_ExportFormat, strServerName, _dbRecordset("Print").value, strPrinterName, "")
			End If
			txtStatus.Text = "Emailing reports..."
			If strEmail = "Y" Then
				If Not ScheduleHelpers.ISEmpty(.GStr_Domain) Then
					strServerName = .GStr_Domain
				ElseIf Not ScheduleHelpers.ISEmpty(.GStr_Host) Then
					strServerName = .GStr_Host
				End If
				Dim dtblRecordsToSend As New DataTable
				' The mail path builds its own table from the same grid, so mailing works even
				' when Export is off.
				SavePermissionDataInTableForReportViwer(ReportGrid, dtblRecordsToSend)
				Dim blnSendZippedData As Boolean
				If strIsZip = "Y" Then
					blnSendZippedData = True
				Else
					blnSendZippedData = False
				End If
				' The temp .ark path sits in the run folder, so `RunReportExport` deletes that
				' file after this call.
				Call ScheduleHelpers.SendPowerMail(.Gstr_ExportPath, strToAddress, strFromAddress, strSmtpServer, strSubject, strBody, strEmailFormat, blnSendZippedData, strServerName, .GStr_Tab, "SELECT * FROM [tblPermissions]", .Gstr_ExportPath & "\TempPermissionForPrint.ark", False, "", True, dtblRecordsToSend)
			End If
			_progressControl.Increment()
			_progressControl.Increment()
			objReports = Nothing
		End With
	End Sub
	Private Sub BuildAccountsList()
		Dim objInfoConnection As Object = Nothing
		Dim objReportsConnection As Object = Nothing
		Dim objAccountsRecordset As Object = Nothing

		' The ADO objects are late-bound through COM, so their members are resolved only at run
		' time.
		objInfoConnection = CreateObject("ADODB.Connection")
		objReportsConnection = CreateObject("ADODB.Connection")
		objAccountsRecordset = CreateObject("ADODB.Recordset")
		Dim strSqlServerTablePrefix As String = String.Empty

		Try
		' For MDB, account rows come from ARKInfo.src; for SQL they come from a machine-named
		' database whose tables carry the "Info" prefix.
		If ScheduleHelpers.BackEndDatabase = DatabaseKind.MDB Then
			objInfoConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & NTFSAuditorCommon.mGlob.CurrentPath("ARKInfo.src", True))
			objReportsConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _dataHandler.DbName("Reports"))
		Else
			ScheduleHelpers.OpenDBConnectionEx(objInfoConnection, "NTFSSecurityAuditor-" & My.Computer.Name)
			ScheduleHelpers.OpenDBConnectionEx(objReportsConnection, _dataHandler.SingleSQLDbName("Reports"))
			strSqlServerTablePrefix = "Info"
		End If
		' ADO State is a bit mask, and adStateOpen is 1, so this And is nonzero only when both
		' connections are open.
		If objInfoConnection.State And objReportsConnection.State Then
			' A forward-only, read-only cursor is enough for the single pass below.
			objAccountsRecordset.Open("Select * from [" & strSqlServerTablePrefix & "tblAccountsList] where TaskName = " & ScheduleHelpers.Quotes(_taskName) & " and ReportID = " & ScheduleHelpers.Quotes(_dbRecordset("Report Name").value), objInfoConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
			If objAccountsRecordset.State Then
				Do While Not objAccountsRecordset.EOF
					' Each account row is copied into this run's time-stamped table under the
					' current task name, with text values wrapped by Quotes.
					objReportsConnection.Execute("Insert into [" & _dataHandler.Gstr_TableTimeStamp & "tblAccountsList] ([TaskName],[ReportID],[ServerName],[Account Name]) values (" & ScheduleHelpers.Quotes(_taskName) & "," & ScheduleHelpers.Quotes(objAccountsRecordset("ReportID").value) & "," & ScheduleHelpers.Quotes(objAccountsRecordset("ServerName").value) & "," & ScheduleHelpers.Quotes(objAccountsRecordset("Account Name").value) & ")")
					objAccountsRecordset.MoveNext()
				Loop
				objAccountsRecordset.Close()
			End If
		End If
		Finally
		' Runs even when an open or insert fails; the recordset already closed above has State 0,
		' so it is not closed twice.
		If objAccountsRecordset.State Then objAccountsRecordset.Close()
		If objInfoConnection.State Then objInfoConnection.Close()
		If objReportsConnection.State Then objReportsConnection.Close()
		End Try

		objInfoConnection = Nothing
		objAccountsRecordset = Nothing
		objReportsConnection = Nothing
	End Sub
#End Region
End Class
