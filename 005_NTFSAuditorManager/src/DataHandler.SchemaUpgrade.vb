' Brings an existing Jet (.mdb) database up to the schema the current code expects for a given
' task. It creates missing tables, adds missing columns and widens text columns.
' UpgradeDatabaseSchema keeps one ADODB connection for all of its DDL. Before each change it asks
' TableExists or ColumnExists, which take the file path rather than that connection, so a second
' run skips work already done. ColumnExists decides by running a throwaway SELECT on the column
' and reading the error number it raises. When the general-task branch has to create any of three
' newer tables, old settings are moved into them before the remaining tables are checked.
Partial Public Class DataHandler


    ''' <summary>
    ''' Returns False only when the test query fails with the one error number checked in the
    ''' handler. Success, or any other failure such as a missing table or a file that cannot be
    ''' opened, returns True. Callers therefore add a column only when the table is readable and the
    ''' column is absent.
    ''' </summary>
    Private Function ColumnExists(ByVal CurrentDatabasePath As String, ByRef TableName As String, ByRef FieldName As String) As Boolean

        On Error GoTo ERRORHANDLER
        ' Both objects are declared As Object and built with CreateObject, so every ADO call on
        ' them is late-bound.
        Dim conn As Object
        Dim Rst As Object

        ' True is set first so that every exit path not handled in the handler reports the column
        ' as present.
        ColumnExists = True

        ' The empty-path shortcut applies only when BackEndDatabase is MDB; with any other value
        ' the Jet connection is still attempted with the path as given.
        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            ' Leaving here returns the default True, so with an empty MDB path callers never try
            ' to add the column.
            If Len(CurrentDatabasePath) = 0 Then Exit Function
        End If

        conn = CreateObject("ADODB.Connection")
        Rst = CreateObject("ADODB.Recordset")

        ' The Jet provider is always used here, whatever BackEndDatabase is set to.
        conn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & CurrentDatabasePath)
        ' FieldName goes straight into the SQL, so callers pass it bracketed (e.g. "[Server
        ' Type]") so names with spaces parse. No rows are read, because only the success or
        ' failure of the query matters.
        Rst.Open("Select " & FieldName & " from " & TableName, conn, DatabaseHelpers.AdoCursorType.adOpenStatic, DatabaseHelpers.AdoLockType.adLockPessimistic)

        Rst.Close()
        conn.Close()
        conn = Nothing
        Rst = Nothing
        Exit Function

ERRORHANDLER:

        ' Any other error number leaves the earlier True in place, so the caller skips its ALTER
        ' TABLE.
        If Err.Number = -2147217904 Then    'Column not exists
            ColumnExists = False
        End If


        ' The error may come after only one of the objects was opened, so each one is closed only
        ' if its State is non-zero.
        If Not Rst Is Nothing Then
            If Rst.State <> 0 Then Rst.Close()
            Rst = Nothing
        End If

        If Not conn Is Nothing Then
            If conn.State <> 0 Then conn.Close()
            conn = Nothing
        End If


    End Function



    ''' <summary>
    ''' TaskName selects one of three branches: "Power Search", the domain or server list tasks, and
    ''' every other name. Each check is guarded by TableExists or ColumnExists, except the ALTER
    ''' COLUMN resizes, which run unconditionally on tables that exist. Any error from Execute
    ''' propagates to the caller after the Finally closes the connection.
    ''' </summary>
    Private Sub UpgradeDatabaseSchema(ByRef currDBpath As String, ByRef TaskName As String)

        Dim blnOldLayout As Boolean
        Dim conn As Object
        Dim eR As Boolean
        conn = CreateObject("ADODB.Connection")

        ' The connection is opened before the Try, so a failure to open propagates without
        ' reaching the Finally.
        conn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & currDBpath)

        Try

        'Auditing Power Search Task Related Enhancements

        If TaskName = "Power Search" Then

            'check whether table exists

            eR = Not TableExists(currDBpath, "tblSelectedAuditTypes")

            If eR = True Then

                ' The statement returns no recordset (adExecuteNoRecords).
                conn.execute("Create Table [tblSelectedAuditTypes]    ([TaskName] Text(255), [Name] Text(25))", , adExecuteNoRecords)

            End If

            eR = Not TableExists(currDBpath, "tblAuditSelectedPermissions")

            If eR = True Then

                conn.execute("Create Table [tblAuditSelectedPermissions]    ([TaskName] Text(255), [Name] Text(255),[Type] Text(5))", , adExecuteNoRecords)

            End If

            eR = Not TableExists(currDBpath, "tblFolders-AuditPowerSearch-Property")

            If eR = True Then

                conn.execute("Create Table [tblFolders-AuditPowerSearch-Property] ([TaskName] text(255),[Host Name] TEXT(255), [Share Name] Text(255), [Folder/File Name] TEXT(255), [Folder/File Path] Text(255), [Owner] Text(255))", , adExecuteNoRecords)

            End If

            eR = Not TableExists(currDBpath, "tblFolders-AuditPowerSearch-Security")

            If eR = True Then

                conn.execute("Create Table [tblFolders-AuditPowerSearch-Security]([TaskName] text(255),[Host Name] TEXT(255), [SecShareName] Text(255),[SecFolder/FileName] TEXT(255), [SecFolder/FilePath] Text(255),[User/Group Name] TEXT(255), [Permissions] memo,[Additional Permissions] memo, [Access Control Type] Text(25),[Inherited] Text(6),[SID] Text(255),[Object Type] Text(10))", , adExecuteNoRecords)

            End If

            ' ReportType and IsBasic are added only when tblSearchReports already exists. This
            ' branch never creates that table.
            eR = TableExists(currDBpath, "tblSearchReports")

            If eR = True Then

                eR = Not ColumnExists(currDBpath, "tblSearchReports", "[ReportType]")

                If eR = True Then
                    conn.execute("alter table tblSearchReports Add [ReportType] text(10)", , adExecuteNoRecords)
                End If

                eR = Not ColumnExists(currDBpath, "tblSearchReports", "[IsBasic]")

                If eR = True Then
                    conn.execute("alter table tblSearchReports Add [IsBasic] text(10)", , adExecuteNoRecords)
                End If

            End If

            conn.Close()
            conn = Nothing

        ElseIf TaskName = "DomainList" Or TaskName = "ServerList" Then

            eR = TableExists(currDBpath, "tblServers")

            If eR = True Then


                eR = Not ColumnExists(currDBpath, "tblServers", "[Server Type]")

                If eR = True Then
                    conn.execute("alter table tblServers Add [Server Type] Text(15)", , adExecuteNoRecords)
                End If


                eR = Not ColumnExists(currDBpath, "tblServers", "[Server Type]")
                If eR = True Then
                    conn.execute("alter table tblServers Add [Server Type] Text(15)", , adExecuteNoRecords)
                End If

            End If

            eR = TableExists(currDBpath, "tblDomains")

            If eR = True Then
                ' These ALTER COLUMN statements run on every call and only reset the size to
                ' Text(255). Repeating them changes nothing once the column is already that width.
                conn.execute("ALTER TABLE [tblDomains] ALTER COLUMN [Domain Name] Text(255)")
            End If

            eR = TableExists(currDBpath, "tblServers")

            If eR = True Then
                conn.execute("ALTER TABLE [tblServers] ALTER COLUMN [Domain Name] Text(255)")
                conn.execute("ALTER TABLE [tblServers] ALTER COLUMN [Host Name] Text(255)")
            End If

            conn.Close()
            conn = Nothing

        Else

            ' Every TaskName other than the two list branches and "Power Search" gets this general
            ' upgrade.
            eR = Not TableExists(currDBpath, "tbltCustomList")

            If eR = True Then

                conn.execute("Create table tbltCustomList (TaskName Text(255), ReportID Text(50), [NodeText] Text (255), [NodeTag] Text(50))", , adExecuteNoRecords)

            End If

            eR = Not TableExists(currDBpath, "tblHostsListForObjectEnum")

            If eR = True Then

                conn.execute("Create Table [tblHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , adExecuteNoRecords)

            End If

            eR = Not TableExists(currDBpath, "tblSharedFoldersList")

            If eR = True Then

                conn.execute("Create Table [tblSharedFoldersList] ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo,[DomainName] text(255))", , adExecuteNoRecords)

            End If

            eR = Not TableExists(currDBpath, "tblAccountsList")

            If eR = True Then

                conn.execute("Create Table [tblAccountsList]        ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Account Name] TEXT(255))", , adExecuteNoRecords)

            End If


            eR = Not TableExists(currDBpath, "tblFolderPermReportLevelOptions")

            If eR = True Then

                conn.execute("Create Table [tblFolderPermReportLevelOptions] ([TaskName] Text(255), ReportID Text(50), [Hide Identical Permissions] Text(3),[Include Membership] Text(3),[Include SID] Text(3))", , adExecuteNoRecords)

            End If


            eR = TableExists(currDBpath, "tblScheduleMain")

            If eR = True Then


                ' TaskType is added only to an existing tblScheduleMain. A missing table is left
                ' missing.
                eR = Not ColumnExists(currDBpath, "tblScheduleMain", "[TaskType]")

                If eR = True Then
                    conn.execute("alter table tblScheduleMain Add [TaskType] Text(50)", , adExecuteNoRecords)
                End If


            End If


            eR = TableExists(currDBpath, "tblSchedules")

            If eR = True Then

                'check whether column exists

                eR = Not ColumnExists(currDBpath, "tblSchedules", "[Option]")

                If eR = True Then
                    conn.execute("alter table tblSchedules Add [Option] Text(50)", , adExecuteNoRecords)
                End If

            End If

            ' blnOldLayout becomes True when any of the three new tables below has to be created. That
            ' marks a database in the older layout, so the data move runs only on the first
            ' upgrade; on later runs all three tables exist.
            blnOldLayout = False

            ' Example: if tblDomainSummaryHostsList and tblScheduledReports exist but
            ' tblDomainScanOption does not, only the second check sets blnOldLayout, and the data
            ' move below still runs.
            eR = Not TableExists(currDBpath, "tblDomainSummaryHostsList")

            If eR = True Then

                blnOldLayout = True


                conn.execute("Create table tblDomainSummaryHostsList ([TaskName] Text(255), [Report Name] Text(80), [Domain Name] Text(255), [Host Name] Text(255))", , adExecuteNoRecords)

            End If


            eR = Not TableExists(currDBpath, "tblDomainScanOption")

            If eR = True Then


                blnOldLayout = True

                conn.execute("Create table tblDomainScanOption ([TaskName] Text(255), [Report Name] Text(80), [Domain Name] Text(255), [Scan Option] Integer)", , adExecuteNoRecords)

            End If

            eR = Not TableExists(currDBpath, "tblScheduledReports")

            If eR = True Then

                blnOldLayout = True

                conn.execute("Create Table [tblScheduledReports]  ([TaskName] Text(255), [Report Name] Text(55), [Export] Text(1), [Export Path] Text(255), [Export Format] Text(25), [Print] Text(1), [Printer] Text(255), [File Name] Text(255), [Report Title] Text(255),[Email] text(6),[Email Format] text(6),[To Address] memo,[From Address] memo,[Mail Subject] Text(255),[Mail Body] memo,[SMTP Server] text(50),[Is Zip] text(6),[Display Name] memo)", , adExecuteNoRecords)

            End If

            ' The move calls come after all three target tables have been created above, because
            ' each one writes into a table named as its last argument.
            If blnOldLayout = True Then

                MoveDomainScanSettingsToNewTable(currDBpath, "tblDomScanOption", "tblDomainScanOption")
                MoveHostScanSettingsToNewTable(currDBpath, "tblDomSummaryHostsList", "tblDomainSummaryHostsList")
                ProcessScheduleDatabase(currDBpath, "tblScheduleMast", "tblScheduledReports")

                SyncSchedules(currDBpath)

                ' Rewrites the old "(ex: ...)" wording of two stored criteria to "(e.g. ...)". For
                ' example, "OS type (ex: Windows 2000 Server)" becomes "OS type (e.g. Windows 2000
                ' Server)". tblCriteria1 is created further down, so on this path only a table
                ' that already existed is updated.
                If TableExists(currDBpath, "tblCriteria1") Then
                    conn.execute("Update tblcriteria1 set criteria1 = " & App.SystemReport.DatabaseHelpers.Quotes("OS type (e.g. Windows 2000 Server)") & " where criteria1 = " & App.SystemReport.DatabaseHelpers.Quotes("OS type (ex: Windows 2000 Server)"), , adExecuteNoRecords)
                    conn.execute("update tblcriteria1 set criteria1 = " & App.SystemReport.DatabaseHelpers.Quotes("Server type (e.g. Domain Controller, Member Server)") & " where criteria1 = " & App.SystemReport.DatabaseHelpers.Quotes("Server type (ex: Domain Controller, Member Server)"), , adExecuteNoRecords)
                End If

            Else

                ' On an already-upgraded database the moves are skipped, and only the Domain Name
                ' and Host Name columns are widened to Text(255).
                eR = TableExists(currDBpath, "tblDomainSummaryHostsList")

                If eR = True Then

                    conn.execute("ALTER TABLE [tblDomainSummaryHostsList] ALTER COLUMN [Domain Name] Text(255)")
                    conn.execute("ALTER TABLE [tblDomainSummaryHostsList] ALTER COLUMN [Host Name] Text(255)")

                End If


                eR = TableExists(currDBpath, "tblDomainScanOption")

                If eR = True Then


                    conn.execute("ALTER TABLE [tblDomainScanOption] ALTER COLUMN [Domain Name] Text(255)")

                End If

            End If

            ' The tables from here on are checked for every general task, whichever layout path
            ' was taken above.
            eR = Not TableExists(currDBpath, "tblRegKeyHistory")

            If eR = True Then

                conn.execute("Create Table [tblRegKeyHistory] ([SNo] Number, [Key Root] Number, [Key Name] Memo)", , adExecuteNoRecords)


            End If

            eR = Not TableExists(currDBpath, "tblTipSetting")

            If eR = True Then

                conn.execute("Create Table [tblTipSetting]       ([ShowTips] Text(1))", , adExecuteNoRecords)

            End If

            eR = Not TableExists(currDBpath, "tblCustomPropertySettings")

            If eR = True Then

                conn.execute("Create Table [tblCustomPropertySettings] ([Property Name] Text(50), [Property Value] Text(50))", , adExecuteNoRecords)

            End If

            eR = Not TableExists(currDBpath, "tblUsefulKeys")

            If eR = True Then

                conn.execute("create table [tblUsefulKeys] ([Key Name] Text(255))", , adExecuteNoRecords)

            End If

            eR = Not TableExists(currDBpath, "tblCriteria1")

            If eR = True Then

                conn.execute("Create table tblCriteria1 (TaskName Text(255), ReportID Text(50), [Criteria1] Text (255))", , adExecuteNoRecords)

            End If

            eR = Not TableExists(currDBpath, "tblCriteria2")

            If eR = True Then

                conn.execute("Create table tblCriteria2 (TaskName Text(255), ReportID Text(50), [Criteria2] Text (255))", , adExecuteNoRecords)

            End If

            eR = Not TableExists(currDBpath, "tblReportHostInputSettings")

            If eR = True Then

                conn.execute("Create table [tblReportHostInputSettings] ([Domain Name] Text(255), [TaskName] Text(255), [Report Name] Text(55), [Host Input Option] Number, [Profile Name] Text(150), [Profile Type] Number)", , adExecuteNoRecords)

            End If

            ' This check is not guarded by TableExists. If tblSchedules is missing, the SELECT
            ' fails with a different error, ColumnExists stays True, and no ALTER is attempted.
            eR = Not ColumnExists(currDBpath, "tblSchedules", "[Host Input Option]")

            If eR = True Then
                conn.execute("ALTER TABLE tblSchedules ADD [Host Input Option] Number", , adExecuteNoRecords)
            End If

            ' Host Name in tblFilter and tblCustomView is widened on every run when the table
            ' exists.
            eR = TableExists(currDBpath, "tblFilter")

            If eR = True Then
                conn.execute("ALTER TABLE [tblFilter] ALTER COLUMN [Host Name] Text(255)")
            End If

            eR = TableExists(currDBpath, "tblCustomView")

            If eR = True Then
                conn.execute("ALTER TABLE [tblCustomView] ALTER COLUMN [Host Name] Text(255)")
            End If


            conn.Close()
            conn = Nothing


        End If

        Finally
            ' Each branch already closes conn and sets it to Nothing on success. This cleanup acts
            ' only when an exception left the connection open.
            If Not conn Is Nothing Then
                If conn.State <> 0 Then conn.Close()
                conn = Nothing
            End If
        End Try

    End Sub

End Class
