Imports NTFSAuditorCommon
Imports App.SystemReport

Partial Public Class DataHandler
    ''' <summary>
    ''' Makes sure the database for a resource exists and holds that resource's tables. Returns True
    ''' only when the database already existed and the call leaves through one of the early exits.
    ''' Any call that reaches the creation block returns False.
    ''' </summary>
    Public Function CheckSQLDBTables(ByVal AStr_Resource As String) As Boolean
        Dim lBln_SQLTblExists As Boolean
        ' Both connections are late-bound objects filled by OpenDBConnectionEx. Execute and Close
        ' are resolved at run time.
        Dim lCon_DBConnection As Object = Nothing
        Dim lCon_DefDBConnection As Object = Nothing
        Dim lStr_DBName As String
        Dim lStr_TableRes As String = String.Empty
        ' Any exception from the calls below, including a failed Create Table, skips the rest of
        ' the block and goes to the Catch. There it is logged, the return value is set to False
        ' and both connections are passed to CloseDBConnectionEx.
        Try


            lBln_SQLTblExists = True
            lCon_DefDBConnection = Nothing
            ' "." stands for the current resource held in GStr_Resource. It is replaced before it
            ' picks the database, the table prefix and the Select branch.
            If AStr_Resource = "." Then AStr_Resource = GStr_Resource
            ' The resource name picks the database. The same name is used for the existence test,
            ' for CreateSQLDatabase when the database is missing, and for both connection opens.
            ' For example, "." with GStr_Resource holding "Reports" checks and opens the database
            ' that SingleSQLDbName returns for "Reports", and later reaches the Reports case.
            lStr_DBName = SingleSQLDbName(AStr_Resource)
            ' Assigning to the function name sets the return value. Until it is reset to False
            ' further down, this value also serves as the "database already exists" flag that the
            ' early block and the CreateSQLDatabase test read.
            CheckSQLDBTables = DatabaseHelpers.CheckSQLExistence(lStr_DBName)
            ' Every table created below starts with this prefix.
            lStr_TableRes = GetTableResName(AStr_Resource)
            ' Only the eight listed resources can take the early path. Domains, Resources, Shares
            ' and Resources, TempScheduleInfo, EvalSettings, Enumerator and Reports always go on
            ' to the creation block, so for them the function can only return False.
            Select Case AStr_Resource
                Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule", "DomainList", "ServerList", "Power Search"
                    ' When the database is missing, the early block is skipped entirely and the
                    ' default connection is never opened.
                    If CheckSQLDBTables = True Then
                        ' If this connection can't be opened, the function returns at once and no
                        ' tables are checked or added. The return value still holds the existence
                        ' result from above.
                        If OpenDBConnectionEx(lCon_DefDBConnection, lStr_DBName) = False Then Exit Function
                        ' CreateMissingTables runs only when ResourceTableExists reports the
                        ' resource's set as present. Otherwise the full set is built further down.
                        If ResourceTableExists(lCon_DefDBConnection, lStr_TableRes) = True Then
                            ' This receives the database name and resource rather than the open
                            ' default connection. It is the only place where tables are added to a
                            ' set that ResourceTableExists already reports as present, apart from
                            ' the unguarded Enumerator and Power Search checks below.
                            CreateMissingTables(lStr_DBName, AStr_Resource)
                            ' Only the Filter group leaves early. DomainList, ServerList and Power
                            ' Search go on to the creation block, where the ResourceTableExists
                            ' checks skip their main sets and only the unguarded checks can add
                            ' tables.
                            Select Case AStr_Resource
                                ' Trace for Filter when the database exists, the open succeeds and
                                ' the set is present: CreateMissingTables runs, then
                                ' EnsureDefaultSettingRows, the connection closes, and the call
                                ' returns True. If the set is reported absent instead, the flow
                                ' falls through, the full set is built on a second connection, and
                                ' the call returns False.
                                Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule"
                                    ' The return value still holds the existence result from
                                    ' above, which must be True to reach this point.
                                    If CheckSQLDBTables = True Then
                                        ' The same call is made after a fresh Filter-group table
                                        ' set is created. The Filter group therefore gets this
                                        ' step on both the early path and the creation path, with
                                        ' the open connection and the resource's table prefix.
                                        Call EnsureDefaultSettingRows(lCon_DefDBConnection, lStr_TableRes)
                                        ' This connection is closed here before the early exit.
                                        lCon_DefDBConnection.Close()
                                        ' Clearing the variable before leaving keeps this
                                        ' connection object out of any later use within the call.
                                        lCon_DefDBConnection = Nothing
                                        Exit Function
                                    End If
                            End Select
                        End If
                    End If
            End Select
            ' Every path that did not leave early releases the default connection here, before a
            ' second connection to the same database is opened below. The variable is still
            ' Nothing when the early block never opened it.
            CloseDBConnectionEx(lCon_DefDBConnection)

            ' This block is reached only when the existence check found no database. The new
            ' database then has none of the resource's tables, so the matching Case below builds
            ' the full set.
            If CheckSQLDBTables = False Then
                ' The result of creating the database does not stop the flow. Tables are built
                ' below only if the database can then be opened, whether it was just created or
                ' already existed.
                If DatabaseHelpers.CreateSQLDatabase(lStr_DBName) = True Then lBln_SQLTblExists = False
            End If
            ' From here to the end nothing sets the return value again. Every call that reaches
            ' the table-creation block returns False, even when it creates every table. True comes
            ' only from the early exits above.
            CheckSQLDBTables = False
            ' If the open fails, no table is created and the call returns False.
            If OpenDBConnectionEx(lCon_DBConnection, lStr_DBName) = True Then
                ' The same resource string selects the table set. A resource that matches no Case
                ' creates nothing, but the connection is still closed and False is returned.
                Select Case AStr_Resource
                    Case "DomainList", "ServerList"
                        ' The guard covers all four creates together; no single table is checked.
                        ' If ResourceTableExists reports false while one of these tables already
                        ' exists, its Create Table fails, the rest are skipped and the Catch
                        ' returns False.
                        If ResourceTableExists(lCon_DBConnection, lStr_TableRes) = False Then
                            ' Each table name is the resource prefix joined to a fixed name. The
                            ' brackets are needed because many table and column names hold spaces,
                            ' hyphens, slashes or parentheses.
                            lCon_DBConnection.Execute("Create Table [" & lStr_TableRes & "tblDomains]([Domain Name] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            ' Here the server list keeps domain, host and server type at 255
                            ' characters each. The Domains and Reports variants narrow or drop
                            ' these columns.
                            lCon_DBConnection.Execute("Create Table [" & lStr_TableRes & "tblServers]([Domain Name] nvarchar(255), [Host Name] nvarchar(255), [Server Type] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            lCon_DBConnection.Execute("Create Table [" & lStr_TableRes & "tblADDomains]([Domain Name] nvarchar(255),[Forest Name] nvarchar(100))", , mGlob.adExecuteNoRecords)
                            lCon_DBConnection.Execute("Create Table [" & lStr_TableRes & "tblADServers]([Domain Name] nvarchar(255), [Host Name] nvarchar(255), [Server Type] nvarchar(255))", , mGlob.adExecuteNoRecords)
                        End If
                    ' Reached only when the database was missing or ResourceTableExists reported
                    ' false. When both were present these resources already left through the early
                    ' exit.
                    Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule"
                        If ResourceTableExists(lCon_DBConnection, lStr_TableRes) = False Then
                            ' [Sno] is an integer column here, and [Conditions] is nvarchar(max),
                            ' so it has no fixed length limit.
                            lCon_DBConnection.Execute("Create Table [" & lStr_TableRes & "tblFilter]([RLevel] nvarchar(255), [Domain Name] nvarchar(255), [Host Name] nvarchar(255), [STab] nvarchar(255), [Sno] Integer, [Conditions] nvarchar(max))", , mGlob.adExecuteNoRecords)
                            lCon_DBConnection.Execute("Create Table [" & lStr_TableRes & "tblCustomView] ([RLevel] nvarchar(255), [Domain Name] nvarchar(255), [Host Name] nvarchar(255), [STab] nvarchar(255), [SFields] nvarchar(max) )", , mGlob.adExecuteNoRecords)
                            ' Domain and host names are limited to 25 characters here. The same
                            ' goes for tblDomSummaryHostsList and tblDomScanOption, against 255 in
                            ' the similar tables.
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblFavorites]([Domain Name] nvarchar(25), [Host Name] nvarchar(25))", , mGlob.adExecuteNoRecords)
                            ' [Option], and later [Print], [User] and [Create], are T-SQL reserved
                            ' words, so the brackets around them are required.
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblSchedules]([TaskName] nvarchar(255), [Src Name] nvarchar(255), [RLevel] nvarchar(25), [STab] nvarchar(50), [Option] nvarchar(50), [Host Input Option] Integer )", , mGlob.adExecuteNoRecords)
                            ' Columns such as [Export], [Print] and [Email] are short text flags,
                            ' one or six characters wide, not bit columns. Values written to them
                            ' must fit those widths.
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblScheduleMast]  ([TaskName] nvarchar(255), [Src Name] nvarchar(255), [Export] nvarchar(1), [Export Path] nvarchar(255), [Export Format] nvarchar(25), [Print] nvarchar(1), [Printer] nvarchar(255), [File Name] nvarchar(255), [Report Title] nvarchar(255),[Email] nvarchar(6),[Email Format] nvarchar(6),[To Address] nvarchar(max),[From Address] nvarchar(max),[Mail Subject] nvarchar(255),[Mail Body] nvarchar(max),[SMTP Server] nvarchar(50),[Is Zip] nvarchar(6),[Display Name] nvarchar(max))", , mGlob.adExecuteNoRecords)
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblScheduleMain]  ([TaskName] nvarchar(255), [TaskType] nvarchar(50))", , mGlob.adExecuteNoRecords)
                            ' A single-character column, so any value stored in [ShowTips] must be
                            ' one character long.
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblTipSetting] ([ShowTips] nvarchar(1))", , mGlob.adExecuteNoRecords)
                            ' T-SQL keywords are case-insensitive, so the lowercase "create table"
                            ' behaves the same as the other statements.
                            lCon_DBConnection.Execute("create table [" & lStr_TableRes & "tblUsefulKeys] ([Key Name] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            ' Property names and values are each limited to 50 characters.
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblCustomPropertySettings]       ([Property Name] nvarchar(50), [Property Value] nvarchar(50))", , mGlob.adExecuteNoRecords)

                            ' tblCriteria1, tblCriteria2 and tbltCustomList each carry TaskName
                            ' and ReportID in the same first two positions, followed by their own
                            ' value columns.
                            lCon_DBConnection.Execute("Create Table [" & lStr_TableRes & "tblCriteria1] ([TaskName] nvarchar(255), [ReportID] nvarchar(50), [Criteria1] nvarchar (255))", , mGlob.adExecuteNoRecords)
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblCriteria2] ([TaskName] nvarchar(255), [ReportID] nvarchar(50), [Criteria2] nvarchar (255))", , mGlob.adExecuteNoRecords)
                            ' The column [Nodenvarchar] is created under that exact name, and
                            ' queries must use the same spelling. tbltCustomList is likewise
                            ' spelled with the extra "t".
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tbltCustomList] ([TaskName] nvarchar(255), [ReportID] nvarchar(50), [Nodenvarchar] nvarchar (255), [NodeTag] nvarchar(50))", , mGlob.adExecuteNoRecords)

                            ' These two are separate tables from tblDomainSummaryHostsList and
                            ' tblDomainScanOption below. They have no Report Name column.
                            lCon_DBConnection.Execute("Create Table [" & lStr_TableRes & "tblDomSummaryHostsList] ([TaskName] nvarchar(255),[Domain Name] nvarchar(25), [Host Name] nvarchar(25))", , mGlob.adExecuteNoRecords)
                            lCon_DBConnection.Execute("Create Table   [" & lStr_TableRes & "tblDomScanOption] ([TaskName] nvarchar(255),[Domain Name] nvarchar(25), [Option Number] Integer)", , mGlob.adExecuteNoRecords)

                            ' These rows carry TaskName and [Report Name] (80 characters), with
                            ' domain and host at 255. The Dom-prefixed tables above keep neither
                            ' the report name nor the wider columns.
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblDomainSummaryHostsList] ([TaskName] nvarchar(255), [Report Name] nvarchar(80),[Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblDomainScanOption] ([TaskName] nvarchar(255), [Report Name] nvarchar(80), [Domain Name] nvarchar(255), [Scan Option] Integer)", , mGlob.adExecuteNoRecords)

                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Integer,[ProfileName] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            ' ServerName has no brackets because it contains no spaces or reserved
                            ' words. [Include subFolders] is a bit column, so it stores 0 or 1.
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblSharedFoldersList] ([TaskName] nvarchar(255), [ReportID] nvarchar(50), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Integer, [Include subFolders] bit,[DomainName] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblAccountsList]([TaskName] nvarchar(255), [ReportID] nvarchar(50), ServerName nvarchar(255),  [Account Name] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            ' The three option columns are nvarchar(3). They hold short text
                            ' values rather than bit values, and the same layout is repeated in
                            ' the Reports set.
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblFolderPermReportLevelOptions] ([TaskName] nvarchar(255), [ReportID] nvarchar(50), [Hide Identical Permissions] nvarchar(3),[Include Membership] nvarchar(3),[Include SID] nvarchar(3))", , mGlob.adExecuteNoRecords)


                            ' In this variant [Domain Name] comes before TaskName. The Power
                            ' Search version puts TaskName first, so inserts that list no columns
                            ' must match whichever order the resource uses.
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblReportHostInputSettings] ([Domain Name] nvarchar(255), [TaskName] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] Integer, [Profile Name] nvarchar(150), [Profile Type] Integer)", , mGlob.adExecuteNoRecords)
                            ' Runs after the tables above exist and before tblConfigSettings and
                            ' tblScheduledReports are created.
                            Call EnsureDefaultSettingRows(lCon_DBConnection, lStr_TableRes)
                            ' Server name and email address are both stored at up to 255
                            ' characters.
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblConfigSettings] ([Server Name] nvarchar(255),[Email Address] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            ' Because the connection is late-bound, the lowercase "execute"
                            ' resolves to the same Execute method. This table repeats the
                            ' tblScheduleMast layout, except that [Report Name] at 55 characters
                            ' stands where [Src Name] at 255 is.
                            lCon_DBConnection.execute("Create Table [" & lStr_TableRes & "tblScheduledReports]  ([TaskName] nvarchar(255), [Report Name] nvarchar(55), [Export] nvarchar(1), [Export Path] nvarchar(255), [Export Format] nvarchar(25), [Print] nvarchar(1), [Printer] nvarchar(255), [File Name] nvarchar(255), [Report Title] nvarchar(255),[Email] nvarchar(6),[Email Format] nvarchar(6),[To Address] nvarchar(max),[From Address] nvarchar(max),[Mail Subject] nvarchar(255),[Mail Body] nvarchar(max),[SMTP Server] nvarchar(50),[Is Zip] nvarchar(6),[Display Name] nvarchar(max))", , mGlob.adExecuteNoRecords)
                        End If
                    ' Creates the scheduling and report-input tables under the names the Filter
                    ' group uses, with this resource's own prefix.
                    Case "TempScheduleInfo"
                        ' The guard covers only the TempScheduleInfo prefix. This set gets no
                        ' tblFilter, tblConfigSettings or default-settings step, unlike the Filter
                        ' group.
                        If ResourceTableExists(lCon_DBConnection, lStr_TableRes) = False Then
                            ' This statement is identical to the Filter-group tblScheduledReports
                            ' apart from spacing, so rows move between the two with the same
                            ' column order.
                            lCon_DBConnection.Execute("Create Table   [" & lStr_TableRes & "tblScheduledReports]  ([TaskName] nvarchar(255), [Report Name] nvarchar(55), [Export] nvarchar(1), [Export Path] nvarchar(255), [Export Format] nvarchar(25), [Print] nvarchar(1), [Printer] nvarchar(255), [File Name] nvarchar(255), [Report Title] nvarchar(255),[Email] nvarchar(6),[Email Format] nvarchar(6),[To Address] nvarchar(max),[From Address] nvarchar(max),[Mail Subject] nvarchar(255),[Mail Body] nvarchar(max),[SMTP Server] nvarchar(50),[Is Zip] nvarchar(6),[Display Name] nvarchar(max))", , mGlob.adExecuteNoRecords)
                            lCon_DBConnection.Execute("Create Table   [" & lStr_TableRes & "tblSchedules]     ([TaskName] nvarchar(255), [Src Name] nvarchar(255), [RLevel] nvarchar(25), [STab] nvarchar(50), [Option] nvarchar(50), [Host Input Option] Integer)", , mGlob.adExecuteNoRecords)
                            ' TaskName and ReportID are written without brackets here, which T-SQL
                            ' accepts because neither name has spaces. The resulting columns match
                            ' the bracketed Filter-group ones.
                            lCon_DBConnection.Execute("Create Table   [" & lStr_TableRes & "tblCriteria1] (TaskName nvarchar(255), ReportID nvarchar(50), [Criteria1] nvarchar (255))", , mGlob.adExecuteNoRecords)
                            lCon_DBConnection.Execute("Create Table   [" & lStr_TableRes & "tblCriteria2] (TaskName nvarchar(255), ReportID nvarchar(50), [Criteria2] nvarchar (255))", , mGlob.adExecuteNoRecords)
                            lCon_DBConnection.Execute("Create Table   [" & lStr_TableRes & "tbltCustomList] (TaskName nvarchar(255), ReportID nvarchar(50), [Nodenvarchar] nvarchar (255), [NodeTag] nvarchar(50))", , mGlob.adExecuteNoRecords)
                            lCon_DBConnection.Execute("Create Table   [" & lStr_TableRes & "tblDomainSummaryHostsList] ([TaskName] nvarchar(255), [Report Name] nvarchar(80), [Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            lCon_DBConnection.Execute("Create Table   [" & lStr_TableRes & "tblDomainScanOption] ([TaskName] nvarchar(255), [Report Name] nvarchar(80), [Domain Name] nvarchar(255), [Scan Option] Integer)", , mGlob.adExecuteNoRecords)
                            lCon_DBConnection.Execute("Create Table   [" & lStr_TableRes & "tblHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Integer,[ProfileName] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            lCon_DBConnection.Execute("Create Table   [" & lStr_TableRes & "tblSharedFoldersList] ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Integer, [Include subFolders] bit,[DomainName] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            lCon_DBConnection.Execute("Create Table   [" & lStr_TableRes & "tblAccountsList]        ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Account Name] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblFolderPermReportLevelOptions] ([TaskName] nvarchar(255), ReportID nvarchar(50), [Hide Identical Permissions] nvarchar(3),[Include Membership] nvarchar(3),[Include SID] nvarchar(3))", , mGlob.adExecuteNoRecords)
                            lCon_DBConnection.Execute("Create Table   [" & lStr_TableRes & "tblReportHostInputSettings] ([Domain Name] nvarchar(255), [TaskName] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] Integer, [Profile Name] nvarchar(150), [Profile Type] Integer)", , mGlob.adExecuteNoRecords)

                        End If
                    ' MakeDefaultSQLTablesWithRes runs before the resource's own tables here and
                    ' in Resources, but after them for Enumerator.
                    Case "Domains" 'Filter Domain Name listbox information Tables
                        If ResourceTableExists(lCon_DBConnection, lStr_TableRes) = False Then
                            ' The default tables come from MakeDefaultSQLTablesWithRes, given the
                            ' open connection, the database name and this prefix. A Create Table
                            ' that fails inside it would skip every Domains table below.
                            MakeDefaultSQLTablesWithRes(lCon_DBConnection, lStr_DBName, lStr_TableRes)
                            ' Each row holds a domain, a host and one free-text [Attribute] of up
                            ' to 255 characters.
                            lCon_DBConnection.Execute("Create Table   [" & lStr_TableRes & "tblDomainSummary] ([Domain Name] nvarchar(255), [Host Name] nvarchar(255), [Attribute] nvarchar(255))", , mGlob.adExecuteNoRecords)

                            ' In the Domains set this table has only domain and host columns. The
                            ' schedule resources also give it TaskName and Report Name.
                            lCon_DBConnection.Execute("Create Table   [" & lStr_TableRes & "tblDomainSummaryHostsList] ([Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , mGlob.adExecuteNoRecords)

                            ' Narrower than the DomainList version. Domain names longer than 25
                            ' characters, host names longer than 65 and server types longer than
                            ' 15 don't fit these columns.
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblServers]([Domain Name] nvarchar(25), [Host Name] nvarchar(65), [Server Type] nvarchar(15))", , mGlob.adExecuteNoRecords)

                            ' This tblDisk starts with [Domain Name]. The Resources version of the
                            ' same table begins at [Host Name], so the two layouts differ by one
                            ' leading column.
                            lCon_DBConnection.Execute("Create Table   [" & lStr_TableRes & "tblDisk]([Domain Name] nvarchar(255),[Host Name] nvarchar(255), [Share Name] nvarchar(255), [Share Type] nvarchar(30), Comment nvarchar(max), Provider nvarchar(255), Path nvarchar(max), [Current Uses] nvarchar(15), [Maximum Uses] nvarchar(15))", , mGlob.adExecuteNoRecords)
                            ' Here the security rows use [Server Name]. The Resources set uses
                            ' [Host Name] in the table of the same name.
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblDiskSecurity]([Domain Name] nvarchar(255),[Server Name] nvarchar(255), [SecShareName] nvarchar(255), [User Name] nvarchar(255), [Security] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            ' [Source Type] and [Maximum Uses] are 100-character text columns, and
                            ' Path is nvarchar(max).
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblOther]([Domain Name] nvarchar(255),[Host Name] nvarchar(255), [Resource Name] nvarchar(255), [Source Type] nvarchar(100), [Maximum Uses] nvarchar(100), Path nvarchar(max))", , mGlob.adExecuteNoRecords)
                            ' Profile rows pair a profile name (150 characters) and an integer
                            ' type with a domain and host. The same layout appears in the
                            ' Resources and Reports sets, where Int and Integer both mean the
                            ' T-SQL int type.
                            lCon_DBConnection.Execute("Create Table   [" & lStr_TableRes & "tblProfileComputerList] ([Profile Name] nvarchar(150), [Profile Type] Integer, [Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , mGlob.adExecuteNoRecords)
                        End If
                    ' Both resource names run the same statements. The tables differ only by the
                    ' prefix GetTableResName returns for each name.
                    Case "Resources", "Shares and Resources" 'Resource/Domain information TAbles(Files and Folders) - 
                        If ResourceTableExists(lCon_DBConnection, lStr_TableRes) = False Then
                            MakeDefaultSQLTablesWithRes(lCon_DBConnection, lStr_DBName, lStr_TableRes)
                            ' The extra spaces before the column list are ignored by SQL Server.
                            ' [Current Uses] and [Maximum Uses] are stored as 15-character text,
                            ' not as numbers.
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblDisk]               ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Share Type] nvarchar(30), Comment nvarchar(max), Provider nvarchar(255), Path nvarchar(max), [Current Uses] nvarchar(15), [Maximum Uses] nvarchar(15))", , mGlob.adExecuteNoRecords)
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblDiskSecurity]       ([Host Name] nvarchar(255), [SecShareName] nvarchar(255), [User Name] nvarchar(255), [Security] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblOther]              ([Host Name] nvarchar(255), [Resource Name] nvarchar(255), [Source Type] nvarchar(100), [Maximum Uses] nvarchar(100), Path nvarchar(max))", , mGlob.adExecuteNoRecords)
                            ' This printer table uses spaced column names such as [Printer Name].
                            ' The Reports tblPrinter uses unspaced names such as PrinterName and
                            ' adds DomainName and ServerName, so queries written for one don't
                            ' match the other.
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblPrinter]            ([Host Name] nvarchar(255), [Printer Name] nvarchar(255), [Port Name] nvarchar(255), [Driver Name] nvarchar(255), Comment nvarchar(255), [Share Name] nvarchar(255), Location nvarchar(max))", , mGlob.adExecuteNoRecords)

                            ' [Opens], [Time] and [Idle Time] are bigint, so session counts and
                            ' times are kept as 64-bit integers. [Client] is limited to 25
                            ' characters.
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblCurrent]            ([Host Name] nvarchar(255), [Client] nvarchar(25), [User] nvarchar(255), [Opens] bigint, [Time] bigint, [Idle Time] bigint)", , mGlob.adExecuteNoRecords)
                            ' [Read], [Write] and [Create] are three-character text flags, and
                            ' [Locks] is a bigint count.
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblOpenFiles]          ([Host Name] nvarchar(255), [Open File] nvarchar(255), [Accessed By] nvarchar(255), [Locks] bigint, [Read] nvarchar(3), [Write] nvarchar(3), [Create] nvarchar(3))", , mGlob.adExecuteNoRecords)
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblShares]             ([Host Name] nvarchar(255), [Shares Name] nvarchar(255), [Shares Path] nvarchar(255))", , mGlob.adExecuteNoRecords)

                            ' Folder rows and the security rows below both start with [Host Name].
                            ' The security table links back through its [SecShareName],
                            ' [SecFolderName] and [SecFolderPath] columns rather than through a
                            ' key.
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblFolders]            ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            ' [Inherited] allows at most six characters, and [Apply To] allows up
                            ' to 255.
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblFolderSecurity]     ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255))", , mGlob.adExecuteNoRecords)

                            ' [SNo] is text here but Int in the Reports file tables, so ordering
                            ' differs. As text "10" sorts before "2"; as Int, 2 comes before 10.
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblFiles]        ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255), [Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255), [SNo] nvarchar(10) )", , mGlob.adExecuteNoRecords)
                            ' This security table mirrors tblFileSecurity in the Reports set,
                            ' minus the four account columns ([Access Type], [SID], [Account
                            ' Type], [Member of]) that the Reports set adds.
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblFileSecurity] ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255), [User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255))", , mGlob.adExecuteNoRecords)

                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblProfileComputerList] ([Profile Name] nvarchar(150), [Profile Type] Integer, [Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , mGlob.adExecuteNoRecords)

                        End If
                    ' EvalSettings has a single table, and it gets no default tables from
                    ' MakeDefaultSQLTablesWithRes.
                    Case "EvalSettings"
                        If ResourceTableExists(lCon_DBConnection, lStr_TableRes) = False Then
                            ' Domain Name holds at most 32 characters here.
                            lCon_DBConnection.Execute("Create Table   [" & lStr_TableRes & "tblEvalInfo] ([Domain Name] nvarchar(32), [Domain DNS Name] nvarchar(255))", , mGlob.adExecuteNoRecords)
                        End If
                    Case "Enumerator"
                        If ResourceTableExists(lCon_DBConnection, lStr_TableRes) = False Then
                            ' [Account Type] is limited to 25 characters, and [Account SID] is
                            ' stored as text up to 255.
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblAllAccounts] ([DomainName] nvarchar(255),[ServerName] nvarchar(255), [Account Name] nvarchar(255), [Account Type] nvarchar(25),[Account SID] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            ' Account Name is nvarchar(max) here but 255 in tblAllAccounts.
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblDCAllAccounts] ([DomainName] nvarchar(255),[ServerName] nvarchar(255), [Account Name] nvarchar(max), [Account Type] nvarchar(25),[Account SID] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            ' This tblShares keys rows by DomainName and ServerName with [Share
                            ' Name] and [Share Path]. The Resources version uses [Host Name],
                            ' [Shares Name] and [Shares Path].
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblShares]      ([DomainName] nvarchar(255), [ServerName] nvarchar(255), [Share Name] nvarchar(255), [Share Path] nvarchar(255))", , mGlob.adExecuteNoRecords)

                            ' Because this runs last, a failure in any of the three creates above
                            ' skips the default tables for Enumerator.
                            MakeDefaultSQLTablesWithRes(lCon_DBConnection, lStr_DBName, lStr_TableRes)
                        End If

                        ' This check runs on every call, not only when the resource's table set is
                        ' new. An Enumerator database whose other tables already exist still gets
                        ' this table. On a new set the create above has already made it, so this
                        ' check finds it and doesn't create it twice; keep it after that block.
                        If ObjectExists(lCon_DBConnection, lStr_TableRes & "tblDCAllAccounts") = False Then
                            ' This statement matches the tblDCAllAccounts create inside the
                            ' guarded block, so both paths produce the same layout.
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblDCAllAccounts] ([DomainName] nvarchar(255),[ServerName] nvarchar(255), [Account Name] nvarchar(max), [Account Type] nvarchar(25),[Account SID] nvarchar(255))", , mGlob.adExecuteNoRecords)
                        End If

                    ' Reports shares no early-exit path, so the whole block below runs only when
                    ' the database is new or ResourceTableExists reports false.
                    Case "Reports" 'Enumerator data Tables
                        If ResourceTableExists(lCon_DBConnection, lStr_TableRes) = False Then
                            ' [ErrorNumber] is bigint. The other columns here are unbracketed
                            ' because none has spaces.
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblDomainMaster] (DomainName nvarchar(255),ServerName   nvarchar(255),ServerType nvarchar(255),OSType nvarchar(255), [ErrorNumber] bigint)", , mGlob.adExecuteNoRecords)
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblOSDetails] ( DomainName nvarchar(255),ServerName nvarchar(255), SPack nvarchar(255),BNumber nvarchar(255) )", , mGlob.adExecuteNoRecords)
                            ' Each report configuration row carries TaskName and ReportID plus a
                            ' Name, two Detail columns and an account name, all text up to 255
                            ' characters except ReportID at 50.
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblReportConfig] (TaskName nvarchar(255), ReportID nvarchar(50), Name nvarchar(255), Detail nvarchar(255), Detail1 nvarchar(255), [AccountName] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            ' ReportStatus holds at most two characters.
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblStatus] (Src nvarchar(255), ReportName nvarchar(255), ReportStatus nvarchar(2), [Folder Path] nvarchar(max),[CurrentWindowHandle] nvarchar(255),[ReportDate] nvarchar(100))", , mGlob.adExecuteNoRecords)

                            ' This tblDomains has the same single column as the DomainList
                            ' version.
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblDomains]       ([Domain Name] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            ' Unlike the DomainList tblServers, this version has no [Server Type]
                            ' column.
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblServers]       ([Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , mGlob.adExecuteNoRecords)

                            ' tblShare and tblShareSecurity use unspaced names (DomainName,
                            ' ServerName, ShareName). The Domains and Resources tables use spaced
                            ' names such as [Share Name], so queries cannot move between them
                            ' unchanged.
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblShare]               (DomainName nvarchar(255),ServerName nvarchar(255), [ShareName] nvarchar(255), [ShareType] nvarchar(30), Comment nvarchar(max), Path nvarchar(max), [MaximumUses] nvarchar(15))", , mGlob.adExecuteNoRecords)
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblShareSecurity]       (DomainName nvarchar(255),ServerName nvarchar(255), [SecShareName] nvarchar(255), [UserName] nvarchar(255), [Security] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblPrinter]          (DomainName nvarchar(255),  ServerName nvarchar(255),  PrinterName nvarchar(255), ShareName nvarchar(255), PortName nvarchar(255),  DriverName nvarchar(255), Comment nvarchar(255))", , mGlob.adExecuteNoRecords)

                            ' Several folder reports below come in pairs: a property table with
                            ' host, share, sub-folder, path and owner, and a matching security
                            ' table. The hyphens in these table names make the brackets mandatory.
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblUserGroups-Folders]            ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            ' Compared with tblFolderSecurity in Resources, this table adds
                            ' [Access Type], [SID], [Account Type] and [Member of]. [Member of] is
                            ' nvarchar(max).
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblUserGroups-FolderSecurity]     ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Access Type] nvarchar(255),[SID] nvarchar(255),[Account Type] nvarchar(255),[Member of] nvarchar(max))", , mGlob.adExecuteNoRecords)

                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblFolders-UserGroups]([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblFolders-UserGroups-FolderSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Access Type] nvarchar(255),[SID] nvarchar(255),[Account Type] nvarchar(255),[Member of] nvarchar(max))", , mGlob.adExecuteNoRecords)

                            ' Column order differs from the Filter-group version of this table:
                            ' ReportID comes after [Include subFolders] here but second there.
                            ' Inserts that list no columns must follow the layout of the resource
                            ' in use.
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblSharedFoldersList] ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] int, [Include subFolders] bit, ReportID nvarchar(50),[DomainName] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            ' As in tblSharedFoldersList above, ReportID is the last column here,
                            ' while the Filter-group tblAccountsList has it second.
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblAccountsList]        ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Account Name] nvarchar(255), ReportID nvarchar(50))", , mGlob.adExecuteNoRecords)

                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblFolders-Users-FolderPermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            ' The column [Type(Inherited & Explicit)] has no space before the
                            ' parenthesis. The effective-permission tables below spell it [Type
                            ' (Inherited & Explicit)] with a space, and queries must match each
                            ' spelling exactly.
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblFolders-User-FolderPermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type(Inherited & Explicit)] nvarchar(max))", , mGlob.adExecuteNoRecords)

                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblFolders-Specific-EffectivePermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            ' The effective-permission security tables use [User/Group Name] and
                            ' [Effective Permissions] (nvarchar(max)) in place of [User Name] and
                            ' [Security].
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblFolders-Specific-EffectivePermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User/Group Name] nvarchar(255), [Effective Permissions] nvarchar(max), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type (Inherited & Explicit)] nvarchar(max))", , mGlob.adExecuteNoRecords)

                            ' The file variants replace [Sub-Folders] with [Folder/File Name] and
                            ' [Folder/File Type], with the type limited to 35 characters.
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblFiles-Specific-EffectivePermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255),[Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblFiles-Specific-EffectivePermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255),[User/Group Name] nvarchar(255), [Effective Permissions] nvarchar(max),[Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type (Inherited & Explicit)] nvarchar(max))", , mGlob.adExecuteNoRecords)

                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblFolders-Users-EffectivePermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblFolders-User-EffectivePermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User/Group Name] nvarchar(255), [Effective Permissions] nvarchar(max), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type (Inherited & Explicit)] nvarchar(max))", , mGlob.adExecuteNoRecords)

                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblFiles-Users-EffectivePermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255),[Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblFiles-User-EffectivePermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255),[User/Group Name] nvarchar(255), [Effective Permissions] nvarchar(max),[Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type (Inherited & Explicit)] nvarchar(max))", , mGlob.adExecuteNoRecords)
                            ' tblServers1 uses the narrow 25, 65 and 15 widths of the Domains
                            ' tblServers. The tblServers created above in this set has only two
                            ' columns at 255.
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblServers1]       ([Domain Name] nvarchar(25), [Host Name] nvarchar(65), [Server Type] nvarchar(15))", , mGlob.adExecuteNoRecords)
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblFolderPermReportLevelOptions] ([TaskName] nvarchar(255), ReportID nvarchar(50), [Hide Identical Permissions] nvarchar(3),[Include Membership] nvarchar(3),[Include SID] nvarchar(3))", , mGlob.adExecuteNoRecords)
                            ' Here [SNo] is Int, so these rows sort numerically, unlike the text
                            ' [SNo] in the Resources tblFiles.
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblUserGroups-Files]        ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255), [Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255), [SNo] Int)", , mGlob.adExecuteNoRecords)
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblUserGroups-FileSecurity] ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255), [User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Access Type] nvarchar(255),[SID] nvarchar(255),[Account Type] nvarchar(255),[Member of] nvarchar(max))", , mGlob.adExecuteNoRecords)

                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblFiles-UserGroups]        ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255), [Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255), [SNo] Int)", , mGlob.adExecuteNoRecords)
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblFiles-UserGroups-FileSecurity] ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255), [User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Access Type] nvarchar(255),[SID] nvarchar(255),[Account Type] nvarchar(255),[Member of] nvarchar(max))", , mGlob.adExecuteNoRecords)
                            ' tblDomains1 limits domain names to 25 characters, against 255 in
                            ' tblDomains above.
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblDomains1]       ([Domain Name] nvarchar(25))", , mGlob.adExecuteNoRecords)
                            ' This variant has no TaskName column, unlike the Filter,
                            ' TempScheduleInfo and Power Search versions. Queries that filter by
                            ' TaskName only work on those.
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblReportHostInputSettings] ([Domain Name] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] int, [Profile Name] nvarchar(150), [Profile Type] Int)", , mGlob.adExecuteNoRecords)
                            'Profile name Column added into the below tables.
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Int,[ProfileName] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            ' Int and Integer are the same T-SQL type, so this table matches the
                            ' Domains and Resources versions column for column.
                            lCon_DBConnection.Execute("Create Table  [" & lStr_TableRes & "tblProfileComputerList] ([Profile Name] nvarchar(150), [Profile Type] Int, [Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , mGlob.adExecuteNoRecords)
                        End If
                    ' Power Search reaches this point whether or not it passed through
                    ' CreateMissingTables in the early block, because that group never leaves
                    ' early.
                    Case "Power Search" 'Power search information Tables
                        If ResourceTableExists(lCon_DBConnection, lStr_TableRes) = False Then
                            ' These two tables use the same column order as the Reports versions,
                            ' with ReportID after [Include subFolders] and after [Account Name].
                            lCon_DBConnection.Execute("Create Table [" & lStr_TableRes & "tblSharedFoldersList] ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Int, [Include subFolders] bit, ReportID nvarchar(50),[DomainName] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            lCon_DBConnection.Execute("Create Table [" & lStr_TableRes & "tblAccountsList]        ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Account Name] nvarchar(255), ReportID nvarchar(50))", , mGlob.adExecuteNoRecords)
                            ' The Power Search option columns are [Include Files] and [Show Exact
                            ' Permissions], not [Include Membership] and [Include SID] as in the
                            ' other resources.
                            lCon_DBConnection.Execute("Create Table [" & lStr_TableRes & "tblFolderPermReportLevelOptions] ([TaskName] nvarchar(255), ReportID nvarchar(50), [Hide Identical Permissions] nvarchar(3),[Include Files] nvarchar(3),[Show Exact Permissions] nvarchar(3))", , mGlob.adExecuteNoRecords)
                            ' Here TaskName is the first column, ahead of [Domain Name].
                            lCon_DBConnection.Execute("Create table [" & lStr_TableRes & "tblReportHostInputSettings] ([TaskName] nvarchar(255),[Domain Name] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] Integer, [Profile Name] nvarchar(150), [Profile Type] Integer)", , mGlob.adExecuteNoRecords)
                            lCon_DBConnection.Execute("Create Table [" & lStr_TableRes & "tblHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Integer,[ProfileName] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            ' Power Search status and error rows carry TaskName first. The Reports
                            ' version of tblStatus has no TaskName column.
                            lCon_DBConnection.Execute("Create Table [" & lStr_TableRes & "tblStatus] ([TaskName] nvarchar(255),Src nvarchar(255), ReportName nvarchar(255), ReportStatus nvarchar(2), [Folder Path] nvarchar(max),[CurrentWindowHandle] nvarchar(255),[ReportDate] nvarchar(100))", , mGlob.adExecuteNoRecords)
                            ' Each error row records the task, source, report name, an int error
                            ' number, the item name and a message of unlimited length.
                            lCon_DBConnection.Execute("Create Table [" & lStr_TableRes & "tblError]  ([TaskName] nvarchar(255),Src nvarchar(255), ReportName nvarchar(255), ErrorNumber int, ErrorItemName nvarchar(255), ErrorMessage nvarchar(max))", , mGlob.adExecuteNoRecords)
                            ' This table and the three permission tables after it store selected
                            ' names per TaskName. The permission tables add a five-character
                            ' [Type] column.
                            lCon_DBConnection.Execute("Create Table [" & lStr_TableRes & "tblSelectedAceTypes]    ([TaskName] nvarchar(255), [Name] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            lCon_DBConnection.Execute("Create Table [" & lStr_TableRes & "tblSelectedCommonPermissions]    ([TaskName] nvarchar(255), [Name] nvarchar(255),[Type] nvarchar(5))", , mGlob.adExecuteNoRecords)
                            lCon_DBConnection.Execute("Create Table [" & lStr_TableRes & "tblSelectedBasicPermissions]    ([TaskName] nvarchar(255), [Name] nvarchar(255),[Type] nvarchar(5))", , mGlob.adExecuteNoRecords)
                            lCon_DBConnection.Execute("Create Table [" & lStr_TableRes & "tblSelectedAdvancedPermissions]    ([TaskName] nvarchar(255), [Name] nvarchar(255),[Type] nvarchar(5))", , mGlob.adExecuteNoRecords)
                            lCon_DBConnection.Execute("Create Table [" & lStr_TableRes & "tblFolders-PowerSearch-Property] ([TaskName] nvarchar(255),[Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255))", , mGlob.adExecuteNoRecords)
                            ' Compared with the audit security table below, this one splits
                            ' permissions into [Permissions], [Extra Permissions], [Special
                            ' Permissions] and [Special Extra Permissions]. The audit table has
                            ' only [Permissions] and [Additional Permissions].
                            lCon_DBConnection.Execute("Create Table [" & lStr_TableRes & "tblFolders-PowerSearch-Security]([TaskName] nvarchar(255),[Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255),[User/Group Name] nvarchar(255),[Access Control Type] nvarchar(25) ,[Permissions] nvarchar(max),[Extra Permissions] nvarchar(max),[Special Permissions] nvarchar(max),[Special Extra Permissions] nvarchar(max), [Inherited] nvarchar(6),[SID] nvarchar(255),[Object Type] nvarchar(10))", , mGlob.adExecuteNoRecords)
                            ' Each task stores two domain and server pairs, a DC pair and a Wk
                            ' pair, each with its own integer option.
                            lCon_DBConnection.Execute("Create Table [" & lStr_TableRes & "tblAccountEnumerationInfo]([TaskName] nvarchar(255),[DCDomainName] nvarchar(255), [DCServerName] nvarchar(255),[DCOption] Integer,[WkDomainName] nvarchar(255), [WkServerName] nvarchar(255),[WkOption] Integer)", , mGlob.adExecuteNoRecords)
                        End If
                        ' These five tables sit outside the ResourceTableExists guard. They are
                        ' added to a Power Search database on any call where they are absent,
                        ' including one whose main set already exists. Power Search reaches here
                        ' after CreateMissingTables has run in the early block.
                        If ObjectExists(lCon_DBConnection, lStr_TableRes & "tblSearchReports") = False Then
                            ' [User], [LocalGroup], [GlobalGroup] and [Type] are five-character
                            ' text flags. [Inheritance Mode] is an integer.
                            lCon_DBConnection.Execute("Create Table [" & lStr_TableRes & "tblSearchReports]    ([TaskName] nvarchar(255), [Description] nvarchar(255),[Type] nvarchar(5),[Inheritance Mode] Integer,[UserProfile] nvarchar(255),[User] nvarchar(5),[LocalGroup] nvarchar(5),[GlobalGroup] nvarchar(5),[ReportType] nvarchar(10),[IsBasic] nvarchar(10))", , mGlob.adExecuteNoRecords)
                        End If
                        If ObjectExists(lCon_DBConnection, lStr_TableRes & "tblSelectedAuditTypes") = False Then
                            ' Each check below tests a single table by its full prefixed name
                            ' through ObjectExists, so only the absent ones are created.
                            lCon_DBConnection.Execute("Create Table [" & lStr_TableRes & "tblSelectedAuditTypes]    ([TaskName] nvarchar(255), [Name] nvarchar(255))", , mGlob.adExecuteNoRecords)
                        End If
                        If ObjectExists(lCon_DBConnection, lStr_TableRes & "tblAuditSelectedPermissions") = False Then
                            lCon_DBConnection.Execute("Create Table [" & lStr_TableRes & "tblAuditSelectedPermissions]    ([TaskName] nvarchar(255), [Name] nvarchar(255),[Type] nvarchar(5))", , mGlob.adExecuteNoRecords)
                        End If
                        If ObjectExists(lCon_DBConnection, lStr_TableRes & "tblFolders-AuditPowerSearch-Property") = False Then
                            lCon_DBConnection.Execute("Create Table [" & lStr_TableRes & "tblFolders-AuditPowerSearch-Property] ([TaskName] nvarchar(255),[Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255))", , mGlob.adExecuteNoRecords)
                        End If
                        If ObjectExists(lCon_DBConnection, lStr_TableRes & "tblFolders-AuditPowerSearch-Security") = False Then
                            ' This audit table matches tblFolders-PowerSearch-Security up to
                            ' [Access Control Type]. After that it has [Permissions] and
                            ' [Additional Permissions] in place of the three further permission
                            ' columns.
                            lCon_DBConnection.Execute("Create Table [" & lStr_TableRes & "tblFolders-AuditPowerSearch-Security]([TaskName] nvarchar(255),[Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255),[User/Group Name] nvarchar(255),[Access Control Type] nvarchar(25) ,[Permissions] nvarchar(max),[Additional Permissions] nvarchar(max), [Inherited] nvarchar(6),[SID] nvarchar(255),[Object Type] nvarchar(10))", , mGlob.adExecuteNoRecords)
                        End If
                End Select
            End If
            ' Reached on every path past the early exits, including when the open failed and
            ' nothing was created.
            CloseDBConnectionEx(lCon_DBConnection)
            ' The return value here is the False set before the second open, whatever was created.
            Exit Function
        Catch exp As Exception
            ' In a VB.NET Catch block the Err object reflects the caught exception, so its number
            ' and description go to the log. The return value is False.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CheckSQLDBTables")
            ' An exception raised in the early block can arrive while the return value still holds
            ' True from the existence check, so it is reset here.
            CheckSQLDBTables = False
            ' The exception may come while the default connection is open in the early block or
            ' while the second connection is open, so both are passed to CloseDBConnectionEx.
            CloseDBConnectionEx(lCon_DefDBConnection)
            CloseDBConnectionEx(lCon_DBConnection)
            Exit Function
        End Try
    End Function
End Class
