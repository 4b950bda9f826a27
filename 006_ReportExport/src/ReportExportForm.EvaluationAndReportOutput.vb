' Reads evaluation settings from a local ADO database file and turns query results into exported
' or printed reports. The evaluation helpers open ARKevn.dat, read tblEvalInfo or
' tblEvalComputerInfo, and return success as a Boolean while passing data back by reference. The
' lookup helpers refill the shared _cache dictionary through GetAppEvalComputerList before
' comparing names. The three ShowReport functions share one pipeline: get rows from a query, an
' ADO recordset or a supplied DataTable, build a report object, add headers unless archiving,
' clean the title, export, optionally print, then close connections. Errors are logged and turned
' into a False result rather than raised.
Imports NTFSAuditorCommon
Imports System.IO
Imports NTFSAuditorManager.ApplicationDetails
Imports NTFSAuditorCommon.ADInfo
Imports NTFSAuditorCommon.Structures
Imports NTFSAuditorCommon.ARKFindFiles

Partial Friend Class ReportExportForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True once tblEvalInfo has been opened, even when it holds no rows; in that case
    ''' varEvaluationDomain stays empty. False means the connection, the query or a later step
    ''' failed.
    ''' </summary>
    Public Function GetAppEvalDomain(ByRef varEvaluationDomain As String) As Boolean
        'Purpose: Used to get the Evaluation Domain from the database.
        'Arguments: Parameters specified in the Arguments Section.
        'Return Type: Boolean
        On Error GoTo ErrFailed
        Dim ScanConnection, Rst As Object
        Dim blnFoundRecs As Boolean
        Dim bRetVal As Boolean
        Dim ctr As Int16
        Rst = Nothing
        blnFoundRecs = False
        bRetVal = False
        ' Clears whatever the caller passed in, so a stale domain never survives a run that finds
        ' no row.
        If varEvaluationDomain <> "" Then varEvaluationDomain = ""
        ScanConnection = CreateObject("ADODB.Connection")
        ' blnFoundRecs is reused: first it holds whether the connection opened, then whether the
        ' recordset opened. Each step runs only if the one before it succeeded.
        blnFoundRecs = OpenConnection(ScanConnection, CurrentPathNew("ARKevn.dat", True))
        If blnFoundRecs Then
            Rst = CreateObject("ADODB.Recordset")
            Rst.CursorLocation = 3
            blnFoundRecs = OpenRecordSet(Rst, "SELECT * FROM [tblEvalInfo]", ScanConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly, CursorLocation.adUseServer)
            If blnFoundRecs = True Then
                ctr = 0
                ' The Exit While means only the first row's Domain Name is taken and later rows
                ' are ignored; ctr ends at 1 and is not read afterwards.
                While Not Rst.EOF
                    varEvaluationDomain = Nvl(Rst("Domain Name").Value, Nothing)
                    ctr = ctr + 1
                    Exit While
                End While
                bRetVal = True
            End If
        End If
' Reached on success and, through Resume, after an error, so the recordset and connection are
' closed on every path and the result is set in one place.
ErrOut:
        CloseRecordset(Rst, True)
        CloseConnection(ScanConnection)
        GetAppEvalDomain = bRetVal
        Exit Function
ErrFailed:
        WriteToLogFile(CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), _
                           Err.Number, Err.Description, "Schedule", "GetAppEvalDomain", "Checking Evaluation Domain")
        bRetVal = False
        Resume ErrOut
    End Function

    ''' <summary>
    ''' The count is capped: the loop stops after three rows, so a table with ten computers yields 3
    ''' and one with two yields 2. giAppEvaluationcount is written only on success; on failure it
    ''' keeps the caller's value.
    ''' </summary>
    Public Function GetAppEvalComputerListCount(ByRef giAppEvaluationcount As Int16) As Boolean
        'Purpose : To Get Computer Count from the Table
        'Arguments : Count returned through giAppEvaluationcount
        'Return Types : Boolean
        On Error GoTo ErrFailed
        Dim ScanConnection, Rst As Object
        Dim blnFoundRecs As Boolean
        Dim bRetVal As Boolean
        Dim ctr As Int16
        Rst = Nothing
        blnFoundRecs = False
        bRetVal = False

        ScanConnection = CreateObject("ADODB.Connection")
        blnFoundRecs = OpenConnection(ScanConnection, CurrentPathNew("ARKevn.dat", True))

        If blnFoundRecs Then
            Rst = CreateObject("ADODB.Recordset")
            Rst.CursorLocation = 3
            blnFoundRecs = OpenRecordSet(Rst, "SELECT * FROM [tblEvalComputerInfo]", ScanConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly, CursorLocation.adUseServer)
            If blnFoundRecs = True Then
                ctr = 0
                ' Rows are stepped with MoveNext only to count them; no field is read.
                While Not Rst.EOF And (ctr < 3)
                    ctr = ctr + 1
                    Rst.MoveNext()
                End While
                bRetVal = True
                giAppEvaluationcount = ctr
            End If
        End If
ErrOut:
        ' Cleanup here runs only when the back end is an MDB file; for other back ends this
        ' function does not close the recordset or the connection.
        If ADConnectionManager.BackEndDatabase = DatabaseKind.MDB Then
            CloseRecordset(Rst, True)
        End If
        If ADConnectionManager.BackEndDatabase = DatabaseKind.MDB Then
            CloseConnection(ScanConnection)
        End If
        GetAppEvalComputerListCount = bRetVal
        Exit Function
ErrFailed:
        WriteToLog(Err.Number, Err.Description, "Schedule", "GetAppEvalComputerListCount")
        bRetVal = False
        Resume ErrOut
    End Function
    ''' <summary>
    ''' Adds up to three distinct server names, each mapped to its Domain Name, to the caller's
    ''' dictionary. Existing entries are kept, so calling it again on the same dictionary neither
    ''' duplicates nor overwrites them.
    ''' </summary>
    Public Function GetAppEvalComputerList(ByRef EvaluationComputerList As Dictionary(Of String, String)) As Boolean
        'Purpose : Fill the dictionary with Eval Computer names and their domains
        'Arguments : Dictionary to fill
        'Return Types : Boolean
        On Error GoTo ErrFailed
        Dim ScanConnection, Rst As Object
        Dim blnFoundRecs As Boolean
        Dim bRetVal As Boolean
        Dim ctr As Int16
        Rst = Nothing
        blnFoundRecs = False
        bRetVal = False

        ScanConnection = CreateObject("ADODB.Connection")
        blnFoundRecs = OpenConnection(ScanConnection, CurrentPathNew("ARKevn.dat", True))

        If blnFoundRecs Then
            Rst = CreateObject("ADODB.Recordset")
            Rst.CursorLocation = 3
            blnFoundRecs = OpenRecordSet(Rst, "SELECT * FROM [tblEvalComputerInfo]", ScanConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly, CursorLocation.adUseServer)
            If blnFoundRecs = True Then
                ctr = 0
                While Not Rst.EOF And (ctr < 3)
                    ' A server name already present, from an earlier call or a repeated row, is
                    ' skipped and does not count toward the limit. Example: rows A, A, B, C, D add
                    ' A, B and C; after C the counter reaches 3 and the loop ends before D.
                    If Not EvaluationComputerList.ContainsKey(Rst("Server Name").Value) Then
                        EvaluationComputerList.Add(Rst("Server Name").Value, Rst("Domain Name").Value)
                        ctr = ctr + 1
                    End If
                    Rst.MoveNext()
                End While
                bRetVal = True
            End If
        End If
ErrOut:
        If ADConnectionManager.BackEndDatabase = DatabaseKind.MDB Then
            CloseRecordset(Rst, True)
        End If
        If ADConnectionManager.BackEndDatabase = DatabaseKind.MDB Then
            CloseConnection(ScanConnection)
        End If
        GetAppEvalComputerList = bRetVal
        Exit Function
ErrFailed:
        WriteToLog(Err.Number, Err.Description, "Schedule", "GetAppEvalComputerList")
        bRetVal = False
        Resume ErrOut
    End Function
    ''' <summary>
    ''' Refreshes _cache from the database, then reports whether strComputerName matches any cached
    ''' key regardless of case, so "srv01" matches "SRV01". If the refresh fails, the existing cache
    ''' contents are still searched.
    ''' </summary>
    Public Function LookupEvaluationComputerList(ByVal strComputerName As String) As Boolean
        On Error GoTo ErrFailed
        Dim bReturn As Boolean = False
        Call Me.GetAppEvalComputerList(Me._cache)
        For Each Key As String In _cache.Keys
            If String.Equals(Key, strComputerName, StringComparison.InvariantCultureIgnoreCase) Then
                bReturn = True
                Exit For
            End If
        Next
' Return exits before the error block, so ErrFailed is reached only through On Error, and Resume
' ErrOut returns whatever bReturn held when the error occurred.
ErrOut:
        Return bReturn
ErrFailed:
        WriteToLog(Err.Number, Err.Description, "Schedule", "LookupEvaluationComputerList")
        Resume ErrOut
    End Function
    ''' <summary>
    ''' True only when every key in ComputerNames is found in the refreshed _cache. Example: with
    ''' cache {A, B} and names {A, C}, A sets True, then C sets False and stops the loop, so the
    ''' result is False. An empty ComputerNames leaves the result False.
    ''' </summary>
    Public Function LookupEvaluationListtoSelectedList(ByVal ComputerNames As Dictionary(Of String, String)) As Boolean
        'Return Type: Boolean
        On Error GoTo ErrFailed
        Dim bReturn As Boolean = False
        Call Me.GetAppEvalComputerList(_cache)
        For Each Key As String In ComputerNames.Keys
            ' Uses the dictionary's own key comparison, unlike the case-insensitive loop in
            ' LookupEvaluationComputerList.
            If _cache.ContainsKey(Key) Then
                bReturn = True
            Else
                bReturn = False
                Exit For
            End If
        Next
ErrOut:
        Return bReturn
ErrFailed:
        WriteToLog(Err.Number, Err.Description, "Schedule", "LookupEvaluationListtoSelectedList")
        Resume ErrOut
    End Function
    ''' <summary>
    ''' Writes an empty DataSet named ARKHIVEEXPORT so that a later ReadXml of the settings file has
    ''' a document to load. An existing file is never touched.
    ''' </summary>
    Private Sub CreateSettingsFileIfMissing(ByVal strArchiveFile As String)
        'Purpose:To create a torn archive setting file if it is not found in the application folder
        Dim dsetting As New System.Data.DataSet("ARKHIVEEXPORT")

        Try
            If Not File.Exists(strArchiveFile) Then
                dsetting.WriteXml(strArchiveFile)
            End If
        Catch ex As Exception
            ' Failures are only logged; the caller goes on and may then fail when reading the
            ' file.
            WriteToLogFile(CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), _
                                      Err.Number, Err.Description, "Schedule", "CheckandCreateSettings", "")
        Finally
            dsetting = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Appends one export record to the settings XML: the task name, the server report name, the
    ''' export path and two categories derived from the report name.
    ''' </summary>
    Private Sub SaveExportSettings(ByVal serverReportName As String, ByVal exportPath As String, _
                          ByVal strReportRowCriteria As String, ByVal strReportDataType As String, _
                          ByVal strReportName As String, ByVal strScanDetails As String)
        'Purpose:To write the torn archive settings file 
        Dim dsetting As New System.Data.DataSet("ARKHIVEEXPORT")
        Dim dTable As New System.Data.DataTable("exportdetails")
        Dim drow As System.Data.DataRow
        Dim PrimaryCategory As String = String.Empty
        Dim SubCategory As String = String.Empty
        Try
            ' Must run before the ReadXml below, which needs the file to exist.
            CreateSettingsFileIfMissing(CurrentPath("NTFSAUDITOREXPORTSETTINGS.XML", True))
            If dTable.Columns.Contains("ArchiveName") = False Then
                dTable.Columns.Add("ArchiveName")
            End If
            If dTable.Columns.Contains("ServerReportName") = False Then
                dTable.Columns.Add("ServerReportName")
            End If
            If dTable.Columns.Contains("ExportPath") = False Then
                dTable.Columns.Add("ExportPath")
            End If
            If dTable.Columns.Contains("ReportName") = False Then
                dTable.Columns.Add("ReportName")
            End If
            If dTable.Columns.Contains("ReportCategory") = False Then
                dTable.Columns.Add("ReportCategory")
            End If
            ' Cells are filled by position, so the order in which the columns are added above
            ' decides where each value lands; reordering those blocks would shift values into the
            ' wrong columns.
            drow = dTable.NewRow()
            drow(0) = _taskName.ToString
            drow(1) = serverReportName.ToString
            drow(2) = exportPath.ToString
            ' The primary category is looked up from the server report name and stored in the
            ' ReportName column. The sub category, derived from the primary one, goes into
            ' ReportCategory.
            GetRootCategory_For_StandardReports(serverReportName.ToString, PrimaryCategory)
            drow(3) = PrimaryCategory.ToString
            GetCategoryForReports(PrimaryCategory.ToString, SubCategory)
            drow(4) = SubCategory.ToString
            dTable.Rows.Add(drow)
            drow = Nothing
            ' Existing rows are loaded from the file, then the new table is added as a fresh table
            ' or merged into the loaded one. No primary key is defined, so Merge adds the new row
            ' instead of replacing an earlier one, and the file grows by one row per call.
            dsetting.ReadXml(CurrentPath("NTFSAUDITOREXPORTSETTINGS.XML", True))
            dsetting.AcceptChanges()
            If dsetting.Tables.Contains(dTable.TableName) = False Then
                dsetting.Tables.Add(dTable)
            Else
                dsetting.Merge(dTable)
            End If
            ' The whole data set, old rows plus the new one, is written back over the file.
            dsetting.WriteXml(CurrentPath("NTFSAUDITOREXPORTSETTINGS.XML", True))
        Catch ex As Exception
            WriteToLogFile(CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), _
                           Err.Number, Err.Description, "Schedule", "CreateXML File", "")
        Finally
            dsetting = Nothing
            dTable = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Runs strQuery against strDBName, fills a table named ResultTable and passes it to the report
    ''' object for export and optional printing. Returns False for an empty query or any exception.
    ''' Otherwise it returns Export's result, or False when report creation or viewer loading fails.
    ''' </summary>
    Private Function ShowReportFromQuery(ByVal reportTitle As String, ByVal strQuery As String, _
               ByVal strDBName As String, ByVal exportPath As String, ByVal exportFormat As String, _
               ByVal srcTable As String, ByVal strPrint As String, ByVal strPrinter As String, _
               Optional ByVal strDisplay As String = "") As Boolean
        Dim oConnection As OleDb.OleDbConnection = Nothing
        Dim oAdapter As OleDb.OleDbDataAdapter = Nothing
        Dim adoDs As System.Data.DataSet = Nothing
        Dim Ret As Boolean = False
        Dim ReportFlag As Boolean = False
        Dim report As Pelvera.ReportViewer.Manager.Main = Nothing
        Dim adapter1 As SqlClient.SqlDataAdapter = Nothing
        Dim ConnSQL As SqlClient.SqlConnection = Nothing
        Dim l_ConnOLE As OleDb.OleDbConnection = Nothing
        Dim ConOpened As Boolean = False
        Dim OleConnected As Boolean = False
        Dim SqlConnected As Boolean = False
        Dim cText As String = ""
        ShowReportFromQuery = False
        Try
            ' The GoTo leaves the Try, so Finally still runs and sets the result to False.
            If ISEmpty(strQuery) Then GoTo Ex_Proc
            Windows.Forms.Cursor.Current = Cursors.WaitCursor
            ' ReportFlag is True only when GB_FullVersion is False; it is passed to the report
            ' constructor.
            If GB_FullVersion Then
                ReportFlag = False
            Else
                ReportFlag = True
            End If
            ' Both category branches open the same kind of connection; the choice depends only on
            ' BackEndDatabase: OLE DB for an MDB file and SqlClient otherwise.
            If _reportCategory = BuiltinReportCategory.BuiltinReportCategory_PERMISSIONS_REPORTS Then
                If BackEndDatabase = DatabaseKind.MDB Then
                    OleConnected = OpenOLEDBConnection(oConnection, strDBName)
                Else
                    SqlConnected = OpenSQLConnection(ConnSQL, strDBName)
                End If
            Else
                If BackEndDatabase = DatabaseKind.MDB Then
                    OleConnected = OpenOLEDBConnection(oConnection, strDBName)
                Else
                    SqlConnected = OpenSQLConnection(ConnSQL, strDBName)
                End If
            End If
            Err.Clear()
            If _reportCategory = BuiltinReportCategory.BuiltinReportCategory_PERMISSIONS_REPORTS Then

                If BackEndDatabase = DatabaseKind.MDB Then
                    oAdapter = New OleDb.OleDbDataAdapter(strQuery, oConnection)
                    adoDs = New DataSet
                    oAdapter.Fill(adoDs, "ResultTable")
                Else
                    adapter1 = New SqlClient.SqlDataAdapter(strQuery, ConnSQL)
                    adoDs = New DataSet
                    adapter1.Fill(adoDs, "ResultTable")
                    adapter1 = Nothing
                    ' On the SQL path the connection is closed right after the fill, because the
                    ' report works from the in-memory DataSet from here on.
                    CloseSQLConnection(ConnSQL, True)
                End If
            Else
                If BackEndDatabase = DatabaseKind.MDB Then
                    oAdapter = New OleDb.OleDbDataAdapter(strQuery, oConnection)
                    adoDs = New DataSet
                    oAdapter.Fill(adoDs, "ResultTable")
                Else
                    adapter1 = New SqlClient.SqlDataAdapter(strQuery, ConnSQL)
                    adoDs = New DataSet
                    adapter1.Fill(adoDs, "ResultTable")
                    adapter1 = Nothing
                    CloseSQLConnection(ConnSQL, True)
                End If
            End If
            report = New Pelvera.ReportViewer.Manager.Main("NTFS Security Auditor", "2.0", "NTFSSecurityAuditor", Application.StartupPath, ApplicationPath("NTFSSecurityAuditorErrorLog.Log"), ReportFlag, "", 10, False, False, True, False)
            ' Archive exports get no header rows; other formats get the report name and, when
            ' srcTable is not empty, its source.
            If exportFormat <> "Archive" Then
                report.AddReportHeader("Report Name", reportTitle)
                If Not ISEmpty(srcTable) Then report.AddReportHeader("Source", srcTable)
            End If
            ' ':', '/' and '=' become '-' before the title is passed to Export and
            ' SaveArchiveHistory; for example "Users: A/B=C" becomes "Users- A-B-C". The headers
            ' added above keep the original title.
            reportTitle = reportTitle.Replace(":", "-")
            reportTitle = reportTitle.Replace("/", "-")
            reportTitle = reportTitle.Replace("=", "-")

            If report.CreateReportUsingDataTable(adoDs.Tables("ResultTable")) Then
                If report.LoadReportViewer Then
                    Ret = report.Export(exportPath, reportTitle, exportFormat, True, "")
                    ' For archives, the export is recorded in the archive history with the cleaned
                    ' title, the task type, format details taken from the export path, and the
                    ' source table.
                    If exportFormat = "Archive" Then SaveArchiveHistory(reportTitle, exportPath, reportTitle, _taskType, GetArchive_FormatDetails(exportPath), srcTable)
                End If
                ' Printing depends only on report creation, not on LoadReportViewer succeeding.
                If strPrint = "Y" Then
                    report.PrintReportData(strPrinter, cText, reportTitle, exportFormat, True, False, 8.5D, 11D, "", 0.25D, 0.25D, 0.25D, 0.25D)
                End If
            End If

            ' Closes on the normal path; the Finally block closes again only when oConnection is
            ' still set.
            If BackEndDatabase = DatabaseKind.MDB Then
                CloseOLEDBConnection(oConnection)
            Else
                CloseSQLConnection(ConnSQL, False)
            End If
            GoTo Ex_Proc

        Catch ex As Exception
            WriteToLogFile(CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), _
                           Err.Number, Err.Description, "Schedule", "ShowReportViewer", "")
            Ret = False
        Finally
            ' The function result is set here, so every exit, including the early GoTo and the
            ' Catch, returns the current Ret.
            ShowReportFromQuery = Ret

            report = Nothing
            If oConnection IsNot Nothing Then
                If BackEndDatabase = DatabaseKind.MDB Then
                    CloseOLEDBConnection(oConnection)
                Else
                    CloseSQLConnection(ConnSQL, False)
                End If
            End If


        End Try
Ex_Proc:
    End Function

    ''' <summary>
    ''' Same pipeline as ShowReportFromQuery, but reads through an ADO recordset with a client-side
    ''' cursor. MDB back ends use OpenConnection and OpenRecordSet; others use the Ex helpers.
    ''' </summary>
    Private Function ShowReportFromRecordset(ByVal reportTitle As String, ByVal strQuery As String, _
                  ByVal strDBName As String, ByVal exportPath As String, ByVal exportFormat As String, _
                  ByVal srcTable As String, ByVal strPrint As String, ByVal strPrinter As String, _
                  Optional ByVal strDisplay As String = "") As Boolean
        Dim oConnection As Object = Nothing
        Dim oRecordset As Object = Nothing
        Dim Ret As Boolean = False
        Dim report As Pelvera.ReportViewer.Manager.Main = Nothing
        Dim bOpened As Boolean = False
        Dim cText As String = ""
        Dim recordset As Object = Nothing
        Dim l_Dateset As DataSet = Nothing
        Dim l_DataAdapter As OleDb.OleDbDataAdapter = Nothing
        Dim Connection_Open_OleDB As OleDb.OleDbConnection = Nothing
        Dim ReportFlag As Boolean = False
        Dim bOpened1 As Boolean = False
        ShowReportFromRecordset = False
        Try
            If ISEmpty(strQuery) Then GoTo Ex_Proc
            Windows.Forms.Cursor.Current = Cursors.WaitCursor
            If GB_FullVersion Then
                ReportFlag = False
            Else
                ReportFlag = True
            End If
            If _reportCategory = BuiltinReportCategory.BuiltinReportCategory_PERMISSIONS_REPORTS Then
                If BackEndDatabase = DatabaseKind.MDB Then
                    bOpened1 = OpenConnection(oConnection, strDBName)
                Else
                    bOpened1 = OpenDBConnectionEx(oConnection, strDBName)
                End If
            Else
                If BackEndDatabase = DatabaseKind.MDB Then
                    bOpened1 = OpenConnection(oConnection, strDBName)
                Else
                    bOpened1 = OpenDBConnectionEx(oConnection, strDBName)
                End If
            End If

            ' Nothing below runs unless the connection opened, but the connection is still closed
            ' afterwards.
            If bOpened1 Then

                Err.Clear()
                If _reportCategory = BuiltinReportCategory.BuiltinReportCategory_PERMISSIONS_REPORTS Then
                    If BackEndDatabase = DatabaseKind.MDB Then
                        bOpened = OpenRecordSet(recordset, strQuery, oConnection, _
                           CursorType.adOpenForwardOnly, LockType.adLockReadOnly, CursorLocation.adUseClient)

                    Else
                        bOpened = OpenRecordsetEx_WithLocation(oConnection, recordset, strQuery, CursorLocation.adUseClient)


                    End If

                Else
                    If BackEndDatabase = DatabaseKind.MDB Then
                        bOpened = OpenRecordSet(recordset, strQuery, oConnection, _
                           CursorType.adOpenForwardOnly, LockType.adLockReadOnly, CursorLocation.adUseClient)
                    Else
                        bOpened = OpenRecordsetEx_WithLocation(oConnection, recordset, strQuery, CursorLocation.adUseClient)
                    End If

                End If
                If bOpened Then
                    ' Built only after the recordset opened, so a failed query skips export and
                    ' printing and leaves Ret False.
                    report = New Pelvera.ReportViewer.Manager.Main("NTFS Security Auditor", "2.0", "NTFSSecurityAuditor", Application.StartupPath, ApplicationPath("NTFSSecurityAuditorErrorLog.Log"), ReportFlag, "", 10, False, False, True, False)
                    If exportFormat <> "Archive" Then
                        report.AddReportHeader("Report Name", reportTitle)
                        If Not ISEmpty(srcTable) Then report.AddReportHeader("Source", srcTable)
                    End If
                    reportTitle = reportTitle.Replace(":", "-")
                    reportTitle = reportTitle.Replace("/", "-")
                    reportTitle = reportTitle.Replace("=", "-")
                    If report.CreateReportUsingRecordSet(recordset) Then
                        If report.LoadReportViewer = True Then
                            ' Archives are always written as CSV, whatever exportFormat holds.
                            If exportFormat = "Archive" Then
                                ' For these effective-permission titles, compared after cleaning,
                                ' the query is run again through an OLE DB connection into a
                                ' DataTable and written by ExportasCSVUsingdatatable instead of
                                ' the report's own export. If that connection does not open, Ret
                                ' stays False.
                                If reportTitle = "List of effective permissions for users and groups on folders" Or _
                                        reportTitle = "List of effective permissions for users and groups on files" Or _
                                        reportTitle = "List of effective permissions for specific users and groups on folders" Or reportTitle = "List of effective permissions for users and groups on files" Then
                                    If OpenOLEDBConnection(Connection_Open_OleDB, strDBName) = True Then
                                        l_DataAdapter = New OleDb.OleDbDataAdapter(strQuery, Connection_Open_OleDB)
                                        l_Dateset = New DataSet
                                        l_DataAdapter.Fill(l_Dateset, "ResultTable")
                                        Ret = ExportasCSVUsingdatatable(reportTitle, exportPath, l_Dateset.Tables("ResultTable"))
                                        CloseOLEDBConnection(Connection_Open_OleDB)
                                    End If

                                Else
                                    Ret = report.Export(exportPath, reportTitle, "CSV", True, "")
                                End If
                                ' The archive history entry is saved whether or not the export
                                ' succeeded.
                                SaveArchiveHistory(reportTitle, exportPath, reportTitle, _taskType, GetArchive_FormatDetails(exportPath), srcTable)

                            Else
                                Ret = report.Export(exportPath, reportTitle, exportFormat, True, "")
                            End If
                        End If
                        If strPrint = "Y" Then
                            report.PrintReportData(strPrinter, cText, reportTitle, exportFormat, True, False, 8.5D, 11D, "", 0.25D, 0.25D, 0.25D, 0.25D)
                        End If
                    End If
                End If

                ' The Finally block below closes the recordset and connection again whenever the
                ' variables are still set.
                If BackEndDatabase = DatabaseKind.MDB Then
                    CloseRecordset(recordset, True)
                Else
                    CloseRecordsetEx(recordset)
                End If
            End If

            If BackEndDatabase = DatabaseKind.MDB Then
                CloseConnection(oConnection)
            Else
                CloseDBConnectionEx(oConnection)
            End If
            GoTo Ex_Proc

        Catch ex As Exception
            WriteToLogFile(CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), _
                           Err.Number, Err.Description, "Schedule", "ShowReportViewer", "")
            Ret = False
        Finally
            ' Sets the result on every exit, including the early GoTo for an empty query and the
            ' Catch.
            ShowReportFromRecordset = Ret
            report = Nothing
            If recordset IsNot Nothing Then
                If BackEndDatabase = DatabaseKind.MDB Then

                    CloseRecordset(recordset, True)
                Else
                    CloseRecordsetEx(recordset)
                End If
            End If
            If oConnection IsNot Nothing Then
                If BackEndDatabase = DatabaseKind.MDB Then
                    CloseConnection(oConnection)
                Else
                    CloseDBConnectionEx(oConnection)
                End If
            End If
        End Try
Ex_Proc:
    End Function

    ''' <summary>
    ''' As the other two routines, but with the data already in a DataTable; strType is not read.
    ''' </summary>
    Private Function ShowReportFromDataTable(ByVal reportTitle As String, ByVal strDt As System.Data.DataTable, ByVal exportPath As String, ByVal exportFormat As String, ByVal srcTable As String, ByVal strPrint As String, ByVal strPrinter As String, Optional ByVal strType As String = "") As Boolean
        Dim Ret As Boolean = False
        Dim report As Pelvera.ReportViewer.Manager.Main = Nothing
        Dim bOpened As Boolean = False
        Dim cText As String = ""
        Dim ReportFlag As Boolean = False
        ShowReportFromDataTable = False
        Try
            If GB_FullVersion Then
                ReportFlag = False
            Else
                ReportFlag = True
            End If
            Windows.Forms.Cursor.Current = Cursors.WaitCursor
            ' bOpened is set to True before each check, so these branches always run; the caller
            ' is responsible for the table's contents.
            bOpened = True
            If bOpened Then
                Err.Clear()
                bOpened = True
                If bOpened Then
                    report = New Pelvera.ReportViewer.Manager.Main("NTFS Security Auditor", "2.0", "NTFSSecurityAuditor", Application.StartupPath, ApplicationPath("NTFSSecurityAuditorErrorLog.Log"), ReportFlag, "", 10, False, False, True, False)
                    If exportFormat <> "Archive" Then
                        report.AddReportHeader("Report Name", reportTitle)
                        If Not ISEmpty(srcTable) Then report.AddReportHeader("Source", srcTable)
                    End If
                    reportTitle = reportTitle.Replace(":", "-")
                    reportTitle = reportTitle.Replace("/", "-")
                    reportTitle = reportTitle.Replace("=", "-")
                    ' A table the report object rejects skips export and printing, leaving the
                    ' result False.
                    If report.CreateReportUsingDataTable(strDt) Then
                        If report.LoadReportViewer = True Then
                            Ret = report.Export(exportPath, reportTitle, exportFormat, True, "")
                            ' As in the other two routines, archive history is written only after
                            ' LoadReportViewer succeeds.
                            If exportFormat = "Archive" Then SaveArchiveHistory(reportTitle, exportPath, reportTitle, _taskType, GetArchive_FormatDetails(exportPath), srcTable)
                        End If
                        If strPrint = "Y" Then
                            report.PrintReportData(strPrinter, cText, reportTitle, exportFormat, True, False, 8.5D, 11D, "", 0.25D, 0.25D, 0.25D, 0.25D)
                        End If
                    End If
                End If

            End If
            GoTo Ex_Proc

        Catch ex As Exception
            WriteToLogFile(CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), _
                           Err.Number, Err.Description, "Schedule", "ShowReportViewer", "")
            Ret = False
        Finally
            ' The function result is set here, so the normal GoTo exit and the Catch both return
            ' the current Ret.
            ShowReportFromDataTable = Ret
            report = Nothing
        End Try
Ex_Proc:
    End Function

End Class
