' Builds the FROM and WHERE part of a report query for the current report layout, as a string that
' begins with " From" so it can follow a select list. The layout key comes from the data handler's
' tab name, and a long If/ElseIf chain picks the tables and conditions for that key. Most branches
' narrow rows by values stored in tblReportConfig: detail1 holds the domain or server scope, name
' holds types or OS types, and detail holds a per-report second filter. Folder, file and search
' branches add a path predicate from BuildFolderPathCondition. Several branches switch to fully
' qualified SQL Server names when that back end is selected.
Imports NTFSAuditorCommon
Imports System.Runtime.InteropServices.Marshal
Imports System.Security.Principal
Imports NTFSSecurityAuditorDataCom.DataManager
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports App.SystemReport.DatabaseHelpers

Partial Public Class Reports


#Region " FUNCTIONS "
    ''' <summary>
    ''' Returns a fragment with a leading space before "From", or an empty string when no branch
    ''' matches. ID is passed only to BuildFolderPathCondition in the folder, file and search
    ''' branches; every other branch ignores it. Each branch assigns strFromQuery exactly once, and
    ''' a few then append a path condition to it.
    ''' </summary>
    Friend Function BuildReportQuery(Optional ByVal ID As String = "") As String

        Dim strFromQuery As String

        ' Set only in the folder, file and search branches, and read only there, so the other
        ' branches never see a stale path condition.
        Dim strFolderPath As String
        ' strLayout selects the branch. strorString receives the same key again in the folder and
        ' file branches, and Report222, 223, 224 and 225 use it as the ReportID value in their
        ' tblAccountsList subquery.
        Dim strorString As String = "", strLayout As String = ""

        ' Members written with a leading dot (GStr_Tab, DbName, Gstr_TableTimeStamp) are read from
        ' _dataHandler, so the result depends on that object's state at call time.
        With _dataHandler
            ' Removes every "Reports-" from the tab name to get the layout key. For example,
            ' "Reports-Report17" becomes "Report17". A key not listed in the chain below falls
            ' through to the search-report test, or else to the empty result.
            strLayout = Replace(.GStr_Tab, "Reports-", "")

            ' Trust report: keeps only tblTrust rows whose DomainName is among the non-null
            ' detail1 values of tblReportConfig.
            If strLayout = "Report1" Then
                strFromQuery = " From tblTrust Where " & _
                    "DomainName in  (Select detail1 from tblReportConfig Where detail1 is not null)"
            ElseIf strLayout = "Report2" Then
                ' Joins OS details to tblDomainMaster on both DomainName and ServerName, so each
                ' row pairs only with its own server's master record. It then keeps configured
                ' domains only.
                strFromQuery = " From tblOSDetails,tblDomainMaster Where " & _
                    "tblOSDetails.DomainName = tblDomainMaster.DomainName  And " & _
                    "tblOSDetails.ServerName = tblDomainMaster.ServerName  And " & _
                    "tblOSDetails.DomainName in  (Select detail1 from tblReportConfig Where detail1 is not null)"
            ElseIf strLayout = "Report3" Then
                ' OSType must be one of the configured names. Rows whose OSType starts with
                ' "Error" are kept regardless, so failed collections still appear for configured
                ' domains. The parentheses confine the Or to the OS test, so the domain scope
                ' stays mandatory.
                strFromQuery = " From tblDomainMaster " & _
                    "Where DomainName in (Select detail1 from tblReportConfig where detail1 is not null) " & _
                    "And ( OSType in (select name from tblReportConfig where name is not null) " & _
                    "or OSType like 'Error%')"


            ElseIf strLayout = "Report4" Then
                ' Adds a server-type filter taken from detail. The error escape here tests
                ' servername rather than ostype. Because it sits inside the OS parentheses, an
                ' error row is kept only when its domain and servertype also match.
                strFromQuery = " From tblDomainMaster Where DomainName in (Select detail1 from tblReportConfig where " & _
                       "detail1 is not null) And servertype in (select detail from tblReportConfig where detail is not null) " & _
                       "And (" & _
                       " ostype in (select name from tblReportConfig where name is not null) or " & _
                       "servername like 'Error%')"
            ElseIf strLayout = "Report5" Then
                ' Uses the same domain-and-server join as Report2, plus the OS filter with its
                ' "Error" escape. OSType is written without a table name, so it has to resolve to
                ' one of the two joined tables for the query to run.
                strFromQuery = " From tblAppServers,tblDomainMaster Where " & _
                   "tblAppServers.DomainName = tblDomainMaster.DomainName  And " & _
                   "tblAppServers.ServerName = tblDomainMaster.ServerName  And ( " & _
                   "OSType in (Select Name from tblReportConfig Where Name is not null) or OSType like 'Error%') And " & _
                   "tblAppServers.DomainName in  (Select detail1 from tblReportConfig Where detail1 is not null)"
            ElseIf strLayout = "Report6" Then
                ' Services report: same structure as Report5, with tblService as the detail table.
                strFromQuery = " From tblService,tblDomainMaster Where " & _
                   "tblService.DomainName = tblDomainMaster.DomainName  And " & _
                   "tblService.ServerName = tblDomainMaster.ServerName And ( " & _
                   "OSType in (Select Name from tblReportConfig Where Name is not null) or OSType like 'Error%') And " & _
                   "tblService.DomainName in (Select detail1 from tblReportConfig Where detail1 is not null)"
            ElseIf strLayout = "Report7" Then
                ' The audit report has two filters joined with And. The first requires an audit
                ' status listed in detail, or an error in AuditStatus or ostype. The second
                ' requires an OS type listed in name, or an error ostype. An ostype error
                ' satisfies both, so that server's row is kept even with no status match.
                strFromQuery = " From tblAudit,tblDomainMaster Where " & _
                "tblAudit.DomainName = tblDomainMaster.DomainName And " & _
                 "tblAudit.ServerName = tblDomainMaster.ServerName And " & _
                 "tblAudit.DomainName in (Select detail1 from tblReportConfig Where detail1 is not null) And " & _
                 "(Auditstatus in (Select detail from tblreportconfig where detail is not null) Or " & _
                  "AuditStatus like 'Error%' or ostype like 'Error%') And " & _
                  "(OSType in (Select name from tblreportconfig where name is not null) or ostype like 'Error%')"
            ElseIf strLayout = "Report8" Then

                ' Builds strTYPE, an extra Or clause that lets error rows through only for the
                ' account kinds (UserName or GroupName) whose criteria are present in
                ' tblReportConfig.
                Dim strTypesRep8 As String = "", strTYPE As String = "", iRep8 As Short, Criteria1() As String


                ' Each criterion from GetCriteria1 is tested in the loop below. An array with no
                ' elements gives UBound -1, the loop does not run, and strTYPE stays empty.
                Criteria1 = CopyArray(GetCriteria1)
                For iRep8 = 0 To UBound(Criteria1)
                    ' A criterion counts only if tblreportconfig has a name row equal to it.
                    ' HasData checks this against the database returned by .DbName("."). Criteria
                    ' with no such row add nothing.
                    If HasData("Select name from tblreportconfig where name = " & Quotes(Criteria1(iRep8)), .DbName(".")) Then
                        ' A criterion containing "User" maps to the UserName column. Otherwise,
                        ' one containing "Group" maps to GroupName. A criterion containing neither
                        ' leaves strTypesRep8 holding the value from the previous match.
                        Select Case InStr(Criteria1(iRep8), "User")
                            Case Is <> 0
                                strTypesRep8 = "UserName"
                            Case Else
                                If InStr(Criteria1(iRep8), "Group") <> 0 Then strTypesRep8 = "GroupName"

                        End Select
                        ' The InStr test stops the same column from being added twice. For
                        ' example, matches on a "User" criterion, a second "User" criterion and
                        ' then a "Group" criterion give "UserName like 'Error:%' or GroupName like
                        ' 'Error:%'". Only later additions get a leading " or ".
                        If InStr(strTYPE, strTypesRep8) = 0 Then
                            strTYPE = strTYPE & IIf(strTYPE = "", strTypesRep8 & " like 'Error:%'", " or " & strTypesRep8 & " like 'Error:%'")
                        End If

                    End If

                Next iRep8
                ' When strTYPE is empty, the type test stands alone inside its parentheses;
                ' otherwise strTYPE is Or'ed in. SQL And binds tighter than Or, so the scope part
                ' means: DomainName is in the list, or ServerName is in the list and DomainName is
                ' a single space.
                strFromQuery = " From tbluser where " & _
                  "(type in (Select name from tblReportConfig where name is not null)" & If(strTYPE = "", "", " or " & strTYPE) & ") And " & _
                  "ReportID = 'Report8' And " & _
                  "(DomainName in (Select detail1 from tblReportConfig where detail1 is not null) or " & _
                  "ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ')"


            ElseIf strLayout = "Report9" Then
                ' tbluser holds rows for several reports, and the ReportID test picks this
                ' report's rows. Error rows are recognized here only through UserName.
                strFromQuery = " From tbluser where " & _
                  "(type in (Select name from tblReportConfig where name is not null) or " & _
                  "UserName like 'Error:%') And " & _
                  "ReportID = 'Report9' And " & _
                  "(DomainName in (Select detail1 from tblReportConfig where detail1 is not null) or " & _
                  "ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ')"

            ElseIf strLayout = "Report10" Then



                ' Collects the quoted names of matched criteria, each with " Info." appended.
                ' Error rows are then kept only when their Type equals one of those labels.
                Dim strTypesRep10 As String = "", strType As String = "", iRep10 As Short, Criteria1() As String


                Criteria1 = CopyArray(GetCriteria1)
                For iRep10 = 0 To UBound(Criteria1)
                    ' Uses the same HasData membership check as Report8: only criteria present as
                    ' a name in tblreportconfig contribute.
                    If HasData("Select name from tblreportconfig where name = " & Quotes(Criteria1(iRep10)), .DbName(".")) Then
                        ' Builds a comma-separated list. For example, matched criteria A and B
                        ' give Quotes("A Info.") & "," & Quotes("B Info."), which is wrapped in
                        ' parentheses below to form an In list.
                        strTypesRep10 = strTypesRep10 & IIf(strTypesRep10 = "", Quotes(Criteria1(iRep10) & " Info."), "," & Quotes(Criteria1(iRep10) & " Info."))
                    End If

                Next iRep10
                ' When no criterion matched, this is "(Null)", which matches no type.
                strType = If(strTypesRep10 = "", "(Null)", "(" & strTypesRep10 & ")")

                ' A row passes the type test either through a configured type, or through an error
                ' GroupName combined with a Type from the " Info." list. Scope and ReportID still
                ' apply to both.
                strFromQuery = " From tbluser where " & _
                  "(type in (Select name from tblReportConfig where name is not null) or " & _
                  "(GroupName like 'Error%' and Type in " & strType & ")) And " & _
                  "ReportID = 'Report10' And " & _
                  "(DomainName in (Select detail1 from tblReportConfig where detail1 is not null) or " & _
                  "ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ')"

            ElseIf strLayout = "Report11" Then
                ' And binds tighter than Or, so the second group reads (type matches And Status is
                ' in detail) Or UserName starts with "Error". Error rows therefore skip the type
                ' and status checks but still need the scope and ReportID tests.
                strFromQuery = " From tbluser where " & _
                  "(DomainName in (Select detail1 from tblReportConfig where detail1 is not null) or " & _
                  "ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ') and " & _
                  "(type in (Select name from tblReportConfig where name is not null) And " & _
                  "Status in (Select detail from tblReportConfig where detail is not null) or " & _
                  "UserName like 'Error%') And " & _
                  "ReportID = 'Report11'"

            ElseIf strLayout = "Report12" Then
                ' Same shape as Report11, with AccountStatus as the second filter. Error rows
                ' again bypass both the type and the status tests.
                strFromQuery = " From tbluser where " & _
                   "(DomainName in (Select detail1 from tblReportConfig where detail1 is not null) or " & _
                  "ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ') And " & _
                   "(type in (Select name from tblReportConfig where name is not null) And " & _
                   "AccountStatus in (Select detail from tblReportConfig where detail is not null) or " & _
                   "UserName like 'Error%') And " & _
                   "ReportID = 'Report12'"
            ElseIf strLayout = "Report13" Then
                ' Two alternatives are Or'ed at the top level: in-scope error rows of Report13, or
                ' in-scope rows with a configured type and a PwdStatus listed in detail. Each
                ' alternative repeats the scope and ReportID tests, because the top-level Or would
                ' otherwise bypass them.
                strFromQuery = " From tbluser where " & _
                    "(UserName like 'Error%' and ReportID = 'Report13' and " & _
                   "(DomainName in (Select detail1 from tblReportConfig where detail1 is not null) or " & _
                  "ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ')) or " & _
                   "((DomainName in (Select detail1 from tblReportConfig where detail1 is not null) or " & _
                  "ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ') And " & _
                   "type in (Select name from tblReportConfig where name is not null) And " & _
                   "(PwdStatus in (Select detail from tblReportConfig where detail is not null) And ReportID = 'Report13'))"
            ElseIf strLayout = "Report114" Then
                ' Three alternatives are Or'ed: placeholder rows reading 'No members found', error
                ' rows, and rows with a configured type. Each one repeats ReportID, scope and a
                ' trim(GroupName) match against detail. The trim lets GroupName values padded with
                ' spaces still equal the configured names.
                strFromQuery = " From tbluser where " & _
                    "(UserName = 'No members found' and ReportID = 'Report114' And trim(GroupName) in (Select detail from tblReportConfig where detail is not null) and " & _
                    "(DomainName in (Select detail1 from tblReportConfig where detail1 is not null) or " & _
                    "ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ')) or " & _
                     "(UserName like 'Error%' and ReportID = 'Report114' And trim(GroupName) in (Select detail from tblReportConfig where detail is not null) and " & _
                    "(DomainName in (Select detail1 from tblReportConfig where detail1 is not null) or " & _
                    "ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ')) or " & _
                    "((DomainName in (Select detail1 from tblReportConfig where detail1 is not null) or " & _
                    "ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ') And " & _
                    "type in (Select name from tblReportConfig where name is not null) And " & _
                    "(trim(GroupName) in (Select detail from tblReportConfig where detail is not null) And ReportID = 'Report114'))"
            ElseIf strLayout = "Report15" Then
                ' Same shape as Report11, with Privilege as the second filter.
                strFromQuery = " From tbluser where " & _
                   "(DomainName in (Select detail1 from tblReportConfig where detail1 is not null) or " & _
                  "ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ') And " & _
                  "(type in (Select name from tblReportConfig where name is not null) And " & _
                  "Privilege in (Select detail from tblReportConfig where detail is not null) or " & _
                  "UserName like 'Error%') And " & _
                  "ReportID = 'Report15'"

            ElseIf strLayout = "Report16" Then
                ' Names are fully qualified against the per-machine database "NTFSSecurityAuditor-"
                ' plus the computer name. Each table name is prefixed with .Gstr_TableTimeStamp, so
                ' that value decides which run's tables are read. Square brackets are required
                ' because the names contain hyphens, spaces and slashes.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    'SQL SERVER TYPE OF DATABASE
                    strFromQuery = " From [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblShare] where " &
                      "([ShareType] in (Select [name] from [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblReportConfig] where name is not null) or ShareName like 'Error:%') And " &
                      "(DomainName in (Select detail1 from [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblReportConfig] where detail1 is not null) or " &
                      "ServerName in (Select detail1 from [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblReportConfig] where [detail1] is not null) and [DomainName] = ' ')"
                Else
                    ' This branch uses bare table names with no timestamp prefix or database
                    ' qualifier. Its filters match the SQL Server branch: a configured ShareType
                    ' or an error ShareName, plus the domain-or-server scope.
                    strFromQuery = " From tblShare where " & _
                      "([ShareType] in (Select name from tblReportConfig where name is not null) or ShareName like 'Error:%') And " & _
                      "(DomainName in (Select detail1 from tblReportConfig where detail1 is not null) or " & _
                      "ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ')"

                End If
            ElseIf strLayout = "Report17" Then

                ' Joins each share to its security rows on DomainName, ServerName, and ShareName =
                ' SecShareName, after applying the same share type and scope filters as Report16.
                ' Dropping the share-name condition would pair each share with every security row
                ' of its server.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    'SQL SERVER TYPE OF DATABASE
                    strFromQuery = " From [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & _
                        .Gstr_TableTimeStamp & "tblShare],[NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblShareSecurity] where " & _
                            "([ShareType] in (Select [name] from [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblReportConfig] where [name] is not null) or [ShareName] like 'Error%') And (" & _
                            "[NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblShare].DomainName in (Select detail1 from [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblReportConfig] where detail1 is not null) or " & _
                            "[NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblShare].[ServerName] in (Select detail1 from [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblReportConfig] where [detail1] is not null) and [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblShare].[DomainName ]= ' ') And [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblShare].DomainName =[NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblShareSecurity].[DomainName] And [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblShare].ServerName =[" & .Gstr_TableTimeStamp & "tblShareSecurity].ServerName And [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblShare].[ShareName] =[NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblShareSecurity].[SecShareName]"
                Else
                    ' Same filters and three join conditions as the SQL Server branch, written
                    ' with bare table names so the columns shared by both tables can be told
                    ' apart.
                    strFromQuery = " From tblShare,tblShareSecurity where " & _
                       "([ShareType] in (Select name from tblReportConfig where name is not null) or " & _
                       "[ShareName] like 'Error%') And " & _
                       "(tblShare.DomainName in (Select detail1 from tblReportConfig where detail1 is not null) or " & _
                       "tblShare.ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and tblShare.DomainName = ' ') And " & _
                       "tblShare.DomainName = tblShareSecurity.DomainName And " & _
                       "tblShare.ServerName = tblShareSecurity.ServerName And " & _
                       "tblShare.ShareName = tblShareSecurity.SecShareName"
                End If
            ElseIf strLayout = "Report222" Then 'Folders-Users-ViewAccounts
                ' The key is used as the ReportID in tblAccountsList, so only accounts listed for
                ' this report appear in the result.
                strorString = Replace(.GStr_Tab, "Reports-", "")
                ' BuildFolderPathCondition receives the caller's ID and the column to constrain.
                ' Its result is appended with And after the branch when present.
                strFolderPath = BuildFolderPathCondition(ID, "[Folder Path]")
                ' Folder rows are paired with security rows on Host Name, sub-folder name, folder
                ' path and share name. All four are needed so each folder meets only its own
                ' security entries.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    'Sql server back end database
                    strFromQuery = " From [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblUserGroups-Folders], [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblUserGroups-FolderSecurity] Where " &
                        "[NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblUserGroups-Folders].[Host Name] = [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblUserGroups-FolderSecurity].[Host Name] " &
                         " And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath" &
                        " And [Share Name]=SecShareName " &
                        " And [User Name] in (Select [Account name] from [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblAccountsList] where [ReportID] = " & Quotes(strorString) & ")"
                Else
                    strFromQuery = " From [tblUserGroups-Folders], [tblUserGroups-FolderSecurity] Where " & _
                    "[tblUserGroups-Folders].[Host Name] = [tblUserGroups-FolderSecurity].[Host Name] " & _
                     " And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath" & _
                    " And [Share Name]=SecShareName " & _
                    " And [User Name] in (Select [Account name] from tblAccountsList where [ReportID] = " & Quotes(strorString) & ")"
                End If
                ' When no path predicate was produced, the fragment ends with the account-list
                ' filter and covers every folder.
                If Not IsNothing(strFolderPath) Then strFromQuery = strFromQuery & " And " & strFolderPath

            ElseIf strLayout = "Report211" Then 'Folders-Groups-ViewAccounts
                ' Groups variant of the folder report. It uses the same four-column pairing but
                ' has no account-list filter.
                strorString = Replace(.GStr_Tab, "Reports-", "")
                strFolderPath = BuildFolderPathCondition(ID, "[Folder Path]")
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    'Sql server back end database
                    strFromQuery = " From [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblFolders-UserGroups], [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblFolders-UserGroups-FolderSecurity] Where " &
                           "[NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblFolders-UserGroups].[Host Name] = [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblFolders-UserGroups-FolderSecurity].[Host Name] " &
                            " And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath" &
                           " And [Share Name]=SecShareName "
                Else
                    ' Same tables and conditions as the SQL Server branch, without the database
                    ' qualifier and timestamp prefix.
                    strFromQuery = " From [tblFolders-UserGroups], [tblFolders-UserGroups-FolderSecurity] Where " & _
                    "[tblFolders-UserGroups].[Host Name] = [tblFolders-UserGroups-FolderSecurity].[Host Name] " & _
                     " And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath" & _
                    " And [Share Name]=SecShareName "
                End If
                ' Appends the path predicate only when one was produced.
                If Not ISEmpty(strFolderPath) Then
                    strFromQuery = strFromQuery & " And " & strFolderPath
                End If
            ElseIf strLayout = "Report213" Then 'Folders-Users-AllPermissions
                ' All-permissions folder report: joins the permissions table to its security table
                ' on the same four keys as the folder reports above.
                strorString = Replace(.GStr_Tab, "Reports-", "")
                strFolderPath = BuildFolderPathCondition(ID, "[Folder Path]")
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    'Sql server back end database
                    strFromQuery = " From [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblFolders-Users-FolderPermissions], [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblFolders-User-FolderPermissionsSecurity] Where " &
                                "[NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblFolders-Users-FolderPermissions].[Host Name] = [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblFolders-User-FolderPermissionsSecurity].[Host Name] " &
                                 " And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath" &
                                " And [Share Name]=SecShareName "
                Else
                    strFromQuery = " From [tblFolders-Users-FolderPermissions], [tblFolders-User-FolderPermissionsSecurity] Where " & _
                "[tblFolders-Users-FolderPermissions].[Host Name] = [tblFolders-User-FolderPermissionsSecurity].[Host Name] " & _
                 " And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath" & _
                " And [Share Name]=SecShareName "
                End If
                ' Appends the path restriction only when one was produced.
                If Not ISEmpty(strFolderPath) Then strFromQuery = strFromQuery & " And " & strFolderPath
            ElseIf strLayout = "Report223" Then 'Files-Users-ViewAccounts
                ' File reports constrain [Folder/File Path] rather than [Folder Path], and join on
                ' the file name and path columns instead of the sub-folder columns.
                strorString = Replace(.GStr_Tab, "Reports-", "")
                strFolderPath = BuildFolderPathCondition(ID, "[Folder/File Path]")
                ' Besides the three file keys and Host Name, this branch keeps only users listed
                ' in tblAccountsList for this report.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    'Sql server back end database
                    strFromQuery = " From [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblUserGroups-Files], [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblUserGroups-FileSecurity] Where " &
                           "[NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblUserGroups-Files].[Host Name] = [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblUserGroups-FileSecurity].[Host Name] " &
                            " And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path] = [SecFolder/FilePath] And [Share Name]=[SecShareName] " &
                             " And [User Name] in (Select [Account name] from [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblAccountsList] where [ReportID] = " & Quotes(strorString) & ")"
                Else
                    strFromQuery = " From [tblUserGroups-Files], [tblUserGroups-FileSecurity] Where " & _
              "[tblUserGroups-Files].[Host Name] = [tblUserGroups-FileSecurity].[Host Name] " & _
               " And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path] = [SecFolder/FilePath] And [Share Name]=[SecShareName] " & _
                " And [User Name] in (Select [Account name] from tblAccountsList where [ReportID] = " & Quotes(strorString) & ")"
                End If
                ' Appends the path restriction only when one was produced.
                If Not IsNothing(strFolderPath) Then strFromQuery = strFromQuery & " And " & strFolderPath
            ElseIf strLayout = "Report212" Then 'Files-Groups-ViewAccounts
                strorString = Replace(.GStr_Tab, "Reports-", "")
                ' Group files report: no account-list filter is applied, so every joined file
                ' entry within the path restriction is returned.
                strFolderPath = BuildFolderPathCondition(ID, "[Folder/File Path]")
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    'Sql server back end database
                    strFromQuery = " From [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblFiles-UserGroups], [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblFiles-UserGroups-FileSecurity] Where " &
                        "[NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblFiles-UserGroups].[Host Name] = [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblFiles-UserGroups-FileSecurity].[Host Name] " &
                         " And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path]=[SecFolder/FilePath] And [Share Name]=[SecShareName]"
                Else
                    strFromQuery = " From [tblFiles-UserGroups], [tblFiles-UserGroups-FileSecurity] Where " & _
              "[tblFiles-UserGroups].[Host Name] = [tblFiles-UserGroups-FileSecurity].[Host Name] " & _
               " And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path]=[SecFolder/FilePath] And [Share Name]=[SecShareName]"
                End If
                ' Appends the path restriction only when one was produced.
                If Not IsNothing(strFolderPath) Then strFromQuery = strFromQuery & " And " & strFolderPath
            ElseIf strLayout = "Report214" Then 'Folders-Users-EffectivePermissions
                ' Effective-permissions folder report: pairs the permissions and security tables
                ' on Host Name, sub-folder, path and share, with no account filter.
                strorString = Replace(.GStr_Tab, "Reports-", "")
                strFolderPath = BuildFolderPathCondition(ID, "[Folder Path]")
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    'Sql server back end database
                    strFromQuery = " From [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblFolders-Users-EffectivePermissions],[NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblFolders-User-EffectivePermissionsSecurity] Where " &
                            "[NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblFolders-Users-EffectivePermissions].[Host Name] =[NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblFolders-User-EffectivePermissionsSecurity].[Host Name] " &
                             " And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath" &
                            " And [Share Name]=SecShareName "
                Else
                    strFromQuery = " From [tblFolders-Users-EffectivePermissions],[tblFolders-User-EffectivePermissionsSecurity] Where " & _
                        "[tblFolders-Users-EffectivePermissions].[Host Name] =[tblFolders-User-EffectivePermissionsSecurity].[Host Name] " & _
                         " And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath" & _
                        " And [Share Name]=SecShareName "
                End If
                ' Appends the path restriction only when one was produced.
                If Not IsNothing(strFolderPath) Then strFromQuery = strFromQuery & " And " & strFolderPath
            ElseIf strLayout = "Report224" Then 'Folders-Specific-EffectivePermissions
                ' Specific effective-permissions report: beyond the usual pairing, it keeps rows
                ' whose [User/Group Name] is listed in tblAccountsList under this report's key.
                strorString = Replace(.GStr_Tab, "Reports-", "")
                strFolderPath = BuildFolderPathCondition(ID, "[Folder Path]")
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    'Sql server back end database
                    strFromQuery = " From [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblFolders-Specific-EffectivePermissions],[NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblFolders-Specific-EffectivePermissionsSecurity] Where " &
                            "[NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblFolders-Specific-EffectivePermissions].[Host Name] = [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblFolders-Specific-EffectivePermissionsSecurity].[Host Name] " &
                             " And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath" &
                            " And [Share Name]=SecShareName " &
                            " And [User/Group Name] in (Select [Account name] from [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblAccountsList] where [ReportID] = " & Quotes(strorString) & ")"
                Else
                    strFromQuery = " From [tblFolders-Specific-EffectivePermissions], [tblFolders-Specific-EffectivePermissionsSecurity] Where " & _
                        "[tblFolders-Specific-EffectivePermissions].[Host Name] = [tblFolders-Specific-EffectivePermissionsSecurity].[Host Name] " & _
                         " And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath" & _
                        " And [Share Name]=SecShareName " & _
                        " And [User/Group Name] in (Select [Account name] from tblAccountsList where [ReportID] = " & Quotes(strorString) & ")"
                End If

                ' Appends the path restriction only when one was produced.
                If Not IsNothing(strFolderPath) Then strFromQuery = strFromQuery & " And " & strFolderPath

            ElseIf strLayout = "Report215" Then 'Files-User-EffectivePermissions
                ' File effective-permissions report: pairs on Host Name, file name, file path and
                ' share name, with no account filter.
                strorString = Replace(.GStr_Tab, "Reports-", "")
                strFolderPath = BuildFolderPathCondition(ID, "[Folder/File Path]")
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    'Sql server back end database
                    strFromQuery = " From [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblFiles-Users-EffectivePermissions], [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblFiles-User-EffectivePermissionsSecurity] Where " &
                            "[NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblFiles-Users-EffectivePermissions].[Host Name] = [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblFiles-User-EffectivePermissionsSecurity].[Host Name] " &
                             " And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path]=[SecFolder/FilePath] And [Share Name]=[SecShareName]"
                Else
                    strFromQuery = " From [tblFiles-Users-EffectivePermissions], [tblFiles-User-EffectivePermissionsSecurity] Where " & _
                        "[tblFiles-Users-EffectivePermissions].[Host Name] = [tblFiles-User-EffectivePermissionsSecurity].[Host Name] " & _
                         " And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path]=[SecFolder/FilePath] And [Share Name]=[SecShareName]"
                End If
                ' Appends the path restriction only when one was produced.
                If Not IsNothing(strFolderPath) Then strFromQuery = strFromQuery & " And " & strFolderPath
            ElseIf strLayout = "Report225" Then 'Files-Specific-EffectivePermissions
                ' Specific file effective-permissions report: same pairing as Report215, plus the
                ' [User/Group Name] account-list filter.
                strorString = Replace(.GStr_Tab, "Reports-", "")
                strFolderPath = BuildFolderPathCondition(ID, "[Folder/File Path]")
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    'Sql server back end database
                    strFromQuery = " From [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblFiles-Specific-EffectivePermissions], [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblFiles-Specific-EffectivePermissionsSecurity] Where " &
                            "[NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblFiles-Specific-EffectivePermissions].[Host Name] = [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblFiles-Specific-EffectivePermissionsSecurity].[Host Name] " &
                             " And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path]=[SecFolder/FilePath] And [Share Name]=[SecShareName]" &
                            " And [User/Group Name] in (Select [Account name] from [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblAccountsList] where [ReportID] = " & Quotes(strorString) & ")"
                Else
                    strFromQuery = " From [tblFiles-Specific-EffectivePermissions], [tblFiles-Specific-EffectivePermissionsSecurity] Where " & _
                            "[tblFiles-Specific-EffectivePermissions].[Host Name] = [tblFiles-Specific-EffectivePermissionsSecurity].[Host Name] " & _
                             " And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path]=[SecFolder/FilePath] And [Share Name]=[SecShareName]" & _
                            " And [User/Group Name] in (Select [Account name] from tblAccountsList where [ReportID] = " & Quotes(strorString) & ")"
                End If
                ' Appends the path restriction only when one was produced.
                If Not IsNothing(strFolderPath) Then strFromQuery = strFromQuery & " And " & strFolderPath

            ElseIf strLayout = "Report301" Then
                ' The Report301 to Report318 inventory branches filter on scope only. A row is
                ' kept when its DomainName is in detail1, or when its ServerName is in detail1 and
                ' its DomainName is a single space.
                strFromQuery = " From tblLoggedOnUsers where " & _
                "(DomainName in (Select detail1 from tblReportConfig where detail1 is not null) " & _
                " or ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ')"
            ElseIf strLayout = "Report302" Then
                ' Printer inventory, with the same scope-only filter.
                strFromQuery = " From tblPrinter where " & _
                "(DomainName in (Select detail1 from tblReportConfig where detail1 is not null) " & _
                " or ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ')"
            ElseIf strLayout = "Report303" Then
                ' Drive inventory, with the same scope-only filter.
                strFromQuery = " From tblDrive where " & _
                "(DomainName in (Select detail1 from tblReportConfig where detail1 is not null) " & _
                " or ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ')"
            ElseIf strLayout = "Report304" Then
                ' Scheduled task inventory, with the same scope-only filter.
                strFromQuery = " From tblScheduledTasks where " & _
                "(DomainName in (Select detail1 from tblReportConfig where detail1 is not null) " & _
                " or ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ')"
            ElseIf strLayout = "Report305" Then
                ' Installed application inventory, with the same scope-only filter.
                strFromQuery = " From tblInstalledApps where " & _
                "(DomainName in (Select detail1 from tblReportConfig where detail1 is not null) " & _
                " or ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ')"
            ElseIf strLayout = "Report318" Then
                ' Privilege inventory, with the same scope-only filter.
                strFromQuery = " From tblPrivileges where " & _
                "(DomainName in (Select detail1 from tblReportConfig where detail1 is not null) " & _
                " or ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ')"
            ElseIf IsSearchReport Then
                ' Search reports constrain [Folder Path], while their joins below compare the
                ' [Folder/File Path] columns.
                strFolderPath = BuildFolderPathCondition(ID, "[Folder Path]")
                ' IsAuditReport chooses between the PowerSearch tables and the AuditPowerSearch
                ' tables. Both variants use the same structure.
                If Not IsAuditReport Then
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        'Sql server back end database
                        strFromQuery = " From [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblFolders-PowerSearch-Property],[NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblFolders-PowerSearch-Security] Where " &
                                "[NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblFolders-PowerSearch-Security].[TaskName]=" & Quotes(ReportName) &
                                " And [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblFolders-PowerSearch-Property].[TaskName] = [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblFolders-PowerSearch-Security].[TaskName]" &
                                " And [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblFolders-PowerSearch-Property].[Host Name] = [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblFolders-PowerSearch-Security].[Host Name] " &
                                " And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path]=[SecFolder/FilePath]" &
                                " And [Share Name]=SecShareName "
                    Else
                        strFromQuery = " From [tblFolders-PowerSearch-Property],[tblFolders-PowerSearch-Security] Where " &
                                "[tblFolders-PowerSearch-Security].[TaskName]=" & Quotes(ReportName) &
                                " And [tblFolders-PowerSearch-Property].[TaskName] = [tblFolders-PowerSearch-Security].[TaskName]" &
                                " And [tblFolders-PowerSearch-Property].[Host Name] = [tblFolders-PowerSearch-Security].[Host Name] " &
                                " And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path]=[SecFolder/FilePath]" &
                                " And [Share Name]=SecShareName "
                    End If
                Else
                    ' The audit variant uses the AuditPowerSearch property and security tables,
                    ' with the same TaskName filter and the same five join conditions.
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        'Sql server back end database
                        strFromQuery = " From [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblFolders-AuditPowerSearch-Property],[NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblFolders-AuditPowerSearch-Security] Where " &
                                                      "[NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblFolders-AuditPowerSearch-Security].[TaskName]=" & Quotes(ReportName) &
                                " And [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblFolders-AuditPowerSearch-Property].[TaskName] = [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblFolders-AuditPowerSearch-Security].[TaskName]" &
                                " And [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblFolders-AuditPowerSearch-Property].[Host Name] = [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & .Gstr_TableTimeStamp & "tblFolders-AuditPowerSearch-Security].[Host Name] " &
                                " And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path]=[SecFolder/FilePath]" &
                                " And [Share Name]=SecShareName "
                    Else
                        strFromQuery = " From [tblFolders-AuditPowerSearch-Property],[tblFolders-AuditPowerSearch-Security] Where " &
                                                      "[tblFolders-AuditPowerSearch-Security].[TaskName]=" & Quotes(ReportName) &
                                " And [tblFolders-AuditPowerSearch-Property].[TaskName] = [tblFolders-AuditPowerSearch-Security].[TaskName]" &
                                " And [tblFolders-AuditPowerSearch-Property].[Host Name] = [tblFolders-AuditPowerSearch-Security].[Host Name] " &
                                " And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path]=[SecFolder/FilePath]" &
                                " And [Share Name]=SecShareName "
                    End If
                End If
                ' Appends the path restriction only when one was produced.
                If Not IsNothing(strFolderPath) Then strFromQuery = strFromQuery & " And " & strFolderPath
            Else
                ' For an unrecognized layout that is not a search report, the empty fragment gives
                ' the caller no FROM clause to work with.
                strFromQuery = ""
            End If

        End With

        ' When EnumMode is 1, the finished fragment is also passed to GetADFromQuery before
        ' returning. Any result from that call is not used here.
        If EnumMode = 1 Then GetADFromQuery(strFromQuery)
        Return strFromQuery
    End Function

#End Region

End Class
