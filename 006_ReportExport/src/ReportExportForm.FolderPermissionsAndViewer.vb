' Collects folder-permission report data and exports it through a report viewer, with helpers that
' copy grid data into a table or a new Jet database file and delete rows from tables.
' PrepareFolderPermissionsReport loads the report options and the folder list, makes sure the
' Reports store exists, and runs a Reports collector that writes progress into txtStatus and
' txtFolderName. It then fills _dataHandler.GGrid once per folder path and keeps the last query
' and database name in _lastQuery and _lastDbName. ShowReportViewerEX runs a query against that
' store, renames the result columns, then exports, optionally prints and records archive history.
' The back end (Access file or SQL Server) is chosen by BackEndDatabase in every method that opens
' a connection, and _dataHandler carries the table timestamp and grid shared by these steps.
Imports System.Data.SqlClient

Partial Friend Class ReportExportForm
    Inherits System.Windows.Forms.Form

    'DataHandler Object for NTFSAuditorReports Class
    Private _dataHandler As NTFSAuditorManager.DataHandler = New NTFSAuditorManager.DataHandler
    Private _cache As New Dictionary(Of String, String)

    ''' <summary>
    ''' Callingmodule is a report ID such as "Report214", and it selects both the collector's mode
    ''' and the grid tab. Any runtime error jumps to ErrHandler, which logs it and resumes at
    ''' CleanUp, so the sub never raises to its caller.
    ''' </summary>
    Private Sub PrepareFolderPermissionsReport(ByVal Callingmodule As String, ByVal Astr_FormNameStr As String, ByVal astr_Domain As String, ByVal astrSubFldIncluded As String)
        On Error GoTo ErrHandler
        Dim reportQuery As String
        Dim Integer_Looper As Integer
        Dim permissionsReport As NTFSAuditorManager.Reports
        Dim reportsDbName As String
        Dim Bool_IsProceedDatabase As Boolean
        Dim IncludeMembership, IncludeSID, blnPermitted As Boolean
        Dim tmpDbPath() As Object = Nothing
        ' The three flags start False, so the collector gets no membership or SID options unless
        ' the options lookup below sets them.
        IncludeMembership = False
        IncludeSID = False
        blnPermitted = False
        ' blnPermitted takes Hide Identical Permissions, which is not used here: Reports.Collect
        ' reads it itself from the copy WriteFolderPermOptions made in the report store.
        Call GetFolderPermBuiltinReportLevelOptions(astr_Domain, Callingmodule, blnPermitted, _dataHandler.Gstr_TableTimeStamp, IncludeMembership, IncludeSID, Astr_FormNameStr)
        ' tmpDbPath receives the list of folder paths that is later handed to
        ' PutUNCFolderPathName. When this returns False, nothing is collected and only the cleanup
        ' runs.
        If PrepareSharedFoldersList(Callingmodule, Astr_FormNameStr, astr_Domain, tmpDbPath, astrSubFldIncluded) Then
            ' Any BackEndDatabase value other than MDB selects SQL Server, both here
            ' and for the database name below.
            If ScheduleHelpers.BackEndDatabase = DatabaseKind.MDB Then
                ' Makes sure the Reports store exists before the collector writes into it. The SQL
                ' variant is keyed by the data handler's table timestamp.
                _dataHandler.CheckDb("Reports")
            Else
                _dataHandler.CheckScheduleSQLDB("Reports", _dataHandler.Gstr_TableTimeStamp)
            End If
            permissionsReport = New NTFSAuditorManager.Reports
            ' The collector shares this form's data handler, so it sees the same timestamp, tab
            ' name and grid.
            permissionsReport.GObj_DataHandler = _dataHandler
            'Assuming that dgr is filled with permissions data
            _dataHandler.GStr_Tab = "Reports-" & Callingmodule
            ' The handles of the two text boxes are passed as 32-bit values so the collector can
            ' write progress text into them. RefreshStatus and RefreshFolderName repaint that text
            ' while loading.
            permissionsReport.PermissionsReportStatusWindowHandle = txtStatus.Handle.ToInt32
            permissionsReport.PermissionsReportFolderNameWindowHandle = txtFolderName.Handle.ToInt32
            ' The connection settings are copied onto the shared ADConnectionManager before
            ' Collect runs, so its state matches this schedule's back end.
            NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = ScheduleHelpers.BackEndDatabase
            NTFSAuditorCommon.ADConnectionManager.SQLServerName = ScheduleHelpers.SQLServerName
            NTFSAuditorCommon.ADConnectionManager.SQLServerUserName = ScheduleHelpers.SQLServerUserName
            NTFSAuditorCommon.ADConnectionManager.SQLServerUserPassword = ScheduleHelpers.SQLServerUserPassword
            NTFSAuditorCommon.ADConnectionManager.CurrentAuthMode = ScheduleHelpers.CurrentAuthMode
            ' Eight report IDs (211, 212, 214, 215, 222, 223, 224, 225) get the text boxes
            ' directly, no connection manager, and the membership and SID flags. Any other ID,
            ' such as 213, keeps the collector's own settings for these.
            If (Callingmodule = "Report214") Or (Callingmodule = "Report215") Or (Callingmodule = "Report224") Or (Callingmodule = "Report225") Or (Callingmodule = "Report211") Or (Callingmodule = "Report212") Or (Callingmodule = "Report222") Or (Callingmodule = "Report223") Then
                permissionsReport.ConnectionMGRObject = Nothing
                permissionsReport.PermissionReportFolderTexbox_PowerExport = txtStatus
                permissionsReport.PermissionReportFolderProcessingTexbox_PowerExport = txtFolderName
                permissionsReport.IncludeMembership = IncludeMembership
                permissionsReport.IncludeSID = IncludeSID
            End If
            permissionsReport.Collect(Callingmodule, 0, False, Nothing, Nothing, Nothing, tmpDbPath, Nothing, Nothing, False)

            If ScheduleHelpers.BackEndDatabase = DatabaseKind.MDB Then
                reportsDbName = _dataHandler.DbName("Reports")
            Else
                reportsDbName = _dataHandler.SingleSQLDbName("Reports")
            End If

            ' Runs once per entry of tmpDbPath. If tmpDbPath were still Nothing here, UBound would
            ' raise, and ErrHandler would log it.
            For Integer_Looper = 0 To UBound(tmpDbPath)
                ' Only index 0 passes True to FillDGrid. For example, with paths {A, B, C}, A is
                ' filled with True and B and C with False. If entry 0 is blank, no call gets True.
                Bool_IsProceedDatabase = (Integer_Looper = 0)
                ' Blank entries are skipped without touching the grid.
                If (Not ISEmpty(Trim(tmpDbPath(Integer_Looper)))) Then
                    ' Setting the folder path first makes Query return the query for that folder.
                    permissionsReport.PutUNCFolderPathName(tmpDbPath(Integer_Looper))
                    reportQuery = permissionsReport.Query
                    Call FillDGrid(_dataHandler.GGrid, permissionsReport.Query, reportsDbName, permissionsReport.GetGridHeader, False, Bool_IsProceedDatabase)
                    ' Each pass overwrites these, so after the loop they hold the last non-blank
                    ' folder's query and the store's name.
                    _lastDbName = reportsDbName
                    _lastQuery = reportQuery
                End If
            Next
            permissionsReport = Nothing
        End If

' Reached both after a normal run and through Resume CleanUp after an error.
CleanUp:
        If Not IsNothing(tmpDbPath) Then
            tmpDbPath = Nothing
        End If
        permissionsReport = Nothing
        Exit Sub

ErrHandler:
        ' Resume CleanUp clears the pending error and continues with the cleanup.
        Call WriteToLogFile(ReportExportFolderPath("NTFSSecurityAuditorErrorLog.Log"), Err.Number, Err.Description, "Schedule", "PrepareFolderPermissionsReport", Nothing)
        Resume CleanUp
    End Sub

    ''' <summary>
    ''' The collector updates this text box during one long call on the UI thread. Refresh paints
    ''' the new text at once, and DoEvents lets the form process pending messages, but only while
    ''' _isLoading is set.
    ''' </summary>
    Private Sub RefreshFolderName(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtFolderName.TextChanged
        If _isLoading Then
            txtFolderName.Refresh()
            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub

    ''' <summary>
    ''' Does the same for the status text box, so progress messages show during collection.
    ''' </summary>
    Private Sub RefreshStatus(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtStatus.TextChanged
        If _isLoading Then
            txtStatus.Refresh()
            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub

    ''' <summary>
    ''' Builds the designer controls before any handler or method above can use them.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        'This procedure is necessary for the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Returns True once the report viewer manager has built a report from the query result,
    ''' whether or not the viewer loads or the export runs. An empty query, a failed connection or
    ''' any exception gives False. strDBFullPath is a Jet file path for the MDB back end and is
    ''' passed to OpenSQLConnection otherwise.
    ''' </summary>
    Public Function ShowReportViewerEX(ByVal strReportTitle As String, ByVal StrQuery As String, ByVal strDBFullPath As String, ByVal strTimeStampFolderPath As String, ByVal strExportFormat As String, ByVal strDomainORServerName As String, ByVal strPrintOption As String, ByVal strPrinterName As String, Optional ByVal strFieldDisplayNames As String = "", Optional ByVal reportname As String = "") As Boolean
        Dim OLEDBDbConn As OleDb.OleDbConnection = Nothing
        Dim DataAdapter_1 As OleDb.OleDbDataAdapter = Nothing
        Dim DataSet_1 As System.Data.DataSet = Nothing
        Dim gobj_MainObjcManager As Pelvera.ReportViewer.Manager.Main = Nothing
        Dim gobj_SQLDataAdapter As SqlDataAdapter = Nothing
        Dim gobj_SQLDbConn As SqlConnection = Nothing
        Dim strColumnNames() As String = Nothing
        Dim ExcelFileName As String = String.Empty
        Dim boolResult As Boolean = False
        Dim boolreportviewer As Boolean = False
        Try

            Dim Integer_Looper As Integer
            Dim boolIsConnected As Boolean = False

            ' The jump leaves the Try block, so Finally still runs and sets the result to False.
            If ISEmpty(StrQuery) Then
                GoTo ExitFunction
            End If
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            ' The full version passes False as the viewer flag to the manager's constructor, and
            ' any other version passes True.
            If GB_FullVersion = True Then
                boolreportviewer = False
            Else
                boolreportviewer = True
            End If
            If BackEndDatabase = DatabaseKind.MDB Then
                boolIsConnected = OpenOLEDBConnection(OLEDBDbConn, strDBFullPath)
            Else
                boolIsConnected = OpenSQLConnection(gobj_SQLDbConn, strDBFullPath)
            End If

            If boolIsConnected Then
                If BackEndDatabase = DatabaseKind.MDB Then
                    DataAdapter_1 = New OleDb.OleDbDataAdapter(StrQuery, OLEDBDbConn)
                    DataSet_1 = New System.Data.DataSet
                    ' The table name "ResultTable" is what the renaming and
                    ' CreateReportUsingDataTable look up below.
                    DataAdapter_1.Fill(DataSet_1, "ResultTable") ' Execute the given Query
                Else
                    gobj_SQLDataAdapter = New SqlDataAdapter(StrQuery, gobj_SQLDbConn)
                    DataSet_1 = New System.Data.DataSet
                    gobj_SQLDataAdapter.Fill(DataSet_1, "ResultTable")
                    ' On SQL Server the connection is closed right after the fill. The OLE DB
                    ' connection stays open until the close after the report is built.
                    gobj_SQLDataAdapter = Nothing
                    CloseSQLConnection(gobj_SQLDbConn, True)
                End If

                ' Resets the legacy Err object so no earlier error value stays set.
                Err.Clear()
                If Not ISEmpty(strFieldDisplayNames) Then
                    ' The names are tab-separated, and element 0 is ignored. For example,
                    ' "x<Tab>Folder<Tab>Owner" renames column 0 to "Folder" and column 1 to
                    ' "Owner". More names than columns makes Columns(index) throw, which is caught
                    ' and returns False.
                    strColumnNames = strFieldDisplayNames.Split(Chr(9))
                    For Integer_Looper = 1 To strColumnNames.GetLength(0) - 1
                        DataSet_1.Tables("ResultTable").Columns(Integer_Looper - 1).ColumnName = strColumnNames(Integer_Looper)
                    Next
                End If
                Err.Clear()
                gobj_MainObjcManager = New Pelvera.ReportViewer.Manager.Main("NTFS Security Auditor", "2.0", "NTFSSecurityAuditor", Application.StartupPath, ApplicationPath("NTFSSecurityAuditorErrorLog.Log"), boolreportviewer, "", 10, False, False, True, False)

                ' Every format except Archive gets the same "Report Name" header, and both
                ' branches add it identically. The header keeps the title as given, because the
                ' replacements below happen afterwards.
                If strExportFormat <> "Archive" Then
                    If strExportFormat <> "CSV" Then
                        gobj_MainObjcManager.AddReportHeader("Report Name", strReportTitle)
                    Else
                        gobj_MainObjcManager.AddReportHeader("Report Name", strReportTitle)
                    End If
                End If
                ' The cleaned title is passed as the export name under strTimeStampFolderPath and
                ' to SaveArchiveHistory. For example, "Perms: A/B" becomes "Perms- A-B".
                strReportTitle = strReportTitle.Replace(":", "-")
                strReportTitle = strReportTitle.Replace("/", "-")
                strReportTitle = strReportTitle.Replace("=", "-")
                If gobj_MainObjcManager.CreateReportUsingDataTable(DataSet_1.Tables("ResultTable")) Then
                    If gobj_MainObjcManager.LoadReportViewer() Then

                        ' Archive is exported in CSV format.
                        If strExportFormat = "Archive" Then
                            gobj_MainObjcManager.Export(strTimeStampFolderPath, strReportTitle, "CSV", True, "")
                        Else
                            gobj_MainObjcManager.Export(strTimeStampFolderPath, strReportTitle, strExportFormat, True, "")
                        End If
                        ' History is saved only when the viewer loaded and the export call ran.
                        Call SaveArchiveHistory(strReportTitle, strTimeStampFolderPath, strReportTitle, _taskType, GetArchive_FormatDetails(strTimeStampFolderPath), strDomainORServerName)
                    End If
                    ' Printing depends only on strPrintOption and on the report being created, not
                    ' on the viewer loading. The file name passed in is empty.
                    If strPrintOption = "Y" Then
                        gobj_MainObjcManager.PrintReportData(strPrinterName, ExcelFileName, strReportTitle, strExportFormat, True, False, 8.5D, 11D, "", 0.25D, 0.25D, 0.25D, 0.25D)
                    End If
                    boolResult = True
                End If
                If BackEndDatabase = DatabaseKind.MDB Then
                    CloseOLEDBConnection(OLEDBDbConn)
                Else
                    CloseSQLConnection(gobj_SQLDbConn, False)
                End If
            End If
            GoTo ExitFunction
        Catch Ex As Exception
            Call WriteToLogFile(NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), Err.Number, Err.Description, "Schedule", "ShowReportViewerEx", "")
            boolResult = False
        Finally
            ' Assigned in Finally so that every exit path, including the empty-query jump and the
            ' Catch, sets the return value.
            ShowReportViewerEX = boolResult
            gobj_MainObjcManager = Nothing
            ' Closes any connection still referenced. CloseOLEDBConnection sets its ByRef argument
            ' to Nothing, so an OLE DB connection already closed above is skipped here.
            If BackEndDatabase = DatabaseKind.MDB Then
                If Not OLEDBDbConn Is Nothing Then
                    CloseOLEDBConnection(OLEDBDbConn)
                End If
            Else
                If Not gobj_SQLDbConn Is Nothing Then
                    CloseSQLConnection(gobj_SQLDbConn, False)
                End If
            End If
        End Try
ExitFunction:
    End Function

    ''' <summary>
    ''' Closes, disposes and clears the caller's variable through ByRef. A connection that is not
    ''' open (closed or broken) is disposed by the second block. Passing Nothing makes the State
    ''' access throw, and the empty Catch swallows that, so such a call does nothing.
    ''' </summary>
    Public Sub CloseOLEDBConnection(ByRef dbConnection As OleDb.OleDbConnection)
        Try
            If dbConnection.State = System.Data.ConnectionState.Open Then
                dbConnection.Close()
                dbConnection.Dispose()
                dbConnection = Nothing
            End If
            If Not dbConnection Is Nothing Then
                dbConnection.Close()
                dbConnection.Dispose()
                dbConnection = Nothing
            End If
        Catch Ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Opens a Jet 4.0 connection to the file at DataSource and returns whether Open succeeded. On
    ''' failure the caller's variable may still hold the unopened connection, which
    ''' ShowReportViewerEX's Finally then closes.
    ''' </summary>
    Public Function OpenOLEDBConnection(ByRef dbConnection As OleDb.OleDbConnection, ByVal DataSource As String) As Boolean
        Dim boolIsSuccess As Boolean
        'In this function a connection is opened
        boolIsSuccess = False
        Try
            dbConnection = New OleDb.OleDbConnection("Provider = Microsoft.jet.oledb.4.0; data source = " & DataSource)
            dbConnection.Open()
            boolIsSuccess = True
        Catch Ex As Exception
            boolIsSuccess = False
        Finally
            OpenOLEDBConnection = boolIsSuccess
        End Try
    End Function

    ''' <summary>
    ''' Copies every grid row into the table tblPermissions of a newly created Jet file named
    ''' TempPermissionForPrint.ark inside strDBPath. The table layout is chosen by the numeric part
    ''' of strReportID, and each cell is written to the field named by its column's header text.
    ''' </summary>
    Public Function SavePermissionDataInMDBForReportViwer(ByVal objGrid As DataGridView, ByVal strReportID As String, ByVal strDBPath As String) As Boolean

        Dim q As Integer
        Dim boolReturn As Boolean
        Dim iGrid As Integer
        Dim rname As String
        Dim gobj_ADOConnection As Object = Nothing
        Dim gobj_ADORecordset As Object = Nothing
        Dim intCases As Integer
        Dim str As String
        Dim Stringarray_Builtinreport As Object
        strDBPath = strDBPath & "\TempPermissionForPrint.ark"
        boolReturn = False
        Try

            ' Dir returns a non-empty name only when the file exists, so an old copy is deleted
            ' before CreateMDB makes a new one.
            If Len(Dir(strDBPath, FileAttribute.Normal)) Then
                Kill(strDBPath)
            End If
            ' Plain comma-separated header texts serve as the field names, so the CREATE TABLE
            ' column names below must equal the grid headers.
            str = BuildHeaderList(objGrid, True)

            Stringarray_Builtinreport = str.Split(",")
            'Check which report is being exported and create a zero length table for that report type
            If strReportID <> "" Then
                ' "Report222" becomes 222. An empty ID leaves intCases at 0, which takes the Else
                ' branch and returns False. A remainder that is not a number throws and is caught.
                intCases = Replace(strReportID, "Report", "")
            End If
            ' Reports 214 and 224 share one layout, and 215 and 225 share another. Any ID without
            ' a layout here, for example 216, skips to lbl1 and returns False without creating a
            ' file.
            If intCases = 222 Then
                rname = "Create table [tblPermissions] ([User Name] Text(255), [Folder Path] Text(255), [Sub-Folders] Text(255), [Owner] Text(255), [Security] Text(255), [Inherited] Text(6), [Apply To] Text(255))"
            ElseIf intCases = 211 Then
                rname = "Create table [tblPermissions] ([Folder Path] Text(255), [Sub-Folders] Text(255), [Owner] Text(255), [User Name] TEXT(255), [Security] Text(255), [Inherited] Text(6), [Apply To] Text(255))"
            ElseIf intCases = 223 Then
                rname = "Create table [tblPermissions] ([User name] Text(255), [Folder/File Name] Text(255), [Folder/File Type]  Text(35), [Folder/File Path] Text(255), [Owner] Text(255), [Security] Text(255), [Inherited] Text(6), [Apply To] Text(255))"
            ElseIf intCases = 212 Then
                rname = "Create table [tblPermissions] ([Folder/File Path] Text(255), [Folder/File Name] Text(255),[Folder/File Type] Text(255), [Owner] Text(255), [User Name] Text(255), [Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255))"
            ElseIf intCases = 213 Then
                rname = "Create table [tblPermissions] ([Folder Path] Text(255), [Sub-Folders] Text(255), [Owner] Text(255), [User Name] TEXT(255), [Security] Text(255), [Inherited] Text(6), [Apply To] Text(255),[Type(Inherited & Explicit)] memo)"
            ElseIf intCases = 224 Then
                rname = "Create table [tblPermissions] ([Folder Path] Text(255), [Sub-Folders] Text(255), [Owner] Text(255), [User/Group Name] TEXT(255), [Type (Inherited & Explicit)]memo,[Effective Permissions] memo)"
            ElseIf intCases = 214 Then
                rname = "Create table [tblPermissions] ([Folder Path] Text(255), [Sub-Folders] Text(255), [Owner] Text(255), [User/Group Name] TEXT(255), [Type (Inherited & Explicit)]memo,[Effective Permissions] memo)"
            ElseIf intCases = 215 Then
                rname = "Create table [tblPermissions] ([Folder/File Path] Text(255), [Folder/File Name] Text(255),[Folder/File Type] Text(255), [Owner] Text(255), [User/Group Name] Text(255), [Type (Inherited & Explicit)] memo,[Effective Permissions] memo)"
            ElseIf intCases = 225 Then
                rname = "Create table [tblPermissions] ([Folder/File Path] Text(255), [Folder/File Name] Text(255),[Folder/File Type] Text(255), [Owner] Text(255), [User/Group Name] Text(255), [Type (Inherited & Explicit)] memo,[Effective Permissions] memo)"
            Else
                GoTo lbl1
            End If

            If CreateMDB(strDBPath) Then
                gobj_ADOConnection = CreateObject("ADODB.Connection")
                gobj_ADORecordset = CreateObject("ADODB.RecordSet")
                If OpenConnection(gobj_ADOConnection, strDBPath) Then
                    ' The CREATE TABLE returns no rows (adExecuteNoRecords).
                    gobj_ADOConnection.execute(rname, , adExecuteNoRecords)
                    ' The condition 1=2 opens an empty, updatable recordset, so rows can be
                    ' appended with AddNew without reading existing data.
                    If OpenRecordSet(gobj_ADORecordset, "SELECT * FROM [tblPermissions] WHERE 1=2", gobj_ADOConnection, CursorType.adOpenForwardOnly, LockType.adLockOptimistic, CursorLocation.adUseServer) Then

                        For q = 0 To objGrid.RowCount - 1
                            ' Cleared per row so the check after Update reflects only this row. A
                            ' failing row is logged and stops the copy.
                            Err.Clear()
                            gobj_ADORecordset.AddNew()

                            For iGrid = 0 To objGrid.ColumnCount - 1
                                ' Grid column iGrid is written to the field named by the iGrid-th
                                ' trimmed header, so both lists must have the same order and
                                ' length.
                                gobj_ADORecordset(Trim(Stringarray_Builtinreport(iGrid))) = objGrid.Rows(q).Cells(iGrid).Value
                            Next

                            gobj_ADORecordset.Update()

                            If Err.Number <> 0 Then
                                boolReturn = False
                                Call WriteToLogFile(NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), Err.Number, Err.Description, "frmBuiltinReport", "SaveInsightDataInMDBForReportViwer", "")
                                Exit For
                            End If
                        Next
                        boolReturn = True
                    End If
                End If
            End If
lbl1:
        Catch Ex As Exception
            Call WriteToLogFile(NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), Err.Number, Err.Description, "frmBuiltinReport", "SavePermissionDataInMDBForReportViwer", "")
            boolReturn = False
        Finally
            ' Runs on every path, including the unsupported-report jump where both objects are
            ' still Nothing.
            Call CloseConnection(gobj_ADOConnection)
            Call CloseRecordset(gobj_ADORecordset, True)
            SavePermissionDataInMDBForReportViwer = boolReturn
        End Try

    End Function

    ''' <summary>
    ''' Adds one text-named column per grid header to the caller's ResultTable, then copies the rows
    ''' by position. A grid with no columns gives a Nothing header list and returns False. Duplicate
    ''' header texts, or a table that already has those columns, make Columns.Add throw, which is
    ''' logged and returns False.
    ''' </summary>
    Public Function SavePermissionDataInTableForReportViwer(ByVal objGrid As DataGridView, ByRef ResultTable As DataTable) As Boolean

        Dim q As Integer
        Dim boolReturn As Boolean
        Dim iGrid As Integer
        Dim Column As String
        boolReturn = False

        Dim strheader As String

        Dim objrow As DataRow
        Try
            strheader = BuildHeaderList(objGrid, True)
            If Not strheader Is Nothing Then

                Dim strcolheader As Object
                strcolheader = strheader.Split(",")
                For Each Column In strcolheader
                    ResultTable.Columns.Add(Column)
                Next

                For q = 0 To objGrid.RowCount - 1
                    Err.Clear()
                    objrow = ResultTable.NewRow()

                    For iGrid = 0 To objGrid.ColumnCount - 1
                        ' Cells are matched by index, so the column count of ResultTable must
                        ' cover the grid's ColumnCount.
                        objrow(iGrid) = objGrid.Rows(q).Cells(iGrid).Value
                    Next
                    ResultTable.Rows.Add(objrow)
                    If Err.Number <> 0 Then
                        boolReturn = False
                        Call WriteToLogFile(NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), Err.Number, Err.Description, "frmBuiltinReport", "SaveInsightDataInTableForReportViwer", "")
                        Exit For
                    End If
                Next
                boolReturn = True

            End If

        Catch ex As Exception
            Call WriteToLogFile(NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), Err.Number, Err.Description, "frmExporter", "SavePermissionDataInTableForReportViewer", "")
            boolReturn = False
        Finally
            SavePermissionDataInTableForReportViwer = boolReturn
        End Try
    End Function

    ''' <summary>
    ''' Joins the grid's header texts with commas. When hasQuotes is False, each name is wrapped in
    ''' brackets. For example, headers Owner and Security give "[Owner],[Security]", or
    ''' "Owner,Security" when hasQuotes is True. A grid with no columns returns Nothing.
    ''' </summary>
    Private Function BuildHeaderList(ByRef obj As DataGridView, Optional ByVal hasQuotes As Boolean = False) As String
        Dim k As Short
        Dim strReturnHeader As String = Nothing
        Dim str As String = Nothing
        If obj.ColumnCount > 0 Then
            If Not hasQuotes Then
                str = str & "[" & obj.Columns(0).HeaderText & "]"
                For k = 1 To obj.ColumnCount - 1
                    str = str & ",[" & obj.Columns(k).HeaderText & "]"
                Next
            Else
                str = str & obj.Columns(0).HeaderText
                For k = 1 To obj.ColumnCount - 1
                    str = str & "," & obj.Columns(k).HeaderText
                Next
            End If
        End If

        strReturnHeader = str
        BuildHeaderList = strReturnHeader
    End Function

    ''' <summary>
    ''' Creates a new, empty Jet database file at strPath through the ADOX catalog. Any error is
    ''' logged and returns False. SavePermissionDataInMDBForReportViwer deletes an existing file
    ''' before calling this.
    ''' </summary>
    Public Function CreateMDB(ByVal strPath As String) As Boolean
        On Error GoTo ErrHandler

        Dim objAdoxCatalog As Object
        Dim boolReturn As Boolean

        boolReturn = True

        'Create the file.
        objAdoxCatalog = CreateObject("ADOX.Catalog")
        objAdoxCatalog.Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strPath)

        objAdoxCatalog = Nothing

        CreateMDB = boolReturn

        Exit Function

ErrHandler:
        Call WriteToLogFile(NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), Err.Number, Err.Description, "Schedule", "CreateMDB", "")

        CreateMDB = False
    End Function

    ''' <summary>
    ''' Deletes rows from Astr_TableName in the database opened by OpenConnection, adding " Where "
    ''' and the condition only when one is given. For example, ("tblX", db, "ID=3") runs "Delete
    ''' from tblX Where ID=3", and an empty condition deletes every row. Any error closes the
    ''' connection and returns False.
    ''' </summary>
    Public Function Zap(ByVal Astr_TableName As String, ByVal Astr_DbName As String, Optional ByVal astrCondition As String = "") As Boolean
        On Error GoTo ErrHandler
        Dim connection As Object
        connection = CreateObject("ADODB.Connection")

        OpenConnection(connection, Astr_DbName)
        connection.Execute("Delete from " & Astr_TableName & IIf(Len(astrCondition) > 0, " Where " & astrCondition, ""), , adExecuteNoRecords)
        Call CloseConnection(connection)

        Zap = True
        Exit Function

ErrHandler:
        ' connection is assigned before any step that can fail, so it can be closed here.
        If Not IsNothing(connection) Then
            Call CloseConnection(connection)
        End If
        Zap = False
    End Function

    ''' <summary>
    ''' Runs the same DELETE through OpenDBConnectionEx. It returns True only when the connection
    ''' opens and Execute completes. Otherwise it keeps the function's default of False, and
    ''' exceptions are logged after the connection is closed.
    ''' </summary>
    Public Function ZapSQLTable(ByVal Astr_TableName As String, ByVal Astr_DbName As String, Optional ByVal astrCondition As String = "") As Boolean
        Dim Adodbcon As Object = Nothing
        Try
            If OpenDBConnectionEx(Adodbcon, Astr_DbName) Then
                Adodbcon.Execute("Delete from " & Astr_TableName & IIf(Len(astrCondition) > 0, " Where " & astrCondition, ""), , adExecuteNoRecords)
                ZapSQLTable = True
            End If
            Call CloseDBConnectionEx(Adodbcon)
        Catch ex As Exception
            Call WriteToLogFile(NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), Err.Number, Err.Description, "Schedule", "ZapSQLTable", "")
            Call CloseDBConnectionEx(Adodbcon)
        End Try
    End Function

    Private Sub HandleFontChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.FontChanged
    End Sub

End Class
