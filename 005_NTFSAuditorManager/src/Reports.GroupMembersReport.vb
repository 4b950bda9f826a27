' Runs a group-membership report by passing, for each group entry, the servers and domain accounts
' that have no status row yet to a late-bound COM report object, then hands each of those sources
' to WriteReportStatus under a key built from the report id and the group entry. When NameLess is
' set, data rows and tblStatus rows for the same sources and groups are deleted first, so every
' source is reported again. ResolveGroupScopes strips the two-character prefix from each group
' entry and derives a scope type before the COM call. The code is compiled only when the project
' type is not Web.
#If _MYTYPE <> "Web" Then
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System
Imports System.Data.OleDb
Imports NTFSAuditorCommon
Imports App.SystemReport

Partial Public Class Reports

#Region "Independant Report processing and Daughter functions"
    ''' <summary>
    ''' Arr2 holds account or domain names, Arr3 server names and Arr4 group entries that each start
    ''' with a two-character prefix. UBound(Arr4) is taken without a check, so Arr4 must be an array
    ''' whenever Arr2 or Arr3 is.
    ''' </summary>
    Private Sub RunReport(ByRef reportId As String, ByRef wndHandle As Integer, ByRef NameLess As Boolean, _
                Optional ByRef Arr2 As Object = Nothing, Optional ByRef Arr3 As Object = Nothing, Optional ByRef Arr4 As Object = Nothing)

        Dim srcIndex As Short
        Dim memberIndex As Short
        Dim accountCount As Short
        Dim serverCount As Short
        Dim scopeIndex As Short
        Dim tableIndex As Short

        Dim reportObj As Object

        Dim CNRpt As String
        Dim statusName As String

        Dim accountMembers As Object() = Nothing
        Dim scopeNames As Object() = Nothing
        Dim scopeTypes As Object() = Nothing
        Dim serverMembers As Object() = Nothing

        Dim hasServers As Boolean
        Dim hasAccounts As Boolean

        With _dataHandler
            If NameLess Then
                ' Server rows are matched with a DomainName of a single space, while account rows
                ' use the account entry itself as DomainName.
                hasServers = Not IsNothing(Arr3) And IsArray(Arr3)
                If hasServers Then
                    For scopeIndex = 0 To UBound(Arr4)
                        If Trim(Arr4(scopeIndex)) <> "" Then
                            For srcIndex = 0 To UBound(Arr3)
                                If Trim(Arr3(srcIndex)) <> "" Then
                                    For tableIndex = 0 To UBound(Tables)
                                        ' Mid(..., 3) drops the group prefix, and backslashes are
                                        ' removed from the server name only for the data filter,
                                        ' so "\\SRV1" matches ServerName "SRV1". The tblStatus
                                        ' delete below uses the raw name.
                                        CNRpt = "DomainName = ' ' And GroupName = " & DatabaseHelpers.Quotes(Mid(Arr4(scopeIndex), 3)) & " And ServerName = " & DatabaseHelpers.Quotes(Replace(Arr3(srcIndex), "\", "")) & BuildReportIdFilter(reportId)
                                        DatabaseHelpers.Zap(Tables(tableIndex), .DbName("."), CNRpt)
                                        ' The status key is reportId & "-" & the full prefixed
                                        ' entry, for example "R1-..Domain Users". The same key is
                                        ' checked and written further down, so the keys must stay
                                        ' identical.
                                        DatabaseHelpers.Zap("tblStatus", .DbName("."), "Src=" & DatabaseHelpers.Quotes(Arr3(srcIndex)) & " And ReportName = " & DatabaseHelpers.Quotes(reportId & "-" & Arr4(scopeIndex)))
                                    Next
                                End If
                            Next
                        End If
                    Next
                End If
                hasAccounts = Not IsNothing(Arr2) And IsArray(Arr2)
                If hasAccounts Then
                    For scopeIndex = 0 To UBound(Arr4)
                        If Trim(Arr4(scopeIndex)) <> "" Then
                            For srcIndex = 0 To UBound(Arr2)
                                If Trim(Arr2(srcIndex)) <> "" Then
                                    For tableIndex = 0 To UBound(Tables)
                                        CNRpt = "DomainName = " & DatabaseHelpers.Quotes(Arr2(srcIndex)) & " And GroupName = " & DatabaseHelpers.Quotes(Mid(Arr4(scopeIndex), 3)) & BuildReportIdFilter(reportId)
                                        DatabaseHelpers.Zap(Tables(tableIndex), .DbName("."), CNRpt)
                                        DatabaseHelpers.Zap("tblStatus", .DbName("."), "Src=" & DatabaseHelpers.Quotes(Arr2(srcIndex)) & " And ReportName = " & DatabaseHelpers.Quotes(reportId & "-" & Arr4(scopeIndex)))
                                    Next
                                End If
                            Next
                        End If
                    Next
                End If
            End If
            ' Clears the grid's columns before the report runs.
            .GGrid.ColumnCount = 0

            serverCount = 0
            accountCount = 0
            ' The object is late-bound, which Option Strict Off allows, so its members are
            ' resolved only at run time.
            reportObj = VB.Interaction.CreateObject("ARKRpt70.UsersGroups")
            reportObj.WndHandle = wndHandle
            reportObj.ErrorLogFileName = _dataHandler.GStr_Path & "NTFSSecurityAuditorErrorLog.Log"
            reportObj.DBFileName = .DbName(".")
            reportObj.ReportID = reportId

            hasServers = Not IsNothing(Arr3) And IsArray(Arr3)
            If hasServers Then
                For scopeIndex = 0 To UBound(Arr4)
                    If Trim(Arr4(scopeIndex)) <> "" Then
                        ' Reset for each group so the list holds only that group's pending
                        ' servers.
                        serverCount = 0
                        For srcIndex = 0 To UBound(Arr3)
                            If Trim(Arr3(srcIndex)) <> "" Then
                                ' A server that already has a status row for this group is
                                ' skipped. This is what lets an interrupted run resume without
                                ' repeating finished sources.
                                If Not DatabaseHelpers.HasData("Select ReportStatus from tblStatus Where Src=" & DatabaseHelpers.Quotes(Arr3(srcIndex)) & " And ReportName = " & DatabaseHelpers.Quotes(reportId & "-" & Arr4(scopeIndex)), .DbName(".")) Then
                                    serverCount = serverCount + 1
                                    ' Resizing to serverCount leaves one trailing empty slot. For
                                    ' two pending servers the indexes run 0..2 and index 2 is
                                    ' empty, which the Trim check before WriteReportStatus skips.
                                    ReDim Preserve serverMembers(serverCount)
                                    serverMembers(serverCount - 1) = Arr3(srcIndex)
                                End If
                            End If
                        Next
                        If serverCount > 0 Then
                            ' Only index 0 is filled, and ResolveGroupScopes rewrites it in place
                            ' and builds the matching scopeTypes.
                            ReDim scopeNames(1)
                            scopeNames(0) = Arr4(scopeIndex)
                            ResolveGroupScopes(scopeNames, scopeTypes)
                            ' The last argument is False for servers and True in the account pass.
                            reportObj.GetGroupMembers(serverMembers, scopeNames, scopeTypes, False)
                            statusName = reportId & "-" & Arr4(scopeIndex)
                            For memberIndex = 0 To UBound(serverMembers)
                                If Trim(serverMembers(memberIndex)) <> "" Then
                                    ' The status destination depends on the back end: the MDB file
                                    ' name, or the single SQL database name otherwise. The skip
                                    ' check above always queries .DbName(".").
                                    WriteReportStatus(serverMembers(memberIndex), statusName, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, .DbName("."), .SingleSQLDbName(".")), Nothing, Nothing)
                                End If
                            Next
                        End If
                    End If
                    ' Cleared after every group entry, including skipped ones, so ReDim Preserve
                    ' starts from an empty array for the next group.
                    serverMembers = Nothing
                    scopeNames = Nothing
                    scopeTypes = Nothing
                Next
            End If

            ' The account pass mirrors the server pass, with its own counter, array and skip
            ' check.
            hasAccounts = Not IsNothing(Arr2) And IsArray(Arr2)
            If hasAccounts Then
                For scopeIndex = 0 To UBound(Arr4)
                    If Trim(Arr4(scopeIndex)) <> "" Then
                        accountCount = 0
                        For srcIndex = 0 To UBound(Arr2)
                            If Trim(Arr2(srcIndex)) <> "" Then
                                If Not DatabaseHelpers.HasData("Select ReportStatus from tblStatus Where Src=" & DatabaseHelpers.Quotes(Arr2(srcIndex)) & " And ReportName = " & DatabaseHelpers.Quotes(reportId & "-" & Arr4(scopeIndex)), .DbName(".")) Then
                                    accountCount = accountCount + 1
                                    ReDim Preserve accountMembers(accountCount)
                                    accountMembers(accountCount - 1) = Arr2(srcIndex)
                                End If
                            End If
                        Next
                        If accountCount > 0 Then
                            ReDim scopeNames(1)
                            scopeNames(0) = Arr4(scopeIndex)
                            ResolveGroupScopes(scopeNames, scopeTypes)
                            reportObj.GetGroupMembers(accountMembers, scopeNames, scopeTypes, True)
                            statusName = reportId & "-" & Arr4(scopeIndex)

                            For memberIndex = 0 To UBound(accountMembers)
                                If Trim(accountMembers(memberIndex)) <> "" Then
                                    WriteReportStatus(accountMembers(memberIndex), statusName, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, .DbName("."), .SingleSQLDbName(".")), Nothing, Nothing)
                                End If
                            Next
                        End If
                    End If
                    accountMembers = Nothing
                    scopeNames = Nothing
                    scopeTypes = Nothing
                Next
            End If
        End With

        ' Releases the COM object reference.
        reportObj = Nothing
    End Sub

    ''' <summary>
    ''' Both arrays are ByRef: AllUsers loses its prefixes in place, and Types is resized to the
    ''' same upper bound and filled in parallel.
    ''' </summary>
    Private Sub ResolveGroupScopes(ByRef AllUsers As Object(), ByRef Types As Object())

        'Returns the array of types
        Dim index As Short
        ReDim Types(UBound(AllUsers))
        For index = 0 To UBound(AllUsers)
            ' A ".." prefix marks built-in groups. The listed well-known names become "Global" and
            ' all other names become "Local", so "..Domain Users" gives "Domain Users"/"Global"
            ' and "..Administrators" gives "Administrators"/"Local".
            If Left(AllUsers(index), 2) = ".." Then
                AllUsers(index) = Mid(AllUsers(index), 3)
                Select Case AllUsers(index)
                    Case "Domain Admins", "Domain Guests", "Domain Users", _
                                 "Domain Computers", "Domain Controllers", "Enterprise Admins", _
                                 "Schema Admins", "Pre-Windows 2000 Compatible Access"
                        Types(index) = "Global"
                    Case Else
                        Types(index) = "Local"
                End Select
            Else
                ' For other entries the second character picks the type: "L" gives CustomLocal,
                ' "G" gives CustomGlobal, and anything else gives CustomUser. For example,
                ' "xGSales" becomes "Sales" with type CustomGlobal.
                Types(index) = "Custom" & IIf(Mid(AllUsers(index), 2, 1) = "L", "Local", IIf(Mid(AllUsers(index), 2, 1) = "G", "Global", "User"))
                AllUsers(index) = Mid(AllUsers(index), 3)
            End If
        Next

    End Sub


#End Region

End Class
#End If
