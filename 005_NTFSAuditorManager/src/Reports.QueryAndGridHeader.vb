Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Imports NTFSAuditorCommon
Imports App.SystemReport
Partial Public Class Reports

#Region "Declarations"
    ''@ <summary>
    ''@'''''''  Reference to data handler object
    ''@ </summary>
    ''@ <remarks></remarks>

#End Region

#Region "Properties"

    ''@ <summary>
    ''@'''''''  Build the 'ORDER BY' clause for the report according
    ''@'''''''  to selected report
    ''@ </summary>
    ''@<remarks></remarks>
    Private ReadOnly Property OrderByClause() As String
        Get
            'Function returns the Sorting string of query 
            OrderByClause = vbNullString

            'Select the case of current report 
            Select Case Replace(_dataHandler.GStr_Tab, "Reports-", "")
                Case "Report212"  '-Files in each Folder
                    ' Rows are grouped by [SNo]. Within each group, [Folder/File Type] is sorted
                    ' descending.
                    OrderByClause = " ORDER BY [SNo], [Folder/File Type] DESC"

                Case "Report223"  '-Files User owns
                    ' Report223 sorts by owner first, so each user's files appear together.
                    OrderByClause = " ORDER BY  [User Name], [SNo], [Folder/File Type] DESC"

                Case "Report214"  '-Folder - User / Group - Permission
                    OrderByClause = " ORDER BY [Sub-Folders], [User/Group Name]"
                Case "Report224" 'Folder Specific Permissions Report
                    OrderByClause = " ORDER BY [Sub-Folders], [User/Group Name]"
                Case "Report215"  '-File - User / Group - Permission
                    OrderByClause = " ORDER BY [Folder/File Name],[Folder/File Type],[User/Group Name]"
                Case "Report225"  ''File Specific Permission Report
                    OrderByClause = " ORDER BY [Folder/File Name],[Folder/File Type],[User/Group Name]"
                Case Else
                    'to prevent exception of invalid sort in case of Search reports
                    If IsSearchReport = True Then
                        ' A search report always gets an explicit sort on name and then user or
                        ' group.
                        OrderByClause = " ORDER BY [Folder/File Name], [User/Group Name]"
                    Else
                        'Default Sort
                        OrderByClause = vbNullString
                    End If

            End Select
        End Get
    End Property

    Private ReadOnly Property RowFilter() As String
        Get
            'Function returns the GroupBy string of query 

            'Select the case of current report 
            Select Case Replace(_dataHandler.GStr_Tab, "Reports-", "")

                ' Report222 and Report223 leave the value unset. In Query's concatenation this
                ' adds no text, the same as the Case Else branch.
                Case "Report222", "Report223"

                Case Else
                    RowFilter = String.Empty
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Build the query depending on filters
    ''' </summary>
    Public ReadOnly Property Query() As String
        Get
            Dim strCriteria As String
            strCriteria = _criteriaText
            ' The parts are joined in this order because ORDER BY must close the statement. The
            ' row filter and sort clauses each start with a space, so they never fuse with the
            ' text before them.
            Return "Select  " & Fields & BuildReportQuery(strCriteria) & RowFilter & OrderByClause
        End Get
    End Property
    ''' <summary>
    ''' Report table names
    ''' </summary>
    Public ReadOnly Property Tables() As String()
        Get
            Dim arrTables() As String = Nothing
            ' The report id comes from the tab name with its "Reports-" prefix removed, so
            ' "Reports-Report16" selects the "Report16" case. Any id not listed here leaves Tables
            ' as Nothing.
            Select Case Replace(_dataHandler.GStr_Tab, "Reports-", "")
                Case "Report16" 'Share
                    ReDim arrTables(0)
                    ' When BackEndDatabase is SQL, each table name is prefixed with
                    ' Gstr_TableTimeStamp inside the brackets. A stamp of "T1" gives
                    ' "[T1tblShare]". For any other value, the plain table name is used.
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        arrTables(0) = "[" & _dataHandler.Gstr_TableTimeStamp & "tblShare]"
                    Else
                        ' Brackets let names with hyphens, such as tblUserGroups-Folders, be used
                        ' as single identifiers in the query text.
                        arrTables(0) = "[tblShare]"
                    End If
                Case "Report17" 'Share Security
                    ReDim arrTables(0)
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        arrTables(0) = "[" & _dataHandler.Gstr_TableTimeStamp & "tblShareSecurity]"
                    Else
                        arrTables(0) = "[tblShareSecurity]"
                    End If
                Case "Report222" 'Files owned by the user
                    ' ReDim arrTables(1) gives two elements, indexes 0 and 1. Each two-table report
                    ' pairs a data table at index 0 with its matching security table at index 1.
                    ReDim arrTables(1)
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        arrTables(0) = "[" & _dataHandler.Gstr_TableTimeStamp & "tblUserGroups-Folders]"
                        arrTables(1) = "[" & _dataHandler.Gstr_TableTimeStamp & "tblUserGroups-FolderSecurity]"
                    Else
                        arrTables(0) = "[tblUserGroups-Folders]"
                        arrTables(1) = "[tblUserGroups-FolderSecurity]"
                    End If
                Case "Report211" 'Folders in each Folder
                    ReDim arrTables(1)
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        arrTables(0) = "[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-UserGroups]"
                        arrTables(1) = "[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-UserGroups-FolderSecurity]"
                    Else
                        arrTables(0) = "[tblFolders-UserGroups]"
                        arrTables(1) = "[tblFolders-UserGroups-FolderSecurity]"
                    End If
                Case "Report223" 'Files User owns
                    ReDim arrTables(1)
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        arrTables(0) = "[" & _dataHandler.Gstr_TableTimeStamp & "tblUserGroups-Files]"
                        arrTables(1) = "[" & _dataHandler.Gstr_TableTimeStamp & "tblUserGroups-FileSecurity]"
                    Else
                        arrTables(0) = "[tblUserGroups-Files]"
                        arrTables(1) = "[tblUserGroups-FileSecurity]"
                    End If
                Case "Report212" 'Files in each Folder
                    ReDim arrTables(1)
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        arrTables(0) = "[" & _dataHandler.Gstr_TableTimeStamp & "tblFiles-UserGroups]"
                        arrTables(1) = "[" & _dataHandler.Gstr_TableTimeStamp & "tblFiles-UserGroups-FileSecurity]"
                    Else
                        arrTables(0) = "[tblFiles-UserGroups]"
                        arrTables(1) = "[tblFiles-UserGroups-FileSecurity]"
                    End If
                Case "Report213" 'Folder - User Direct Permission report
                    ReDim arrTables(1)
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        arrTables(0) = "[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-Users-FolderPermissions]"
                        arrTables(1) = "[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-User-FolderPermissionsSecurity]"
                    Else
                        arrTables(0) = "[tblFolders-Users-FolderPermissions]"
                        arrTables(1) = "[tblFolders-User-FolderPermissionsSecurity]"
                    End If
                Case "Report214" 'Folder - User - Effective Permissions Report on subfolders
                    ReDim arrTables(1)
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        arrTables(0) = "[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-Users-EffectivePermissions]"
                        arrTables(1) = "[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-User-EffectivePermissionsSecurity]"
                    Else
                        arrTables(0) = "[tblFolders-Users-EffectivePermissions]"
                        arrTables(1) = "[tblFolders-User-EffectivePermissionsSecurity]"
                    End If
                Case "Report224" 'Folder specific permission Report on Parent folder
                    ReDim arrTables(1)
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        arrTables(0) = "[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-Specific-EffectivePermissions]"
                        arrTables(1) = "[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-Specific-EffectivePermissionsSecurity]"
                    Else
                        arrTables(0) = "[tblFolders-Specific-EffectivePermissions]"
                        arrTables(1) = "[tblFolders-Specific-EffectivePermissionsSecurity]"
                    End If
                Case "Report215" 'File - User - Effective Permissions Report on files
                    ReDim arrTables(1)
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        arrTables(0) = "[" & _dataHandler.Gstr_TableTimeStamp & "tblFiles-Users-EffectivePermissions]"
                        arrTables(1) = "[" & _dataHandler.Gstr_TableTimeStamp & "tblFiles-User-EffectivePermissionsSecurity]"
                    Else
                        arrTables(0) = "[tblFiles-Users-EffectivePermissions]"
                        arrTables(1) = "[tblFiles-User-EffectivePermissionsSecurity]"
                    End If
                Case "Report225" 'File specific permissions Report on files
                    ReDim arrTables(1)
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        arrTables(0) = "[" & _dataHandler.Gstr_TableTimeStamp & "tblFiles-Specific-EffectivePermissions]"
                        arrTables(1) = "[" & _dataHandler.Gstr_TableTimeStamp & "tblFiles-Specific-EffectivePermissionsSecurity]"
                    Else
                        arrTables(0) = "[tblFiles-Specific-EffectivePermissions]"
                        arrTables(1) = "[tblFiles-Specific-EffectivePermissionsSecurity]"
                    End If
                Case "Report255" 'Simple Search on Folders
                    ReDim arrTables(1)
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        ' The search reports use the fixed "PowerSearch" prefix instead of
                        ' Gstr_TableTimeStamp, so their table names do not change with the stamp.
                        arrTables(0) = "[PowerSearchtblFolders-PowerSearch-Property]"
                        arrTables(1) = "[PowerSearchtblFolders-PowerSearch-Security]"
                    Else
                        arrTables(0) = "[tblFolders-PowerSearch-Property]"
                        arrTables(1) = "[tblFolders-PowerSearch-Security]"
                    End If
                Case "Report256" 'Audit Search on Folders
                    ReDim arrTables(1)
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        arrTables(0) = "[PowerSearchtblFolders-AuditPowerSearch-Property]"
                        arrTables(1) = "[PowerSearchtblFolders-AuditPowerSearch-Security]"
                    Else
                        arrTables(0) = "[tblFolders-AuditPowerSearch-Property]"
                        arrTables(1) = "[tblFolders-AuditPowerSearch-Security]"
                    End If

            End Select
            ' Callers receive the result of VB6.CopyArray rather than the array that was just
            ' filled.
            Tables = CType(VB6.CopyArray(arrTables), String())
        End Get
    End Property

    ''@<summary>
    ''@'''''''  Returns the headers of the reports separated by 'Tab'
    ''@'''''''  on the base of given report id
    ''@</summary>
    ''@<remarks></remarks>
    ''' <summary>
    ''' Returns the headers of the reports separated by 'Tab'
    ''' on the base of given report id
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property GetGridHeader() As String
        Get
            Dim strHeader As String
            ' Every header starts with a tab, so splitting on tabs yields an empty first field
            ' before the named columns. Ids not listed return "".
            Select Case Replace(_dataHandler.GStr_Tab, "Reports-", "")

                Case "Report1"          'Domains Report

                    strHeader = vbTab & "Domain Name" & vbTab & "Domain Name(T)"
                    ' Report1 passes Nothing because it has no extra columns.
                    GetGridHeader = BuildTabbedColumnList(strHeader, Nothing)

                Case "Report2"          'List of Computers in a Domain

                    ' Dim arrColumnNames(3) declares four elements, indexes 0 through 3.
                    Dim arrColumnNames(3) As String 'Create a Array of 
                    'required Columns
                    arrColumnNames(0) = "OS Type"
                    arrColumnNames(1) = "Server Type"
                    arrColumnNames(2) = "Service Pack"
                    arrColumnNames(3) = "Build Number"
                    strHeader = vbTab & "Domain" & vbTab & "Server Name"
                    'Add columns
                    GetGridHeader = BuildTabbedColumnList(strHeader, arrColumnNames)
                    arrColumnNames = Nothing

                Case "Report3"          'List of Servers
                    strHeader = vbTab & "Domain" & vbTab & "Server Name" & vbTab & "OS Type"
                    ' These reports return the header text directly, without
                    ' BuildTabbedColumnList.
                    GetGridHeader = strHeader

                Case "Report4"          'Domain Controllers Report
                    strHeader = vbTab & "Domain" & vbTab & "DC Name" & vbTab & "DC Type" & vbTab & "OS Type"
                    GetGridHeader = strHeader

                Case "Report5"          'Application Servers Report in a Domain
                    Dim arrColumnNames(2) As String 'Create a Array of 
                    'required Columns
                    arrColumnNames(0) = "IIS Server"
                    arrColumnNames(1) = "Exchange Server"
                    arrColumnNames(2) = "SQL Server"
                    strHeader = vbTab & "Domain" & vbTab & "Server Name" & vbTab & "OS Type"
                    'Add columns
                    GetGridHeader = BuildTabbedColumnList(strHeader, arrColumnNames)
                    arrColumnNames = Nothing

                Case "Report6"          'Services Runs in a Domain
                    Dim arrColumnNames(2) As String 'Create a Array of 
                    'required Columns
                    arrColumnNames(0) = "TCP/IP Service"
                    arrColumnNames(1) = "TELNET Service"
                    arrColumnNames(2) = "FTP Service"
                    strHeader = vbTab & "Domain" & vbTab & "Server Name" & vbTab & "OS Type"
                    'Add columns
                    GetGridHeader = BuildTabbedColumnList(strHeader, arrColumnNames)
                    arrColumnNames = Nothing

                Case "Report7"          'Audit Enabled Servers Report
                    strHeader = vbTab & "Domain" & vbTab & "Server Name" & vbTab & _
                                "OS Type" & vbTab & "Audit Enabled"
                    GetGridHeader = strHeader

                Case "Report9"          'User Accounts on a Domain

                    strHeader = vbTab & "Domain/Server" & vbTab & "User Name" & vbTab & _
                                "Description"
                    GetGridHeader = strHeader

                ' Report11, Report12 and Report13 share one layout, which adds a Status column.
                Case "Report11", "Report12", "Report13"

                    strHeader = vbTab & "Domain/Server" & vbTab & "User Name" & vbTab & _
                               "Description" & vbTab & "Status"
                    GetGridHeader = strHeader


                ' Report8 and Report10 show "Account Name" where the user reports show "User
                ' Name".
                Case "Report10", "Report8"

                    strHeader = vbTab & "Domain/Server" & vbTab & "Account Name" & vbTab & _
                                "Description"
                    GetGridHeader = strHeader


                Case "Report114"        'Members in Domain Groups
                    strHeader = vbTab & "Domain/Server" & vbTab & "Group Name" & vbTab & _
                                "Member Name" & vbTab & "Member Type"
                    GetGridHeader = strHeader

                Case "Report15"         'User Privileges on Servers
                    strHeader = vbTab & "Domain/Server" & vbTab & "Account Name" & vbTab & _
                                "Type" & vbTab & "Privilege"
                    GetGridHeader = strHeader
                Case "Report16"         'Share
                    strHeader = vbTab & "Domain/Server" & vbTab & "Share Name" & vbTab & _
                                "Path" & vbTab & "Maximum Uses" & vbTab & "Comment"
                    GetGridHeader = strHeader
                Case "Report17"  'Share And Security
                    strHeader = vbTab & "Domain/Server" & vbTab & "Share Name" & vbTab & "Path" & vbTab & "User Name" & vbTab & "Security" & vbTab & "Maximum Uses" & vbTab & "Comment"
                    GetGridHeader = strHeader
                Case "Report301" 'Complete account policy Report
                    GetGridHeader = vbTab & "Domain/Server" & vbTab & "User Name"
                Case "Report302" 'Printer information report
                    GetGridHeader = vbTab & "Domain/Server" & vbTab & "Printer Name" & vbTab & "Share Name" & vbTab & "Port Name" & vbTab & "Driver Name" & vbTab & "Comment"
                Case "Report303" 'Hard disk information report
                    GetGridHeader = vbTab & "Domain/Server" & vbTab & "Drive" & vbTab & "Capacity (MB)" & vbTab & "Space Used (MB)" & vbTab & "Space Free (MB)"
                Case "Report304" 'Scheduled task information report
                    GetGridHeader = vbTab & "Domain/Server" & vbTab & "Task Name" & vbTab & "Application" & vbTab & "Run As" & vbTab & "Schedule Description" & vbTab & "Status"
                Case "Report305" 'Installed software applications report
                    GetGridHeader = vbTab & "Domain/Server" & vbTab & "Application Name" & vbTab & "Version" & vbTab & "Path" & vbTab & "Installed Date"
                Case "Report318" 'Power User Accounts on a Domain
                    ' Report318 puts Privilege before Domain/Server, unlike the other reports.
                    GetGridHeader = vbTab & "Privilege" & vbTab & "Domain/Server" & vbTab & "Account Name"

                Case Else
                    GetGridHeader = ""
            End Select
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Determines whether user list selection is required or not
    ''' </summary>
    ''' <param name="strReportID">Report ID</param>
    Public Function IsUsersListSelectionRequired _
    (ByVal strReportID As String) As Boolean

        ' Report222 through Report225 need a user list. Report222 and Report223 also need a share
        ' list.
        Return ((strReportID = "Report222") Or _
                (strReportID = "Report223") Or _
                (strReportID = "Report224") Or _
                (strReportID = "Report225"))

    End Function
    ''' <summary>
    ''' Determines whether specific shares list selection is required or not
    ''' </summary>
    ''' <param name="strReportID">Report ID</param>
    Public Function IsSharesListSelectionRequired _
    (ByVal strReportID As String) As Boolean

        ' This covers all folder and file permission reports: Report211 to Report215 and Report222
        ' to Report225. The search reports Report255 and Report256 are not included.
        Return ((strReportID = "Report222") Or _
                (strReportID = "Report223") Or _
                (strReportID = "Report211") Or _
                (strReportID = "Report212") Or _
                (strReportID = "Report213") Or _
                (strReportID = "Report214") Or _
                (strReportID = "Report215") Or _
                     (strReportID = "Report224") Or _
                (strReportID = "Report225"))
    End Function

    ''' <summary>
    ''' The result is the negation of the list below, so any id not named returns True. That
    ''' includes Report4 to Report7, Report11 to Report13, Report114, Report15, Report213,
    ''' Report255, Report256 and unknown ids.
    ''' </summary>
    Public Function IsCriteria2Required(ByVal strReportID As String) As Boolean

        ' Or evaluates every comparison, not just until the first match. With pure string
        ' comparisons this only costs time.
        IsCriteria2Required = Not ((strReportID = "Report1") Or _
                                    (strReportID = "Report2") Or (strReportID = "Report3") Or (strReportID = "Report8") _
                                    Or (strReportID = "Report9") Or (strReportID = "Report10") Or _
                                    (strReportID = "Report16") Or (strReportID = "Report17") Or _
                                    (strReportID = "Report301") Or (strReportID = "Report302") Or _
                                    (strReportID = "Report303") Or (strReportID = "Report304") Or _
                                    (strReportID = "Report305") Or (strReportID = "Report318") Or _
                                    (strReportID = "Report222") Or (strReportID = "Report211") Or (strReportID = "Report223") Or _
                                    (strReportID = "Report212") Or (strReportID = "Report214") Or _
                                    (strReportID = "Report215") Or (strReportID = "Report224") Or (strReportID = "Report225"))

    End Function

    ''' <summary>
    ''' The argument is declared ByRef but is only read here.
    ''' </summary>
    Public Function IsOnlyDomainReport(ByRef strReportID As String) As Boolean
        ' True only for Report1 through Report7.
        Return ((strReportID = "Report1") Or _
                    (strReportID = "Report2") Or _
                    (strReportID = "Report3") Or _
                    (strReportID = "Report4") Or _
                    (strReportID = "Report5") Or _
                    (strReportID = "Report6") Or _
                    (strReportID = "Report7"))
    End Function
    ''@<summary>
    ''@'''''''  Build sql string for advance filtering options selected
    ''@'''''''  for security reports.
    ''@</summary>
    ''@<param name="strReportID">Selected report id</param>
    ''@<remarks></remarks>
    ''' <summary>
    ''' Build sql string for advance filtering options selected
    ''' for security reports.
    ''' </summary>
    ''' <param name="strReportID">Selected report id</param>
    Private Function BuildReportIdFilter _
    (ByRef strReportID As String) As String

        ' Any report not listed below gets an empty string and adds no condition.
        BuildReportIdFilter = ""

        ' These account reports need an extra ReportID condition; every other report gets no
        ' filter.
        Select Case strReportID
            Case "Report8", "Report9", "Report10", _
                      "Report11", "Report12", "Report13", _
                      "Report114", "Report15"

                ' The text starts with " And ", so it must follow an existing condition in a WHERE
                ' clause. For Report9 the condition becomes ReportID = Report9, with Report9
                ' quoted by DatabaseHelpers.Quotes.
                BuildReportIdFilter = " And ReportID = " & DatabaseHelpers.Quotes(strReportID)
        End Select
    End Function


End Class
