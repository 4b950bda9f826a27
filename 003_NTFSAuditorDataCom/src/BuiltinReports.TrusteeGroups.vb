' Resolves how Windows trustees reach NTFS permissions through group membership, and folds
' group-level allow and deny entries into per-user totals.
' GetSpecificUsersEffectivePermissionFromDictionary walks each user SID and asks the
' nested-membership checks which groups lead to it. For each such group it calls
' AddPermissionToList, which appends that group's entries into the shared trustee dictionary, and
' it then hands the result and an "Inherited from" trail to the store routines.
' GetTrusteeMembershipFromLocalGroup queries a local group through the WinNT ADSI provider and
' descends into nested local or domain groups. The remaining helpers split "holder/name" strings
' and classify account names against AssignedServerName and AssignedDomainName by case-insensitive
' substring tests.
Imports System.IO
Imports NTFSAuditorCommon
Imports System.DirectoryServices
Imports System.Security.Principal
Imports System.Runtime.InteropServices
Imports System.Collections.Generic
Imports System.Text
Partial Public Class BuiltinReports
#If False Then ' repeats: field-backed AssignedServerName/AssignedDomainName in BuiltinReports.vb
    Public Property AssignedServerName As String
    Public Property AssignedDomainName As String
#End If

    ''' <summary>
    ''' Stores the effective permission for NTFS object in access control lists(ACL)
    ''' </summary>
    ''' <param name="dicvals">Dictionary for NTFS ACL</param>
    ''' <param name="dictrustees">Dictionary containing the all trustee for SID</param>
#If False Then ' bkp copy of the effective ACL store; left out: BC30451 'GetOnlyPermissionsDistinct', 'GetEffectivePermission', 'StoreEffectivePermissionAccess' and four more are not declared
    ''' <summary>
    ''' For each trustee key, gathers its four allow and deny strings from dicvals and reduces them
    ''' to distinct effective permissions. It then resolves the account from its SID and writes one
    ''' row per permission, or a single Full control row, to the MDB or SQL store. The SQL path also
    ''' collects group names in mygroups and stores them, joined by semicolons, after the loop.
    ''' </summary>
    Private Sub StoreEffectiveACLbkp(ByVal dicvals As Dictionary(Of String, String), ByRef dictrustees As Dictionary(Of String, String), ByRef strtenantid As String, ByRef strauditid As String, ByRef straducode As String)
        Dim mygroups As New List(Of String)
        Dim strsummaaryarray() As String
        Dim strAllowedPermission As String = String.Empty
        Dim strAllowedPermissionNI As String = String.Empty
        Dim strSummaryAllowedPermission As String = String.Empty
        Dim strSummaryAllowedPermissionNI As String = String.Empty
        Dim strDeniedPermission As String = String.Empty
        Dim strDeniedPermissionNI As String = String.Empty
        Try
            For Each s As String In dictrustees.Keys
                strAllowedPermission = String.Empty
                strDeniedPermission = String.Empty
                strSummaryAllowedPermission = String.Empty
                ' Entries are keyed by the trustee SID plus a suffix, so each SID has up to four
                ' slots: allow, deny and their NI counterparts; TryGetValue leaves the variable
                ' Nothing when a slot is absent.
                dicvals.TryGetValue(s & ALLOW, strAllowedPermission)
                dicvals.TryGetValue(s & DENY, strDeniedPermission)
                dicvals.TryGetValue(s & "$AllowNI", strAllowedPermissionNI)
                dicvals.TryGetValue(s & "$DenyNI", strDeniedPermissionNI)
                strAllowedPermission = GetOnlyPermissionsDistinct(strAllowedPermission)
                strDeniedPermission = GetOnlyPermissionsDistinct(strDeniedPermission)
                strAllowedPermissionNI = GetOnlyPermissionsDistinct(strAllowedPermissionNI)
                strDeniedPermissionNI = GetOnlyPermissionsDistinct(strDeniedPermissionNI)
                ' The ALLOW/DENY pair is resolved first and its result is appended to the NI allow
                ' list, so the second resolution sees both allow sets before the NI deny entries
                ' are applied.
                GetEffectivePermission(strAllowedPermission, strDeniedPermission, strSummaryAllowedPermission)
                strAllowedPermissionNI += strSummaryAllowedPermission
                GetEffectivePermission(strAllowedPermissionNI, strDeniedPermissionNI, strSummaryAllowedPermissionNI)
                strSummaryAllowedPermissionNI = GetOnlyPermissionsDistinct(strSummaryAllowedPermissionNI)
                strSummaryAllowedPermission = ""
                strSummaryAllowedPermission += strSummaryAllowedPermissionNI
                strSummaryAllowedPermission = GetOnlyPermissionsDistinct(strSummaryAllowedPermission)
                Dim objsid As New SecurityIdentifier(s)
                Dim strDomainOrMachineName As String = String.Empty
                Dim strSamAccount As String = String.Empty
                GetSamAccountNameDomainNameFromSID(objsid, AssignedServerName, strDomainOrMachineName, strSamAccount)
                ' Read Permissions and Change Permissions are added only when the value returned
                ' in strSamAccount is "User" and IsMemberOfAdminstrator holds for the resolved
                ' domain-or-machine name; the distinct pass that follows removes any duplicates
                ' this creates.
                If strSamAccount = "User" Then
                    If IsMemberOfAdminstrator(strDomainOrMachineName) = True Then
                        strSummaryAllowedPermission += "Read Permissions#Change Permissions#"
                    End If
                End If
                strSummaryAllowedPermission = GetOnlyPermissionsDistinct(strSummaryAllowedPermission)
                ' Permissions are '#'-separated, so an empty element, such as the one after a
                ' trailing '#', can appear; the per-permission loops below skip it.
                strsummaaryarray = Split(strSummaryAllowedPermission, "#")
                ' MDB and SQL take parallel paths: a row with an empty permission is written first
                ' when IsFullControlForLocalGroupOrUser holds, then a Full control summary is
                ' stored as one row instead of one row per permission; any other backend value
                ' stores nothing.
                If ADConnectionManager.BackEndDatabase = modGlobal.DatabaseType.MDB Then
                    If IsFullControlForLocalGroupOrUser(strsummaaryarray) = True Then
                        StoreEffectivePermissionAccess(strSecurityTableName, AssignedServerName, strtenantid, strauditid, straducode, strDomainOrMachineName, "", "", "", "Explicitly assigned group")
                    End If
                    If IsFullControl(strsummaaryarray) = True Then
                        StoreEffectivePermissionAccess(strSecurityTableName, AssignedServerName, strtenantid, strauditid, straducode, strDomainOrMachineName, "Full control", "", "", "Explicitly assigned group")
                    Else
                        For ik As Integer = 0 To strsummaaryarray.Length - 1
                            If (String.IsNullOrEmpty(strsummaaryarray(ik)) <> True) Then
                                StoreEffectivePermissionAccess(strSecurityTableName, AssignedServerName, strtenantid, strauditid, straducode, strDomainOrMachineName, strsummaaryarray(ik), "", "", "Explicitly assigned group")
                            End If
                        Next
                    End If
                ElseIf ADConnectionManager.BackEndDatabase = modGlobal.DatabaseType.SQL Then
                    If IsFullControlForLocalGroupOrUser(strsummaaryarray) = True Then
                        StoreEffectivePermissionSQL(strSecurityTableName, AssignedServerName, strtenantid, strauditid, straducode, strDomainOrMachineName, "", "", "", "Explicitly assigned group", mygroups)
                    End If
                    If IsFullControl(strsummaaryarray) = True Then
                        StoreEffectivePermissionSQL(strSecurityTableName, AssignedServerName, strtenantid, strauditid, straducode, strDomainOrMachineName, "Full control", "", "", "Explicitly assigned group", mygroups)
                    Else
                        For ik As Integer = 0 To strsummaaryarray.Length - 1
                            If (String.IsNullOrEmpty(strsummaaryarray(ik)) <> True) Then
                                StoreEffectivePermissionSQL(strSecurityTableName, AssignedServerName, strtenantid, strauditid, straducode, strDomainOrMachineName, strsummaaryarray(ik), "", "", "Explicitly assigned group", mygroups)
                            End If
                        Next
                    End If
                End If
            Next
            ' Group names gathered across all trustees are written once, joined with ';', and only
            ' when at least one was collected.
            If (ADConnectionManager.BackEndDatabase = modGlobal.DatabaseType.SQL) Then
                Dim strgroups As String = String.Empty
                If (mygroups.Count > 0) Then
                    strgroups = String.Join(";", mygroups.ToArray)
                    StoreMemberGroups(strSecurityTableName, strgroups)
                End If

            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreEffectivePermission")
        End Try
    End Sub
#End If

    ''' <summary>
    ''' Merges one trustee's four permission slots (ALLOW, "$AllowNI", DENY, "$DenyNI") from
    ''' dictACE, keyed by PathAssigned, into the matching slots of dictInheritACE, keyed by
    ''' GroupName. Each slot is concatenated with what GroupName already held, so repeated calls
    ''' accumulate text rather than replace it.
    ''' </summary>
    Private Sub AddPermissionToList(ByRef PathAssigned As String, ByRef GroupName As String, ByRef dictACE As Dictionary(Of String, String), ByRef dictInheritACE As Dictionary(Of String, String))
        Dim sperms As String = String.Empty
        Dim swrite As New System.Text.StringBuilder
        Dim sdperms As String = String.Empty
        Dim swritedeny As New System.Text.StringBuilder
        Dim allowpermission As String = String.Empty
        Dim denypermission As String = String.Empty
        Try
            ' TryGetValue leaves sperms Nothing when the key is absent, and appending Nothing adds
            ' no text, so a missing entry on either side still creates the target key, possibly
            ' holding an empty string.
            dictACE.TryGetValue(PathAssigned & ALLOW, sperms)
            swrite.Append(sperms)
            dictInheritACE.TryGetValue(GroupName & ALLOW, allowpermission)
            swrite.Append(allowpermission)
            ' The indexer creates or overwrites the GroupName entry, with the PathAssigned text
            ' first and the existing text after it. Example: dictACE holds "Read#" for the trustee
            ' and dictInheritACE holds "Write#" for the group, giving "Read#Write#".
            dictInheritACE(GroupName & ALLOW) = swrite.ToString
            ' Clearing the builder before the next suffix keeps one slot's text from leaking into
            ' the next slot.
            swrite.Length = 0
            allowpermission = ""
            sperms = ""
            dictACE.TryGetValue(PathAssigned & "$AllowNI", sperms)
            swrite.Append(sperms)
            dictInheritACE.TryGetValue(GroupName & "$AllowNI", allowpermission)
            swrite.Append(allowpermission)
            dictInheritACE(GroupName & "$AllowNI") = swrite.ToString
            swrite.Length = 0
            allowpermission = ""
            sperms = ""
            ' Deny slots use their own builder but follow the same read-append-write order as the
            ' allow slots.
            dictACE.TryGetValue(PathAssigned & DENY, sdperms)
            swritedeny.Append(sdperms)
            dictInheritACE.TryGetValue(GroupName & DENY, denypermission)
            swritedeny.Append(denypermission)
            dictInheritACE(GroupName & DENY) = swritedeny.ToString
            swritedeny.Length = 0
            sdperms = ""
            denypermission = ""
            dictACE.TryGetValue(PathAssigned & "$DenyNI", sdperms)
            swritedeny.Append(sdperms)
            dictInheritACE.TryGetValue(GroupName & "$DenyNI", denypermission)
            swritedeny.Append(denypermission)
            dictInheritACE(GroupName & "$DenyNI") = swritedeny.ToString
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "AddPermissionTolist")
        Finally
            swrite = Nothing
            sperms = Nothing
            swritedeny = Nothing
            sdperms = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when StrSamAccount is found inside a group nested in the named local group.
    ''' Along the way, GroupName is extended with the "-&gt;" chain of groups that led to the
    ''' account.
    ''' </summary>
    Private Function GetTrusteeMembershipFromLocalGroup(ByVal strServerName As String, ByVal StrSamAccount As String, ByRef GroupName As String) As Boolean
        Dim directoryEntry As DirectoryEntry
        Dim objmember As Object
        Dim objIsMember As Object
        Dim blnResult As Boolean = False
        Dim StrMemberOfLdap As String
        Dim sPrefix As String = "WinNT://"
        ' With On Error Resume Next, any failing ADSI call continues silently; a failed members
        ' call leaves objmember Nothing, so the loop is skipped and the function returns False.
        On Error Resume Next

        If IsFormattedPathForLDAP(strServerName, AssignedServerName) = False Then
            directoryEntry = New DirectoryEntry(sPrefix & AssignedServerName & "/" & strServerName)
        Else
            directoryEntry = New DirectoryEntry(sPrefix & strServerName)

        End If
        ' The ADSI members method returns an enumerable collection of the group's member objects,
        ' and each one is wrapped in a DirectoryEntry below.
        objmember = directoryEntry.Invoke("members")
        If (objmember IsNot Nothing) Then
            Dim trustee As DirectoryEntry
            Dim MyObject As Object
            For Each MyObject In objmember
                ' The previous member's entry is disposed before the variable is reused; the last
                ' one is disposed after the loop.
                If trustee IsNot Nothing Then trustee.Dispose()
                trustee = New DirectoryEntry(MyObject)
                ' Only members whose schema class is Group are examined; other members are passed
                ' over.
                If trustee.SchemaClassName = "Group" Then
                    StrSamAccount = Trim(StrSamAccount.Replace(sPrefix, ""))
                    StrMemberOfLdap = sPrefix & StrSamAccount
                    StrMemberOfLdap = StrMemberOfLdap.Replace("\", "/")
                    objIsMember = trustee.Invoke("ismember", StrMemberOfLdap)
                    ' A direct hit appends "->" and the nested group's name to GroupName, giving a
                    ' chain such as "Administrators->Helpdesk", and ends the search.
                    If objIsMember = True Then
                        blnResult = True
                        GroupName = String.Concat(GroupName, "->", trustee.Name)
                        Exit For
                    End If
                    Dim strtrusteegroup As String = String.Empty
                    strtrusteegroup = trustee.Path
                    strtrusteegroup = Trim(strtrusteegroup.Replace(sPrefix, ""))
                    ' When the account is not directly in this nested group, the search descends.
                    ' Local groups go through CheckNestedGroupMemberShip; anything else goes
                    ' through GetUserMembershipFromDCgroups, with both names in backslash form.
                    If (IsLocalGroup(strtrusteegroup)) Then
                        If (CheckNestedGroupMemberShip(strtrusteegroup, StrSamAccount, GroupName)) Then
                            blnResult = True
                            Exit For
                        End If
                    Else
                        strtrusteegroup = strtrusteegroup.Replace("/", "\")
                        StrSamAccount = StrSamAccount.Replace("/", "\")
                        blnResult = GetUserMembershipFromDCgroups(strtrusteegroup, StrSamAccount, GroupName)
                        If blnResult Then
                            Exit For
                        End If
                    End If
                End If
            Next
            If trustee IsNot Nothing Then trustee.Dispose()
        End If
        If directoryEntry IsNot Nothing Then directoryEntry.Dispose()
        Return blnResult
    End Function

    ''' <summary>
    ''' Returns in onlyname the text after the first '/', or after the first '\' when there is no
    ''' '/'. Examples: "FS01/Admins" gives "Admins", "DOM\Users" gives "Users", "Users" gives
    ''' "Users", and an empty input gives an empty string.
    ''' </summary>
    Public Sub GetGroupName(ByRef groupname As String, ByRef onlyname As String)
        Dim strline As String = String.Empty : Dim strtailname As String : Dim firstdelimeter As String = "/" : Dim seconddelimeter As String = "\" _
                : Dim index As Integer = 0
        Dim secondIndex As Integer = 0
        Try
            onlyname = String.Empty
            strline = groupname

            strtailname = onlyname
            If (strline <> "") Then

                ' InStr returns 0 when the separator is absent, and Mid from position 1 then
                ' yields the whole string; the comparison with the original detects exactly that
                ' case.
                index = InStr(1, strline, firstdelimeter, CompareMethod.Text)
                strtailname = Mid(strline, index + 1)
                If (String.Compare(strtailname, groupname) = 0) Then
                    strtailname = String.Empty
                    secondIndex = InStr(1, strline, seconddelimeter, CompareMethod.Text)
                    ' With neither separator, secondIndex is also 0 and the whole input is
                    ' returned.
                    strtailname = Mid(strline, secondIndex + 1)
                    onlyname = strtailname
                Else
                    onlyname = strtailname
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetGroupName")
        End Try
    End Sub

    ''' <summary>
    ''' Returns in onlyname the text before the first '/', or before the first '\' when there is no
    ''' '/', and otherwise the whole input; "FS01/Admins" gives "FS01" and "DOM\Users" gives "DOM".
    ''' </summary>
    Public Sub GetGroupHolder(ByRef groupname As String, ByRef onlyname As String)
        Dim strline As String = String.Empty : Dim strtailname As String : Dim firstdelimeter As String = "/" : Dim seconddelimeter As String = "\" _
                : Dim index As Integer = 0
        Dim secondIndex As Integer = 0
        Try
            onlyname = String.Empty
            strline = groupname

            strtailname = onlyname
            If (strline <> "") Then
                If (strline.Contains("/") = True Or strline.Contains("\") = True) Then
                    index = InStr(1, strline, firstdelimeter, CompareMethod.Text)
                    ' '/' takes precedence, so "DOM\a/b" gives "DOM\a". Exit Sub returns at once,
                    ' so the empty-result fallback below does not run on this path, and "/x"
                    ' yields an empty string.
                    If (index <> 0) Then
                        strtailname = Mid(strline, 1, index - 1)
                        onlyname = strtailname
                        Exit Sub
                    End If
                    If (index = 0) Then
                        strtailname = String.Empty
                        secondIndex = InStr(1, strline, seconddelimeter, CompareMethod.Text)
                        strtailname = Mid(strline, 1, secondIndex - 1)
                        onlyname = strtailname
                    End If
                Else
                    onlyname = groupname
                End If
            End If
            ' Reached by the backslash and no-separator paths; for example "\x" gives an empty
            ' prefix here, which is replaced by the full input.
            If (onlyname = "") Then
                onlyname = groupname
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetGroupHolder")
        End Try

    End Sub

#If False Then ' repeat: fuller IsFormattedPath in BuiltinReports.DirectoryMembership.vb
    Private Function IsFormattedPath(ByRef strName As String, ByRef strtrusteeName As String) As Boolean
        Dim blnResult As Boolean = False
        Dim strUpperName As String = String.Empty
        Dim strUpperPart As String = String.Empty
        Try
            strUpperName = strName
            strUpperPart = strtrusteeName
            strUpperName = strUpperName.ToUpper
            strUpperPart = strUpperPart.ToUpper
            If strUpperName.Contains(strUpperPart) = True Then
                blnResult = True
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsFormattedPath")
        Finally
            strUpperPart = Nothing
            strUpperName = Nothing
        End Try
        Return blnResult
    End Function
#End If

    ''' <summary>
    ''' Classifies an account name as local, case-insensitively. A name containing
    ''' AssignedDomainName returns False even if it also contains the server name; otherwise
    ''' "BUILTIN" or AssignedServerName anywhere in it returns True, and anything else returns
    ''' False. With domain "CORP" and server "FS01", "BUILTIN\Users" and "FS01\Backup" are local and
    ''' "CORP\Staff" is not.
    ''' </summary>
    Public Function IsLocalGroupWithoutChange(ByRef strGroupName As String) As Boolean
        Dim strdomain As String
        Dim blnResult As Boolean = False
        Dim straccount, strArg, strgroup As String
        straccount = String.Empty
        strdomain = String.Empty
        strgroup = String.Empty
        strArg = String.Empty
        Try
            straccount = strGroupName
            straccount = straccount.ToUpper
            strdomain = AssignedDomainName
            strdomain = strdomain.ToUpper
            strgroup = AssignedServerName
            strgroup = strgroup.ToUpper
            If straccount.Contains(strdomain) Then
                blnResult = False
            ElseIf straccount.Contains("BUILTIN") Then
                blnResult = True
            ElseIf straccount.Contains(strgroup) Then
                blnResult = True
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsLocalGroupWithOutChange")
        Finally
            straccount = Nothing
            strgroup = Nothing
            strdomain = Nothing
        End Try


        Return blnResult
    End Function

    ''' <summary>
    ''' Uses the same ordering as IsLocalGroupWithoutChange but without the BUILTIN case: the domain
    ''' name wins, then a match on AssignedServerName returns True. With domain "CORP" and server
    ''' "FS01", "FS01\svc" is local, while "CORP\svc" and "BUILTIN\Users" are not.
    ''' </summary>
    Public Function IsLocalMachineUserWithoutChange(ByRef strUserName As String) As Boolean
        Dim strdomain As String
        Dim strgroup, strarg As String
        Dim blnResult As Boolean = False
        Dim straccount As String = String.Empty
        strdomain = String.Empty
        strgroup = String.Empty
        strarg = String.Empty
        Try
            straccount = strUserName
            straccount = straccount.ToUpper
            strdomain = AssignedDomainName
            strdomain = strdomain.ToUpper
            strgroup = AssignedServerName
            strgroup = strgroup.ToUpper
            If straccount.Contains(strdomain) = True Then
                blnResult = False
            ElseIf straccount.Contains(strgroup) Then
                blnResult = True
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsLocalMachineUserWithoutChange")
        Finally
            straccount = Nothing
            strdomain = Nothing
            strgroup = Nothing
        End Try
        Return blnResult
    End Function

    ''' <summary>
    ''' Case-insensitive substring test of strServerName inside strName;
    ''' GetTrusteeMembershipFromLocalGroup uses it to decide whether a group name already carries
    ''' the server. Example: "fs01/Admins" contains "FS01", so the result is True.
    ''' </summary>
    Private Function IsFormattedPathForLDAP(ByRef strName As String, ByRef strServerName As String) As Boolean
        Dim blnResult As Boolean = False
        Dim strUpperName As String = String.Empty
        Dim strUpperPart As String = String.Empty

        Try
            strUpperName = strName
            strUpperPart = strServerName
            strUpperName = strUpperName.ToUpper
            strUpperPart = strUpperPart.ToUpper
            If strUpperName.Contains(strUpperPart) = True Then
                blnResult = True
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsFormattedPathForLDAP")
        Finally
            strUpperPart = Nothing
            strUpperName = Nothing
        End Try
        Return blnResult
    End Function

    ''' <summary>
    ''' Performs the same case-insensitive containment test as IsFormattedPathForLDAP.
    ''' </summary>
    Private Function IsFormattedPathForDC(ByRef strName As String, ByRef strServerName As String) As Boolean
        Dim blnResult As Boolean = False
        Dim strUpperName As String = String.Empty
        Dim strUpperPart As String = String.Empty

        Try
            strUpperName = strName
            strUpperPart = strServerName
            strUpperName = strUpperName.ToUpper
            strUpperPart = strUpperPart.ToUpper
            If strUpperName.Contains(strUpperPart) = True Then
                blnResult = True
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsFormattedPathForDC")
        Finally
            strUpperPart = Nothing
            strUpperName = Nothing
        End Try
        Return blnResult
    End Function

#If False Then ' repeat: fuller FilterOnlyGroupsFromGivenGroup in BuiltinReports.DomainGroupMembership.vb
    ''' <summary>
    ''' Searches depth-first through the groups nested in strPath for one that contains
    ''' StrSamAccount, adding "-&gt;" segments to groupnames along the way. arrgroups records every
    ''' visited path, so a cycle is logged and abandoned rather than followed again.
    ''' </summary>
    Private Function FilterOnlyGroupsFromGivenGroup(ByVal strPath As String, ByVal StrSamAccount As String, ByRef groupnames As String, ByRef arrgroups As List(Of String)) As Boolean
        Dim intGroupType As Integer
        Dim blnResult As Boolean = False
        Dim de As DirectoryEntry
        Dim sch As DirectorySearcher
        Dim memGrp As String = String.Empty
        Dim individualgroup As String = String.Empty
        Try
            Dim groupResult As SearchResult
            If arrgroups.Contains(strPath) = False Then
                arrgroups.Add(strPath)
            Else
                mGlob.WriteToLog(0, "Looping detected in path:" & Space(1) & groupnames & Space(1) & "while traversing group membership for" & Space(1) & StrSamAccount, "Built-in Reports", "FilterOnlyGroupsFromGivenGroup")
                Return blnResult
            End If
            ' When blnCollectionCancelled is True no search is made and the result is False.
            If blnCollectionCancelled = False Then
                ' Without blnHasRights, strDomainUserName and strDomainPassword are passed as user name and password.
                If (blnHasRights = True) Then
                    de = New DirectoryEntry(strPath)
                Else
                    de = New DirectoryEntry(strPath, strDomainUserName, strDomainPassword)
                End If
                sch = New DirectorySearcher(de, "(&(objectClass=group))")
                sch.CacheResults = False
                sch.PageSize = 999
                sch.SizeLimit = 0
                ' Base scope with an attribute-scoped query on "member" returns the objects listed
                ' in this group's member attribute rather than a subtree. SizeLimit 0 sets no
                ' client limit, and a page size of 999 lets large groups be read in pages.
                sch.SearchScope = SearchScope.Base
                sch.AttributeScopeQuery = "member" 'This will only enumerate the groups and not users in the groups.

                For Each groupResult In sch.FindAll
                    individualgroup = ""
                    GetGroupTypeFromPath(groupResult.Path, intGroupType)
                    ' For groups that are not local, direct membership is tested first and then
                    ' the search recurses. If neither finds the account, the segment added for
                    ' this group is removed, so groupnames shows only the successful chain.
                    If intGroupType <> GroupType.LocalGroup Then

                        blnResult = IsUserMemberOfGroup(groupResult.Path, StrSamAccount, individualgroup)
                        If Not individualgroup = "" Then
                            groupnames = groupnames + "->" + individualgroup
                        End If
                        If blnResult Then
                            Exit For
                        End If
                        blnResult = FilterOnlyGroupsFromGivenGroup(groupResult.Path, StrSamAccount, groupnames, arrgroups)
                        If blnResult Then
                            Exit For
                        End If
                        If Not individualgroup = "" Then
                            groupnames = groupnames.Replace("->" + individualgroup, "")
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "FilterOnlyGroupsFromGivenGroup")
        Finally
            de = Nothing
            sch = Nothing
        End Try
        Return blnResult
    End Function
#End If

    ''' <summary>
    ''' For every SID key in dicvals, folds in permissions from the groups that reach it and then
    ''' stores that user's result; afterwards it stores the group results for both group
    ''' dictionaries. dictrustees is both the accumulator and what StoreEffectivePermissionForUser
    ''' reads, so each merge for a SID finishes before that SID is stored.
    ''' </summary>
    Private Sub GetSpecificUsersEffectivePermissionFromDictionary(ByRef dicvals As Dictionary(Of String, String), ByRef dictrustees As Dictionary(Of String, String), ByRef dictusersingroup As Dictionary(Of String, String), ByRef dictinheritacls As Dictionary(Of String, String), ByRef dictgrousersingroup As Dictionary(Of String, String), ByRef dictinheritaclGU As Dictionary(Of String, String), ByRef sgroups As String, ByRef sattrib As String, ByVal strtenantid As String, ByVal strauditid As String, ByVal straducode As String)

        Dim spermfrominherit As String = String.Empty
        Dim spermfrominheritAllUser As String = String.Empty
        Dim SresultantPath As String = String.Empty
        Dim speraccestrustee As String = String.Empty
        Dim userpath As New List(Of String)
        Dim dicpath As New List(Of String)
        Dim swrite As New System.Text.StringBuilder
        Dim sbasepath As String = String.Empty
        Dim sid As String
        Dim sTrusteeSid As String
        Try
            If dicvals.Count > 0 Then
                For Each sid In dicvals.Keys
                    ' The nested-group check runs only when dictusersingroup has entries; both
                    ' branches then apply the same well-known-group handling from
                    ' dictgrousersingroup.
                    If dictusersingroup.Count > 0 Then
                        For Each sTrusteeSid In dictusersingroup.Keys
                            sbasepath = String.Empty
                            ' sbasepath is reset for each pair, so the path returned by
                            ' CheckNestedGroupMemberShip describes only this trustee. On success
                            ' the path is kept for the "Inherited from" lines, and the trustee's
                            ' entries in dictinheritacls are appended under sid in dictrustees.
                            If CheckNestedGroupMemberShip(sid, sTrusteeSid, sbasepath) = True Then
                                userpath.Add(sbasepath)
                                AddPermissionToList(sTrusteeSid, sid, dictinheritacls, dictrustees)
                            End If
                        Next
                        For Each sGroupSid As String In dictgrousersingroup.Keys
                            If IsGuestAccount(sid) = False Then
                                ' S-1-5-11 is the well-known Authenticated Users SID; it is merged
                                ' only for non-guest accounts and is also named in the path list.
                                If sGroupSid = "S-1-5-11" Then
                                    userpath.Add("Authenticated Users")
                                    AddPermissionToList(sGroupSid, sid, dictinheritaclGU, dictrustees)
                                End If
                            End If
                            ' S-1-1-0 is the well-known Everyone SID; its entries are merged for
                            ' every user, guest accounts included, but no path line is added for
                            ' it.
                            If sGroupSid = "S-1-1-0" Then
                                AddPermissionToList(sGroupSid, sid, dictinheritaclGU, dictrustees)
                            End If
                        Next
                    Else
                        For Each sGroupSid As String In dictgrousersingroup.Keys
                            If IsGuestAccount(sid) = False Then
                                If sGroupSid = "S-1-5-11" Then
                                    userpath.Add("Authenticated Users")
                                    AddPermissionToList(sGroupSid, sid, dictinheritaclGU, dictrustees)
                                End If
                            End If
                            If sGroupSid = "S-1-1-0" Then
                                AddPermissionToList(sGroupSid, sid, dictinheritaclGU, dictrustees)
                            End If
                        Next
                    End If


                    ' Builds one "Inherited from: <path>" line per recorded path, followed by the
                    ' "Explicitly assigned" marker. With one path of Authenticated Users, the text
                    ' is "Inherited from: Authenticated Users", a line break, then "Explicitly
                    ' assigned"; both branches of the test append identical text.
                    For Each pth As String In userpath
                        If swrite.ToString <> "" Then
                            swrite.Append("Inherited from:").Append(Space(1)).Append(pth).Append(ControlChars.NewLine)
                        Else
                            swrite.Append("Inherited from:").Append(Space(1)).Append(pth).Append(ControlChars.NewLine)
                        End If
                    Next
                    swrite.Append("Explicitly assigned")
                    StoreEffectivePermissionForUser(dictrustees, sid, sgroups, sattrib, strtenantid, swrite.ToString)
                    ' The path list and builder are emptied so the next SID starts fresh, while
                    ' dictrustees keeps the entries merged so far.
                    userpath.Clear()
                    swrite.Length = 0
                Next
            End If
            ' Group-level results are stored after the user loop, and these calls run even when
            ' dicvals is empty.
            StoreGroupEffectivePermissions(dictinheritacls, dictusersingroup, sgroups, sattrib, strtenantid)
            StoreGroupEffectivePermissions(dictinheritaclGU, dictgrousersingroup, sgroups, sattrib, strtenantid)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetSpecificUsersEffectivePermissionFromDictionary")
        Finally
            spermfrominherit = Nothing
            spermfrominheritAllUser = Nothing
            SresultantPath = Nothing
            speraccestrustee = Nothing
        End Try

    End Sub
End Class
