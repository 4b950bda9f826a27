' Copies the selected report's criteria from the info database into the reports database, fills
' the domain and server tables through the ARKInfo support component when they are empty, and
' sizes grid columns to fit their text. Database access branches on
' ScheduleHelpers.BackEndDatabase: for MDB it opens Jet OLE DB connections directly, and otherwise
' it uses the ScheduleHelpers open and close helpers. RefreshDomainList relies on RecordExists to
' decide whether the domain list must be fetched.
Partial Friend Class ReportExportForm
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Reads the criteria rows for the current task and for the report named in _dbRecordset, then
	''' inserts each one as a Detail row into the tblReportConfig table whose name is prefixed with
	''' _dataHandler.Gstr_TableTimeStamp.
	''' </summary>
	Private Sub LoadReportCriteria()
		Dim reportNumber As Short
		Dim infoConnection As Object = Nothing
		Dim reportsConnection As Object = Nothing
		Dim criteriaRecordset As Object = Nothing
		Dim temp As String = String.Empty
		If ScheduleHelpers.BackEndDatabase = DatabaseKind.MDB Then
			infoConnection = CreateObject("ADODB.Connection")
			reportsConnection = CreateObject("ADODB.Connection")
			criteriaRecordset = CreateObject("ADODB.Recordset")
			infoConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & NTFSAuditorCommon.mGlob.CurrentPath("ARKInfo.src", True))
			reportsConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _dataHandler.DbName("Reports"))
		Else
			If ScheduleHelpers.OpenDBConnectionEx(infoConnection, "NTFSSecurityAuditor-" & My.Computer.Name) = True Then
				ScheduleHelpers.OpenDBConnectionEx(reportsConnection, _dataHandler.SingleSQLDbName("Reports"))
			End If
		End If
		' A nonzero State means the info connection opened, so the SQL path skips all work when
		' OpenDBConnectionEx fails.
		If infoConnection.State Then
			' Removes the word "Report" from the name and converts the rest to Short, so
			' "Report150" gives 150.
			reportNumber = Replace(_dbRecordset("Report Name").value, "Report", "")
			If ScheduleHelpers.BackEndDatabase = DatabaseKind.MDB Then
				criteriaRecordset.Open("Select * from tblCriteria2 where TaskName = " & ScheduleHelpers.Quotes(_taskName) & " and ReportID = " & ScheduleHelpers.Quotes(_dbRecordset("Report Name").value), infoConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
			Else
				ScheduleHelpers.OpenRecordsetEx(infoConnection, criteriaRecordset, "Select * from [InfotblCriteria2] where TaskName = " & ScheduleHelpers.Quotes(_taskName) & " and ReportID = " & ScheduleHelpers.Quotes(_dbRecordset("Report Name").value))
			End If
			If criteriaRecordset.State Then
				Do Until criteriaRecordset.eof
					' Report numbers of exactly 100, or of 300 and above, match neither branch, so
					' temp keeps the previous row's value or stays empty.
					If reportNumber < 100 Then
						temp = criteriaRecordset("Criteria2").value
					ElseIf reportNumber > 100 And reportNumber < 300 Then
						If Strings.Left(criteriaRecordset("Criteria2").value, 2) = ".." Then
							temp = Mid(criteriaRecordset("Criteria2").value, 3)
						Else
							temp = Mid(criteriaRecordset("Criteria2").value, InStr(criteriaRecordset("Criteria2").value, "\") + 1)
						End If
					End If
					reportsConnection.Execute("Insert into [" & _dataHandler.Gstr_TableTimeStamp & "tblReportConfig] (TaskName,ReportID,Detail) values (" & ScheduleHelpers.Quotes(_taskName) & "," & ScheduleHelpers.Quotes(criteriaRecordset("ReportID").value) & "," & ScheduleHelpers.Quotes(temp) & ")")
					criteriaRecordset.movenext()
				Loop
				criteriaRecordset.Close()
			End If
			infoConnection.Close()
		End If
		' reportsConnection stays Nothing when the SQL info connection fails to open, hence the
		' check.
		If reportsConnection IsNot Nothing Then
			reportsConnection.Close()
		End If
		infoConnection = Nothing
		criteriaRecordset = Nothing
		reportsConnection = Nothing
	End Sub
	''' <summary>
	''' Column 0 is never sized. Each cell is measured with the parent's TextWidth plus padding, and
	''' bold cells are measured in a bold font with one extra space.
	''' </summary>
	Private Sub AutoSizeGridColumns(ByRef grid As Object)
		Dim widths() As Double
		ReDim widths(grid.Cols)
		Dim textWidth As Short
		Dim baseHeight As Short
		Dim row As Short
		Dim col As Short
		With grid
			If .Rows = 0 Then
				Exit Sub
			End If
			For row = 0 To .Rows - 1
				For col = 1 To .Cols - 1
					textWidth = grid.Parent.TextWidth(grid.get_TextMatrix(row, col) & "    ")
					.Row = row
					.Col = col
					If .CellFontBold Then
						grid.Parent.FontBold = True
						textWidth = grid.Parent.TextWidth(grid.get_TextMatrix(row, col) & "     ")
						grid.Parent.FontBold = False
					End If
					If widths(col) < textWidth Then
						widths(col) = textWidth
					End If
				Next
			Next row
			baseHeight = .get_RowHeight(0)
			For col = 1 To .Cols - 1
				' A column wider than half the grid is capped at half width. Rows from 1 onward
				' that are still at row 0's height are doubled, and rows already taller are left
				' as they are.
				If widths(col) > (.Width / 2) Then
					.set_ColWidth(col, .Width / 2)
					For row = 1 To .Rows - 1
						If .get_RowHeight(row) = baseHeight Then
							.set_RowHeight(row, baseHeight * 2)
						End If
					Next
				Else
					grid.set_ColWidth(col, widths(col))
				End If
			Next
		End With
	End Sub
	Private Sub RefreshDomainList(Optional ByRef resetCache As Boolean = False)
		' Any error resumes at the next statement, so a failed step is skipped silently.
		On Error GoTo L0
		Dim conn As Object
		Dim arkInfo As Object
		If resetCache = True Then
			' The reset always clears the Jet reports database, even when the back end is not MDB.
			conn = CreateObject("ADODB.Connection")
			conn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _dataHandler.DbName("Reports"))
			conn.Execute("Delete from tblDomains")
			conn.Execute("Delete from tblServers")
			conn.Close()
			conn = Nothing
		End If
		If Me.RecordExists("Select * from tblDomains", CStr(IIf(ScheduleHelpers.BackEndDatabase = DatabaseKind.MDB, _dataHandler.DbName("Reports"), _dataHandler.SingleSQLDbName("Reports")))) = False Then
			arkInfo = CreateObject("NTFSSecurityAuditorSupport.ARKInfo")
			arkInfo.ErrorLogFileName = NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True)
			' GetDomainList is always given the MDB path, even when the existence check used the
			' SQL database name.
			arkInfo.GetDomainList(_dataHandler.DbName("Reports"))
			arkInfo = Nothing
		End If
		Exit Sub
L0:
		Resume Next
	End Sub
	Private Sub LoadComputersInDomain(ByRef domainName As String)
		Dim arkInfo As Object = CreateObject("NTFSSecurityAuditorSupport.ARKInfo")
		arkInfo.ErrorLogFileName = NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True)
		arkInfo.GetComputersInDomain(domainName, _dataHandler.DbName("Reports"))
		arkInfo = Nothing
	End Sub
	''' <summary>
	''' Returns True when the query yields at least one row. Both success and error reach L0, so
	''' cleanup always runs, and after an error the result stays False.
	''' </summary>
	Private Function RecordExists(ByRef query As String, ByRef dbPath As String) As Boolean
		On Error GoTo L0
		Dim conn As Object = Nothing
		Dim rs As Object = Nothing
		RecordExists = False
		If ScheduleHelpers.BackEndDatabase = DatabaseKind.MDB Then
			conn = CreateObject("ADODB.Connection")
			rs = CreateObject("ADODB.Recordset")
			conn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & dbPath)
			rs.Open(query, conn, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
		Else
			If ScheduleHelpers.OpenDBConnectionEx(conn, dbPath) = True Then
				ScheduleHelpers.OpenRecordsetEx(conn, rs, query)
			End If
		End If
		RecordExists = Not rs.EOF
L0:
		If ScheduleHelpers.BackEndDatabase = DatabaseKind.MDB Then
			ScheduleHelpers.CloseRecordset(rs)
		Else
			ScheduleHelpers.CloseRecordsetEx(rs)
		End If
		If ScheduleHelpers.BackEndDatabase = DatabaseKind.MDB Then
			ScheduleHelpers.CloseConnection(conn)
		Else
			ScheduleHelpers.CloseDBConnectionEx(conn)
		End If
	End Function

	''' <summary>
	''' Each search starts one character after the previous hit, so overlapping matches are counted.
	''' The loop runs once more than the number of matches, hence the minus one: "a\b\c" with "\"
	''' finds 2, 4 and then 0, giving 3 − 1 = 2.
	''' </summary>
	Private Function CountOccurrences(ByVal text As String, ByVal find As String) As Short
		Dim count As Short = 0
		Dim position As Short = 0
		Do
			position = InStr(position + 1, text, find)
			count = count + 1
		Loop While position <> 0
		CountOccurrences = CShort(count - 1)
	End Function

End Class
