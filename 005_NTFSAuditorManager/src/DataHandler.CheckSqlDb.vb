' Makes sure the SQL Server database behind a resource name exists and holds that resource's
' tables. The resource is resolved to a database name and its existence is checked. For existing
' databases of the list and settings resources, missing tables are added, and the five settings
' resources are also seeded. Otherwise a missing database is created, and only when that creation
' succeeds does a new connection run the resource's CREATE TABLE list. Option Strict Off lets the
' Object-typed connections call Execute and Close through late binding, and any exception is
' logged before both connections go to CloseDBConnectionEx.
Option Strict Off
Option Explicit On

Imports App.SystemReport
Imports NTFSAuditorCommon

Partial Public Class DataHandler

	''' <summary>
	''' Traced through the code, the result is True only when the database already exists and the
	''' resource is Filter, CustomView, CustomReport, Favorites or Schedule, including when the
	''' connection for that step fails to open. Every path that reaches the reset further down
	''' returns False. That covers new databases, failed creations and existing databases for all
	''' other resources. After an exception the function keeps whatever value was assigned before
	''' the throw: False if it came before the existence check.
	''' </summary>
	Public Function CheckSQLDB(ByVal AStr_Resource As String) As Boolean

		' Starts True and becomes False only when CreateSQLDatabase succeeds in this call; the
		' table-creation block runs only on False.
		Dim lBool_NewDB As Boolean
        ' Database name returned by SQLDbName for the resolved resource. It is used for the
        ' existence check, the creation, every connection open, CreateMissingTables and
        ' MakeDefaultSQLTables.
        Dim lStr_SQLServerMDBName As String

		' Opened only on the existing-database path for the eight list and settings resources;
		' being Object, its Execute and Close calls are resolved at run time.
		Dim lObj_SQLConn As Object
		' Opened only after this call has created the database; every CREATE TABLE statement below
		' runs through it.
		Dim lObj_Conn As Object

		' ADO's adExecuteNoRecords option, passed to every Execute so the provider does not build
		' a recordset for these DDL statements; the records-affected argument is left empty.
		Const adExecuteNoRecords As Short = 128

		lBool_NewDB = True
		' Both connections start as Nothing, so the close calls at the end and in Catch get a
		' defined value on paths that never open them.
		lObj_Conn = Nothing

		lObj_SQLConn = Nothing

		Dim lStr_LogErr As String = String.Empty

		Try

			' A resource of "." stands for the one held in GStr_Resource. The parameter is ByVal,
			' so only the local copy is replaced.
			If AStr_Resource = "." Then
                AStr_Resource = GStr_Resource
            End If
			lStr_SQLServerMDBName = SQLDbName(AStr_Resource)

			' The existence result is stored straight into the return value, which the checks
			' below read as a flag until it is reset to False.
			CheckSQLDB = DatabaseHelpers.CheckSQLExistence(lStr_SQLServerMDBName)

			Select Case AStr_Resource
				' When the database already exists for one of these eight resources,
				' CreateMissingTables adds absent tables. The full CREATE TABLE lists further down
				' run only for a database created in this call.
				Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule", "DomainList", "ServerList", "Power Search"
					If CheckSQLDB = True Then

						' If the connection cannot be opened, the function leaves here still
						' returning True. CreateMissingTables and seeding are skipped, and the
						' close calls at the bottom are not reached.
						If Not OpenDBConnectionEx(lObj_SQLConn, lStr_SQLServerMDBName) Then Exit Function
						' Runs for all eight resources once the connection is open. DomainList,
						' ServerList and Power Search then fall through: their database exists, so
						' nothing is created and the function returns False after closing this
						' connection.
						Call CreateMissingTables(lStr_SQLServerMDBName, AStr_Resource)
						Select Case AStr_Resource
                            ' Of the eight, only these five get default settings and an early True
                            ' return.
                            Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule"
								If CheckSQLDB = True Then
									' The connection is closed right here because the Exit
									' Function below jumps out of the Try and skips the close
									' calls at the end. For example, resource "Favorites" with its
									' database present ends here and returns True.
									SeedDefaultSettings(lObj_SQLConn)
									lObj_SQLConn.Close()
									lObj_SQLConn = Nothing
									Exit Function
								End If
						End Select
					End If
			End Select

			' Reached when the database is missing, or when it exists for a resource outside the
			' settings shortcut; only a missing database is created.
			If CheckSQLDB = False Then
				' Success is the only way lBool_NewDB becomes False and the tables get built. A
				' failed creation leaves it True, and the function just returns False.
				If DatabaseHelpers.CreateSQLDatabase(lStr_SQLServerMDBName) = True Then lBool_NewDB = False
			End If

			' From here on the result is False, so a newly built database and a failed creation
			' return the same value. For example, "Reports" with no database is created, gets its
			' tables and returns False; "Reports" with an existing database changes nothing and
			' also returns False.
			CheckSQLDB = False

			' The empty branches act as guards. No tables are made unless this call created the
			' database, OpenDBConnectionEx is tried only in that case, and a failed open skips
			' creation without any log entry.
			If lBool_NewDB = True Then
			ElseIf OpenDBConnectionEx(lObj_Conn, lStr_SQLServerMDBName) = False Then
			Else
				' Each resource gets a fixed set of tables, and the same table name can carry
				' different columns in different databases. Examples are tblSharedFoldersList,
				' tblStatus, tblReportHostInputSettings and tblFolderPermReportLevelOptions, so
				' check the branch that built a database before writing queries against it.
				Select Case AStr_Resource
					Case "DomainList", "ServerList"

						' DomainList and ServerList build the same four tables: a domain list and
						' a server list, plus a second pair whose domain table also records the
						' forest name.
						lObj_Conn.Execute("Create Table [tblDomains]([Domain Name] nvarchar(255))", , adExecuteNoRecords)
						lObj_Conn.Execute("Create Table [tblServers]([Domain Name] nvarchar(255), [Host Name] nvarchar(255), [Server Type] nvarchar(255))", , adExecuteNoRecords)
						' The domain table of this second pair adds [Forest Name] (100
						' characters); its server table has the same columns as tblServers above.
						lObj_Conn.Execute("Create Table [ tblADDomains]([Domain Name] nvarchar(255),[Forest Name] nvarchar(100))", , adExecuteNoRecords)
						lObj_Conn.Execute("Create Table [ tblADServers]([Domain Name] nvarchar(255), [Host Name] nvarchar(255), [Server Type] nvarchar(255))", , adExecuteNoRecords)
                    ' The settings resources get the widest set. It holds saved filters, custom
                    ' views, favorites, schedule definitions, per-task criteria and host lists,
                    ' scan options, archive records and configuration.
                    Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule"

                        lObj_Conn.Execute("Create Table [ tblFilter]([RLevel] nvarchar(255), [Domain Name] nvarchar(255), [Host Name] nvarchar(255), [STab] nvarchar(255), [Sno] Integer, [Conditions] nvarchar(max))", , adExecuteNoRecords)
                        lObj_Conn.Execute("Create Table [tblCustomView] ([RLevel] nvarchar(255), [Domain Name] nvarchar(255), [Host Name] nvarchar(255), [STab] nvarchar(255), [SFields] nvarchar(max) )", , adExecuteNoRecords)
                        ' [Domain Name] and [Host Name] are only 25 characters here, much narrower
                        ' than the 255 used for these columns in most other tables.
                        lObj_Conn.Execute("Create Table  [tblFavorites]([Domain Name] nvarchar(25), [Host Name] nvarchar(25))", , adExecuteNoRecords)

                        'Schedule report
                        lObj_Conn.Execute("Create Table  [tblSchedules]([TaskName] nvarchar(255), [Src Name] nvarchar(255), [RLevel] nvarchar(25), [STab] nvarchar(50), [Option] nvarchar(50), [Host Input Option] Integer )", , adExecuteNoRecords)
                        ' Holds export, print and e-mail delivery settings; tblScheduledReports
                        ' below has the same columns with [Report Name] (55 characters) in place
                        ' of [Src Name].
                        lObj_Conn.Execute("Create Table  [tblScheduleMast]  ([TaskName] nvarchar(255), [Src Name] nvarchar(255), [Export] nvarchar(1), [Export Path] nvarchar(255), [Export Format] nvarchar(25), [Print] nvarchar(1), [Printer] nvarchar(255), [File Name] nvarchar(255), [Report Title] nvarchar(255),[Email] nvarchar(6),[Email Format] nvarchar(6),[To Address] nvarchar(max),[From Address] nvarchar(max),[Mail Subject] nvarchar(255),[Mail Body] nvarchar(max),[SMTP Server] nvarchar(50),[Is Zip] nvarchar(6),[Display Name] nvarchar(max))", , adExecuteNoRecords)
                        lObj_Conn.Execute("Create Table  [tblScheduleMain]  ([TaskName] nvarchar(255), [TaskType] nvarchar(50))", , adExecuteNoRecords)
                        lObj_Conn.Execute("Create Table  [tblTipSetting] ([ShowTips] nvarchar(1))", , adExecuteNoRecords)
                        lObj_Conn.Execute("create table [tblUsefulKeys] ([Key Name] nvarchar(255))", , adExecuteNoRecords)
                        lObj_Conn.Execute("Create Table  [tblCustomPropertySettings]       ([Property Name] nvarchar(50), [Property Value] nvarchar(50))", , adExecuteNoRecords)

                        ' The criteria, custom list, host list and scan option tables all carry
                        ' TaskName as their first column, tying their rows to a named task.
                        lObj_Conn.Execute("Create Table  [tblCriteria1] (TaskName nvarchar(255), ReportID nvarchar(50), [Criteria1] nvarchar (255))", , adExecuteNoRecords)
                        lObj_Conn.Execute("Create Table  [tblCriteria2] (TaskName nvarchar(255), ReportID nvarchar(50), [Criteria2] nvarchar (255))", , adExecuteNoRecords)
						lObj_Conn.Execute("Create Table  [tbltCustomList] (TaskName nvarchar(255), ReportID nvarchar(50), [Nodenvarchar] nvarchar (255), [NodeTag] nvarchar(50))", , adExecuteNoRecords)
                        lObj_Conn.Execute("Create Table  [tblDomSummaryHostsList] (TaskName nvarchar(255),[Domain Name] nvarchar(25), [Host Name] nvarchar(25))", , adExecuteNoRecords)
                        lObj_Conn.Execute("Create Table   [tblDomScanOption] (TaskName nvarchar(255),[Domain Name] nvarchar(25), [Option Number] Integer)", , adExecuteNoRecords)

                        '''''New Modifications
                        lObj_Conn.Execute("Create Table  [tblDomainSummaryHostsList] ([TaskName] nvarchar(255), [Report Name] nvarchar(80),[Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , adExecuteNoRecords)
                        lObj_Conn.Execute("Create Table  [tblDomainScanOption] ([TaskName] nvarchar(255), [Report Name] nvarchar(80), [Domain Name] nvarchar(255), [Scan Option] Integer)", , adExecuteNoRecords)

                        lObj_Conn.Execute("Create Table  [tblHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Integer,[ProfileName] nvarchar(255))", , adExecuteNoRecords)

                        ' Column order here is TaskName, ReportID, ServerName. The Reports and
                        ' Power Search databases build a table of the same name with ReportID
                        ' after [Include subFolders], so positional inserts differ between them.
                        lObj_Conn.Execute("Create Table  [tblSharedFoldersList] ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Integer, [Include subFolders] bit,[DomainName] nvarchar(255))", , adExecuteNoRecords)
                        lObj_Conn.Execute("Create Table  [tblAccountsList]([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Account Name] nvarchar(255))", , adExecuteNoRecords)
                        lObj_Conn.Execute("Create Table  [tblFolderPermReportLevelOptions] ([TaskName] nvarchar(255), ReportID nvarchar(50), [Hide Identical Permissions] nvarchar(3),[Include Membership] nvarchar(3),[Include SID] nvarchar(3))", , adExecuteNoRecords)

                        lObj_Conn.Execute("Create Table   [tblReportHostInputSettings] ([Domain Name] nvarchar(255), [TaskName] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] Integer, [Profile Name] nvarchar(150), [Profile Type] Integer)", , adExecuteNoRecords)
						' Seeding runs partway through the list: after tblReportHostInputSettings
						' and before tblPrimaryKeyList, the archive tables, tblConfigSettings and
						' tblScheduledReports exist. Anything SeedDefaultSettings writes must
						' target tables created above this line.
						SeedDefaultSettings(lObj_Conn)

                        ' Holds a report name and category with up to seven key values, [Key1] to
                        ' [Key7].
                        lObj_Conn.Execute("Create Table  [tblPrimaryKeyList] ([Report Name] nvarchar(255),[Report Category] nvarchar(255),[Key1] nvarchar(255),[Key2] nvarchar(255),[Key3] nvarchar(255),[Key4] nvarchar(255),[Key5] nvarchar(255),[Key6] nvarchar(255),[Key7] nvarchar(255))", , adExecuteNoRecords)

                        ' Archive date and time are stored as text rather than date types, so
                        ' sorting or comparing them depends on the string format written.
                        lObj_Conn.Execute("Create Table  [tblArchiveList] ([ArchiveName] nvarchar(255),[ReportName] nvarchar(255),[ServerReportName] nvarchar(255),[ExportPath] nvarchar(255),[ReportCategory] nvarchar(255),[ArchivedDate] nvarchar(255),[ArchivedTime] nvarchar(255))", , adExecuteNoRecords)
                        lObj_Conn.Execute("Create Table  [tblArchiveHistory] ([ArchiveName] nvarchar(255),[ServerReportName] nvarchar(255),[ExportPath] nvarchar(255),[ReportName] nvarchar(255),[ReportCategory] nvarchar(255))", , adExecuteNoRecords)

                        lObj_Conn.Execute("Create Table  [tblConfigSettings] ([Server Name] nvarchar(255),[Email Address] nvarchar(255))", , adExecuteNoRecords)

                        ' Same definition as the one built for TempScheduleInfo, so both databases
                        ' store scheduled report delivery in one layout.
                        lObj_Conn.Execute("Create Table [tblScheduledReports]  ([TaskName] nvarchar(255), [Report Name] nvarchar(55), [Export] nvarchar(1), [Export Path] nvarchar(255), [Export Format] nvarchar(25), [Print] nvarchar(1), [Printer] nvarchar(255), [File Name] nvarchar(255), [Report Title] nvarchar(255),[Email] nvarchar(6),[Email Format] nvarchar(6),[To Address] nvarchar(max),[From Address] nvarchar(max),[Mail Subject] nvarchar(255),[Mail Body] nvarchar(max),[SMTP Server] nvarchar(50),[Is Zip] nvarchar(6),[Display Name] nvarchar(max))", , adExecuteNoRecords)
                    ' TempScheduleInfo gets a subset of the settings tables: schedules, criteria,
                    ' host lists and per-report options. It has no filters, views, favorites,
                    ' archives or seeding.
                    Case "TempScheduleInfo"
                        lObj_Conn.Execute("Create Table   [tblScheduledReports]  ([TaskName] nvarchar(255), [Report Name] nvarchar(55), [Export] nvarchar(1), [Export Path] nvarchar(255), [Export Format] nvarchar(25), [Print] nvarchar(1), [Printer] nvarchar(255), [File Name] nvarchar(255), [Report Title] nvarchar(255),[Email] nvarchar(6),[Email Format] nvarchar(6),[To Address] nvarchar(max),[From Address] nvarchar(max),[Mail Subject] nvarchar(255),[Mail Body] nvarchar(max),[SMTP Server] nvarchar(50),[Is Zip] nvarchar(6),[Display Name] nvarchar(max))", , adExecuteNoRecords)
                        lObj_Conn.Execute("Create Table   [tblSchedules]     ([TaskName] nvarchar(255), [Src Name] nvarchar(255), [RLevel] nvarchar(25), [STab] nvarchar(50), [Option] nvarchar(50), [Host Input Option] Integer)", , adExecuteNoRecords)
                        lObj_Conn.Execute("Create Table   [tblCriteria1] (TaskName nvarchar(255), ReportID nvarchar(50), [Criteria1] nvarchar (255))", , adExecuteNoRecords)
                        lObj_Conn.Execute("Create Table   [tblCriteria2] (TaskName nvarchar(255), ReportID nvarchar(50), [Criteria2] nvarchar (255))", , adExecuteNoRecords)
                        lObj_Conn.Execute("Create Table   [tbltCustomList] (TaskName nvarchar(255), ReportID nvarchar(50), [Nodenvarchar] nvarchar (255), [NodeTag] nvarchar(50))", , adExecuteNoRecords)
                        'New Modifications
                        lObj_Conn.Execute("Create Table   [tblDomainSummaryHostsList] ([TaskName] nvarchar(255), [Report Name] nvarchar(80), [Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , adExecuteNoRecords)
                        lObj_Conn.Execute("Create Table   [tblDomainScanOption] ([TaskName] nvarchar(255), [Report Name] nvarchar(80), [Domain Name] nvarchar(255), [Scan Option] Integer)", , adExecuteNoRecords)
                        lObj_Conn.Execute("Create Table   [tblHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Integer,[ProfileName] nvarchar(255))", , adExecuteNoRecords)
                        lObj_Conn.Execute("Create Table   [tblSharedFoldersList] ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Integer, [Include subFolders] bit,[DomainName] nvarchar(255))", , adExecuteNoRecords)
                        lObj_Conn.Execute("Create Table   [tblAccountsList]        ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Account Name] nvarchar(255))", , adExecuteNoRecords)
                        lObj_Conn.Execute("Create Table  [tblFolderPermReportLevelOptions] ([TaskName] nvarchar(255), ReportID nvarchar(50), [Hide Identical Permissions] nvarchar(3),[Include Membership] nvarchar(3),[Include SID] nvarchar(3))", , adExecuteNoRecords)
                        lObj_Conn.Execute("Create Table   [tblReportHostInputSettings] ([Domain Name] nvarchar(255), [TaskName] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] Integer, [Profile Name] nvarchar(150), [Profile Type] Integer)", , adExecuteNoRecords)

                    ' Domain-level inventory: the default tables from MakeDefaultSQLTables come
                    ' first, then summary, server, share, share security, other-resource and
                    ' profile tables keyed by domain and host.
                    Case "Domains"
						Call MakeDefaultSQLTables(lObj_Conn, lStr_SQLServerMDBName)
                        lObj_Conn.Execute("Create Table   [tblDomainSummary] ([Domain Name] nvarchar(255), [Host Name] nvarchar(255), [Attribute] nvarchar(255))", , adExecuteNoRecords)

                        lObj_Conn.Execute("Create Table   [tblDomainSummaryHostsList] ([Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , adExecuteNoRecords)
						' Column widths here (25, 65, 15) are narrower than in the tblServers
						' built for DomainList and ServerList.
						lObj_Conn.Execute("Create Table  [tblServers]([Domain Name] nvarchar(25), [Host Name] nvarchar(65), [Server Type] nvarchar(15))", , adExecuteNoRecords)

						lObj_Conn.Execute("Create Table   [tblDisk]([Domain Name] nvarchar(255),[Host Name] nvarchar(255), [Share Name] nvarchar(255), [Share Type] nvarchar(30), Comment nvarchar(max), Provider nvarchar(255), Path nvarchar(max), [Current Uses] nvarchar(15), [Maximum Uses] nvarchar(15))", , adExecuteNoRecords)
                        lObj_Conn.Execute("Create Table  [tblDiskSecurity]([Domain Name] nvarchar(255),[Server Name] nvarchar(255), [SecShareName] nvarchar(255), [User Name] nvarchar(255), [Security] nvarchar(255))", , adExecuteNoRecords)

                        lObj_Conn.Execute("Create Table  [tblOther]([Domain Name] nvarchar(255),[Host Name] nvarchar(255), [Resource Name] nvarchar(255), [Source Type] nvarchar(100), [Maximum Uses] nvarchar(100), Path nvarchar(max))", , adExecuteNoRecords)
                        ' Built with the same columns for Resources and Reports too, linking a
                        ' profile name and type to domain and host pairs.
                        lObj_Conn.Execute("Create Table   [tblProfileComputerList] ([Profile Name] nvarchar(150), [Profile Type] Integer, [Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , adExecuteNoRecords)

                    ' Host-level inventory shared by two resource names. It has the Domains share,
                    ' security and other tables without [Domain Name], plus printers, tblCurrent,
                    ' open files, shares, folders, files and their security.
                    Case "Resources", "Shares and Resources"
						Call MakeDefaultSQLTables(lObj_Conn, lStr_SQLServerMDBName)
						lObj_Conn.Execute("Create Table  [tblDisk]               ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Share Type] nvarchar(30), Comment nvarchar(max), Provider nvarchar(255), Path nvarchar(max), [Current Uses] nvarchar(15), [Maximum Uses] nvarchar(15))", , adExecuteNoRecords)
						lObj_Conn.Execute("Create Table  [tblDiskSecurity]       ([Host Name] nvarchar(255), [SecShareName] nvarchar(255), [User Name] nvarchar(255), [Security] nvarchar(255))", , adExecuteNoRecords)
						lObj_Conn.Execute("Create Table  [tblOther]              ([Host Name] nvarchar(255), [Resource Name] nvarchar(255), [Source Type] nvarchar(100), [Maximum Uses] nvarchar(100), Path nvarchar(max))", , adExecuteNoRecords)

						lObj_Conn.Execute("Create Table  [tblPrinter]            ([Host Name] nvarchar(255), [Printer Name] nvarchar(255), [Port Name] nvarchar(255), [Driver Name] nvarchar(255), Comment nvarchar(255), [Share Name] nvarchar(255), Location nvarchar(max))", , adExecuteNoRecords)

						lObj_Conn.Execute("Create Table  [tblCurrent]            ([Host Name] nvarchar(255), [Client] nvarchar(25), [User] nvarchar(255), [Opens] bigint, [Time] bigint, [Idle Time] bigint)", , adExecuteNoRecords)
						lObj_Conn.Execute("Create Table  [tblOpenFiles]          ([Host Name] nvarchar(255), [Open File] nvarchar(255), [Accessed By] nvarchar(255), [Locks] bigint, [Read] nvarchar(3), [Write] nvarchar(3), [Create] nvarchar(3))", , adExecuteNoRecords)
						lObj_Conn.Execute("Create Table  [tblShares]             ([Host Name] nvarchar(255), [Shares Name] nvarchar(255), [Shares Path] nvarchar(255))", , adExecuteNoRecords)
						lObj_Conn.Execute("Create Table  [tblFolders]            ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , adExecuteNoRecords)
						lObj_Conn.Execute("Create Table  [tblFolderSecurity]     ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255))", , adExecuteNoRecords)
                        ' [SNo] is text (nvarchar(10)) here, while the file tables in the Reports
                        ' database declare it as Int.
                        lObj_Conn.Execute("Create Table  [tblFiles]        ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255), [Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255), [SNo] nvarchar(10) )", , adExecuteNoRecords)

                        lObj_Conn.Execute("Create Table  [tblFileSecurity] ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255), [User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255))", , adExecuteNoRecords)

                        lObj_Conn.Execute("Create Table  [tblProfileComputerList] ([Profile Name] nvarchar(150), [Profile Type] Integer, [Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , adExecuteNoRecords)

                    ' Evaluation settings need a single table holding [Domain Name], limited to 32
                    ' characters, and [Domain DNS Name].
                    Case "EvalSettings"

                        lObj_Conn.Execute("Create Table   [tblEvalInfo] ([Domain Name] nvarchar(32), [Domain DNS Name] nvarchar(255))", , adExecuteNoRecords)

                        ''Enumerator
					Case "Enumerator"

                        ' Enumerator builds its account and share tables first and calls
                        ' MakeDefaultSQLTables last, the reverse of the order used by Domains and
                        ' Resources. Its tblShares columns differ from the Resources version.
                        lObj_Conn.Execute("Create Table  [tblAllAccounts] ([DomainName] nvarchar(255),[ServerName] nvarchar(255), [Account Name] nvarchar(255), [Account Type] nvarchar(25),[Account SID] nvarchar(255))", , adExecuteNoRecords)
                        lObj_Conn.Execute("Create Table  [tblShares]      ([DomainName] nvarchar(255), [ServerName] nvarchar(255), [Share Name] nvarchar(255), [Share Path] nvarchar(255))", , adExecuteNoRecords)

                        MakeDefaultSQLTables(lObj_Conn, lStr_SQLServerMDBName)

                        ''Reports
                    Case "Reports"

                        ' Reports database: domain and OS inventory, report configuration and
                        ' status, and shares and printers. Each folder and file permission report
                        ' also gets a property table and a matching security table.
                        lObj_Conn.Execute("Create Table  [tblDomainMaster] (DomainName nvarchar(255),ServerName   nvarchar(255),ServerType nvarchar(255),OSType nvarchar(255), [ErrorNumber] bigint)", , adExecuteNoRecords)
                        lObj_Conn.Execute("Create Table  [tblOSDetails] ( DomainName nvarchar(255),ServerName nvarchar(255), SPack nvarchar(255),BNumber nvarchar(255) )", , adExecuteNoRecords)
                        lObj_Conn.Execute("Create Table  [tblReportConfig] (TaskName nvarchar(255), ReportID nvarchar(50), Name nvarchar(255), Detail nvarchar(255), Detail1 nvarchar(255), [AccountName] nvarchar(255))", , adExecuteNoRecords)
                        ' This tblStatus has no TaskName column; the Power Search version adds it
                        ' as the first column.
                        lObj_Conn.Execute("Create Table  [tblStatus] (Src nvarchar(255), ReportName nvarchar(255), ReportStatus nvarchar(2), [Folder Path] nvarchar(max),[CurrentWindowHandle] nvarchar(255),[ReportDate] nvarchar(100))", , adExecuteNoRecords)
                        lObj_Conn.Execute("Create Table  [tblDomains]       ([Domain Name] nvarchar(255))", , adExecuteNoRecords)
                        lObj_Conn.Execute("Create Table  [tblServers]       ([Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , adExecuteNoRecords)

                        ' Share, share security and printer tables here use DomainName and
                        ' ServerName without spaces, unlike the [Domain Name] and [Host Name]
                        ' columns in the Domains and Resources databases.
                        lObj_Conn.Execute("Create Table  [tblShare]               (DomainName nvarchar(255),ServerName nvarchar(255), [ShareName] nvarchar(255), [ShareType] nvarchar(30), Comment nvarchar(max), Path nvarchar(max), [MaximumUses] nvarchar(15))", , adExecuteNoRecords)
                        lObj_Conn.Execute("Create Table  [tblShareSecurity]       (DomainName nvarchar(255),ServerName nvarchar(255), [SecShareName] nvarchar(255), [UserName] nvarchar(255), [Security] nvarchar(255))", , adExecuteNoRecords)
                        lObj_Conn.Execute("Create Table  [tblPrinter]          (DomainName nvarchar(255),  ServerName nvarchar(255),  PrinterName nvarchar(255), ShareName nvarchar(255), PortName nvarchar(255),  DriverName nvarchar(255), Comment nvarchar(255))", , adExecuteNoRecords)

                        lObj_Conn.Execute("Create Table  [tblUserGroups-Folders]            ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , adExecuteNoRecords)
                        lObj_Conn.Execute("Create Table  [tblUserGroups-FolderSecurity]     ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255))", , adExecuteNoRecords)

                        ' Each folder report is a pair: a property table (host, share,
                        ' sub-folders, path, owner) and a security table with the same host,
                        ' share, folder name and path fields.
                        lObj_Conn.Execute("Create Table  [tblFolders-UserGroups]([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , adExecuteNoRecords)
                        lObj_Conn.Execute("Create Table  [tblFolders-UserGroups-FolderSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255))", , adExecuteNoRecords)

                        ' ReportID follows [Include subFolders] here, where the settings version
                        ' puts it second.
                        lObj_Conn.Execute("Create Table  [tblSharedFoldersList] ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] int, [Include subFolders] bit, ReportID nvarchar(50),[DomainName] nvarchar(255))", , adExecuteNoRecords)
                        lObj_Conn.Execute("Create Table  [tblAccountsList]        ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Account Name] nvarchar(255), ReportID nvarchar(50))", , adExecuteNoRecords)

                        lObj_Conn.Execute("Create Table  [tblFolders-Users-FolderPermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , adExecuteNoRecords)
                        lObj_Conn.Execute("Create Table  [tblFolders-User-FolderPermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type(Inherited & Explicit)] nvarchar(max))", , adExecuteNoRecords)
                        lObj_Conn.Execute("Create Table  [tblFolders-Specific-EffectivePermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , adExecuteNoRecords)
                        lObj_Conn.Execute("Create Table  [tblFolders-Specific-EffectivePermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User/Group Name] nvarchar(255), [Effective Permissions] nvarchar(max), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type (Inherited & Explicit)] nvarchar(max))", , adExecuteNoRecords)
                        lObj_Conn.Execute("Create Table  [tblFiles-Specific-EffectivePermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255),[Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255))", , adExecuteNoRecords)
                        lObj_Conn.Execute("Create Table  [tblFiles-Specific-EffectivePermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255),[User/Group Name] nvarchar(255), [Effective Permissions] nvarchar(max),[Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type (Inherited & Explicit)] nvarchar(max))", , adExecuteNoRecords)

                        lObj_Conn.Execute("Create Table  [tblFolders-Users-EffectivePermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , adExecuteNoRecords)
                        lObj_Conn.Execute("Create Table  [tblFolders-User-EffectivePermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User/Group Name] nvarchar(255), [Effective Permissions] nvarchar(max), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type (Inherited & Explicit)] nvarchar(max))", , adExecuteNoRecords)
                        lObj_Conn.Execute("Create Table  [tblFiles-Users-EffectivePermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255),[Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255))", , adExecuteNoRecords)
                        lObj_Conn.Execute("Create Table  [tblFiles-User-EffectivePermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255),[User/Group Name] nvarchar(255), [Effective Permissions] nvarchar(max),[Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type (Inherited & Explicit)] nvarchar(max))", , adExecuteNoRecords)

                        ' tblServers1 and tblDomains1 repeat the narrow 25/65/15 and 25 widths of
                        ' the Domains branch, next to the 255-wide tblServers and tblDomains
                        ' created above.
                        lObj_Conn.Execute("Create Table  [tblServers1]       ([Domain Name] nvarchar(25), [Host Name] nvarchar(65), [Server Type] nvarchar(15))", , adExecuteNoRecords)
                        lObj_Conn.Execute("Create Table  [tblFolderPermReportLevelOptions] ([TaskName] nvarchar(255), ReportID nvarchar(50), [Hide Identical Permissions] nvarchar(3),[Include Membership] nvarchar(3),[Include SID] nvarchar(3))", , adExecuteNoRecords)

                        lObj_Conn.Execute("Create Table  [tblUserGroups-Files]        ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255), [Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255), [SNo] Int)", , adExecuteNoRecords)
                        lObj_Conn.Execute("Create Table  [tblUserGroups-FileSecurity] ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255), [User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255))", , adExecuteNoRecords)
                        lObj_Conn.Execute("Create Table  [tblFiles-UserGroups]        ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255), [Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255), [SNo] Int)", , adExecuteNoRecords)
                        lObj_Conn.Execute("Create Table  [tblFiles-UserGroups-FileSecurity] ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255), [User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255))", , adExecuteNoRecords)

                        lObj_Conn.Execute("Create Table  [tblDomains1]       ([Domain Name] nvarchar(25))", , adExecuteNoRecords)
                        ' Unlike the settings, TempScheduleInfo and Power Search versions, this
                        ' tblReportHostInputSettings has no TaskName column.
                        lObj_Conn.Execute("Create Table  [tblReportHostInputSettings] ([Domain Name] nvarchar(255), [Report Name] nvarchar(55)" & _
                            ", [Host Input Option] int, [Profile Name] nvarchar(150), [Profile Type] Int)", , adExecuteNoRecords)
						lObj_Conn.Execute("Create Table  [tblHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Int,[ProfileName] nvarchar(255))", , adExecuteNoRecords)
                        lObj_Conn.Execute("Create Table  [tblProfileComputerList] ([Profile Name] nvarchar(150), [Profile Type] Int, [Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , adExecuteNoRecords)

                        ''PowerSearch
                    Case "Power Search"
                        ' Power Search reaches this branch only for a newly created database,
                        ' since an existing one is handled by CreateMissingTables above. Each of
                        ' its tables has a TaskName column: search inputs, status, errors,
                        ' selected ACE types and permissions, the search report list and result
                        ' tables.
                        lObj_Conn.Execute("Create Table [tblSharedFoldersList] ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Int, [Include subFolders] bit, ReportID nvarchar(50),[DomainName] nvarchar(255))", , adExecuteNoRecords)
                        lObj_Conn.Execute("Create Table [tblAccountsList]        ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Account Name] nvarchar(255), ReportID nvarchar(50))", , adExecuteNoRecords)
                        ' This version has [Include Files] and [Show Exact Permissions] where the
                        ' settings and Reports versions have [Include Membership] and [Include
                        ' SID].
                        lObj_Conn.Execute("Create Table [tblFolderPermReportLevelOptions] ([TaskName] nvarchar(255), ReportID nvarchar(50), [Hide Identical Permissions] nvarchar(3),[Include Files] nvarchar(3),[Show Exact Permissions] nvarchar(3))", , adExecuteNoRecords)
						lObj_Conn.Execute("Create table [tblReportHostInputSettings] ([TaskName] nvarchar(255),[Domain Name] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] Integer, [Profile Name] nvarchar(150), [Profile Type] Integer)", , adExecuteNoRecords)
						lObj_Conn.Execute("Create Table [tblHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Integer,[ProfileName] nvarchar(255))", , adExecuteNoRecords)

                        lObj_Conn.Execute("Create Table [tblStatus] ([TaskName] nvarchar(255),Src nvarchar(255), ReportName nvarchar(255), ReportStatus nvarchar(2), [Folder Path] nvarchar(max),[CurrentWindowHandle] nvarchar(255),[ReportDate] nvarchar(100))", , adExecuteNoRecords)
                        ' Stores one row per error with a numeric code, the item name and the full
                        ' message, alongside the task, source and report name.
                        lObj_Conn.Execute("Create Table [tblError]  ([TaskName] nvarchar(255),Src nvarchar(255), ReportName nvarchar(255), ErrorNumber int, ErrorItemName nvarchar(255), ErrorMessage nvarchar(max))", , adExecuteNoRecords)
                        lObj_Conn.Execute("Create Table [tblSelectedAceTypes]    ([TaskName] nvarchar(255), [Name] nvarchar(255))", , adExecuteNoRecords)
                        lObj_Conn.Execute("Create Table [tblSelectedBasicPermissions]    ([TaskName] nvarchar(255), [Name] nvarchar(255),[Type] nvarchar(5))", , adExecuteNoRecords)
                        lObj_Conn.Execute("Create Table [tblSelectedAdvancedPermissions]    ([TaskName] nvarchar(255), [Name] nvarchar(255),[Type] nvarchar(5))", , adExecuteNoRecords)
                        lObj_Conn.Execute("Create Table [tblSearchReports]    ([TaskName] nvarchar(255), [Description] nvarchar(255),[Type] nvarchar(5),[UserProfile] nvarchar(255))", , adExecuteNoRecords)
                        lObj_Conn.Execute("Create Table [tblFolders-PowerSearch-Property] ([TaskName] nvarchar(255),[Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255))", , adExecuteNoRecords)
                        ' Result rows keep the access control type, permissions, extra
                        ' permissions, inherited flag, SID and an object type of at most 10
                        ' characters.
                        lObj_Conn.Execute("Create Table [tblFolders-PowerSearch-Security]([TaskName] nvarchar(255),[Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255),[User/Group Name] nvarchar(255),[Access Control Type] nvarchar(25) ,[Permissions] nvarchar(max),[Extra Permissions]nvarchar(max), [Inherited] nvarchar(6),[SID] nvarchar(255),[Object Type] nvarchar(10))", , adExecuteNoRecords)

                End Select
			End If
			' Normal exit closes both connections. On any path that reaches here at most one of
			' them was opened, so the other is still Nothing.
			CloseDBConnectionEx(lObj_Conn)
			CloseDBConnectionEx(lObj_SQLConn)
		Catch ex As Exception
			' Any failure lands here, such as an Execute on a table that already exists. Later
			' CREATE TABLE statements in the branch are then skipped, and Err, filled from the
			' caught exception, supplies the number and text for the log.
			WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CheckSQLDB")
			' Mirrors the normal exit, so a connection opened before the failure still goes to
			' CloseDBConnectionEx.
			CloseDBConnectionEx(lObj_Conn)
			CloseDBConnectionEx(lObj_SQLConn)
        End Try
	End Function

End Class
