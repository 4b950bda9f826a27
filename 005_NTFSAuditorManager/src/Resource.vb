' Builds SQL text for one host's resource reports and runs the data collection that fills the
' report tables. Every query piece and every collection routine reads the shared data handler. Its
' tab name, with the "Resources-" prefix removed, picks the columns, tables, grouping and
' ordering, while its host, table-name prefix and interactive flag feed the WHERE clauses and
' prompts. Query joins, in order, the custom or default field list, WhereFrom, an optional filter,
' WhereGroupBy and WhereOrder. Collect checks the stored status, clears old rows when a refresh is
' wanted, hands empty recordsets to a late-bound ARKInfo COM object on the SQL back end, runs the
' collector, then reads the status again; Folders and Files tabs go through CollectFolders and
' CollectFiles, which follow the same steps with their own tables. Option Strict Off is what
' permits the late-bound calls on that object.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports Microsoft.VisualBasic.Compatibility
Imports App.SystemReport
Imports NTFSSecurityAuditorDataCom
Imports NTFSAuditorCommon
Imports NTFSAuditorCommon.mGlob
Imports VB = Microsoft.VisualBasic
''' <summary>
''' The ProgId attribute exposes the class to COM callers as "Resource_NET.Resource". Callers supply
''' the data handler and list options first, then read Query or call Collect.
''' </summary>
<System.Runtime.InteropServices.ProgId("Resource_NET.Resource")> Public Class Resource

    ''' <summary>
    ''' These six fields back the public option properties. ListOption also shapes the Folders query
    ''' text; the others are only passed on to the folder and file collection calls.
    ''' </summary>
    Private mstrListOption As String
    Private mstrListOfShares As String
    Private mintListWhat As Short
    Private mblnEnumerate As Boolean
    Private mblnHideIdenticalPermissions As Boolean
    Private mintSubFolderLevel As Short

    ''' <summary>
    ''' Holds a new DataHandler until GObj_DataHandler replaces it. Every query property and every
    ''' Collect routine reads the tab, host and table prefix from this one instance, so it must be
    ''' set before any of them is used.
    ''' </summary>
    Private mObjDataHandler As New DataHandler

    ''' <summary>
    ''' Accepts any Object. Under Option Strict Off the assignment converts it to DataHandler at run
    ''' time, so a value of another type throws InvalidCastException here rather than later.
    ''' </summary>
    Public WriteOnly Property GObj_DataHandler() As Object
        Set(ByVal Value As Object)
            mObjDataHandler = Value
        End Set
    End Property


    ''' <summary>
    ''' Passed unchanged as the share list to GetFolderDetails and GetFileDetails. It does not
    ''' appear in any query text built here.
    ''' </summary>
    Public Property ListOfShares() As String
        Get
            ListOfShares = mstrListOfShares
        End Get
        Set(ByVal Value As String)
            mstrListOfShares = Value
        End Set
    End Property


    ''' <summary>
    ''' The value "Contents" switches Folders queries to tblFolders alone with only [Sub-Folders]
    ''' and [Folder Path]. Any other value, including empty, joins the folder security table. The
    ''' value is also passed to GetFolderDetails.
    ''' </summary>
    Public Property ListOption() As String
        Get
            ListOption = mstrListOption
        End Get
        Set(ByVal Value As String)
            mstrListOption = Value
        End Set
    End Property


    ''' <summary>
    ''' Only passed to GetFolderDetails; CollectFiles does not send it to the collector.
    ''' </summary>
    Public Property ListWhat() As Short
        Get
            ListWhat = mintListWhat
        End Get
        Set(ByVal Value As Short)
            mintListWhat = Value
        End Set
    End Property


    ''' <summary>
    ''' Passed to both GetFolderDetails and GetFileDetails, together with SubFolderLevel and
    ''' HideIdenticalPermissions.
    ''' </summary>
    Public Property Enumerate() As Boolean
        Get
            Enumerate = mblnEnumerate
        End Get
        Set(ByVal Value As Boolean)
            mblnEnumerate = Value
        End Set
    End Property


    ''' <summary>
    ''' Short value passed straight to the folder and file collection calls, with no range check
    ''' here.
    ''' </summary>
    Public Property SubFolderLevel() As Short
        Get
            SubFolderLevel = mintSubFolderLevel
        End Get
        Set(ByVal Value As Short)
            mintSubFolderLevel = Value
        End Set
    End Property


    ''' <summary>
    ''' Passed straight to both folder and file collection calls. It changes none of the query text
    ''' built in this class.
    ''' </summary>
    Public Property HideIdenticalPermissions() As Boolean
        Get
            HideIdenticalPermissions = mblnHideIdenticalPermissions
        End Get
        Set(ByVal Value As Boolean)
            mblnHideIdenticalPermissions = Value
        End Set
    End Property


    ''' <summary>
    ''' Single-entry category list. Each read builds a new array and returns a copy through
    ''' VB6.CopyArray, so a caller that edits the result does not affect later reads.
    ''' </summary>
    Public ReadOnly Property Categories() As String()
        Get
            Dim ArrCat(0) As String
            ArrCat(0) = "Shares"
            Categories = VB6.CopyArray(ArrCat)
        End Get
    End Property


    ''' <summary>
    ''' Four computer-level category names at indexes 0 to 3, built fresh on each read like
    ''' Categories.
    ''' </summary>
    Public ReadOnly Property CompCategories() As String()
        Get
            Dim ArrCat(3) As String
            ArrCat(0) = "Disks"
            ArrCat(1) = "Printers"
            ArrCat(2) = "Data Sources"
            ArrCat(3) = "Scheduled Tasks"
            CompCategories = VB6.CopyArray(ArrCat)
        End Get
    End Property


    ''' <summary>
    ''' Picks a GROUP BY clause from the tab suffix. Replace drops the "Resources-" prefix, so
    ''' "Resources-Folders" becomes "Folders". Only Folders and Files get grouping; grouping on all
    ''' the selected columns makes identical result rows appear once. Other tabs return "" and add
    ''' nothing to Query.
    ''' </summary>
    Private ReadOnly Property WhereGroupBy As String
        Get
            Select Case Replace(mObjDataHandler.GStr_Tab, "Resources-", "")
                Case "Folders"
                    If ListOption = "Contents" Then
                        ' For "Contents" the grouping list matches the two columns Fields selects,
                        ' so each folder and path pair appears once.
                        WhereGroupBy = " GROUP BY [Sub-Folders], [Folder Path]"
                    Else
                        ' Same eight columns as the non-Contents Fields list, in the same order.
                        WhereGroupBy = " GROUP BY [Share Name], [Folder Path], [Sub-Folders], [Owner], [User Name], [Security], [Inherited], [Apply To]"
                    End If
                Case "Files"
                    ' Includes [SNo], which Fields does not select, so rows with equal visible
                    ' values but different [SNo] stay separate and can be sorted by WhereOrder.
                    WhereGroupBy = " GROUP BY [Share Name], [Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner], [User Name], [Security], [Inherited], [Apply To], [SNo]"
                Case Else
                    WhereGroupBy = ""
            End Select
        End Get
    End Property


    Private ReadOnly Property WhereOrder As String
        Get
            ' Starts as Nothing. VB string concatenation treats Nothing as an empty string, so
            ' every tab except Files adds no ORDER BY to Query.
            WhereOrder = Nothing
            Select Case Replace(mObjDataHandler.GStr_Tab, "Resources-", "")
                Case "Files"
                    WhereOrder = " ORDER BY [SNo], [Folder/File Type] DESC"
            End Select
        End Get
    End Property


    ''' <summary>
    ''' Builds the FROM and WHERE text for the tab. It always opens a WHERE on the host so that
    ''' Query can append a filter with " And ". The host gets a "\\" prefix before quoting, so host
    ''' FS1 matches rows whose [Host Name] is the quoted "\\FS1". The MDB back end uses plain table
    ''' names. Otherwise each name takes the three-part form [NTFSSecurityAuditor-&lt;this
    ''' computer's name&gt;].dbo.[&lt;prefix&gt;tblX], where the prefix is Gstr_TableTimeStamp.
    ''' Unknown tabs return "".
    ''' </summary>
    Private ReadOnly Property WhereFrom As String
        Get
            Select Case Replace(mObjDataHandler.GStr_Tab, "Resources-", "")
                Case "Shares"
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        ' Disk and disk-security rows are paired by equalities in the WHERE clause
                        ' of a comma join. Removing one of those conditions turns the result into
                        ' a cross product of the two tables.
                        WhereFrom = " From tblDisk, tblDiskSecurity Where tblDisk.[Host Name]=" & DatabaseHelpers.Quotes("\\" & mObjDataHandler.GStr_Host) & " And tblDisk.[Host Name] = tblDiskSecurity.[Host Name] And [Share Name]=SecShareName"
                    Else
                        ' Example: on a computer named SRV01 with prefix P, tblDisk becomes
                        ' [NTFSSecurityAuditor-SRV01].dbo.[PtblDisk]. [Host Name] exists in both
                        ' tables, so it is qualified with the full name; [Share Name] and
                        ' SecShareName are left bare.
                        WhereFrom = " From [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" + mObjDataHandler.Gstr_TableTimeStamp + "tblDisk],[NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" + mObjDataHandler.Gstr_TableTimeStamp + "tblDiskSecurity] Where [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" + mObjDataHandler.Gstr_TableTimeStamp + "tblDisk].[Host Name]=" & DatabaseHelpers.Quotes("\\" & mObjDataHandler.GStr_Host) & " And [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" + mObjDataHandler.Gstr_TableTimeStamp + "tblDisk].[Host Name] =[NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" + mObjDataHandler.Gstr_TableTimeStamp + "tblDiskSecurity].[Host Name] And [Share Name]=SecShareName"
                    End If
                Case "Folders"
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        ' The "Contents" query reads folder rows only, with no security join, to
                        ' match the two-column Fields list.
                        If ListOption = "Contents" Then
                            WhereFrom = " From tblFolders Where tblFolders.[Host Name]=" & DatabaseHelpers.Quotes("\\" & mObjDataHandler.GStr_Host)
                        Else
                            ' A folder row pairs with a security row only when host, folder name,
                            ' folder path and share name all agree.
                            WhereFrom = " From tblFolders, tblFolderSecurity Where tblFolders.[Host Name]=" & DatabaseHelpers.Quotes("\\" & mObjDataHandler.GStr_Host) & " And tblFolders.[Host Name] = tblFolderSecurity.[Host Name] And [Sub-Folders]= [SecFolderName] And [Folder Path]=[SecFolderPath] And [Share Name]=[SecShareName]"
                        End If
                    Else
                        If ListOption = "Contents" Then
                            ' Same single-table "Contents" query in three-part SQL Server naming,
                            ' with the host condition qualified by the full table name.
                            WhereFrom = " From [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" + mObjDataHandler.Gstr_TableTimeStamp + "tblFolders] Where [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" + mObjDataHandler.Gstr_TableTimeStamp + "tblFolders].[Host Name]=" & DatabaseHelpers.Quotes("\\" & mObjDataHandler.GStr_Host)
                        Else
                            WhereFrom = " From [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" + mObjDataHandler.Gstr_TableTimeStamp + "tblFolders],[NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" + mObjDataHandler.Gstr_TableTimeStamp + "tblFolderSecurity] Where [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" + mObjDataHandler.Gstr_TableTimeStamp + "tblFolders].[Host Name]=" & DatabaseHelpers.Quotes("\\" & mObjDataHandler.GStr_Host) & " And [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" + mObjDataHandler.Gstr_TableTimeStamp + "tblFolders].[Host Name] =[NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" + mObjDataHandler.Gstr_TableTimeStamp + "tblFolderSecurity].[Host Name] And [Sub-Folders]= [SecFolderName] And [Folder Path]=[SecFolderPath] And [Share Name]=[SecShareName]"
                        End If
                    End If
                Case "Files"
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        ' A file row pairs with a security row only when host, file name, file
                        ' path and share name all agree.
                        WhereFrom = " From tblFiles, tblFileSecurity Where tblFiles.[Host Name]=" & DatabaseHelpers.Quotes("\\" & mObjDataHandler.GStr_Host) & " And tblFiles.[Host Name] = tblFileSecurity.[Host Name] And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path]= [SecFolder/FilePath] And [Share Name]=[SecShareName]"
                    Else
                        WhereFrom = " From [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" + mObjDataHandler.Gstr_TableTimeStamp + "tblFiles],[NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" + mObjDataHandler.Gstr_TableTimeStamp + "tblFileSecurity] Where [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" + mObjDataHandler.Gstr_TableTimeStamp + "tblFiles].[Host Name]=" & DatabaseHelpers.Quotes("\\" & mObjDataHandler.GStr_Host) & " And [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" + mObjDataHandler.Gstr_TableTimeStamp + "tblFiles].[Host Name] =[NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" + mObjDataHandler.Gstr_TableTimeStamp + "tblFileSecurity].[Host Name] And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path]= [SecFolder/FilePath] And [Share Name]=[SecShareName]"
                    End If
                Case "Disks"
                    ' This branch and Replication use the same unprefixed table name for both
                    ' back ends.
                    WhereFrom = " From tblDrive Where [Host Name]=" & DatabaseHelpers.Quotes("\\" & mObjDataHandler.GStr_Host)
                Case "Printers"
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        WhereFrom = " From tblPrinter Where [Host Name]=" & DatabaseHelpers.Quotes("\\" & mObjDataHandler.GStr_Host)
                    Else
                        ' Only the table name is prefixed and qualified; [Host Name] is bare
                        ' because only one table is read.
                        WhereFrom = " From [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" + mObjDataHandler.Gstr_TableTimeStamp + "tblPrinter] Where [Host Name]=" & DatabaseHelpers.Quotes("\\" & mObjDataHandler.GStr_Host)
                    End If
                Case "Current Sessions"
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        WhereFrom = " From tblCurrent Where [Host Name]=" & DatabaseHelpers.Quotes("\\" & mObjDataHandler.GStr_Host)
                    Else
                        WhereFrom = " From [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" + mObjDataHandler.Gstr_TableTimeStamp + "tblCurrent] Where [Host Name]=" & DatabaseHelpers.Quotes("\\" & mObjDataHandler.GStr_Host)
                    End If
                Case "Replication"
                    WhereFrom = " From tblReplications Where [Host Name]=" & DatabaseHelpers.Quotes("\\" & mObjDataHandler.GStr_Host)
                Case "Open Files"
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        WhereFrom = " From tblOpenFiles Where [Host Name]=" & DatabaseHelpers.Quotes("\\" & mObjDataHandler.GStr_Host)
                    Else
                        WhereFrom = " From [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" + mObjDataHandler.Gstr_TableTimeStamp + "tblOpenFiles] Where [Host Name]=" & DatabaseHelpers.Quotes("\\" & mObjDataHandler.GStr_Host)
                    End If
                Case "Data Sources"
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        WhereFrom = " From tblDSN Where [Host Name]=" & DatabaseHelpers.Quotes("\\" & mObjDataHandler.GStr_Host)
                    Else
                        WhereFrom = " From [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" + mObjDataHandler.Gstr_TableTimeStamp + "tblDSN] Where [Host Name]=" & DatabaseHelpers.Quotes("\\" & mObjDataHandler.GStr_Host)
                    End If
                Case "Scheduled Tasks"
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        WhereFrom = " From tblScheduledTasks Where [Host Name]=" & DatabaseHelpers.Quotes("\\" & mObjDataHandler.GStr_Host)
                    Else
                        WhereFrom = " From [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" + mObjDataHandler.Gstr_TableTimeStamp + "tblScheduledTasks] Where [Host Name]=" & DatabaseHelpers.Quotes("\\" & mObjDataHandler.GStr_Host)
                    End If
                Case "Others"
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        WhereFrom = " From tblOther Where [Host Name]=" & DatabaseHelpers.Quotes("\\" & mObjDataHandler.GStr_Host)
                    Else
                        WhereFrom = " From [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" + mObjDataHandler.Gstr_TableTimeStamp + "tblOther] Where [Host Name]=" & DatabaseHelpers.Quotes("\\" & mObjDataHandler.GStr_Host)
                    End If
                ' An unmatched tab yields an empty FROM, so Query returns only "Select  " and the
                ' column list, plus any filter and grouping text.
                Case Else
                    WhereFrom = ""
            End Select
        End Get
    End Property


    ''' <summary>
    ''' Lists the tables whose rows Collect clears for this host before a new collection. Shares,
    ''' Disks and Others share three tables: disk, disk security and other. Each remaining listed
    ''' tab has one table. Folders and Files match no case and leave the array unassigned; Collect
    ''' sends those tabs to CollectFolders and CollectFiles, which use FolderTable and FileTable
    ''' instead.
    ''' </summary>
    Public ReadOnly Property Tables() As String()
        Get
            Dim ArrTable() As String

            Select Case Replace(mObjDataHandler.GStr_Tab, "Resources-", "")
                Case "Shares", "Disks", "Others"
                    ReDim ArrTable(2)
                    ' Only this case and Printers check the back end. On SQL Server each name
                    ' carries the Gstr_TableTimeStamp prefix inside the brackets, so prefix P
                    ' gives [PtblDisk].
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        ArrTable(0) = "[" & mObjDataHandler.Gstr_TableTimeStamp & "tblDisk]"
                        ArrTable(1) = "[" & mObjDataHandler.Gstr_TableTimeStamp & "tblDiskSecurity]"
                        ArrTable(2) = "[" & mObjDataHandler.Gstr_TableTimeStamp & "tblOther]"
                    Else
                        ArrTable(0) = "[tblDisk]"
                        ArrTable(1) = "[tblDiskSecurity]"
                        ArrTable(2) = "[tblOther]"
                    End If
                Case "Printers"
                    ReDim ArrTable(0)
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        ArrTable(0) = "[" & mObjDataHandler.Gstr_TableTimeStamp & "tblPrinter]"
                    Else
                        ArrTable(0) = "[tblPrinter]"
                    End If
                Case "Scheduled Tasks"
                    ReDim ArrTable(0)
                    ' These five single-table cases add the prefix on both back ends.
                    ArrTable(0) = "[" + mObjDataHandler.Gstr_TableTimeStamp & "tblScheduledTasks]"
                Case "Current Sessions"
                    ReDim ArrTable(0)
                    ArrTable(0) = "[" + mObjDataHandler.Gstr_TableTimeStamp & "tblCurrent]"
                Case "Replication"
                    ReDim ArrTable(0)
                    ArrTable(0) = "[" + mObjDataHandler.Gstr_TableTimeStamp & "tblReplications]"
                Case "Open Files"
                    ReDim ArrTable(0)
                    ArrTable(0) = "[" + mObjDataHandler.Gstr_TableTimeStamp & "tblOpenFiles]"
                Case "Data Sources"
                    ReDim ArrTable(0)
                    ArrTable(0) = "[" + mObjDataHandler.Gstr_TableTimeStamp & "tblDSN]"
            End Select
            Tables = VB6.CopyArray(ArrTable)
        End Get
    End Property


    ''' <summary>
    ''' Column list for the tab, used by DefaultQuery and by Query when no custom list is set. Disks
    ''' renames Capacity with As, so the result column is called [Capacity (MB)]. Unknown tabs give
    ''' "", which leaves the SELECT with no columns.
    ''' </summary>
    Public ReadOnly Property Fields() As String
        Get

            Select Case Replace(mObjDataHandler.GStr_Tab, "Resources-", "")
                Case "Shares"
                    Fields = "[Share Name], [Path], [User Name], [Security], [Maximum Uses], [Comment]"
                Case "Folders"
                    If ListOption = "Contents" Then
                        Fields = "[Sub-Folders], [Folder Path]"
                    Else
                        Fields = "[Share Name], [Folder Path], [Sub-Folders], [Owner], [User Name], [Security], [Inherited], [Apply To]"
                    End If
                Case "Files"
                    Fields = "[Share Name], [Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner], [User Name], [Security], [Inherited], [Apply To]"
                Case "Disks"
                    Fields = "[Drive], Capacity As [Capacity (MB)], [Space Used (MB)], [Space Free (MB)]"
                Case "Printers"
                    Fields = "[Printer Name], [Share Name], [Port Name], [Comment], [Driver Name]"
                Case "Current Sessions"
                    Fields = "[Client], [User], [Opens], [Time], [Idle Time]"
                Case "Replication"
                    Fields = "[Type], [Path], [Locks], [Lock Time], [Extent], [Integrity], [Last Update]"
                Case "Open Files"
                    Fields = "[Open File], [Accessed By],[Locks], [Read], [Write], [Create]"
                Case "Data Sources"
                    Fields = "[DSN Type], [DSN Name], [Description], [Driver Name], [Driver Version]"
                Case "Scheduled Tasks"
                    Fields = "[Task Name], [Application], [Start in], [Run As], [Enabled], [Comments], [Schedule Description], [Next Run Time], [Last Run Time], [Status], [Last Result], [Creator],[Delete if not scheduled again],[Start if idle],[Stop if ceases to idle],[Dont start if on batteries],[Stop if going on batteries],[Wake computer to run task]"
                Case "Others"
                    Fields = "[Resource Name], [Maximum Uses], [Path]"
                Case Else
                    Fields = ""
            End Select
        End Get
    End Property


    ''' <summary>
    ''' The three tables CollectFolders clears for the host: shares, folders and folder security.
    ''' Each is bracketed with the Gstr_TableTimeStamp prefix on both back ends.
    ''' </summary>
    Private ReadOnly Property FolderTable() As String()
        Get
            Dim ArrTable(2) As String
            ArrTable(0) = "[" & mObjDataHandler.Gstr_TableTimeStamp & "tblShares]"
            ArrTable(1) = "[" & mObjDataHandler.Gstr_TableTimeStamp & "tblFolders]"
            ArrTable(2) = "[" & mObjDataHandler.Gstr_TableTimeStamp & "tblFolderSecurity]"
            FolderTable = VB6.CopyArray(ArrTable)
        End Get
    End Property


    ''' <summary>
    ''' The three tables CollectFiles clears for the host: shares, files and file security. Each is
    ''' prefixed the same way as in FolderTable.
    ''' </summary>
    Private ReadOnly Property FileTable() As String()
        Get
            Dim ArrTable(2) As String
            ArrTable(0) = "[" & mObjDataHandler.Gstr_TableTimeStamp & "tblShares]"
            ArrTable(1) = "[" & mObjDataHandler.Gstr_TableTimeStamp & "tblFiles]"
            ArrTable(2) = "[" & mObjDataHandler.Gstr_TableTimeStamp & "tblFileSecurity]"
            FileTable = VB6.CopyArray(ArrTable)
        End Get
    End Property


    ''' <summary>
    ''' Custom column list that DatabaseHelpers.GetCustom derives from the data handler. An empty
    ''' result makes Query fall back to Fields.
    ''' </summary>
    Private ReadOnly Property Custom() As String
        Get
            Custom = DatabaseHelpers.GetCustom(mObjDataHandler)
        End Get
    End Property

    Private ReadOnly Property Filter() As String
        Get
            ' Filter text from DatabaseHelpers.GetFilter. Query adds it after WhereFrom only when
            ' it is non-empty.
            Filter = DatabaseHelpers.GetFilter(mObjDataHandler)
        End Get
    End Property

    ''' <summary>
    ''' Query without custom columns, filter, grouping or ordering. A tab suffix of exactly "Disk"
    ''' selects the columns Capacity, SpaceUsed and SpaceFree. Every other suffix, including
    ''' "Disks", uses Fields; on MDB, for example, Printers gives "Select  [Printer Name], ... From
    ''' tblPrinter Where [Host Name]=...".
    ''' </summary>
    Public ReadOnly Property DefaultQuery() As String
        Get
            If Replace(mObjDataHandler.GStr_Tab, "Resources-", "") = "Disk" Then
                DefaultQuery = "Select  [Drive], Capacity, SpaceUsed, SpaceFree" + WhereFrom
            Else
                DefaultQuery = "Select  " + Fields() + WhereFrom
            End If
        End Get

    End Property

    ''' <summary>
    ''' Assembles the full report query. Example: on MDB, with tab "Resources-Files", no custom list
    ''' and filter F, it yields "Select  " + Fields + " From tblFiles, tblFileSecurity Where ..." +
    ''' " And F" + " GROUP BY ... [SNo]" + " ORDER BY [SNo], [Folder/File Type] DESC". The filter is
    ''' joined with " And " because WhereFrom ends inside a WHERE clause.
    ''' </summary>
    Public ReadOnly Property Query() As String
        Get
            Dim custom_Renamed As String
            Dim TempFilter As String

            custom_Renamed = Custom
            ' Len returns 0 for both "" and Nothing, so either value from GetCustom falls back to
            ' Fields.
            If Len(custom_Renamed) = 0 Then
                custom_Renamed = Fields
            End If

            TempFilter = Filter
            If Len(TempFilter) <> 0 Then
                TempFilter = " And " & TempFilter
            End If
            Query = "Select  " & custom_Renamed & WhereFrom & TempFilter & WhereGroupBy & WhereOrder
        End Get
    End Property

    Public ReadOnly Property IsFiltered() As Boolean
        Get
            ' True when the handler yields any filter text. It calls GetFilter directly, with the
            ' same result as the private Filter property.
            IsFiltered = Len(DatabaseHelpers.GetFilter(mObjDataHandler)) <> 0
        End Get
    End Property

    Public ReadOnly Property IsCustomized() As Boolean
        Get
            ' True when GetCustom returns any text, which is exactly the case in which Query uses
            ' the custom list instead of Fields.
            IsCustomized = Len(DatabaseHelpers.GetCustom(mObjDataHandler)) <> 0
        End Get
    End Property

    ''' <summary>
    ''' Runs a collection for the current tab and leaves the stored status in AStr_Status. It
    ''' returns True on every path, early exits included, except a Cancel reply to the
    ''' canceled-collection prompt. Callers learn what happened from AStr_Status rather than from
    ''' the return value. ABForced skips the status check and always clears old rows first.
    ''' ReportGeneratedDate is passed ByRef to the status helpers and is shown in the refresh
    ''' prompt.
    ''' </summary>
    Public Function Collect(ByRef AStr_Status As String, ByVal ABForced As Boolean, Optional ByRef ReportGeneratedDate As String = "") As Boolean

        Dim lStr_DBName As String = String.Empty
        Dim LStr_Interactive As Boolean
        Dim iCntr As Short

        Dim ARKObj As Object
        Dim RecSetConnect As Object = Nothing
        Dim RsLstShr As Object = Nothing
        Dim RsShareothers As Object = Nothing
        Dim RsOthers As Object = Nothing

        Dim rsStatus As Object = Nothing
        Dim rsErrorInfo As Object = Nothing

        Dim LObj_DataHandler As DataHandler
        Dim LStr_ReportTableTabName As String

        With mObjDataHandler
            ' A GStr_Interactive value of "Y" enables dialogs. Any other value, including empty,
            ' makes every prompt path return without asking.
            If .GStr_Interactive = "Y" Then
                LStr_Interactive = True
            Else
                LStr_Interactive = False
            End If

            ' Sets the attached grid's column count to zero before collecting. This is skipped
            ' when no grid is attached.
            If Not .GGrid Is Nothing Then
                .GGrid.ColumnCount = 0
            End If

            ' The comparison is exact and case-sensitive on the full tab name. Folders and Files
            ' have their own routines because they clear different tables and pass different
            ' options to the collector.
            If .GStr_Tab = "Resources-Folders" Then
                Collect = CollectFolders(AStr_Status, ABForced, ReportGeneratedDate)
            ElseIf .GStr_Tab = "Resources-Files" Then
                Collect = CollectFiles(AStr_Status, ABForced, ReportGeneratedDate)
            Else
                Collect = True
                ' The database name depends on the back end. If it is neither MDB nor SQL,
                ' lStr_DBName stays empty.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    lStr_DBName = .DbName(".")
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    lStr_DBName = .SingleSQLDbName(".")
                End If

                ' Without forcing, the stored status decides the next step: "Error" returns at
                ' once, "Done" and "Canceled" prompt only in interactive mode, and any other
                ' status goes straight to collection without clearing tables.
                If Not ABForced Then
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        AStr_Status = DatabaseHelpers.GetReportStatus("\\" & .GStr_Host, .CollectionKey, lStr_DBName, (.GStr_Interactive = "Y"), .GetTableResName("."), ReportGeneratedDate)
                    Else
                        AStr_Status = DatabaseHelpers.GetReportStatusWithTableName("\\" & .GStr_Host, .CollectionKey, lStr_DBName, (.GStr_Interactive = "Y"), .Gstr_TableTimeStamp & "tblError", .Gstr_TableTimeStamp & "tblStatus", ReportGeneratedDate)
                    End If

                    If AStr_Status = "Error" Then
                        Exit Function
                    ElseIf AStr_Status = "Done" Then
                        If .GStr_Interactive = "Y" Then
                            Dim result As DialogResult = Nothing
                            ' On Yes the status becomes "Not Collected", and this host's rows and
                            ' its status row are cleared before collecting again. On No nothing
                            ' changes and the function returns True.
                            result = MessageBox.Show("The report has been collected on " + ReportGeneratedDate + ". Do you want to refresh the report?", "NTFS Security Auditor", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                            If result = Windows.Forms.DialogResult.Yes Then
                                AStr_Status = "Not Collected"
                                ' UBound is 2 for Shares, Disks and Others and 0 for the other
                                ' listed tabs, so one to three tables are cleared by host. Tables
                                ' is re-evaluated on every loop test and index, building a new
                                ' array each time.
                                For iCntr = 0 To UBound(Tables)
                                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                                        DatabaseHelpers.Zap(Tables(iCntr), .DbName("."), "[Host Name]=" & DatabaseHelpers.Quotes("\\" & .GStr_Host))
                                    Else
                                        DatabaseHelpers.ZapSQLTable(Tables(iCntr), .SingleSQLDbName("."), "[Host Name]=" & DatabaseHelpers.Quotes("\\" & .GStr_Host))
                                    End If
                                Next
                                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                                    ' The status row is chosen by source host and report key, so
                                    ' other reports for the same host keep their status.
                                    DatabaseHelpers.Zap("tblStatus", .DbName("."), "Src=" & DatabaseHelpers.Quotes("\\" & .GStr_Host) & " And ReportName=" & DatabaseHelpers.Quotes(.CollectionKey))
                                Else
                                    DatabaseHelpers.ZapSQLTable(.Gstr_TableTimeStamp & "tblStatus", .SingleSQLDbName("."), "Src=" & DatabaseHelpers.Quotes("\\" & .GStr_Host) & " And ReportName=" & DatabaseHelpers.Quotes(.CollectionKey))
                                End If
                            Else
                                Exit Function
                            End If
                        Else
                            Exit Function
                        End If
                    ElseIf AStr_Status = "Canceled" Then
                        If .GStr_Interactive <> "Y" Then
                            Exit Function
                        End If
                        Const NTFSSecAdt As String = "NTFS Security Auditor"
                        Dim ResponseVariable As VB.MsgBoxResult

                        ' The style flags combine as numbers: AbortRetryIgnore (2) Or OkCancel (1)
                        ' gives 3, the YesNoCancel button set, plus the Question icon. That is why
                        ' the replies checked are Cancel, No and Yes.
                        ResponseVariable = MsgBox("The previous data collection was canceled." & vbCrLf & "Do you want to refresh data ?", MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Question Or MsgBoxStyle.OkCancel, NTFSSecAdt)
                        ' Cancel is the only reply that makes Collect return False. No keeps the
                        ' canceled data and returns True without collecting.
                        If ResponseVariable = MsgBoxResult.Cancel Then
                            Collect = False
                            Exit Function
                        ElseIf ResponseVariable = MsgBoxResult.No Then
                            Exit Function
                        ElseIf ResponseVariable = MsgBoxResult.Yes Then
                            'Delete the Status data for the specified report
                            For iCntr = 0 To UBound(Tables)
                                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                                    DatabaseHelpers.Zap(Tables(iCntr), .DbName("."), "[Host Name]=" & DatabaseHelpers.Quotes("\\" & .GStr_Host))
                                Else
                                    DatabaseHelpers.ZapSQLTable(Tables(iCntr), .SingleSQLDbName("."), "[Host Name]=" & DatabaseHelpers.Quotes("\\" & .GStr_Host))
                                End If
                            Next
                            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                                DatabaseHelpers.Zap("tblStatus", .DbName("."), "Src=" & DatabaseHelpers.Quotes("\\" & .GStr_Host) & " And ReportName=" & DatabaseHelpers.Quotes(.CollectionKey))
                            Else
                                DatabaseHelpers.ZapSQLTable(.Gstr_TableTimeStamp & "tblStatus", .SingleSQLDbName("."), "Src=" & DatabaseHelpers.Quotes("\\" & .GStr_Host) & " And ReportName=" & DatabaseHelpers.Quotes(.CollectionKey))
                            End If
                        End If
                    End If
                Else
                    'Delete the Status data for the specified report
                    For iCntr = 0 To UBound(Tables)
                        ' A forced run clears the same tables and status row as the Yes replies
                        ' above, without any prompt.
                        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            DatabaseHelpers.Zap(Tables(iCntr), .DbName("."), "[Host Name]=" & DatabaseHelpers.Quotes("\\" & .GStr_Host))
                        Else
                            DatabaseHelpers.ZapSQLTable(Tables(iCntr), .SingleSQLDbName("."), "[Host Name]=" & DatabaseHelpers.Quotes("\\" & .GStr_Host))
                        End If
                    Next
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        DatabaseHelpers.Zap("tblStatus", .DbName("."), "Src=" & DatabaseHelpers.Quotes("\\" & .GStr_Host) & " And ReportName=" & DatabaseHelpers.Quotes(.CollectionKey))
                    Else
                        DatabaseHelpers.ZapSQLTable(.Gstr_TableTimeStamp & "tblStatus", .SingleSQLDbName("."), "Src=" & DatabaseHelpers.Quotes("\\" & .GStr_Host) & " And ReportName=" & DatabaseHelpers.Quotes(.CollectionKey))
                    End If
                End If

                ' Creates the collector by ProgId at run time, which fails if that COM class is
                ' not registered. Every later call on ARKObj is late-bound.
                ARKObj = VB.CreateObject("NTFSSecurityAuditorSupport.ARKInfo")
                ARKObj.bstrInteractive = mObjDataHandler.GStr_Interactive
                ' The log name is GStr_Path followed by the file name, with no separator added.
                ' GStr_Path must already end in one: "C:\Audit\" gives
                ' "C:\Audit\NTFSSecurityAuditorErrorLog.Log".
                ARKObj.ErrorLogFileName = mObjDataHandler.GStr_Path & "NTFSSecurityAuditorErrorLog.Log"

                ' Only the SQL back end gets recordsets. Each query uses "where 1=2", which no row
                ' satisfies, so it opens an empty recordset that carries the table's columns for
                ' the collector. On MDB only IsMDB is set, and the collector gets the database
                ' name instead.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    LObj_DataHandler = mObjDataHandler
                    LStr_ReportTableTabName = Replace(LObj_DataHandler.GStr_Tab, "Resources-", "")
                    ' Shares, Disks and Others get three recordsets, on the disk, disk security
                    ' and other tables, matching the three entries Tables lists for those tabs.
                    If LStr_ReportTableTabName = "Shares" OrElse LStr_ReportTableTabName = "Disks" OrElse LStr_ReportTableTabName = "Others" Then
                        ' A False result ends Collect with True and leaves AStr_Status as set
                        ' before this point.
                        If Not (GetSQLRecordSet(RecSetConnect, RsLstShr, ("NTFSSecurityAuditor-" & My.Computer.Name), "Select * from [" & mObjDataHandler.Gstr_TableTimeStamp & "tblDisk] where 1=2")) Then
                            Exit Function
                        End If

                        If Not (GetSQLRecordSet(RecSetConnect, RsShareothers, ("NTFSSecurityAuditor-" & My.Computer.Name), "Select * from [" & mObjDataHandler.Gstr_TableTimeStamp & "tblDiskSecurity] where 1=2")) Then
                            Exit Function
                        End If

                        If Not (GetSQLRecordSet(RecSetConnect, RsOthers, ("NTFSSecurityAuditor-" & My.Computer.Name), "Select * from [" & mObjDataHandler.Gstr_TableTimeStamp & "tblOther] where 1=2")) Then
                            Exit Function
                        End If
                        ARKObj.rsSQLConnct = RsLstShr
                        ARKObj.rsSQLConSec = RsShareothers
                        ARKObj.rsShareothers = RsOthers
                    Else
                        ' Any other tab gets one recordset on its single table from Tables(0),
                        ' which is already bracketed and prefixed.
                        If Not (GetSQLRecordSet(RecSetConnect, RsLstShr, ("NTFSSecurityAuditor-" & My.Computer.Name), "Select * from " & Tables(0) & " where 1=2")) Then
                            Exit Function
                        End If
                        ARKObj.rsSQLConnct = RsLstShr
                    End If
                    ' The alias was only used to read the tab name, so it is released before the
                    ' status recordsets are opened.
                    LObj_DataHandler = Nothing

                    ' Status and error recordsets are opened for every SQL collection, whatever
                    ' the tab.
                    If Not (GetSQLRecordSet(RecSetConnect, rsStatus, ("NTFSSecurityAuditor-" & My.Computer.Name), "Select * from [" & mObjDataHandler.Gstr_TableTimeStamp & "tblStatus] where 1=2")) Then
                        Exit Function
                    End If

                    If Not (GetSQLRecordSet(RecSetConnect, rsErrorInfo, ("NTFSSecurityAuditor-" & My.Computer.Name), "Select * from [" & mObjDataHandler.Gstr_TableTimeStamp & "tblError] where 1=2")) Then
                        Exit Function
                    End If

                    ARKObj.IsMDB = False
                    ARKObj.rsStatus = rsStatus
                    ARKObj.rsErrorInfo = rsErrorInfo
                Else
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        ARKObj.IsMDB = True
                    End If
                End If
                Dim ARKLoginName As String = String.Empty
                Dim ARKPassword As String = String.Empty
                ' Looks up credentials for the handler's custom domain into two local strings.
                ' They start empty and are passed on to GetResourceDetails.
                ADConnectionManager.GetUserNamePasswordForDomain(.GstrCustomDomainName, ARKLoginName, ARKPassword)

                ' Passes host, credentials, report key and DbName(".") on both back ends; on SQL
                ' the recordsets set above go with the call.
                ARKObj.GetResourceDetails(.GStr_Host, ARKLoginName, ARKPassword, .CollectionKey, .DbName("."))


                ' Recordsets and the connection are closed only on SQL, where they were opened.
                ' RsShareothers and RsOthers are still Nothing for single-table tabs when they are
                ' passed here.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    CloseRecordsetEx(RsLstShr)
                    CloseRecordsetEx(RsShareothers)
                    CloseRecordsetEx(RsOthers)
                    CloseRecordsetEx(rsStatus)
                    CloseRecordsetEx(rsErrorInfo)
                    CloseDBConnectionEx(RecSetConnect)
                End If
                ARKObj = Nothing

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    ' Reads the status again, so AStr_Status and ReportGeneratedDate reflect this
                    ' run for the caller.
                    AStr_Status = DatabaseHelpers.GetReportStatus("\\" & .GStr_Host, .CollectionKey, lStr_DBName, LStr_Interactive, .GetTableResName("."), ReportGeneratedDate)
                Else
                    AStr_Status = DatabaseHelpers.GetReportStatusWithTableName("\\" & .GStr_Host, .CollectionKey, lStr_DBName, LStr_Interactive, .Gstr_TableTimeStamp & "tblError", .Gstr_TableTimeStamp & "tblStatus", ReportGeneratedDate)
                End If


            End If

        End With

    End Function

    ''' <summary>
    ''' Collection for the Folders tab, in the same order as Collect: status check, optional
    ''' clearing, ARKInfo setup, GetFolderDetails, cleanup and a status reread. Unlike Collect, a
    ''' "Done" status returns at once even in interactive mode. The status is always read with
    ''' GetReportStatusWithTableName, using the prefixed tblError and tblStatus names on both back
    ''' ends.
    ''' </summary>
    Public Function CollectFolders(ByRef AStr_Status As String, ByVal ABForced As Boolean, ByRef ReportGeneratedDate As String) As Boolean

        Dim lStr_DBName As String = String.Empty
        Dim LStr_Interactive As Boolean

        Dim iCntr As Short
        Dim ARKObj As Object
        Dim RecSetConnect As Object = Nothing
        Dim RsLstShr As Object = Nothing
        Dim RsShareothers As Object = Nothing

        Dim rsStatus As Object = Nothing
        Dim rsErrorInfo As Object = Nothing

        With mObjDataHandler
            If Not .GGrid Is Nothing Then
                .GGrid.ColumnCount = 0
            End If

            If .GStr_Interactive = "Y" Then
                LStr_Interactive = True
            Else
                LStr_Interactive = False
            End If

            ' Set before any exit, so every early return yields True unless the Cancel branch
            ' below overrides it.
            CollectFolders = True
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                lStr_DBName = .DbName(".")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                lStr_DBName = .SingleSQLDbName(".")
            End If

            If Not ABForced Then

                AStr_Status = DatabaseHelpers.GetReportStatusWithTableName("\\" & .GStr_Host, .CollectionKey, lStr_DBName, LStr_Interactive, .Gstr_TableTimeStamp & "tblError", .Gstr_TableTimeStamp & "tblStatus", ReportGeneratedDate)

                ' "Error" and "Done" both return True without offering a refresh.
                If AStr_Status = "Error" Then
                    Exit Function
                ElseIf AStr_Status = "Done" Then
                    Exit Function
                ElseIf AStr_Status = "Canceled" Then

                    If .GStr_Interactive <> "Y" Then
                        Exit Function
                    End If

                    Const NTFSSecAdt As String = "NTFS Security Auditor"
                    Dim ResponseVariable As VB.MsgBoxResult

                    ' Same Yes/No/Cancel dialog as in Collect; Cancel returns False, No returns
                    ' True without collecting.
                    ResponseVariable = MsgBox("The previous data collection was canceled." & vbCrLf & "Do you want to refresh data ?", MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Question Or MsgBoxStyle.OkCancel, NTFSSecAdt)
                    If ResponseVariable = MsgBoxResult.Cancel Then
                        CollectFolders = False
                        Exit Function
                    ElseIf ResponseVariable = MsgBoxResult.No Then
                        Exit Function
                    ElseIf ResponseVariable = MsgBoxResult.Yes Then
                        'Delete the Status data for the specified report
                        For iCntr = 0 To UBound(FolderTable)
                            ' Clears the shares, folders and folder security rows for the host. On
                            ' MDB lStr_DBName equals DbName("."), so both back ends pass
                            ' lStr_DBName here.
                            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                                DatabaseHelpers.Zap(FolderTable(iCntr), lStr_DBName, "[Host Name]=" & DatabaseHelpers.Quotes("\\" & .GStr_Host))
                            Else
                                DatabaseHelpers.ZapSQLTable(FolderTable(iCntr), lStr_DBName, "[Host Name]=" & DatabaseHelpers.Quotes("\\" & .GStr_Host))
                            End If
                        Next
                        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            DatabaseHelpers.Zap("tblStatus", .DbName("."), "Src=" & DatabaseHelpers.Quotes("\\" & .GStr_Host) & " And ReportName=" & DatabaseHelpers.Quotes(.CollectionKey))
                        Else
                            ' On SQL the prefixed status table name is bracketed here, and the row
                            ' is chosen by host and report key as in Collect.
                            DatabaseHelpers.ZapSQLTable("[" & .Gstr_TableTimeStamp & "tblStatus]", lStr_DBName, "Src=" & DatabaseHelpers.Quotes("\\" & .GStr_Host) & " And ReportName=" & DatabaseHelpers.Quotes(.CollectionKey))
                        End If
                    End If
                End If
            Else
                'Delete the Status data for the specified report
                For iCntr = 0 To UBound(FolderTable)
                    ' A forced run clears the same three tables and status row without checking
                    ' the stored status.
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        DatabaseHelpers.Zap(FolderTable(iCntr), lStr_DBName, "[Host Name]=" & DatabaseHelpers.Quotes("\\" & .GStr_Host))
                    Else
                        DatabaseHelpers.ZapSQLTable(FolderTable(iCntr), lStr_DBName, "[Host Name]=" & DatabaseHelpers.Quotes("\\" & .GStr_Host))
                    End If
                Next
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    DatabaseHelpers.Zap("tblStatus", .DbName("."), "Src=" & DatabaseHelpers.Quotes("\\" & .GStr_Host) & " And ReportName=" & DatabaseHelpers.Quotes(.CollectionKey))
                Else
                    DatabaseHelpers.ZapSQLTable("[" & .Gstr_TableTimeStamp & "tblStatus]", lStr_DBName, "Src=" & DatabaseHelpers.Quotes("\\" & .GStr_Host) & " And ReportName=" & DatabaseHelpers.Quotes(.CollectionKey))
                End If
            End If

            ARKObj = VB.CreateObject("NTFSSecurityAuditorSupport.ARKInfo")
            ARKObj.bstrInteractive = mObjDataHandler.GStr_Interactive
            ARKObj.ErrorLogFileName = mObjDataHandler.GStr_Path & "NTFSSecurityAuditorErrorLog.Log"

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ' Opens empty recordsets on folders, folder security, status and error. A failure
                ' at any step returns True without running the collector.
                If Not (GetSQLRecordSet(RecSetConnect, RsLstShr, ("NTFSSecurityAuditor-" & My.Computer.Name), "Select * from [" & .Gstr_TableTimeStamp + "tblFolders] where 1=2")) Then
                    Exit Function
                End If

                If Not (GetSQLRecordSet(RecSetConnect, RsShareothers, ("NTFSSecurityAuditor-" & My.Computer.Name), "Select * from [" & .Gstr_TableTimeStamp + "tblFolderSecurity] where 1=2")) Then
                    Exit Function
                End If

                If Not (GetSQLRecordSet(RecSetConnect, rsStatus, ("NTFSSecurityAuditor-" & My.Computer.Name), "Select * from [" & .Gstr_TableTimeStamp + "tblStatus] where 1=2")) Then
                    Exit Function
                End If

                If Not (GetSQLRecordSet(RecSetConnect, rsErrorInfo, ("NTFSSecurityAuditor-" & My.Computer.Name), "Select * from [" & .Gstr_TableTimeStamp + "tblError] where 1=2")) Then
                    Exit Function
                End If

                ARKObj.IsMDB = False
                ARKObj.rsSQLConnct = RsLstShr
                ARKObj.rsSQLConSec = RsShareothers
                ARKObj.rsStatus = rsStatus
                ARKObj.rsErrorInfo = rsErrorInfo
            Else
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    ARKObj.IsMDB = True
                End If
            End If
            ' ListOption and ListWhat reach the collector only through this call, along with the
            ' share list, enumeration flag, depth and permission-hiding option.
            ARKObj.GetFolderDetails(.GStr_Host, .CollectionKey, ListOfShares, ListOption, ListWhat, Enumerate, SubFolderLevel, HideIdenticalPermissions, .DbName("."))

            ' Closes exactly the four recordsets and the connection opened above for SQL.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                CloseRecordsetEx(RsLstShr)
                CloseRecordsetEx(RsShareothers)
                CloseRecordsetEx(rsStatus)
                CloseRecordsetEx(rsErrorInfo)
                CloseDBConnectionEx(RecSetConnect)
            End If
            ARKObj = Nothing

            ' Reread after collection, so AStr_Status and ReportGeneratedDate describe this run.
            AStr_Status = DatabaseHelpers.GetReportStatusWithTableName("\\" & .GStr_Host, .CollectionKey, lStr_DBName, LStr_Interactive, .Gstr_TableTimeStamp & "tblError", .Gstr_TableTimeStamp & "tblStatus", ReportGeneratedDate)

        End With
    End Function

    ''' <summary>
    ''' Collection for the Files tab, with the same steps as CollectFolders but using FileTable,
    ''' recordsets on tblFiles and tblFileSecurity, and GetFileDetails. ReportGenerated plays the
    ''' role of ReportGeneratedDate. ListOption and ListWhat are not sent to the collector.
    ''' </summary>
    Public Function CollectFiles(ByRef AStr_Status As String, _
    ByVal ABForced As Boolean, ByRef ReportGenerated As String) As Boolean

        Dim lStr_DBName As String = String.Empty
        Dim LStr_Interactive As Boolean
        Dim iCntr As Short

        Dim ARKObj As Object
        Dim RecSetConnect As Object = Nothing
        Dim RsLstShr As Object = Nothing
        Dim RsShareothers As Object = Nothing

        Dim rsStatus As Object = Nothing
        Dim rsErrorInfo As Object = Nothing

        With mObjDataHandler
            If Not .GGrid Is Nothing Then
                .GGrid.ColumnCount = 0
            End If

            ' Set before any exit, so only the Cancel reply below makes the function return False.
            CollectFiles = True
            If .GStr_Interactive = "Y" Then
                LStr_Interactive = True
            Else
                LStr_Interactive = False
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                lStr_DBName = .DbName(".")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                lStr_DBName = .SingleSQLDbName(".")
            End If

            If Not ABForced Then

                AStr_Status = DatabaseHelpers.GetReportStatusWithTableName("\\" & .GStr_Host, .CollectionKey, lStr_DBName, LStr_Interactive, mObjDataHandler.Gstr_TableTimeStamp & "tblError", mObjDataHandler.Gstr_TableTimeStamp & "tblStatus", ReportGenerated)

                ' As in CollectFolders, "Error" and "Done" return True at once with no refresh
                ' prompt.
                If AStr_Status = "Error" Then
                    Exit Function
                ElseIf AStr_Status = "Done" Then
                    Exit Function
                ElseIf AStr_Status = "Canceled" Then

                    If mObjDataHandler.GStr_Interactive <> "Y" Then
                        Exit Function
                    End If

                    Const NTFSSecAdt As String = "NTFS Security Auditor"
                    Dim ResponseVariable As VB.MsgBoxResult

                    ' Same Yes/No/Cancel dialog as in Collect, with the same meaning for each
                    ' reply.
                    ResponseVariable = MsgBox("The previous data collection was canceled." & vbCrLf & "Do you want to refresh data ?", MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Question Or MsgBoxStyle.OkCancel, NTFSSecAdt)
                    If ResponseVariable = MsgBoxResult.Cancel Then
                        CollectFiles = False
                        Exit Function
                    ElseIf ResponseVariable = MsgBoxResult.No Then
                        Exit Function
                    ElseIf ResponseVariable = MsgBoxResult.Yes Then
                        'Delete the Status data for the specified report
                        For iCntr = 0 To UBound(FileTable)
                            ' On MDB the tables are cleared in DbName("."); on SQL, in
                            ' SingleSQLDbName(".") held in lStr_DBName.
                            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                                DatabaseHelpers.Zap(FileTable(iCntr), .DbName("."), "[Host Name]=" & DatabaseHelpers.Quotes("\\" & .GStr_Host))
                            Else
                                DatabaseHelpers.ZapSQLTable(FileTable(iCntr), lStr_DBName, "[Host Name]=" & DatabaseHelpers.Quotes("\\" & .GStr_Host))
                            End If
                        Next
                        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            DatabaseHelpers.Zap("tblStatus", .DbName("."), "Src=" & DatabaseHelpers.Quotes("\\" & .GStr_Host) & " And ReportName=" & DatabaseHelpers.Quotes(.CollectionKey))
                        Else
                            DatabaseHelpers.ZapSQLTable("[" & mObjDataHandler.Gstr_TableTimeStamp & "tblStatus]", lStr_DBName, "Src=" & DatabaseHelpers.Quotes("\\" & .GStr_Host) & " And ReportName=" & DatabaseHelpers.Quotes(.CollectionKey))
                        End If
                    End If
                End If
            Else
                'Delete the Status data for the specified report
                For iCntr = 0 To UBound(FileTable)
                    ' A forced run clears shares, files and file security rows plus the status
                    ' row, without any prompt.
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        DatabaseHelpers.Zap(FileTable(iCntr), .DbName("."), "[Host Name]=" & DatabaseHelpers.Quotes("\\" & .GStr_Host))
                    Else
                        DatabaseHelpers.ZapSQLTable(FileTable(iCntr), lStr_DBName, "[Host Name]=" & DatabaseHelpers.Quotes("\\" & .GStr_Host))
                    End If
                Next
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    DatabaseHelpers.Zap("tblStatus", .DbName("."), "Src=" & DatabaseHelpers.Quotes("\\" & .GStr_Host) & " And ReportName=" & DatabaseHelpers.Quotes(.CollectionKey))
                Else
                    DatabaseHelpers.ZapSQLTable("[" & mObjDataHandler.Gstr_TableTimeStamp & "tblStatus]", lStr_DBName, "Src=" & DatabaseHelpers.Quotes("\\" & .GStr_Host) & " And ReportName=" & DatabaseHelpers.Quotes(.CollectionKey))
                End If
            End If

            ARKObj = VB.CreateObject("NTFSSecurityAuditorSupport.ARKInfo")
            ARKObj.bstrInteractive = mObjDataHandler.GStr_Interactive
            ARKObj.ErrorLogFileName = mObjDataHandler.GStr_Path & "NTFSSecurityAuditorErrorLog.Log"

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ' Opens empty recordsets on files, file security, status and error. A failure at
                ' any step returns True without collecting.
                If Not (GetSQLRecordSet(RecSetConnect, RsLstShr, ("NTFSSecurityAuditor-" & My.Computer.Name), "Select * from  [" & mObjDataHandler.Gstr_TableTimeStamp + "tblFiles] where 1=2")) Then
                    Exit Function
                End If

                If Not (GetSQLRecordSet(RecSetConnect, RsShareothers, ("NTFSSecurityAuditor-" & My.Computer.Name), "Select * from  [" & mObjDataHandler.Gstr_TableTimeStamp + "tblFileSecurity] where 1=2")) Then
                    Exit Function
                End If

                If Not (GetSQLRecordSet(RecSetConnect, rsStatus, ("NTFSSecurityAuditor-" & My.Computer.Name), "Select * from  [" & mObjDataHandler.Gstr_TableTimeStamp + "tblStatus] where 1=2")) Then
                    Exit Function
                End If

                If Not (GetSQLRecordSet(RecSetConnect, rsErrorInfo, ("NTFSSecurityAuditor-" & My.Computer.Name), "Select * from  [" & mObjDataHandler.Gstr_TableTimeStamp + "tblError] where 1=2")) Then
                    Exit Function
                End If

                ARKObj.IsMDB = False
                ARKObj.rsSQLConnct = RsLstShr
                ARKObj.rsSQLConSec = RsShareothers
                ARKObj.rsStatus = rsStatus
                ARKObj.rsErrorInfo = rsErrorInfo
            Else
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    ARKObj.IsMDB = True
                End If
            End If
            ' Passes host, report key, share list, enumeration flag, depth and permission-hiding
            ' option, with DbName(".") on both back ends.
            ARKObj.GetFileDetails(.GStr_Host, .CollectionKey, ListOfShares, Enumerate, SubFolderLevel, HideIdenticalPermissions, .DbName("."))

            ' Closes the four recordsets and the connection only on SQL, where they were opened.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                CloseRecordsetEx(RsLstShr)
                CloseRecordsetEx(RsShareothers)
                CloseRecordsetEx(rsStatus)
                CloseRecordsetEx(rsErrorInfo)
                CloseDBConnectionEx(RecSetConnect)
            End If

            ARKObj = Nothing

            ' The final reread fills AStr_Status and ReportGenerated with the outcome of this
            ' collection.
            AStr_Status = DatabaseHelpers.GetReportStatusWithTableName("\\" & .GStr_Host, .CollectionKey, lStr_DBName, LStr_Interactive, mObjDataHandler.Gstr_TableTimeStamp & "tblError", mObjDataHandler.Gstr_TableTimeStamp & "tblStatus", ReportGenerated)
        End With
    End Function

End Class
