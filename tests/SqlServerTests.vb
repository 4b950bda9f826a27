' Tests of the SQL Server back end (BackEndDatabase = 1) through the SQL Server stand-in
' (stubs/Data/SqlServer.vb: one SQLite file per database in SECURITY_SQLSERVER_FOLDER, the logins of
' SECURITY_SQLSERVER_LOGINS): the program's start on a SQL settings file, a standard report job on
' its database, the startup wizard's check of the SQL password, and a built-in Power Export task and
' archive tasks run by the schedule runner.
Imports System.Diagnostics
Imports System.Windows.Forms
Imports NTFSAuditorCommon
Imports NTFSAuditorManager

Public Class SqlServerTests
    Implements IDisposable

    Private Const Login As String = "auditor"
    Private Const Password As String = "S3cret"
    Private ReadOnly root As String = Path.Combine(Path.GetTempPath(), "sql-" & Guid.NewGuid().ToString("N").Substring(0, 8))
    Private ReadOnly dataFolder As String = Path.Combine(root, "NTFS Security Auditor 2.x")
    Private ReadOnly sqlFolder As String = Path.Combine(root, "SqlServer")
    Private ReadOnly mainDb As String = Path.Combine(sqlFolder, "NTFSSecurityAuditor-" & Environment.MachineName & ".db")
    Private ReadOnly previous As New Dictionary(Of String, String)

    Public Sub New()
        ' ConfigArchiveTests' helpers set their class's data folder once, before this test's own.
        Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(GetType(ConfigArchiveTests).TypeHandle)
        ' The data folder, the SQL Server's folder and logins, and the user's profile (stored passwords) are this test's own.
        For Each pair In New Dictionary(Of String, String) From {{"SECURITY_COMMON_APPDATA", root}, {"SECURITY_SQLSERVER_FOLDER", sqlFolder},
                                                                 {"SECURITY_SQLSERVER_LOGINS", Login & "=" & Password}, {"XDG_CONFIG_HOME", Path.Combine(root, "config")}, {"SECURITY_TASKS_FILE", Path.Combine(root, "tasks.xml")}}
            previous(pair.Key) = Environment.GetEnvironmentVariable(pair.Key)
            Environment.SetEnvironmentVariable(pair.Key, pair.Value)
        Next
        Directory.CreateDirectory(Path.Combine(dataFolder, "Settings"))
        mGlob.CommonAppDataPath = Path.Combine(root, "ProgramData")
        mGlob.CommonUserDataPath = Nothing
        ADConnectionManager.SQLServerName = "localhost"
        ADConnectionManager.SQLServerUserName = Login
        ADConnectionManager.SQLServerUserPassword = Password
        ADConnectionManager.CurrentAuthMode = mGlob.AuthenticationMode.SQLAuthentication
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB
        mGlob.CommonAppDataPath = Nothing
        mGlob.CommonUserDataPath = Nothing
        For Each pair In previous
            Environment.SetEnvironmentVariable(pair.Key, pair.Value)
        Next
        If Directory.Exists(root) Then Directory.Delete(root, True)
    End Sub

    Private Shared Function Tables(ByVal file As String) As List(Of String)
        Return Query(file, "SELECT name FROM sqlite_master WHERE type = 'table'")
    End Function

    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub Start_OnASqlSettingsFile_CreatesTheDatabasesAndTheirTables(ByVal windowsAuth As Boolean)
        ' As the startup wizard leaves them: the settings file and, for SQL authentication, the password in the user's profile.
        ReportScheduling.DatabaseHelper.CheckandCreateDatabaseSettings(Path.Combine(dataFolder, "Settings", "SQLServerDetails.xml"), "SQL", windowsAuth, "localhost", If(windowsAuth, "", Login), 0)
        If Not windowsAuth Then Assert.True(ProfileManagment.AddProfile(Login, Password))
        Dim bin As String = Path.GetDirectoryName(New Uri(GetType(ReportScheduling.MainForm).Assembly.CodeBase).LocalPath)
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(bin, "NTFSSecurityAuditor.exe") & """") With {.UseShellExecute = False, .WorkingDirectory = bin}
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Dim program As Process = Process.Start(info)
        Try
            ' Initialize's last step makes the local enumeration store.
            Dim deadline As Date = Now.AddSeconds(90)
            Do While Now < deadline AndAlso Not program.HasExited AndAlso Not File.Exists(Path.Combine(dataFolder, "Enumeration.ark"))
                Threading.Thread.Sleep(500)
            Loop
            Threading.Thread.Sleep(3000)
            Assert.False(program.HasExited, "the program ended before its main window")
            Dim created = Tables(mainDb)
            For Each table In {"MainDBtblDomains", "InfotblFilter", "InfotblCustomPropertySettings", "EvaltblEvalInfo", "EnumerationtblAllAccounts", "PowerSearchtblSearchReports"}
                Assert.Contains(table, created)
            Next
            Assert.Contains("InfotblScheduledReports", Tables(Path.Combine(sqlFolder, "NTFSSecurityAuditortmpSchduleInfo-" & Environment.MachineName & ".db")))
        Finally
            If Not program.HasExited Then program.Kill()
            program.WaitForExit()
        End Try
    End Sub

    <Fact>
    Public Sub ResourceCollect_Shares_StoresItsRowsInTheDatabase_WhereTheWindowsGridReadsThem()
        ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL
        ' As the Shares and Resources window sets the handler up (SetDataHandler, Load, ShowReport).
        Dim handler As New DataHandler() With {.GStr_Path = dataFolder & Path.DirectorySeparatorChar, .GStr_Resource = "Resources"}
        handler.CheckSQLDBTables("Filter")
        handler.CheckSQLDBTables(".")
        handler.GStr_Tab = "Resources-Shares"
        handler.GStr_Host = "FS01"
        handler.GStr_Interactive = "N"
        handler.GGrid = New DataGridView()
        handler.Gstr_TableTimeStamp = handler.GetTableResName("Resources")
        Dim resource As New Resource()
        resource.GObj_DataHandler = handler
        Dim status As String = "", generated As String = ""

        Assert.True(resource.Collect(status, True, generated))

        Assert.Equal("Done", status)
        Assert.Equal({"Finance", "Home$", "Public"}, Query(mainDb, "SELECT [Share Name] FROM ResourcetblDisk ORDER BY [Share Name]"))
        Dim grid As New DataGridView() With {.AllowUserToAddRows = False}
        ReportScheduling.DatabaseHelper.FillDGridSQL(grid, resource.Query, handler.SingleSQLDbName("."), "DataSource", False, True)
        Dim column As Integer = grid.Columns.Cast(Of DataGridViewColumn)().Single(Function(c) c.HeaderText = "Share Name").Index
        Assert.Equal({"Finance", "Home$", "Public"}, grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(column).Value)).Distinct().OrderBy(Function(s) s).ToArray())
    End Sub

    <Fact>
    Public Sub StartupWizard_DatabaseSettings_RefusesAWrongSqlPassword_AndWithTheRightOneCreatesTheDatabases()
        ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB
        Using wizard As New NTFSAUDITOR.frmStartupWizard()
            wizard.Show()
            wizard.NextButton.PerformClick()
            wizard.SqlDatabaseRadioButton.Checked = True
            wizard.SqlServerNameTextBox.Text = "localhost"
            wizard.SqlAuthRadioButton.Checked = True
            wizard.SqlUserNameComboBox.Text = Login
            wizard.SqlPasswordTextBox.Text = "wrong"

            ClosingMessageBoxes(Sub() wizard.NextButton.PerformClick())

            Assert.EndsWith("Database Settings", wizard.HeaderLabel.Text)
            Assert.Contains("Login failed for user 'auditor'", File.ReadAllText(Path.Combine(dataFolder, "NTFSSecurityAuditorErrorLog.Log")))
            Assert.False(File.Exists(mainDb))
            Assert.Equal(mGlob.DatabaseOption.MDB, CType(ADConnectionManager.BackEndDatabase, mGlob.DatabaseOption))

            wizard.SqlPasswordTextBox.Text = Password
            ClosingMessageBoxes(Sub() wizard.NextButton.PerformClick())

            Assert.EndsWith("Computer Enumeration", wizard.HeaderLabel.Text)
            Assert.Contains("InfotblFilter", Tables(mainDb))
            Assert.Equal("SQL", ReportScheduling.StartupHelpers.FindDatabase(Path.Combine(dataFolder, "Settings", "SQLServerDetails.xml"), False, "", ""))
            Assert.Equal(Password, ProfileManagment.GetPasswordForProfile(Login))
        End Using
    End Sub

    ''' <summary>The program started on SQL Server (SQL login), Power Export > Built-in Reports > Shares and Resources on FS01, the criteria page left as it is: it shows the default criteria, and the schedule runner exports and prints FS01's shares.</summary>
    <Fact>
    Public Sub BuiltinSharesPowerExport_OnSqlServer_ShowsTheDefaultCriteria_AndTheScheduledRunExportsTheShares()
        UseSqlServer()
        Assert.True(ReportScheduling.StartupHelpers.CheckRequiredDlls())
        ReportScheduling.StartupHelpers.CheckMDAC()
        ReportScheduling.StartupHelpers.Initialize()
        Dim criteria As String = Nothing, exportFolder As String = Nothing
        ClosingMessageBoxes(Sub() exportFolder = PowerExportTests.SaveBuiltinSharesTaskOnFS01("sql shares", criteria))

        Assert.Contains("'Folder Share'", criteria)
        Assert.Equal(2, PowerExportTests.RunTaskPrinted("sql shares").Count(Function(pdf) File.ReadAllText(pdf, Text.Encoding.GetEncoding(28591)).Contains("Finance")))
        Assert.All(Directory.GetFiles(exportFolder, "*.html", SearchOption.AllDirectories), Sub(f) Assert.Contains("Finance", File.ReadAllText(f)))
    End Sub

    ''' <summary>The settings file of SQL Server with the SQL login (its password in the user's profile), as the startup wizard leaves them, and the back end the program's start then reads.</summary>
    Private Sub UseSqlServer()
        ReportScheduling.DatabaseHelper.CheckandCreateDatabaseSettings(Path.Combine(dataFolder, "Settings", "SQLServerDetails.xml"), "SQL", False, "localhost", Login, 0)
        Assert.True(ProfileManagment.AddProfile(Login, Password))
        ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL
    End Sub

    ' The archive wizard on SQL Server.
    ''' <summary>On SQL Server, Archive > Builtin Reports > Shares and Resources (List of Shares with permissions) and Archive > Standard reports (Shares), each on DC01 and FS01 chosen in the hosts dialog: saved and run by the schedule runner, each archive holds both servers' shares, and Archive Manager's History lists both.</summary>
    <Fact>
    Public Sub ArchiveTasks_OnSqlServer_TakeTheServersOfTheHostsDialog_AndTheirRunsAreInTheHistory()
        UseSqlServer()
        For Each task In {Tuple.Create("SqlBuiltinArchive", ReportScheduling.PowerExportForm.ReportCategory.BuiltinReportCategory_DOMAIN_USER_RESOURCE_REPORTS, "Report17"),
                          Tuple.Create("SqlStandardArchive", ReportScheduling.PowerExportForm.ReportCategory.BuiltinReportCategory_Unknown, "Shares and Resources-Shares")}
            Dim wizard = ConfigArchiveTests.ShowArchiveWizard(task.Item2, If(task.Item3 = "Report17", "Shares and Resources", Nothing))
            ConfigArchiveTests.ChooseSharesReportHosts(wizard, AddressOf ConfigArchiveTests.TickDC01AndFS01, task.Item3)
            Assert.Equal({"CORP\DC01", "CORP\FS01"}, CType(wizard.Controls.Find("grdServers", True)(0), DataGridView).Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(0).Value)).ToArray())
            Dim csv As String = ConfigArchiveTests.SaveAndRunArchive(wizard, task.Item1)
            wizard.Dispose()
            Assert.Contains("""NETLOGON""", csv)
            Assert.Contains("""Finance""", csv)
        Next
        Using history As New NTFSAUDITOR.frmHistoryWindow
            history.Show()
            Assert.Equal({"SqlBuiltinArchive", "SqlStandardArchive"}, history.HistoryGrid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells("Archive Name").Value)).Distinct().OrderBy(Function(n) n, StringComparer.Ordinal).ToArray())
        End Using
    End Sub

    ' The archive wizard's other paths on SQL Server.
    ''' <summary>On SQL Server, a built-in archive task (List of Shares with permissions) of DC01 and FS01, opened in Archive Scheduled Tasks by Edit Task..., FS01 unticked in the hosts dialog: updated, the schedule runner archives DC01's shares only.</summary>
    <Fact>
    Public Sub BuiltinArchiveTask_OnSqlServer_EditedWithAServerRemoved_ArchivesTheOtherServerOnly()
        UseSqlServer()
        Dim wizard = ConfigArchiveTests.ShowArchiveWizard(ReportScheduling.PowerExportForm.ReportCategory.BuiltinReportCategory_DOMAIN_USER_RESOURCE_REPORTS, "Shares and Resources")
        ConfigArchiveTests.ChooseSharesReportHosts(wizard, AddressOf ConfigArchiveTests.TickDC01AndFS01, "Report17")
        Assert.Contains("""Finance""", ConfigArchiveTests.SaveAndRunArchive(wizard, "SqlEditedArchive"))
        wizard.Dispose()
        Dim schedule As New ReportScheduling.ScheduleForm, csv As String = Nothing
        schedule.Show()
        GetType(Form).GetMethod("OnActivated", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(schedule, {EventArgs.Empty})
        PowerExportTests.ClickNode(PowerExportTests.Find(Of TreeView)(schedule, "tvwEnterprise").Nodes.Find("SqlEditedArchive", True)(0), tick:=False)
        ConfigArchiveTests.WhenShown(Function(f) f.Name = "frmArchiveExport",
                                     Sub(f)
                                         ConfigArchiveTests.ChooseSharesReportHosts(f, Sub(h)
                                                                                           Dim corp As TreeNode = PowerExportTests.Find(Of TreeView)(h, "tvwEnterprise").Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = "CORP")
                                                                                           corp.Expand()
                                                                                           Dim fs01 As TreeNode = corp.Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = "FS01")
                                                                                           fs01.Checked = False
                                                                                           ConfigArchiveTests.Click(fs01)
                                                                                       End Sub, "Report17")
                                         csv = ConfigArchiveTests.SaveAndRunArchive(CType(f, ReportScheduling.ArchiveExportForm), "SqlEditedArchive")
                                     End Sub)
        PowerExportTests.Find(Of Button)(schedule, "cmdEditServ").PerformClick()
        schedule.Close()
        Assert.Contains("""NETLOGON""", csv)
        Assert.DoesNotContain("""Finance""", csv)
    End Sub

    ''' <summary>On SQL Server, Archive > Builtin Reports > Permissions > List of permissions for folders, DC01 and FS01 chosen in the hosts dialog: the servers' shares are listed; saved with FS01's Home$ and Public ticked and run, the archive holds both folders' rights.</summary>
    <Fact>
    Public Sub FolderPermissionsArchive_OnSqlServer_ListsTheServersShares_AndArchivesTheTickedFoldersRights()
        UseSqlServer()
        Dim wizard = ConfigArchiveTests.ShowArchiveWizard(ReportScheduling.PowerExportForm.ReportCategory.BuiltinReportCategory_PERMISSIONS_REPORTS, Nothing)
        ConfigArchiveTests.Click(PowerExportTests.Find(Of TreeView)(wizard, "tvwReports").Nodes.Find("Report211", True)(0))
        ConfigArchiveTests.WhenShown(Function(f) f.Name = "frmEnterprise",
                                     Sub(f)
                                         GetType(Form).GetMethod("OnActivated", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f, {EventArgs.Empty})
                                         ConfigArchiveTests.TickDC01AndFS01(f)
                                         PowerExportTests.Find(Of Button)(f, "cmdOK").PerformClick()
                                     End Sub)
        PowerExportTests.Find(Of Button)(wizard, "cmdNext").PerformClick()
        Dim listed As ListViewItem() = PowerExportTests.Find(Of ListView)(wizard, "lvwFolders").Items.Cast(Of ListViewItem)().ToArray()
        Assert.Equal({"\\dc01\netlogon", "\\fs01\finance", "\\fs01\home$", "\\fs01\public"}, listed.Select(Function(i) i.Text).OrderBy(Function(x) x, StringComparer.Ordinal).ToArray())
        For Each share In listed.Where(Function(i) i.Text = "\\fs01\home$" OrElse i.Text = "\\fs01\public")
            share.Checked = True
        Next
        Dim csv As String = ConfigArchiveTests.SaveAndRunArchive(wizard, "SqlFolderArchive")
        wizard.Dispose()
        Assert.Contains("""\\fs01\home$"",""home$"",""BUILTIN\Administrators"",""NT AUTHORITY\Authenticated Users""", csv)
        Assert.Contains("""\\fs01\public"",""public"",""BUILTIN\Administrators"",""Everyone""", csv)
    End Sub

    ''' <summary>Runs an action that may show message boxes, closing each one.</summary>
    Private Shared Sub ClosingMessageBoxes(ByVal action As Action)
        Using closer As New Timer() With {.Interval = 200}
            AddHandler closer.Tick, Sub()
                                        For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(o) o.GetType().Name = "MessageBoxForm").ToList()
                                            f.Close()
                                        Next
                                    End Sub
            closer.Start()
            action()
        End Using
    End Sub

    ' The SQL Server stand-in compares text without its trailing spaces, as SQL Server does; the runner drops its working tables.
    ''' <summary>On SQL Server, an archive task of List of Shares on DC01 and FS01 run by the schedule runner: each share's Domain/Server cell is its server (whose rows have the one-space domain name), as on the local store;
    ''' the run reads the names of its working tables (named after its time stamp) without an error, and drops them.</summary>
    <Fact>
    Public Sub ListOfSharesArchive_OnSqlServer_NamesTheServerAsDomainServer_AndDropsItsWorkingTables()
        UseSqlServer()
        Dim wizard = ConfigArchiveTests.ShowArchiveWizard(ReportScheduling.PowerExportForm.ReportCategory.BuiltinReportCategory_DOMAIN_USER_RESOURCE_REPORTS, "Shares and Resources")
        ConfigArchiveTests.ChooseSharesReportHosts(wizard, AddressOf ConfigArchiveTests.TickDC01AndFS01, "Report16")
        Dim csv As String = ConfigArchiveTests.SaveAndRunArchive(wizard, "SqlSharesArchive")
        wizard.Dispose()
        Assert.Contains("""DC01"",""NETLOGON""", csv)
        Assert.Contains("""FS01"",""Finance""", csv)
        Assert.Empty(Tables(mainDb).Where(Function(t) Char.IsDigit(t(0))))
        Assert.DoesNotContain("DBNull", File.ReadAllText(Path.Combine(dataFolder, "NTFSSecurityAuditorErrorLog.Log")))
    End Sub

    ' The options of a built-in folder-permission task on SQL Server, honoured by the schedule runner.
    ''' <summary>On SQL Server, Power Export > Built-in Reports > Permissions > List of permissions for folders on \\FS01\Finance, the first box (identical permissions) and Include SID ticked:
    ''' the runner's export leaves out Reports\2026 (nothing of its own) and has a SID column but no Member of.</summary>
    <Fact>
    Public Sub BuiltinFolderPermissionsPowerExport_OnSqlServer_RunnerHonoursTheTicksOfTheTask()
        UseSqlServer()
        Assert.True(ReportScheduling.StartupHelpers.CheckRequiredDlls())
        ReportScheduling.StartupHelpers.CheckMDAC()
        ReportScheduling.StartupHelpers.Initialize()
        Dim wizard = PowerExportTests.OpenPowerExport(ReportScheduling.PowerExportForm.ReportCategory.BuiltinReportCategory_PERMISSIONS_REPORTS)
        PowerExportTests.ClickNode(PowerExportTests.Find(Of TreeView)(wizard, "tvwReports").Nodes.Find("Report211", True)(0), tick:=False)
        PowerExportTests.Find(Of Button)(wizard, "cmdNext").PerformClick()
        wizard.txtFolderPath.Text = "\\FS01\Finance"
        wizard.cmdAddFolder.PerformClick()
        wizard.chkHideIdenticalPermissions.Checked = True
        wizard.chkIncludeSid.Checked = True
        ClosingMessageBoxes(Sub() PowerExportTests.FillDeliveryAndSchedule(wizard, "sql options", print:=True))
        Dim exportFolder As String = Path.Combine(wizard.txtExportPath.Text.Replace("\", "/"), "sql options")
        ClosingMessageBoxes(Sub() PowerExportTests.Find(Of Button)(wizard, "cmdNext").PerformClick())
        PowerExportTests.RunTaskPrinted("sql options")
        Dim html As String = File.ReadAllText(Assert.Single(Directory.GetFiles(exportFolder, "*.html", SearchOption.AllDirectories)))
        Assert.DoesNotContain("\\FS01\Finance\Reports", html) ' the folder of Reports\2026's "Same as parent" row
        Assert.Contains("S-1-5-21-1000-2000-3000-1108", html) ' CORP\Finance's SID on Finance
        Assert.DoesNotContain("Member of", html)
    End Sub
End Class
