Imports vb = Microsoft.VisualBasic
Imports System.IO
Imports NTFSAuditorCommon
Imports NTFSAuditorManager
Partial Class ReportExportForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Loading prepares the run for the task named on the command line. It checks that the task may
    ''' run, finds which back end the schedule uses and confirms the task row exists. It then reads
    ''' the task type and report category and shapes the status area and progress bar to match. When
    ''' a prerequisite is missing, _allowClose is set to False and setup stops there.
    ''' </summary>
    Private Sub OnFormLoad(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        _activated = False
        _allowClose = True
        _isLoading = True
        ' Starting at Unknown means that, unless LoadScheduledReportSelections changes it, the
        ' category branch below takes the schedule-list path with the record-count progress bar.
        _reportCategory = BuiltinReportCategory.BuiltinReportCategory_Unknown

        'Get the Task Name of Passing Var
        _taskName = vb.Command
        ' The title must be set before CanRunTask, which compares other processes' window titles
        ' with Me.Text to detect a second copy running the same task.
        Me.Text = "NTFSSecurityAuditor - Power Export Task - " & _taskName

        ' CanRunTask has already logged the reason when it returns False.
        If Not CanRunTask() Then
            _allowClose = False
            Exit Sub
        End If

        Dim backEndType As String = String.Empty
        ' Dir returns an empty string for a missing file, so a length of zero means the schedules
        ' XML is absent.
        If Len(Dir(mGlob.CurrentPath("Schedules.XML", True))) = 0 Then
            WriteToLogFile(mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), 0, "Could not find the Schedule database information(XML).", "Schedule", "form_load", Nothing)
            _allowClose = False
        Else
            'Get the associated back-end database type from the XML
            backEndType = FindTaskBackEndDB(mGlob.CurrentPath("Schedules.XML", True), _taskName)
            ' An empty back-end type from the XML stops setup without writing a log entry here.
            If String.IsNullOrEmpty(backEndType) Then
                _allowClose = False
            Else
                ' The SQL Server details file is required even for an MDB back end, because this
                ' check runs before the back-end type is applied.
                If Len(Dir(IO.Path.Combine(mGlob.CurrentPath("Settings", True), "SQLServerDetails.xml"))) = 0 Then
                    WriteToLogFile(mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), 0, "Could not find the Schedule database information(XML).", "Schedule", "form_load", Nothing)
                    _allowClose = False
                Else
                    Dim isWindowsAuth As Boolean = False
                    ' Only the exact text "MDB" selects Jet, and any other non-empty value selects
                    ' SQL.
                    If backEndType = "MDB" Then BackEndDatabase = DatabaseKind.MDB Else BackEndDatabase = DatabaseKind.SQL
                    Dim databaseName As String
                    If BackEndDatabase = DatabaseKind.SQL Then
                        ' FindDatabase fills isWindowsAuth, SQLServerName and SQLServerUserName
                        ' through its ByRef arguments. Its return value is kept in databaseName,
                        ' which this method does not use afterwards.
                        databaseName = FindDatabase(IO.Path.Combine(mGlob.CurrentPath("Settings", True), "SQLServerDetails.xml"), isWindowsAuth, SQLServerName, SQLServerUserName)
                        If isWindowsAuth Then
                            CurrentAuthMode = AuthenticationMode.WindowsAuthentication
                        Else
                            CurrentAuthMode = AuthenticationMode.SQLAuthentication
                            ' A stored password is fetched only for SQL authentication, keyed by
                            ' the user name read from the details file.
                            SQLServerUserPassword = ProfileManagment.GetPasswordForProfile(SQLServerUserName)
                        End If
                    End If

                    'Check info database
                    If BackEndDatabase = DatabaseKind.MDB Then
                        ' Unlike the other failures, a missing MDB info database leaves at once
                        ' with Exit Sub.
                        If Len(Dir(mGlob.CurrentPath("ARKInfo.src", True))) = 0 Then
                            WriteToLogFile(mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), 0, "Could not find the Schedule information database.", "Schedule", "form_load", Nothing)
                            _allowClose = False
                            Exit Sub
                        End If
                    End If

                    LblStatus.Text = "Initializing..."
                    txtStatus.Text = "Initializing..."

                    If BackEndDatabase = DatabaseKind.MDB Then
                        ' Both sides of the task-name match are lower-cased (lcase in Jet, LOWER
                        ' in SQL Server), so case is ignored. If no row exists, End stops the
                        ' whole process.
                        If Not RecordExists("Select * from tblScheduleMain where lcase(TaskName) = " & Quotes(LCase(_taskName)), mGlob.CurrentPath("ARKInfo.src", True)) Then End
                    Else
                        ' On SQL the same check runs against the data source named after this
                        ' computer.
                        If Not RecordExists("Select * from [InfotblScheduleMain] where LOWER(TaskName) = " & Quotes(LCase(_taskName)), "NTFSSecurityAuditor-" & My.Computer.Name) Then End
                    End If

                    If BackEndDatabase = DatabaseKind.MDB Then
                        ' The task row is reopened on form-level objects kept in _connection and
                        ' _dbRecordset. The close handler releases them.
                        _connection = CreateObject("ADODB.Connection")
                        _dbRecordset = CreateObject("ADODB.Recordset")
                        _connection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & mGlob.CurrentPath("ARKInfo.src", True))
                        ' A client-side cursor gives a usable RecordCount, which the progress
                        ' maximum relies on further down.
                        _dbRecordset.CursorLocation = CursorLocation.adUseClient
                        _dbRecordset.Open("Select * from tblScheduleMain where lcase(TaskName) = " & Quotes(LCase(_taskName)), _connection, CursorType.adOpenDynamic, LockType.adLockOptimistic)
                    Else
                        If Not OpenDBConnectionEx(_connection, "NTFSSecurityAuditor-" & My.Computer.Name) Then End
                        OpenRecordsetEx_WithLocation(_connection, _dbRecordset, "Select * from [InfotblScheduleMain] where LOWER(TaskName) = " & Quotes(LCase(_taskName)), CursorLocation.adUseClient)
                    End If
                    ' The earlier existence check guarantees a first row, so TaskType can be read
                    ' without testing EOF.
                    _taskType = CStr(_dbRecordset("TaskType").value)

                    ' Only the recordset is closed, and the object is kept. It is reopened on the
                    ' same connection for the schedule list.
                    _dbRecordset.Close()
                    If _taskType = "Built-in" Then
                        ' Only built-in tasks load their report selections. The category and the
                        ' two list flags are passed along, and for other task types the category
                        ' stays Unknown.
                        LoadScheduledReportSelections(_taskName, mGlob.CurrentPath("ARKInfo.src", True), _reportCategory, _usersListRequired, _sharesListRequired)
                    End If

                    ' Unknown and domain-user-resource categories share one setup: one progress
                    ' step pair per schedule row. For example, 5 rows give a maximum of 10.
                    If _reportCategory = BuiltinReportCategory.BuiltinReportCategory_Unknown Or _reportCategory = BuiltinReportCategory.BuiltinReportCategory_DOMAIN_USER_RESOURCE_REPORTS Then
                        If BackEndDatabase = DatabaseKind.MDB Then
                            _dbRecordset.Open("Select * From tblSchedules Where lcase(TaskName) = " & Quotes(LCase(_taskName)), _connection, CursorType.adOpenDynamic, LockType.adLockOptimistic)
                        Else
                            OpenRecordsetEx_WithLocation(_connection, _dbRecordset, "Select * From [InfotblSchedules] Where LOWER(TaskName) = " & Quotes(LCase(_taskName)), CursorLocation.adUseClient)
                        End If
                        If _dbRecordset.EOF Then
                            ' The close handler is called directly so that the recordset and
                            ' connection are released before End stops the process.
                            CloseDatabaseResources(Me, New System.Windows.Forms.FormClosedEventArgs(System.Windows.Forms.CloseReason.UserClosing))
                            End
                        End If
                        _progressControl = New NTFSAuditorCommon.NTFSAUDITOR.FennodexProgressControl(fennodexProgBar)
                        _progressControl.Initialize()
                        ' RecordCount is read before Close, because a closed recordset no longer
                        ' reports it.
                        _progressControl.Maximum = _dbRecordset.recordcount * 2
                        _dbRecordset.Close()
                        ' This category shows the progress bar and status label instead of the two
                        ' text boxes.
                        txtStatus.Visible = False
                        txtFolderName.Visible = False
                        fennodexProgBar.Visible = True
                        LblStatus.Visible = True
                    ElseIf _reportCategory = BuiltinReportCategory.BuiltinReportCategory_PERMISSIONS_REPORTS Then
                        txtStatus.Text = ""
                        txtFolderName.Text = ""
                        txtStatus.Visible = True
                        txtFolderName.Visible = True
                        LblStatus.Visible = False
                        _progressControl = New NTFSAuditorCommon.NTFSAUDITOR.FennodexProgressControl(fennodexProgBar)
                        _progressControl.Initialize()
                        _progressControl.Maximum = 6
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The task may run when the task scheduler holds a task of this name and no other copy of
    ''' this program is running it already (its window has the title set just before the call).
    ''' </summary>
    Private Function CanRunTask() As Boolean
        Dim scheduler As Object
        CanRunTask = False
        Try
            ' The scheduler is a late-bound COM object created by ProgID. Any failure here or in
            ' its calls is caught below and logged, and the function returns False.
            scheduler = CreateObject("NTFSSecAudScheduleMgr.JobScheduler")
            scheduler.ScheduleHandle = "NTFSSecAudScheduleMgrLIB_1286"
            ' OrElse short-circuits, so a blank or whitespace-only name fails without querying the
            ' scheduler.
            If Len(Trim(_taskName)) = 0 OrElse Not scheduler.TaskExists(_taskName) Then
                WriteToLogFile(mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), 0, "Could not find the scheduled task - " & _taskName, "Schedule", "CanRunTask", Nothing)
                Exit Function
            End If
            Dim current As Process = Process.GetCurrentProcess()
            ' Only processes with the same executable name are checked, excluding this one. A
            ' match needs an identical main window title, which is the title set in OnFormLoad.
            For Each other As Process In Process.GetProcessesByName(current.ProcessName)
                If other.Id <> current.Id AndAlso other.MainWindowTitle = Me.Text Then _isRunning = True
            Next
            If _isRunning Then
                WriteToLogFile(mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), 0, "The scheduled task is already running - " & _taskName, "Schedule", "CanRunTask", Nothing)
                Exit Function
            End If
            CanRunTask = True
        Catch ex As Exception
            ' Inside a VB Catch the Err object carries the exception's number and message, so the
            ' log receives both.
            WriteToLogFile(mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), Err.Number, Err.Description, "Schedule", "CanRunTask", Nothing)
        End Try
    End Function

    ''' <summary>
    ''' The file name is joined to the startup folder, and a backslash is inserted only when the
    ''' folder lacks a trailing one. For example, "...\Bin" and "x.xml" give "...\Bin\x.xml". With
    ''' IncludeBackSlash False nothing is inserted, so the caller supplies any separator.
    ''' </summary>
    Function ProgramFilePath(ByRef AStr_FileName As String, Optional ByVal IncludeBackSlash As Boolean = True) As String
        If IncludeBackSlash = True Then
            ProgramFilePath = Application.StartupPath & vb.IIf(vb.Right(Application.StartupPath, 1) = "\", "", "\") & AStr_FileName
        Else
            ProgramFilePath = Application.StartupPath & AStr_FileName
        End If
    End Function 'ProgramFilePath

    ''' <summary>
    ''' This runs on FormClosed and is also called directly from OnFormLoad before End. It releases
    ''' the form-level recordset and connection.
    ''' </summary>
    Private Sub CloseDatabaseResources(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        CloseRecordset(_dbRecordset, True) : CloseConnection(_connection)
    End Sub

    ''' <summary>
    ''' The grid is filled from a query against a Jet file or, on SQL, a named connection. Columns
    ''' are optionally rebuilt, and then one row is appended per record. A header string is split on
    ''' tabs, its first part is skipped, and the column count equals the number of tabs. For
    ''' example, a tab, "Name", a tab and "Size" give two columns.
    ''' </summary>
    Public Sub FillDGrid(ByRef Grd As System.Windows.Forms.DataGridView, _
        ByVal AStr_Query As String, ByRef AStr_DbFullPath As String, Optional ByRef AStr_GrdHeader As String = "", Optional ByRef blnMergeCol2 As Boolean = False, Optional ByRef blnClearGrid As Boolean = True)
        On Error GoTo Err_Handler
        Dim colIndex As Short 'index
        Dim conn As Object 'adodb.connection
        Dim rs As Object 'adodb.recordset
        Dim headerParts As String()
        If BackEndDatabase = DatabaseKind.MDB Then
            conn = CreateObject("ADODB.Connection")
            rs = CreateObject("ADODB.Recordset")
            Grd.Parent.Refresh()
            conn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & AStr_DbFullPath)
            rs.CursorLocation = CursorLocation.adUseClient
            rs.Open(AStr_Query, conn, CursorType.adOpenDynamic, LockType.adLockOptimistic)
        Else
            ' On SQL, AStr_DbFullPath is a connection name rather than a file path. If it cannot
            ' be opened, the grid is left untouched.
            If Not OpenDBConnectionEx(conn, AStr_DbFullPath) Then Exit Sub
            OpenRecordsetEx_WithLocation(conn, rs, AStr_Query, CursorLocation.adUseClient)
        End If
        rs.Requery()
        If rs.recordcount > 0 Then
        End If
        With Grd
            ' Column setup runs under Resume Next, so an error on a header or column index does
            ' not stop the rows from loading.
            On Error Resume Next
            If blnClearGrid = True Then
                .ColumnCount = 0
                If AStr_GrdHeader = "" Then
                    .ColumnCount = rs.Fields.Count
                Else
                    .ColumnCount = CountOccurrences(AStr_GrdHeader, vbTab)
                End If
                If AStr_GrdHeader = "" Then
                    ' Without a header string, each column takes its field's name in field order.
                    For colIndex = 0 To .ColumnCount - 1
                        .Columns.Item(colIndex).HeaderText = rs(colIndex).Name
                    Next colIndex
                Else
                    .RowCount = 1
                    headerParts = AStr_GrdHeader.Split(Chr(9))
                    For colIndex = 1 To headerParts.GetLength(0) - 1
                        ' With blnMergeCol2 each header part lands one column to the left, so part
                        ' 1 goes to column 0 instead of column 1.
                        .Columns.Item(colIndex - vb.IIf(blnMergeCol2, 1, 0)).HeaderText = headerParts(colIndex)
                    Next colIndex
                    headerParts = Nothing
                End If
            End If
            On Error GoTo Err_Handler
            While rs.EOF = False
                .RowCount = .RowCount + 1
                For colIndex = 0 To .ColumnCount - 1
                    ' Fields other than Yes/No go through Nvl, so a null field is written as an
                    ' empty string.
                    If Nvl(rs(colIndex).value, "") = "Yes" Or Nvl(rs(colIndex).value, "") = "No" Then
                        .Rows.Item(.RowCount - 1).Cells(colIndex).Value = rs(colIndex).value
                    Else
                        .Rows.Item(.RowCount - 1).Cells(colIndex).Value = Nvl(rs(colIndex).value, "")
                    End If
                Next colIndex
                rs.MoveNext()
            End While
        End With
' The label is reached both after a normal fill and on error, so the cleanup below runs in both
' cases.
Err_Handler:
        On Error Resume Next
        With Grd
            If CStr(_dataHandler.GStr_Resource) = "Reports" Then
            ElseIf CStr(_dataHandler.GStr_Tab) = "Resources-Folders" Or CStr(_dataHandler.GStr_Tab) = "Resources-Files" Then
            End If

        End With
        ' Resume Next is still active, so closing a recordset or connection that never opened does
        ' not raise.
        rs.Close()
        conn.Close()
        rs = Nothing
        conn = Nothing
    End Sub

    ''' <summary>
    ''' The criteria rows for the current task and report are copied from the info database into the
    ''' report database's tblReportConfig table. The report ID comes from the "Report Name" field of
    ''' _dbRecordset, so that recordset must be open on a schedule row when this is called.
    ''' </summary>
    Private Sub CreateReportConfig()
        Dim conn As Object ''adodb.connection
        Dim reportConn As Object ''adodb.connection
        Dim rs As Object ''adodb.recordset
        conn = Nothing
        If BackEndDatabase = DatabaseKind.MDB Then
            conn = CreateObject("ADODB.Connection")
            reportConn = CreateObject("ADODB.Connection")
            rs = CreateObject("ADODB.Recordset")

            conn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & mGlob.CurrentPath("ARKInfo.src", True))
            reportConn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _dataHandler.DbName("Reports"))
        ElseIf OpenDBConnectionEx(conn, "NTFSSecurityAuditor-" & My.Computer.Name) Then
            OpenDBConnectionEx(reportConn, _dataHandler.SingleSQLDbName("Reports"))
        End If

        ' An ADO State of zero means closed and converts to False, so this block runs only when
        ' the info connection opened.
        If conn.State Then
            If BackEndDatabase = DatabaseKind.MDB Then
                rs.Open("Select * from tblCriteria1 where TaskName = " & Quotes(_taskName) & " and ReportID = " & Quotes(_dbRecordset("Report Name").value), conn, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
            Else
                OpenRecordsetEx(conn, rs, "Select * from [InfotblCriteria1] where TaskName = " & Quotes(_taskName) & " and ReportID = " & Quotes(_dbRecordset("Report Name").value))
            End If
            If rs.State Then
                Do While rs.EOF = False
                    ' Each criteria row becomes one insert, with Criteria1 stored as Name. The
                    ' table name is Gstr_TableTimeStamp followed by tblReportConfig, so a prefix
                    ' "T1_" targets [T1_tblReportConfig].
                    reportConn.Execute("Insert into [" & _dataHandler.Gstr_TableTimeStamp & "tblReportConfig] (TaskName,ReportID,Name) values (" & Quotes(_taskName) & "," & Quotes(rs("ReportID").value) & "," & Quotes(rs("Criteria1").value) & ")")
                    rs.MoveNext()
                Loop
                rs.Close()
            End If
            conn.Close()
        End If
        ' The report connection is closed only if it was assigned, because on SQL it stays unset
        ' when the info connection fails to open.
        If reportConn IsNot Nothing Then reportConn.Close()
        conn = Nothing
        rs = Nothing
        reportConn = Nothing
    End Sub

End Class
