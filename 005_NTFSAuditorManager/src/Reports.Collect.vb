' Collects data for one audit report by handing the work to a COM collector object chosen by
' report ID, for the selected servers and domains. Some report IDs go straight to other report
' methods. For the rest, a forced run first deletes earlier rows for the chosen servers on the
' file or SQL back end. The method then keeps only sources with no tblStatus row for this report,
' runs the collector on them, and writes a status row for each so later calls skip them.
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports System.Security.AccessControl
Imports NTFSAuditorCommon
Imports NTFSAuditorDataCom


Partial Public Class Reports


    ''' <summary>
    ''' Entry point for collecting one report. varServers and varDomains are arrays of source names,
    ''' and blank or whitespace entries are skipped everywhere. ABForced discards earlier rows for
    ''' the given servers before the method checks which sources still need collecting.
    ''' collectionstatus is passed on only to the permission and shared-folder handlers, and
    ''' TaskName is not read here.
    ''' </summary>
    Public Sub Collect(ByVal strReportID As String, ByRef WndHandle As Integer, ByVal ABForced As Boolean, _
   Optional ByRef varDomains As Object = Nothing, Optional ByRef varServers As Object = Nothing, Optional ByRef varGroups As Object = Nothing, _
    Optional ByRef varSharedFolders As Object = Nothing, Optional ByRef collectionstatus As String = Nothing, Optional ByVal TaskName As String = Nothing, Optional ByVal IsPowerSearch As Boolean = False)
        ' Runtime errors do not end the method. Execution resumes at the next statement, so a
        ' failing database helper, COM creation or late-bound call leaves the rest of the method
        ' running with whatever state it had reached.
        On Error Resume Next
        Dim i As Short
        Dim k As Short
        Dim l As Short
        Dim VarCtr As Short
        ' Local reference to the class's data handler. It supplies the file database name, the SQL
        ' database name, the error log folder and the grid whose columns are cleared below.
        Dim DataHandler As DataHandler

        Dim StrWhereClause As String
        ' VarSrc holds the domains that still lack a status row for this report, and
        ' VarSrcLocalGroup holds the servers in the same state. l and k count their filled
        ' entries.
        Dim VarSrc() As Object
        Dim VarSrcLocalGroup() As Object

        'V2.0 **
        Dim VarServersSelection() As Object
        ' In EnumMode 1, each "DOMAIN\SERVER" entry of varServers is split into these two parallel
        ' arrays, with the server part at the same index as its domain part. lCount counts their
        ' filled entries.
        Dim VarDomainsSelection() As Object

        'End V2.0

        Dim tmpServerName As String
        Dim NewSrc As String
        Dim lCount As Long
        Dim tmpserver As String
        Dim tmpdest As String
        Dim tmpsrc As String

        ' Timestamp text used only by Report16 and Report17.
        Dim StrTime As String

        'V2.0
        DataHandler = Me._dataHandler


        ' Clears the grid's columns at the start of every call, including calls that are handed
        ' off just below.
        DataHandler.GGrid.ColumnCount = 0
        ' k and l start at zero. If both are still zero after the status filtering, the method
        ' returns before creating any collector.
        k = 0
        l = 0

        'Reports that make AUTOMATIC call to new report object
        If strReportID = "Report222" Or strReportID = "Report211" Or strReportID = "Report213" Or strReportID = "Report214" Or strReportID = "Report224" Then
            ' Folder permission report IDs go straight to CollectReportPermissions with the folder
            ' object type and the shared folder list. None of the purge, filtering or status
            ' writing below applies to them.
            CollectReportPermissions(strReportID, WndHandle, ABForced, ObjectTypeEnum.ObjectTypeFolders, varSharedFolders, collectionstatus)
            Exit Sub
        ElseIf IsPowerSearch = True And strReportID = "Report255" Then
            RunReport(ReportName, WndHandle, ABForced, ObjectTypeEnum.ObjectTypeFolders, varSharedFolders, collectionstatus)
            Exit Sub
        ElseIf IsPowerSearch = True And strReportID = "Report256" Then
            SearchSharedFolderPermissions(ReportName, WndHandle, ABForced, collectionstatus)
            Exit Sub
        ElseIf strReportID = "Report223" Or strReportID = "Report212" Or strReportID = "Report215" Or strReportID = "Report225" Then
            ' Same handler as the folder IDs above, but with the file object type.
            CollectReportPermissions(strReportID, WndHandle, ABForced, ObjectTypeEnum.ObjectTypeFiles, varSharedFolders, collectionstatus)
            Exit Sub
        End If

        ' Report114 skips the forced purge and is sent to RunReport further down.
        If strReportID <> "Report114" Then
            ' A forced run deletes earlier results for each chosen server before the status check,
            ' so those servers are collected again. An unforced run keeps the existing rows.
            If ABForced = True Then

                'Correction 17-Mar-2008

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    'V2.0
                    If Not IsNothing(varServers) And IsArray(varServers) Then


                        ' File database path: for every non-blank server and every table in
                        ' Tables, delete that server's report rows and its status rows for this
                        ' report.
                        For VarCtr = 0 To UBound(varServers)


                            If Trim(varServers(VarCtr)) <> "" Then
                                For i = 0 To UBound(Tables)
                                    NewSrc = String.Empty
                                    ' A leading "\\" is stripped and any remaining backslash is
                                    ' removed for the ServerName match, so "\\FS01" becomes
                                    ' "FS01". The status delete uses the name exactly as passed,
                                    ' which matches the unmodified values this method later writes
                                    ' to the status table.
                                    NewSrc = varServers(VarCtr)
                                    If NewSrc.StartsWith("\\") Then
                                        NewSrc = NewSrc.Replace("\\", "").Trim()
                                    End If
                                    ' Only rows whose DomainName is a single space and whose
                                    ' ServerName matches are deleted. BuildReportIdFilter appends
                                    ' further conditions tied to the report ID.
                                    StrWhereClause = "DomainName = ' ' And ServerName = " & DatabaseHelpers.Quotes(Replace(NewSrc, "\", "")) & BuildReportIdFilter(strReportID)

                                    'V3.0
                                    DatabaseHelpers.Zap(Tables(i), DataHandler.DbName, StrWhereClause)
                                    ' Like with the report ID followed by % is a prefix match, so
                                    ' each status row for this source whose ReportName begins with
                                    ' the ID is removed.
                                    DatabaseHelpers.Zap("tblStatus", DataHandler.DbName, "Src=" & DatabaseHelpers.Quotes(varServers(VarCtr)) & " And ReportName Like " & DatabaseHelpers.Quotes(strReportID & "%"))
                                Next i
                            End If
                        Next VarCtr
                    End If
                Else
                    ' SQL back end: the same purge runs against this machine's database, named
                    ' "NTFSSecurityAuditor-" plus the computer name, with [BRtblStatus] as the
                    ' status table.
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        If Not IsNothing(varServers) And IsArray(varServers) Then
                            For VarCtr = 0 To UBound(varServers)
                                If Trim(varServers(VarCtr)) <> "" Then
                                    For i = 0 To UBound(Tables)
                                        tmpServerName = String.Empty
                                        tmpServerName = varServers(VarCtr)
                                        If tmpServerName.StartsWith("\\") Then
                                            tmpServerName = tmpServerName.Replace("\\", "").Trim()
                                        End If
                                        StrWhereClause = "DomainName = ' ' And ServerName = " & DatabaseHelpers.Quotes(Replace(tmpServerName, "\", "")) & BuildReportIdFilter(strReportID)
                                        DatabaseHelpers.ZapSQLTable(Tables(i), "NTFSSecurityAuditor-" & My.Computer.Name, StrWhereClause)
                                        DatabaseHelpers.ZapSQLTable("[BRtblStatus]", "NTFSSecurityAuditor-" & My.Computer.Name, "Src=" & DatabaseHelpers.Quotes(varServers(VarCtr)) & " And ReportName Like " & DatabaseHelpers.Quotes(strReportID & "%"))

                                    Next i
                                End If
                            Next VarCtr
                        Else
                            ' Only on the SQL back end, and only when no server array was passed,
                            ' the domain selections are purged through DeleteDomainShareCollection
                            ' instead.
                            If Not IsNothing(varDomains) And IsArray(varDomains) Then
                                DeleteDomainShareCollection(varDomains, strReportID)
                            End If
                        End If
                        'End Correction 17-Mar-2008
                    End If
                End If
            End If
        End If


        If strReportID = "Report114" Then
            ' Report114 passes the raw domain, server and group arrays straight to RunReport, with
            ' no status filtering and no status rows written here.
            RunReport(strReportID, WndHandle, ABForced, varDomains, varServers, varGroups)
            Exit Sub
        End If

        If strReportID = "Report16" Or strReportID = "Report17" Then
            ' Report16 and Report17 are also handed to RunReport before any filtering. The third
            ' argument is a timestamp string built from today's date and the current time of day.
            StrTime = String.Empty
            StrTime = Format(Today, " dd mmm yyyy") & " " & TimeOfDay
            Call RunReport(strReportID, WndHandle, StrTime, varDomains, varServers, Nothing, Nothing, Nothing, Nothing)
            Exit Sub
        End If

        'V2.0
        If Not IsNothing(varServers) And IsArray(varServers) Then
            ' Keeps only servers with no tblStatus row for this Src and report ID. On the file
            ' database this is the table purged above, so a forced run lets the purged servers
            ' through, while an unforced run skips any server already recorded.
            For VarCtr = 0 To UBound(varServers)
                If Trim(varServers(VarCtr)) <> "" Then
                    If DatabaseHelpers.HasData("Select ReportStatus from tblStatus Where Src=" & DatabaseHelpers.Quotes(varServers(VarCtr)) & "And ReportName=" & DatabaseHelpers.Quotes(strReportID), DataHandler.DbName) = False Then
                        k = k + 1
                        ' ReDim Preserve to k leaves an upper bound of k, one slot past the filled
                        ' entries. After the first match k is 1, index 0 holds the server and
                        ' index 1 stays empty. Later loops read only 0 to k - 1.
                        ReDim Preserve VarSrcLocalGroup(k)
                        VarSrcLocalGroup(k - 1) = varServers(VarCtr)
                    End If
                End If
            Next VarCtr
        End If
        'End V2.0

        'V2.0
        If EnumMode = 1 Then
            ' For these five reports in EnumMode 1, each server entry is read as "DOMAIN\SERVER".
            ' The text before the first backslash becomes the domain, and the rest, prefixed with
            ' "\\", becomes the server. "CORP\FS01" yields "CORP" and "\\FS01". An entry without a
            ' backslash leaves both parts empty.
            If strReportID = "Report2" Or strReportID = "Report3" Or strReportID = "Report5" Or strReportID = "Report6" Or strReportID = "Report7" Then
                lCount = 0
                For VarCtr = 0 To UBound(varServers)
                    tmpserver = String.Empty
                    tmpsrc = String.Empty
                    tmpdest = String.Empty
                    If Trim(varServers(VarCtr)) <> "" Then
                        tmpdest = varServers(VarCtr)
                        If InStr(tmpdest, "\") Then
                            tmpserver = Mid(tmpdest, InStr(tmpdest, "\") + 1)
                            tmpserver = "\\" & tmpserver
                            tmpsrc = Mid(tmpdest, 1, InStr(tmpdest, "\") - 1)
                        End If
                        ' The status check uses the rebuilt "\\SERVER" form, which is also the
                        ' form stored in VarServersSelection.
                        If DatabaseHelpers.HasData("Select ReportStatus from tblStatus Where Src=" & DatabaseHelpers.Quotes(tmpserver) & "And ReportName=" & DatabaseHelpers.Quotes(strReportID), DataHandler.DbName) = False Then
                            lCount = lCount + 1
                            ' Both arrays are resized together so a server and its domain keep the
                            ' same index.
                            ReDim Preserve VarServersSelection(lCount)
                            ReDim Preserve VarDomainsSelection(lCount)
                            VarServersSelection(lCount - 1) = tmpserver
                            VarDomainsSelection(lCount - 1) = tmpsrc
                        End If
                    End If
                Next VarCtr
            End If
            'end V2.0
        End If

        'v2.0
        If Not IsNothing(varDomains) And IsArray(varDomains) Then
            ' Domains get the same status filter as servers, filling VarSrc and counting in l.
            For VarCtr = 0 To UBound(varDomains)
                If Trim(varDomains(VarCtr)) <> "" Then
                    If DatabaseHelpers.HasData("Select ReportStatus from tblStatus Where Src=" & DatabaseHelpers.Quotes(varDomains(VarCtr)) & "And ReportName=" & DatabaseHelpers.Quotes(strReportID), DataHandler.DbName) = False Then

                        l = l + 1
                        ReDim Preserve VarSrc(l)
                        VarSrc(l - 1) = varDomains(VarCtr)
                    End If
                End If
            Next VarCtr
        End If
        'end v2.0

        'V2.0
        If k = 0 And l = 0 Then Exit Sub
        'End V2.0

        Dim objInds As Object

        ' Reaching this point means at least one server (k) or domain (l) still lacks a status
        ' row. Each case creates a COM collector by ProgID and binds its members at run time
        ' through Object. It then gives the collector the window handle, the error log path and
        ' the file database name before passing it the filtered lists.
        Select Case strReportID

            ' Trust details are collected only from domains.
            Case "Report1"
                'V3.0
                objInds = CreateObject("NTFSSecurityAuditorRPT.ARKStandardReports")
                With objInds
                    .WndHandle = WndHandle
                    ' GStr_Path is joined to the log file name directly, so it needs to end with a
                    ' path separator.
                    .ErrorLogFileName = Me._dataHandler.GStr_Path & "NTFSSecurityAuditorErrorLog.Log"
                    .DBFileName = DataHandler.DbName()
                    'V2.0
                    If Not IsNothing(varDomains) And IsArray(varDomains) Then
                        .GetTrustDetails(VarSrc)
                    End If
                    'EndV2.0
                End With

                objInds = Nothing

            ' In EnumMode 1, the split server and domain selections go to the AD lookup with
            ' False. Separately, pending domains go to the domain-wide lookup, so both calls can
            ' run in one pass.
            Case "Report2"
                'V3.0
                objInds = CreateObject("NTFSSecurityAuditorRPT.ARKStandardReports")
                With objInds
                    .WndHandle = WndHandle
                    .ErrorLogFileName = Me._dataHandler.GStr_Path & "NTFSSecurityAuditorErrorLog.Log"
                    .DBFileName = DataHandler.DbName()
                    'V2.0
                    If EnumMode = 1 Then
                        If Not IsNothing(varServers) And IsArray(varServers) Then
                            .GetADHostInfo(VarServersSelection, VarDomainsSelection, False)
                        End If
                    End If

                    If Not IsNothing(varDomains) And IsArray(varDomains) Then
                        .GetHostsInfo(VarSrc)
                    End If
                    'End V2.0
                End With

                objInds = Nothing

            Case "Report3"
                'V3.0
                objInds = CreateObject("NTFSSecurityAuditorRPT.ARKStandardReports")
                With objInds
                    .WndHandle = WndHandle
                    .ErrorLogFileName = Me._dataHandler.GStr_Path & "NTFSSecurityAuditorErrorLog.Log"
                    .DBFileName = DataHandler.DbName()

                    'V2.0
                    If EnumMode = 1 Then
                        If Not IsNothing(varServers) And IsArray(varServers) Then
                            .GetADOSType(VarServersSelection, VarDomainsSelection, False)
                        End If
                    End If


                    If Not IsNothing(varDomains) And IsArray(varDomains) Then
                        .GetOSType(VarSrc)
                    End If
                    'End V2.0
                End With
                objInds = Nothing

            ' Domain information has no server form, so only VarSrc is used.
            Case "Report4"
                'V3.0
                objInds = CreateObject("NTFSSecurityAuditorRPT.ARKStandardReports")
                With objInds
                    .WndHandle = WndHandle
                    .ErrorLogFileName = Me._dataHandler.GStr_Path & "NTFSSecurityAuditorErrorLog.Log"
                    .DBFileName = DataHandler.DbName()
                    'V2.0
                    If Not IsNothing(varDomains) And IsArray(varDomains) Then
                        .GetDomainInfo(VarSrc)
                    End If
                End With

                objInds = Nothing

            Case "Report5"
                'V3.0
                objInds = CreateObject("NTFSSecurityAuditorRPT.ARKStandardReports")
                With objInds
                    .WndHandle = WndHandle
                    .ErrorLogFileName = Me._dataHandler.GStr_Path & "NTFSSecurityAuditorErrorLog.Log"
                    .DBFileName = DataHandler.DbName()

                    'V2.0
                    If EnumMode = 1 Then
                        If Not IsNothing(varServers) And IsArray(varServers) Then
                            .GetADApplicationServers(VarServersSelection, VarDomainsSelection, False)

                        End If
                    End If

                    If Not IsNothing(varDomains) And IsArray(varDomains) Then
                        .GetApplicationServers(VarSrc)

                    End If
                End With
                objInds = Nothing

            Case "Report6"
                'V3.0
                objInds = CreateObject("NTFSSecurityAuditorRPT.ARKStandardReports")
                With objInds
                    .WndHandle = WndHandle
                    .ErrorLogFileName = Me._dataHandler.GStr_Path & "NTFSSecurityAuditorErrorLog.Log"
                    .DBFileName = DataHandler.DbName()

                    'V2.0
                    If EnumMode = 1 Then
                        If Not IsNothing(varServers) And IsArray(varServers) Then
                            .GetADServiceInfo(VarServersSelection, VarDomainsSelection, False)
                        End If
                    End If

                    If Not IsNothing(varDomains) And IsArray(varDomains) Then
                        .GetServiceInfo(VarSrc)
                    End If
                    'End V2.0
                End With
                objInds = Nothing

            Case "Report7"
                'V3.0
                objInds = CreateObject("NTFSSecurityAuditorRPT.ARKStandardReports")
                With objInds
                    .WndHandle = WndHandle
                    .ErrorLogFileName = Me._dataHandler.GStr_Path & "NTFSSecurityAuditorErrorLog.Log"
                    .DBFileName = DataHandler.DbName()
                    'V2.0
                    If EnumMode = 1 Then
                        If Not IsNothing(varServers) And IsArray(varServers) Then
                            .GetADAuditStatus(VarServersSelection, VarDomainsSelection, False)
                        End If
                    End If

                    If Not IsNothing(varDomains) And IsArray(varDomains) Then
                        .GetAuditStatus(VarSrc)
                    End If
                End With
                objInds = Nothing

            ' Report8 collects both users and groups. Server lists are passed with False and
            ' domain lists with True as the second argument, the same pattern used by every
            ' UsersGroups, Resources and SystemInfo case below.
            Case "Report8"
                'V3.0
                objInds = CreateObject("ARKRpt70.UsersGroups")
                With objInds
                    .WndHandle = WndHandle
                    .ErrorLogFileName = Me._dataHandler.GStr_Path & "NTFSSecurityAuditorErrorLog.Log"
                    .DBFileName = DataHandler.DbName()
                    ' ReportID is set on the UsersGroups object so that one method, such as
                    ' GetServerUsers, can serve several report IDs.
                    .ReportID = strReportID
                    If Not IsNothing(varServers) And IsArray(varServers) Then
                        .GetServerUsers(VarSrcLocalGroup, False)
                        .GetServerGroups(VarSrcLocalGroup, False)
                    End If
                    If Not IsNothing(varDomains) And IsArray(varDomains) Then
                        .GetServerUsers(VarSrc, True)
                        .GetServerGroups(VarSrc, True)
                    End If
                End With

                objInds = Nothing

            ' Three report IDs share the same user collection calls and differ only in the
            ' ReportID given to the object.
            Case "Report9", "Report11", "Report12"
                'V3.0
                objInds = CreateObject("ARKRpt70.UsersGroups")
                With objInds
                    .WndHandle = WndHandle
                    .ErrorLogFileName = Me._dataHandler.GStr_Path & "NTFSSecurityAuditorErrorLog.Log"
                    .DBFileName = DataHandler.DbName()
                    .ReportID = strReportID
                    If Not IsNothing(varServers) And IsArray(varServers) Then
                        .GetServerUsers(VarSrcLocalGroup, False)
                    End If
                    If Not IsNothing(varDomains) And IsArray(varDomains) Then
                        .GetServerUsers(VarSrc, True)
                    End If
                End With

                objInds = Nothing

            Case "Report13"
                'V3.0
                objInds = CreateObject("ARKRpt70.UsersGroups")
                With objInds
                    .WndHandle = WndHandle
                    .ErrorLogFileName = Me._dataHandler.GStr_Path & "NTFSSecurityAuditorErrorLog.Log"
                    .DBFileName = DataHandler.DbName()
                    .ReportID = strReportID
                    If Not IsNothing(varServers) And IsArray(varServers) Then
                        .GetPasswordSettings(VarSrcLocalGroup, False)
                    End If

                    If Not IsNothing(varDomains) And IsArray(varDomains) Then
                        .GetPasswordSettings(VarSrc, True)
                    End If
                End With

                objInds = Nothing

            Case "Report10"
                'V3.0
                objInds = CreateObject("ARKRpt70.UsersGroups")
                With objInds
                    .WndHandle = WndHandle
                    .ErrorLogFileName = Me._dataHandler.GStr_Path & "NTFSSecurityAuditorErrorLog.Log"
                    .DBFileName = DataHandler.DbName()
                    .ReportID = strReportID
                    If Not IsNothing(varServers) And IsArray(varServers) Then
                        .GetServerGroups(VarSrcLocalGroup, False)
                    End If
                    If Not IsNothing(varDomains) And IsArray(varDomains) Then
                        .GetServerGroups(VarSrc, True)
                    End If
                End With
                objInds = Nothing

            Case "Report15"
                'V3.0
                objInds = CreateObject("ARKRpt70.UsersGroups")
                With objInds
                    .WndHandle = WndHandle
                    .ErrorLogFileName = Me._dataHandler.GStr_Path & "NTFSSecurityAuditorErrorLog.Log"
                    .DBFileName = DataHandler.DbName()
                    .ReportID = strReportID
                    If Not IsNothing(varServers) And IsArray(varServers) Then
                        .GetSplLogonUsers(VarSrcLocalGroup, False)
                    End If
                    If Not IsNothing(varDomains) And IsArray(varDomains) Then
                        .GetSplLogonUsers(VarSrc, True)
                    End If
                End With
                objInds = Nothing

            Case "Report301"
                'V3.0
                objInds = CreateObject("ARKRpt70.UsersGroups")
                With objInds
                    .WndHandle = WndHandle
                    .ErrorLogFileName = Me._dataHandler.GStr_Path & "NTFSSecurityAuditorErrorLog.Log"
                    .DBFileName = DataHandler.DbName()
                    .ReportID = strReportID
                    If Not IsNothing(varServers) And IsArray(varServers) Then
                        .GetLoggedOnUsers(VarSrcLocalGroup, False)
                    End If
                    If Not IsNothing(varDomains) And IsArray(varDomains) Then
                        .GetLoggedOnUsers(VarSrc, True)
                    End If
                End With
                objInds = Nothing

            ' Resources and SystemInfo collectors are not given a ReportID.
            Case "Report302"
                'V3.0
                objInds = CreateObject("NTFSSecurityAuditorRPT.Resources")
                With objInds
                    .WndHandle = WndHandle
                    .ErrorLogFileName = Me._dataHandler.GStr_Path & "NTFSSecurityAuditorErrorLog.Log"
                    .DBFileName = DataHandler.DbName()
                    If Not IsNothing(varServers) And IsArray(varServers) Then
                        .GetPrinters(VarSrcLocalGroup, False)
                    End If
                    If Not IsNothing(varDomains) And IsArray(varDomains) Then
                        .GetPrinters(VarSrc, True)
                    End If
                End With
                objInds = Nothing

            Case "Report303"
                'V3.0
                objInds = CreateObject("NTFSSecurityAuditorRPT.Resources")
                With objInds
                    .WndHandle = WndHandle
                    .ErrorLogFileName = Me._dataHandler.GStr_Path & "NTFSSecurityAuditorErrorLog.Log"
                    .DBFileName = DataHandler.DbName()
                    If Not IsNothing(varServers) And IsArray(varServers) Then
                        .GetDrives(VarSrcLocalGroup, False)
                    End If
                    If Not IsNothing(varDomains) And IsArray(varDomains) Then
                        .GetDrives(VarSrc, True)
                    End If
                End With
                objInds = Nothing

            Case "Report304"
                'V3.0
                objInds = CreateObject("NTFSSecurityAuditorRPT.Resources")
                With objInds
                    .WndHandle = WndHandle
                    .ErrorLogFileName = Me._dataHandler.GStr_Path & "NTFSSecurityAuditorErrorLog.Log"
                    .DBFileName = DataHandler.DbName()
                    If Not IsNothing(varServers) And IsArray(varServers) Then
                        .GetScheduledTasks(VarSrcLocalGroup, False)
                    End If
                    If Not IsNothing(varDomains) And IsArray(varDomains) Then
                        .GetScheduledTasks(VarSrc, True)
                    End If
                End With
                objInds = Nothing

            Case "Report305"
                'V3.0
                objInds = CreateObject("ARKRpt70.SystemInfo")
                With objInds
                    .WndHandle = WndHandle
                    .ErrorLogFileName = Me._dataHandler.GStr_Path & "NTFSSecurityAuditorErrorLog.Log"
                    .DBFileName = DataHandler.DbName()
                    If Not IsNothing(varServers) And IsArray(varServers) Then
                        .GetApplications(VarSrcLocalGroup, False)
                    End If
                    If Not IsNothing(varDomains) And IsArray(varDomains) Then
                        .GetApplications(VarSrc, True)
                    End If
                End With


                objInds = Nothing

            ' Privileges use the UsersGroups object but set no ReportID, unlike the other
            ' UsersGroups cases.
            Case "Report318"
                'V3.0
                objInds = CreateObject("ARKRpt70.UsersGroups")
                'With usergroups object
                With objInds
                    .WndHandle = WndHandle
                    .ErrorLogFileName = Me._dataHandler.GStr_Path & "NTFSSecurityAuditorErrorLog.Log"
                    .DBFileName = DataHandler.DbName()
                    If Not IsNothing(varServers) And IsArray(varServers) Then
                        .GetPrivileges(VarSrcLocalGroup, False)
                    End If
                    If Not IsNothing(varDomains) And IsArray(varDomains) Then
                        .GetPrivileges(VarSrc, True)
                    End If
                End With
                objInds = Nothing


        End Select

        ' After collection, a status row is written for each pending source, so the filter above
        ' skips it next time unless the run is forced. Outside EnumMode 1, servers come from
        ' VarSrcLocalGroup and domains from VarSrc.
        If EnumMode <> 1 Then

            If k > 0 Then
                If strReportID <> "Report114" Then

                    For VarCtr = 0 To k - 1

                        ' The blank check guards against empty entries, and IIf picks the file
                        ' database name or the SQL database name by back end.
                        If Trim(VarSrcLocalGroup(VarCtr)) <> "" Then
                            ' IIf evaluates both arguments, so DbName() and SingleSQLDbName() are
                            ' both called. The file database name is used only when
                            ' BackEndDatabase is MDB.
                            WriteReportStatus(VarSrcLocalGroup(VarCtr), strReportID, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, DataHandler.DbName(), DataHandler.SingleSQLDbName()), Nothing, Nothing)
                        End If
                    Next VarCtr
                End If
            End If

            ' Domains are recorded the same way, with one status row each.
            If l > 0 Then
                'V2.0
                If strReportID <> "Report114" Then

                    For VarCtr = 0 To l - 1

                        If Trim(VarSrc(VarCtr)) <> "" Then
                            WriteReportStatus(VarSrc(VarCtr), strReportID, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, DataHandler.DbName(), DataHandler.SingleSQLDbName()), Nothing, Nothing)
                        End If
                    Next VarCtr
                End If
            End If

        Else

            ' In EnumMode 1, the five split-entry reports record status under the rebuilt
            ' "\\SERVER" names, which is the form their status check looked up.
            If strReportID = "Report2" Or strReportID = "Report3" Or strReportID = "Report5" Or strReportID = "Report6" Or strReportID = "Report7" Then
                If k > 0 Then
                    If strReportID <> "Report114" Then
                        For VarCtr = 0 To k - 1

                            If Trim(VarServersSelection(VarCtr)) <> "" Then
                                WriteReportStatus(VarServersSelection(VarCtr), strReportID, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, DataHandler.DbName(), DataHandler.SingleSQLDbName()), Nothing, Nothing)
                            End If
                        Next VarCtr
                    End If
                End If
            Else
                ' In EnumMode 1, other reports record servers and domains the same way as the path
                ' outside EnumMode 1.
                If k > 0 Then
                    If strReportID <> "Report114" Then
                        For VarCtr = 0 To k - 1

                            If Trim(VarSrcLocalGroup(VarCtr)) <> "" Then
                                WriteReportStatus(VarSrcLocalGroup(VarCtr), strReportID, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, DataHandler.DbName(), DataHandler.SingleSQLDbName()), Nothing, Nothing)
                            End If
                        Next VarCtr
                    End If
                End If


                If l > 0 Then
                    If strReportID <> "Report114" Then
                        For VarCtr = 0 To l - 1
                            If Trim(VarSrc(VarCtr)) <> "" Then
                                WriteReportStatus(VarSrc(VarCtr), strReportID, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, DataHandler.DbName(), DataHandler.SingleSQLDbName()), Nothing, Nothing)
                            End If
                        Next VarCtr
                    End If
                End If
            End If

        End If


        ' Releases the handler reference and the arrays. Calls handed off earlier return before
        ' reaching this point.
        DataHandler = Nothing
        VarSrcLocalGroup = Nothing
        VarSrc = Nothing
        VarServersSelection = Nothing

    End Sub




End Class
