Imports System.IO
Imports System.Diagnostics.FileVersionInfo
Imports NTFSAuditorCommon
Imports App.SystemReport

Partial Public Class DataHandler

    ''' <summary>
    ''' Makes sure the database for a resource type exists and holds the tables that type needs,
    ''' every name prefixed with strTimeStampedName. Errors are logged and not rethrown, so the
    ''' caller learns of a failure only through the returned flag.
    ''' </summary>
    Public Function CheckScheduleSQLDB(ByVal AStr_Resource As String, ByVal strTimeStampedName As String) As Boolean

        ' Starts False and is the value returned. It first records whether the database already
        ' exists. After the creation step it is reassigned to record whether the database exists
        ' at all, whether it was already there or was just created.
        Dim bCheckSQLExistence As Boolean
        Dim bSQLDBCreated As Boolean
        ' NewObj is a late-bound Object, so Close and the other calls made on it are resolved at
        ' run time. It carries the connection for the settings path only.
        Dim NewObj As Object
        ' Starts as Nothing so that the close after the table step and the Catch block can pass it
        ' even when no open was attempted.
        Dim objADOConn As Object = Nothing
        ' Starts True and is cleared to False once the database is known to exist, either already
        ' or after a successful create. False is the signal that table creation may go ahead.
        bSQLDBCreated = True
        ' Cleared for the same reason as objADOConn: the Catch block closes it whether or not the
        ' settings path ever opened it.
        NewObj = Nothing
        Dim strDBName As String

        ' Every step, early returns included, runs inside this Try. Any exception from the helpers
        ' or from Execute therefore ends in the Catch block and makes the function return False.
        Try

            'If DB for the computer name doesn't exist then create it.
            'Check with SQL server if the SQL database exists
            If AStr_Resource = "." Then
                ' A "." resource is replaced by the global GStr_Resource, so both the database
                ' name and the Select statements below use that value.
                AStr_Resource = GStr_Resource
            End If
            ' The name is derived after "." has been replaced, so a "." resource and the value of
            ' GStr_Resource map to the same database.
            strDBName = SingleSQLDbName(AStr_Resource)

            'Check if the name is valid
            If String.IsNullOrEmpty(strDBName) = True Then
                ' No server call is made for an empty name; the flag is still at its default of
                ' False here.
                Return bCheckSQLExistence
            End If

            ' This result decides the path. True sends settings-type resources to the
            ' check-and-seed branch and skips creation. False leads to CreateSQLDatabase below.
            bCheckSQLExistence = DatabaseHelpers.CheckSQLExistence(strDBName)
            ' Only the seven listed resources have work here. Every other resource, such as
            ' "Domains" or "Reports", goes straight on to the creation step.
            Select Case AStr_Resource
                ' For these settings-type resources, an existing database only goes through the
                ' new-table check. The five types in the inner Select are then seeded and return
                ' early, so they never reach the creation block below.
                Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule", "DomainList", "ServerList"
                    ' When the database is missing this branch is skipped. A freshly created
                    ' settings database then gets neither CheckScheduleNewTables nor
                    ' SeedDefaultSettings in this call; it reaches the empty settings arm further
                    ' down and the function returns True.
                    If bCheckSQLExistence = True Then
                        ' On success OpenDBConnectionEx fills NewObj by reference. That connection
                        ' is the one used for seeding and closed below.
                        If mGlob.OpenDBConnectionEx(NewObj, strDBName) = False Then
                            ' If the connection cannot be opened, nothing is checked or seeded and
                            ' the existence flag is returned as it stands.
                            Return bCheckSQLExistence
                        End If
                        ' Runs for all seven resources before any seeding. It is given the
                        ' database name and the prefix, not NewObj.
                        CheckScheduleNewTables(strDBName, AStr_Resource, strTimeStampedName)

                        ' A second Select on the same value splits the seven types. DomainList and
                        ' ServerList match no case here and continue to the close below.
                        Select Case AStr_Resource
                            Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule"
                                ' The outer If already guarantees this is True, so the five listed
                                ' types always seed and return at this point.
                                If bCheckSQLExistence = True Then
                                    ' Seeding uses the connection opened above. If it throws,
                                    ' NewObj stays open until the Catch block closes it.
                                    SeedDefaultSettings(NewObj)
                                    ' Closed directly through the object rather than through
                                    ' CloseDBConnectionEx, and then cleared before the early
                                    ' return.
                                    NewObj.Close()
                                    NewObj = Nothing
                                    ' Returns True. For these five types the result comes from the
                                    ' existence check, not from any creation step.
                                    Return bCheckSQLExistence
                                End If
                        End Select
                        ' Only DomainList and ServerList reach this close. Because their database
                        ' exists, they then open a second connection below, take an empty arm and
                        ' get no tables.
                        mGlob.CloseDBConnectionEx(NewObj)
                    End If
            End Select

            ' Reached by every resource not returned early above, including DomainList and
            ' ServerList when their database exists.
            If bCheckSQLExistence = False Then
                ' When the create call returns False, bSQLDBCreated keeps its True value. Below,
                ' that becomes a False result and table creation is skipped.
                If DatabaseHelpers.CreateSQLDatabase(strDBName) = True Then
                    ' False here means the database is now usable.
                    bSQLDBCreated = False
                End If
            End If

            ' An existing database clears the flag as well, so table creation runs for existing
            ' and new databases alike.
            If bCheckSQLExistence = True Then
                bSQLDBCreated = False
            End If
            ' Worked cases: database exists gives flag False and result True; database missing and
            ' created gives False and True; database missing and creation fails keeps True and
            ' returns False. The result reports whether the database is there, not whether its
            ' tables were made, so a failed open below still returns True.
            bCheckSQLExistence = Not bSQLDBCreated

            ' Tables are created only when the connection opens; otherwise control falls through
            ' to the close call with nothing created.
            If bSQLDBCreated = False AndAlso mGlob.OpenDBConnectionEx(objADOConn, strDBName) = True Then
                ' The arm is chosen by the resource after "." substitution. Every table name
                ' carries the prefix and is checked separately, so one database can hold several
                ' prefixed sets side by side.
                Select Case AStr_Resource
                    ' These resources create no tables on this path, and any resource value not
                    ' listed in this Select is passed over the same way.
                    Case "DomainList", "ServerList"

                    ' The five settings types reach this arm only when their database was just
                    ' created. They then finish with a True result and no tables from this
                    ' function.
                    Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule"

                    ' TempScheduleInfo gets its database created or confirmed, but no tables from
                    ' this function.
                    Case "TempScheduleInfo"

                    ' Domains and Resources first get the shared default tables and then their
                    ' own; the Reports arm does not call MakeDefaultScheduleSQLTables.
                    Case "Domains"
                        ' Called on the same open connection as the Domains tables that follow,
                        ' with the database name passed as well.
                        MakeDefaultScheduleSQLTables(objADOConn, strDBName, strTimeStampedName)

                        ' Each table is created only when ObjectExists reports it missing, so a
                        ' rerun with the same prefix skips what exists and adds the rest. Tables
                        ' are created one at a time, so any made before a failure stay in place.
                        If ObjectExists(objADOConn, strTimeStampedName & "tblDomainSummary") = False Then
                            ' adExecuteNoRecords tells Execute that
                            ' the command returns no rows. The brackets are needed because the
                            ' prefix is part of the identifier and some names contain hyphens.
                            objADOConn.Execute("Create Table   [" & strTimeStampedName & "tblDomainSummary] ([Domain Name] nvarchar(255), [Host Name] nvarchar(255), [Attribute] nvarchar(255))", , mGlob.adExecuteNoRecords)
                        End If
                        ' The host list repeats [Domain Name] and [Host Name] from
                        ' tblDomainSummary, both 255 characters wide.
                        If ObjectExists(objADOConn, strTimeStampedName & "tblDomainSummaryHostsList") = False Then
                            objADOConn.Execute("Create Table   [" & strTimeStampedName & "tblDomainSummaryHostsList] ([Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , mGlob.adExecuteNoRecords)
                        End If
                        If ObjectExists(objADOConn, strTimeStampedName & "tblServers") = False Then
                            ' This tblServers allows only 25, 65 and 15 characters, unlike the
                            ' 255-character tblServers in the Reports arm, so longer domain or
                            ' host names do not fit.
                            objADOConn.Execute("Create Table  [" & strTimeStampedName & "tblServers]([Domain Name] nvarchar(25), [Host Name] nvarchar(65), [Server Type] nvarchar(15))", , mGlob.adExecuteNoRecords)
                        End If
                        ' The Domains tblDisk begins with [Domain Name] and then has the Resources
                        ' columns. Comment and Path are nvarchar(max), so they have no length cap.
                        If ObjectExists(objADOConn, strTimeStampedName & "tblDisk") = False Then
                            objADOConn.Execute("Create Table   [" & strTimeStampedName & "tblDisk]([Domain Name] nvarchar(255),[Host Name] nvarchar(255), [Share Name] nvarchar(255), [Share Type] nvarchar(30), Comment nvarchar(max), Provider nvarchar(255), Path nvarchar(max), [Current Uses] nvarchar(15), [Maximum Uses] nvarchar(15))", , mGlob.adExecuteNoRecords)
                        End If
                        If ObjectExists(objADOConn, strTimeStampedName & "tblDiskSecurity") = False Then
                            ' In this security table the host column is named [Server Name], not
                            ' [Host Name] as in tblDisk, so code that relates the two tables must
                            ' map the names.
                            objADOConn.Execute("Create Table  [" & strTimeStampedName & "tblDiskSecurity]([Domain Name] nvarchar(255),[Server Name] nvarchar(255), [SecShareName] nvarchar(255), [User Name] nvarchar(255), [Security] nvarchar(255))", , mGlob.adExecuteNoRecords)
                        End If
                        If ObjectExists(objADOConn, strTimeStampedName & "tblOther") = False Then
                            ' [Source Type] and [Maximum Uses] allow 100 characters here, while
                            ' tblDisk keeps [Maximum Uses] at 15. Both are text columns, so counts
                            ' are stored as strings.
                            objADOConn.Execute("Create Table  [" & strTimeStampedName & "tblOther]([Domain Name] nvarchar(255),[Host Name] nvarchar(255), [Resource Name] nvarchar(255), [Source Type] nvarchar(100), [Maximum Uses] nvarchar(100), Path nvarchar(max))", , mGlob.adExecuteNoRecords)
                        End If
                        ' tblProfileComputerList is defined with the same columns in the Domains,
                        ' Resources and Reports arms; keep the three definitions in step.
                        If ObjectExists(objADOConn, strTimeStampedName & "tblProfileComputerList") = False Then
                            objADOConn.Execute("Create Table   [" & strTimeStampedName & "tblProfileComputerList] ([Profile Name] nvarchar(150), [Profile Type] Integer, [Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , mGlob.adExecuteNoRecords)
                        End If

                    ' Both resource names take this arm and produce the same table set.
                    Case "Resources", "Shares and Resources"
                        ' The shared default tables come first, as in Domains. Each table below
                        ' then depends only on its own ObjectExists check.
                        MakeDefaultScheduleSQLTables(objADOConn, strDBName, strTimeStampedName)

                        If ObjectExists(objADOConn, strTimeStampedName & "tblDisk") = False Then
                            ' This tblDisk has no [Domain Name] column, unlike the Domains layout.
                            ' The same base table name carries different columns per resource
                            ' type, so inserts must follow the layout of the arm that created the
                            ' table. tblDiskSecurity and tblOther below differ from their Domains
                            ' versions in the same way.
                            objADOConn.Execute("Create Table  [" & strTimeStampedName & "tblDisk]     ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Share Type] nvarchar(30), Comment nvarchar(max), Provider nvarchar(255), Path nvarchar(max), [Current Uses] nvarchar(15), [Maximum Uses] nvarchar(15))", , mGlob.adExecuteNoRecords)
                        End If

                        ' Same columns as the Domains tblDiskSecurity minus the leading domain
                        ' column. It is keyed by [Host Name] here rather than [Server Name].
                        If ObjectExists(objADOConn, strTimeStampedName & "tblDiskSecurity") = False Then
                            objADOConn.Execute("Create Table  [" & strTimeStampedName & "tblDiskSecurity]       ([Host Name] nvarchar(255), [SecShareName] nvarchar(255), [User Name] nvarchar(255), [Security] nvarchar(255))", , mGlob.adExecuteNoRecords)
                        End If
                        If ObjectExists(objADOConn, strTimeStampedName & "tblOther") = False Then
                            objADOConn.Execute("Create Table  [" & strTimeStampedName & "tblOther]              ([Host Name] nvarchar(255), [Resource Name] nvarchar(255), [Source Type] nvarchar(100), [Maximum Uses] nvarchar(100), Path nvarchar(max))", , mGlob.adExecuteNoRecords)
                        End If

                        If ObjectExists(objADOConn, strTimeStampedName & "tblPrinter") = False Then
                            ' tblPrinter also appears in the Reports arm with a different layout.
                            ' Here the names are spaced, such as [Printer Name], and there is a
                            ' Location column.
                            objADOConn.Execute("Create Table  [" & strTimeStampedName & "tblPrinter]            ([Host Name] nvarchar(255), [Printer Name] nvarchar(255), [Port Name] nvarchar(255), [Driver Name] nvarchar(255), Comment nvarchar(255), [Share Name] nvarchar(255), Location nvarchar(max))", , mGlob.adExecuteNoRecords)
                        End If

                        If ObjectExists(objADOConn, strTimeStampedName & "tblCurrent") = False Then
                            ' Counts and times are bigint here, unlike the text-typed use counts
                            ' in tblDisk. [Client] is capped at 25 characters.
                            objADOConn.Execute("Create Table  [" & strTimeStampedName & "tblCurrent]            ([Host Name] nvarchar(255), [Client] nvarchar(25), [User] nvarchar(255), [Opens] bigint, [Time] bigint, [Idle Time] bigint)", , mGlob.adExecuteNoRecords)
                        End If

                        If ObjectExists(objADOConn, strTimeStampedName & "tblOpenFiles") = False Then
                            ' [Read], [Write] and [Create] hold at most three characters each,
                            ' while [Locks] is numeric.
                            objADOConn.Execute("Create Table  [" & strTimeStampedName & "tblOpenFiles]          ([Host Name] nvarchar(255), [Open File] nvarchar(255), [Accessed By] nvarchar(255), [Locks] bigint, [Read] nvarchar(3), [Write] nvarchar(3), [Create] nvarchar(3))", , mGlob.adExecuteNoRecords)
                        End If

                        If ObjectExists(objADOConn, strTimeStampedName & "tblShares") = False Then
                            ' The columns are [Shares Name] and [Shares Path], with the plural
                            ' "Shares", unlike the [Share Name] used in the other tables.
                            objADOConn.Execute("Create Table  [" & strTimeStampedName & "tblShares]             ([Host Name] nvarchar(255), [Shares Name] nvarchar(255), [Shares Path] nvarchar(255))", , mGlob.adExecuteNoRecords)
                        End If
                        If ObjectExists(objADOConn, strTimeStampedName & "tblFolders") = False Then
                            ' [Sub-Folders] needs brackets because of its hyphen. These five
                            ' columns recur in the folder header tables of the Reports arm.
                            objADOConn.Execute("Create Table  [" & strTimeStampedName & "tblFolders]            ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , mGlob.adExecuteNoRecords)
                        End If
                        If ObjectExists(objADOConn, strTimeStampedName & "tblFolderSecurity") = False Then
                            ' [Inherited] holds at most six characters. The Sec-prefixed columns
                            ' stand where tblFolders has its share and folder columns, and the
                            ' Reports folder security tables extend this layout.
                            objADOConn.Execute("Create Table  [" & strTimeStampedName & "tblFolderSecurity]     ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255))", , mGlob.adExecuteNoRecords)
                        End If
                        If ObjectExists(objADOConn, strTimeStampedName & "tblFiles") = False Then
                            ' [SNo] is nvarchar(10) here but Int in tblUserGroups-Files and
                            ' tblFiles-UserGroups. Sorting on this column is therefore textual, so
                            ' "10" comes before "9".
                            objADOConn.Execute("Create Table  [" & strTimeStampedName & "tblFiles]        ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255), [Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255), [SNo] nvarchar(10) )", , mGlob.adExecuteNoRecords)
                        End If
                        If ObjectExists(objADOConn, strTimeStampedName & "tblFileSecurity") = False Then
                            ' Same layout as tblFolderSecurity, with the folder columns renamed
                            ' [SecFolder/FileName] and [SecFolder/FilePath]. The slash is why the
                            ' brackets are needed.
                            objADOConn.Execute("Create Table  [" & strTimeStampedName & "tblFileSecurity] ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255), [User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255))", , mGlob.adExecuteNoRecords)
                        End If
                        If ObjectExists(objADOConn, strTimeStampedName & "tblProfileComputerList") = False Then
                            ' As with every table here, the first arm to create a name under a
                            ' given prefix fixes its layout. A later arm that finds the name
                            ' existing leaves it unchanged.
                            objADOConn.Execute("Create Table  [" & strTimeStampedName & "tblProfileComputerList] ([Profile Name] nvarchar(150), [Profile Type] Integer, [Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , mGlob.adExecuteNoRecords)
                        End If
                    ' EvalSettings, like TempScheduleInfo, gets no tables here.
                    Case "EvalSettings"

                    ' Most tables in this arm come in header and security pairs. Each member of a
                    ' pair is checked and created on its own, so after an exception one can exist
                    ' without the other, and a rerun adds the missing one.
                    Case "Reports"

                        If ObjectExists(objADOConn, strTimeStampedName & "tblDomainMaster") = False Then
                            ' This arm mostly uses joined column names such as DomainName and
                            ' ServerName, so queries written for the spaced names of the other
                            ' arms do not carry over. [ErrorNumber] is bigint.
                            objADOConn.Execute("Create Table  [" & strTimeStampedName & "tblDomainMaster] (DomainName nvarchar(255),ServerName   nvarchar(255),ServerType nvarchar(255),OSType nvarchar(255), [ErrorNumber] bigint)", , mGlob.adExecuteNoRecords)
                        End If
                        If ObjectExists(objADOConn, strTimeStampedName & "tblOSDetails") = False Then
                            ' SPack and BNumber are text columns, so their values are stored and
                            ' compared as strings.
                            objADOConn.Execute("Create Table  [" & strTimeStampedName & "tblOSDetails] ( DomainName nvarchar(255),ServerName nvarchar(255), SPack nvarchar(255),BNumber nvarchar(255) )", , mGlob.adExecuteNoRecords)
                        End If
                        If ObjectExists(objADOConn, strTimeStampedName & "tblReportConfig") = False Then
                            ' Rows carry TaskName and ReportID, and ReportID is limited to 50
                            ' characters, as it is in tblSharedFoldersList, tblAccountsList and
                            ' tblFolderPermReportLevelOptions.
                            objADOConn.Execute("Create Table  [" & strTimeStampedName & "tblReportConfig] (TaskName nvarchar(255), ReportID nvarchar(50), Name nvarchar(255), Detail nvarchar(255), Detail1 nvarchar(255), [AccountName] nvarchar(255))", , mGlob.adExecuteNoRecords)
                        End If

                        If ObjectExists(objADOConn, strTimeStampedName & "tblStatus") = False Then
                            ' ReportStatus holds at most two characters. [ReportDate] is text, so
                            ' its values sort as strings.
                            objADOConn.Execute("Create Table  [" & strTimeStampedName & "tblStatus] (Src nvarchar(255), ReportName nvarchar(255), ReportStatus nvarchar(2), [Folder Path] nvarchar(max),[CurrentWindowHandle] nvarchar(255),[ReportDate] nvarchar(100))", , mGlob.adExecuteNoRecords)
                        End If

                        If ObjectExists(objADOConn, strTimeStampedName & "tblDomains") = False Then
                            ' A single 255-character column, which tblDomains1 further down
                            ' narrows to 25.
                            objADOConn.Execute("Create Table  [" & strTimeStampedName & "tblDomains]       ([Domain Name] nvarchar(255))", , mGlob.adExecuteNoRecords)
                        End If
                        If ObjectExists(objADOConn, strTimeStampedName & "tblServers") = False Then
                            ' This tblServers has no [Server Type] column. The narrow three-column
                            ' layout from the Domains arm is kept as tblServers1 below.
                            objADOConn.Execute("Create Table  [" & strTimeStampedName & "tblServers]       ([Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , mGlob.adExecuteNoRecords)
                        End If

                        If ObjectExists(objADOConn, strTimeStampedName & "tblShare") = False Then
                            ' Named tblShare rather than tblDisk, with joined column names and no
                            ' Provider or [Current Uses] column.
                            objADOConn.Execute("Create Table  [" & strTimeStampedName & "tblShare]([DomainName] nvarchar(255),[ServerName] nvarchar(255), [ShareName] nvarchar(255), [ShareType] nvarchar(30), Comment nvarchar(max), Path nvarchar(max), [MaximumUses] nvarchar(15))", , mGlob.adExecuteNoRecords)
                        End If

                        If ObjectExists(objADOConn, strTimeStampedName & "tblShareSecurity") = False Then
                            ' Holds the same data as the Domains tblDiskSecurity, but with the
                            ' joined names DomainName, ServerName and UserName.
                            objADOConn.Execute("Create Table  [" & strTimeStampedName & "tblShareSecurity]       (DomainName nvarchar(255),ServerName nvarchar(255), [SecShareName] nvarchar(255), [UserName] nvarchar(255), [Security] nvarchar(255))", , mGlob.adExecuteNoRecords)

                        End If

                        If ObjectExists(objADOConn, strTimeStampedName & "tblPrinter") = False Then
                            ' Unlike the Resources tblPrinter, this adds DomainName and
                            ' ServerName, drops Location and orders its columns differently, so
                            ' inserts must name their columns.
                            objADOConn.Execute("Create Table  [" & strTimeStampedName & "tblPrinter]          (DomainName nvarchar(255),  ServerName nvarchar(255),  PrinterName nvarchar(255), ShareName nvarchar(255), PortName nvarchar(255),  DriverName nvarchar(255), Comment nvarchar(255))", , mGlob.adExecuteNoRecords)
                        End If

                        If ObjectExists(objADOConn, strTimeStampedName & "tblUserGroups-Folders") = False Then
                            ' A folder header with the same five columns as tblFolders. Its
                            ' partner by name is tblUserGroups-FolderSecurity.
                            objADOConn.Execute("Create Table  [" & strTimeStampedName & "tblUserGroups-Folders]            ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , mGlob.adExecuteNoRecords)
                        End If

                        If ObjectExists(objADOConn, strTimeStampedName & "tblUserGroups-FolderSecurity") = False Then
                            ' After the eight tblFolderSecurity columns it adds [Access Type],
                            ' [SID], [Account Type] and [Member of]. [Member of] is nvarchar(max).
                            objADOConn.Execute("Create Table  [" & strTimeStampedName & "tblUserGroups-FolderSecurity]     ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Access Type] nvarchar(255),[SID] nvarchar(255),[Account Type] nvarchar(255),[Member of] nvarchar(max))", , mGlob.adExecuteNoRecords)
                        End If

                        If ObjectExists(objADOConn, strTimeStampedName & "tblFolders-UserGroups") = False Then
                            ' Same five columns as tblUserGroups-Folders. The two names differ
                            ' only in word order, so callers must use the exact one.
                            objADOConn.Execute("Create Table  [" & strTimeStampedName & "tblFolders-UserGroups]([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , mGlob.adExecuteNoRecords)
                        End If

                        If ObjectExists(objADOConn, strTimeStampedName & "tblFolders-UserGroups-FolderSecurity") = False Then
                            ' Its layout is identical to tblUserGroups-FolderSecurity.
                            objADOConn.Execute("Create Table  [" & strTimeStampedName & "tblFolders-UserGroups-FolderSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Access Type] nvarchar(255),[SID] nvarchar(255),[Account Type] nvarchar(255),[Member of] nvarchar(max))", , mGlob.adExecuteNoRecords)
                        End If

                        If ObjectExists(objADOConn, strTimeStampedName & "tblSharedFoldersList") = False Then
                            ' [Folder Level] is an int and [Include subFolders] a bit, which SQL
                            ' Server stores as 0 or 1.
                            objADOConn.Execute("Create Table  [" & strTimeStampedName & "tblSharedFoldersList] ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] int, [Include subFolders] bit, ReportID nvarchar(50),[DomainName] nvarchar(255))", , mGlob.adExecuteNoRecords)
                        End If

                        If ObjectExists(objADOConn, strTimeStampedName & "tblAccountsList") = False Then
                            ' One row per account name, tagged with TaskName, ServerName and
                            ' ReportID.
                            objADOConn.Execute("Create Table  [" & strTimeStampedName & "tblAccountsList]        ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Account Name] nvarchar(255), ReportID nvarchar(50))", , mGlob.adExecuteNoRecords)
                        End If

                        If ObjectExists(objADOConn, strTimeStampedName & "tblFolders-Users-FolderPermissions") = False Then
                            objADOConn.Execute("Create Table  [" & strTimeStampedName & "tblFolders-Users-FolderPermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , mGlob.adExecuteNoRecords)
                        End If

                        ' The header table is named "Users" and its security table "User". Code
                        ' that refers to these tables must use exactly these spellings.
                        If ObjectExists(objADOConn, strTimeStampedName & "tblFolders-User-FolderPermissionsSecurity") = False Then
                            ' The four account columns are replaced by one [Type(Inherited &
                            ' Explicit)] column with no space before the parenthesis. The
                            ' effective-permissions tables below spell it with a space.
                            objADOConn.Execute("Create Table  [" & strTimeStampedName & "tblFolders-User-FolderPermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type(Inherited & Explicit)] nvarchar(max))", , mGlob.adExecuteNoRecords)
                        End If

                        If ObjectExists(objADOConn, strTimeStampedName & "tblFolders-Specific-EffectivePermissions") = False Then
                            ' Another header with the same five columns as tblFolders.
                            objADOConn.Execute("Create Table  [" & strTimeStampedName & "tblFolders-Specific-EffectivePermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , mGlob.adExecuteNoRecords)
                        End If

                        If ObjectExists(objADOConn, strTimeStampedName & "tblFolders-Specific-EffectivePermissionsSecurity") = False Then
                            ' [User/Group Name] and [Effective Permissions] nvarchar(max) take the
                            ' place of [User Name] and [Security].
                            objADOConn.Execute("Create Table  [" & strTimeStampedName & "tblFolders-Specific-EffectivePermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User/Group Name] nvarchar(255), [Effective Permissions] nvarchar(max), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type (Inherited & Explicit)] nvarchar(max))", , mGlob.adExecuteNoRecords)
                        End If

                        If ObjectExists(objADOConn, strTimeStampedName & "tblFiles-Specific-EffectivePermissions") = False Then
                            ' The file header layout is that of tblFiles without [SNo].
                            objADOConn.Execute("Create Table  [" & strTimeStampedName & "tblFiles-Specific-EffectivePermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255),[Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255))", , mGlob.adExecuteNoRecords)
                        End If
                        If ObjectExists(objADOConn, strTimeStampedName & "tblFiles-Specific-EffectivePermissionsSecurity") = False Then
                            ' Matches the folder effective-permissions security table, with the
                            ' file-named Sec columns.
                            objADOConn.Execute("Create Table  [" & strTimeStampedName & "tblFiles-Specific-EffectivePermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255),[User/Group Name] nvarchar(255), [Effective Permissions] nvarchar(max),[Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type (Inherited & Explicit)] nvarchar(max))", , mGlob.adExecuteNoRecords)
                        End If

                        If ObjectExists(objADOConn, strTimeStampedName & "tblFolders-Users-EffectivePermissions") = False Then
                            ' As with the folder-permissions pair, the header is named with
                            ' "Users" and its security table with "User".
                            objADOConn.Execute("Create Table  [" & strTimeStampedName & "tblFolders-Users-EffectivePermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , mGlob.adExecuteNoRecords)
                        End If
                        If ObjectExists(objADOConn, strTimeStampedName & "tblFolders-User-EffectivePermissionsSecurity") = False Then
                            objADOConn.Execute("Create Table  [" & strTimeStampedName & "tblFolders-User-EffectivePermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User/Group Name] nvarchar(255), [Effective Permissions] nvarchar(max), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type (Inherited & Explicit)] nvarchar(max))", , mGlob.adExecuteNoRecords)
                        End If

                        If ObjectExists(objADOConn, strTimeStampedName & "tblFiles-Users-EffectivePermissions") = False Then
                            ' Same columns as tblFiles-Specific-EffectivePermissions.
                            objADOConn.Execute("Create Table  [" & strTimeStampedName & "tblFiles-Users-EffectivePermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255),[Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255))", , mGlob.adExecuteNoRecords)
                        End If
                        If ObjectExists(objADOConn, strTimeStampedName & "tblFiles-User-EffectivePermissionsSecurity") = False Then
                            objADOConn.Execute("Create Table  [" & strTimeStampedName & "tblFiles-User-EffectivePermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255),[User/Group Name] nvarchar(255), [Effective Permissions] nvarchar(max),[Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type (Inherited & Explicit)] nvarchar(max))", , mGlob.adExecuteNoRecords)
                        End If

                        If ObjectExists(objADOConn, strTimeStampedName & "tblServers1") = False Then
                            objADOConn.Execute("Create Table  [" & strTimeStampedName & "tblServers1]       ([Domain Name] nvarchar(25), [Host Name] nvarchar(65), [Server Type] nvarchar(15))", , mGlob.adExecuteNoRecords)
                        End If

                        If ObjectExists(objADOConn, strTimeStampedName & "tblFolderPermReportLevelOptions") = False Then
                            ' Three options, each at most three characters, stored per TaskName
                            ' and ReportID.
                            objADOConn.Execute("Create Table  [" & strTimeStampedName & "tblFolderPermReportLevelOptions] ([TaskName] nvarchar(255), ReportID nvarchar(50), [Hide Identical Permissions] nvarchar(3),[Include Membership] nvarchar(3),[Include SID] nvarchar(3))", , mGlob.adExecuteNoRecords)
                        End If

                        If ObjectExists(objADOConn, strTimeStampedName & "tblUserGroups-Files") = False Then
                            ' The same seven columns as tblFiles in the Resources arm, except for
                            ' the type of [SNo].
                            objADOConn.Execute("Create Table  [" & strTimeStampedName & "tblUserGroups-Files]        ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255), [Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255), [SNo] Int)", , mGlob.adExecuteNoRecords)
                        End If

                        If ObjectExists(objADOConn, strTimeStampedName & "tblUserGroups-FileSecurity") = False Then
                            ' The tblUserGroups-FolderSecurity layout, with the file-named Sec
                            ' columns.
                            objADOConn.Execute("Create Table  [" & strTimeStampedName & "tblUserGroups-FileSecurity] ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255), [User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Access Type] nvarchar(255),[SID] nvarchar(255),[Account Type] nvarchar(255),[Member of] nvarchar(max))", , mGlob.adExecuteNoRecords)
                        End If

                        If ObjectExists(objADOConn, strTimeStampedName & "tblFiles-UserGroups") = False Then
                            ' Identical in layout to tblUserGroups-Files.
                            objADOConn.Execute("Create Table  [" & strTimeStampedName & "tblFiles-UserGroups]        ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255), [Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255), [SNo] Int)", , mGlob.adExecuteNoRecords)
                        End If

                        If ObjectExists(objADOConn, strTimeStampedName & "tblFiles-UserGroups-FileSecurity") = False Then
                            ' Identical in layout to tblUserGroups-FileSecurity.
                            objADOConn.Execute("Create Table  [" & strTimeStampedName & "tblFiles-UserGroups-FileSecurity] ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255), [User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Access Type] nvarchar(255),[SID] nvarchar(255),[Account Type] nvarchar(255),[Member of] nvarchar(max))", , mGlob.adExecuteNoRecords)
                        End If

                        If ObjectExists(objADOConn, strTimeStampedName & "tblDomains1") = False Then
                            ' tblDomains1 allows 25 characters per domain name, against 255 in
                            ' tblDomains above.
                            objADOConn.Execute("Create Table  [" & strTimeStampedName & "tblDomains1]       ([Domain Name] nvarchar(25))", , mGlob.adExecuteNoRecords)
                        End If

                        If ObjectExists(objADOConn, strTimeStampedName & "tblReportHostInputSettings") = False Then
                            ' [Report Name] allows 55 characters here but 50 in
                            ' tblHostsListForObjectEnum. [Host Input Option] and [Profile Type]
                            ' are int.
                            objADOConn.Execute("Create Table  [" & strTimeStampedName & "tblReportHostInputSettings] ([Domain Name] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] int, [Profile Name] nvarchar(150), [Profile Type] Int)", , mGlob.adExecuteNoRecords)
                        End If
                        If ObjectExists(objADOConn, strTimeStampedName & "tblHostsListForObjectEnum") = False Then
                            ' [ProfileName] has no space and allows 255 characters, while [Profile
                            ' Name] elsewhere allows 150.
                            objADOConn.Execute("Create Table  [" & strTimeStampedName & "tblHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Int,[ProfileName] nvarchar(255))", , mGlob.adExecuteNoRecords)
                        End If
                        If ObjectExists(objADOConn, strTimeStampedName & "tblProfileComputerList") = False Then
                            ' Int here and Integer in the other two arms name the same SQL Server
                            ' int type, so the definitions stay in step.
                            objADOConn.Execute("Create Table  [" & strTimeStampedName & "tblProfileComputerList] ([Profile Name] nvarchar(150), [Profile Type] Int, [Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , mGlob.adExecuteNoRecords)
                        End If

                    ' Power Search gets no tables here.
                    Case "Power Search"

                End Select
            End If
            ' Reached whether or not the open above succeeded.
            mGlob.CloseDBConnectionEx(objADOConn)

        Catch e As Exception
            ' Err.Number and Err.Description carry the caught exception's details. The connections
            ' are closed here too, because the closes in the Try block are skipped once an
            ' exception is thrown.
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CheckScheduleSQLDB")
            mGlob.CloseDBConnectionEx(objADOConn)
            ' NewObj is still Nothing here when the settings path was not taken.
            mGlob.CloseDBConnectionEx(NewObj)
            ' Any exception gives False, even when the database exists and only a later table
            ' failed. Tables created before the failure remain.
            bCheckSQLExistence = False
        End Try

        ' Returns True when the database was found or created, and False on an empty name, a
        ' failed create or any exception.
        Return bCheckSQLExistence
    End Function

End Class
