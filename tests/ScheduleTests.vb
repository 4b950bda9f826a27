' Tests of part 006 (NTFSSecurityAuditorSchedule.exe): a task laid down in the stores as 001's Power
' Export saves it, run the way the task scheduler runs it (the program with the task name).
Imports System.Data
Imports Mono.Data.Sqlite
Imports NTFSAuditorCommon
Imports NTFSAuditorManager

''' <summary>
''' Each test gets its own task name; the constructor prepares the stores in the configured data
''' folder and adds the task to Schedules.XML, and Dispose removes only the rows keyed by this task,
''' leaving the shared folder as it was.
''' </summary>
Public Class ScheduleTests
    Implements IDisposable

    ''' <summary>
    ''' The name is "p006-" followed by eight hex digits, and everything the test writes to shared
    ''' stores is keyed by it.
    ''' </summary>
    Private ReadOnly taskName As String = "p006-" & Guid.NewGuid().ToString("N").Substring(0, 8)
    Private ReadOnly exportFolder As String = Path.Combine(Path.GetTempPath(), taskName & "-export")
    Private ReadOnly tasksFile As String = Path.Combine(Path.GetTempPath(), taskName & "-tasks.xml")
    ''' <summary>
    ''' The data folder comes from the configuration and is shared between runs, so cleanup works by
    ''' task name instead of deleting the folder.
    ''' </summary>
    Private ReadOnly dataFolder As String = mGlob.RetrieveDataFromConfiguration()
    Private ReadOnly binFolder As String = Path.GetDirectoryName(New Uri(GetType(ScheduleTests).Assembly.CodeBase).LocalPath)

    Private ReadOnly previousTasksFile As String = Environment.GetEnvironmentVariable("SECURITY_TASKS_FILE")

    Public Sub New()
        ' The scheduler object that SaveTask creates in this process sees this tasks file, and
        ' RunTask hands the same path to the runner; Dispose restores the earlier value.
        Environment.SetEnvironmentVariable("SECURITY_TASKS_FILE", tasksFile)
        Directory.CreateDirectory(Path.Combine(dataFolder, "Settings"))
        Directory.CreateDirectory(exportFolder)
        ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB
        Dim handler As New DataHandler()
        ' The path is given with a trailing separator, and CheckDb then works on the stores in
        ' this folder.
        handler.GStr_Path = dataFolder & Path.DirectorySeparatorChar
        ' A second CheckDb upgrades an existing ARKInfo.src with tblScheduledReports, as each start of 001 does.
        handler.CheckDb("Schedule") : handler.CheckDb("Schedule")
        handler.CheckDb("Archive")
        Dim settings As String = Path.Combine(dataFolder, "Settings", "SQLServerDetails.xml")
        ' An existing settings file is kept as it is; only a missing one gets MDB with Windows
        ' authentication.
        If Not System.IO.File.Exists(settings) Then WriteXml(settings, "DATABASEPROFILE", New String() {"DATABASE", "Iswindows"}, New String() {"MDB", "True"})
        Dim schedules As String = Path.Combine(dataFolder, "Schedules.XML")
        ' This adds the task's row with back end MDB next to any rows already there, and Dispose
        ' deletes that row again.
        WriteXml(schedules, "Schedules", New String() {"TaskName", "BackEnd"}, New String() {taskName, "MDB"})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' exportFolder always exists here because the constructor created it.
        Directory.Delete(exportFolder, True)
        If System.IO.File.Exists(tasksFile) Then System.IO.File.Delete(tasksFile)
        Environment.SetEnvironmentVariable("SECURITY_TASKS_FILE", previousTasksFile)
        For Each table In New String() {"tblScheduleMain", "tblSchedules", "tblScheduledReports"}
            ' Each DELETE binds the task name to @p through Execute.
            Execute("ARKInfo.src", "DELETE FROM [" & table & "] WHERE TaskName = @p", taskName)
        Next
        Execute("Archive.src", "DELETE FROM tblArchiveHistory WHERE [Archive Name] = @p", taskName)
        Dim schedules As New DataSet("Schedules")
        schedules.ReadXml(Path.Combine(dataFolder, "Schedules.XML"))
        ' The task name goes into the filter expression between quotes; it holds only "p006-" and
        ' hex digits, so no quote can end the literal early.
        For Each row As DataRow In schedules.Tables("Database Details").Select("TaskName = '" & taskName & "'")
            row.Delete()
        Next
        schedules.WriteXml(Path.Combine(dataFolder, "Schedules.XML"))
    End Sub

    ''' <summary>Adds one row to a DataSet XML file ("Database Details"), keeping the rows already there.</summary>
    Private Shared Sub WriteXml(ByVal file As String, ByVal dataSetName As String, ByVal columns() As String, ByVal values() As String)
        ' Reading the existing file first keeps its rows; the table and any missing columns are
        ' added on first use, and columns and values are paired by index, so both arrays must have
        ' the same length.
        Dim ds As New DataSet(dataSetName)
        If System.IO.File.Exists(file) Then ds.ReadXml(file)
        If Not ds.Tables.Contains("Database Details") Then ds.Tables.Add("Database Details")
        Dim table As DataTable = ds.Tables("Database Details")
        For Each c In columns
            If Not table.Columns.Contains(c) Then table.Columns.Add(c)
        Next
        Dim row As DataRow = table.NewRow()
        For i = 0 To columns.Length - 1
            row(columns(i)) = values(i)
        Next
        table.Rows.Add(row)
        ' WriteXml rewrites the whole file with the old rows plus the new one.
        ds.WriteXml(file)
    End Sub

    Private Function Execute(ByVal store As String, ByVal sql As String, ParamArray values() As Object) As Object
        Using cn As New SqliteConnection("Data Source=" & Path.Combine(dataFolder, store))
            cn.Open()
            Using cmd As New SqliteCommand(sql, cn)
                For i = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & If(i = 0, "", CStr(i)), values(i))
                Next
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>A Standard task with one report (Domains-Shares of CORP) in the given format, and its scheduler task.</summary>
    Private Sub SaveTask(ByVal exportFormat As String, Optional ByVal scheduled As Boolean = True)
        ' Three rows make one Standard task: the main row, its source (CORP at tab
        ' Domains-Shares), and the report row with export on.
        Execute("ARKInfo.src", "INSERT INTO tblScheduleMain (TaskName, TaskType) VALUES (@p, 'Standard')", taskName)
        Execute("ARKInfo.src", "INSERT INTO tblSchedules (TaskName, [Src Name], RLevel, STab, [Option], [Host Input Option]) VALUES (@p, 'CORP', '1', 'Domains-Shares', '', 0)", taskName)
        ' The parameters bind @p to the task name, @p1 to the export folder and @p2 to the format,
        ' such as "CSV" or "Archive".
        Execute("ARKInfo.src", "INSERT INTO tblScheduledReports (TaskName, [Report Name], Export, [Export Path], [Export Format], Print, Printer, [File Name], [Report Title], Email, [Email Format], [To Address], [From Address], [Mail Subject], [Mail Body], [SMTP Server], [Is Zip], [Display Name]) " &
                "VALUES (@p, 'Domains-Shares', 'Y', @p1, @p2, 'N', '', '', '', 'N', '', '', '', '', '', '', 'N', '')", taskName, exportFolder, exportFormat)
        ' Without scheduling, the stores hold the task but the scheduler does not know it, which
        ' is the case the unknown-task test needs.
        If Not scheduled Then Return
        ' CreateObject binds late by ProgID, so AddTask, EditTask and SaveTask are resolved at run
        ' time; SaveTask stores the runner's path and the task name as its parameters.
        Dim scheduler = CreateObject("NTFSSecAudScheduleMgr.JobScheduler")
        scheduler.AddTask(taskName)
        scheduler.EditTask(taskName).ApplicationName = Path.Combine(binFolder, "NTFSSecurityAuditorSchedule.exe")
        scheduler.EditTask(taskName).Parameters = taskName
        scheduler.SaveTask()
    End Sub

    ''' <summary>Runs the program as the task scheduler does and waits for it to end.</summary>
    Private Function RunTask(ByVal name As String) As Integer
        ' The task name is the only argument, unquoted, which works because it has no spaces.
        ' Other variables, such as SECURITY_COMMON_APPDATA set by the SQL test, reach the child
        ' because EnvironmentVariables starts as a copy of this process's environment.
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(binFolder, "NTFSSecurityAuditorSchedule.exe") & """ " & name)
        info.UseShellExecute = False
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        info.EnvironmentVariables("SECURITY_TASKS_FILE") = tasksFile
        Using p As Process = Process.Start(info)
            ' After three minutes the process is killed and Assert.True(False, …) throws, so the
            ' test fails before any exit code is returned.
            If Not p.WaitForExit(180000) Then
                p.Kill()
                Assert.True(False, "the scheduled task did not end")
            End If
            Return p.ExitCode
        End Using
    End Function

    Private Function ExportedFiles() As String()
        ' The search is recursive because the export lands in a subfolder beneath exportFolder.
        Return Directory.GetFiles(exportFolder, "*", SearchOption.AllDirectories)
    End Function

    <Fact>
    Public Sub StandardTask_RunsEndToEnd_AndLeavesItsExportFileWithTheCollectedShares()
        SaveTask("CSV")
        Assert.Equal(0, RunTask(taskName))
        Dim files = ExportedFiles()
        Assert.Single(files)
        ' Two levels up from the file is exportFolder\taskName, so the file sits one folder
        ' further down; its name is source-report, as "CORP-Domains-Shares.csv".
        Assert.Equal(Path.Combine(exportFolder, taskName), Path.GetDirectoryName(Path.GetDirectoryName(files(0))))
        Assert.Equal("CORP-Domains-Shares.csv", Path.GetFileName(files(0)))
        Dim text As String = System.IO.File.ReadAllText(files(0))
        ' Each field is double-quoted and the fields are separated by commas.
        Assert.Contains("""\\FS01"",""Finance"",""D:\Shares\Finance"",""CORP\Finance"",""Change""", text)
        Assert.Contains("""\\DC01"",""NETLOGON""", text)
    End Sub

    <Fact>
    Public Sub ArchiveTask_ExportsCsv_AndAddsItsArchiveHistoryRow()
        ' Even with format "Archive" the run must leave a .csv and a history row named after the
        ' task.
        SaveTask("Archive")
        Assert.Equal(0, RunTask(taskName))
        Dim files = ExportedFiles()
        Assert.Single(files)
        Assert.Equal(".csv", Path.GetExtension(files(0)).ToLowerInvariant())
        Assert.Equal("CORP-Domains-Shares", Execute("Archive.src", "SELECT ServerReportName FROM tblArchiveHistory WHERE [Archive Name] = @p", taskName))
        ' The stored path uses backslashes, so they become "/" before it is compared with the
        ' directory that GetDirectoryName returns.
        Assert.Equal(Path.GetDirectoryName(files(0)), CStr(Execute("Archive.src", "SELECT ExportPath FROM tblArchiveHistory WHERE [Archive Name] = @p", taskName)).Replace("\", "/"))
    End Sub

    ' The CSV the archive writes for the effective-permissions reports: each row has the header's fields.
    <Fact>
    Public Sub ArchiveCsvOfATable_EachRowHasTheHeadersFields()
        Dim table As New DataTable("ResultTable")
        table.Columns.Add("Folder") : table.Columns.Add("Account")
        table.Rows.Add("\\FS01\Finance", "CORP\Finance")
        Using form As New ReportExport.ReportExportForm()
            Assert.True(form.ExportasCSVUsingdatatable("Effective", exportFolder, table))
        End Using
        Dim lines() As String = System.IO.File.ReadAllLines(Path.Combine(exportFolder, "Effective.CSV"))
        ' Only the last two lines are compared, so whatever the export writes before the header
        ' does not matter; the lines must be the header and then the one row.
        Assert.Equal({"""Folder"",""Account""", """\\FS01\Finance"",""CORP\Finance"""}, lines.Skip(lines.Length - 2))
    End Sub

    ' The runner's three report outputs (from a query, a recordset, a DataTable) answer True once they have exported;
    ' the recordset's answers False when an archive's second read of its query (a table name, which the recordset opens) fails.
    <Fact>
    Public Sub ReportOutputs_AnswerTrue_WhenTheyHaveExported()
        Dim table As New DataTable("ResultTable")
        table.Columns.Add("TaskName") : table.Rows.Add(taskName)
        Dim query As String = "SELECT TaskName FROM tblScheduleMain", store As String = Path.Combine(dataFolder, "ARKInfo.src")
        Using form As New ReportExport.ReportExportForm()
            ' The first element of each args array names the private method ("ShowReport" plus
            ' that text) and is also its first argument, the report name; the export file is then
            ' named after it, as in FromQuery.csv.
            For Each args In {New Object() {"FromQuery", query, store}, New Object() {"FromRecordset", query, store}, New Object() {"FromDataTable", table}}
                ' All three outputs get the same trailing arguments after their source: the export
                ' folder, "CSV", and four fixed values.
                Dim all As New List(Of Object)(args) : all.AddRange({exportFolder, "CSV", "", "N", "", ""})
                Dim output = GetType(ReportExport.ReportExportForm).GetMethod("ShowReport" & CStr(args(0)), Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
                Assert.True(CBool(output.Invoke(form, all.ToArray())), CStr(args(0)))
                Assert.True(System.IO.File.Exists(Path.Combine(exportFolder, args(0) & ".csv")), CStr(args(0)))
            Next
            Dim failed = GetType(ReportExport.ReportExportForm).GetMethod("ShowReportFromRecordset", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
            ' Here the query is the table name "tblScheduleMain" and the format is "Archive", the
            ' case in which the recordset output must answer False.
            Assert.False(CBool(failed.Invoke(form, {"List of effective permissions for users and groups on folders", "tblScheduleMain", store, exportFolder, "Archive", "", "N", "", ""})))
        End Using
    End Sub

    <Fact>
    Public Sub TaskTheSchedulerDoesNotKnow_EndsWithItsLoggedError_AndExportsNothing()
        SaveTask("CSV", scheduled:=False)
        ' The run still ends with exit code 0; the failure shows only in the log and in the empty
        ' export folder.
        Assert.Equal(0, RunTask(taskName))
        Assert.Empty(Directory.GetFileSystemEntries(exportFolder))
        Dim log As String
        Using reader As New StreamReader(Path.Combine(dataFolder, "NTFSSecurityAuditorErrorLog.Log"))
            ' Only the last 64 KiB (65536 bytes) of the shared log are read, which holds this
            ' run's message; Math.Max keeps the offset at 0 for a shorter log.
            reader.BaseStream.Seek(Math.Max(0, reader.BaseStream.Length - 65536), SeekOrigin.Begin)
            log = reader.ReadToEnd()
        End Using
        Assert.Contains("Could not find the scheduled task - " & taskName, log)
    End Sub

    <Fact>
    Public Sub BuiltinListOfShares_OnSqlServer_ExportsTheFolderSharesOfItsServer()
        ' A Built-in "List of Shares" task of FS01 with both share types, saved with the SQL back end
        ' (the SQL Server stand-in's folder) in a data folder of its own, as Power Export saves it.
        Dim root As String = Path.Combine(Path.GetTempPath(), taskName & "-sql")
        Dim sqlFolder As String = Path.Combine(root, "SqlServer"), data As String = Path.Combine(root, "NTFS Security Auditor 2.x")
        ' The current values of both variables are kept by name, so Finally restores them even
        ' when an assertion fails.
        Dim previous = {"SECURITY_COMMON_APPDATA", "SECURITY_SQLSERVER_FOLDER"}.ToDictionary(Function(v) v, Function(v) Environment.GetEnvironmentVariable(v))
        Environment.SetEnvironmentVariable("SECURITY_COMMON_APPDATA", root)
        Environment.SetEnvironmentVariable("SECURITY_SQLSERVER_FOLDER", sqlFolder)
        Try
            Directory.CreateDirectory(Path.Combine(data, "Settings"))
            WriteXml(Path.Combine(data, "Settings", "SQLServerDetails.xml"), "DATABASEPROFILE", {"DATABASE", "Iswindows", "SQLServerName", "SQLServerUserName"}, {"SQL", "True", "localhost", ""})
            WriteXml(Path.Combine(data, "Schedules.XML"), "Schedules", {"TaskName", "BackEnd"}, {taskName, "SQL"})
            ' These are settings of this process, so CheckSQLDBTables makes the schedule tables in
            ' the SQL database file, which is named after the machine, in sqlFolder; Finally
            ' resets the back end to MDB for the other tests.
            ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL
            ADConnectionManager.SQLServerName = "localhost"
            ADConnectionManager.CurrentAuthMode = mGlob.AuthenticationMode.WindowsAuthentication
            Dim handler As New DataHandler() With {.GStr_Path = data & Path.DirectorySeparatorChar}
            handler.CheckSQLDBTables("Schedule")
            Using cn As New SqliteConnection("Data Source=" & Path.Combine(sqlFolder, "NTFSSecurityAuditor-" & Environment.MachineName & ".db"))
                cn.Open()
                ' The statements without column lists fill the table's columns in order, and the
                ' two criteria rows select both share types.
                For Each statement In {"INSERT INTO InfotblScheduleMain VALUES (@p, 'Built-in')",
                                 "INSERT INTO InfotblSchedules (TaskName, [Src Name], RLevel, STab, [Option]) VALUES (@p, 'DCORP\FS01', 'Reports', 'Report16', 'Selected')",
                                 "INSERT INTO InfotblScheduledReports VALUES (@p, 'Report16', 'Y', @p1, 'CSV', 'N', '', 'List of Shares', 'List of Shares', 'N', '', '', '', '', '', '', 'N', '')",
                                 "INSERT INTO InfotblCriteria1 VALUES (@p, 'Report16', 'Folder Share')", "INSERT INTO InfotblCriteria1 VALUES (@p, 'Report16', 'Admin Share')"}
                    Using cmd As New SqliteCommand(statement, cn)
                        cmd.Parameters.AddWithValue("@p", taskName)
                        cmd.Parameters.AddWithValue("@p1", exportFolder)
                        cmd.ExecuteNonQuery()
                    End Using
                Next
            End Using
            ' The task is registered by name only, without the runner's path or parameters that
            ' SaveTask sets.
            Dim scheduler = CreateObject("NTFSSecAudScheduleMgr.JobScheduler")
            scheduler.AddTask(taskName)
            scheduler.SaveTask()

            Assert.Equal(0, RunTask(taskName))

            Dim text As String = System.IO.File.ReadAllText(Assert.Single(ExportedFiles()))
            ' The three shares must appear as quoted fields, and the name checked below must not
            ' appear at all.
            For Each share In {"Finance", "Public", "Home$"}
                Assert.Contains("""" & share & """", text)
            Next
            Assert.DoesNotContain("LJ4250", text)
        Finally
            ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB
            For Each pair In previous
                Environment.SetEnvironmentVariable(pair.Key, pair.Value)
            Next
            ' Deleting root removes this test's data and SQL folders together.
            If Directory.Exists(root) Then Directory.Delete(root, True)
        End Try
    End Sub

End Class
