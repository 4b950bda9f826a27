Option Strict Off
Option Explicit On

Imports NTFSAuditorCommon
Imports App.SystemReport

#Disable Warning IDE1006 ' Naming Styles
Partial Public Class DataHandler
#Enable Warning IDE1006 ' Naming Styles

    '-------------------------------------------------------------------------------
    ' Procedure	   : EnsureDomainList
    ' Date&Time	 : 12/14/99
    ' Time	   : 11:41
    ' Purpose	   : Make a domain list
    ' Explanation	   : If no domains are stored yet, use a ARKInfo object
    '   to build the list
    ' Inputs	   : Optional ForceReset: If true the Domain list will be rebuilt even if its already built
    '   Can be useful if there might have been additions/removals since the list was last built.
    ' Returns	   : none
    ' Assumes	   : the existance of a ARKInfo object and that its GetDomainList sub works
    ' Effects	   : Modification of the domain list database depending on ARKInfo
    ' 
    '-------------------------------------------------------------------------------
    ' If the domain table holds no data, the ARKInfo object will build the list


    Private Sub EnsureDomainList(Optional ByRef ForceReset As Boolean = False)
        ' Any failing step is skipped by Resume Next and execution carries on, so no error ever
        ' reaches the caller.
        On Error GoTo DL_Error
        Dim rsDomains As Object
        Dim conDomains As Object
        Dim lngDLResult As Boolean
        Dim ARKInfo As Object
        Dim isAuditingDomain As Boolean
        Dim strQuery As String
        Dim strTablePrefix As String

        strQuery = String.Empty
        conDomains = Nothing
        rsDomains = Nothing
        lngDLResult = False
        isAuditingDomain = False
        strTablePrefix = CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, String.Empty, "MainDB"))

        ' Clearing both tables leaves tblDomains empty, so the HasData check below always triggers
        ' a rebuild.
        If ForceReset Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                DatabaseHelpers.Zap("tblDomains", DbName("DomainList"), "")
                DatabaseHelpers.Zap("tblServers", DbName("DomainList"), "")
            Else
                ' SQL table names take this prefix; in the Mdb case it stays empty and the plain
                ' table names are used.
                strTablePrefix = "MainDB"


                DatabaseHelpers.ZapSQLTable("[" & strTablePrefix & "tblDomains]", SingleSQLDbName("DomainList"), "")


                DatabaseHelpers.ZapSQLTable("[" & strTablePrefix & "tblServers]", SingleSQLDbName("DomainList"), "")
            End If
        End If

        strQuery = "Select * from [" & strTablePrefix & "tblDomains]"
        ' The list is built only when tblDomains holds no rows, so an existing list is kept unless
        ' ForceReset cleared it.
        If Not DatabaseHelpers.HasData(strQuery, CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, DbName("DomainList"), SingleSQLDbName("DomainList")))) Then
            ARKInfo = CreateObject("NTFSSecurityAuditorSupport.ARKInfo")
            '--------------- ARKInfo Constructor -----------------
            ARKInfo.ErrorLogFileName = mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True)
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ARKInfo.IsMDB = True
            Else
                ARKInfo.IsMDB = False
                ' The condition 1=2 returns no rows, which gives ARKInfo an empty recordset with
                ' the table's columns to add to. If it cannot be opened, nothing is built.
                If Not mGlob.GetSQLRecordSet(conDomains, rsDomains, "NTFSSecurityAuditor-" & My.Computer.Name, "Select * from [" & strTablePrefix & "tblDomains] where 1=2") Then
                    Exit Sub
                End If
                ARKInfo.rsSQLConnct = rsDomains
            End If
            ARKInfo.GetDomainList(DbName("DomainList"))
            ' The connection and recordset are closed only here because only the SQL branch opened
            ' them.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                mGlob.CloseRecordsetEx(rsDomains)
                mGlob.CloseDBConnectionEx(conDomains)
            End If
            ARKInfo = Nothing
        End If

        Exit Sub
DL_Error:
        Resume Next
    End Sub
    ''' <summary>
    ''' Maps a resource name to its data file path. "." stands for the current GStr_Resource.
    ''' GStr_Path is joined with no separator added, so it must already end with one.
    ''' </summary>
    Public Function DbName(Optional ByVal AStr_Resource As String = ".") As String

        Dim blnCurrentResource As Boolean
        Dim blnMatched As Boolean
        blnCurrentResource = (AStr_Resource = ".")
        If blnCurrentResource Then
            AStr_Resource = GStr_Resource
        End If
        Select Case AStr_Resource
            Case "Filter", "CustomView", _
                 "CustomReport", _
                 "Favorites", "Schedule"
                ' blnMatched is Boolean, so 1 is read as True.
                blnMatched = 1
            Case Else
                blnMatched = 0
        End Select

        If blnMatched Then
            DbName = GStr_Path & "ARKInfo.src"
            Exit Function
        End If


        Select Case AStr_Resource
            ' DomainList and ServerList share ArkMain.lst, which is why tblDomains and tblServers
            ' are cleared in the same file.
            Case "DomainList", "ServerList"
                blnMatched = 1
            Case Else
                blnMatched = 0
        End Select

        If blnMatched Then
            DbName = GStr_Path & "ArkMain.lst"
            Exit Function
        End If
        Select Case AStr_Resource
            Case "Domains"
                DbName = GStr_Path & "ArkDom.ark"
                Exit Function
            Case "Resources", "Shares and Resources"
                blnMatched = 1
            Case Else
                blnMatched = 0
        End Select


        If blnMatched Then
            DbName = GStr_Path & "ARKResource.ark"
            Exit Function
        End If
        Select Case AStr_Resource
            Case "Applications"
                DbName = GStr_Path & "ARKApplication.ark"
                Exit Function
            Case "Reports"
                DbName = GStr_Path & "ARKBR.ark"
                Exit Function
            Case "TempScheduleInfo"
                DbName = GStr_Path & "tmpSchduleInfo.ark"
                Exit Function
            Case "Enumerator"
                DbName = GStr_Path & "Enumeration.ark"
                Exit Function
            Case "EvalSettings"
                ' This path comes from CurrentPathNew rather than GStr_Path.
                DbName = mGlob.CurrentPathNew("ARKevn.dat", True)
                Exit Function
            Case "Archive"
                DbName = GStr_Path & "Archive.src"
                Exit Function
            Case "Power Search"
                DbName = GStr_Path & "PowerSearch.dat"
                Exit Function
            ' Callers get an empty string rather than an error for a name not listed.
            Case Else 'unknown resource - no file
                DbName = ""
                Exit Function
        End Select
    End Function
End Class
'   End of module
