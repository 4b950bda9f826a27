' Collects group membership for audit reports from two sources: Windows network APIs on a
' workstation or server, and Active Directory through the assigned domain controller. The local
' lookups call NetUserGetLocalGroups or NetLocalGroupGetMembers and retry once after a failure.
' For access denied, the retry happens only after a session check and a registry-access probe both
' succeed. They then walk the API buffer one struct at a time and free it. The directory lookups
' bind with the process's own credentials when blnHasRights is set, else with strDomainUserName
' and strDomainPassword, and FilterOnlyGroupsFromGivenGroup walks nested groups recursively to
' find a path to a named group. Every method catches its exceptions, logs them through
' mGlob.WriteToLog and returns whatever result it has built so far.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports NTFSAuditorDataCom.ComplianceStatus
Imports System.DirectoryServices
Imports NTFSAuditorCommon


Partial Public Class BuiltinReports

    Dim g_DCUsername As String
    Dim g_DCPassword As String
    ''' <summary>
    ''' When True, both DC membership methods and FilterOnlyGroupsFromGivenGroup skip their
    ''' directory queries and return an empty list or False.
    ''' </summary>
    Dim blnPermisForDc As Boolean
    ''' <summary>
    ''' Only tested for Nothing here: together with non-interactive mode and no rights, it makes the
    ''' DC lookups log an access failure and return an empty list.
    ''' </summary>
    Dim DCConnectionManager As NTFSAuditorCommon.ConnectionManager
    Dim blnUseCurrentDCCredentials As Boolean

    ''' <summary>
    ''' To Get the Builtin Group membership form Workstations 
    ''' </summary>
    ''' <param name="strServerName"></param>
    ''' <param name="strUserName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetBultinGroupMembers(ByVal strServername As String, ByVal strUserName As String) As List(Of String)

        ' Returns the local groups strUserName belongs to on strServername, without duplicates and
        ' in the order the API reports them. When every call fails, the list is empty; when
        ' marshalling throws part way, it holds the groups read so far.
        Dim lRet As Integer
        Dim nBuffPtr As IntPtr
        Dim iEntriesRead As Integer
        Dim iTotalEntries As Integer
        Dim lghoIterator As LOCALGROUP_USERS_INFO_0
        Dim ptrIterator As IntPtr
        Dim NextStructureOffset As Integer
        Dim i, intLoopEnder As Integer
        Dim structLocalgroupusersinfo0out As LOCALGROUP_USERS_INFO_0
        nBuffPtr = Nothing
        Dim CheckRemoteRegistryService As Boolean = False
        Dim lstBulitingroupMembership As New List(Of String)
        ' The offset starts at zero and grows by one struct size per entry; it is shared by both
        ' branches below because only one of them runs.
        NextStructureOffset = 0
        Try
            ' Flag 1 (LG_INCLUDE_INDIRECT) also returns groups the user belongs to through other
            ' groups. -1 (MAX_PREFERRED_LENGTH) lets the API allocate enough for every group in one call.
            lRet = NetUserGetLocalGroups(strServername, strUserName, 0, 1, nBuffPtr, -1, iEntriesRead, iTotalEntries)
            ' 5 is the Win32 access-denied code. Only that code takes the session and registry
            ' check path; every other non-zero code gets one plain retry.
            If lRet = 5 Then
                'Even Admin will not have right over the Builtin Noculpable groupmembership
                'So We enable registry sevice and remore registry and read the membership
                Dim blnIsServiceRunning As Boolean
                Dim RegAdvapi32_Accessible As Boolean
                ' The retry below runs only if CheckSessionStatus and then IsRegistryAccessAllowed
                ' both return True; otherwise lRet stays 5 and the empty list is returned.
                blnIsServiceRunning = CheckSessionStatus(strServername, IsInteractive)
                If blnIsServiceRunning Then
                    RegAdvapi32_Accessible = New CredentialManager.CredUI().IsRegistryAccessAllowed(strServername, "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall")
                    If RegAdvapi32_Accessible Then
                        lRet = NetUserGetLocalGroups(strServername, strUserName, 0, 1, nBuffPtr, -1, iEntriesRead, iTotalEntries) 'Second attempt to get group membership.
                        If lRet = 0 Then
                            ' With zero entries intLoopEnder is -1, so the loop body never runs
                            ' and the list stays empty.
                            intLoopEnder = iEntriesRead - 1
                            For i = 0 To intLoopEnder
                                ' Entries lie back to back in the API buffer, so entry i is read
                                ' at base + i × struct size; for example, with a struct size of 8
                                ' the third entry is read at offset 16.
                                ptrIterator = New System.IntPtr(nBuffPtr.ToInt64 + NextStructureOffset)
                                lghoIterator = Marshal.PtrToStructure(ptrIterator, GetType(LOCALGROUP_USERS_INFO_0))
                                structLocalgroupusersinfo0out = lghoIterator
                                NextStructureOffset = NextStructureOffset + Marshal.SizeOf(GetType(LOCALGROUP_USERS_INFO_0))
                                ' The same group name is added only once, even if the API reports
                                ' it twice through indirect membership.
                                If (Not lstBulitingroupMembership.Contains(structLocalgroupusersinfo0out.GroupName)) Then
                                    lstBulitingroupMembership.Add(structLocalgroupusersinfo0out.GroupName)
                                End If
                            Next
                            ' The buffer is allocated by the API, so it has to be released with
                            ' NetApiBufferFree rather than left to the garbage collector.
                            NetApiBufferFree(nBuffPtr)
                        End If
                    End If
                End If
            Else
                If lRet <> 0 Then
                    ' Any buffer from the failed first call is freed before the retry overwrites
                    ' nBuffPtr, so that allocation is not lost.
                    If nBuffPtr <> IntPtr.Zero Then NetApiBufferFree(nBuffPtr)
                    lRet = NetUserGetLocalGroups(strServername, strUserName, 0, 1, nBuffPtr, -1, iEntriesRead, iTotalEntries)
                End If
                If lRet = 0 Then
                    intLoopEnder = iEntriesRead - 1
                    For i = 0 To intLoopEnder
                        ptrIterator = New System.IntPtr(nBuffPtr.ToInt64 + NextStructureOffset)
                        lghoIterator = Marshal.PtrToStructure(ptrIterator, GetType(LOCALGROUP_USERS_INFO_0))
                        structLocalgroupusersinfo0out = lghoIterator
                        NextStructureOffset = NextStructureOffset + Marshal.SizeOf(GetType(LOCALGROUP_USERS_INFO_0))
                        If (Not lstBulitingroupMembership.Contains(structLocalgroupusersinfo0out.GroupName)) Then
                            lstBulitingroupMembership.Add(structLocalgroupusersinfo0out.GroupName)
                        End If
                    Next
                    NetApiBufferFree(nBuffPtr)
                End If
            End If
        Catch ex As Exception
            ' The VB runtime fills Err from the caught exception, so its number and description
            ' are what get logged.
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "CheckBultinGroupMembership")
        End Try
        Return lstBulitingroupMembership
    End Function
    ''' <summary>
    ''' Function to get the Group Membership of the User from Domain Controller
    ''' </summary>
    ''' <param name="userpath">Path for the User whose Group membership to be obtained</param>
    ''' <returns>List of String containing Group membership</returns>
    ''' <remarks></remarks>
    Public Function GetMembershipForUserFromDC(ByVal userpath As String) As List(Of String)
        ' Resolves userpath to a directory path, reads its memberof values and returns one entry
        ' per group: the bound group's Name when it resolves, otherwise the raw distinguished
        ' name.
        Dim intTokenType As Integer
        Dim path As String = String.Empty
        Dim blnfirst As Boolean = False
        Dim strObjpath As String = String.Empty
        Dim user_sid As Int32 = 0
        Dim matchedcount As Integer = 0
        Dim str_Properties() As String
        Dim lstUserMemberOf As New List(Of String)
        Dim objSearch As DirectorySearcher
        Dim DirEntry As DirectoryEntry
        Try
            'Path should be DC path
            If DCConnectionManager Is Nothing AndAlso IsInteractive = "N" AndAlso blnHasRights = False Then
                ' Reached only when there is no connection manager, the run is non-interactive
                ' ("N") and blnHasRights is False; the directory is not contacted and an empty
                ' list is returned.
                mGlob.WriteToLog(5, "Unable to access domain controller with current credentials", "Built-in Reports", "GetUserMembershipForUserFromDC")
            Else
                If blnPermisForDc = False Then
                    ' GetUserPathInDomainController fills path; if it comes back empty, the lookup
                    ' is skipped and the empty list is returned.
                    GetUserPathInDomainController(userpath, path)
                    If Not String.IsNullOrEmpty(path) Then
                        GetUserTokenFormPath(path, user_sid)
                        If Not (intTokenType = 2) Then
                            If blnHasRights = True Then
                                ' With rights, the entry binds as the current process; otherwise
                                ' the stored domain user name and password are used, and the same
                                ' choice is repeated for every group bound below.
                                DirEntry = New DirectoryEntry(path)
                            Else
                                DirEntry = New DirectoryEntry(path, strDomainUserName, strDomainPassword)
                            End If
                            str_Properties = New String() {"samaccountname", "memberof"}
                            ' The filter matches any object class under the searcher's default
                            ' subtree scope, and only samaccountname and memberof are loaded for
                            ' each result.
                            objSearch = New DirectorySearcher(DirEntry, "(objectclass=*)", str_Properties)
                            ' Using disposes the result collection even if resolving a group
                            ' throws.
                            Using objSearchResults As SearchResultCollection = objSearch.FindAll
                            For Each objSearchresult As SearchResult In objSearchResults
                                ' memberof holds the distinguished names of the groups the object
                                ' belongs to directly, so nested membership is not expanded here.
                                For Each objMemberOf As String In objSearchresult.Properties("memberof")
                                    Dim objGroupDirEntry As New DirectoryEntry
                                    If blnHasRights = True Then
                                        ' Each group DN is bound through AssignedDomainController
                                        ' so that its Name can be read.
                                        objGroupDirEntry = New DirectoryEntry("LDAP://" & AssignedDomainController & "/" & objMemberOf)
                                    Else
                                        objGroupDirEntry = New DirectoryEntry("LDAP://" & AssignedDomainController & "/" & objMemberOf, strDomainUserName, strDomainPassword)
                                    End If
                                    ' A successful bind with a new Name adds that Name; otherwise
                                    ' the raw DN is added. So two groups both named CN=Sales in
                                    ' different containers give "CN=Sales" for the first and the
                                    ' full DN for the second.
                                    If CheckBinding(objGroupDirEntry) AndAlso Not lstUserMemberOf.Contains(objGroupDirEntry.Name) Then
                                        lstUserMemberOf.Add(objGroupDirEntry.Name)
                                    Else
                                        If Not lstUserMemberOf.Contains(objMemberOf) Then
                                            lstUserMemberOf.Add(objMemberOf)
                                        End If
                                    End If
                                    ' Each group entry is disposed inside the loop so that
                                    ' bindings do not pile up over a long memberof list.
                                    objGroupDirEntry.Dispose()
                                Next
                            Next
                            End Using
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetMembershipForUserFromDC")
        Finally
            ' The Finally disposes the searcher and the root entry even when the search throws.
            If objSearch IsNot Nothing Then objSearch.Dispose()
            If DirEntry IsNot Nothing Then DirEntry.Dispose()
            objSearch = Nothing
            DirEntry = Nothing
        End Try
        Return lstUserMemberOf
    End Function
    ''' <summary>
    ''' To Check whether this is the valid binding of DirectoryEntry
    ''' </summary>
    ''' <param name="ObjDirEntry">Directory Entry to be validated</param>
    ''' <returns>True / False</returns>
    ''' <remarks></remarks>
    Public Function CheckBinding(ByRef ObjDirEntry As DirectoryEntry) As Boolean
        ' Reading Name makes DirectoryEntry bind to the directory, so a bad path or rejected
        ' credentials surface here as an exception. An exception or an empty Name both give False.
        Dim blnChk As Boolean = False
        Try
            If Not String.IsNullOrEmpty(ObjDirEntry.Name) Then
                blnChk = True
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "CheckBinding")
            blnChk = False
        End Try
        Return blnChk
    End Function
    ''' <summary>
    ''' Function to get the Group Membership of the Group from Domain Controller
    ''' </summary>
    ''' <param name="strGrouppath">Path for the Group whose Group membership to be obtained</param>
    ''' <returns>List of String containing Group membership</returns>
    ''' <remarks></remarks>
    Public Function GetMembershipForGroupFromDC(ByVal strGrouppath As String) As List(Of String)
        ' Works like GetMembershipForUserFromDC but for a group path, without the CheckBinding
        ' fallback: a DN that fails to bind throws, and the Catch returns the list built so far.
        Dim intTokenType As Integer
        Dim path As String = String.Empty
        Dim blnfirst As Boolean = False
        Dim strObjpath As String = String.Empty
        Dim user_sid As Int32 = 0
        Dim str_Properties() As String
        Dim lstGroupMemberOf As New List(Of String)
        Dim objSearch As DirectorySearcher
        Dim DirEntry As DirectoryEntry
        Try
            'Path should be DC path
            If DCConnectionManager Is Nothing AndAlso IsInteractive = "N" AndAlso blnHasRights = False Then
                ' Same guard as in the user lookup: without a connection manager, in
                ' non-interactive mode and without rights, it only logs and returns the empty
                ' list.
                mGlob.WriteToLog(5, "Unable to access domain controller with current credentials", "Built-in Reports", "GetUsersMemberShipFromDcgroups")
            Else
                If blnPermisForDc = False Then
                    GetGroupPathInDomainController(strGrouppath, path)
                    If Not String.IsNullOrEmpty(path) Then
                        GetGroupTokenFrompath(path, user_sid)
                        If Not (intTokenType = 2) Then
                            If blnHasRights = True Then
                                DirEntry = New DirectoryEntry(path)
                            Else
                                DirEntry = New DirectoryEntry(path, strDomainUserName, strDomainPassword)
                            End If
                            str_Properties = New String() {"samaccountname", "memberof"}
                            objSearch = New DirectorySearcher(DirEntry, "(objectclass=*)", str_Properties)
                            Using objSearchResults As SearchResultCollection = objSearch.FindAll
                            For Each objSearchresult As SearchResult In objSearchResults
                                For Each objMemberOf As String In objSearchresult.Properties("memberof")
                                    Dim objGroupDirEntry As New DirectoryEntry
                                    If blnHasRights = True Then
                                        ' DirEntry is reused for every group entry and so no
                                        ' longer points at the search root; that is why the
                                        ' Finally disposes the root through objSearch.SearchRoot.
                                        DirEntry = New DirectoryEntry("LDAP://" & AssignedDomainController & "/" & objMemberOf)
                                    Else
                                        DirEntry = New DirectoryEntry("LDAP://" & AssignedDomainController & "/" & objMemberOf, strDomainUserName, strDomainPassword)
                                    End If
                                    ' Groups that share the same Name collapse into one list
                                    ' entry.
                                    If Not lstGroupMemberOf.Contains(DirEntry.Name) Then
                                        lstGroupMemberOf.Add(DirEntry.Name)
                                    End If
                                    DirEntry.Dispose()
                                Next
                            Next
                            End Using
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetMembershipForGroupFromDC")
        Finally
            If objSearch IsNot Nothing Then
                ' SearchRoot is the entry first assigned to DirEntry, which the loop has
                ' overwritten, so it is disposed here rather than through DirEntry.
                objSearch.SearchRoot.Dispose()
                objSearch.Dispose()
            End If
            If DirEntry IsNot Nothing Then DirEntry.Dispose()
        End Try
        Return lstGroupMemberOf
    End Function
    ''' <summary>
    ''' Function to filter the list of List of String contain only Valid group
    ''' </summary>
    ''' <param name="strDomainGroupPath">Path for Domain Group</param>
    ''' <param name="strGroupName">GroupName for which Group membership is obtained</param>
    ''' <param name="strGroupMemberOf">Path for the Group from Which Group membership is obtained</param>
    ''' <param name="lstGroupList">Lit of String containing the Group membership</param>
    ''' <returns>True / False </returns>
    ''' <remarks></remarks>
    Private Function FilterOnlyGroupsFromGivenGroup(ByVal strDomainGroupPath As String, ByVal strGroupName As String, ByRef strGroupMemberOf As String, ByRef lstGroupList As List(Of String)) As Boolean
        ' Recursively searches the groups nested inside strDomainGroupPath for a path to
        ' strGroupName. It returns True once BindToDomainControllerPath reports a match, and
        ' strGroupMemberOf then holds the chain of group names that led there.
        Dim user_group_sid As Int32
        Dim flag As Boolean = False
        Dim objsearch As DirectorySearcher
        Dim objDirEntry As DirectoryEntry
        Dim strMemberOfGroup As String = String.Empty
        Dim strFlag As String = String.Empty
        Try
            ' lstGroupList records every group path already visited in this search and is shared
            ' by reference across all recursive calls.
            If Not lstGroupList.Contains(strDomainGroupPath) Then
                lstGroupList.Add(strDomainGroupPath)
            Else
                ' Paths are never removed from lstGroupList, so a group reached a second time by
                ' another route is also reported as looping here and returns False without being
                ' searched again.
                mGlob.WriteToLog(0, "Looping detected in path:" & Space(1) & strGroupMemberOf & Space(1) & "while traversing group membership for" & Space(1) & strGroupName, "Built-in Reports", "FilterOnlyGroupsFromGivenGroup")
                Return flag
            End If

            If Not blnPermisForDc Then
                If blnHasRights = True Then
                    objDirEntry = New DirectoryEntry(strDomainGroupPath)
                Else
                    objDirEntry = New DirectoryEntry(strDomainGroupPath, strDomainUserName, strDomainPassword)
                End If

                ' The filter keeps only members that are themselves groups; user members are never
                ' walked.
                objsearch = New DirectorySearcher(objDirEntry, "(&(objectClass=group))")
                ' CacheResults False keeps results out of the client cache. PageSize 999 makes the
                ' search page, so large groups come back in full, and SizeLimit 0 leaves the
                ' result limit to the server.
                objsearch.CacheResults = False
                objsearch.PageSize = 999
                objsearch.SizeLimit = 0
                ' With AttributeScopeQuery set to member, the search runs over the objects named
                ' in the base group's member attribute, so each result is a direct member of
                ' strDomainGroupPath.
                objsearch.AttributeScopeQuery = "member"

                For Each objsearchresult As SearchResult In objsearch.FindAll
                    strMemberOfGroup = ""
                    ' GetGroupTypeFromPath fills user_group_sid for this result, and results where
                    ' it equals 2 are skipped entirely.
                    GetGroupTypeFromPath(objsearchresult.Path, user_group_sid)
                    If Not (user_group_sid = 2) Then
                        flag = BindToDomainControllerPath(objsearchresult.Path, strGroupName, strMemberOfGroup)
                        If Not (strMemberOfGroup = "") Then
                            ' The chain grows by one segment per level; for example, "A" becomes
                            ' "A->B" when BindToDomainControllerPath returns "B" for this member.
                            strGroupMemberOf = strGroupMemberOf & "->" & strMemberOfGroup
                        End If
                        If flag Then
                            Exit For
                        Else
                            ' The search is depth-first: this member's own nested groups are
                            ' searched before the next sibling, and a True result from below stops
                            ' every level above.
                            flag = FilterOnlyGroupsFromGivenGroup(objsearchresult.Path, strGroupName, strGroupMemberOf, lstGroupList)
                            If flag Then
                                Exit For
                            End If
                            ' This backtracks after a failed subtree; for example, "A->B" is
                            ' trimmed back to "A" before the next sibling is tried, so only the
                            ' successful route stays in the chain.
                            If strMemberOfGroup <> "" AndAlso strGroupMemberOf.EndsWith("->" & strMemberOfGroup, StringComparison.Ordinal) Then
                                strGroupMemberOf = strGroupMemberOf.Substring(0, strGroupMemberOf.Length - ("->" & strMemberOfGroup).Length)
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            ' On an exception, flag keeps its last value, which is False unless a match had
            ' already been found.
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetMemberofGroups")
        Finally
            objDirEntry = Nothing
            objsearch = Nothing
        End Try
        Return flag
    End Function

    ''' <summary>
    ''' Function to check whether the Group is Local Group
    ''' </summary>
    ''' <param name="strGroupName">Group Name</param>
    ''' <returns>True / False</returns>
    ''' <remarks></remarks>
    Public Function IsLocalGroupForMembership(ByRef strGroupName As String) As Boolean
        ' Classifies a group by the holder name that GetGroupHolder extracts. A holder equal to
        ' the domain gives False; BUILTIN or the assigned server gives True; any other holder, or
        ' an error, gives False.
        Dim strTemp As String = String.Empty
        Dim strGrpName As String = String.Empty
        Dim strDomName As String = String.Empty
        Dim mServerName As String = String.Empty
        Dim blnChk As Boolean = False
        Try
            strGrpName = strGroupName
            strGrpName = strGrpName.ToUpper()
            strDomName = AssignedDomainName
            strDomName = strDomName.ToUpper()
            mServerName = AssignedServerName
            mServerName = mServerName.ToUpper()
            GetGroupHolder(strGrpName, strTemp)
            ' The domain is checked first, so if the assigned server name equals the domain name,
            ' the result is False.
            If strTemp = strDomName Then
                blnChk = False
            ElseIf strTemp = "BUILTIN" Then
                blnChk = True
            ElseIf strTemp = mServerName Then
                blnChk = True
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsLocalGroupForMembership")
        Finally
            strGrpName = Nothing
            mServerName = Nothing
            strDomName = Nothing
        End Try
        Return blnChk
    End Function
    ''' <summary>
    ''' F to get the Local Custom Group Membership of Given Group 
    ''' </summary>
    ''' <param name="ServerName">Server Name where the command to be executed</param>
    ''' <param name="GroupName">Group Name whose membership to be obtained</param>
    ''' <returns>List of String containing Group membership</returns>
    ''' <remarks></remarks>
    Public Function GetLocalCustomGroupMemberhip(ByVal ServerName As String, ByVal GroupName As String) As List(Of String)
        ' Lists the members of a local group on ServerName through NetLocalGroupGetMembers at
        ' level 3, which reports each member as domain and name. Duplicates are dropped, and on
        ' failure the list is empty or partial.
        Dim lRet As Integer
        Dim nBuffPtr As IntPtr
        Dim iEntriesRead As Integer
        Dim iTotalEntries As Integer
        Dim ResumeHandle As IntPtr
        Dim lghoIterator, structLocalgroupmembersinfo3out As LOCALGROUP_MEMBERS_INFO_3
        Dim ptrIterator As IntPtr
        Dim lstLocalCustomGroupMemberhip As New List(Of String)
        Dim sGroup As String = String.Empty
        nBuffPtr = Nothing
        Dim arrgroupname() As String
        Try
            sGroup = GroupName
            ' Forward slashes are turned into backslashes, so "DOM/Auditors" splits into {"DOM",
            ' "Auditors"} and the API is asked for "Auditors". With more separators, element 1 is
            ' taken, so "A\B\C" gives "B"; a name without any separator is passed on unchanged.
            sGroup = sGroup.Replace("/", "\")
            arrgroupname = sGroup.Split("\"c)
            If sGroup.Contains("\") Then
                If Not arrgroupname Is Nothing Then
                    If arrgroupname.Length = 1 Then
                        sGroup = arrgroupname(0)
                    ElseIf arrgroupname.Length > 0 Then
                        sGroup = arrgroupname(1)
                    End If
                End If
            End If
            ' A maximum length of -1 lets the API return every member in one buffer, and
            ' ResumeHandle starts at zero for a fresh enumeration.
            lRet = NetLocalGroupGetMembers(ServerName, sGroup, 3, nBuffPtr, -1, iEntriesRead, iTotalEntries, ResumeHandle)
            ' Access denied (5) takes the same session and registry check as GetBultinGroupMembers
            ' before its single retry.
            If lRet = 5 Then

                Dim blnIsServiceRunning As Boolean
                Dim RegAdvapi32_Accessible As Boolean
                blnIsServiceRunning = CheckSessionStatus(ServerName, IsInteractive)
                If blnIsServiceRunning Then
                    RegAdvapi32_Accessible = New CredentialManager.CredUI().IsRegistryAccessAllowed(ServerName, "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall")
                    If RegAdvapi32_Accessible Then
                        Dim i As Integer
                        Dim NextStructureOffset As Integer = 0
                        lRet = NetLocalGroupGetMembers(ServerName, sGroup, 3, nBuffPtr, -1, iEntriesRead, iTotalEntries, ResumeHandle)
                        If lRet = 0 Then
                            Dim intLoopEnder As Integer = iEntriesRead - 1
                            For i = 0 To intLoopEnder
                                ptrIterator = New System.IntPtr(nBuffPtr.ToInt64 + NextStructureOffset)
                                lghoIterator = Marshal.PtrToStructure(ptrIterator, GetType(LOCALGROUP_MEMBERS_INFO_3))
                                structLocalgroupmembersinfo3out = lghoIterator
                                NextStructureOffset = NextStructureOffset + Marshal.SizeOf(GetType(LOCALGROUP_MEMBERS_INFO_3))
                                If (Not lstLocalCustomGroupMemberhip.Contains(structLocalgroupmembersinfo3out.strname)) Then
                                    lstLocalCustomGroupMemberhip.Add(structLocalgroupmembersinfo3out.strname)
                                End If
                            Next
                        End If
                        ' The buffer from the retry is freed whether or not the retry succeeded.
                        NetApiBufferFree(nBuffPtr)
                    End If
                End If
            Else
                Dim i As Integer
                Dim NextStructureOffset As Integer = 0
                If lRet <> 0 Then
                    ' The buffer from the failed first call is released before nBuffPtr is
                    ' overwritten by the retry.
                    If nBuffPtr <> IntPtr.Zero Then NetApiBufferFree(nBuffPtr)
                    lRet = NetLocalGroupGetMembers(ServerName, sGroup, 3, nBuffPtr, -1, iEntriesRead, iTotalEntries, ResumeHandle)
                End If
                If lRet = 0 Then
                    Dim intLoopEnder As Integer = iEntriesRead - 1
                    For i = 0 To intLoopEnder
                        ptrIterator = New System.IntPtr(nBuffPtr.ToInt64 + NextStructureOffset)
                        lghoIterator = Marshal.PtrToStructure(ptrIterator, GetType(LOCALGROUP_MEMBERS_INFO_3))
                        structLocalgroupmembersinfo3out = lghoIterator
                        NextStructureOffset = NextStructureOffset + Marshal.SizeOf(GetType(LOCALGROUP_MEMBERS_INFO_3))
                        If (Not lstLocalCustomGroupMemberhip.Contains(structLocalgroupmembersinfo3out.strname)) Then
                            lstLocalCustomGroupMemberhip.Add(structLocalgroupmembersinfo3out.strname)
                        End If
                    Next
                End If
                ' Freed after both the success and the failure path, since the API may have
                ' allocated a buffer either way.
                NetApiBufferFree(nBuffPtr)
            End If

        Catch ex As Exception

            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetLocalCustomGroupMemberhip")
        End Try
        Return lstLocalCustomGroupMemberhip

    End Function

End Class
