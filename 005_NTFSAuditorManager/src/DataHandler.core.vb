' Exposes host, domain and mode settings as properties of a class registered under a ProgId,
' supplies fixed category lists, and copies domain and host rows between tables of a Jet database.
' The path and resource properties read and write DatabaseHelpers state rather than instance
' fields, so every DataHandler sees the same values. Each copy routine opens its own ADO
' connection to the given file and reads source rows forward-only. It issues one INSERT per row
' and consults tblScheduleMain through HasData to decide whether a TaskName is carried over.
' Option Strict Off lets the ADODB objects be called late-bound through Object variables.
Option Strict Off
Option Explicit On

Imports NTFSAuditorCommon
Imports App.SystemReport.DatabaseHelpers

<System.Runtime.InteropServices.ProgId("DataHandler_NET.DataHandler")>
Partial Public Class DataHandler

    Public GStrDomain As String
    Public GStrHost As String

    Private _enumMode As Integer
    Public Property EnumMode() As Integer
        Get
            EnumMode = _enumMode
        End Get

        Set(Value As Integer)
            _enumMode = Value
        End Set
    End Property

    ''' <summary>
    ''' Alias over the public GStrHost field; both names reach the same storage.
    ''' </summary>
    Public Property GStr_Host() As String
        Get
            GStr_Host = GStrHost
        End Get
        Set(Value As String)
            GStrHost = Value
        End Set
    End Property

    Public Property GStr_Domain() As String
        Get
            GStr_Domain = GStrDomain
        End Get
        Set(Value As String)
            GStrDomain = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored in DatabaseHelpers, not on this instance, so setting it through one DataHandler
    ''' changes it for all of them.
    ''' </summary>
    Public Property GStr_Path() As String
        Get
            GStr_Path = DatabaseHelpers.GStr_AppPath
        End Get
        Set(Value As String)
            DatabaseHelpers.GStr_AppPath = Value
        End Set
    End Property

    Public Property GStr_Resource() As String
        Get
            GStr_Resource = DatabaseHelpers.GStr_ResourceName
        End Get
        Set(Value As String)
            DatabaseHelpers.GStr_ResourceName = Value
        End Set
    End Property

    ''' <summary>
    ''' A fresh array is built on each read, so a caller may change the returned array without
    ''' affecting later reads.
    ''' </summary>
    Public ReadOnly Property CompCategories() As String()
        Get
            CompCategories = New String() {"Users", "Policies", "Services", "SystemInfos", "Resources"}
        End Get
    End Property

    Public ReadOnly Property RegRootKeys() As String()
        Get
            RegRootKeys = New String() {"HKEY_LOCAL_MACHINE", "HKEY_USERS", "HKEY_CLASSES_ROOT", "HKEY_CURRENT_USER"}
        End Get
    End Property

    ''' <summary>
    ''' Default indexed property: dh(True) yields {"Domains"} and dh(False) yields {"Shares and
    ''' Resources"}, one element each.
    ''' </summary>
    Default Public ReadOnly Property ExportPlusCategories(blnForDomain As Boolean) As String()
        Get
            If blnForDomain Then ExportPlusCategories = New String() {"Domains"} Else ExportPlusCategories = New String() {"Shares and Resources"}
        End Get
    End Property

    Public ReadOnly Property DisplayTab() As Object
        Get
            On Error GoTo ErrLine
            Dim ParentTab As String
            Dim strMod As String
            ' Splits GStr_Tab at its first hyphen, and only a "SystemInfos" parent is renamed. For
            ' example, "SystemInfos-Disk" becomes "System Info-Disk", while "Users-Local" or a tab
            ' with no hyphen is returned unchanged.
            If InStr(GStr_Tab, "-", vbBinaryCompare) > 0 Then
                ParentTab = Mid(GStr_Tab, 1, InStr(GStr_Tab, "-") - 1)
                strMod = Mid(GStr_Tab, InStr(GStr_Tab, "-") + 1)
                If ParentTab = "SystemInfos" Then DisplayTab = "System Info-" & strMod Else DisplayTab = GStr_Tab
            Else
                DisplayTab = GStr_Tab
            End If
            Exit Property
' If an error occurs before DisplayTab is assigned, it is logged and the property returns Nothing.
ErrLine:
            Call mGlob.WriteToLog(Err.Number, Err.Description, "DataHandler", "DisplayTab")
        End Get
    End Property

    Public IsComparison As Boolean
    Public Processing As Boolean
    Public GstrCustomDomainName As String
    Public Gstr_TableTimeStamp As String

    Private Sub MoveDomainScanSettingsToNewTable(ByRef strFile As String, ByRef strSourceTable As String, ByRef strDestinationTable As String)
        On Error GoTo ErrLine
        Dim rds As Object
        Dim conADO As Object
        Dim blnExists As Boolean
        Dim strSQL As String
        Dim strSubSQL As String
        Dim hasTask As Boolean

        ' Serves as the Option Number filter for the first two passes and is written into each
        ' inserted row as its Scan Option.
        Dim lngCnt As Short
        ' Every pass inserts rows with Report Name "Domains-Summary"; TaskName is appended to this
        ' column list only where a task is carried over.
        strSubSQL = "Insert into " & strDestinationTable & "([Domain Name], [Scan Option], [Report Name]"
        conADO = CreateObject("ADODB.Connection")
        conADO.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strFile)
        ' A nonzero ADO State means the connection opened; otherwise nothing is copied.
        If conADO.State Then
            rds = CreateObject("ADODB.Recordset")
            rds.CursorLocation = DatabaseHelpers.AdoCursorLocation.adUseClient
            lngCnt = 0
            ' First pass: "summary" rows with Option Number 0 are copied without a TaskName.
            rds.Open("Select [TaskName], [Domain Name], [Option Number] from " & strSourceTable & " Where [TaskName] = " & Quotes("summary") & " And [Option Number] = " & lngCnt, conADO, DatabaseHelpers.AdoCursorType.adOpenForwardOnly, DatabaseHelpers.AdoLockType.adLockReadOnly)
            While rds.State <> 0 AndAlso Not rds.EOF
                strSQL = strSubSQL & ") Values(" & Quotes(rds("Domain Name").Value) & ", " & lngCnt & ", " & Quotes("Domains-Summary") & ")"
                ' The insert returns no recordset (adExecuteNoRecords).
                conADO.execute(strSQL, , adExecuteNoRecords)
                rds.MoveNext()
            End While
            rds.Close()
            ' Checked once before the second pass: whether a Standard task named "summary" exists.
            strSQL = "Select [TaskName] from tblScheduleMain where [TaskName] = " & Quotes("summary") & " And [TaskType] = " & Quotes("Standard")
            hasTask = HasData(strSQL, strFile)
            lngCnt = 1
            rds.Open("Select [TaskName], [Domain Name], [Option Number] from " & strSourceTable & " Where [TaskName] = " & Quotes("summary") & " And [Option Number] = " & lngCnt, conADO, DatabaseHelpers.AdoCursorType.adOpenForwardOnly, DatabaseHelpers.AdoLockType.adLockReadOnly)
            While rds.State <> 0 AndAlso Not rds.EOF
                strSQL = "Select [TaskName] from tblDomSummaryHostsList  where [TaskName] = " & Quotes("summary") & " and [Domain Name] = " & Quotes(rds("Domain Name").Value)
                blnExists = HasData(strSQL, strFile)
                ' Cleared so that the Len check below skips the insert when neither branch builds
                ' one.
                strSQL = vbNullString
                ' If the domain already has a summary host list, the row keeps its TaskName only
                ' when the Standard summary task exists, and is skipped otherwise. A domain
                ' without a host list is inserted with no TaskName.
                If blnExists Then
                    If hasTask Then
                        strSQL = strSubSQL & ", [TaskName]) Values(" & Quotes(rds("Domain Name").Value) & ", " & lngCnt & ", " & Quotes("Domains-Summary") & ", " & Quotes(rds("TaskName").Value) & ")"
                    End If
                Else
                    strSQL = strSubSQL & ") Values(" & Quotes(rds("Domain Name").Value) & ", " & lngCnt & ", " & Quotes("Domains-Summary") & ")"
                End If
                If Len(strSQL) > 0 Then conADO.execute(strSQL, , adExecuteNoRecords)
                rds.MoveNext()
            End While
            rds.Close()
            ' Third pass: rows for any other task keep their own Option Number and TaskName, but
            ' only while that task still exists in tblScheduleMain.
            rds.Open("Select [TaskName], [Domain Name], [Option Number] from " & strSourceTable & " Where [TaskName] <> " & Quotes("summary"), conADO, DatabaseHelpers.AdoCursorType.adOpenForwardOnly, DatabaseHelpers.AdoLockType.adLockReadOnly)
            While rds.State <> 0 AndAlso Not rds.EOF
                strSQL = "Select [TaskName] from tblScheduleMain where [TaskName] = " & Quotes(rds("TaskName").Value)
                ' In a single-line If, the statement after the colon belongs to the Then clause
                ' too, so the execute runs only when HasData is true.
                If HasData(strSQL, strFile) Then strSQL = strSubSQL & ", [TaskName]) Values(" & Quotes(rds("Domain Name").Value) & ", " & Quotes(rds("Option Number").Value) & ", " & Quotes("Domains-Summary") & ", " & Quotes(rds("TaskName").Value) & ")" : conADO.execute(strSQL, , adExecuteNoRecords)
                rds.MoveNext()
            End While
            conADO.Close()
        End If
        rds = Nothing
        conADO = Nothing
        Exit Sub
ErrLine:
        Call mGlob.WriteToLog(Err.Number, Err.Description, "Datahandler", "MoveDomainScanSettingsToNewTable")
        ' Resume Next continues with the statement after the failing one, so a failed insert is
        ' logged and the loop moves on to the next row.
        Resume Next
    End Sub

    ''' <summary>
    ''' There is no error handler here, so any ADO error goes to the caller after the
    ''' connection is closed.
    ''' </summary>
    Private Sub MoveHostScanSettingsToNewTable(ByRef strFile As String, ByRef strSourceTable As String, ByRef strDestinationTable As String)
        Dim rds As Object
        Dim conADO As Object
        Dim strSQL As String
        Dim strSubSQL As String

        ' Rows with no TaskName are copied first; rows with a TaskName follow, only where that
        ' task still exists in tblScheduleMain.
        strSubSQL = "Insert into " & strDestinationTable & "([Domain Name], [Host Name], [Report Name]"
        conADO = CreateObject("ADODB.Connection")
        Try
        conADO.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strFile)
        If conADO.State Then
            rds = CreateObject("ADODB.Recordset")
            rds.Open("Select [TaskName], [Domain Name], [Host Name] from " & strSourceTable & " where [TaskName] is null", conADO, DatabaseHelpers.AdoCursorType.adOpenForwardOnly, DatabaseHelpers.AdoLockType.adLockReadOnly)
            If rds.State Then
                While Not rds.EOF
                    strSQL = strSubSQL & ") Values(" & Quotes(rds("Domain Name").Value) & ", " & Quotes(rds("Host Name").Value) & ", " & Quotes("Domains-Summary") & ")"
                    conADO.execute(strSQL, , adExecuteNoRecords)
                    rds.MoveNext()
                End While
                rds.Close()
            End If
            ' Ordered by TaskName, so rows for the same task are inserted together.
            rds.Open("Select [TaskName], [Domain Name], [Host Name] from " & strSourceTable & " where [TaskName] is not null order by [TaskName]", conADO, DatabaseHelpers.AdoCursorType.adOpenForwardOnly, DatabaseHelpers.AdoLockType.adLockReadOnly)
            If rds.State Then
                ' Extends the column list for the second pass only, so it must come after the
                ' first pass, whose inserts carry no TaskName.
                strSubSQL = strSubSQL & ", [TaskName]"
                While Not rds.EOF
                    strSQL = "Select [TaskName] from tblScheduleMain where [TaskName] = " & Quotes(rds("TaskName").Value)
                    If HasData(strSQL, strFile) Then
                        strSQL = strSubSQL & ") Values(" & Quotes(rds("Domain Name").Value) & ", " & Quotes(rds("Host Name").Value) & ", " & Quotes("Domains-Summary") & ", " & Quotes(rds("TaskName").Value) & ")"
                        conADO.execute(strSQL, , adExecuteNoRecords)
                    End If
                    rds.MoveNext()
                End While
                rds.Close()
            End If
            conADO.Close()
        End If
        Finally
            ' rds is created only after the connection opens, hence the Nothing check. Closing
            ' here also covers a recordset left open when an ADO call throws mid-loop.
            If rds IsNot Nothing AndAlso rds.State <> 0 Then rds.Close()
            ' conADO is created before the Try, so it always exists here; State is 0 if Open
            ' failed or the normal path already closed it.
            If conADO.State <> 0 Then conADO.Close()
        End Try
        rds = Nothing
        conADO = Nothing
    End Sub

End Class
