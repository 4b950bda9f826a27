' Decides whether a user belongs to a group, directly or through nested groups, by querying the
' directory with the LDAP provider for domain groups and the WinNT provider for local machine
' groups. It also reduces '#'-separated permission lists to their distinct entries and subtracts
' one list from another. Every directory bind reads blnHasRights: when True it uses the process
' identity, and when False it uses strDomainUserName and strDomainPassword. HasRights should
' therefore run before any lookup. IterateLocalGroup enumerates a local group's nested groups and
' recurses through IterateSubLocalGroup, handing non-local groups to
' GetUserMembershipFromDCgroups. That function compares primary-group tokens, then calls ismember,
' then runs a nested search. Along the way a "->"-joined chain of visited group names builds up in
' the ByRef allmembers/dctraversedpath string.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Text

Partial Public Class BuiltinReports

    '========================================================
    Private strDomainUserName As String
    ''' <summary>
    ''' Together with strDomainUserName, this is the credential pair given to every DirectoryEntry
    ''' built in this file while blnHasRights is False.
    ''' </summary>
    Private strDomainPassword As String
    ''' <summary>
    ''' Checked before any traversal starts. When True, GetUserMembershipFromDCgroups and both
    ''' Iterate functions return False without querying the directory.
    ''' </summary>
    Private blnCollectionCancelled As Boolean
    ''' <summary>
    ''' In this file it is only tested for Nothing, as one of the conditions that allow the
    ''' domain-controller lookup to run.
    ''' </summary>
    Private objConnMgr As NTFSAuditorCommon.ConnectionManager
    ''' <summary>
    ''' Starts as False, so binds use the stored credentials until HasRights succeeds.
    ''' </summary>
    Private blnHasRights As Boolean

    'This function gets the group memberships which have domain controller added to them 
    ' First it binds to the group and then checks membership with the passed user.
    Public Function GetUserMembershipFromDCgroups(ByRef GroupPath1 As String, ByVal userpath As String, ByRef dctraversedpath As String) As Boolean


        Dim domaincontroller As String
        Dim tempgroup As String
        Dim DirEntry As DirectoryEntry
        Dim sID As Object
        Dim GMember As Boolean
        Dim GroupObj As String
        Dim grouptoken As Integer
        Dim usertoken As Integer
        ' Created fresh on each call and handed only to FilterOnlyGroupsFromGivenGroup, so nothing
        ' collected here carries over between calls.
        Dim l_DCPaths As New List(Of String)

        domaincontroller = ""
        GMember = False : tempgroup = "" : GroupObj = ""
        grouptoken = 0 : usertoken = 0

        Try

            ' Any one of three conditions is enough to proceed: a connection manager exists,
            ' IsInteractive is anything other than "N", or HasRights succeeded. Otherwise the call
            ' logs and returns False.
            If Not objConnMgr Is Nothing OrElse Me.IsInteractive <> "N" OrElse blnHasRights Then

                'THis function checks if this user is member of this group name. 
                'It first binds to the Domain controller and then gets the group memebers.

                GetGroupPathInDomainController(GroupPath1, tempgroup)

                ' A cancelled collection skips every directory call, and the result stays False.
                If blnCollectionCancelled = False Then
                    ' An empty tempgroup means GetGroupPathInDomainController resolved nothing for
                    ' GroupPath1. In that case no user lookup is made and the answer is False.
                    If Not String.IsNullOrEmpty(tempgroup) Then
                        ' domaincontroller receives the resolved user path. From here on it is the
                        ' value read for the user's primary group id and passed as the member to
                        ' ismember.
                        GetUserPathInDomainController(userpath, domaincontroller)
                        'Calculate the groups Primary RID token 
                        'i.e the RID of the group to which other members are to be added.
                        If Not String.IsNullOrEmpty(domaincontroller) Then
                            GetGroupTokenFrompath(tempgroup, grouptoken)
                            GetUserTokenFormPath(domaincontroller, usertoken)
                            ' Primary-group membership is stored on the user, not in the group's
                            ' member list, so ismember alone can miss it. Example: group token
                            ' 1105 and user primary id 1105 means member. If both are 0, the
                            ' attributes could not be read and the check is skipped. If only one
                            ' is 0, they differ and the code falls through.
                            If Not (grouptoken = 0 And usertoken = 0) Then
                                If grouptoken = usertoken Then
                                    GMember = True
                                    Exit Try
                                End If
                            End If

                            Dim grouptype As Integer
                            GetGroupTypeFromPath(tempgroup, grouptype)
                            ' When the group's grouptype reads as 2, neither ismember nor the
                            ' nested search runs and the result stays False. A failed read gives 0
                            ' and still proceeds.
                            If Not grouptype = 2 Then

                                If blnHasRights = True Then
                                    DirEntry = New DirectoryEntry(tempgroup)
                                Else
                                    DirEntry = New DirectoryEntry(tempgroup, strDomainUserName, strDomainPassword)
                                End If

                                ' ismember is an ADSI method reached through Invoke. The returned
                                ' Object is compared with True under late binding, which Option
                                ' Strict Off permits.
                                sID = DirEntry.Invoke("ismember", New Object() {domaincontroller})
                                If sID = True Then
                                    GMember = True
                                    Exit Try
                                End If


                                ' Runs only when the direct test fails. The traversal chain
                                ' (dctraversedpath) and this call's path list are passed along so
                                ' the nested search can extend them.
                                GMember = FilterOnlyGroupsFromGivenGroup(tempgroup, domaincontroller, dctraversedpath, l_DCPaths)

                                If GMember = True Then
                                    Exit Try
                                End If
                            End If

                        End If

                    End If
                End If

            Else
                NTFSAuditorCommon.mGlob.WriteToLog(5, "Unable to access domain controller with current credentials", "Built-in Reports", "GetUsersMemberShipFromDcgroups")
            End If

        Catch ex As Exception
            ' Any exception is logged through Err, and the function returns whatever GMember held
            ' at that point, normally False.
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetUserMembershipFromDCgroups")
        End Try

        Return GMember

    End Function

    Public Function HasRights() As Boolean
        Dim dcEntry As DirectoryEntry
        Dim tempstring As String
        Dim flag As Boolean
        flag = False : tempstring = ""
        Try

            ' Constructing a DirectoryEntry does not contact the server. Reading Guid forces the
            ' bind, so a bad server name or refused identity lands in the Catch.
            dcEntry = New DirectoryEntry("LDAP://" & AssignedDomainController)
            tempstring = dcEntry.Guid.ToString
            flag = True
            ' Every later bind in this class reads this flag. When True it binds with the
            ' process's own credentials; when False it passes strDomainUserName and strDomainPassword.
            blnHasRights = True
        Catch ex As Exception
            flag = False
            blnHasRights = False
        Finally
            dcEntry = Nothing
        End Try

        Return flag

    End Function

    'This function gets the GroupToken or RID for the local groups only. 
    'For Domain local groups or global groups the path should provide the domain controller name
    'If the DC is z1 and the group GG1 then if the path is provided as LDAPT://z1/ then it works
    'But if the LDAP:/GG1 is specified then it won't able to find the  primary group token.
    Public Sub GetGroupTokenFrompath(ByVal path As String, ByRef lngGroupToken As Integer)

        Dim ADSGroup As DirectoryEntry
        Dim lngCount As Integer
        Try
            'Now get the group tokens for parent group sid and the users primary group Sid
            If blnHasRights = True Then
                ADSGroup = New DirectoryEntry(path)
            Else
                ADSGroup = New DirectoryEntry(path, strDomainUserName, strDomainPassword)
            End If
            ' Resetting to 0 means a bind failure or a missing attribute reports 0. Callers treat
            ' a 0 on both sides as "unknown" rather than as a match.
            lngGroupToken = 0
            If Not ADSGroup Is Nothing Then
                ' primarygrouptoken is computed by the server and is only returned when requested
                ' by name, which is why the cache is refreshed with just this attribute.
                Dim AttrToFetch() As String = New String() {"primarygrouptoken"}
                'Iterator value when looping through values.
                Dim propValue As String
                'Set value to retrieve.
                ADSGroup.RefreshCache(AttrToFetch)
                lngCount = 0
                'Loop through values for current property.
                For Each propValue In ADSGroup.Properties.Item("primarygrouptoken")
                    ' The attribute is single-valued in practice. If several values came back, the
                    ' last one would win.
                    lngCount = CInt(propValue)
                    lngGroupToken = lngCount
                Next
            End If
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetGroupTokenFromPath")
        Finally
            ADSGroup = Nothing
        End Try

    End Sub

    'This function gets the GroupToken or RID for the user passed
    Sub GetUserTokenFormPath(ByVal userpath As String, ByRef lngGroupToken As Integer)

        Dim ADSUser As DirectoryEntry
        Dim lngCount As Integer
        Try

            'Now get the group tokens for parent group sid and the users primary group Sid

            lngGroupToken = 0
            ' An empty path returns 0 without binding. Together with a 0 group token, this makes
            ' the caller skip the token comparison.
            If userpath <> "" Then
                If blnHasRights = True Then
                    ADSUser = New DirectoryEntry(userpath)
                Else
                    ADSUser = New DirectoryEntry(userpath, strDomainUserName, strDomainPassword)
                End If
                If Not ADSUser Is Nothing Then
                    ' primarygroupid holds the RID of the user's primary group, which is the same
                    ' number the group exposes as primarygrouptoken.
                    Dim AttrToFetch() As String = New String() {"primarygroupid"}
                    'Iterator value when looping through values.
                    Dim propValue As String
                    'Set value to retrieve.
                    ADSUser.RefreshCache(AttrToFetch)
                    'Loop through values for current property.
                    For Each propValue In ADSUser.Properties.Item("primarygroupid")
                        lngCount = CInt(propValue)
                        lngGroupToken = lngCount
                    Next
                End If
            End If

        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetUserTokenFromPath")
        Finally
            ADSUser = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Same token-then-ismember test as GetUserMembershipFromDCgroups, but on a raw group path. On
    ''' a token match, allmembers is overwritten with the group's name. Otherwise the path is
    ''' normalised to an LDAP path on AssignedDomainController before ismember is called with the
    ''' unchanged userpath.
    ''' </summary>
    Private Function BindToDomainControllerPath(ByRef value As String, ByVal userpath As String, ByRef allmembers As String) As Boolean

        'This function binds to the domain controller with the provided credentials 
        'It also calculates the group and user RIDs
        'Once bound to the user group it checks if the userpath provided works for group's primary group 
        Dim tempgroupid, tempuserid As Integer
        Dim GMember As Boolean
        Dim tempgroup, tempuser As String
        Dim DCServer As DirectoryEntry
        Dim DirEntry As DirectoryEntry
        Dim MemberEntry As DirectoryEntry
        Dim sID As Object
        tempgroupid = 0 : tempuserid = 0
        tempgroup = "" : tempuser = ""


        'WinNT://SERVER/Guest  , SERVER/test
        Try

            tempgroup = value : tempuser = userpath
            'Get the RIDs

            GetGroupTokenFrompath(tempgroup, tempgroupid)

            GetUserTokenFormPath(tempuser, tempuserid)

            ' The tokens are read from the path exactly as passed, before any server or LDAP
            ' prefix is added below.
            If Not (tempgroupid = 0 And tempuserid = 0) Then
                If tempgroupid = tempuserid Then
                    GMember = True
                    If blnHasRights = True Then
                        DCServer = New DirectoryEntry(tempgroup)
                    Else
                        DCServer = New DirectoryEntry(tempgroup, strDomainUserName, strDomainPassword)
                    End If
                    allmembers = DCServer.Name
                    Exit Try
                End If
            End If
            If Not IsFormattedPathForDC(tempgroup, AssignedDomainController) Then
                tempgroup = AssignedDomainController & "/" & tempgroup
            End If
            If Not IsFormattedPathForLDAP(tempgroup, "LDAP://") Then
                tempgroup = "LDAP://" & tempgroup
            End If
            If blnHasRights = True Then
                DirEntry = New DirectoryEntry(tempgroup)
            Else
                DirEntry = New DirectoryEntry(tempgroup, strDomainUserName, strDomainPassword)
            End If

            ' allmembers is replaced with this group's name, not appended to, so any chain the
            ' caller passed in is lost here.
            allmembers = DirEntry.Name
            ' even though we looped through all the members. Check if the user passed is membe of the group.
            If blnHasRights = True Then
                MemberEntry = New DirectoryEntry(tempgroup)
            Else
                MemberEntry = New DirectoryEntry(tempgroup, strDomainUserName, strDomainPassword)
            End If

            sID = MemberEntry.Invoke("ismember", New Object() {tempuser})
            If sID = True Then
                GMember = True
                Exit Try
            End If

        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "BindToDomainControllerPath")
        Finally
            MemberEntry = Nothing
            DirEntry = Nothing
            tempgroup = Nothing
            tempuser = Nothing
            sID = Nothing
        End Try

        Return GMember

    End Function

    'this function checks if the groupname passed is exactly in the required format ex: NTFSFolderAuditor/GG1

    Private Function IsFormattedPath(ByRef path As String, ByRef MachineName As String) As Boolean
        Dim flag As Boolean
        Dim tempstring As String
        Dim tempmachine As String
        flag = False : tempstring = "" : tempmachine = ""
        Try

            tempstring = path  'Example: SERVER/GG1
            tempmachine = MachineName 'Example: SERVER
            'Just in case if the path is not updated then update 
            tempstring = tempstring.ToUpper
            tempmachine = tempmachine.ToUpper

            Dim stragname As String = ""
            ' The comparison is case-insensitive, because both the holder returned by
            ' GetGroupHolder and the machine name were upper-cased above. Because the work is done
            ' on copies, the ByRef arguments are never changed.
            GetGroupHolder(tempstring, stragname)
            If stragname = tempmachine Then
                flag = True
            End If
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsFormattedPath")
        Finally
            tempmachine = Nothing
            tempstring = Nothing
        End Try

        Return flag
    End Function

    ''' <summary>
    ''' Same pattern as GetGroupTokenFrompath but reads grouptype. Despite the parameter name, the
    ''' output is the type value, or 0 if the bind or read fails.
    ''' </summary>
    Public Sub GetGroupTypeFromPath(ByVal path As String, ByRef lngGroupToken As Integer)

        Dim ADSGroup As DirectoryEntry
        Dim lngCount As Integer
        Try
            'Now get the group tokens for parent group sid and the users primary group Sid
            If blnHasRights = True Then
                ADSGroup = New DirectoryEntry(path)
            Else
                ADSGroup = New DirectoryEntry(path, strDomainUserName, strDomainPassword)
            End If
            lngGroupToken = 0
            If Not ADSGroup Is Nothing Then
                Dim AttrToFetch() As String = New String() {"grouptype"}
                'Iterator value when looping through values.
                Dim propValue As String
                'Set value to retrieve.
                ADSGroup.RefreshCache(AttrToFetch)
                lngCount = 0
                'Loop through values for current property.
                For Each propValue In ADSGroup.Properties.Item("grouptype")
                    lngCount = CInt(propValue)
                    lngGroupToken = lngCount
                Next
            End If
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetGroupTypeFromPath")
        End Try

    End Sub

    ''' <summary>
    ''' Tests membership on each nested member of class "Group" inside the local group, not on the
    ''' outer group itself. Local nested groups are followed through IterateSubLocalGroup, and
    ''' others go to GetUserMembershipFromDCgroups. Each nested group's name is appended to
    ''' allmembers as "-&gt;Name" whether or not it matches.
    ''' </summary>
    Private Function IterateLocalGroup(ByVal value As String, ByVal userpath As String, ByRef allmembers As String) As Boolean
        'WinNT://SERVER/Guest  , SERVER/test
        Dim DCServer As DirectoryEntry
        Dim sID As Object
        Dim GMember As Boolean
        Dim s_group As String
        Dim strWinNTPrefix As String
        Dim dirEntry As DirectoryEntry
        Dim s_memberClass As String
        Dim s_Newuse As String
        Dim tempuserImpo, TempServer As String

        GMember = False : s_group = "" : strWinNTPrefix = "WinNT://" : TempServer = "" : tempuserImpo = ""
        ' With Resume Next, a failing statement is skipped rather than thrown. For example, a
        ' failed members call leaves AllMemberrs as Nothing, the loop never runs, and the result
        ' is False.
        On Error Resume Next
        If Not blnCollectionCancelled = True Then
            If Not IsFormattedPath(value, AssignedServerName) Then
                GetGroupName(value, TempServer)
                DCServer = New DirectoryEntry(strWinNTPrefix & AssignedServerName & "/" & TempServer)
            Else
                DCServer = New DirectoryEntry(strWinNTPrefix & value)
            End If
            ' members returns the native ADSI collection. Each item is wrapped in a DirectoryEntry
            ' to read its class, path and name.
            Dim AllMemberrs As Object = DCServer.Invoke("members")
            If Not AllMemberrs Is Nothing Then
                For Each member As Object In AllMemberrs
                    dirEntry = New DirectoryEntry(member)
                    s_memberClass = dirEntry.SchemaClassName
                    If s_memberClass = "Group" Then
                        s_Newuse = ""
                        s_Newuse = dirEntry.Path
                        s_Newuse = Trim(s_Newuse.Replace("WinNT://", ""))
                        allmembers = allmembers & "->" & dirEntry.Name
                        If IsLocalGroup(s_Newuse) = True Then
                            userpath = Trim(userpath.Replace("WinNT://", ""))
                            s_group = strWinNTPrefix & userpath
                            s_group = s_group.Replace("\", "/")
                            sID = dirEntry.Invoke("ismember", New Object() {s_group})
                            If sID = True Then
                                GMember = True
                                Exit For
                            Else
                                tempuserImpo = ""
                                tempuserImpo = dirEntry.Path
                                tempuserImpo = Trim(tempuserImpo.Replace("WinNT://", ""))
                                If IsLocalGroup(tempuserImpo) = True Then
                                    If IterateSubLocalGroup(tempuserImpo, userpath, allmembers) = True Then
                                        GMember = True
                                        Exit For
                                    End If
                                Else
                                    tempuserImpo = tempuserImpo.Replace("/", "\")
                                    userpath = userpath.Replace("/", "\")
                                    ' The domain lookup expects backslash-separated paths.
                                    ' allmembers is passed as the traversed-path argument so the
                                    ' domain search can extend the same chain.
                                    GMember = GetUserMembershipFromDCgroups(tempuserImpo, userpath, allmembers)
                                    If GMember = True Then
                                        Exit For
                                    End If
                                End If
                            End If
                        Else
                            s_Newuse = s_Newuse.Replace("/", "\")
                            ' A nested group whose holder is neither the domain nor BUILTIN nor
                            ' this machine is not treated as local. It goes to the domain lookup,
                            ' where the first match ends the loop.
                            userpath = userpath.Replace("/", "\")
                            GMember = GetUserMembershipFromDCgroups(s_Newuse, userpath, allmembers)
                            If GMember = True Then
                                Exit For
                            End If
                        End If

                    End If
                Next
            End If
        End If


        Return GMember

    End Function


    ''' <summary>
    ''' Recursive counterpart of IterateLocalGroup. A local machine user is checked through
    ''' CheckLocalMemberShip instead of ismember. A group's name is added to allmembers only on a
    ''' match.
    ''' </summary>
    Private Function IterateSubLocalGroup(ByVal value As String, ByVal userpath As String, ByRef allmembers As String) As Boolean
        'WinNT://SERVER/Guest  , SERVER/test
        Dim DCServer As DirectoryEntry
        Dim sID As Object
        Dim GMember As Boolean
        Dim s_group As String
        Dim strWinNTPrefix As String
        Dim dirEntry As DirectoryEntry
        Dim s_memberClass As String
        Dim s_Newuse As String
        Dim tempuserImpo As String

        GMember = False : s_group = "" : strWinNTPrefix = "WinNT://" : tempuserImpo = ""
        On Error Resume Next
        If Not blnCollectionCancelled = True Then
            ' Unlike IterateLocalGroup, value is used as the group name directly, with no
            ' GetGroupName step.
            If Not IsFormattedPath(value, AssignedServerName) Then
                DCServer = New DirectoryEntry(strWinNTPrefix & AssignedServerName & "/" & value)
            Else
                DCServer = New DirectoryEntry(strWinNTPrefix & value)
            End If
            Dim AllMemberrs As Object = DCServer.Invoke("members")
            If Not AllMemberrs Is Nothing Then
                For Each member As Object In AllMemberrs
                    dirEntry = New DirectoryEntry(member)
                    s_memberClass = dirEntry.SchemaClassName
                    If s_memberClass = "Group" Then
                        s_Newuse = ""
                        s_Newuse = dirEntry.Path
                        s_Newuse = Trim(s_Newuse.Replace("WinNT://", ""))
                        If IsLocalGroup(s_Newuse) = True Then
                            userpath = Trim(userpath.Replace("WinNT://", ""))
                            s_group = strWinNTPrefix & userpath
                            s_group = s_group.Replace("\", "/")
                            ' Accounts held by this machine are checked with CheckLocalMemberShip.
                            ' Domain and other accounts use the ADSI ismember call on the nested
                            ' group.
                            If Not IslocalMachineuser(userpath) Then
                                sID = dirEntry.Invoke("ismember", New Object() {s_group})
                            Else
                                sID = CheckLocalMemberShip(AssignedServerName, userpath, s_Newuse)
                            End If

                            If sID = True Then
                                GMember = True
                                allmembers = allmembers & "->" & dirEntry.Name
                                Exit For
                            Else
                                tempuserImpo = ""
                                tempuserImpo = dirEntry.Path
                                tempuserImpo = Trim(tempuserImpo.Replace("WinNT://", ""))
                                If IsLocalGroup(tempuserImpo) = True Then
                                    ' The nested local group is searched with this same function,
                                    ' so matches at any depth end every enclosing loop.
                                    If IterateSubLocalGroup(tempuserImpo, userpath, allmembers) = True Then
                                        GMember = True
                                        Exit For
                                    End If
                                Else
                                    tempuserImpo = tempuserImpo.Replace("/", "\")
                                    userpath = userpath.Replace("/", "\")
                                    GMember = GetUserMembershipFromDCgroups(tempuserImpo, userpath, allmembers)
                                    If GMember = True Then
                                        Exit For
                                    End If
                                End If

                            End If

                        Else
                            s_Newuse = s_Newuse.Replace("/", "\")
                            userpath = userpath.Replace("/", "\")
                            ' The domain group is added to the chain before the lookup and removed
                            ' again if it fails. Replace removes every "->Name" occurrence, so
                            ' with allmembers "->A->DG" and s_Newuse "DG", a failure leaves "->A".
                            allmembers = allmembers & "->" & s_Newuse
                            GMember = GetUserMembershipFromDCgroups(s_Newuse, userpath, allmembers)
                            If GMember = True Then
                                Exit For
                            Else
                                allmembers = allmembers.Replace("->" & s_Newuse, "")
                            End If

                        End If

                    End If
                Next
            End If
        End If


        Return GMember

    End Function

    ''' <summary>
    ''' Returns True only when the holder GetGroupHolder extracts equals AssignedServerName,
    ''' ignoring case. The domain test runs first, so if the domain and machine names are equal the
    ''' result is False. Any other holder, or an exception, also gives False.
    ''' </summary>
    Public Function IslocalMachineuser(ByRef strUserName As String) As Boolean
        Dim userstring, groupName, machine, domain As String
        Dim flag As Boolean
        flag = False : userstring = "" : domain = "" : machine = "" : groupName = ""

        Try
            userstring = strUserName
            userstring = userstring.ToUpper
            domain = AssignedDomainName
            domain = domain.ToUpper
            machine = Me.AssignedServerName
            machine = machine.ToUpper
            GetGroupHolder(userstring, groupName)

            If groupName = domain Then
                flag = False
            ElseIf groupName = machine Then
                flag = True
            End If
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsLocalMachineUser")
        Finally
            userstring = Nothing
            domain = Nothing
            machine = Nothing
        End Try


        Return flag

    End Function

    ''' <summary>
    ''' Returns True for a BUILTIN holder or one equal to AssignedServerName, ignoring case. The
    ''' domain test comes first, so a holder equal to AssignedDomainName is never treated as local,
    ''' even when it also matches the machine name. Any other holder gives False.
    ''' </summary>
    Public Function IsLocalGroup(ByRef strGroupName As String) As Boolean
        Dim groupString, groupName, machine, domain As String
        Dim flag As Boolean
        flag = False : groupString = "" : domain = "" : machine = "" : groupName = ""

        Try
            groupString = strGroupName
            groupString = groupString.ToUpper
            domain = AssignedDomainName
            domain = domain.ToUpper
            machine = Me.AssignedServerName
            machine = machine.ToUpper
            GetGroupHolder(groupString, groupName)

            If groupName = domain Then
                flag = False
            ElseIf groupName = "BUILTIN" Then
                flag = True
            ElseIf groupName = machine Then
                flag = True
            End If
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsLocalGroup")
        Finally
            groupString = Nothing
            machine = Nothing
            domain = Nothing
        End Try


        Return flag

    End Function

    ''' <summary>
    ''' Keeps the first occurrence of each '#'-separated entry in order, with each non-empty entry
    ''' followed by '#'. Example: "Read#Write#Read#" splits into Read, Write, Read and an empty
    ''' entry, and is rebuilt as "Read#Write#". An empty input returns "".
    ''' </summary>
    Private Function RemoveRepeatedPermissionsFromString(ByRef value As String) As String

        Dim sbuilder As New StringBuilder
        Dim temppermissiontoken As String
        Dim tempseparator As String
        tempseparator = "^" : temppermissiontoken = "#"
        Dim permissionarray As String()
        Dim mylist As New List(Of String)

        Dim put As String

        put = ""
        Try
            permissionarray = Split(value, temppermissiontoken)
            Dim tempelement As String
            For x As Integer = 0 To permissionarray.Length - 1
                If Not mylist.Contains(permissionarray(x)) Then
                    mylist.Add(permissionarray(x))
                End If
            Next

            For Each tempelement In mylist
                If Not tempelement = "" Then
                    sbuilder.Append(tempelement).Append(temppermissiontoken)
                Else
                    sbuilder.Append(tempelement)
                End If

            Next

            put = sbuilder.ToString

            mylist.Clear()

        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "RemoveRepeatedPermissionsFromString")
        Finally
            mylist = Nothing
            sbuilder = Nothing
            permissionarray = Nothing
            tempseparator = Nothing
            temppermissiontoken = Nothing
        End Try


        Return put

    End Function

    ''' <summary>
    ''' Produces the entries of permissionList1 that do not appear in permissionList2, each followed
    ''' by '#'. Example: "Read Attributes#Delete#" minus "Delete#" gives "Read Attributes#". When
    ''' permissionList2 yields no entries, all of list 1 is returned.
    ''' </summary>
    Private Sub InterSectGrouprights(ByVal permissionList1 As String, ByVal permissionList2 As String, ByRef FinalList As String)

        Dim mylist As New List(Of String)
        Dim value As String
        Dim sArrayofPermissions1() As String = Nothing
        Dim sArrayofPermissions2() As String = Nothing
        Dim mystringArray As New List(Of String)
        Dim sequence As String = ""

        Try
            FinalList = ""
            ' The thirteen individual rights that "Full Control" is compared in terms of,
            ' '#'-separated with a trailing '#'. The string is continued across two lines, so
            ' "Create Folders / Append Data" stays a single entry.
            sequence = "Traverse Folder / Execute File#List Folder / Read Data#Read Attributes#Read Extended Attributes#Create Files / Write Data#Create Folders / " & _
            "Append Data#Write Attributes#Write Extended Attributes#Delete Subfolders and Files#Delete#Read Permissions#Change Permissions#Take Ownership#"

            sArrayofPermissions1 = Split(permissionList1, "#")
            sArrayofPermissions2 = Split(permissionList2, "#")

            For Each value In sArrayofPermissions1
                ' "Full Control" is handed to AddSplittedEntries with the sequence. It is then set
                ' to Nothing so the literal "Full Control" is not added itself.
                If value = "Full Control" Then
                    AddSplittedEntries(sequence, mylist)
                    value = Nothing
                End If
                ' In VB, comparing a string with Nothing treats Nothing as "", so this also drops
                ' the empty entry produced by a trailing '#'.
                If Not mylist.Contains(value) And value <> Nothing Then
                    mylist.Add(value)
                End If
            Next value
            ' AddSplittedEntries adds to the list without checking for existing entries, so the
            ' list is de-duplicated again before comparing.
            RemoveRepeatedPermissionFromList(mylist)
            For Each value In sArrayofPermissions2
                If value = "Full Control" Then
                    AddSplittedEntries(sequence, mystringArray)
                    value = Nothing
                End If
                If Not mystringArray.Contains(value) And value <> Nothing Then
                    mystringArray.Add(value)
                End If
            Next value
            RemoveRepeatedPermissionFromList(mystringArray)

            For Each item As String In mylist

                ' An empty second list means nothing is subtracted, so every entry of the first
                ' list is copied through.
                If mystringArray.Count > 0 Then
                    If Not mystringArray.Contains(item) Then
                        FinalList = FinalList & item & "#"
                    End If
                Else
                    FinalList = FinalList & item & "#"

                End If

            Next item

        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "InterSectGrouprights")
        Finally

            mylist = Nothing
            mystringArray = Nothing
            sArrayofPermissions1 = Nothing
            sArrayofPermissions2 = Nothing
            sequence = Nothing
        End Try


    End Sub

    ''' <summary>
    ''' Builds a first-occurrence-ordered copy, clears the original list object, then points the
    ''' caller's ByRef variable at the copy. Any other reference to the original list sees it
    ''' emptied.
    ''' </summary>
    Private Sub RemoveRepeatedPermissionFromList(ByRef value As List(Of String))
        Dim mylist As New List(Of String)
        Try
            For Each s As String In value
                If Not mylist.Contains(s) Then
                    mylist.Add(s)
                End If
            Next s
            value.Clear()
            value = mylist
            mylist = Nothing

        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "RemoveRepeatedPermissionFromList")
        End Try

    End Sub


End Class
