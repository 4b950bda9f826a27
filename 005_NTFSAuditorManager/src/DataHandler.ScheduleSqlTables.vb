' Keeps the SQL Server back-end schema for scheduled tasks current and creates the result tables
' for a run. CheckScheduleNewTables opens its own connection and probes the database with
' TableExists2 and CanReadColumns before each CREATE or ALTER. Domain-list and server-list
' databases take a short branch that touches only their two tables. When any of three newer
' schedule tables is created, it calls the Move helpers and SyncScheduleRecords with the legacy
' and new table names, then rewords stored criteria text. MakeDefaultScheduleSQLTables uses a
' connection the caller already holds and creates error, status and comparison tables whose names
' start with a caller-given prefix.
Partial Public Class DataHandler

#Region "Insert NewTable TblDomScanoption & tblDomSummaryHostList"
    ''' <summary>
    ''' Brings an existing database up to the current schema. It acts only when BackEndDatabase is
    ''' SQL and does nothing otherwise. Each step is guarded by an existence check or only widens a
    ''' column, so the method can run on every start. Statements already run stay applied if a later
    ''' one fails.
    ''' </summary>
    Private Sub CheckScheduleNewTables(ByRef sDB As String, ByRef sDBType As String, ByVal sEMachineName As String)
        ' Held as Object, so Execute and Close are late-bound calls. The Finally block passes it
        ' to CloseDBConnectionEx on every path, including both early Exit Sub statements.
        Dim ObjConnection As Object = Nothing
        Try
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                ' If the connection cannot be opened, the method returns without logging. Finally
                ' still runs.
                If NTFSAuditorCommon.mGlob.OpenDBConnectionEx(ObjConnection, sDB) = False Then Exit Sub
                ' For the "DomainList" and "ServerList" database types, only tblServers and
                ' tblDomains are changed, and the method returns before any schedule table work.
                If (sDBType = "DomainList" Or sDBType = "ServerList") = True Then
                    If TableExists2(sDB, "tblServers") = True Then
                        ' The column is added only when reading it fails, so a later run skips the
                        ' ALTER.
                        If CanReadColumns(sDB, "tblServers", "[Server Type]") = False Then
                            ' No recordset is built for DDL statements (adExecuteNoRecords).
                            ObjConnection.execute("alter table tblServers Add [Server Type] nvarchar(15)", , adExecuteNoRecords)
                        End If
                    End If
                    ' These ALTER COLUMN statements run on every call with no length check. One
                    ' fails if existing values exceed 255 characters, and the Catch then skips
                    ' every remaining step.
                    If TableExists2(sDB, "tblDomains") = True Then
                        ObjConnection.execute("ALTER TABLE [tblDomains] ALTER COLUMN [Domain Name] nvarchar(255)")
                    End If
                    If TableExists2(sDB, "tblServers") = True Then
                        ObjConnection.execute("ALTER TABLE [tblServers] ALTER COLUMN [Domain Name] nvarchar(255)")
                        ObjConnection.execute("ALTER TABLE [tblServers] ALTER COLUMN [Host Name] nvarchar(255)")
                    End If
                    ' The explicit Close runs before Exit Sub. Finally then receives Nothing.
                    ObjConnection.Close()
                    ObjConnection = Nothing
                    Exit Sub
                End If

                ' Each CREATE runs only when its table is missing, so existing rows are never
                ' touched.
                If TableExists2(sDB, "tbltCustomList") = False Then
                    ObjConnection.execute("Create table tbltCustomList (TaskName nvarchar(255), ReportID nvarchar(50), [NodeText] nvarchar (255), [NodeTag] nvarchar(50))", , adExecuteNoRecords)
                End If
                If TableExists2(sDB, "tblHostsListForObjectEnum") = False Then
                    ObjConnection.execute("Create Table [tblHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Integer,[ProfileName] nvarchar(255))", , adExecuteNoRecords)
                End If
                If TableExists2(sDB, "tblSharedFoldersList") = False Then
                    ObjConnection.execute("Create Table [tblSharedFoldersList] ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Integer, [Include subFolders] Bit,[DomainName] nvarchar(255))", , adExecuteNoRecords)
                End If
                If TableExists2(sDB, "tblAccountsList") = False Then
                    ObjConnection.execute("Create Table [tblAccountsList]        ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Account Name] nvarchar(255))", , adExecuteNoRecords)
                End If
                If TableExists2(sDB, "tblFolderPermReportLevelOptions") = False Then
                    ObjConnection.execute("Create Table [tblFolderPermReportLevelOptions] ([TaskName] nvarchar(255), ReportID nvarchar(50), [Hide Identical Permissions] nvarchar(3),[Include Membership] nvarchar(3),[Include SID] nvarchar(3))", , adExecuteNoRecords)
                End If

                ' A column is added only to a table that already exists. A missing tblScheduleMain
                ' or tblSchedules gets no column here.
                If TableExists2(sDB, "tblScheduleMain") = True Then
                    If CanReadColumns(sDB, "tblScheduleMain", "[TaskType]") = False Then
                        ObjConnection.execute("alter table tblScheduleMain Add [TaskType] nvarchar(50)", , adExecuteNoRecords)
                    End If
                End If
                If TableExists2(sDB, "tblSchedules") = True Then
                    If CanReadColumns(sDB, "tblSchedules", "[Option]") = False Then
                        ObjConnection.execute("alter table tblSchedules Add [Option] nvarchar(50)", , adExecuteNoRecords)
                    End If
                End If


                ' bCreate becomes True when any of the next three tables is created. It marks the
                ' first run against an older database, which triggers the migration calls below.
                Dim bCreate As Boolean = False
                If TableExists2(sDB, "tblDomainSummaryHostsList") = False Then
                    bCreate = True
                    ObjConnection.execute("Create table tblDomainSummaryHostsList ([TaskName] nvarchar(255), [Report Name] nvarchar(80), [Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , adExecuteNoRecords)
                End If

                If TableExists2(sDB, "tblDomainScanOption") = False Then
                    bCreate = True
                    ObjConnection.execute("Create table tblDomainScanOption ([TaskName] nvarchar(255), [Report Name] nvarchar(80), [Domain Name] nvarchar(255), [Scan Option] Integer)", , adExecuteNoRecords)
                End If

                If TableExists2(sDB, "tblScheduledReports") = False Then
                    bCreate = True
                    ObjConnection.execute("Create Table [tblScheduledReports]  ([TaskName] nvarchar(255), [Report Name] nvarchar(55), [Export] nvarchar(1), [Export Path] nvarchar(255), [Export Format] nvarchar(25), [Print] nvarchar(1), [Printer] nvarchar(255), [File Name] nvarchar(255), [Report Title] nvarchar(255),[Email] nvarchar(6),[Email Format] nvarchar(6),[To Address] nvarchar(max),[From Address] nvarchar(max),[Mail Subject] nvarchar(255),[Mail Body] nvarchar(max),[SMTP Server] nvarchar(50),[Is Zip] nvarchar(6),[Display Name] nvarchar(max))", , adExecuteNoRecords)
                End If
                If bCreate = True Then
                    ' If even one of the three tables was created, all four migration calls and
                    ' both criteria updates run. Once all three tables exist, this branch never
                    ' runs again.
                    MoveDomainScanSettingsToNewTable(sDB, "tblDomScanOption", "tblDomainScanOption", "")
                    MoveDomainScanHostsListToNewTable(sDB, "tblDomSummaryHostsList", "tblDomainSummaryHostsList", "")
                    MoveScheduledReportsToNewTable(sDB, "tblScheduleMast", "tblScheduledReports", "")
                    SyncScheduleRecords(sDB, "")
                    If TableExists2(sDB, "tblCriteria1") = True Then
                        ' Rewrites old wording in existing criteria rows. For example, a row
                        ' holding "OS type (ex: Windows 2000 Server)" becomes "OS type (e.g.
                        ' Windows 2000 Server)". Rows with any other text are left alone.
                        ObjConnection.execute("Update tblcriteria1 set criteria1 = " & DatabaseHelpers.Quotes("OS type (e.g. Windows 2000 Server)") & " where criteria1 = " & DatabaseHelpers.Quotes("OS type (ex: Windows 2000 Server)"), , adExecuteNoRecords)
                        ObjConnection.execute("update tblcriteria1 set criteria1 = " & DatabaseHelpers.Quotes("Server type (e.g. Domain Controller, Member Server)") & " where criteria1 = " & DatabaseHelpers.Quotes("Server type (ex: Domain Controller, Member Server)"), , adExecuteNoRecords)
                    End If
                Else
                    ' When nothing was created, the tables already existed, so the method only
                    ' widens their name columns. This is subject to the same 255-character limit
                    ' as the earlier ALTER COLUMN statements.
                    If TableExists2(sDB, "tblDomainSummaryHostsList") = True Then
                        ObjConnection.execute("ALTER TABLE [tblDomainSummaryHostsList] ALTER COLUMN [Domain Name] nvarchar(255)")
                        ObjConnection.execute("ALTER TABLE [tblDomainSummaryHostsList] ALTER COLUMN [Host Name] nvarchar(255)")
                    End If
                    If TableExists2(sDB, "tblDomainScanOption") = True Then
                        ObjConnection.execute("ALTER TABLE [tblDomainScanOption] ALTER COLUMN [Domain Name] nvarchar(255)")
                    End If
                End If


                ' These tables are created if absent, independent of the migration branch above.
                If TableExists2(sDB, "tblRegKeyHistory") = False Then ObjConnection.execute("Create Table [tblRegKeyHistory] ([SNo] Integer, [Key Root] Integer, [Key Name] nvarchar(max))", , adExecuteNoRecords)
                If TableExists2(sDB, "tblTipSetting") = False Then ObjConnection.execute("Create Table [tblTipSetting]       ([ShowTips] nvarchar(1))", , adExecuteNoRecords)
                If TableExists2(sDB, "tblCustomPropertySettings") = False Then ObjConnection.execute("Create Table [tblCustomPropertySettings] ([Property Name] nvarchar(50), [Property Value] nvarchar(50))", , adExecuteNoRecords)

                If TableExists2(sDB, "tblUsefulKeys") = False Then ObjConnection.execute("create table [tblUsefulKeys] ([Key Name] nvarchar(255))", , adExecuteNoRecords)
                If TableExists2(sDB, "tblCriteria1") = False Then ObjConnection.execute("Create table tblCriteria1 (TaskName nvarchar(255), ReportID nvarchar(50), [Criteria1] nvarchar (255))", , adExecuteNoRecords)
                If TableExists2(sDB, "tblCriteria2") = False Then ObjConnection.execute("Create table tblCriteria2 (TaskName nvarchar(255), ReportID nvarchar(50), [Criteria2] nvarchar (255))", , adExecuteNoRecords)
                If TableExists2(sDB, "tblReportHostInputSettings") = False Then ObjConnection.execute("Create table [tblReportHostInputSettings] ([Domain Name] nvarchar(255), [TaskName] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] Integer, [Profile Name] nvarchar(150), [Profile Type] Integer)", , adExecuteNoRecords)
                ' Adds the column when CanReadColumns reports it cannot be read.
                If CanReadColumns(sDB, "tblSchedules", "[Host Input Option]") = False Then
                    ObjConnection.execute("ALTER TABLE tblSchedules ADD [Host Input Option] Integer", , adExecuteNoRecords)
                End If
                If TableExists2(sDB, "tblFilter") = True Then
                    ObjConnection.execute("ALTER TABLE [tblFilter] ALTER COLUMN [Host Name] nvarchar(255)")
                End If
                If TableExists2(sDB, "tblCustomView") = True Then
                    ObjConnection.execute("ALTER TABLE [tblCustomView] ALTER COLUMN [Host Name] nvarchar(255)")
                End If
            End If
        Catch ex As Exception
            ' Failures are logged from the Err object under the name "CheckScheduleNewTablesSQL"
            ' and are not rethrown. The caller cannot tell that later steps were skipped.
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CheckScheduleNewTablesSQL")
        Finally
            ' Runs on every path, after success, after an exception and after either Exit Sub.
            NTFSAuditorCommon.mGlob.CloseDBConnectionEx(ObjConnection)
            ObjConnection = Nothing
        End Try
    End Sub
#End Region

#Region "MakeDefaultScheduleSQLTables"
    ''' <summary>
    ''' Works on the caller's open connection and never closes it. TimeStampName is put in front of
    ''' each table name, so a prefix of "R1_" yields R1_tblError, R1_tblStatus and R1_tblComparison.
    ''' Each table is created only if ObjectExists does not find that name.
    ''' </summary>
    Public Sub MakeDefaultScheduleSQLTables(ByRef ObjSqlConnection As Object, ByVal strDBName As String, ByVal TimeStampName As String)
        Try
            If ObjectExists(ObjSqlConnection, TimeStampName & "tblError") = False Then
                ' Inside the brackets, any "]" in the prefix is doubled so the whole name stays
                ' one bracketed identifier. ObjectExists is given the unescaped name.
                ObjSqlConnection.Execute("Create Table [" & Replace(TimeStampName, "]", "]]") & "tblError]  (Src nvarchar(255), ReportName nvarchar(255), ErrorNumber bigint, ErrorItemName nvarchar(255), ErrorMessage nvarchar(max))", , adExecuteNoRecords)
            End If
            If ObjectExists(ObjSqlConnection, TimeStampName & "tblStatus") = False Then
                ObjSqlConnection.Execute("Create Table [" & Replace(TimeStampName, "]", "]]") & "tblStatus] (Src nvarchar(255), ReportName nvarchar(255), ReportStatus nvarchar(2),[ReportDate] nvarchar(100))", , adExecuteNoRecords)
            End If
            If ObjectExists(ObjSqlConnection, TimeStampName & "tblComparison") = False Then
                ' Holds up to six side-by-side values for each category and property pair, with
                ' Sno as an ordering number.
                ObjSqlConnection.Execute("Create Table [" & Replace(TimeStampName, "]", "]]") & "tblComparison] (Category nvarchar(255), Property nvarchar(255), Value1 nvarchar(max), Value2 nvarchar(max), Value3 nvarchar(max), Value4 nvarchar(max), Value5 nvarchar(max), Value6 nvarchar(max), Sno Integer)", , adExecuteNoRecords)
            End If
        Catch ex As Exception
            ' An error here is logged and swallowed. The tables not yet created are left missing,
            ' and the caller is not told.
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MakeDefaultScheduleSQLTables")
        End Try
    End Sub
#End Region

End Class
