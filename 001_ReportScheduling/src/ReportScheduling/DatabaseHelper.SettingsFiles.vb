' Reads and writes the program's small XML settings files and a few database tables, and hands
' result tables to a report viewer. Database settings and task schedules each live in a DataSet
' serialised to XML. The CheckandCreate routines first write an empty DataSet when the file is
' missing. The Create routines then read it back, replace or upsert one row, and write the whole
' DataSet out again, while RemoveFromTaskXML deletes a task row by the same TaskName key. The MDB
' or SQL back end is chosen from the shared back-end setting on each call, and errors are logged
' rather than raised, so callers see only a False result, an unchanged file or a partly filled
' list.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System
Imports System.IO
Imports NTFSAuditorCommon.mGlob
Imports System.Windows.Forms
Imports System.Linq
Imports System.Security.Principal
Imports System.Runtime.InteropServices
Imports System.Xml
Imports System.Data

Namespace ReportScheduling
Partial Module DatabaseHelper

    ''' <summary>
    ''' Becomes the DataSet name, and so the root element name, of the database settings file.
    ''' </summary>
    Public Const DATABASE_PROFILE As String = "DATABASEPROFILE"
    Public Const SCHEDULE_PROFILE As String = "Schedules"

    ''' <summary>
    ''' Marker task name for a search that was never saved; LoadSavedSearchReports matches it
    ''' without regard to case.
    ''' </summary>
    Public Const UNSAVED_SEARCH As String = "<New search(unsaved)>"

    ''' <summary>
    ''' Passes the window handle to the User32 call. Passing 0 releases the lock again, which
    ''' ShowReportViewerForPermissionReports does after building the report.
    ''' </summary>
    Public Function LockWindowUpdate(ByVal hwndLock As Integer) As Integer
        Return WindowsNetwork.User32.LockWindowUpdate(hwndLock)
    End Function

    ''' <summary>
    ''' Rebuilds the stored host list for one scan profile in the resource-prefixed
    ''' tblProfileComputerList table. The existing rows for the profile are deleted before the new
    ''' list is fetched, so if the profile type or the computer list cannot be obtained, the profile
    ''' is left with no rows and the result is False.
    ''' </summary>
    Public Function SaveComputerListForScanProfileSQL(ByVal strDatabaseName As String, ByVal strProfileName As String, ByVal strDomainName As String, ByVal StrResName As String) As Boolean
        On Error GoTo ErrHandler
        Dim lngLoop As Integer
        Dim objDBConn, objComputerListRecordset As Object
        Dim arrComputerList As Object = Nothing
        Dim arrComputerNameOnly As Object = Nothing
        Dim PropType As NTFSAuditorCommon.mVariables.ScanProfileTypeEnum
        objDBConn = Nothing
        objComputerListRecordset = Nothing

        ' The result stays False unless every host row has been appended. A blank or
        ' whitespace-only profile name returns before anything is deleted.
        SaveComputerListForScanProfileSQL = False
        If ISEmpty(Trim(strProfileName)) = True Then Exit Function

        'Delete the Profile computers from the TableName if ProfileName is not nothing
        ZapSQLTable("[" + StrResName + "tblProfileComputerList" + "]", strDatabaseName, "[Profile Name] = " & Quotes(strProfileName))

        ' The profile type read here is stored on every new row. If it cannot be read, nothing is
        ' inserted after the delete above.
        If GetScanProfileType(strProfileName, PropType) Then
            If DomainTreeForms.DomainScanFunctions.GetComputerListForScanProfile(strProfileName, strDomainName, arrComputerList, arrComputerNameOnly, NTFSAuditorCommon.mGlob.CurrentPathNew("", True), NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True)) Then
                If Not IsNothing(arrComputerList) Then
                    If OpenDBConnectionEx(objDBConn, strDatabaseName) Then
                        ' WHERE 1=2 matches no rows, so the recordset opens empty and serves only
                        ' as a cursor for appending new rows.
                        If NTFSAuditorCommon.mGlob.OpenRecordsetEx(objDBConn, objComputerListRecordset, "SELECT * FROM [" + StrResName + "tblProfileComputerList" + "] WHERE 1=2") Then
                            ' One row is written per array element. For a list of three hosts,
                            ' indices 0 to 2 give three rows, each with the same profile name,
                            ' type and domain.
                            For lngLoop = 0 To UBound(arrComputerList)
                                objComputerListRecordset.AddNew()
                                objComputerListRecordset("Profile Name") = strProfileName
                                objComputerListRecordset("Profile Type") = PropType
                                objComputerListRecordset("Domain Name") = strDomainName
                                objComputerListRecordset("Host Name") = arrComputerList(lngLoop)
                                objComputerListRecordset.Update()
                            Next
                            ' Set only after the whole loop completes. An error part way through
                            ' jumps to ErrHandler with the result still False, although rows
                            ' already added stay in the table.
                            SaveComputerListForScanProfileSQL = True
                            CloseRecordsetEx(objComputerListRecordset)
                        End If
                        CloseDBConnectionEx(objDBConn)
                    End If
                End If
            End If
        End If
' Reached both by normal fall-through and by Resume from the error handler, so the recordset and
' the connection get a close call on either path.
CleanUp:
        If Not objComputerListRecordset Is Nothing Then
            CloseRecordsetEx(objComputerListRecordset)
        End If
        If Not objDBConn Is Nothing Then CloseDBConnectionEx(objDBConn)
        Exit Function
' Logs the error number and description, then resumes at CleanUp so the open objects are still
' closed. The function returns whatever result was set before the error.
ErrHandler:
        Call NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "SaveComputerListForScanProfileSQL")
        Resume CleanUp
    End Function

    ''' <summary>
    ''' If the file does not exist, an empty DataSet named DATABASE_PROFILE is written first so that
    ''' CreateDatabaseXMLFile has a file to read. The settings row itself is always written by
    ''' CreateDatabaseXMLFile.
    ''' </summary>
    Public Sub CheckandCreateDatabaseSettings(ByVal SettingsFileName As String, ByVal Database As String, Optional ByVal IsWindows As Boolean = False, Optional ByVal SQLServerName As String = "", Optional ByVal SQLServerUserName As String = "", Optional ByVal EnumSettings As Integer = 0)
        Dim ProfileDS As DataSet = New DataSet(DATABASE_PROFILE)
        Try
            ' An empty DataSet serialises to a bare root element, so the following read finds no
            ' table and the create branch runs.
            If Not File.Exists(SettingsFileName) Then
                ProfileDS.WriteXml(SettingsFileName)
            End If
            CreateDatabaseXMLFile(SettingsFileName, Database, IsWindows, SQLServerName, SQLServerUserName, EnumSettings)
        Catch ex As Exception
            Call NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "CheckandCreateDatabaseSettings")
        Finally
            ProfileDS = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Create or update the database settings in the XML settings file.
    ''' </summary>
    Public Sub CreateDatabaseXMLFile(ByVal FilePath As String, ByVal Database As String, Optional ByVal IsWindows As Boolean = False, Optional ByVal SQLServerName As String = Nothing, Optional ByVal SQLServerUserName As String = Nothing, Optional ByVal EnumSettings As Integer = 0)
        ' Keeps exactly one settings row. A file with no table gets a new five-column table, and a
        ' file that already has a table gets its rows cleared and one fresh row written. Read or
        ' write errors are logged and leave the file as it was.
        Dim ProfileDS As DataSet = New DataSet(DATABASE_PROFILE)
        Try
            ProfileDS.ReadXml(FilePath)
            ' True for a freshly created, empty settings file.
            If ProfileDS.Tables.Count <= 0 Then
                Dim DatabaseTable As DataTable = New DataTable("Database Details")
                ' Columns added by name alone are String columns, so the Boolean and the enum
                ' value are stored as text, for example "True" and "0".
                DatabaseTable.Columns.Add("DATABASE")
                DatabaseTable.Columns.Add("Iswindows")
                DatabaseTable.Columns.Add("SQLServerName")
                DatabaseTable.Columns.Add("SQLServerUserName")
                DatabaseTable.Columns.Add("EnumMode")
                Dim databaseRow As DataRow = DatabaseTable.NewRow()
                databaseRow(0) = Database
                databaseRow(1) = IsWindows
                databaseRow(2) = SQLServerName
                databaseRow(3) = SQLServerUserName
                databaseRow(4) = EnumSettings
                DatabaseTable.Rows.Add(databaseRow)
                databaseRow = Nothing
                ' Add table to dataset
                If Not ProfileDS.Tables.Contains(DatabaseTable.TableName) Then
                    ProfileDS.Tables.Add(DatabaseTable)
                End If
                DatabaseTable = Nothing
            Else
                ' The existing first table is assumed to have at least five columns in the same
                ' order as the create branch. The values are set by position, not by column name.
                ProfileDS.Tables(0).Rows.Clear()
                Dim databaseRow As DataRow = ProfileDS.Tables(0).NewRow()
                databaseRow(0) = Database
                databaseRow(1) = IsWindows
                databaseRow(2) = SQLServerName
                databaseRow(3) = SQLServerUserName
                databaseRow(4) = EnumSettings
                ProfileDS.Tables(0).Rows.Add(databaseRow)
                databaseRow = Nothing
            End If
            ' Marks the rows unchanged so that WriteXml writes the plain current data.
            ProfileDS.AcceptChanges()
            ProfileDS.WriteXml(FilePath)
        Catch ex As Exception
            Call NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "CreateProfileXMLFile")
        Finally
            ProfileDS = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Create the task schedule settings file (Schedules.xml) if it does not exist and write the task to it.
    ''' </summary>
    Public Sub CheckandCreateTaskSettings(ByVal SettingsFileName As String, ByVal TaskName As String, ByVal BackEnd As String)
        ' Writes an empty DataSet named SCHEDULE_PROFILE when the file is missing, then adds or
        ' updates the task through CreateTaskXMLFile.
        Dim Scheduler As DataSet = New DataSet(SCHEDULE_PROFILE)
        Try
            If Not File.Exists(SettingsFileName) Then
                Scheduler.WriteXml(SettingsFileName)
            End If
            CreateTaskXMLFile(SettingsFileName, TaskName, BackEnd)
        Catch ex As Exception
            Call NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "CheckandCreateTaskSettings")
        Finally
            Scheduler = Nothing
        End Try
    End Sub
    ''' <summary> Create or update the task schedule entry in the task schedule XML file.</summary>
    Public Sub CreateTaskXMLFile(ByVal FilePath As String, ByVal TaskName As String, ByVal BackEnd As String)
        ' Upserts one task row keyed by TaskName. A new file gets a two-column table with TaskName
        ' as primary key. In an existing file, a row with the same name has its BackEnd replaced,
        ' and any other name is appended.
        Dim Scheduler As DataSet = New DataSet(SCHEDULE_PROFILE)

        Try
            Scheduler.ReadXml(FilePath)
            If Scheduler.Tables.Count <= 0 Then
                Dim SchedulerTable As DataTable = New DataTable("Database Details")
                SchedulerTable.Columns.Add("TaskName")
                SchedulerTable.Columns.Add("BackEnd")
                ' The primary key lets a second TaskName with the same value be rejected by the
                ' table instead of stored twice.
                SchedulerTable.PrimaryKey = New DataColumn() {SchedulerTable.Columns("TaskName")}
                Dim schedulerRow As DataRow = SchedulerTable.NewRow()
                schedulerRow(0) = TaskName
                schedulerRow(1) = BackEnd
                SchedulerTable.Rows.Add(schedulerRow)
                schedulerRow = Nothing
                ' Add table to dataset
                If Not Scheduler.Tables.Contains(SchedulerTable.TableName) Then
                    Scheduler.Tables.Add(SchedulerTable)
                End If
                SchedulerTable = Nothing
            Else
                ' The key is not kept in the written XML, so it is set again after each read to
                ' make Rows.Find work. If the file already holds two rows with the same TaskName,
                ' setting the key throws, the error is logged and the file is not rewritten.
                Scheduler.Tables(0).PrimaryKey = New DataColumn() {Scheduler.Tables(0).Columns("TaskName")}
                ' Find compares the given value against the TaskName key column and returns
                ' Nothing when there is no match.
                Dim schedulerRow As DataRow = Scheduler.Tables(0).Rows.Find(TaskName)
                If schedulerRow IsNot Nothing Then
                    schedulerRow(0) = TaskName
                    schedulerRow(1) = BackEnd
                Else
                    schedulerRow = Scheduler.Tables(0).NewRow()
                    schedulerRow(0) = TaskName
                    schedulerRow(1) = BackEnd
                    Scheduler.Tables(0).Rows.Add(schedulerRow)
                End If
                schedulerRow = Nothing

            End If
            Scheduler.AcceptChanges()
            Scheduler.WriteXml(FilePath)
        Catch ex As Exception
            Call NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "CreateTaskXMLFile")
        Finally
            Scheduler = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Remove the task's row from the task schedule XML file when a task schedule is removed.
    ''' </summary>
    Public Sub RemoveFromTaskXML(ByVal FilePath As String, ByVal TaskName As String)
        ' Deletes the row whose TaskName matches and rewrites the file. A missing file, or a file
        ' with no table, makes the read or the Tables(0) access throw, and that exception is only
        ' logged.
        Dim scheduler As DataSet = New DataSet(SCHEDULE_PROFILE)
        Dim foundRowIndex As Integer
        Try
            scheduler.ReadXml(FilePath)
            ' Tables.Count is never negative, so this branch always runs.
            If Not scheduler.Tables.Count < 0 Then
                scheduler.Tables(0).PrimaryKey = New DataColumn() {scheduler.Tables(0).Columns("TaskName")}
                foundRowIndex = 0
                ' When Find returns Nothing, IndexOf gives -1, so an unknown task name leaves the
                ' rows unchanged. The file is still rewritten below.
                foundRowIndex = scheduler.Tables(0).Rows.IndexOf(scheduler.Tables(0).Rows.Find(TaskName))
                If (foundRowIndex > -1) Then
                    scheduler.Tables(0).Rows.RemoveAt(foundRowIndex)

                End If
                scheduler.Tables(0).AcceptChanges()
                scheduler.WriteXml(FilePath)
            End If
        Catch ex As Exception
            Call NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "RemoveFromTaskXML")
        End Try
    End Sub

    ''' <summary>
    ''' Builds a report from ResultTable and either shows it in the viewer window or opens the
    ''' export dialog, depending on iReportViewerShowType. Returns True only when that final step
    ''' reports success. An empty table returns False without creating a viewer.
    ''' </summary>
    Public Function ShowReportViewerForPermissionReports(ByVal ObjFrm As Object, ByVal ResultTable As DataTable, _
                                                         ByVal iReportViewerShowType As NTFSAuditorCommon.mVariables.ReportViewerShowTypeEnum, _
                                                         Optional ByVal FieldDisplayName As String = "", _
                                                         Optional ByVal strDomainName As String = "Nothing", _
                                                         Optional ByVal strHostName As String = "Nothing", _
                                                         Optional ByVal ReportGeneratedDate As String = Nothing) As Boolean
        Dim Error_Renamed As Short
        Dim final_ As String = String.Empty
        Dim Obj_Excel As Object
        Dim dsResult As DataSet = Nothing : Error_Renamed = 0 : Obj_Excel = New Object()
        Dim rv As Pelvera.ReportViewer.Manager.Main = Nothing : Dim strReportName As String = "" : Dim arrReportName() As String = Nothing
        Dim dtResult As DataTable = New DataTable("ResultTable") : Dim blnHasRows As Boolean = False : Dim EVALTYPE As Boolean
        Try
            ' The viewer receives True only when gVssEvalType equals 1.
            If (gVssEvalType = 1) Then
                EVALTYPE = True
            Else
                EVALTYPE = False
            End If
            strReportName = ObjFrm.ReportHeaderName
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            ' Freezes repainting of the calling form while the report is built. The form handle is
            ' read late-bound because ObjFrm is typed Object.
            LockWindowUpdate(ObjFrm.Handle.ToInt32)
            blnHasRows = IIf(ResultTable.Rows.Count > 0, True, False)

            If blnHasRows = True Then
                Err.Clear()
                ' The two constructor calls differ only in the four trailing Boolean arguments,
                ' one set for window mode and the other for export mode.
                If iReportViewerShowType = NTFSAuditorCommon.mVariables.ReportViewerShowTypeEnum.ShowReportViewWindow Then
                    rv = New Pelvera.ReportViewer.Manager.Main("NTFS Security Auditor", "2.0", NTFS_AUDITOR, NTFSAuditorCommon.mGlob.CurrentPath("", False), _
                                                              NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), EVALTYPE, gstrLicenseDisplayName, 10, True, False, True, False)
                Else
                    rv = New Pelvera.ReportViewer.Manager.Main("NTFS Security Auditor", "2.0", NTFS_AUDITOR, NTFSAuditorCommon.mGlob.CurrentPath("", False), _
                                                              NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), EVALTYPE, gstrLicenseDisplayName, 10, False, True, True, False)
                End If
                ' Each colon, slash and equals sign is replaced with a dash, so a header name of
                ' "Share: C:/Data" becomes "Share- C--Data".
                strReportName = strReportName.Replace(":", "-")
                strReportName = strReportName.Replace("/", "-")
                strReportName = strReportName.Replace("=", "-")
                rv.AddReportHeader("Report Name", strReportName)
                If Not String.IsNullOrEmpty(ReportGeneratedDate) Then
                    rv.AddReportHeader("Generated on", ReportGeneratedDate)
                End If
                ' The header is skipped only when both names keep their default text "Nothing". A
                ' non-empty domain wins, so a call that passes only a host name gets a Domain
                ' header reading Nothing; a Server header is added only when the domain is an
                ' empty string.
                If Not (strDomainName = "Nothing" And strHostName = "Nothing") Then
                    If strDomainName <> "" Then
                        rv.AddReportHeader("Domain ", strDomainName)
                    Else
                        rv.AddReportHeader("Server ", strHostName)
                    End If
                End If
                ' If creating the report from the table fails, Error_Renamed stays 0 and the
                ' function returns False.
                If (rv.CreateReportUsingDataTable(ResultTable)) Then
                    If iReportViewerShowType = NTFSAuditorCommon.mVariables.ReportViewerShowTypeEnum.ShowReportViewWindow Then
                        If rv.LoadReportViewer = True Then
                            Error_Renamed = -1
                        End If
                    Else
                        ' In export mode the viewer must load before the export dialog is shown,
                        ' and only a True result from the dialog counts as success.
                        If rv.LoadReportViewer() Then
                            If rv.ShowExportDialog = True Then
                                Error_Renamed = -1
                            End If
                        End If
                    End If
                End If
            End If
            ' Releases the repaint lock taken above.
            LockWindowUpdate(0)
        Catch ex As Exception
            Call NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "ShowReportViewerForPermissionReports")
            Error_Renamed = 0
        Finally
            rv = Nothing
            ' CBool turns -1 into True and 0 into False. Because this runs in Finally, the return
            ' value is set on both the success path and the exception path.
            ShowReportViewerForPermissionReports = CBool(Error_Renamed)
        End Try
    End Function
    ''' <summary>
    ''' Joins the grid's header texts with commas. When blnIncludeSetBrace is False, each header is
    ''' wrapped in square brackets, giving "[Path],[Owner]" for headers Path and Owner. When it is
    ''' True, the result is "Path,Owner". A grid with no columns returns Nothing.
    ''' </summary>
    Public Function PrepareCommaSeparatedColumnsListFromGrid(ByRef GrdData As DataGridView, Optional ByVal blnIncludeSetBrace As Boolean = False) As String
        Dim ind As Short
        Dim strColumns As String = Nothing
        Dim PrepareCommaSeparatedColumnsListFromGrid_Renamed As String = Nothing
        If GrdData.ColumnCount > 0 Then
            ' strColumns starts as Nothing, and VB string concatenation treats Nothing as an empty
            ' string, so the first += gives just the first header.
            If Not blnIncludeSetBrace Then
                strColumns += "[" & GrdData.Columns(0).HeaderText & "]"
                For ind = 1 To GrdData.ColumnCount - 1
                    strColumns += ",[" & GrdData.Columns(ind).HeaderText & "]"
                Next
            Else
                strColumns += GrdData.Columns(0).HeaderText
                For ind = 1 To GrdData.ColumnCount - 1
                    strColumns += "," & GrdData.Columns(ind).HeaderText
                Next
            End If
        End If
        PrepareCommaSeparatedColumnsListFromGrid_Renamed = strColumns
        Return PrepareCommaSeparatedColumnsListFromGrid_Renamed
    End Function

    ''' <summary>
    ''' Reads every row of tblSearchReports into a list of search entries. The MDB back end uses
    ''' ADODB objects and the plain table name, while the SQL back end prefixes the table name with
    ''' the Power Search resource name. On an error the rows read so far are still returned.
    ''' </summary>
    Public Function LoadSavedSearchReports() As List(Of NTFSAuditorCommon.PowerSearchInfo)

        Dim IsConnectionOpen As Boolean
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        IsConnectionOpen = False
        Dim IsRecordSet As Boolean = False
        Dim saveReports As System.Collections.Generic.List(Of NTFSAuditorCommon.PowerSearchInfo) = New System.Collections.Generic.List(Of NTFSAuditorCommon.PowerSearchInfo)()
        Dim taskInfo As NTFSAuditorCommon.PowerSearchInfo
        Try

            ' The back-end choice is checked again before opening the recordset and again before
            ' each close, so the matching open and close helpers are always paired.
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                objConnection = CreateObject("ADODB.Connection")
                IsConnectionOpen = OpenConnection(objConnection, GObj_DataHandler.DbName(POWER_SEARCH))
            Else
                IsConnectionOpen = OpenDBConnectionEx(objConnection, GObj_DataHandler.SingleSQLDbName(POWER_SEARCH))
            End If

            If IsConnectionOpen Then
                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    objRecordset = CreateObject("ADODB.Recordset")
                    IsRecordSet = OpenRecordSet(objRecordset, "Select * from [tblSearchReports]", objConnection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockOptimistic)
                Else
                    IsRecordSet = NTFSAuditorCommon.mGlob.OpenRecordsetEx(objConnection, objRecordset, "Select * from [" & GObj_DataHandler.GetTableResName(POWER_SEARCH) & "tblSearchReports]")
                End If
                If IsRecordSet Then
                    Err.Clear()
                    Do While Not objRecordset.Eof
                        ' Rows with a null TaskName are skipped completely.
                        If Not IsDBNull(objRecordset("TaskName").value) Then
                            taskInfo = New NTFSAuditorCommon.PowerSearchInfo()
                            ' A row named as the unsaved-search marker, in any letter case, still
                            ' adds an entry to the list, but its name, description and type are
                            ' left unset.
                            If Not String.Equals(objRecordset("TaskName").value, UNSAVED_SEARCH, StringComparison.InvariantCultureIgnoreCase) Then
                                taskInfo.SearchName = objRecordset("TaskName").value.ToString()
                                taskInfo.SearchDescription = objRecordset("Description").value.ToString()
                                taskInfo.SearchType = objRecordset("ReportType").value.ToString()
                            End If
                            saveReports.Add(taskInfo)
                        End If
                        objRecordset.MoveNext()
                    Loop
                    If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                        CloseRecordset(objRecordset, True)
                    Else
                        CloseRecordsetEx(objRecordset)
                    End If
                End If
                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    CloseConnection(objConnection)
                Else
                    CloseDBConnectionEx(objConnection)
                End If
            End If
        Catch ex As Exception
            Call NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "LoadSavedSearchReports")
        End Try
        Return saveReports
    End Function

    ''' <summary>Load the saved ACE list of a Power Search task, one item per row.</summary>
    Public Sub GetSelectedAceList(ByVal strTableName As String, ByVal strTaskName As String, ByRef lstItems As List(Of String))
        ' Appends the Name values of every row for strTaskName from the given table to lstItems.
        ' Items already in the list are kept, and a value already present is not added again. The
        ' table name is prefixed with the Power Search resource name on the SQL back end only.
        Dim IsConnectionOpen As Boolean
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        IsConnectionOpen = False
        Dim IsRecordSet As Boolean = False
        Dim ACEItem As String
        Try
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                objConnection = CreateObject("ADODB.Connection")
                IsConnectionOpen = OpenConnection(objConnection, GObj_DataHandler.DbName(POWER_SEARCH))
            Else
                IsConnectionOpen = OpenDBConnectionEx(objConnection, GObj_DataHandler.SingleSQLDbName(POWER_SEARCH))
            End If

            If IsConnectionOpen Then
                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    objRecordset = CreateObject("ADODB.Recordset")
                    IsRecordSet = OpenRecordSet(objRecordset, "Select * from [" & strTableName & "] where [TaskName]=" & Quotes(strTaskName), objConnection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockOptimistic)
                Else
                    IsRecordSet = NTFSAuditorCommon.mGlob.OpenRecordsetEx(objConnection, objRecordset, "Select * from [" & GObj_DataHandler.GetTableResName(POWER_SEARCH) & strTableName & "] where [TaskName]=" & Quotes(strTaskName))
                End If
                If IsRecordSet Then
                    If Err.Number = 0 Then
                        Do While Not objRecordset.Eof
                            ' ToString on a null field value gives an empty string, so a null Name
                            ' adds one empty item, and the IsDBNull test below never matches a
                            ' String.
                            ACEItem = objRecordset("Name").value.ToString()
                            If Not IsDBNull(ACEItem) Then
                                If Not lstItems.Contains(ACEItem) Then
                                    lstItems.Add(ACEItem)
                                End If
                            End If
                            objRecordset.Movenext()
                        Loop
                    End If
                    If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                        CloseRecordset(objRecordset, True)
                    Else
                        CloseRecordsetEx(objRecordset)
                    End If
                End If
                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    CloseConnection(objConnection)
                Else
                    CloseDBConnectionEx(objConnection)
                End If
            End If
        Catch ex As Exception
            Call NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "GetSelectedAceList")
        End Try
    End Sub

End Module
End Namespace
