' Makes sure the Jet 4.0 (Access) database file for a named resource exists and holds the tables
' that resource uses, and builds the file and its schema when needed. CheckDb turns "." into the
' current global resource and asks DbName for the file path. For the settings-type resources it
' opens an existing file over ADO and passes it to UpgradeDatabaseSchema, and for five of them
' also to SeedDefaultSettings, then returns. Any path that does not return early calls
' DatabaseHelpers.CreateMDB and then runs a fixed list of CREATE TABLE statements chosen by the
' resource name, with MakeDefaultTables and PopulatePrimaryKeyList adding tables for some cases.
' An error handler that resumes at the next statement lets the whole sequence run past any step
' that fails.
Option Strict Off
Option Explicit On

Imports NTFSSecurityAuditorCommon
Imports App.SystemReport

Partial Public Class DataHandler
	
	''' <summary>
	''' Returns True when an existing settings file was upgraded and seeded, or when CreateMDB
	''' succeeded and the schema statements were issued. Returns False only when CreateMDB reports
	''' failure. Because errors are skipped, True does not prove every table was created. A resource
	''' name that matches no case below still gets a new file with no tables and a True result.
	''' </summary>
	Public Function CheckDb(ByVal AStr_Resource As String) As Boolean
		' The handler at the end only does Resume Next, so a failed Open, a CREATE TABLE on a
		' table that already exists, or an error in a helper call moves on to the following
		' statement instead of leaving the method.
		On Error GoTo ErrHandler
		' "." is shorthand for the resource held in GStr_Resource. The substitution happens before
		' DbName so the path and every Select Case below use the real resource name.
		If AStr_Resource = "." Then
			AStr_Resource = GStr_Resource
		End If
		' ADbExist is the value the method returns. It stays True on the early-return path for an
		' existing file and is reset to False before the create path, so a failing CreateMDB
		' returns False.
		Dim ADbExist As Boolean
		ADbExist = True
		' AConn is late bound to ADODB.Connection through CreateObject, which Option Strict Off
		' allows.
		Dim AConn As Object
		Dim AStr_DBName As String
		' DbName maps the resource name to the database file path, and every Dir check, Open and
		' CreateMDB call below uses that path.
		AStr_DBName = DbName(AStr_Resource)
		' Only these eight resources look for an existing file first. For any other resource
		' ("Reports", "Domains", "TempScheduleInfo" and so on) no existence check is made here,
		' and control goes straight to CreateMDB.
		Select Case AStr_Resource
            Case "Filter", "CustomView", "CustomReport", "Favorites", _
                "Schedule", "DomainList", "ServerList", "Power Search"
				' Dir returns the file name when the path exists and an empty string when it does
				' not. With Option Strict Off the Integer from Len is read as a Boolean: a name
				' of, say, 9 characters gives 9, which is True, and a missing file gives 0, which
				' is False.
				If Len(Trim(Dir(AStr_DBName, FileAttribute.Normal))) Then
					' The connection is opened before the schema upgrade, and later handed to
					' SeedDefaultSettings, so both work against the same file.
					AConn = CreateObject("ADODB.Connection")
					AConn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & AStr_DBName)
					' UpgradeDatabaseSchema receives the path and resource name rather than the
					' open connection. It runs for all eight resources whose file already exists,
					' including DomainList, ServerList and Power Search.
					UpgradeDatabaseSchema(AStr_DBName, AStr_Resource)
					Select Case AStr_Resource
                        ' Only these five resources return early. For an existing "DomainList",
                        ' "ServerList" or "Power Search" file, the connection is closed below and
                        ' execution carries on into the create path after the upgrade.
                        Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule"
							' The file is checked a second time after the upgrade. If it is no
							' longer found, seeding is skipped and the method goes on to close the
							' connection and build a new file.
							If Len(Trim(Dir(AStr_DBName, FileAttribute.Normal))) Then
								' Seeding runs on every call for an existing settings file, not
								' only when the file is first built, so whatever it writes must
								' tolerate being applied again.
								SeedDefaultSettings(AConn)
								AConn.Close()
								AConn = Nothing
								' Example: CheckDb("Favorites") with the file present opens it,
								' upgrades it, seeds it, closes it and returns True here without
								' touching CreateMDB.
								CheckDb = ADbExist
								Exit Function
							End If
					End Select
					' Reached when an existing file belongs to DomainList, ServerList or Power
					' Search, or when the second Dir check found nothing. The connection is
					' released before CreateMDB works on the same path.
					AConn.Close()
					AConn = Nothing
				End If
		End Select
		
		' From here on the result is False unless the method reaches its normal end, so a
		' CreateMDB failure is reported to the caller as False.
		ADbExist = False
		' CreateMDB decides whether a file is available for the schema. When it returns False, no
		' connection is opened and no table is attempted.
		If Not DatabaseHelpers.CreateMDB(AStr_DBName) Then
			CheckDb = ADbExist
			Exit Function
		End If
		AConn = CreateObject("ADODB.Connection")
		' A fresh connection is opened on the file CreateMDB just produced. Every CREATE TABLE
		' below runs on it, and it is closed once at the end.
		AConn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & AStr_DBName)
		
		' Each case defines the full table set for one kind of database file. The same table name
		' can have different columns in different files, so code that reads a table must know
		' which resource's file it opened.
		Select Case AStr_Resource
			' Tables for one scheduled task's report settings. Almost every table carries
			' TaskName, so rows from several tasks can share one file.
			Case "TempScheduleInfo"
				' DDL returns no rows, so ADO is told not to build a recordset; every Execute below
				' passes adExecuteNoRecords.
				AConn.execute("Create Table [tblScheduledReports]  ([TaskName] Text(255), [Report Name] Text(55), [Export] Text(1), [Export Path] Text(255), [Export Format] Text(25), [Print] Text(1), [Printer] Text(255), [File Name] Text(255), [Report Title] Text(255),[Email] text(6),[Email Format] text(6),[To Address] memo,[From Address] memo,[Mail Subject] Text(255),[Mail Body] memo,[SMTP Server] text(50),[Is Zip] text(6),[Display Name] memo)", , adExecuteNoRecords)
				' Same column layout as tblSchedules in the settings file below, so rows can move
				' between the two files without remapping.
				AConn.execute("Create Table [tblSchedules]     ([TaskName] Text(255), [Src Name] Text(255), [RLevel] Text(25), [STab] Text(50), [Option] Text(50), [Host Input Option] Number)", , adExecuteNoRecords)
				' tblCriteria1, tblCriteria2 and tbltCustomList are keyed by TaskName plus
				' ReportID, so one task can hold criteria for several reports.
				AConn.execute("Create table tblCriteria1 (TaskName Text(255), ReportID Text(50), [Criteria1] Text (255))", , adExecuteNoRecords)
				AConn.execute("Create table tblCriteria2 (TaskName Text(255), ReportID Text(50), [Criteria2] Text (255))", , adExecuteNoRecords)
				AConn.execute("Create table tbltCustomList (TaskName Text(255), ReportID Text(50), [NodeText] Text (255), [NodeTag] Text(50))", , adExecuteNoRecords)
				' These two tables use the four-column TaskName / Report Name layout, unlike the
				' two-column tblDomainSummaryHostsList built for "Domains".
				AConn.execute("Create table tblDomainSummaryHostsList ([TaskName] Text(255), [Report Name] Text(80), [Domain Name] Text(255), [Host Name] Text(255))", , adExecuteNoRecords)
				AConn.execute("Create table tblDomainScanOption ([TaskName] Text(255), [Report Name] Text(80), [Domain Name] Text(255), [Scan Option] Integer)", , adExecuteNoRecords)
				AConn.execute("Create Table [tblHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , adExecuteNoRecords)
				' YesNo is the Jet Boolean column type. Folder Level is an Integer, so depth
				' values are limited to the 16-bit range.
				AConn.execute("Create Table [tblSharedFoldersList] ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo,[DomainName] text(255))", , adExecuteNoRecords)
				AConn.execute("Create Table [tblAccountsList]        ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Account Name] TEXT(255))", , adExecuteNoRecords)
				AConn.execute("Create Table [tblFolderPermReportLevelOptions] ([TaskName] Text(255), ReportID Text(50), [Hide Identical Permissions] Text(3),[Include Membership] Text(3),[Include SID] Text(3))", , adExecuteNoRecords)
				' This version includes TaskName. The "Reports" file defines the same table
				' without it, and "Power Search" defines it with TaskName as the first column.
				AConn.execute("Create table [tblReportHostInputSettings] ([Domain Name] Text(255), [TaskName] Text(255), [Report Name] Text(55), [Host Input Option] Number, [Profile Name] Text(150), [Profile Type] Number)", , adExecuteNoRecords)
				
			' The five settings resources share one file layout. A new file for any of them gets
			' all of these tables, whichever of the five triggered the call.
			Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule"
				' Conditions is a Memo column because filter text can exceed the 255-character
				' limit of a Jet Text column. Sno is an Integer that orders entries within the
				' same level, domain, host and tab.
				AConn.execute("Create Table [tblFilter]        ([RLevel] Text(255), [Domain Name] Text(255), [Host Name] Text(255), [STab] Text(255), [Sno] Integer, [Conditions] Memo)", , adExecuteNoRecords)
				AConn.execute("Create Table [tblCustomView]    ([RLevel] Text(255), [Domain Name] Text(255), [Host Name] Text(255), [STab] Text(255), [SFields] Memo )", , adExecuteNoRecords)
				' Favorites limits domain and host names to 25 characters. Longer names passed to
				' Text(25) columns will not fit.
				AConn.execute("Create Table [tblFavorites]     ([Domain Name] Text(25), [Host Name] Text(25))", , adExecuteNoRecords)
				AConn.execute("Create Table [tblSchedules]     ([TaskName] Text(255), [Src Name] Text(255), [RLevel] Text(25), [STab] Text(50), [Option] Text(50), [Host Input Option] Number )", , adExecuteNoRecords)
				' tblScheduleMast has the same column list as tblScheduledReports in the
				' TempScheduleInfo file, except that the second column is named Src Name instead
				' of Report Name.
				AConn.execute("Create Table [tblScheduleMast]  ([TaskName] Text(255), [Src Name] Text(255), [Export] Text(1), [Export Path] Text(255), [Export Format] Text(25), [Print] Text(1), [Printer] Text(255), [File Name] Text(255), [Report Title] Text(255),[Email] text(6),[Email Format] text(6),[To Address] memo,[From Address] memo,[Mail Subject] Text(255),[Mail Body] memo,[SMTP Server] text(50),[Is Zip] text(6),[Display Name] memo)", , adExecuteNoRecords)
				AConn.execute("Create Table [tblScheduleMain]  ([TaskName] Text(255), [TaskType] Text(50))", , adExecuteNoRecords)
				' Key Name is Memo so registry key paths longer than 255 characters can be stored.
				' Key Root is numeric rather than text.
				AConn.execute("Create Table [tblRegKeyHistory] ([SNo] Number, [Key Root] Number, [Key Name] Memo)", , adExecuteNoRecords)
				' A single Text(1) column holds the show-tips flag.
				AConn.execute("Create Table [tblTipSetting]       ([ShowTips] Text(1))", , adExecuteNoRecords)
				AConn.execute("Create Table [tblCustomPropertySettings]       ([Property Name] Text(50), [Property Value] Text(50))", , adExecuteNoRecords)
				AConn.execute("create table [tblUsefulKeys] ([Key Name] Text(255))", , adExecuteNoRecords)
				AConn.execute("Create table tblCriteria1 (TaskName Text(255), ReportID Text(50), [Criteria1] Text (255))", , adExecuteNoRecords)
				AConn.execute("Create table tblCriteria2 (TaskName Text(255), ReportID Text(50), [Criteria2] Text (255))", , adExecuteNoRecords)
				AConn.execute("Create table tbltCustomList (TaskName Text(255), ReportID Text(50), [NodeText] Text (255), [NodeTag] Text(50))", , adExecuteNoRecords)
				' tblDomSummaryHostsList and tblDomScanOption use short 25-character columns and
				' differ from the longer-named tblDomainSummaryHostsList and tblDomainScanOption
				' created just after. Both pairs exist side by side in this file.
				AConn.execute("Create table tblDomSummaryHostsList (TaskName Text(255),[Domain Name] Text(25), [Host Name] Text(25))", , adExecuteNoRecords)
				AConn.execute("Create table tblDomScanOption (TaskName Text(255),[Domain Name] Text(25), [Option Number] Integer)", , adExecuteNoRecords)
				AConn.execute("Create table tblDomainSummaryHostsList ([TaskName] Text(255), [Report Name] Text(80),[Domain Name] Text(255), [Host Name] Text(255))", , adExecuteNoRecords)
				AConn.execute("Create table tblDomainScanOption ([TaskName] Text(255), [Report Name] Text(80), [Domain Name] Text(255), [Scan Option] Integer)", , adExecuteNoRecords)
				AConn.execute("Create Table [tblHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , adExecuteNoRecords)
				AConn.execute("Create Table [tblSharedFoldersList] ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo,[DomainName] text(255))", , adExecuteNoRecords)
				AConn.execute("Create Table [tblAccountsList]        ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Account Name] TEXT(255))", , adExecuteNoRecords)
				AConn.execute("Create Table [tblFolderPermReportLevelOptions] ([TaskName] Text(255), ReportID Text(50), [Hide Identical Permissions] Text(3),[Include Membership] Text(3),[Include SID] Text(3))", , adExecuteNoRecords)
				' This is the same layout as in the TempScheduleInfo file, with Domain Name first
				' and TaskName second.
				AConn.execute("Create table [tblReportHostInputSettings] ([Domain Name] Text(255), [TaskName] Text(255), [Report Name] Text(55), [Host Input Option] Number, [Profile Name] Text(150), [Profile Type] Number)", , adExecuteNoRecords)
				'Archive Tables
				SeedDefaultSettings(AConn)
				' At this point all the settings tables above exist and SeedDefaultSettings has
				' already run on this connection. tblPrimaryKeyList is created next and holds
				' seven key columns here, against ten in the "Archive" file.
				AConn.execute("Create table [tblPrimaryKeyList] ([Report Name] Text(255),[Report Category] Text(255),[Key1] Text(255),[Key2] Text(255),[Key3] Text(255),[Key4] Text(255),[Key5] Text(255),[Key6] Text(255),[Key7] Text(255))", , adExecuteNoRecords)
				' Called right after tblPrimaryKeyList is created, so that table exists when the
				' helper runs on this connection.
				Call PopulatePrimaryKeyList(AConn)
				AConn.execute("Create table [tblArchiveList] ([ArchiveName] Text(255),[ReportName] Text(255),[ServerReportName] Text(255),[ExportPath] Text(255),[ReportCategory] Text(255),[ArchivedDate] Text(255),[ArchivedTime] Text(255))", , adExecuteNoRecords)
				' Here the column is ArchiveName without a space. The "Archive" file spells it
				' [Archive Name] and adds date and source columns, so queries written for one file
				' do not match the other.
				AConn.execute("Create table [tblArchiveHistory] ([ArchiveName] Text(255),[ServerReportName] Text(255),[ExportPath] Text(255),[ReportName] Text(255),[ReportCategory] Text(255))", , adExecuteNoRecords)
				' tblConfigSettings is part of every new settings file and pairs a server name
				' with an email address.
				AConn.execute("Create table [tblConfigSettings] ([Server Name] Text(255),[Email Address] Text(255))", , adExecuteNoRecords)
			' Domain and server lists are kept in two pairs of tables, plain and AD. Each pair has
			' the same domain and host column sizes.
			Case "DomainList", "ServerList"
				AConn.execute("Create Table [tblDomains]       ([Domain Name] Text(25))", , adExecuteNoRecords)
				AConn.execute("Create Table [tblServers]       ([Domain Name] Text(25), [Host Name] Text(65), [Server Type] Text(15))", , adExecuteNoRecords)
				AConn.execute("Create Table [tblADDomains]       ([Domain Name] Text(25),[Forest Name] Text(100))", , adExecuteNoRecords)
				AConn.execute("Create Table [tblADServers]       ([Domain Name] Text(25), [Host Name] Text(65), [Server Type] Text(15))", , adExecuteNoRecords)
			' MakeDefaultTables runs first here. Any table it creates with a name repeated below
			' makes the later CREATE fail, and that failure is passed over by the handler.
			Case "Domains"
				Call MakeDefaultTables(AConn)
				AConn.execute("Create Table [tblDomainSummary] ([Domain Name] Text(255), [Host Name] Text(255), [Attribute] Text(255))", , adExecuteNoRecords)
				' This version holds only Domain Name and Host Name, with no TaskName or Report
				' Name.
				AConn.execute("Create table tblDomainSummaryHostsList ([Domain Name] Text(255), [Host Name] Text(255))", , adExecuteNoRecords)
				AConn.execute("Create Table [tblServers]       ([Domain Name] Text(25), [Host Name] Text(65), [Server Type] Text(15))", , adExecuteNoRecords)
				' In this file the share tables carry a Domain Name column. The Resources file
				' defines the same names with Host Name as the first column.
				AConn.execute("Create Table [tblDisk]               ([Domain Name] Text(255),[Host Name] TEXT(255), [Share Name] TEXT(255), [Share Type] Text(30), Comment Memo, Provider TEXT(255), Path MEMO, [Current Uses] TEXT(15), [Maximum Uses] TEXT(15))", , adExecuteNoRecords)
				AConn.execute("Create Table [tblDiskSecurity]       ([Domain Name] Text(255),[Server Name] TEXT(255), [SecShareName] TEXT(255), [User Name] TEXT(255), [Security] TEXT(255))", , adExecuteNoRecords)
				AConn.execute("Create Table [tblOther]              ([Domain Name] Text(255),[Host Name] TEXT(255), [Resource Name] TEXT(255), [Source Type] TEXT(100), [Maximum Uses] TEXT(100), Path MEMO)", , adExecuteNoRecords)
				AConn.execute("Create Table [tblProfileComputerList] ([Profile Name] Text(150), [Profile Type] Number, [Domain Name] Text(255), [Host Name] Text(255))", , adExecuteNoRecords)
			' "Shares and Resources" is another name for "Resources" and gets an identical file.
			Case "Resources", "Shares and Resources"
				Call MakeDefaultTables(AConn)
				AConn.execute("Create Table [tblDisk]               ([Host Name] TEXT(255), [Share Name] TEXT(255), [Share Type] Text(30), Comment Memo, Provider TEXT(255), Path MEMO, [Current Uses] TEXT(15), [Maximum Uses] TEXT(15))", , adExecuteNoRecords)
				AConn.execute("Create Table [tblDiskSecurity]       ([Host Name] TEXT(255), [SecShareName] TEXT(255), [User Name] TEXT(255), [Security] TEXT(255))", , adExecuteNoRecords)
				AConn.execute("Create Table [tblOther]              ([Host Name] TEXT(255), [Resource Name] TEXT(255), [Source Type] TEXT(100), [Maximum Uses] TEXT(100), Path MEMO)", , adExecuteNoRecords)
				AConn.execute("Create Table [tblPrinter]            ([Host Name] TEXT(255), [Printer Name] TEXT(255), [Port Name] TEXT(255), [Driver Name] TEXT(255), Comment TEXT(255), [Share Name] TEXT(255), Location MEMO)", , adExecuteNoRecords)
				' Opens, Time and Idle Time are LONG, the Jet 32-bit integer type, so they can be
				' summed or sorted as numbers.
				AConn.execute("Create Table [tblCurrent]            ([Host Name] TEXT(255), [Client] TEXT(25), [User] TEXT(255), [Opens] LONG, [Time] LONG, [Idle Time] LONG)", , adExecuteNoRecords)
				AConn.execute("Create Table [tblOpenFiles]          ([Host Name] TEXT(255), [Open File] TEXT(255), [Accessed By] TEXT(255), [Locks] Long, [Read] TEXT(3), [Write] TEXT(3), [Create] TEXT(3))", , adExecuteNoRecords)
				AConn.execute("Create Table [tblShares]             ([Host Name] Text(255), [Shares Name] Text(255), [Shares Path] Text(255))", , adExecuteNoRecords)
				' Each folder row in tblFolders has its ACL entries in tblFolderSecurity. The two
				' share Host Name and share name, and SecFolderPath matches Folder Path.
				AConn.execute("Create Table [tblFolders]            ([Host Name] TEXT(255), [Share Name] Text(255), [Sub-Folders] TEXT(255), [Folder Path] Text(255), [Owner] Text(255))", , adExecuteNoRecords) ' Folders Report
				AConn.execute("Create Table [tblFolderSecurity]     ([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] Text(255),[User Name] TEXT(255), [Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255))", , adExecuteNoRecords) ' Folders Report
				' SNo is a numeric column on file rows, giving them a sortable sequence value.
				AConn.execute("Create Table [tblFiles]        ([Host Name] TEXT(255), [Share Name] Text(255), [Folder/File Name] TEXT(255), [Folder/File Type] TEXT(35), [Folder/File Path] Text(255), [Owner] Text(255), [SNo] Number)", , adExecuteNoRecords)
				AConn.execute("Create Table [tblFileSecurity] ([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolder/FileName] TEXT(255), [SecFolder/FilePath] Text(255), [User Name] TEXT(255), [Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255))", , adExecuteNoRecords) ' Files Report
				AConn.execute("Create Table [tblProfileComputerList] ([Profile Name] Text(150), [Profile Type] Number, [Domain Name] Text(255), [Host Name] Text(255))", , adExecuteNoRecords)
			' Unlike the Domains and Resources cases, MakeDefaultTables runs after this case's own
			' tables, so a name clash would make the helper's CREATE fail instead.
			Case "Enumerator"
				AConn.execute("Create Table [tblAllAccounts] ([DomainName] Text(255),[ServerName] Text(255), [Account Name] Text(255), [Account Type] Text(25),[Account SID] Text(255))", , adExecuteNoRecords)
				' tblDCAllAccounts stores Account Name as Memo, while tblAllAccounts limits it to
				' 255 characters.
				AConn.execute("Create Table [tblDCAllAccounts] ([DomainName] Text(255),[ServerName] Text(255), [Account Name] memo, [Account Type] Text(25),[Account SID] Text(255))", , adExecuteNoRecords)
				AConn.execute("Create Table [tblShares]      ([DomainName] Text(255), [ServerName] Text(255), [Share Name] Text(255), [Share Path] Text(255))", , adExecuteNoRecords)
				Call MakeDefaultTables(AConn)
			Case "Reports"
				' ErrorNumber is a LONG per server row in tblDomainMaster, so a failed scan of a
				' server can be stored next to its type and OS fields.
				AConn.execute("Create table tblDomainMaster (DomainName text(255),ServerName   text(255),ServerType text(255),OSType text(255), [ErrorNumber] long)", , adExecuteNoRecords)
				AConn.execute("Create table tblOSDetails ( DomainName text(255),ServerName text(255), SPack text(255),BNumber text(255) )", , adExecuteNoRecords)
				AConn.execute("Create table tblReportConfig (TaskName Text(255), ReportID text(50), Name text(255), Detail text(255), Detail1 text(255), [AccountName] Text(255))", , adExecuteNoRecords)
				AConn.execute("Create table tblUser(DomainName text(255),ServerName text(255),GroupName memo,UserName text(255),Type text(50),Status text(100),AccountStatus text(100),Exist text(100),Profile text(100),PwdStatus text(100),Privilege Text(255), ReportID Text(50))", , adExecuteNoRecords)
				AConn.execute("Create table tblAudit (DomainName text(255),ServerName   text(255),AuditStatus text(255))", , adExecuteNoRecords)
				' ReportStatus is Text(2), so each status code can be at most two characters.
				' Folder Path is Memo to hold long paths.
				AConn.execute("Create Table [tblStatus] (Src Text(255), ReportName Text(255), ReportStatus Text(2), [Folder Path] Memo,[CurrentWindowHandle] text(255),[ReportDate] Text(100))", , adExecuteNoRecords)
				AConn.execute("Create Table [tblDomains]       ([Domain Name] Text(255))", , adExecuteNoRecords)
				' In this file tblServers has only two columns, while the DomainList/ServerList
				' and Domains files give it a third, Server Type.
				AConn.execute("Create Table [tblServers]       ([Domain Name] Text(255), [Host Name] Text(255))", , adExecuteNoRecords)
				AConn.execute("Create Table [tblShare]               (DomainName text(255),ServerName text(255), [ShareName] TEXT(255), [ShareType] Text(30), Comment Memo, Path MEMO, [MaximumUses] TEXT(15))", , adExecuteNoRecords)
				AConn.execute("Create Table [tblShareSecurity]       (DomainName text(255),ServerName text(255), [SecShareName] TEXT(255), [UserName] TEXT(255), [Security] TEXT(255))", , adExecuteNoRecords)
				AConn.execute("Create Table [tblLoggedOnUsers]    (DomainName text(255), ServerName text(255), UserName text(255))", , adExecuteNoRecords)
				AConn.execute("Create Table [tblPrinter]          (DomainName Text(255),  ServerName TEXT(255),  PrinterName TEXT(255), ShareName TEXT(255), PortName TEXT(255),  DriverName TEXT(255), Comment TEXT(255))", , adExecuteNoRecords)
				AConn.execute("Create Table [tblDrive]([DomainName] Text(255), [ServerName] TEXT(255), [Drive] TEXT(255), [Capacity] SINGLE, [UsedSpace] Text(50), [FreeSpace] Text(50))", , adExecuteNoRecords)
				AConn.execute("Create Table [tblPrivileges] ([DomainName] Text(255),[ServerName] Text(255), [Privilege] Text(255), [AccountName] Text(255))", , adExecuteNoRecords)
				' The report tables come in pairs: a Folders or Files table with one row per
				' object, and a matching Security table with one row per ACL entry. Each pair
				' shares Host Name and share name.
				AConn.execute("Create Table [tblUserGroups-Folders]            ([Host Name] TEXT(255), [Share Name] Text(255), [Sub-Folders] TEXT(255), [Folder Path] Text(255), [Owner] Text(255))", , adExecuteNoRecords) ' Folders Report
				AConn.execute("Create Table [tblUserGroups-FolderSecurity]     ([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] Text(255),[User Name] TEXT(255), [Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255),[Access Type] Text(255),[SID] Text(255),[Account Type] Text(255),[Member of] memo)", , adExecuteNoRecords) ' Folders Report
				AConn.execute("Create Table [tblFolders-UserGroups]([Host Name] TEXT(255), [Share Name] Text(255), [Sub-Folders] TEXT(255), [Folder Path] Text(255), [Owner] Text(255))", , adExecuteNoRecords) ' Folders Report
				AConn.execute("Create Table [tblFolders-UserGroups-FolderSecurity]([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] Text(255),[User Name] TEXT(255), [Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255),[Access Type] Text(255),[SID] Text(255),[Account Type] Text(255),[Member of] memo)", , adExecuteNoRecords) ' Folders Report
				' Same columns as the settings-file version, but ReportID comes after Include
				' subFolders. Inserts that rely on column order rather than names would differ
				' between the two files.
				AConn.execute("Create Table [tblSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, ReportID Text(50),[DomainName] text(255))", , adExecuteNoRecords)
				AConn.execute("Create Table [tblAccountsList]        ([TaskName] Text(255), ServerName TEXT(255),  [Account Name] TEXT(255), ReportID Text(50))", , adExecuteNoRecords)
				AConn.execute("Create Table [tblFolders-Users-FolderPermissions] ([Host Name] TEXT(255), [Share Name] Text(255), [Sub-Folders] TEXT(255), [Folder Path] Text(255), [Owner] Text(255))", , adExecuteNoRecords) ' Folders Report
				' The bracketed column name includes parentheses and an ampersand, so every query
				' must quote it in square brackets exactly as written.
				AConn.execute("Create Table [tblFolders-User-FolderPermissionsSecurity]([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] Text(255),[User Name] TEXT(255), [Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255),[Type(Inherited & Explicit)] memo)", , adExecuteNoRecords) ' Folders Report
				AConn.execute("Create Table [tblFolders-Specific-EffectivePermissions] ([Host Name] TEXT(255), [Share Name] Text(255), [Sub-Folders] TEXT(255), [Folder Path] Text(255), [Owner] Text(255))", , adExecuteNoRecords) ' Folders Report
				AConn.execute("Create Table [tblFolders-Specific-EffectivePermissionsSecurity]([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] Text(255),[User/Group Name] TEXT(255), [Effective Permissions] memo, [Inherited] Text(6), [Apply To] Text(255),[Type (Inherited & Explicit)] memo)", , adExecuteNoRecords) ' Folders Report
				AConn.execute("Create Table [tblFiles-Specific-EffectivePermissions] ([Host Name] TEXT(255), [Share Name] Text(255), [Folder/File Name] TEXT(255),[Folder/File Type] TEXT(35), [Folder/File Path] Text(255), [Owner] Text(255))", , adExecuteNoRecords) ' Files
				AConn.execute("Create Table [tblFiles-Specific-EffectivePermissionsSecurity]([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolder/FileName] TEXT(255), [SecFolder/FilePath] Text(255),[User/Group Name] TEXT(255), [Effective Permissions] memo,[Inherited] Text(6), [Apply To] Text(255),[Type (Inherited & Explicit)] memo)", , adExecuteNoRecords) ' Files
				AConn.execute("Create Table [tblFolders-Users-EffectivePermissions] ([Host Name] TEXT(255), [Share Name] Text(255), [Sub-Folders] TEXT(255), [Folder Path] Text(255), [Owner] Text(255))", , adExecuteNoRecords) ' Folders Report
				AConn.execute("Create Table [tblFolders-User-EffectivePermissionsSecurity]([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] Text(255),[User/Group Name] TEXT(255), [Effective Permissions] memo, [Inherited] Text(6), [Apply To] Text(255),[Type (Inherited & Explicit)] memo)", , adExecuteNoRecords) ' Folders Report
				AConn.execute("Create Table [tblFiles-Users-EffectivePermissions] ([Host Name] TEXT(255), [Share Name] Text(255), [Folder/File Name] TEXT(255),[Folder/File Type] TEXT(35), [Folder/File Path] Text(255), [Owner] Text(255))", , adExecuteNoRecords) ' Files
				AConn.execute("Create Table [tblFiles-User-EffectivePermissionsSecurity]([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolder/FileName] TEXT(255), [SecFolder/FilePath] Text(255),[User/Group Name] TEXT(255), [Effective Permissions] memo,[Inherited] Text(6), [Apply To] Text(255),[Type (Inherited & Explicit)] memo)", , adExecuteNoRecords) ' Files
				' tblServers1 and tblDomains1 sit next to tblServers and tblDomains but copy the
				' longer three-column server layout and the 25-character domain layout of the list
				' file.
				AConn.execute("Create Table [tblServers1]       ([Domain Name] Text(25), [Host Name] Text(65), [Server Type] Text(15))", , adExecuteNoRecords)
				AConn.execute("Create Table [tblFolderPermReportLevelOptions] ([TaskName] Text(255), ReportID Text(50), [Hide Identical Permissions] Text(3),[Include Membership] Text(3),[Include SID] Text(3))", , adExecuteNoRecords)
				AConn.execute("Create Table [tblUserGroups-Files]        ([Host Name] TEXT(255), [Share Name] Text(255), [Folder/File Name] TEXT(255), [Folder/File Type] TEXT(35), [Folder/File Path] Text(255), [Owner] Text(255), [SNo] Number)", , adExecuteNoRecords)
				AConn.execute("Create Table [tblUserGroups-FileSecurity] ([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolder/FileName] TEXT(255), [SecFolder/FilePath] Text(255), [User Name] TEXT(255), [Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255),[Access Type] Text(255),[SID] Text(255),[Account Type] Text(255),[Member of] memo)", , adExecuteNoRecords) ' Files Report
				AConn.execute("Create Table [tblFiles-UserGroups]        ([Host Name] TEXT(255), [Share Name] Text(255), [Folder/File Name] TEXT(255), [Folder/File Type] TEXT(35), [Folder/File Path] Text(255), [Owner] Text(255), [SNo] Number)", , adExecuteNoRecords)
				AConn.execute("Create Table [tblFiles-UserGroups-FileSecurity] ([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolder/FileName] TEXT(255), [SecFolder/FilePath] Text(255), [User Name] TEXT(255), [Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255),[Access Type] Text(255),[SID] Text(255),[Account Type] Text(255),[Member of] memo)", , adExecuteNoRecords) ' Files Report
				AConn.execute("Create Table [tblDomains1]       ([Domain Name] Text(25))", , adExecuteNoRecords)
				' This version has no TaskName column, unlike the copies in the settings and
				' TempScheduleInfo files.
				AConn.execute("Create table [tblReportHostInputSettings] ([Domain Name] Text(255), [Report Name] Text(55), [Host Input Option] Number, [Profile Name] Text(150), [Profile Type] Number)", , adExecuteNoRecords)
				AConn.execute("Create Table [tblHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , adExecuteNoRecords)
				AConn.execute("Create Table [tblProfileComputerList] ([Profile Name] Text(150), [Profile Type] Number, [Domain Name] Text(255), [Host Name] Text(255))", , adExecuteNoRecords)
			' The evaluation file keeps a domain with its DNS name, plus computers by domain.
			' Domain Name is limited to 32 characters in tblEvalInfo.
			Case "EvalSettings"
				AConn.execute("Create Table [tblEvalInfo] ([Domain Name] Text(32), [Domain DNS Name] Text(255))", , adExecuteNoRecords)
				AConn.execute("Create Table [tblEvalComputerInfo] ([Domain Name] Text(255), [Server Name] Text(255))", , adExecuteNoRecords)
			Case "Archive"
				' The Archive file allows ten key columns per report, three more than the
				' tblPrimaryKeyList built for the settings resources.
				AConn.execute("Create table [tblPrimaryKeyList] ([Report Name] Text(255),[Report Category] Text(255),[Key1] Text(255),[Key2] Text(255),[Key3] Text(255),[Key4] Text(255),[Key5] Text(255),[Key6] Text(255),[Key7] Text(255),[Key8] Text(255),[Key9] Text(255),[Key10] Text(255))", , adExecuteNoRecords)
				AConn.execute("Create table [tblArchiveList] ([ArchiveName] Text(255),[ReportName] Text(255),[ServerReportName] Text(255),[ExportPath] Text(255),[ReportCategory] Text(255),[ArchivedDate] Text(255),[ArchivedTime] Text(255))", , adExecuteNoRecords)
				' Adds Exported Date and Source Name and spells [Archive Name] with a space. Code
				' writing history rows must use this spelling for Archive files.
				AConn.execute("Create table [tblArchiveHistory] ([Archive Name] Text(255),[ServerReportName] Text(255),[ExportPath] Text(255),[ReportName] Text(255),[ReportCategory] Text(255),[Exported Date] text(255),[Source Name] text(255))", , adExecuteNoRecords)
				' Here the primary key list is filled after all three archive tables exist, not
				' right after its own CREATE as in the settings case.
				Call PopulatePrimaryKeyList(AConn)
			' Every Power Search table carries TaskName so that results and selections from
			' several searches can share one file.
			Case "Power Search"
				AConn.execute("Create Table [tblSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, ReportID Text(50),[DomainName] text(255))", , adExecuteNoRecords) ' Folders Report
				AConn.execute("Create Table [tblAccountsList]        ([TaskName] Text(255), ServerName TEXT(255),  [Account Name] TEXT(255), ReportID Text(50))", , adExecuteNoRecords)
                ' This options table has Include Files and Show Exact Permissions instead of the
                ' Include Membership and Include SID columns used in the other files.
                AConn.execute("Create Table [tblFolderPermReportLevelOptions] ([TaskName] Text(255), ReportID Text(50), [Hide Identical Permissions] Text(3),[Include Files] Text(3),[Show Exact Permissions] Text(3))", , adExecuteNoRecords)
                AConn.execute("Create table [tblReportHostInputSettings] ([TaskName] Text(255),[Domain Name] Text(255), [Report Name] Text(55), [Host Input Option] Number, [Profile Name] Text(150), [Profile Type] Number)", , adExecuteNoRecords)
				AConn.execute("Create Table [tblHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , adExecuteNoRecords)
                ' tblStatus here adds a leading TaskName column to the layout used by the
                ' "Reports" file. tblError records a LONG error number and a Memo message per
                ' failed item.
                AConn.execute("Create Table [tblStatus] ([TaskName] Text(255),Src Text(255), ReportName Text(255), ReportStatus Text(2), [Folder Path] Memo,[CurrentWindowHandle] text(255),[ReportDate] Text(100))", , adExecuteNoRecords)
                AConn.execute("Create Table [tblError]  ([TaskName] Text(255),Src Text(255), ReportName Text(255), ErrorNumber Long, ErrorItemName Text(255), ErrorMessage Memo)", , adExecuteNoRecords)
				' The tblSelected tables hold the user's chosen ACE types and permission names per
				' task. The five-character Type column sits beside each permission name.
				AConn.execute("Create Table [tblSelectedAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , adExecuteNoRecords)
				AConn.execute("Create Table [tblSelectedCommonPermissions]    ([TaskName] Text(255), [Name] Text(255),[Type] Text(5))", , adExecuteNoRecords)
				AConn.execute("Create Table [tblSelectedBasicPermissions]    ([TaskName] Text(255), [Name] Text(255),[Type] Text(5))", , adExecuteNoRecords)
				AConn.execute("Create Table [tblSelectedAdvancedPermissions]    ([TaskName] Text(255), [Name] Text(255),[Type] Text(5))", , adExecuteNoRecords)
				AConn.execute("Create Table [tblFolders-PowerSearch-Property] ([TaskName] text(255),[Host Name] TEXT(255), [Share Name] Text(255), [Folder/File Name] TEXT(255), [Folder/File Path] Text(255), [Owner] Text(255))", , adExecuteNoRecords) ' Folders Report
				' Permission columns are Memo because combined permission lists can exceed 255
				' characters. Object Type is Text(10).
				AConn.execute("Create Table [tblFolders-PowerSearch-Security]([TaskName] text(255),[Host Name] TEXT(255), [SecShareName] Text(255),[SecFolder/FileName] TEXT(255), [SecFolder/FilePath] Text(255),[User/Group Name] TEXT(255), [Permissions] memo,[Extra Permissions] memo,[Special Permissions] memo,[Special Extra Permissions] memo, [Access Control Type] Text(25),[Inherited] Text(6),[SID] Text(255),[Object Type] Text(10))", , adExecuteNoRecords)
				AConn.execute("Create Table [tblAccountEnumerationInfo]([TaskName] text(255),[DCDomainName] TEXT(255), [DCServerName] Text(255),[DCOption] Number,[WkDomainName] TEXT(255), [WkServerName] Text(255),[WkOption] Number)", , adExecuteNoRecords)
				' Inheritance Mode is an Integer, and the User, LocalGroup and GlobalGroup columns
				' are Text(5) each.
				AConn.Execute("Create Table [tblSearchReports]    ([TaskName] Text(255), [Description] Text(255),[Type] Text(5),[Inheritance Mode] Integer,[UserProfile] Text(255),[User] Text(5),[LocalGroup] Text(5),[GlobalGroup] Text(5),[ReportType] Text(10),[IsBasic] text(10))", , adExecuteNoRecords)
				AConn.execute("Create Table [tblSelectedAuditTypes]    ([TaskName] Text(255), [Name] Text(25))", , adExecuteNoRecords)
				AConn.execute("Create Table [tblAuditSelectedPermissions]    ([TaskName] Text(255), [Name] Text(255),[Type] Text(5))", , adExecuteNoRecords)
				AConn.execute("Create Table [tblFolders-AuditPowerSearch-Property] ([TaskName] text(255),[Host Name] TEXT(255), [Share Name] Text(255), [Folder/File Name] TEXT(255), [Folder/File Path] Text(255), [Owner] Text(255))", , adExecuteNoRecords) ' Folders Report
				' The audit search tables mirror the permission search pair, with one row per
				' object in the Property table and one per ACL entry in the Security table, both
				' keyed by TaskName.
				AConn.execute("Create Table [tblFolders-AuditPowerSearch-Security]([TaskName] text(255),[Host Name] TEXT(255), [SecShareName] Text(255),[SecFolder/FileName] TEXT(255), [SecFolder/FilePath] Text(255),[User/Group Name] TEXT(255), [Permissions] memo,[Additional Permissions] memo, [Access Control Type] Text(25),[Inherited] Text(6),[SID] Text(255),[Object Type] Text(10))", , adExecuteNoRecords)
				
		End Select
		' The connection is closed once, after all schema statements have run on it. Reaching this
		' point returns True whatever number of those statements failed.
		AConn.Close()
		ADbExist = True
		CheckDb = ADbExist
		Exit Function
' Every runtime error in the method ends up here.
ErrHandler: 
		' Resume Next continues with the statement after the failing one, so a failure in one
		' CREATE TABLE does not stop the others.
		Resume Next
	End Function
End Class
