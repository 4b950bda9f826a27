' Builds per-account effective-permission rows for a report and writes them to the security table.
' GetSelectedAccounts loads the chosen accounts from a local MDB file or a per-computer SQL
' database, and GetAccountSid turns an account name into a string SID through LookupAccountName.
' Permission dictionaries are keyed by a SID plus a suffix (ALLOW, DENY, "$AllowNI", "$DenyNI")
' and hold "#"-separated rights. The Store methods combine these entries for each SID and write
' one row per right, or a single "Full control" row. For file-system reports,
' GetUsersSpecificEffectivePermissionFromDictionary_File first merges group permissions into each
' user, then stores the user rows and then the group rows, all against the shared
' AssignedServerName and strSecurityTableName.
Imports System.Text
Imports System.Security.Principal
Imports System.Runtime.InteropServices
Imports NTFSAuditorCommon
Imports Helpers
Partial Public Class BuiltinReports
#Region "Variable Declaration"
#End Region

#Region "Get Selected Accounts"
    ''' <summary>
    ''' Loads the accounts chosen for ReportId, keyed by account name, each with a list holding one
    ''' server name. When BackEndDatabase is MDB, a local file is read (PowerSearch.dat for
    ''' Report255, ARKBR.ark otherwise). When it is SQL, the per-computer database is read. Any
    ''' other value gives an empty dictionary.
    ''' </summary>
    Private Function GetSelectedAccounts() As Dictionary(Of String, List(Of String))
        ' conn and rs are late-bound Objects. Eof, movenext and the field lookups by column name
        ' ("Account Name", "ServerName") are resolved at run time, so a renamed column fails only
        ' when the row is read.
        Dim conn As Object = Nothing
        Dim rs As Object = Nothing
        Dim accounts As New Dictionary(Of String, List(Of String))
        Dim dbPath As String = String.Empty
        Dim strSQL As String
        Dim serverList As List(Of String)
        Dim serverListEx As List(Of String)
        Try
            If ADConnectionManager.BackEndDatabase = modGlobal.DatabaseType.MDB Then
                If ReportId = "Report255" Then
                    dbPath = CurrentPath("PowerSearch.dat")
                Else
                    dbPath = CurrentPath("ARKBR.ark")
                End If
                If mGlob.OpenConnection(conn, dbPath) = True Then
                    ' ReportId is wrapped by mGlob.Quotes before being joined into the WHERE
                    ' clause, so only rows saved for the current report are read.
                    strSQL = "SELECT * FROM  [tblAccountsList] Where [ReportID]=" & mGlob.Quotes(ReportId)
                    If mGlob.OpenRecordSet(rs, strSQL, conn, modGlobal.CursorTypeEnum.adOpenForwardOnly, modGlobal.LockTypeEnum.adLockReadOnly, modGlobal.CursorLocationEnum.adUseServer) = True Then
                        Do While Not rs.Eof
                            ' Only the first row for each account name is kept, so every list
                            ' holds one server. For example, rows (alice, SRV1) and (alice, SRV2)
                            ' give alice → [SRV1], and the second server is dropped.
                            If Not accounts.ContainsKey(CStr(rs("Account Name").value)) Then
                                serverList = New List(Of String)
                                serverList.Add(CStr(rs("ServerName").value))
                                accounts.Add(CStr(rs("Account Name").value), serverList)
                                ' Setting the local to Nothing only releases this variable. The
                                ' dictionary still holds the list that was just added.
                                serverList = Nothing
                            End If
                            rs.movenext()
                        Loop
                    End If
                    ' CloseRecordset runs whether or not OpenRecordSet succeeded, so the helper is
                    ' called with a recordset that may never have opened.
                    mGlob.CloseRecordset(rs, True)
                End If
                ' The connection is closed whether or not OpenConnection returned True.
                mGlob.CloseConnection(conn)
            ElseIf ADConnectionManager.BackEndDatabase = modGlobal.DatabaseType.SQL Then
                ' Both branches build the same name, so the SQL database depends only on the local
                ' computer name and not on ReportId.
                If ReportId = "Report255" Then
                    dbPath = "NTFSSecurityAuditor-" & My.Computer.Name
                Else
                    dbPath = "NTFSSecurityAuditor-" & My.Computer.Name
                End If
                If mGlob.OpenDBConnectionEx(conn, dbPath) = True Then
                    ' In the SQL branch the table name is prefixed with TimeStampName, so which
                    ' accounts table is read depends on that shared value.
                    strSQL = "SELECT * FROM  [" & TimeStampName & "tblAccountsList] Where [ReportID]=" & mGlob.Quotes(ReportId)
                    If mGlob.OpenRecordsetEx(conn, rs, strSQL) = True Then
                        Do While Not rs.Eof
                            If Not accounts.ContainsKey(CStr(rs("Account Name").value)) Then
                                serverListEx = New List(Of String)
                                serverListEx.Add(CStr(rs("ServerName").value))
                                accounts.Add(CStr(rs("Account Name").value), serverListEx)
                                serverListEx = Nothing
                            End If
                            rs.movenext()
                        Loop
                    End If
                    mGlob.CloseRecordsetEx(rs)
                End If
                mGlob.CloseDBConnectionEx(conn)
            End If
        Catch ex As Exception
            ' Errors are only logged. Any accounts added before the failure are still returned, so
            ' callers can get a partial dictionary.
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetSelectedAccounts")
        End Try
        Return accounts
    End Function
#End Region

#Region "Get Assigned Account SID"
    ''' <summary>
    ''' Returns the string form of a SID for username on systemname, or an empty string if both
    ''' lookup attempts fail. A second attempt is made only after the session and registry checks
    ''' further down succeed.
    ''' </summary>
    Public Function GetAccountSid(ByVal username As String, ByVal systemname As String) As String
        Dim status As Boolean
        Dim cbSid As Integer = 0
        Dim cchDomainName As Integer = 0
        Dim peUse As Integer = 0
        Dim pSidBuffer As IntPtr
        Dim pSID As IntPtr
        Dim pEmptySid As IntPtr
        Dim _StrSID As String = String.Empty
        Dim sbDomainName As New StringBuilder
        Dim strSid As String = String.Empty
        Try

            ' This first call passes zero sizes only to learn the buffer sizes it reports back in
            ' cbSid and cchDomainName. Its status is overwritten without being checked.
            status = LookupAccountName(systemname, username, pEmptySid, cbSid, Nothing, cchDomainName, peUse)
            ' The SID buffer is allocated at the exact size reported by the sizing call. It must
            ' be freed on every path, which happens after the conversion attempt.
            pSidBuffer = Marshal.AllocHGlobal(cbSid)
            sbDomainName.EnsureCapacity(cchDomainName)
            ' pSidBuffer is the buffer this call fills and ConvertSidToStringSid then reads as a
            ' SID. Only a True status leads to the string conversion; otherwise strSid stays
            ' empty.
            status = LookupAccountName(systemname, username, pSidBuffer, cbSid, cchDomainName, cchDomainName, peUse)
            If status = True Then
                ' On success, ConvertSidToStringSid hands back a newly allocated string in pSID.
                ' The text is copied into a managed string before that pointer is freed.
                status = ConvertSidToStringSid(pSidBuffer, pSID)
                If status Then
                    strSid = Marshal.PtrToStringAuto(pSID)
                    Marshal.FreeHGlobal(pSID)
                End If
            End If
            ' The buffer is released whether the lookup succeeded or not, before the code decides
            ' whether to retry.
            Marshal.FreeHGlobal(pSidBuffer)
            ' A SID found on the first attempt leaves the Try block at once, which skips the retry
            ' path and goes straight to the return.
            If strSid <> "" Then
                Exit Try
            End If
            If strSid = "" Then
                ' The retry runs only if CheckSessionStatus reports a usable session for
                ' systemname with the current IsInteractive setting, and registry access to the
                ' Uninstall key on that system is allowed.
                status = CheckSessionStatus(systemname, IsInteractive)
                If status = True Then
                    status = New CredentialManager.CredUI().IsRegistryAccessAllowed(systemname, "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall")
                    If status = True Then
                        ' The retry repeats the same two-step size query and fill. cbSid and
                        ' cchDomainName are refreshed by this new sizing call before allocating
                        ' again.
                        status = LookupAccountName(systemname, username, pEmptySid, cbSid, Nothing, cchDomainName, peUse)
                        pSidBuffer = Marshal.AllocHGlobal(cbSid)
                        sbDomainName.EnsureCapacity(cchDomainName)
                        status = LookupAccountName(systemname, username, pSidBuffer, cbSid, cchDomainName, cchDomainName, peUse)
                        If status = True Then
                            status = ConvertSidToStringSid(pSidBuffer, pSID)
                            If status Then
                                strSid = Marshal.PtrToStringAuto(pSID)
                                Marshal.FreeHGlobal(pSID)
                            End If
                        End If
                        Marshal.FreeHGlobal(pSidBuffer)
                    End If
                End If
            End If

        Catch ex As Exception
            ' Err.Number and Err.Description come from the VB Err object set when the exception
            ' was caught. Whatever strSid held at that point is returned.
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetAccountSid")
        End Try
        Return strSid
    End Function

#End Region

#Region "Store Account Specific Effective permissions of a user from dictionary"
    ''' <summary>
    ''' Builds the effective rights for one SID from dict and stores one row per right. The caller's
    ''' success text is passed unchanged as the last argument of every row written.
    ''' </summary>
    Private Sub StoreSpecificEffectivePermissionForUser(ByVal dict As Dictionary(Of String, String), ByRef Sid As String, ByRef ReportName As String, ByRef ReportDate As String, ByRef CurrentReportID As String, ByRef success As String)
        Dim specificpermission() As String
        Dim specificpermissionAllow As String = String.Empty
        Dim specificpermissionDeny As String = String.Empty
        Dim permissionForUser As String = String.Empty
        Dim sbr As New StringBuilder
        Dim specificpermissionAllowNI As String = String.Empty
        Dim specificpermissionDenyNI As String = String.Empty
        Dim allowalldenyNonInerit As String = String.Empty
        Dim finalEffectivePermissionsNonInrit As String
        Dim group As String
        Dim User As String
        Dim sidobject As SecurityIdentifier
        Try
            specificpermissionAllow = String.Empty
            specificpermissionDeny = String.Empty
            permissionForUser = String.Empty
            ' When a key is missing, TryGetValue sets the out variable to Nothing. The
            ' String.Empty set just above therefore does not survive a miss.
            dict.TryGetValue(Sid & ALLOW, specificpermissionAllow)
            dict.TryGetValue(Sid & DENY, specificpermissionDeny)
            dict.TryGetValue(Sid & "$AllowNI", specificpermissionAllowNI)
            dict.TryGetValue(Sid & "$DenyNI", specificpermissionDenyNI)
            ' Each of the four lists has repeats removed before combining, so duplicated rights
            ' from several access entries count once.
            specificpermissionAllow = RemoveRepeatedPermissionsFromString(specificpermissionAllow)
            specificpermissionDeny = RemoveRepeatedPermissionsFromString(specificpermissionDeny)
            specificpermissionAllowNI = RemoveRepeatedPermissionsFromString(specificpermissionAllowNI)
            specificpermissionDenyNI = RemoveRepeatedPermissionsFromString(specificpermissionDenyNI)
            ' The ALLOW and DENY entries are combined first. The result becomes part of the input
            ' to the second combination below.
            InterSectGrouprights(specificpermissionAllow, specificpermissionDeny, permissionForUser)
            ' The first result is appended to the "$AllowNI" rights, so the "$DenyNI" entries are
            ' applied to both sets in the next call. For example, "$AllowNI" = "Delete#" plus a
            ' first result of "Read#" gives "Delete#Read#".
            specificpermissionAllowNI = specificpermissionAllowNI + permissionForUser
            InterSectGrouprights(specificpermissionAllowNI, specificpermissionDenyNI, allowalldenyNonInerit)
            allowalldenyNonInerit = RemoveRepeatedPermissionsFromString(allowalldenyNonInerit)
            ' Starting from an empty string and appending gives a separate copy of the combined
            ' result, which then has repeats removed.
            finalEffectivePermissionsNonInrit = ""
            finalEffectivePermissionsNonInrit = finalEffectivePermissionsNonInrit + allowalldenyNonInerit
            finalEffectivePermissionsNonInrit = RemoveRepeatedPermissionsFromString(finalEffectivePermissionsNonInrit)
            sidobject = New SecurityIdentifier(Sid)
            User = String.Empty
            group = String.Empty
            ' TranslateAccountSid fills User with the account name and group with its account
            ' type. Only the type "User" triggers the extra rights below.
            TranslateAccountSid(sidobject, AssignedServerName, User, group)
            Select Case (group)
                Case "User"
                    If IsMemberOfAdminstrator(User) = True Then
                        ' Users that IsMemberOfAdminstrator reports as administrators also get
                        ' Read Permissions and Change Permissions. The dedupe pass that follows
                        ' removes either right if it was already present.
                        finalEffectivePermissionsNonInrit = finalEffectivePermissionsNonInrit & "Read Permissions#Change Permissions#"
                    End If
            End Select
            finalEffectivePermissionsNonInrit = RemoveRepeatedPermissionsFromString(finalEffectivePermissionsNonInrit)
            ' The lists end with "#", so Split leaves a trailing empty element. For example,
            ' "Read#Write#" gives {"Read", "Write", ""}, and empty elements are skipped when rows
            ' are written.
            specificpermission = Split(finalEffectivePermissionsNonInrit, "#")
            ' An empty list stores one row with a blank permission, so the account still appears.
            ' The full-control check and the loop below then run as well.
            If IsEmptyList(specificpermission) = True Then
                StoreFolderSecuritywithDataBase(strSecurityTableName, AssignedServerName, ReportName, ReportDate, CurrentReportID, User, "", "", "", success)
            End If
            ' IsFullControl collapses the whole list into a single "Full control" row instead of
            ' one row per right.
            If IsFullControl(specificpermission) = True Then
                StoreFolderSecuritywithDataBase(strSecurityTableName, AssignedServerName, ReportName, ReportDate, CurrentReportID, User, "Full control", "", "", success)
            Else
                For i As Integer = 0 To specificpermission.Length - 1
                    If specificpermission(i) <> "" Then
                        StoreFolderSecuritywithDataBase(strSecurityTableName, AssignedServerName, ReportName, ReportDate, CurrentReportID, User, specificpermission(i), "", "", success)
                    End If
                Next
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreSpecificEffectivePermissionForUser")
        End Try
    End Sub
#End Region

#Region "Store Account Specific Effective permissions from dictionary"
    ''' <summary>
    ''' Walks the SIDs in the keys of GroupSpecificPermission, while the rights themselves are read
    ''' from dict. Every row is stored with the fixed text "Explicitly assigned group".
    ''' </summary>
    Private Sub StoreSpecificEffectivePermission(ByVal dict As Dictionary(Of String, String), ByRef GroupSpecificPermission As Dictionary(Of String, String), ByRef ReportName As String, ByRef ReportDate As String, ByRef CurrentReportID As String)
        Dim specificpermission() As String
        Dim specificpermissionAllow As String = String.Empty
        Dim specificpermissionDeny As String = String.Empty
        Dim permissionForUser As String = String.Empty
        Dim specificpermissionAllowNI As String = String.Empty
        Dim specificpermissionDenyNI As String = String.Empty
        Dim allowalldenyNonInerit As String = String.Empty
        Dim finalEffectivePermissionsNonInrit As String
        Dim group As String
        Dim User As String
        Dim sidobject As SecurityIdentifier
        Try
            ' A malformed SID string makes New SecurityIdentifier throw. The Catch below then ends
            ' the whole loop, so SIDs after it are not stored.
            For Each Sid As String In GroupSpecificPermission.Keys
                specificpermissionAllow = String.Empty
                specificpermissionDeny = String.Empty
                permissionForUser = String.Empty
                dict.TryGetValue(Sid & ALLOW, specificpermissionAllow)
                dict.TryGetValue(Sid & DENY, specificpermissionDeny)
                ' The "$AllowNI" and "$DenyNI" variables are not reset at the top of each pass.
                ' TryGetValue overwrites them anyway, with Nothing when the key is absent.
                dict.TryGetValue(Sid & "$AllowNI", specificpermissionAllowNI)
                dict.TryGetValue(Sid & "$DenyNI", specificpermissionDenyNI)
                specificpermissionAllow = RemoveRepeatedPermissionsFromString(specificpermissionAllow)
                specificpermissionDeny = RemoveRepeatedPermissionsFromString(specificpermissionDeny)
                specificpermissionAllowNI = RemoveRepeatedPermissionsFromString(specificpermissionAllowNI)
                specificpermissionDenyNI = RemoveRepeatedPermissionsFromString(specificpermissionDenyNI)
                InterSectGrouprights(specificpermissionAllow, specificpermissionDeny, permissionForUser)
                specificpermissionAllowNI = specificpermissionAllowNI + permissionForUser
                InterSectGrouprights(specificpermissionAllowNI, specificpermissionDenyNI, allowalldenyNonInerit)
                allowalldenyNonInerit = RemoveRepeatedPermissionsFromString(allowalldenyNonInerit)
                finalEffectivePermissionsNonInrit = ""
                finalEffectivePermissionsNonInrit = finalEffectivePermissionsNonInrit + allowalldenyNonInerit
                finalEffectivePermissionsNonInrit = RemoveRepeatedPermissionsFromString(finalEffectivePermissionsNonInrit)
                sidobject = New SecurityIdentifier(Sid)
                User = String.Empty
                group = String.Empty
                TranslateAccountSid(sidobject, AssignedServerName, User, group)
                ' The same administrator rule as in the single-user method applies, so group SIDs
                ' that translate with type "User" can also gain the two extra rights.
                Select Case (group)
                    Case "User"
                        If IsMemberOfAdminstrator(User) = True Then
                            finalEffectivePermissionsNonInrit = finalEffectivePermissionsNonInrit & "Read Permissions#Change Permissions#"
                        End If
                End Select
                finalEffectivePermissionsNonInrit = RemoveRepeatedPermissionsFromString(finalEffectivePermissionsNonInrit)
                specificpermission = Split(finalEffectivePermissionsNonInrit, "#")
                If IsEmptyList(specificpermission) = True Then
                    ' Rows from this method are tagged "Explicitly assigned group", while the
                    ' single-user method uses the text supplied by its caller.
                    StoreFolderSecuritywithDataBase(strSecurityTableName, AssignedServerName, ReportName, ReportDate, CurrentReportID, User, "", "", "", "Explicitly assigned group")
                End If
                If IsFullControl(specificpermission) = True Then
                    StoreFolderSecuritywithDataBase(strSecurityTableName, AssignedServerName, ReportName, ReportDate, CurrentReportID, User, "Full control", "", "", "Explicitly assigned group")
                Else
                    For i As Integer = 0 To specificpermission.Length - 1
                        If specificpermission(i) <> "" Then
                            StoreFolderSecuritywithDataBase(strSecurityTableName, AssignedServerName, ReportName, ReportDate, CurrentReportID, User, specificpermission(i), "", "", "Explicitly assigned group")
                        End If
                    Next
                End If
            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreSpecificEffectivePermission")
        End Try

    End Sub
#End Region
#Region "Get Users Specific Effective Permissions from Dictionary"
    ''' <summary>
    ''' For each user SID in dict, merges permissions from matching groups into ugsDict, records
    ''' which groups contributed, and stores the user's rows. After the users, it stores rows for
    ''' the folder groups and for the well-known groups.
    ''' </summary>
    Private Sub GetUsersSpecificEffectivePermissionFromDictionary_File(ByRef dict As Dictionary(Of String, String), ByRef ugsDict As Dictionary(Of String, String), ByRef useFolderDict As Dictionary(Of String, String), ByRef usefilesDict As Dictionary(Of String, String), ByRef groupFolderDict As Dictionary(Of String, String), ByRef groupFiledict As Dictionary(Of String, String), ByRef ReportName As String, ByRef ReportDate As String, ByVal CurrentReportID As String)
        Dim cuurrentUser As String = String.Empty
        Dim aLphastr As String = String.Empty
        Dim currentSid As String = String.Empty
        Dim currentGroup As String = String.Empty
        Dim groupsid As String = String.Empty
        Dim usergroups As New List(Of String)
        Dim sbr As New StringBuilder
        Try
            ' The two group-storing calls at the end sit outside this check, so group rows are
            ' written even when dict has no users.
            If dict.Count > 0 Then
                For Each Sid As String In dict.Keys
                    ' Nested membership is checked only when useFolderDict has group SIDs. Either
                    ' way, the well-known groups in groupFolderDict are applied through the same
                    ' loop.
                    If useFolderDict.Count > 0 Then
                        For Each gSID As String In useFolderDict.Keys
                            groupsid = String.Empty
                            ' CheckNestedGroupMemberShip decides whether Sid belongs to gSID,
                            ' directly or through nesting. The text it returns in groupsid becomes
                            ' one "Inherited from:" line.
                            If CheckNestedGroupMemberShip(Sid, gSID, groupsid) = True Then
                                usergroups.Add(groupsid)
                                ' The group's entries are merged from usefilesDict into ugsDict
                                ' for this user. All merges must finish before
                                ' StoreSpecificEffectivePermissionForUser_File reads ugsDict
                                ' below.
                                MergeGroupPermissionsIntoUser(gSID, Sid, usefilesDict, ugsDict)
                            End If
                        Next
                        For Each gSID As String In groupFolderDict.Keys
                            ' Authenticated Users (S-1-5-11) is merged only for non-guest accounts
                            ' and is listed as a source.
                            If IsGuestAccount(Sid) = False Then
                                If gSID = "S-1-5-11" Then
                                    usergroups.Add("Authenticated Users")
                                    MergeGroupPermissionsIntoUser(gSID, Sid, groupFiledict, ugsDict)
                                End If
                            End If
                            ' Everyone (S-1-1-0) is merged for every user, guests included, but it
                            ' is not added to the "Inherited from:" list.
                            If gSID = "S-1-1-0" Then
                                MergeGroupPermissionsIntoUser(gSID, Sid, groupFiledict, ugsDict)
                            End If
                        Next
                    Else
                        For Each gSID As String In groupFolderDict.Keys
                            If IsGuestAccount(Sid) = False Then
                                If gSID = "S-1-5-11" Then
                                    usergroups.Add("Authenticated Users")
                                    MergeGroupPermissionsIntoUser(gSID, Sid, groupFiledict, ugsDict)
                                End If
                            End If
                            If gSID = "S-1-1-0" Then
                                MergeGroupPermissionsIntoUser(gSID, Sid, groupFiledict, ugsDict)
                            End If
                        Next
                    End If
                    ' The source text lists one line per group, then "Explicitly assigned". For
                    ' example, groups [Sales, Authenticated Users] give "Inherited from: Sales",
                    ' "Inherited from: Authenticated Users" and "Explicitly assigned" on separate
                    ' lines.
                    For Each group As String In usergroups
                        If sbr.ToString <> "" Then
                            sbr.Append("Inherited from:").Append(Space(1)).Append(group).Append(vbNewLine)
                        Else
                            sbr.Append("Inherited from:").Append(Space(1)).Append(group).Append(vbNewLine)
                        End If
                    Next
                    sbr.Append("Explicitly assigned")
                    ' The built text is passed as the success argument, so it is stored with every
                    ' row for this user.
                    StoreSpecificEffectivePermissionForUser_File(ugsDict, Sid, ReportName, ReportDate, CurrentReportID, sbr.ToString)
                    ' usergroups and sbr are reset for each user, so one user's source text does
                    ' not carry over to the next.
                    usergroups.Clear()
                    sbr.Length = 0
                Next
            End If
            ' User-level group rights from usefilesDict are stored for the SIDs in useFolderDict,
            ' and the well-known group rights for the SIDs in groupFolderDict.
            StoreSpecificEffectivePermission_File(usefilesDict, useFolderDict, ReportName, ReportDate, CurrentReportID)
            StoreSpecificEffectivePermission_File(groupFiledict, groupFolderDict, ReportName, ReportDate, CurrentReportID)

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetUsersSpecificEffectivePermissionFromDictionary_File")
        Finally
            cuurrentUser = Nothing
            aLphastr = Nothing
            currentGroup = Nothing
            currentSid = Nothing
        End Try
    End Sub
#End Region

#Region "Store Account Specific Effective permissions of a user from dictionary : File system"
    ''' <summary>
    ''' The file-system form of the single-user store. It writes through
    ''' StoreFileDirUserGroupEffectivePermissions and, after the administrator append, does not run
    ''' RemoveRepeatedPermissionsFromString again before splitting.
    ''' </summary>
    Private Sub StoreSpecificEffectivePermissionForUser_File(ByVal dict As Dictionary(Of String, String), ByRef Sid As String, ByRef ReportName As String, ByRef ReportDate As String, ByRef CurrentReportID As String, ByRef success As String)
        Dim specificpermission() As String
        Dim specificpermissionAllow As String = String.Empty
        Dim specificpermissionDeny As String = String.Empty
        Dim permissionForUser As String = String.Empty
        Dim sbr As New StringBuilder
        Dim specificpermissionAllowNI As String = String.Empty
        Dim specificpermissionDenyNI As String = String.Empty
        Dim allowalldenyNonInerit As String = String.Empty
        Dim finalEffectivePermissionsNonInrit As String
        Dim group As String
        Dim User As String
        Dim sidobject As SecurityIdentifier
        Try
            specificpermissionAllow = String.Empty
            specificpermissionDeny = String.Empty
            permissionForUser = String.Empty
            dict.TryGetValue(Sid & ALLOW, specificpermissionAllow)
            dict.TryGetValue(Sid & DENY, specificpermissionDeny)
            dict.TryGetValue(Sid & "$AllowNI", specificpermissionAllowNI)
            dict.TryGetValue(Sid & "$DenyNI", specificpermissionDenyNI)
            specificpermissionAllow = RemoveRepeatedPermissionsFromString(specificpermissionAllow)
            specificpermissionDeny = RemoveRepeatedPermissionsFromString(specificpermissionDeny)
            specificpermissionAllowNI = RemoveRepeatedPermissionsFromString(specificpermissionAllowNI)
            specificpermissionDenyNI = RemoveRepeatedPermissionsFromString(specificpermissionDenyNI)
            InterSectGrouprights(specificpermissionAllow, specificpermissionDeny, permissionForUser)
            ' As in the folder version, the combined ALLOW/DENY result is appended to the
            ' "$AllowNI" rights before "$DenyNI" is applied.
            specificpermissionAllowNI = specificpermissionAllowNI + permissionForUser
            InterSectGrouprights(specificpermissionAllowNI, specificpermissionDenyNI, allowalldenyNonInerit)
            allowalldenyNonInerit = RemoveRepeatedPermissionsFromString(allowalldenyNonInerit)
            finalEffectivePermissionsNonInrit = ""
            finalEffectivePermissionsNonInrit = finalEffectivePermissionsNonInrit + allowalldenyNonInerit
            finalEffectivePermissionsNonInrit = RemoveRepeatedPermissionsFromString(finalEffectivePermissionsNonInrit)
            sidobject = New SecurityIdentifier(Sid)
            User = String.Empty
            group = String.Empty
            TranslateAccountSid(sidobject, AssignedServerName, User, group)
            Select Case (group)
                Case "User"
                    If IsMemberOfAdminstrator(User) = True Then
                        finalEffectivePermissionsNonInrit = finalEffectivePermissionsNonInrit & "Read Permissions#Change Permissions#"
                    End If
            End Select
            ' The string is split right after the optional "Read Permissions#Change Permissions#"
            ' append. A right already present is then not collapsed at this step.
            specificpermission = Split(finalEffectivePermissionsNonInrit, "#")
            If IsEmptyList(specificpermission) = True Then
                StoreFileDirUserGroupEffectivePermissions(strSecurityTableName, AssignedServerName, ReportName, ReportDate, CurrentReportID, User, "", "", "", success)
            End If
            ' A full-control list still produces only one row, tagged with the caller's success
            ' text.
            If IsFullControl(specificpermission) = True Then
                StoreFileDirUserGroupEffectivePermissions(strSecurityTableName, AssignedServerName, ReportName, ReportDate, CurrentReportID, User, "Full control", "", "", success)
            Else
                For i As Integer = 0 To specificpermission.Length - 1
                    If specificpermission(i) <> "" Then
                        StoreFileDirUserGroupEffectivePermissions(strSecurityTableName, AssignedServerName, ReportName, ReportDate, CurrentReportID, User, specificpermission(i), "", "", success)
                    End If
                Next
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreSpecficEffectivePermissionForUser_File")
        End Try
    End Sub
#End Region

#Region "Store Account Specific Effective permissions from dictionary : File System"
    ''' <summary>
    ''' The file-system form of the group store. Names come from TranslateAccountSidwithouttype,
    ''' which gives no account type, so no administrator rights are added here.
    ''' </summary>
    Private Sub StoreSpecificEffectivePermission_File(ByVal dict As Dictionary(Of String, String), ByRef GroupSpecificPermission As Dictionary(Of String, String), ByRef ReportName As String, ByRef ReportDate As String, ByRef CurrentReportID As String)
        Dim specificpermission() As String
        Dim specificpermissionAllow As String = String.Empty
        Dim specificpermissionDeny As String = String.Empty
        Dim permissionForUser As String = String.Empty
        Dim sbr As New StringBuilder
        Dim specificpermissionAllowNI As String = String.Empty
        Dim specificpermissionDenyNI As String = String.Empty
        Dim allowalldenyNonInerit As String = String.Empty
        Dim finalEffectivePermissionsNonInrit As String
        Dim User As String
        Dim sidobject As SecurityIdentifier
        Try
            For Each Sid As String In GroupSpecificPermission.Keys
                specificpermissionAllow = String.Empty
                specificpermissionDeny = String.Empty
                permissionForUser = String.Empty
                dict.TryGetValue(Sid & ALLOW, specificpermissionAllow)
                dict.TryGetValue(Sid & DENY, specificpermissionDeny)
                dict.TryGetValue(Sid & "$AllowNI", specificpermissionAllowNI)
                dict.TryGetValue(Sid & "$DenyNI", specificpermissionDenyNI)
                specificpermissionAllow = RemoveRepeatedPermissionsFromString(specificpermissionAllow)
                specificpermissionDeny = RemoveRepeatedPermissionsFromString(specificpermissionDeny)
                specificpermissionAllowNI = RemoveRepeatedPermissionsFromString(specificpermissionAllowNI)
                specificpermissionDenyNI = RemoveRepeatedPermissionsFromString(specificpermissionDenyNI)
                InterSectGrouprights(specificpermissionAllow, specificpermissionDeny, permissionForUser)
                specificpermissionAllowNI = specificpermissionAllowNI + permissionForUser
                InterSectGrouprights(specificpermissionAllowNI, specificpermissionDenyNI, allowalldenyNonInerit)
                allowalldenyNonInerit = RemoveRepeatedPermissionsFromString(allowalldenyNonInerit)
                finalEffectivePermissionsNonInrit = ""
                finalEffectivePermissionsNonInrit = finalEffectivePermissionsNonInrit + allowalldenyNonInerit
                finalEffectivePermissionsNonInrit = RemoveRepeatedPermissionsFromString(finalEffectivePermissionsNonInrit)
                sidobject = New SecurityIdentifier(Sid)
                User = String.Empty
                ' sidobject.Value is the SID re-rendered by SecurityIdentifier. A string that
                ' fails to parse has already thrown on the line above.
                TranslateAccountSidwithouttype(sidobject.Value, AssignedServerName, User)
                specificpermission = Split(finalEffectivePermissionsNonInrit, "#")
                ' An empty list still writes one row with a blank permission, tagged "Explicitly
                ' assigned group".
                If IsEmptyList(specificpermission) = True Then
                    StoreFileDirUserGroupEffectivePermissions(strSecurityTableName, AssignedServerName, ReportName, ReportDate, CurrentReportID, User, "", "", "", "Explicitly assigned group")
                End If
                If IsFullControl(specificpermission) = True Then
                    StoreFileDirUserGroupEffectivePermissions(strSecurityTableName, AssignedServerName, ReportName, ReportDate, CurrentReportID, User, "Full control", "", "", "Explicitly assigned group")
                Else
                    ' Each non-empty right becomes its own row. The trailing empty element from
                    ' Split is skipped.
                    For i As Integer = 0 To specificpermission.Length - 1
                        If specificpermission(i) <> "" Then
                            StoreFileDirUserGroupEffectivePermissions(strSecurityTableName, AssignedServerName, ReportName, ReportDate, CurrentReportID, User, specificpermission(i), "", "", "Explicitly assigned group")
                        End If
                    Next
                End If
            Next
        Catch ex As Exception
            ' Failures are logged under this method's name. Rows already written for earlier SIDs
            ' stay stored.
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreSpecificEffectivePermission_File")
        End Try
    End Sub
#End Region

End Class
