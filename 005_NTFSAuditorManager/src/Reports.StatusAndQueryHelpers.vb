' Records report completion, builds column lists and SQL fragments from tblReportConfig, and
' purges collected share data before it is collected again. Several methods branch on the current
' report, taken from _dataHandler.GStr_Tab with its "Reports-" prefix removed, so that value must
' be set before they are called. WriteReportStatus and the Delete methods choose their path from
' ADConnectionManager.BackEndDatabase. The status insert runs for both the Jet (MDB) and SQL back
' ends, while the Delete methods act only on SQL. WriteReportStatus and the Delete methods log
' database errors through mGlob.WriteToLog and do not rethrow them.
Imports Microsoft.VisualBasic.Compatibility
Imports System.Data.OleDb
Imports System.Security.AccessControl
Imports System.Security.Permissions
Imports System.Security.Principal
Imports System.Runtime.InteropServices
Imports NTFSAuditorCommon
Imports App.SystemReport

Partial Public Class Reports

    Private _connectionManager As New ConnectionManager()
    Private _currentWindowHandle As String = String.Empty
    ''' <summary>
    ''' The ACE type list and the three permission lists start as empty lists rather than Nothing,
    ''' so callers can add to them without creating them first.
    ''' </summary>
    Private _selectedAceTypes As New List(Of String)
    Private _basicPermissions As New List(Of String)
    Private _advancedPermissions As New List(Of String)
    Private _commonPermissions As New List(Of String)
    Private _reportName As String = String.Empty
    Private _isCollecting As Boolean = False
    Private _includeFiles As Boolean = False
    Private _exactPermissions As Boolean = False
    Private _inheritanceMode As Integer = 0

#Region "Functions"

    ''Purpose: This should be called after the report generation is completed.
    Private Sub WriteReportStatus(ByRef Src As Object, ByRef ReportName As String, ByRef DBPath As Object, Optional ByRef NTFSDBPath As Object = Nothing, Optional Date_Renamed As String = Nothing)
        ' Inserts one tblstatus row marking ReportName as done (status 'D') for Src on ReportDate
        ' Date_Renamed, through a late-bound ADO connection.
        Dim dbCon2 As Object = Nothing
        Dim StatusRS As Object = Nothing
        Dim tmpsql As String

        Dim tmppath1 As String = String.Empty
        Dim rpname1 As String

        rpname1 = String.Empty

        Try
            ' On the MDB back end DBPath is a Jet file path and the plain tblstatus table is used.
            ' On SQL, the table name carries the _dataHandler.Gstr_TableTimeStamp prefix and the
            ' connection comes from mGlob.OpenDBConnectionEx.
            If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                dbCon2 = CreateObject("ADODB.Connection")
                dbCon2.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & DBPath)

                tmppath1 = ReportName

                ' Single quotes in each value are doubled before being embedded in the literal, so
                ' a Src of O'Brien becomes 'O''Brien' and the statement stays well formed.
                tmpsql = "insert into tblstatus ([Src], [ReportName], [ReportStatus],[ReportDate]) values('" & Replace(Convert.ToString(Src), "'", "''") & "','" & Replace(tmppath1, "'", "''") & "','D','" & Replace(Date_Renamed, "'", "''") & "')"
                ' The insert builds no recordset (adExecuteNoRecords).
                dbCon2.Execute(tmpsql, , mGlob.adExecuteNoRecords)

                dbCon2.Close()
                dbCon2 = Nothing
            ElseIf (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                ' If OpenDBConnectionEx returns False, no row is written and no error is logged.
                If (mGlob.OpenDBConnectionEx(dbCon2, DBPath) = True) Then
                    tmppath1 = ReportName

                    tmpsql = "insert into [" & _dataHandler.Gstr_TableTimeStamp & "tblstatus] ([Src], [ReportName], [ReportStatus],[ReportDate]) values('" & Replace(Convert.ToString(Src), "'", "''") & "','" & Replace(tmppath1, "'", "''") & "','D','" & Replace(Date_Renamed, "'", "''") & "')"
                    dbCon2.Execute(tmpsql, , mGlob.adExecuteNoRecords)

                    Call mGlob.CloseDBConnectionEx(dbCon2)

                End If
            End If
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAudtor-Manager-modglob", "SetStatus")
        Finally

            ' The Finally block releases the connection on both back ends, so one is not left open
            ' when Execute throws.
            If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                dbCon2 = Nothing
            ElseIf (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                Call mGlob.CloseDBConnectionEx(dbCon2)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Appends "[column]" entries to RepName for each criteria name the current report has stored
    ''' in tblReportConfig. For example, RepName "Server" with criteria A and B both present gives
    ''' "Server, [A], [B]".
    ''' </summary>
    Private Function BuildBracketedColumnList(ByRef RepName As String, Optional ByRef FType As Object = Nothing) As String

        Dim c As Short
        Dim CF() As String = Nothing
        Dim ColName As String
        Dim TabStr As String

        BuildBracketedColumnList = ""
        TabStr = ""
        ColName = ""

        TabStr = RepName

        ' Reports 1 and 2 take criteria from GetCriteria1 and match the Name column; reports 5 and
        ' 6 take GetCriteria2 and match Detail.
        Dim reportId As String = Replace(_dataHandler.GStr_Tab, "Reports-", "")
        If reportId = "Report1" Or reportId = "Report2" Then
            CF = Compatibility.VB6.Support.CopyArray(GetCriteria1)
            ColName = "Name"
        ElseIf reportId = "Report5" Or reportId = "Report6" Then
            CF = Compatibility.VB6.Support.CopyArray(GetCriteria2)
            ColName = "Detail"
        End If
        With _dataHandler
            For c = 0 To UBound(CF)
                ' An entry is included only when HasData finds a matching tblReportConfig row, so
                ' criteria the user did not select are skipped.
                If DatabaseHelpers.HasData("Select " & ColName & " from tblReportConfig where " & ColName & " = '" & Replace(CF(c), "'", "''") & "'", .DbName(".")) = True Then
                    If IsNothing(FType) Then
                        TabStr = TabStr & ", " & "[" & CF(c) & "]"
                    Else
                        ' When FType is given it supplies the output label at the same index as
                        ' CF, so it must have at least as many elements as the criteria array.
                        TabStr = TabStr & ", [" & FType(c) & "]"
                    End If
                End If
            Next
        End With
        Erase CF
        Return TabStr

    End Function

    ''' <summary>
    ''' Uses the same selection as BuildBracketedColumnList but separates entries with tabs and adds
    ''' no brackets, so "Server" with A and B gives "Server", tab, "A", tab, "B".
    ''' </summary>
    Private Function BuildTabbedColumnList(ByRef RepName As String, Optional ByRef FType As Object = Nothing) As String

        Dim c As Short
        Dim CF() As String = Nothing
        Dim ColName As String = String.Empty
        Dim TabStr As String = String.Empty

        TabStr = RepName

        With _dataHandler
            Dim reportId As String = Replace(.GStr_Tab, "Reports-", "")
            If reportId = "Report1" Or reportId = "Report2" Then
                CF = Compatibility.VB6.Support.CopyArray(GetCriteria1)
                ColName = "Name"
            ElseIf reportId = "Report5" Or reportId = "Report6" Then
                CF = Compatibility.VB6.Support.CopyArray(GetCriteria2)
                ColName = "Detail"
            End If
            For c = 0 To UBound(CF)
                If DatabaseHelpers.HasData("Select " & ColName & " from tblReportConfig where " & ColName & " = '" & Replace(CF(c), "'", "''") & "'", .DbName(".")) = True Then
                    If IsNothing(FType) Then
                        TabStr = TabStr & vbTab & CF(c)
                    Else
                        TabStr = TabStr & vbTab & FType(c)
                    End If
                End If
            Next
            Erase CF
        End With
        Return TabStr
    End Function

    ''' <summary>
    ''' Builds an OR list of AccountName LIKE tests, one for each non-null tblReportConfig.detail
    ''' value, always reading the Jet database named by DbName("Reports"). For details x and y the
    ''' result is " ((AccountName like %\x) or (AccountName like %\y))", with each pattern passed
    ''' through DatabaseHelpers.Quotes.
    ''' </summary>
    Private Function BuildAccountCriteria() As String
        Dim rs As Object
        Dim dbs As Object

        rs = CreateObject("ADODB.Recordset")
        dbs = CreateObject("ADODB.Connection")

        dbs.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _dataHandler.DbName("Reports"))
        rs.Open("Select detail from tblReportConfig where detail is not null", dbs, DatabaseHelpers.AdoCursorType.adOpenForwardOnly, DatabaseHelpers.AdoLockType.adLockReadOnly)
        ' With no detail rows the result is just " ()".
        BuildAccountCriteria = " ("
        Do While Not rs.EOF
            ' The IIf tests whether the text is still the bare " (" so that no leading " or " goes
            ' before the first term.
            BuildAccountCriteria = BuildAccountCriteria & IIf(BuildAccountCriteria = " (", "", " or ") & "(AccountName like " & DatabaseHelpers.Quotes("%\" & rs("detail").Value) & ")"
            rs.MoveNext()
        Loop
        BuildAccountCriteria = BuildAccountCriteria & ")"
        rs.Close()
        dbs.Close()

        dbs = Nothing
        rs = Nothing

    End Function

    ''' <summary>
    ''' Returns True only for "Report114"; any other ID, including an empty one, gives False.
    ''' </summary>
    Public Function IsCriteriaRequiredToCollect(ByVal strReportID As String) As Boolean
        IsCriteriaRequiredToCollect = False
        Select Case strReportID
            Case "Report114"
                IsCriteriaRequiredToCollect = True
        End Select
    End Function

    ''' <summary>
    ''' Returns True for reports 318, 114, 16 and 17 (share security data) and False for every other
    ''' tab, for example "Reports-Report16" becomes "Report16" and gives True.
    ''' </summary>
    Public Function MergeColumn2() As Boolean
        MergeColumn2 = False
        Select Case Replace(_dataHandler.GStr_Tab, "Reports-", "")
            Case "Report318", "Report114", "Report16", "Report17" ''Share security data
                MergeColumn2 = True
            Case Else
                MergeColumn2 = False
        End Select

    End Function

    Private Sub ResetCurrentIndex()
        _currentIndex = 0
    End Sub


    ''' <summary>
    ''' The constructor starts the current index at zero.
    ''' </summary>
    Sub New()
        ResetCurrentIndex()
    End Sub

#End Region

    ''' <summary>
    ''' Sets From to the FROM/WHERE tail of the query for reports 2, 3, 5, 6 and 7. For any other
    ''' report From is left as the caller passed it.
    ''' </summary>
    Public Sub GetADFromQuery(ByRef From As String)
        Dim Report2 As Boolean
        Dim Report5 As Boolean
        Dim Report3 As Boolean
        Dim Report6 As Boolean
        Dim Report7 As Boolean

        Report2 = String.Equals(Replace(_dataHandler.GStr_Tab, "Reports-", ""), "Report2")

        If Report2 = True Then '' Networking
            From = ""

            ' Report 2 joins tblOSDetails to tblDomainMaster on both DomainName and ServerName and
            ' keeps only servers listed in tblReportConfig.detail1, with no OS type filter.
            From = " From tblOSDetails,tblDomainMaster Where tblOSDetails.DomainName = tblDomainMaster.DomainName " & _
                            " And tblOSDetails.ServerName = tblDomainMaster.ServerName " & _
                            " And tblOSDetails.ServerName in " & _
                            " (Select detail1 from tblReportConfig Where detail1 is not null)"


        Else
            Report3 = String.Equals(Replace(_dataHandler.GStr_Tab, "Reports-", ""), "Report3")

            If Report3 = True Then '' Results by OS Version
                From = ""

                ' Report 3 reads only tblDomainMaster. It keeps OS types chosen in
                ' tblReportConfig.name, plus rows whose OSType starts with "Error" so failed
                ' collections still show.
                From = " From tblDomainMaster" & _
                                " Where ServerName in (Select detail1 from tblReportConfig where detail1 is not null) And ( OSType in (select name from tblReportConfig where name is not null) or OSType like 'Error%')"

            Else
                Report5 = String.Equals(Replace(_dataHandler.GStr_Tab, "Reports-", ""), "Report5")

                If Report5 = True Then ''Application Severs
                    From = ""

                    ' Reports 5 and 6 apply the same server and OS type filters as report 3,
                    ' joined to tblAppServers or tblService respectively.
                    From = " From tblAppServers,tblDomainMaster Where tblAppServers.DomainName = tblDomainMaster.DomainName " & _
                                    " And tblAppServers.ServerName = tblDomainMaster.ServerName " & _
                                    " And ( OSType in (Select Name from tblReportConfig Where Name is not null) or OSType like 'Error%')" & _
                                    " And tblAppServers.ServerName in " & _
                                    " (Select detail1 from tblReportConfig Where detail1 is not null)"

                Else
                    Report6 = String.Equals(Replace(_dataHandler.GStr_Tab, "Reports-", ""), "Report6")

                    If Report6 = True Then ''Service reports
                        From = ""

                        From = " From tblService,tblDomainMaster Where tblService.DomainName = tblDomainMaster.DomainName " & _
                                        " And tblService.ServerName = tblDomainMaster.ServerName" & _
                                        " And ( OSType in (Select Name from tblReportConfig Where Name is not null) or OSType like 'Error%')" & _
                                        " And tblService.ServerName in" & _
                                        " (Select detail1 from tblReportConfig Where detail1 is not null)"

                    Else
                        Report7 = String.Equals(Replace(_dataHandler.GStr_Tab, "Reports-", ""), "Report7")

                        If (Report7) Then
                            From = ""

                            ' Report 7 also filters AuditStatus by tblReportConfig.detail. Error
                            ' rows are kept by either AuditStatus or OSType starting with "Error".
                            From = " From tblAudit,tblDomainMaster Where tblAudit.DomainName = tblDomainMaster.DomainName" & _
                                            " And tblAudit.ServerName = tblDomainMaster.ServerName" & _
                                            " And tblAudit.ServerName in" & _
                                            " (Select detail1 from tblReportConfig Where detail1 is not null)" & _
                                            " And (Auditstatus in (Select detail from tblreportconfig where detail is not null) Or AuditStatus like 'Error%' or ostype like 'Error%')" & _
                                            " And (OSType in (Select name from tblreportconfig where name is not null) or ostype like 'Error%')"

                        End If

                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' On the SQL back end, deletes each listed server's rows for strReportID from every table in
    ''' Tables, along with its tblStatus rows.
    ''' </summary>
    Public Sub DeleteShareCollection(varServers() As Object, strReportID As String)

        Dim i As Long
        Dim c As Long
        Dim strCondition As String

        Try

            If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                If IsNothing(varServers) = False And IsArray(varServers) = True Then
                    For i = 0 To UBound(varServers)
                        ' Blank entries are skipped; a Nothing array or a non-SQL back end deletes
                        ' nothing.
                        If Trim(varServers(i)) <> "" Then
                            For c = 0 To UBound(Tables)
                                ' Rows are matched on a single-space DomainName and the server
                                ' name with backslashes removed, so "\\SRV01" matches ServerName
                                ' "SRV01". BuildReportIdFilter narrows the match to the report.
                                strCondition = "DomainName = ' ' And ServerName = " & DatabaseHelpers.Quotes(Replace(varServers(i), "\", "")) & BuildReportIdFilter(strReportID)
                                DatabaseHelpers.ZapSQLTable(Tables(c), "NTFSSecurityAuditor-" & My.Computer.Name, strCondition)
                                ' The status delete uses Src exactly as passed, backslashes
                                ' included, and removes every ReportName that starts with
                                ' strReportID. It sits inside the table loop, so it is issued once
                                ' for each table.
                                DatabaseHelpers.ZapSQLTable("tblStatus", "NTFSSecurityAuditor-" & My.Computer.Name, "Src=" & DatabaseHelpers.Quotes(varServers(i)) & " And ReportName Like " & DatabaseHelpers.Quotes(strReportID & "%"))
                            Next c
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAudtor-Manager-modglob", "DeleteShareCollection")
        End Try
    End Sub

    ''' <summary>
    ''' Like DeleteShareCollection, but each entry is treated as a domain and matched on DomainName,
    ''' and status rows are removed from [BRtblStatus].
    ''' </summary>
    Public Sub DeleteDomainShareCollection(varServers() As Object, strReportID As String)

        Dim i As Long
        Dim c As Long
        Dim strCondition As String

        Try
            If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                If IsNothing(varServers) = False And IsArray(varServers) = True Then
                    For i = 0 To UBound(varServers)
                        If Trim(varServers(i)) <> "" Then
                            For c = 0 To UBound(Tables)
                                ' Backslashes are removed from the domain value before it is
                                ' compared with DomainName.
                                strCondition = "DomainName = " & DatabaseHelpers.Quotes(Replace(varServers(i), "\", "")) & BuildReportIdFilter(strReportID)
                                DatabaseHelpers.ZapSQLTable(Tables(c), "NTFSSecurityAuditor-" & My.Computer.Name, strCondition)
                                DatabaseHelpers.ZapSQLTable("[BRtblStatus]", "NTFSSecurityAuditor-" & My.Computer.Name, "Src=" & DatabaseHelpers.Quotes(varServers(i)) & " And ReportName Like " & DatabaseHelpers.Quotes(strReportID & "%"))
                            Next c
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAudtor-Manager-modglob", "DeleteDomainShareCollection")
        End Try
    End Sub

    ''' <summary>
    ''' Deletes share rows from the timestamp-prefixed tblShare table for servers stored with a
    ''' single-space DomainName. It also removes their status rows for any report name starting with
    ''' "Report16", whatever strReportID holds.
    ''' </summary>
    Public Sub DeleteShareSecurityData(varServers() As Object, strReportID As String)

        Dim i As Long
        Dim strCondition As String

        Try
            If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                If IsNothing(varServers) = False And IsArray(varServers) = True Then
                    For i = 0 To UBound(varServers)
                        If Trim(varServers(i)) <> "" Then
                            ' Backslashes are removed before matching ServerName, while the status
                            ' delete below compares Src with the original value.
                            strCondition = "DomainName = ' ' And ServerName = " & DatabaseHelpers.Quotes(Replace(varServers(i), "\", ""))

                            DatabaseHelpers.ZapSQLTable("[" & _dataHandler.Gstr_TableTimeStamp & "tblShare]", "NTFSSecurityAuditor-" & My.Computer.Name, strCondition)
                            DatabaseHelpers.ZapSQLTable("[" & _dataHandler.Gstr_TableTimeStamp & "tblStatus]", "NTFSSecurityAuditor-" & My.Computer.Name, "Src=" & DatabaseHelpers.Quotes(varServers(i)) & " And ReportName Like " & DatabaseHelpers.Quotes("Report16%"))
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAudtor-Manager-modglob", "DeleteShareSecurityData")
        End Try
    End Sub

    ''' <summary>
    ''' The domain-level counterpart of DeleteShareSecurityData: each entry is matched against
    ''' DomainName in tblShare, and status rows starting with "Report16" are removed for that Src.
    ''' </summary>
    Public Sub DeleteDomainShareSecurityData(varServers() As Object, strReportID As String)

        Dim i As Long
        Dim strCondition As String

        Try
            If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                If IsNothing(varServers) = False And IsArray(varServers) = True Then
                    For i = 0 To UBound(varServers)
                        If Trim(varServers(i)) <> "" Then
                            ' Removing backslashes means a value such as "CORP\" matches
                            ' DomainName "CORP".
                            strCondition = "DomainName = " & DatabaseHelpers.Quotes(Replace(varServers(i), "\", ""))

                            DatabaseHelpers.ZapSQLTable("[" & _dataHandler.Gstr_TableTimeStamp & "tblShare]", "NTFSSecurityAuditor-" & My.Computer.Name, strCondition)
                            DatabaseHelpers.ZapSQLTable("[" & _dataHandler.Gstr_TableTimeStamp & "tblStatus]", "NTFSSecurityAuditor-" & My.Computer.Name, "Src=" & DatabaseHelpers.Quotes(varServers(i)) & " And ReportName Like " & DatabaseHelpers.Quotes("Report16%"))
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAudtor-Manager-modglob", "DeleteDomainShareSecurityData")
        End Try
    End Sub

End Class
