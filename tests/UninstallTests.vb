' Tests of part 007 (UninstallWizard.exe): the wizard walked page by page as a user would, over a
' data folder, task scheduler tasks and stored credentials that each test lays down.
Imports System.Reflection
Imports System.Windows.Forms
Imports Mono.Data.Sqlite
Imports NTFSAuditorCommon
Imports Pelvera.Office.Application.Logging
Imports Pelvera.Office.Application.WindowsManagement
Imports UninstallWizard

''' <summary>
''' Each test gets a new instance, so every test runs over its own temp tree. The environment
''' variables and mGlob paths set in the constructor are process-wide, so Dispose must put them
''' back.
''' </summary>
Public Class UninstallTests
    Implements IDisposable

    ''' <summary>
    ''' Eight hex characters from a new GUID give each instance its own folder under the temp
    ''' directory, such as p006u-3f9a0c1b, so leftovers from another run cannot collide.
    ''' </summary>
    Private ReadOnly root As String = Path.Combine(Path.GetTempPath(), "p006u-" & Guid.NewGuid().ToString("N").Substring(0, 8))
    Private ReadOnly programData As String = Path.Combine(root, "ProgramData")
    Private ReadOnly dataFolder As String = Path.Combine(root, "Data", "NTFS Security Auditor 2.x")
    Private ReadOnly taskApp As String = Path.Combine(root, "NTFSSecurityAuditorSchedule.exe")
    ''' <summary>
    ''' Holds each overridden variable's earlier value, which is Nothing when it was unset, so that
    ''' Dispose can restore it. A test that overrides another variable records it here first.
    ''' </summary>
    Private ReadOnly previous As New Dictionary(Of String, String)
    ''' <summary>
    ''' Its command line names the task program and "Busy", so the wizard sees that task as running.
    ''' It is killed in Dispose.
    ''' </summary>
    Private runningTask As Process

    Public Sub New()
        ' The original values are saved before any of them is overridden.
        For Each name In New String() {"XDG_CONFIG_HOME", "SECURITY_TASKS_FILE", "SECURITY_COMMON_APPDATA"}
            previous(name) = Environment.GetEnvironmentVariable(name)
        Next
        ' The user's profile (stored credentials, task scheduler) and the data folder are this test's own.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(root, "config"))
        Environment.SetEnvironmentVariable("SECURITY_TASKS_FILE", Path.Combine(root, "tasks.xml"))
        Environment.SetEnvironmentVariable("SECURITY_COMMON_APPDATA", Path.Combine(root, "Data"))
        ' The Settings and Export\Weekly folders must exist before the files below are written
        ' into them.
        Directory.CreateDirectory(programData)
        Directory.CreateDirectory(Path.Combine(dataFolder, "Settings"))
        Directory.CreateDirectory(Path.Combine(dataFolder, "Export", "Weekly"))
        ' These point the application's shared paths at the temp tree. Serialize runs only after
        ' CommonAppPath is set, so the data folder is what gets saved.
        mGlob.CommonAppDataPath = programData
        ProductConfiguration.ConfigurationManager.ProductConfig.CommonAppPath = dataFolder
        ProductConfiguration.ConfigurationManager.Serialize()
        mGlob.CommonUserDataPath = dataFolder
        ' The error log lands under root, so Dispose deletes it with everything else.
        ErrorLog.CreateErrorLogWriter(LogFileType.Text).ErrorLogPath = root

        ' The database profile selects MDB. The first and third tests run with this profile. The
        ' SQL Server test overwrites it with SQL and server ".".
        System.IO.File.WriteAllText(Path.Combine(dataFolder, "Settings", "SQLServerDetails.xml"),
            "<DATABASEPROFILE><Database_x0020_Details><DATABASE>MDB</DATABASE><Iswindows>True</Iswindows><SQLServerName /><SQLServerUserName /></Database_x0020_Details></DATABASEPROFILE>")
        System.IO.File.WriteAllText(Path.Combine(dataFolder, "ArkMain.lst"), "")
        System.IO.File.WriteAllText(Path.Combine(dataFolder, "ArkDom.ark"), "")
        ' This export file is not empty. The uninstall-only test expects it to survive. The
        ' cleanup test expects the whole data folder to be gone.
        System.IO.File.WriteAllText(Path.Combine(dataFolder, "Export", "Weekly", "CORP-Domains-Shares.csv"), "x")
        ' ArkInfo.src is a SQLite database whose tblScheduleMain lists "Weekly" and "Busy". "Other
        ' product's task" is added to the scheduler but not listed, and the tests expect it to
        ' stay.
        Using cn As New SqliteConnection("Data Source=" & Path.Combine(dataFolder, "ArkInfo.src"))
            cn.Open()
            Using cmd As New SqliteCommand("CREATE TABLE tblScheduleMain (TaskName TEXT, TaskType TEXT); INSERT INTO tblScheduleMain VALUES ('Weekly', 'Standard'); INSERT INTO tblScheduleMain VALUES ('Busy', 'Standard')", cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        ' The scheduler is late-bound, so its members are resolved at run time.
        Dim scheduler = CreateObject("NTFSSecAudScheduleMgr.JobScheduler")
        For Each name In New String() {"Weekly", "Busy", "Other product's task"}
            scheduler.AddTask(name)
            ' Every task gets the same program and its own name as parameter. This lets the
            ' running process's command line match "Busy".
            scheduler.EditTask(name).ApplicationName = taskApp
            scheduler.EditTask(name).Parameters = name
        Next
        ' A single save happens after all three tasks are set up.
        scheduler.SaveTask()
        ' "Busy" is running: a process runs the task's program with its name.
        runningTask = Process.Start(New ProcessStartInfo("tail", "-f /dev/null " & taskApp & " Busy") With {.UseShellExecute = False, .RedirectStandardError = True})
        ' This is the stored credential that the tests expect every path through the wizard to
        ' keep.
        Assert.True(ProfileManagment.AddProfile("CORP\alice", "secret"))
    End Sub

    ''' <summary>
    ''' The process is stopped first, then the statics and variables are reset. Finally root is
    ''' deleted recursively.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' The check skips killing a process that has already exited.
        If Not runningTask.HasExited Then runningTask.Kill()
        runningTask.Dispose()
        mGlob.CommonAppDataPath = Nothing
        mGlob.CommonUserDataPath = Nothing
        For Each pair In previous
            Environment.SetEnvironmentVariable(pair.Key, pair.Value)
        Next
        If Directory.Exists(root) Then Directory.Delete(root, True)
    End Sub

    ''' <summary>Welcome -> Cleanup Options (the given choice) -> Cleanup Process -> Finish, then waits for the wizard to close.</summary>
    Private Shared Sub WalkWizard(ByVal cleanUp As Boolean)
        ' Using disposes the form even when an assertion inside fails.
        Using wizard As New CleanupUninstallWizard()
            wizard.Show()
            wizard.NextButton.PerformClick()
            ' The first Next should show the options page. Single throws if that page is absent or
            ' appears twice.
            Dim options As CleanupOptionsView = wizard.ViewPanel.Controls.OfType(Of CleanupOptionsView)().Single()
            If cleanUp Then options.CleanupWorkerFilesOption.Checked = True Else options.UninstallOption.Checked = True
            wizard.NextButton.PerformClick()
            ' Finish must already be enabled once the cleanup process page is reached.
            Assert.True(wizard.FinishButton.Enabled)
            wizard.FinishButton.PerformClick()
            ' Finish closes the wizard without blocking. The loop pumps messages on this thread
            ' every 20 ms for up to 60 seconds, until the form hides.
            Dim stopAt As Date = Now.AddSeconds(60)
            While wizard.Visible AndAlso Now < stopAt
                Application.DoEvents()
                Threading.Thread.Sleep(20)
            End While
            Assert.False(wizard.Visible, "the wizard did not close after the cleanup")
        End Using
    End Sub

    Private Shared Function Tasks() As String()
        Dim scheduler = CreateObject("NTFSSecAudScheduleMgr.JobScheduler")
        ' Names come back as the scheduler reports them, with a ".job" suffix, for example
        ' "Busy.job".
        Return CType(scheduler.GetTasks(), Object()).Select(Function(t) CStr(t)).ToArray()
    End Function

    ''' <summary>The application's shutdown step, as it runs after the main form closes.</summary>
    Private Shared Function RunShutdown() As String
        Dim wizardAssembly As Assembly = GetType(CleanupUninstallWizard).Assembly
        ' The wizard assembly's My.MyProject.Application property is not public, so it is fetched
        ' through reflection.
        Dim app As Object = wizardAssembly.GetType("My.MyProject").GetProperty("Application", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        Dim log As String = Global.My.WindowsInstaller.LogPath
        ' The old log is deleted first, so the returned text comes only from this shutdown. The
        ' result is an empty string if nothing was written.
        If System.IO.File.Exists(log) Then System.IO.File.Delete(log)
        ' OnShutdown is invoked with the application object itself as sender.
        app.GetType().GetMethod("OnShutdown", BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, New Type() {GetType(Object), GetType(EventArgs)}, Nothing).Invoke(app, New Object() {app, EventArgs.Empty})
        Return If(System.IO.File.Exists(log), System.IO.File.ReadAllText(log), "")
    End Function

    <Fact>
    Public Sub UninstallAndCleanUp_RemovesTasksAndDataFiles_KeepsStoredProfiles_LeavesTheRunningTask_AndRunsTheUninstaller()
        WalkWizard(cleanUp:=True)
        ' "Weekly" is listed and idle, so it is deleted. "Busy" is listed but running, so it
        ' stays. The other product's task is not listed, so it stays.
        Assert.Equal(New String() {"Busy.job", "Other product's task.job"}, Tasks())
        Assert.Equal("secret", ProfileManagment.GetPasswordForProfile("CORP\alice"))
        Assert.False(Directory.Exists(programData), "the program data folder is still there")
        Assert.Contains("MsiExec.exe /uninstall {50281CAF-FEED-4A15-AB00-DBDDD850CB9B} /qr", RunShutdown())
        ' This check comes after RunShutdown, so the data folder is expected to go only at
        ' shutdown, while ProgramData is already gone when the wizard closes.
        Assert.False(Directory.Exists(dataFolder), "the data folder is still there")
    End Sub

    <Fact>
    Public Sub UninstallAndCleanUp_OnSqlServer_DeletesTheTasksTheDatabaseNames_AndDropsTheProductDatabases()
        Dim sqlFolder As String = Path.Combine(root, "sql")
        ' The variable is recorded in previous before it is overridden, so Dispose restores it
        ' too.
        previous("SECURITY_SQLSERVER_FOLDER") = Environment.GetEnvironmentVariable("SECURITY_SQLSERVER_FOLDER")
        Environment.SetEnvironmentVariable("SECURITY_SQLSERVER_FOLDER", sqlFolder)
        Directory.CreateDirectory(sqlFolder)
        System.IO.File.WriteAllText(Path.Combine(dataFolder, "Settings", "SQLServerDetails.xml"),
            "<DATABASEPROFILE><Database_x0020_Details><DATABASE>SQL</DATABASE><Iswindows>True</Iswindows><SQLServerName>.</SQLServerName><SQLServerUserName /></Database_x0020_Details></DATABASEPROFILE>")
        ' The database file names carry the machine name. InfotblScheduleMain lists "Monthly",
        ' which must then disappear from the scheduler along with "Weekly".
        Dim taskDb As String = Path.Combine(sqlFolder, "NTFSSecurityAuditor-" & Environment.MachineName & ".db")
        Dim tempDb As String = Path.Combine(sqlFolder, "NTFSSecurityAuditortmpSchduleInfo-" & Environment.MachineName & ".db")
        Using cn As New SqliteConnection("Data Source=" & taskDb)
            cn.Open()
            Using cmd As New SqliteCommand("CREATE TABLE InfotblScheduleMain (TaskName TEXT, TaskType TEXT); INSERT INTO InfotblScheduleMain VALUES ('Monthly', 'Standard')", cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        ' An empty file is enough, because the test only checks that it is removed.
        System.IO.File.WriteAllBytes(tempDb, New Byte() {})
        Dim scheduler = CreateObject("NTFSSecAudScheduleMgr.JobScheduler")
        scheduler.AddTask("Monthly")
        scheduler.SaveTask()
        WalkWizard(cleanUp:=True)
        Assert.Equal(New String() {"Busy.job", "Other product's task.job"}, Tasks())
        Assert.False(System.IO.File.Exists(taskDb), "the task database was not dropped")
        Assert.False(System.IO.File.Exists(tempDb), "the temporary schedule database was not dropped")
    End Sub

    <Fact>
    Public Sub Uninstall_KeepsTasksDataFilesAndStoredProfiles_AndRunsTheUninstaller()
        WalkWizard(cleanUp:=False)
        ' Choosing uninstall alone leaves all three tasks in place, with no product-code check on
        ' the command line.
        Assert.Equal(3, Tasks().Length)
        Assert.Equal("secret", ProfileManagment.GetPasswordForProfile("CORP\alice"))
        Assert.True(System.IO.File.Exists(Path.Combine(dataFolder, "ArkInfo.src")))
        Assert.True(System.IO.File.Exists(Path.Combine(dataFolder, "Export", "Weekly", "CORP-Domains-Shares.csv")))
        Assert.Contains("MsiExec.exe /uninstall", RunShutdown())
    End Sub

End Class
