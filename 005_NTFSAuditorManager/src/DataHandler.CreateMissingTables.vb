' Brings the SQL Server schema for one data file up to date by creating missing tables, adding
' missing columns and widening text columns, all under a table-name prefix worked out from the
' file name. The file name picks one of three paths: "Power Search" tables,
' "DomainList"/"ServerList" domain and server tables, or, for any other name, the general task,
' schedule and report tables. Each change is guarded by ObjectExists or CanReadColumns, so a table
' or column that is already there is left alone. On the general path, creating any of three
' schedule tables also triggers moving data into them and syncing schedule records. Errors are
' logged rather than raised, and the connection is closed in Finally on every exit.
Option Strict Off
Option Explicit On

Partial Public Class DataHandler
    ''' <summary>
    ''' Passed to WriteToLog as the module tag when this method catches an exception.
    ''' </summary>
    Public Const MODULE_NAME As String = "NTFSAUDITOR-Manager-DataHandler"

#Region "Check NewTables For SQL"
    ''' <summary>
    ''' pszCS is used both to open objRs and on its own by CanReadColumns and the Move/Sync helpers,
    ''' which receive the connection string rather than the open connection object.
    ''' </summary>
    Private Sub CreateMissingTables(ByRef pszCS As String, ByRef strFileName As String)
        ' Set to True when any of tblDomainSummaryHostsList, tblDomainScanOption or
        ' tblScheduledReports is created during this call; it then chooses between the migration
        ' steps and the column widening.
        Dim bIsNewScheduleTableExists As Boolean
        ' Late-bound under Option Strict Off; OpenDBConnectionEx fills it with the object whose
        ' Execute runs each statement, and adExecuteNoRecords tells that call no rows are
        ' expected.
        Dim objRs As Object = Nothing
        Dim strTableRes As String = String.Empty

        Try
            ' The prefix goes in front of every table name below; when it is empty, the method
            ' ends before any connection is opened.
            strTableRes = GetTableResName(strFileName)
            If String.IsNullOrEmpty(strTableRes) Then Exit Sub

            ' Only a BackEndDatabase value of SQL is updated; any other back end leaves the
            ' method without touching the database.
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                ' If the connection cannot be opened, nothing is changed, and the Finally block
                ' still passes objRs to CloseDBConnectionEx.
                If Not NTFSAuditorCommon.mGlob.OpenDBConnectionEx(objRs, pszCS) Then Exit Sub
                ' The Power Search path ends with Exit Sub, so none of the general tables further
                ' down are touched for this file.
                If strFileName = "Power Search" Then
                    ' The check before each CREATE makes repeat calls harmless: on a second call
                    ' the table is found and the statement is skipped.
                    If Not ObjectExists(objRs, strTableRes & "tblSelectedAuditTypes") Then
                        objRs.Execute("Create Table [" & strTableRes & "tblSelectedAuditTypes]    ([TaskName] nvarchar(255), [Name] nvarchar(255))", , adExecuteNoRecords)
                    End If
                    If Not ObjectExists(objRs, strTableRes & "tblAuditSelectedPermissions") Then
                        objRs.Execute("Create Table [" & strTableRes & "tblAuditSelectedPermissions]    ([TaskName] nvarchar(255), [Name] nvarchar(255),[Type] nvarchar(5))", , adExecuteNoRecords)
                    End If
                    If Not ObjectExists(objRs, strTableRes & "tblFolders-AuditPowerSearch-Property") Then
                        objRs.Execute("Create Table [" & strTableRes & "tblFolders-AuditPowerSearch-Property] ([TaskName] nvarchar(255),[Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255))", , adExecuteNoRecords)
                    End If

                    If Not ObjectExists(objRs, strTableRes & "tblFolders-AuditPowerSearch-Security") Then
                        ' Brackets around the prefixed name are needed because names such as this
                        ' one contain hyphens; the permission columns use nvarchar(max), so their
                        ' length has no fixed limit.
                        objRs.Execute("Create Table [" & strTableRes & "tblFolders-AuditPowerSearch-Security]([TaskName] nvarchar(255),[Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255),[User/Group Name] nvarchar(255),[Access Control Type] nvarchar(25) ,[Permissions] nvarchar(max),[Additional Permissions] nvarchar(max),[Special Permissions] nvarchar(max),[Special Extra Permissions] nvarchar(max), [Inherited] nvarchar(6),[SID] nvarchar(255),[Object Type] nvarchar(10))", , adExecuteNoRecords)
                    End If

                    ' A column is added only to an existing table; if tblSearchReports is missing,
                    ' neither ReportType nor IsBasic is created here.
                    If ObjectExists(objRs, strTableRes & "tblSearchReports") Then
                        If Not CanReadColumns(pszCS, "[" & strTableRes & "tblSearchReports]", "[ReportType]") Then
                            objRs.execute("alter table [" & strTableRes & "tblSearchReports] Add [ReportType] nvarchar(10)", , adExecuteNoRecords)
                        End If
                    End If

                    If ObjectExists(objRs, strTableRes & "tblSearchReports") Then
                        If Not CanReadColumns(pszCS, "[" & strTableRes & "tblSearchReports]", "[IsBasic]") Then
                            objRs.execute("alter table [" & strTableRes & "tblSearchReports] Add [IsBasic] nvarchar(10)", , adExecuteNoRecords)
                        End If
                    End If
                    ' The connection is closed and released before leaving; Finally then runs with
                    ' objRs already set to Nothing.
                    objRs.Close()
                    objRs = Nothing
                    Exit Sub
                End If

                ' Either list file takes this path, and it ends before the general tables as well.
                If strFileName = "DomainList" Or strFileName = "ServerList" Then
                    If ObjectExists(objRs, strTableRes & "tblServers") Then
                        If Not CanReadColumns(pszCS, "[" & strTableRes & "tblServers]", "[Server Type]") Then
                            objRs.execute("alter table [" & strTableRes & "tblServers] Add [Server Type] nvarchar(15)", , adExecuteNoRecords)
                        End If
                    End If

                    If ObjectExists(objRs, strTableRes & "tblDomains") Then
                        ' This ALTER COLUMN has no existence check on the column and runs on every
                        ' call for these files, restating the width to nvarchar(255) even when it
                        ' already has that size.
                        objRs.execute("ALTER TABLE [" & strTableRes & "tblDomains] ALTER COLUMN [Domain Name] nvarchar(255)")
                    End If

                    If ObjectExists(objRs, strTableRes & "tblServers") Then
                        objRs.execute("ALTER TABLE [" & strTableRes & "tblServers] ALTER COLUMN [Domain Name] nvarchar(255)")
                        objRs.execute("ALTER TABLE [" & strTableRes & "tblServers] ALTER COLUMN [Host Name] nvarchar(255)")
                    End If
                    objRs.Close()
                    objRs = Nothing
                    Exit Sub
                End If

                ' Reached only for file names other than the three handled above.
                If Not ObjectExists(objRs, strTableRes & "tbltCustomList") Then
                    objRs.execute("Create table [" & strTableRes & "tbltCustomList] (TaskName nvarchar(255), ReportID nvarchar(50), [NodeText] nvarchar (255), [NodeTag] nvarchar(50))", , adExecuteNoRecords)
                End If

                If Not ObjectExists(objRs, strTableRes & "tblHostsListForObjectEnum") Then
                    objRs.execute("Create Table [" & strTableRes & "tblHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Integer,[ProfileName] nvarchar(255))", , adExecuteNoRecords)
                End If

                If Not ObjectExists(objRs, strTableRes & "tblSharedFoldersList") Then
                    objRs.execute("Create Table [" & strTableRes & "tblSharedFoldersList] ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Integer, [Include subFolders] Bit,[DomainName] nvarchar(255))", , adExecuteNoRecords)
                End If

                If Not ObjectExists(objRs, strTableRes & "tblAccountsList") Then
                    objRs.execute("Create Table [" & strTableRes & "tblAccountsList]        ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Account Name] nvarchar(255))", , adExecuteNoRecords)
                End If

                If Not ObjectExists(objRs, strTableRes & "tblFolderPermReportLevelOptions") Then
                    objRs.execute("Create Table [" & strTableRes & "tblFolderPermReportLevelOptions] ([TaskName] nvarchar(255), ReportID nvarchar(50), [Hide Identical Permissions] nvarchar(3),[Include Membership] nvarchar(3),[Include SID] nvarchar(3))", , adExecuteNoRecords)
                End If

                If ObjectExists(objRs, strTableRes & "tblScheduleMain") Then
                    If Not CanReadColumns(pszCS, "[" & strTableRes & "tblScheduleMain]", "[TaskType]") Then
                        objRs.execute("alter table [" & strTableRes & "tblScheduleMain] Add [TaskType] nvarchar(50)", , adExecuteNoRecords)
                    End If
                End If

                If ObjectExists(objRs, strTableRes & "tblSchedules") Then
                    If Not CanReadColumns(pszCS, "[" & strTableRes & "tblSchedules]", "[Option]") Then
                        objRs.execute("alter table [" & strTableRes & "tblSchedules] Add [Option] nvarchar(50)", , adExecuteNoRecords)
                    End If
                End If


                ' The flag is reset here, and each of the three CREATE blocks that follows can set
                ' it.
                bIsNewScheduleTableExists = False
                If Not ObjectExists(objRs, strTableRes & "tblDomainSummaryHostsList") Then
                    bIsNewScheduleTableExists = True
                    objRs.execute("Create table [" & strTableRes & "tblDomainSummaryHostsList] ([TaskName] nvarchar(255), [Report Name] nvarchar(80), [Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , adExecuteNoRecords)
                End If

                If Not ObjectExists(objRs, strTableRes & "tblDomainScanOption") Then
                    bIsNewScheduleTableExists = True
                    objRs.execute("Create table [" & strTableRes & "tblDomainScanOption] ([TaskName] nvarchar(255), [Report Name] nvarchar(80), [Domain Name] nvarchar(255), [Scan Option] Integer)", , adExecuteNoRecords)
                End If

                If Not ObjectExists(objRs, strTableRes & "tblScheduledReports") Then
                    bIsNewScheduleTableExists = True
                    objRs.execute("Create Table [" & strTableRes & "tblScheduledReports]  ([TaskName] nvarchar(255), [Report Name] nvarchar(55), [Export] nvarchar(1), [Export Path] nvarchar(255), [Export Format] nvarchar(25), [Print] nvarchar(1), [Printer] nvarchar(255), [File Name] nvarchar(255), [Report Title] nvarchar(255),[Email] nvarchar(6),[Email Format] nvarchar(6),[To Address] nvarchar(max),[From Address] nvarchar(max),[Mail Subject] nvarchar(255),[Mail Body] nvarchar(max),[SMTP Server] nvarchar(50),[Is Zip] nvarchar(6),[Display Name] nvarchar(max))", , adExecuteNoRecords)
                End If

                ' The three target tables are created above before this point, so the moves always
                ' have a destination. For example, if only tblScheduledReports was missing, the
                ' flag is True and all three moves plus SyncScheduleRecords still run, not just
                ' the scheduled-reports move.
                If bIsNewScheduleTableExists Then
                    ' Each move gets the source and target as bracketed prefixed names, plus the
                    ' bare prefix.
                    MoveDomainScanSettingsToNewTable(pszCS, "[" & strTableRes & "tblDomScanOption]", "[" & strTableRes & "tblDomainScanOption]", strTableRes)
                    MoveDomainScanHostsListToNewTable(pszCS, "[" & strTableRes & "tblDomSummaryHostsList]", "[" & strTableRes & "tblDomainSummaryHostsList]", strTableRes)
                    MoveScheduledReportsToNewTable(pszCS, "[" & strTableRes & "tblScheduleMast]", "[" & strTableRes & "tblScheduledReports]", strTableRes)
                    ' The sync runs after all three moves, so it sees the data that has just been
                    ' copied.
                    SyncScheduleRecords(pszCS, strTableRes)

                    ' Rows whose criteria1 exactly equals the "(ex: ...)" wording are rewritten to
                    ' the "(e.g. ...)" wording, and other rows are left as they are. Because
                    ' tblCriteria1 is only created further down, on a database where it did not
                    ' yet exist this update is skipped and the table is created empty.
                    If ObjectExists(objRs, strTableRes & "tblCriteria1") Then
                        objRs.execute("Update [" & strTableRes & "tblcriteria1] set criteria1 = " & App.SystemReport.DatabaseHelpers.Quotes("OS type (e.g. Windows 2000 Server)") & " where criteria1 = " & App.SystemReport.DatabaseHelpers.Quotes("OS type (ex: Windows 2000 Server)"), , adExecuteNoRecords)
                        objRs.execute("update [" & strTableRes & "tblcriteria1] set criteria1 = " & App.SystemReport.DatabaseHelpers.Quotes("Server type (e.g. Domain Controller, Member Server)") & " where criteria1 = " & App.SystemReport.DatabaseHelpers.Quotes("Server type (ex: Domain Controller, Member Server)"), , adExecuteNoRecords)
                    End If
                Else
                    ' This branch runs when none of the three tables was new, so they were made by
                    ' an earlier call and may have narrower Domain Name or Host Name columns.
                    ' Tables created in this call already have nvarchar(255).
                    If ObjectExists(objRs, strTableRes & "tblDomainSummaryHostsList") Then
                        objRs.execute("ALTER TABLE [" & strTableRes & "tblDomainSummaryHostsList] ALTER COLUMN [Domain Name] nvarchar(255)")
                        objRs.execute("ALTER TABLE [" & strTableRes & "tblDomainSummaryHostsList] ALTER COLUMN [Host Name] nvarchar(255)")
                    End If
                    If ObjectExists(objRs, strTableRes & "tblDomainScanOption") Then
                        objRs.execute("ALTER TABLE [" & strTableRes & "tblDomainScanOption] ALTER COLUMN [Domain Name] nvarchar(255)")
                    End If
                End If

                ' From here on, the steps run on the general path whether or not the migration
                ' ran.
                If Not ObjectExists(objRs, strTableRes & "tblTipSetting") Then
                    objRs.execute("Create Table [" & strTableRes & "tblTipSetting]       ([ShowTips] nvarchar(1))", , adExecuteNoRecords)
                End If

                If Not ObjectExists(objRs, strTableRes & "tblCustomPropertySettings") Then
                    objRs.execute("Create Table [" & strTableRes & "tblCustomPropertySettings] ([Property Name] nvarchar(50), [Property Value] nvarchar(50))", , adExecuteNoRecords)
                End If

                ' Created after the criteria update above, so that update only ever applies to a
                ' table that existed before this call.
                If Not ObjectExists(objRs, strTableRes & "tblCriteria1") Then
                    objRs.execute("Create table [" & strTableRes & "tblCriteria1] (TaskName nvarchar(255), ReportID nvarchar(50), [Criteria1] nvarchar (255))", , adExecuteNoRecords)
                End If
                If Not ObjectExists(objRs, strTableRes & "tblCriteria2") Then
                    objRs.execute("Create table [" & strTableRes & "tblCriteria2] (TaskName nvarchar(255), ReportID nvarchar(50), [Criteria2] nvarchar (255))", , adExecuteNoRecords)
                End If

                If Not ObjectExists(objRs, strTableRes & "tblReportHostInputSettings") Then
                    objRs.execute("Create table [" & strTableRes & "tblReportHostInputSettings] ([Domain Name] nvarchar(255), [TaskName] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] Integer, [Profile Name] nvarchar(150), [Profile Type] Integer)", , adExecuteNoRecords)
                End If

                ' When the table exists, the column is added whenever CanReadColumns
                ' reports it unreadable.
                If ObjectExists(objRs, strTableRes & "tblSchedules") Then
                    If Not CanReadColumns(pszCS, "[" & strTableRes & "tblSchedules]", "[Host Input Option]") Then
                        objRs.execute("ALTER TABLE [" & strTableRes & "tblSchedules] ADD [Host Input Option] Integer", , adExecuteNoRecords)
                    End If
                End If

                ' As with the other ALTER COLUMN statements, this runs on every general-path call
                ' whenever tblFilter exists.
                If ObjectExists(objRs, strTableRes & "tblFilter") Then
                    objRs.execute("ALTER TABLE [" & strTableRes & "tblFilter] ALTER COLUMN [Host Name] nvarchar(255)")
                End If

                If ObjectExists(objRs, strTableRes & "tblCustomView") Then
                    objRs.execute("ALTER TABLE [" & strTableRes & "tblCustomView] ALTER COLUMN [Host Name] nvarchar(255)")
                End If

            End If

        Catch ex As Exception
            ' VB fills Err when an exception is caught, so its number and description are logged
            ' under the routine tag "CheckNewTablesSQL". The exception is not rethrown, so changes
            ' made before the failure stay and the later steps are skipped.
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CheckNewTablesSQL")
        Finally
            ' Runs on every exit from the Try block, including each Exit Sub, so the connection is
            ' released on all paths.
            NTFSAuditorCommon.mGlob.CloseDBConnectionEx(objRs)
            objRs = Nothing
        End Try
    End Sub
#End Region

End Class
