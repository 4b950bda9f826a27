' Builds report SQL for a domain's summary, trust, share and application tabs, and runs a domain
' data collection into either an Access (MDB) or a SQL Server backend. The tab name in the shared
' data handler decides the columns, the FROM/WHERE clause and the sort order. It also decides the
' tables that Collect clears before refilling them. Query adds the stored custom column list and
' filter to that clause, while DefaultQuery ignores both. Collect checks the previous run's
' status, clears old rows, gives a COM ARKInfo object empty recordsets to fill, then reads the
' status back. ShowWindowsConnectionDialog and IsRegistryAccessAllowed let the user authenticate
' to a server whose remote registry cannot be opened.
Option Strict Off
Option Explicit On

Imports NTFSAuditorCommon.mGlob
Imports NTFSAuditorCommon.DBModule
Imports NTFSAuditorDataCom
Imports NTFSAuditorCommon.ADConnectionManager
Imports App.SystemReport
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

''' <summary>
''' COM clients create this class through the ProgId Domain_NET.Domain.
''' </summary>
<ProgId("Domain_NET.Domain")> _
Public Class Domain

    ''' <summary>
    ''' Holds the current tab, domain, table timestamp prefix, paths and grid. Every query property
    ''' and Collect reads it, so replacing it through GObj_DataHandler changes what all of them
    ''' produce.
    ''' </summary>
    Dim FObj_DataHandler As New DataHandler

    Private FObj_ConnectionMGRObject As Object
    Private FStr_ConnectAsUserName As String
    Private FStr_ConnectAsUserPassword As String
    Private FInt_EnumMode As Integer
    ''' <summary>
    ''' Win32 flag values for the WNet calls below; NO_ERROR is the same zero that ThrowException
    ''' treats as success.
    ''' </summary>
    Private Const RESOURCETYPE_DISK As Int32 = &H1
    Private Const CONNECT_INTERACTIVE As Int32 = &H8
    Private Const CONNECT_PROMPT As Int32 = &H10
    Private Const CONNECT_UPDATE_PROFILE As Int32 = &H1
    Private Const NO_ERROR As Int32 = 0

    ''' <summary>
    ''' Adds a network connection to a remote name. With CONNECT_INTERACTIVE the system may show a
    ''' credentials dialog owned by hWndOwner, and a nonzero return is a Win32 error code.
    ''' </summary>
    Private Declare Auto Function WNetAddConnection3 Lib "mpr.dll" (ByVal hWndOwner As IntPtr, _
                                                                    <MarshalAs(UnmanagedType.Struct)> ByRef lpNetResource As NETRESOURCE, _
                                                                    ByVal lpPassword As String, _
                                                                    ByVal lpUserName As String, _
                                                                    ByVal dwFlags As Int32) As Int32
    ''' <summary>
    ''' Removes the connection named by lpName; fForce True drops it even if it is in use, which is
    ''' how a failed connect is undone here.
    ''' </summary>
    Private Declare Auto Function WNetCancelConnection2 Lib "mpr.dll" (ByVal lpName As String, _
                                                                       ByVal dwFlags As Int32, _
                                                                       ByVal fForce As Boolean) As Int32

    ''' <summary>
    ''' Managed copy of the native NETRESOURCE passed by reference to WNetAddConnection3. Fields are
    ''' marshaled in declared order, so the order must stay as it is, and the LPTStr strings follow
    ''' the Auto character set of the declaration.
    ''' </summary>
    Private Structure NETRESOURCE
        Public dwScope As Int32
        Public dwType As Int32
        Public dwDisplayType As Int32
        Public dwUsage As Int32
        <MarshalAs(UnmanagedType.LPTStr)> Public lpLocalName As String
        <MarshalAs(UnmanagedType.LPTStr)> Public lpRemoteName As String
        <MarshalAs(UnmanagedType.LPTStr)> Public lpComment As String
        <MarshalAs(UnmanagedType.LPTStr)> Public lpProvider As String
    End Structure

    Property EnumMode() As Integer
        Get
            EnumMode = FInt_EnumMode
        End Get
        Set(ByVal Value As Integer)
            FInt_EnumMode = Value
        End Set
    End Property


    Property ConnectAsUserName() As String
        Get
            ConnectAsUserName = FStr_ConnectAsUserName
        End Get
        Set(ByVal Value As String)
            FStr_ConnectAsUserName = Value
        End Set
    End Property

    Property ConnectAsUserPassword() As String
        Get
            ConnectAsUserPassword = FStr_ConnectAsUserPassword
        End Get
        Set(ByVal Value As String)
            FStr_ConnectAsUserPassword = Value
        End Set
    End Property

    WriteOnly Property ConnectionMGRObject() As Object
        Set(ByVal Value As Object)
            FObj_ConnectionMGRObject = Value
        End Set
    End Property

    ''' <summary>
    ''' Late-bound setter: with Option Strict Off the Object is converted to DataHandler at run
    ''' time, and a value of another type fails at that point.
    ''' </summary>
    WriteOnly Property GObj_DataHandler() As Object
        Set(ByVal Value As Object)
            FObj_DataHandler = Value
        End Set
    End Property

    ''' <summary>
    ''' Single-entry category list for domains, built fresh on every read.
    ''' </summary>
    ReadOnly Property Categories() As String()
        Get
            Dim strCategories(0) As String
            strCategories(0) = "Shares"

            Categories = VB6.CopyArray(strCategories)
        End Get
    End Property

    ''' <summary>
    ''' Same single-entry pattern as Categories, holding only the trust entry.
    ''' </summary>
    ReadOnly Property CompCategories() As String()
        Get
            Dim strCategories(0) As String
            strCategories(0) = "Trust"

            CompCategories = VB6.CopyArray(strCategories)
        End Get
    End Property

    ''' <summary>
    ''' Returns the FROM and WHERE part of a report query for the current tab. Each known tab ends
    ''' with a condition on the current domain, so Query can append a filter with And. Any other tab
    ''' name gives an empty string.
    ''' </summary>
    Private ReadOnly Property DomainClause() As String
        Get
            Dim TabName As String
            TabName = FObj_DataHandler.GStr_Tab
            If TabName = "Domains-Summary" Then
                DomainClause = " From tblDomainSummary " & _
                               "Where " & _
                               "[Domain Name]=" & _
                               DatabaseHelpers.Quotes(FObj_DataHandler.GStr_Domain)
            ElseIf TabName = "Domains-Trust" Then
                DomainClause = " From tblTrust " & _
                               "Where " & _
                               "[Domain Name]=" & _
                               DatabaseHelpers.Quotes(FObj_DataHandler.GStr_Domain)
            ElseIf TabName = "Domains-Shares" Then
                ' Share reports join disk and disk-security rows on domain, on host name against
                ' server name and on share name; the MDB form uses bare table names.
                If BackEndDatabase = DatabaseOption.MDB Then
                    DomainClause = " From tblDisk, tblDiskSecurity " & _
                                   "Where " & _
                                   "tblDisk.[Domain Name]=" & _
                                   DatabaseHelpers.Quotes(FObj_DataHandler.GStr_Domain) & _
                                    " And tblDisk.[Domain Name] = tblDiskSecurity.[Domain Name]" & _
                                   " And [Host Name] = [Server Name]" & _
                                   " And [Share Name]= [SecShareName]"
                Else
                    ' The SQL Server form fully qualifies every table: on computer PC1 with prefix
                    ' T1_ the first table is [NTFSSecurityAuditor-PC1].dbo.[T1_tblDisk]. Collect
                    ' builds the same database name, so the two must change together.
                    DomainClause = " From [NTFSSecurityAuditor-" & _
                                   My.Computer.Name & _
                                   "].dbo.[" & _
                                   FObj_DataHandler.Gstr_TableTimeStamp & _
                                   "tblDisk],[NTFSSecurityAuditor-" & _
                                   My.Computer.Name & _
                                   "].dbo.[" & _
                                     FObj_DataHandler.Gstr_TableTimeStamp & _
                                   "tblDiskSecurity] Where [NTFSSecurityAuditor-" & _
                                     My.Computer.Name & _
                                   "].dbo.[" & _
                                   FObj_DataHandler.Gstr_TableTimeStamp & _
                                   "tblDisk].[Domain Name]=" & _
                                   DatabaseHelpers.Quotes(FObj_DataHandler.GStr_Domain) & _
                                   " And [NTFSSecurityAuditor-" & _
                                    My.Computer.Name & _
                                   "].dbo.[" & _
                                    FObj_DataHandler.Gstr_TableTimeStamp & _
                                   "tblDisk].[Domain Name] =" & _
                                   "[NTFSSecurityAuditor-" & _
                                   My.Computer.Name & _
                                   "].dbo.[" & _
                                   FObj_DataHandler.Gstr_TableTimeStamp & _
                                   "tblDiskSecurity].[Domain Name]" & _
                                   " And [Host Name] = [Server Name]" & _
                                   " And [Share Name]= [SecShareName]"
                End If
            ElseIf TabName = "Domains-Applications" Then
                DomainClause = " From tblApplicationSummary where " & _
                                          "[Domain Name]=" & _
                                         DatabaseHelpers.Quotes(FObj_DataHandler.GStr_Domain)
            Else
                DomainClause = ""

            End If
        End Get
    End Property

    ''' <summary>
    ''' Default column list per tab. It is used when no custom list is stored, and Query and
    ''' DefaultQuery place it right after Select.
    ''' </summary>
    Public ReadOnly Property Fields() As String
        Get
            Select Case FObj_DataHandler.GStr_Tab
                Case "Domains-Summary"
                    Fields = _
                        "[Host Name], [Attribute]"
                Case "Domains-Trust"
                    Fields = _
                        "[Domain Names], [Trusted], [Trusting]"
                Case "Domains-Shares"
                    Fields = _
                        "[Host Name],[Share Name], [Path], [User Name], [Security], [Maximum Uses], [Comment]"
                Case "Domains-Applications"
                    Fields = _
                       "[Host Name], [Application Name], [Version], [Path], [Installed Date],[Publisher],[Readme],[Size (KB)]"
                Case Else
                    Fields = ""
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Tables whose rows Collect deletes for the current domain before a fresh run. Shares lists
    ''' three tables, with the timestamp prefix added only for SQL Server; the other known tabs list
    ''' one. Any other tab leaves the array as Nothing.
    ''' </summary>
    Public ReadOnly Property Tables() As String()
        Get
            Dim strTableList() As String = Nothing
            Select Case FObj_DataHandler.GStr_Tab
                Case "Domains-Summary"
                    ReDim strTableList(0)
                    strTableList(0) = "tblDomainSummary"
                Case "Domains-Trust"
                    ReDim strTableList(0)
                    strTableList(0) = "tblTrust"
                Case "Domains-Shares"
                    ReDim strTableList(2)
                    If BackEndDatabase = DatabaseOption.SQL Then
                        strTableList(0) = "[" & FObj_DataHandler.Gstr_TableTimeStamp & "tblDisk]"
                        strTableList(1) = "[" & FObj_DataHandler.Gstr_TableTimeStamp & "tblDiskSecurity]"
                        strTableList(2) = "[" & FObj_DataHandler.Gstr_TableTimeStamp & "tblOther]"
                    Else
                        strTableList(0) = "[tblDisk]"
                        strTableList(1) = "[tblDiskSecurity]"
                        strTableList(2) = "[tblOther]"
                    End If
                Case "Domains-Applications"
                    ReDim strTableList(0)
                    strTableList(0) = "tblApplicationSummary"
            End Select
            Tables = VB6.CopyArray(strTableList)
        End Get
    End Property

    '-- customize setting ----------------------
    Private ReadOnly Property CustomSQL() As String
        Get
            ' Column list the user saved for this tab, or empty when there is none; Query falls
            ' back to Fields on empty.
            CustomSQL = DatabaseHelpers.GetCustom(FObj_DataHandler)
        End Get
    End Property

    '--- filter setting ----------------
    Private ReadOnly Property FilterSQL() As String
        Get
            ' User filter condition without a leading keyword; empty means no filter.
            FilterSQL = DatabaseHelpers.GetFilter(FObj_DataHandler)
        End Get
    End Property

    '--- default query ----------------
    Public ReadOnly Property DefaultQuery() As String
        Get
            ' Columns plus clause with no filter or sort. For Domains-Trust this reads: Select
            ' [Domain Names], [Trusted], [Trusting] From tblTrust Where [Domain Name]=<quoted
            ' domain>.
            DefaultQuery = "Select  " & Fields & DomainClause
        End Get
    End Property

    '--- user defined query ----------------
    Public ReadOnly Property Query() As String
        Get
            Dim FStr_CustomSQL As String
            Dim FStr_FilterSQL As String
            FStr_CustomSQL = CustomSQL
            ' A stored custom column list replaces the default columns; it does not add to them.
            If Len(FStr_CustomSQL) = 0 Then FStr_CustomSQL = Fields
            FStr_FilterSQL = FilterSQL
            ' DomainClause already ends in a Where condition, so the filter joins with And. For
            ' Domains-Applications with filter [Host Name]='SRV1' the query ends: [Domain
            ' Name]=<quoted domain> And [Host Name]='SRV1' order by [Host Name],[Application
            ' Name],[Installed Date].
            If Len(FStr_FilterSQL) <> 0 Then
                FStr_FilterSQL = " And " & FStr_FilterSQL
            End If
            Query = "Select  " & _
                     FStr_CustomSQL & _
                     DomainClause & _
                     FStr_FilterSQL & _
                     SortSQL
        End Get
    End Property

    ''' <summary>
    ''' Order-by text per tab. Domains-Trust and unknown tabs keep Nothing, which concatenates as an
    ''' empty string, so Query then has no sort.
    ''' </summary>
    Private ReadOnly Property SortSQL() As String
        Get
            'order by
            Dim FStr_SortSQL As String
            FStr_SortSQL = Nothing
            Select Case FObj_DataHandler.GStr_Tab
                Case "Domains-Shares"
                    FStr_SortSQL = " order by [Host Name],[Share Name]"
                Case "Domains-Applications"
                    FStr_SortSQL = " order by [Host Name],[Application Name],[Installed Date]"
                Case "Domains-Summary"
                    FStr_SortSQL = "order by [Host Name],[Attribute]"
            End Select
            SortSQL = FStr_SortSQL
        End Get
    End Property

    Public ReadOnly Property IsFiltered() As Boolean
        Get
            ' Uses the same helper as FilterSQL, so it is True exactly when Query will append a
            ' filter.
            IsFiltered = Not (Len(DatabaseHelpers.GetFilter(FObj_DataHandler)) = 0)
        End Get
    End Property

    Public ReadOnly Property IsCustomized() As Boolean
        Get
            ' True exactly when Query uses a stored column list instead of Fields.
            IsCustomized = Not (Len(DatabaseHelpers.GetCustom(FObj_DataHandler)) = 0)
        End Get
    End Property

    ''' <summary>
    ''' Collects data for the handler's current domain and reports the run state through
    ''' AStr_Status. It returns False only when the user chooses Cancel at the refresh prompt, and
    ''' True on every other normal exit. ABForced skips the status check and always clears old rows.
    ''' On SQL Server, AScanOption 1 loads the domain's stored host list, 2 loads the computer list
    ''' of strScanProfileName, and 0 loads neither.
    ''' </summary>
    Public Function Collect(ByVal strUserName As String, _
                            ByVal strPassword As String, _
                            ByRef AStr_Status As String, _
                            ByVal ABForced As Boolean, _
                            Optional ByRef AScanOption As Short = 0, _
                            Optional ByRef strScanProfileName As String = "", _
                            Optional ByRef GeneratedDate As String = Nothing) As Boolean


        ' A runtime error anywhere below jumps to errhand, which shows the description in a
        ' message box and returns.
        On Error GoTo errhand
        Dim i As Short
        Dim varResp As MsgBoxResult
        Dim rsNew As Object
        Dim rsSQLConnct As Object
        Dim rsSQLConSec As Object
        Dim rsShareOthers As Object
        Dim rsTab1 As Object
        Dim rsErrorInfo As Object
        Dim rsEnumeration As Object
        Dim strConnect As String
        Dim strEnumRes As String
        Dim strDataSource As String
        Dim GobjARK As Object
        Dim SQLQuery As String = String.Empty

        strEnumRes = FObj_DataHandler.GStr_Resource
        strConnect = FObj_DataHandler.CollectionKey

        ' strDataSource and strConnect are filled from the handler, but the calls below read the
        ' handler directly.
        strDataSource = FObj_DataHandler.DbName(strEnumRes)

        ' Clears the grid's columns before any early exit, so the grid is empty even when the
        ' previous data is kept.
        FObj_DataHandler.GGrid.ColumnCount = 0
        Collect = True
        ' Without ABForced, the stored status of the last run decides what happens. MDB reads it
        ' from the local database; SQL reads it from the timestamp-prefixed tblError and tblStatus
        ' tables.
        If Not ABForced Then
            If BackEndDatabase = DatabaseOption.MDB Then
                AStr_Status = DatabaseHelpers.GetReportStatus(FObj_DataHandler.GStr_Domain, FObj_DataHandler.CollectionKey, _
                                                        FObj_DataHandler.DbName("."), FObj_DataHandler.GStr_Interactive = "Y", _
                                                        FObj_DataHandler.GetTableResName("."), GeneratedDate)
            ElseIf BackEndDatabase = DatabaseOption.SQL Then
                AStr_Status = DatabaseHelpers.GetReportStatusWithTableName(FObj_DataHandler.GStr_Domain, _
                                                        FObj_DataHandler.CollectionKey, "NTFSSecurityAuditor-" & My.Computer.Name, FObj_DataHandler.GStr_Interactive = "Y", _
                                                        FObj_DataHandler.Gstr_TableTimeStamp & "tblError", _
                                                        FObj_DataHandler.Gstr_TableTimeStamp & "tblStatus", GeneratedDate)

            End If

            ' Error and Done keep the existing data: the function returns True without collecting.
            If AStr_Status = "Error" Then Exit Function
            If AStr_Status = "Done" Then Exit Function
            ' A canceled run asks an interactive user whether to refresh; a non-interactive run
            ' keeps the old data. Yes falls through to clearing tables and recollecting, No
            ' returns True, Cancel returns False, and any other answer collects without clearing.
            If AStr_Status = "Canceled" Then
                If FObj_DataHandler.GStr_Interactive = "Y" Then
                    varResp = MsgBox("The previous data collection was canceled." & vbCrLf & "Do you want to refresh data ?", MsgBoxStyle.Question Or MsgBoxStyle.YesNoCancel, "NTFS Security Auditor")
                    Select Case varResp
                        Case MsgBoxResult.No
                            Exit Function
                        Case MsgBoxResult.Yes
                        Case MsgBoxResult.Cancel
                            Collect = False
                            Exit Function
                        Case Else
                            GoTo StartCollect
                    End Select
                Else
                    Exit Function
                End If
            Else
                ' Any other status starts collecting at once, without deleting existing rows.
                GoTo StartCollect
            End If
        End If
        ' Reached on a forced run or a Yes answer. It deletes this domain's rows from each table
        ' of the current tab, then this domain's status row for the collection key, so the status
        ' read at the end reflects only the new run.
        For i = 0 To UBound(Tables)
            If BackEndDatabase = DatabaseOption.MDB Then
                DatabaseHelpers.Zap(Tables(i), FObj_DataHandler.DbName("."), "[Domain Name]=" & DatabaseHelpers.Quotes(FObj_DataHandler.GStr_Domain))
            ElseIf BackEndDatabase = DatabaseOption.SQL Then
                DatabaseHelpers.ZapSQLTable(Tables(i), "NTFSSecurityAuditor-" & My.Computer.Name, "[Domain Name]=" & DatabaseHelpers.Quotes(FObj_DataHandler.GStr_Domain))
            End If
        Next

        If BackEndDatabase = DatabaseOption.MDB Then
            DatabaseHelpers.Zap("tblStatus", FObj_DataHandler.DbName("."), "Src=" & DatabaseHelpers.Quotes(FObj_DataHandler.GStr_Domain) & _
            " And ReportName=" & DatabaseHelpers.Quotes(FObj_DataHandler.CollectionKey))
        ElseIf BackEndDatabase = DatabaseOption.SQL Then
            DatabaseHelpers.ZapSQLTable("[" & FObj_DataHandler.Gstr_TableTimeStamp & "tblStatus]", "NTFSSecurityAuditor-" & My.Computer.Name, "Src=" & DatabaseHelpers.Quotes(FObj_DataHandler.GStr_Domain) & _
            " And ReportName=" & DatabaseHelpers.Quotes(FObj_DataHandler.CollectionKey))
        End If
StartCollect:
        ' The ARKInfo COM object does the collecting. Its error log path is GStr_Path with the
        ' file name appended directly, so GStr_Path needs its trailing separator.
        GobjARK = CreateObject("NTFSSecurityAuditorSupport.ARKInfo")
        GobjARK.bstrInteractive = FObj_DataHandler.GStr_Interactive
        GobjARK.ErrorLogFileName = FObj_DataHandler.GStr_Path & "NTFSSecurityAuditorErrorLog.Log"

        If BackEndDatabase = DatabaseOption.SQL Then
            ' Each "where 1=2" query returns no rows but carries the table's columns, giving
            ' ARKInfo empty recordsets tied to the SQL database. If any of them cannot be opened,
            ' the function returns True without collecting.
            If Not GetSQLRecordSet(rsNew, rsSQLConnct, "NTFSSecurityAuditor-" & My.Computer.Name, "Select * from [" & FObj_DataHandler.Gstr_TableTimeStamp & "tblDisk] where 1=2") Then Exit Function
            If Not GetSQLRecordSet(rsNew, rsSQLConSec, "NTFSSecurityAuditor-" & My.Computer.Name, "Select * from [" & FObj_DataHandler.Gstr_TableTimeStamp & "tblDiskSecurity] where 1=2") Then Exit Function
            If Not GetSQLRecordSet(rsNew, rsShareOthers, "NTFSSecurityAuditor-" & My.Computer.Name, "Select * from [" & FObj_DataHandler.Gstr_TableTimeStamp & "tblOther] where 1=2") Then Exit Function
            If Not GetSQLRecordSet(rsNew, rsTab1, "NTFSSecurityAuditor-" & My.Computer.Name, "Select * from [" & FObj_DataHandler.Gstr_TableTimeStamp & "tblStatus] where 1=2") Then Exit Function
            If Not GetSQLRecordSet(rsNew, rsErrorInfo, "NTFSSecurityAuditor-" & My.Computer.Name, "Select * from [" & FObj_DataHandler.Gstr_TableTimeStamp & "tblError] where 1=2") Then Exit Function
            ' rsEnumeration is opened only for options 1 and 2; with 0 it stays Nothing but is
            ' still passed to ARKInfo and later closed.
            If AScanOption > 0 Then
                If AScanOption = 1 Then
                    SQLQuery = "Select * from [" & FObj_DataHandler.Gstr_TableTimeStamp & "tblDomainSummaryHostsList] where [Domain Name]=" & DatabaseHelpers.Quotes(FObj_DataHandler.GStr_Domain)
                ElseIf AScanOption = 2 Then
                    SQLQuery = "Select * from [" & FObj_DataHandler.Gstr_TableTimeStamp & "tblProfileComputerList] where [Domain Name]=" & DatabaseHelpers.Quotes(FObj_DataHandler.GStr_Domain) & " AND [Profile Name]=" & DatabaseHelpers.Quotes(strScanProfileName)
                End If
                If Not GetSQLRecordSet(rsNew, rsEnumeration, "NTFSSecurityAuditor-" & My.Computer.Name, SQLQuery) Then Exit Function
            End If
            GobjARK.IsMDB = False
            GobjARK.rsSQLConnct = rsSQLConnct
            GobjARK.rsSQLConSec = rsSQLConSec
            GobjARK.rsShareothers = rsShareOthers
            GobjARK.rsStatus = rsTab1
            GobjARK.rsErrorInfo = rsErrorInfo
            GobjARK.rsEnumeration = rsEnumeration
        ElseIf BackEndDatabase = DatabaseOption.MDB Then
            ' No recordsets are passed for MDB; ARKInfo gets DbName(".") through the
            ' GetDomainDetails call instead.
            GobjARK.IsMDB = True
        End If
        ' The status read below happens only after this call returns, so it sees whatever the run
        ' recorded.
        GobjARK.GetDomainDetails(FObj_DataHandler.GStr_Domain, strUserName, strPassword, FObj_DataHandler.CollectionKey, FObj_DataHandler.DbName("."), AScanOption, strScanProfileName)
        ' Closes every recordset first and then rsNew, the connection passed to each
        ' GetSQLRecordSet call above.
        If BackEndDatabase = DatabaseOption.SQL Then
            CloseRecordsetEx(rsSQLConnct)
            CloseRecordsetEx(rsSQLConSec)
            CloseRecordsetEx(rsShareOthers)
            CloseRecordsetEx(rsTab1)
            CloseRecordsetEx(rsErrorInfo)
            CloseRecordsetEx(rsEnumeration)
            CloseDBConnectionEx(rsNew)
        End If
        ' Reads the status back so the caller's AStr_Status shows the state left by this run.
        If BackEndDatabase = DatabaseOption.MDB Then
            AStr_Status = DatabaseHelpers.GetReportStatus(FObj_DataHandler.GStr_Domain, FObj_DataHandler.CollectionKey, _
                                                                  FObj_DataHandler.DbName("."), FObj_DataHandler.GStr_Interactive = "Y", FObj_DataHandler.GetTableResName("."), GeneratedDate)
        ElseIf BackEndDatabase = DatabaseOption.SQL Then
            AStr_Status = DatabaseHelpers.GetReportStatusWithTableName(FObj_DataHandler.GStr_Domain, _
                                                        FObj_DataHandler.CollectionKey, "NTFSSecurityAuditor-" & My.Computer.Name, FObj_DataHandler.GStr_Interactive = "Y", _
                                                        FObj_DataHandler.Gstr_TableTimeStamp & "tblError", _
                                                        FObj_DataHandler.Gstr_TableTimeStamp & "tblStatus", GeneratedDate)

        End If

        GobjARK = Nothing
        Exit Function
' Error path: only a message box, and the function returns whatever value Collect held when the
' error was raised.
errhand:
        MsgBox(Err.Description, , "Domain - Collect")
    End Function

    ''' <summary>
    ''' Checks that the user can reach Servername. If the remote registry uninstall key opens, it
    ''' returns True at once. Otherwise it asks Windows to connect to \\Servername with no supplied
    ''' credentials, and any dialog is owned by handle. It returns False if that connect fails,
    ''' after removing any partial connection.
    ''' </summary>
    Public Function ShowWindowsConnectionDialog(ByVal handle As Int32, ByVal Servername As String) As Boolean
        Dim objNetResource As NETRESOURCE
        Dim intReturnCode As Int32
        Dim strConnection As String
        Dim hanDomainHandle As IntPtr
        Dim RegistryPath As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall"
        objNetResource = New NETRESOURCE
        ShowWindowsConnectionDialog = False
        strConnection = String.Empty

        Try
            strConnection = "\\" & Servername
            ' 1 equals RESOURCETYPE_DISK; lpLocalName is left unset, so no local drive letter is
            ' mapped.
            objNetResource.dwType = 1
            objNetResource.lpRemoteName = strConnection
            'IsRegistryAccessAllowed returns true if the current user has access to open this reg key
            If IsRegistryAccessAllowed(Servername, RegistryPath) = False Then


                hanDomainHandle = handle
                ' Nothing for password and user name leaves credentials to Windows and its prompt;
                ' CONNECT_UPDATE_PROFILE asks for the connection to be remembered in the user
                ' profile.
                intReturnCode = WNetAddConnection3(hanDomainHandle, _
                                          objNetResource, _
                                          Nothing, _
                                          Nothing, _
                                           CONNECT_INTERACTIVE Or _
                                           CONNECT_UPDATE_PROFILE)


                ' A nonzero return becomes a Win32Exception, so the Catch block handles every
                ' failure the same way, including the user closing the dialog.
                ThrowException(intReturnCode)
                ShowWindowsConnectionDialog = True

            Else
                ShowWindowsConnectionDialog = True
            End If

        Catch Exc As Exception
            ' Forced removal of \\Servername; its return code is stored but not checked.
            intReturnCode = WNetCancelConnection2(strConnection, 0, True)
            ShowWindowsConnectionDialog = False
        End Try
    End Function

    Private Sub ThrowException(ByVal error_code As Integer)
        ' Zero is NO_ERROR; any other code becomes a Win32Exception carrying the system message
        ' for that code.
        If error_code = 0 Then Return
        Throw New Win32Exception(error_code)
    End Sub

    ''' <summary>
    ''' Returns True when HKLM on strHostName opens remotely and the subkey opens read-only.
    ''' OpenSubKey returns Nothing for a missing key instead of throwing, so a missing key still
    ''' counts as accessible. Any exception is logged and gives False.
    ''' </summary>
    Public Function IsRegistryAccessAllowed(ByVal strHostName As String, ByVal Registrypath As String) As Boolean
        Dim regKey As RegistryKey
        Dim strErrorReason As String
        Dim lngErrorNumber As Long
        Dim Accessible As Boolean = False
        Try

            regKey = RegistryKey.OpenRemoteBaseKey(RegistryHive.LocalMachine, strHostName).OpenSubKey(Registrypath, False)
            Accessible = True

        Catch ex As Exception

            ' Inside Catch, Err reflects the caught exception. Number 5 gets a fixed access-denied
            ' message; other errors get their description with the host name appended directly.
            lngErrorNumber = (Err.Number)
            strErrorReason = (Err.Description)

            If (Err.Number = 5) Then

                strErrorReason = "Access is Denied for" & Space(1) & strHostName
            Else
                strErrorReason = strErrorReason & strHostName
            End If

            Accessible = False
            ' Writes the number and reason to the log under the Domain source with the Remote
            ' Registry Access context.
            WriteToLog(lngErrorNumber, strErrorReason, "Domain", "Remote Registry Access")

        End Try

        IsRegistryAccessAllowed = Accessible

    End Function

End Class
