' Tests of part 005 (NTFSAuditorManager): the local stores that DataHandler.CheckDb creates and
' upgrades, the report catalogue the main window's Reports tree reads, and the store names.
Imports Mono.Data.Sqlite
Imports NTFSAuditorCommon
Imports NTFSAuditorManager

''' <summary>
''' xUnit builds a new instance for each test, so every test gets its own temporary folder and
''' DataHandler. Dispose deletes that folder with everything in it. ADConnectionManager settings are
''' shared, though, which is why the constructor resets the back end each time.
''' </summary>
Public Class ManagerTests
    Implements IDisposable

    ''' <summary>
    ''' The GUID in "N" format is 32 hex digits, so folders from parallel or repeated runs never
    ''' collide.
    ''' </summary>
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "p005tests-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly handler As New DataHandler()

    Public Sub New()
        Directory.CreateDirectory(folder)
        ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB
        ' Must end with a separator because the handler appends file names directly to it, for
        ' example folder & "\" & "ARKInfo.src", as the store-name test expects.
        handler.GStr_Path = folder & Path.DirectorySeparatorChar
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(folder, True)
    End Sub

    ''' <summary>Runs a case on the SQL Server back end (the stand-in's store in this class's folder, whose file it hands on), then goes back to Access.</summary>
    Private Sub OnSqlServer(ByVal body As Action(Of String))
        ' Directs the SQL back end's single database into this test's folder. The body gets that
        ' file's path, built from the machine name with a .db extension, so it can inspect the
        ' file with Query.
        Environment.SetEnvironmentVariable("SECURITY_SQLSERVER_FOLDER", folder)
        ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL
        ADConnectionManager.SQLServerName = "."
        ADConnectionManager.CurrentAuthMode = mGlob.AuthenticationMode.WindowsAuthentication
        Try
            body(Path.Combine(folder, "NTFSSecurityAuditor-" & Environment.MachineName & ".db"))
        Finally
            ' Restores the file-per-resource back end and clears the variable even when the body
            ' throws, so later tests in the same process do not run in SQL mode. The server name
            ' and authentication mode are left as set.
            ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB
            Environment.SetEnvironmentVariable("SECURITY_SQLSERVER_FOLDER", Nothing)
        End Try
    End Sub

    Private Shared Function Tables(ByVal file As String) As List(Of String)
        ' Returns only table names, so a check on them does not depend on views or indexes.
        Return Query(file, "SELECT name FROM sqlite_master WHERE type = 'table'")
    End Function

    <Theory>
    <InlineData("Filter", "ARKInfo.src", "tblFilter,tblScheduleMain,tblScheduleMast,tblTipSetting,tblCustomPropertySettings,tblPrimaryKeyList,tblArchiveHistory")>
    <InlineData("DomainList", "ArkMain.lst", "tblDomains,tblServers,tblADDomains,tblADServers")>
    <InlineData("Domains", "ArkDom.ark", "tblError,tblStatus,tblDomainSummary,tblDisk,tblDiskSecurity,tblOther")>
    <InlineData("Resources", "ARKResource.ark", "tblError,tblStatus,tblShares,tblFolders,tblFolderSecurity,tblFiles,tblFileSecurity")>
    <InlineData("Reports", "ARKBR.ark", "tblStatus,tblReportConfig,tblShare,tblShareSecurity,tblFolders-Users-FolderPermissions,tblFiles-User-EffectivePermissionsSecurity")>
    <InlineData("TempScheduleInfo", "tmpSchduleInfo.ark", "tblScheduledReports,tblSchedules,tblSharedFoldersList,tblReportHostInputSettings")>
    <InlineData("Enumerator", "Enumeration.ark", "tblAllAccounts,tblDCAllAccounts,tblShares,tblError,tblStatus")>
    <InlineData("Archive", "Archive.src", "tblArchiveList,tblPrimaryKeyList,tblArchiveHistory")>
    <InlineData("Power Search", "PowerSearch.dat", "tblSearchReports,tblStatus,tblError,tblFolders-PowerSearch-Security,tblFolders-AuditPowerSearch-Security")>
    Public Sub CheckDb_CreatesTheStoreWithItsTables_AndASecondRunKeepsItsRows(ByVal resource As String, ByVal fileName As String, ByVal expected As String)
        ' For the "Filter" row, for example, this creates ARKInfo.src, returns True, and the store
        ' must contain all seven listed tables, with tblFilter as the first one.
        Assert.True(handler.CheckDb(resource))
        Dim file As String = Path.Combine(folder, fileName)
        Assert.True(System.IO.File.Exists(file))
        Dim created = Tables(file)
        For Each table In expected.Split(","c)
            Assert.Contains(table, created)
        Next
        Dim firstTable As String = expected.Split(","c)(0)
        ' Table names contain hyphens, hence the brackets. DEFAULT VALUES needs every column of
        ' the first table to be nullable or to have a default.
        Query(file, "INSERT INTO [" & firstTable & "] DEFAULT VALUES")

        ' The return value of the second run is not checked. What matters is that no table is lost
        ' and that the row inserted above survives, so an existing store is never recreated.
        handler.CheckDb(resource)

        Dim after = Tables(file)
        For Each table In created
            Assert.Contains(table, after)
        Next
        ' count(*) comes back through Convert.ToString, so one row reads as "1".
        Assert.Equal({"1"}, Query(file, "SELECT count(*) FROM [" & firstTable & "]"))
    End Sub

    <Fact>
    Public Sub CheckDb_SettingsStore_UpgradesOnTheSecondRun_SeedsDefaultsOnce_AndKeepsUserRows()
        handler.CheckDb("Filter")
        Dim file As String = Path.Combine(folder, "ARKInfo.src")
        ' A newly created settings store does not have tblScheduledReports; that table only
        ' appears when CheckDb runs on a store that already exists.
        Assert.DoesNotContain("tblScheduledReports", Tables(file))
        Using cn As New SqliteConnection("Data Source=" & file)
            cn.Open()
            Using cmd As New SqliteCommand("INSERT INTO tblScheduleMain (TaskName, TaskType) VALUES ('nightly', 'Standard')", cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using

        Assert.True(handler.CheckDb("Filter"))

        Assert.Contains("tblScheduledReports", Tables(file))
        Assert.Equal({"Y"}, Query(file, "SELECT ShowTips FROM tblTipSetting"))
        ' The full list is compared, so seeding the five default properties a second time, on this
        ' run or an earlier one, would show up as duplicates.
        Assert.Equal({"ActionPaneAlertMSG", "AutoHideMode", "ShowActionPane", "ShowConfigPane", "Startup"},
                     Query(file, "SELECT [Property Name] FROM tblCustomPropertySettings ORDER BY [Property Name]"))
        ' The row written before the upgrade must still be there, which shows that the upgrade
        ' alters the store rather than rebuilding it.
        Assert.Equal({"nightly"}, Query(file, "SELECT TaskName FROM tblScheduleMain"))
    End Sub

    <Fact>
    Public Sub CheckDb_SettingsStore_UpgradeOfAStoreWithoutTheCriteriaTables_AddsThem()
        handler.CheckDb("Filter")
        Dim file As String = Path.Combine(folder, "ARKInfo.src")
        ' Dropping both criteria tables gives a store shaped like one from before they existed;
        ' the next run has to add them again.
        Query(file, "DROP TABLE tblCriteria1")
        Query(file, "DROP TABLE tblCriteria2")

        handler.CheckDb("Filter")

        Assert.Contains("tblCriteria1", Tables(file))
        Assert.Contains("tblCriteria2", Tables(file))
    End Sub

    <Fact>
    Public Sub CheckDb_SettingsStore_UpgradeCopiesEverySchedule_AlsoOneWithoutAPrinter()
        handler.CheckDb("Filter")
        Dim file As String = Path.Combine(folder, "ARKInfo.src")
        ' One schedule has a NULL Printer and the other a value, so a copy that skipped rows
        ' missing a printer would drop "nightly".
        Query(file, "INSERT INTO tblScheduleMast (TaskName, [Src Name], [File Name], [Report Title], Printer) VALUES ('nightly', 'Shares', 'a', 'A', NULL), ('weekly', 'Users', 'b', 'B', 'Office')")

        handler.CheckDb("Filter")

        Assert.Equal({"nightly", "weekly"}, Query(file, "SELECT TaskName FROM tblScheduledReports ORDER BY TaskName"))
    End Sub

    <Fact>
    Public Sub CheckDb_InAFolderThatDoesNotExist_ReturnsFalse()
        handler.GStr_Path = Path.Combine(folder, "missing") & Path.DirectorySeparatorChar
        ' Returns False and must not create the missing folder as a side effect.
        Assert.False(handler.CheckDb("Reports"))
        Assert.False(Directory.Exists(Path.Combine(folder, "missing")))
    End Sub

    <Fact>
    Public Sub CheckSQLDBTables_CreatesTheResourceTablesInTheOneDatabase_AndASecondRunKeepsThem()
        OnSqlServer(Sub(file)
            ' In SQL mode all resources share one database, and each table name carries a resource
            ' prefix: BR for Reports and Info for Filter, so tblStatus becomes BRtblStatus.
            handler.CheckSQLDBTables("Reports")
            handler.CheckSQLDBTables("Filter")
            Dim created = Tables(file)
            For Each table In {"BRtblStatus", "BRtblShare", "InfotblFilter", "InfotblScheduleMain", "InfotblTipSetting"}
                Assert.Contains(table, created)
            Next
            Query(file, "INSERT INTO [InfotblScheduleMain] (TaskName, TaskType) VALUES ('nightly', 'Standard')")

            ' A repeated run returns True, leaves the table count unchanged, keeps the user row,
            ' and has seeded ShowTips with "Y".
            Assert.True(handler.CheckSQLDBTables("Filter"))
            handler.CheckSQLDBTables("Reports")

            Assert.Equal(created.Count, Tables(file).Count)
            Assert.Equal({"nightly"}, Query(file, "SELECT TaskName FROM [InfotblScheduleMain]"))
            Assert.Equal({"Y"}, Query(file, "SELECT ShowTips FROM [InfotblTipSetting]"))
                    End Sub)
    End Sub

    <Theory>
    <InlineData("Schedule", "ARKInfo.src", "NTFSSecurityAuditor", "Info")>
    <InlineData("TempScheduleInfo", "tmpSchduleInfo.ark", "NTFSSecurityAuditortmpSchduleInfo", "Info")>
    Public Sub StoreNames_ForBothBackEnds_FollowTheCurrentResource(ByVal resource As String, ByVal fileName As String, ByVal sqlName As String, ByVal tablePrefix As String)
        handler.GStr_Resource = resource
        ' "Schedule" maps to the same ARKInfo.src as "Filter". DbName() without an argument
        ' follows GStr_Resource and must match DbName(resource).
        Assert.Equal(folder & Path.DirectorySeparatorChar & fileName, handler.DbName())
        Assert.Equal(handler.DbName(), handler.DbName(resource))
        ' The SQL database name is the resource's base name followed by "-" and the machine name,
        ' for example "NTFSSecurityAuditortmpSchduleInfo-" & Environment.MachineName.
        Assert.Equal(sqlName & "-" & Environment.MachineName, handler.SingleSQLDbName())
        ' With "." as the argument, the prefix comes from the current resource: "Info" for both
        ' Schedule and TempScheduleInfo.
        Assert.Equal(tablePrefix, handler.GetTableResName("."))
    End Sub

    <Fact>
    Public Sub StoreNames_UnknownResource_AreEmpty()
        ' An unknown resource gives an empty string from all three lookups instead of an
        ' exception.
        Assert.Equal("", handler.DbName("Unknown"))
        Assert.Equal("", handler.SingleSQLDbName("Unknown"))
        Assert.Equal("", handler.GetTableResName("Unknown"))
    End Sub

    <Fact>
    Public Sub ReportCatalogue_AsTheReportsTreeReadsIt()
        Dim catalogue As New Reports()
        catalogue.GObj_DataHandler = handler
        ' Exactly two categories are expected, in this order.
        Dim categories As String() = catalogue.GetReportCategories
        Assert.Equal({"Permissions", "Shares and Resources"}, categories)
        Dim ids As New List(Of String)
        For Each category In categories
            handler.GStr_Tab = "Reports-" & category
            Dim titles As String() = catalogue.GetReportTitles
            Assert.NotEmpty(titles)
            For Each entry In titles
                ' Each title has the form "name;id", and the ID must map back to the same name and
                ' to a non-empty description. Across both categories there are 11 IDs.
                Dim parts = entry.Split(";"c)
                Assert.Equal(2, parts.Length)
                Assert.Equal(parts(0), catalogue.GetReportName(parts(1)))
                Assert.NotEqual("", catalogue.GetReportDescription(parts(1)))
                ids.Add(parts(1))
            Next
        Next
        Assert.Equal(11, ids.Count)
        Assert.Contains("Report16", ids)
        Assert.Contains("Report222", ids)

        handler.GStr_Tab = "Reports-Report16"
        Assert.Equal({"Folder Share", "Admin Share"}, catalogue.GetCriteria1)
        ' The header starts with a tab, which leaves an empty first grid column before the data
        ' columns.
        Assert.Equal(vbTab & "Domain/Server" & vbTab & "Share Name" & vbTab & "Path" & vbTab & "Maximum Uses" & vbTab & "Comment", catalogue.GetGridHeader)
        ' Table names come back already bracketed. Report17 switches to the share security table
        ' and adds the User Name and Security columns.
        Assert.Equal({"[tblShare]"}, catalogue.Tables)
        handler.GStr_Tab = "Reports-Report17"
        Assert.Equal({"[tblShareSecurity]"}, catalogue.Tables)
        Assert.Equal(vbTab & "Domain/Server" & vbTab & "Share Name" & vbTab & "Path" & vbTab & "User Name" & vbTab & "Security" & vbTab & "Maximum Uses" & vbTab & "Comment", catalogue.GetGridHeader)
    End Sub

    ' The collectors below read the sample network of the network stand-in (stubs/Network).

    <Fact>
    Public Sub ReportsCollect_Shares_ReachesTheSharesCollector()
        ' CheckDb creates ARKBR.ark from its argument; GStr_Resource is set separately because
        ' Collect writes to the store of the current resource. A grid must be assigned before
        ' collecting.
        handler.CheckDb("Reports")
        handler.GStr_Resource = "Reports"
        handler.GGrid = New System.Windows.Forms.DataGridView()
        Dim reports As New Reports()
        reports.GObj_DataHandler = handler
        handler.GStr_Tab = "Reports-Report16"
        ' The host array is passed in the fifth position. After collecting, every share on \\FS01
        ' is stored, admin and IPC shares included, and the status row for that source and report
        ' reads "D".
        reports.Collect("Report16", 0, True, Nothing, New Object() {"\\FS01"})
        Dim file As String = Path.Combine(folder, "ARKBR.ark")
        Assert.Equal({"Finance", "Home$", "IPC$", "LJ4250", "Public"}, Query(file, "SELECT ShareName FROM tblShare ORDER BY ShareName"))
        Assert.Equal({"D"}, Query(file, "SELECT ReportStatus FROM tblStatus WHERE Src = '\\FS01' AND ReportName = 'Report16'"))
    End Sub

    <Fact>
    Public Sub OpenExport_CsvOverAnExistingFile_FailsAsForMdb_AndKeepsTheFile()
        Dim file As String = Path.Combine(folder, "Shares.CSV")
        System.IO.File.WriteAllText(file, "old")
        handler.Gstr_ExportPath = folder
        handler.GStr_FileName = "Shares"
        handler.Gstr_ExportFormat = "CSV"
        ' The export file is ExportPath\FileName.Format, here Shares.CSV. Because that file
        ' already exists, the call returns False and leaves its contents untouched.
        Assert.False(handler.OpenExport())
        Assert.Equal("old", System.IO.File.ReadAllText(file))
    End Sub

    <Fact>
    Public Sub ResourceCollect_Shares_StoresTheHostsSharesAndIsDone()
        handler.GStr_Resource = "Resources"
        handler.CheckDb("Resources")
        handler.GStr_Tab = "Resources-Shares"
        handler.GStr_Host = "FS01"
        handler.GStr_Interactive = "N"
        handler.GGrid = New System.Windows.Forms.DataGridView()
        Dim resource As New Resource()
        resource.GObj_DataHandler = handler
        Dim status As String = "", generated As String = ""
        ' Collects for the host in GStr_Host with interactive mode off, and reports "Done" through
        ' the ByRef status. For FS01 this stores three share names in tblDisk.
        Assert.True(resource.Collect(status, True, generated))
        Assert.Equal("Done", status)
        Assert.Equal({"Finance", "Home$", "Public"}, Query(Path.Combine(folder, "ARKResource.ark"), "SELECT [Share Name] FROM tblDisk ORDER BY [Share Name]"))
    End Sub

    <Fact>
    Public Sub DomainCollect_Summary_StoresTheDomainsHostsAndIsDone()
        handler.GStr_Resource = "Domains"
        handler.CheckDb("Domains")
        handler.GStr_Tab = "Domains-Summary"
        handler.GStr_Domain = "CORP"
        handler.GStr_Interactive = "N"
        handler.GGrid = New System.Windows.Forms.DataGridView()
        Dim domain As New Domain()
        domain.GObj_DataHandler = handler
        Dim status As String = "", generated As String = ""
        ' Collects the summary for the domain in GStr_Domain. The hosts found for CORP end up in
        ' tblDomainSummary, again with the status "Done".
        Assert.True(domain.Collect("", "", status, True, 0, "", generated))
        Assert.Equal("Done", status)
        Assert.Equal({"DC01", "FS01", "WS01"}, Query(Path.Combine(folder, "ArkDom.ark"), "SELECT [Host Name] FROM tblDomainSummary ORDER BY [Host Name]"))
    End Sub

    <Theory>
    <InlineData("Report211", "tblFolders-UserGroups-FolderSecurity")>
    <InlineData("Report213", "tblFolders-User-FolderPermissionsSecurity")>
    Public Sub ReportsCollect_FolderPermissions_ReachesThePermissionEngines(ByVal reportId As String, ByVal securityTable As String)
        handler.CheckDb("Reports")
        handler.GStr_Resource = "Reports"
        handler.GGrid = New System.Windows.Forms.DataGridView()
        Dim file As String = Path.Combine(folder, "ARKBR.ark")
        ' The folder list and the options are keyed by ReportID and bound through @p0, so each
        ' report ID in the theory reads only its own rows. Level 0 with subfolders set to 1 starts
        ' the scan at the share root.
        Query(file, "INSERT INTO tblSharedFoldersList ([Folder Path], [Folder Level], [Include subFolders], ReportID) VALUES ('\\FS01\Finance', 0, 1, @p0)", reportId)
        Query(file, "INSERT INTO tblFolderPermReportLevelOptions (ReportID, [Hide Identical Permissions], [Include Membership], [Include SID]) VALUES (@p0, 'No', 'No', 'No')", reportId)
        Dim reports As New Reports()
        reports.GObj_DataHandler = handler
        handler.GStr_Tab = "Reports-" & reportId
        reports.Collect(reportId, 0, True, Nothing, Nothing, Nothing, New Object() {"\\FS01\Finance"})
        ' Each report ID writes to its own security table, named in the theory row; the status is
        ' then looked up by report alone.
        Assert.Contains("CORP\Finance", Query(file, "SELECT [User Name] FROM [" & securityTable & "]"))
        Assert.Equal({"D"}, Query(file, "SELECT ReportStatus FROM tblStatus WHERE ReportName = @p0", reportId))
    End Sub

    <Fact>
    Public Sub ReportsCollect_AuditSearchOnFolders_StoresTheFoldersInTheSearchStore()
        handler.CheckDb("Power Search")
        handler.GStr_Resource = "Power Search"
        handler.GGrid = New System.Windows.Forms.DataGridView()
        Dim reports As New Reports() With {.IsSearchReport = True, .IsAuditReport = True}
        reports.GObj_DataHandler = handler
        handler.GStr_Tab = "Reports-Report255"
        ' Both the search and the audit flag are set and the last argument is True. The folders
        ' end up in the PowerSearch.dat store, in the Property table.
        reports.Collect("Report255", 0, True, Nothing, Nothing, Nothing, New Object() {"\\FS01\Finance"}, Nothing, Nothing, True)
        Assert.Contains("\\FS01\Finance", Query(Path.Combine(folder, "PowerSearch.dat"), "SELECT [Folder/File Path] FROM [tblFolders-PowerSearch-Property]"))
    End Sub

    <Fact>
    Public Sub ReportsCollect_FolderPermissions_OnSqlServer_TakesTheStoredMembershipAndSidOptions()
        OnSqlServer(Sub(file)
            handler.CheckSQLDBTables("Reports")
            handler.GStr_Resource = "Reports"
            ' The "BR" timestamp prefix makes the collector use the BR-prefixed tables that
            ' CheckSQLDBTables created in the shared database.
            handler.Gstr_TableTimeStamp = "BR"
            handler.GGrid = New System.Windows.Forms.DataGridView()
            Query(file, "INSERT INTO [BRtblSharedFoldersList] ([Folder Path], [Folder Level], [Include subFolders], ReportID) VALUES ('\\FS01\Finance', 0, 1, 'Report211')")
            ' Unlike the file-store test, membership and SID are stored as 'Y', so the generated
            ' query has to select the SID, Account Type and Member of columns.
            Query(file, "INSERT INTO [BRtblFolderPermReportLevelOptions] (ReportID, [Hide Identical Permissions], [Include Membership], [Include SID]) VALUES ('Report211', 'No', 'Y', 'Y')")
            Dim reports As New Reports()
            reports.GObj_DataHandler = handler
            handler.GStr_Tab = "Reports-Report211"
            reports.Collect("Report211", 0, True, Nothing, Nothing, Nothing, New Object() {"\\FS01\Finance"})
            Assert.Contains("CN=Domain Users", Query(file, "SELECT [Member of] FROM [BRtblFolders-UserGroups-FolderSecurity] WHERE [User Name] = 'CORP\alice'")(0))
            Assert.Contains("[SID],[Account Type],[Member of]", reports.Query)
                    End Sub)
    End Sub
End Class

''' <summary>Reads the first column of a query on an SQLite store; values go in as @p0, @p1, ...</summary>
Friend Module SqliteStore
    ''' <summary>
    ''' Opens a new connection on each call, so every read sees what earlier calls committed. It
    ''' also serves for INSERT and DROP, which return no rows and therefore an empty list. A NULL in
    ''' the first column reads as an empty string.
    ''' </summary>
    Function Query(ByVal file As String, ByVal sql As String, ByVal ParamArray values() As Object) As List(Of String)
        Dim result As New List(Of String)
        Using cn As New SqliteConnection("Data Source=" & file)
            cn.Open()
            Using cmd As New SqliteCommand(sql, cn)
                For i As Integer = 0 To values.Length - 1
                    ' Values are bound by position: the first extra argument becomes @p0, the
                    ' second @p1, and so on.
                    cmd.Parameters.AddWithValue("@p" & i, values(i))
                Next
                Using reader = cmd.ExecuteReader()
                    While reader.Read()
                        result.Add(Convert.ToString(reader(0)))
                    End While
                End Using
            End Using
        End Using
        Return result
    End Function
End Module
