' Decides whether accounts belong to local or domain groups and stores folder and file audit rows
' in SQL Server, as part of the BuiltinReports class. CheckLocalMemberShip strips a "DOMAIN\"
' prefix from the reference group. It sends built-in group names to CheckBultinGroupMembership,
' which lists the user's local groups with NetUserGetLocalGroups, and other names to
' CheckLocalCustomGroupMemberhip, which lists the group's members with NetLocalGroupGetMembers.
' Both methods retry after an access-denied result once CheckSessionStatus and the CredUI registry
' check succeed, and both walk the returned buffer by stepping a pointer by the marshalled struct
' size. The three Store methods each open their own connection, insert one parameterised row into
' a table of the NTFSSecurityAuditor-<machine name> database and close it. Each function catches
' exceptions, logs them through WriteToLog and returns the result built so far rather than
' rethrowing.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.VisualBasic.ControlChars
Imports System
Imports NTFSAuditorCommon
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.IO
Imports Microsoft.Win32
Imports System.Security.AccessControl
Imports System.DirectoryServices

Partial Public Class BuiltinReports

    ''' <summary>
    ''' Returns True when username belongs to the group named by ReferenceGroupName on Servername;
    ''' any exception is logged and yields False.
    ''' </summary>
    Public Function CheckLocalMemberShip(ByVal Servername As String, ByVal username As String, ByVal ReferenceGroupName As String) As Boolean
        Dim bufptr As System.IntPtr = New System.IntPtr
        Dim level As Integer = 0
        Dim arrresult() As String
        Dim IsUserMember As Boolean = False
        Dim refdomainname As String = String.Empty

        Try
            refdomainname = ReferenceGroupName
            ' Forward slashes are normalised, so "BUILTIN/Administrators" and
            ' "BUILTIN\Administrators" split the same way.
            refdomainname = refdomainname.Replace("/", "\")
            arrresult = refdomainname.Split("\"c)

            ' With a separator present the second segment is kept: "BUILTIN\Administrators" gives
            ' "Administrators", and "A\B\C" gives "B". A name without a separator is used as it
            ' stands.
            If refdomainname.Contains("\") Then
                If Not arrresult Is Nothing Then
                    If arrresult.Length = 1 Then
                        refdomainname = arrresult(0)
                    Else
                        If arrresult.Length > 0 Then
                            refdomainname = arrresult(1)
                        End If
                    End If
                End If
            End If

            ' Membership in "Users" is assumed for every account without any lookup; the
            ' comparison is case-sensitive, so "users" goes on to the lookups.
            If refdomainname = "Users" Then
                IsUserMember = True
                Return IsUserMember
            End If

            ' Built-in names are checked from the user's side (the groups the user is in), other
            ' names from the group's side (the members of the group). The third argument passed on
            ' is ReferenceGroupName, not the stripped name.
            If IsLocalBultinAccount(refdomainname) = True Then
                IsUserMember = CheckBultinGroupMembership(Servername, username, ReferenceGroupName, refdomainname)
            Else
                IsUserMember = CheckLocalCustomGroupMemberhip(Servername, refdomainname, username)
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "CheckLocalMemberShip")
        End Try
        Return IsUserMember
    End Function

    ''' <summary>
    ''' A plain text suffix test on the SID string, so any SID whose last three characters are 501
    ''' or 514 matches, including a RID such as 1501. A Nothing SID raises, is logged and returns
    ''' False.
    ''' </summary>
    Public Function IsGuestAccount(ByVal usersid As String) As Boolean
        Dim IsExists As Boolean = False
        Try
            If usersid.EndsWith("501") Or usersid.EndsWith("514") Then
                IsExists = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsGuestAccount")
        End Try
        IsGuestAccount = IsExists
    End Function
    ''' <summary>
    ''' Returns False only for an S-1-1-0 (the well-known Everyone SID) rule whose PropagationFlags
    ''' equal InheritOnly; every other rule, including Everyone rules with other flags, returns
    ''' True. An exception is logged and returns False.
    ''' </summary>
    Public Function IsPermissionAppllicable(ByVal objAce As FileSystemAccessRule) As Boolean
        Dim HasOIFolder As Boolean = False
        Dim HasOFolder As Boolean = False
        Dim HasIFolder As Boolean = False
        Dim IsPermissionAppllicabled As Boolean = False
        Try
            If objAce.IdentityReference.Value = "S-1-1-0" Then
                ' An equality test, so InheritOnly combined with NoPropagateInherit does not count
                ' as inherit-only here.
                If objAce.PropagationFlags = PropagationFlags.InheritOnly Then
                    HasOIFolder = True
                End If
                If objAce.InheritanceFlags <> InheritanceFlags.None Then
                    HasOFolder = True
                End If
                If objAce.InheritanceFlags <> InheritanceFlags.None Then
                    HasIFolder = True
                End If

                ' Both inner branches set True, so the inheritance flags do not change the
                ' outcome; only the inherit-only test does.
                If Not HasOIFolder Then
                    If HasOFolder Or HasIFolder Then
                        IsPermissionAppllicabled = True
                    Else
                        IsPermissionAppllicabled = True
                    End If
                End If

            Else
                IsPermissionAppllicabled = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsPermissionAppllicable")
        End Try
        IsPermissionAppllicable = IsPermissionAppllicabled
    End Function
    ''' <summary>
    ''' Applies the same decision as IsPermissionAppllicable to an audit rule; its errors are logged
    ''' under the name IsPermissionAppllicable.
    ''' </summary>
    Public Function IsPermissionAppllicableAudit(ByVal objAce As FileSystemAuditRule) As Boolean
        Dim HasOIFolder As Boolean = False
        Dim HasOFolder As Boolean = False
        Dim HasIFolder As Boolean = False
        Dim IsPermissionAppllicabled As Boolean = False
        Try
            If objAce.IdentityReference.Value = "S-1-1-0" Then
                If objAce.PropagationFlags = PropagationFlags.InheritOnly Then
                    HasOIFolder = True
                End If
                If objAce.InheritanceFlags <> InheritanceFlags.None Then
                    HasOFolder = True
                End If
                If objAce.InheritanceFlags <> InheritanceFlags.None Then
                    HasIFolder = True
                End If

                If Not HasOIFolder Then
                    If HasOFolder Or HasIFolder Then
                        IsPermissionAppllicabled = True
                    Else
                        IsPermissionAppllicabled = True
                    End If
                End If

            Else
                IsPermissionAppllicabled = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsPermissionAppllicable")
        End Try
        IsPermissionAppllicableAudit = IsPermissionAppllicabled
    End Function


    ''' <summary>
    ''' Exact, case-sensitive match against a fixed list of ten local group names; any other name,
    ''' or Nothing, returns False.
    ''' </summary>
    Public Function IsLocalBultinAccount(ByVal groupname As String) As Boolean
        Dim IsBultin As Boolean
        Try
            Select Case groupname
                Case "Backup Operators", "Administrators", "Guests", _
                    "HelpServicesGroup", "Network Configuration Operators", "Offer Remote Assistance Helpers", _
                    "Power Users", "Remote Desktop Users", "Replicator", _
                    "Users"
                    IsBultin = True
            End Select
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsLocalBultinAccount")
        End Try
        IsLocalBultinAccount = IsBultin
    End Function

    ''' <summary>
    ''' Enumerates the members of GroupName on ServerName and returns True when one of them matches
    ''' UserName.
    ''' </summary>
    Public Function CheckLocalCustomGroupMemberhip(ByVal ServerName As String, ByVal GroupName As String, ByVal UserName As String) As Boolean
        Dim bufptr As System.IntPtr = New System.IntPtr
        Dim iptr As IntPtr
        Dim groupinfo As LOCALGROUP_MEMBERS_INFO_3 = New LOCALGROUP_MEMBERS_INFO_3
        Dim entriesread As Integer
        Dim resumeHandle As IntPtr
        Dim totalentries As Integer
        Dim result As Integer
        Dim itr As Integer
        Dim totalitr As Integer
        Dim Isuser As Boolean = False
        Try
            ' The members come as "DOMAIN\name": a bare UserName (a local machine user) is taken as
            ' an account of ServerName, and "SERVER/name" as "SERVER\name".
            UserName = UserName.Replace("/", "\")
            If Not UserName.Contains("\") Then UserName = ServerName & "\" & UserName
            ' Level 3 returns LOCALGROUP_MEMBERS_INFO_3 records carrying "DOMAIN\name". A maximum
            ' length of -1 (MAX_PREFERRED_LENGTH) asks for all entries in one buffer, so no resume
            ' loop is needed.
            result = NetLocalGroupGetMembers(ServerName, GroupName, 3, _
            bufptr, -1, entriesread, totalentries, resumeHandle)
            ' Result 5 is ERROR_ACCESS_DENIED. The call is repeated only after CheckSessionStatus
            ' succeeds for the server and the CredUI check reports access to the Uninstall
            ' registry key; otherwise the method returns False.
            If result = 5 Then
                If CheckSessionStatus(ServerName, Me.IsInteractive) Then
                    If New CredentialManager.CredUI().IsRegistryAccessAllowed(ServerName, "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall") Then
                        itr = 0
                        result = NetLocalGroupGetMembers(ServerName, GroupName, 3, _
                        bufptr, -1, entriesread, totalentries, resumeHandle)
                        If result = 0 Then
                            For i As Integer = 0 To entriesread - 1 Step 1
                                ' Records lie back to back: itr advances by the marshalled size of
                                ' one struct, so entry n is read at bufptr plus n times that size.
                                iptr = New System.IntPtr(bufptr.ToInt64 + itr)
                                groupinfo = CType(System.Runtime.InteropServices.Marshal. _
                                PtrToStructure(iptr, GetType(LOCALGROUP_MEMBERS_INFO_3)), _
                                LOCALGROUP_MEMBERS_INFO_3)
                                itr = itr + System.Runtime.InteropServices.Marshal.SizeOf(GetType(LOCALGROUP_MEMBERS_INFO_3))
                                ' Account names match without regard to case, as on Windows.
                                If String.Equals(groupinfo.strname, UserName, StringComparison.OrdinalIgnoreCase) Then
                                    Isuser = True
                                    Exit For
                                End If
                            Next
                        End If

                        ' The buffer is allocated by the API and is released here after the
                        ' retried call, whether or not that call succeeded.
                        NetApiBufferFree(bufptr)
                    End If
                End If
            Else
                totalitr = 0
                ' Any failure code other than 5 gets one plain retry, after freeing a buffer the
                ' first call may have left.
                If result <> 0 Then
                    If bufptr <> IntPtr.Zero Then NetApiBufferFree(bufptr)
                    result = NetLocalGroupGetMembers(ServerName, GroupName, 3, _
                    bufptr, -1, entriesread, totalentries, resumeHandle)
                End If
                If result = 0 Then
                    For i As Integer = 0 To entriesread - 1 Step 1
                        iptr = New System.IntPtr(bufptr.ToInt64 + totalitr)
                        groupinfo = CType(System.Runtime.InteropServices.Marshal. _
                            PtrToStructure(iptr, GetType(LOCALGROUP_MEMBERS_INFO_3)), _
                            LOCALGROUP_MEMBERS_INFO_3)
                        totalitr = totalitr + System.Runtime.InteropServices.Marshal.SizeOf(GetType(LOCALGROUP_MEMBERS_INFO_3))
                        If String.Equals(groupinfo.strname, UserName, StringComparison.OrdinalIgnoreCase) Then
                            Isuser = True
                            Exit For
                        End If
                    Next
                End If
                ' The API-owned buffer is released after the scan, whatever the result of the
                ' enumeration.
                NetApiBufferFree(bufptr)
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "CheckLocalCustomGroupMemberhip")
        End Try
        Return Isuser
    End Function
    ''' <summary>
    ''' Lists the local groups of username on Servername and returns True when tempgroupname is
    ''' among them.
    ''' </summary>
    Public Function CheckBultinGroupMembership(ByVal Servername As String, ByVal username As String, ByVal ReferenceGroupName As String, ByVal tempgroupname As String) As Boolean
        Dim bufptr As System.IntPtr = New System.IntPtr
        Dim groupinfo As LOCALGROUP_USERS_INFO_0 = New LOCALGROUP_USERS_INFO_0
        Dim entriesRead As Integer            ' The number of elements returned. 
        Dim totalEntries As Integer            ' The total number of elements available. 
        Dim result As Integer                   ' Used to hold the return value of the function. 
        Dim iptr As IntPtr
        Dim i As Integer = 0
        Dim Isuser As Boolean = False
        Try
            ' Level 0 gives LOCALGROUP_USERS_INFO_0 records holding only the group name. Flag 1
            ' (LG_INCLUDE_INDIRECT) also returns groups the user joins through another group, and
            ' -1 asks for everything in one buffer.
            result = NetUserGetLocalGroups(Servername, username, 0, 1, bufptr, _
            -1, entriesRead, totalEntries)

            ' Access denied (5) is retried once after the session and registry checks succeed;
            ' without them the method returns False.
            If result = 5 Then
                If CheckSessionStatus(Servername, Me.IsInteractive) Then
                    If New CredentialManager.CredUI().IsRegistryAccessAllowed(Servername, "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall") Then
                        result = NetUserGetLocalGroups(Servername, username, 0, 1, bufptr, _
                       -1, entriesRead, totalEntries)
                        If result = 0 Then
                            ' For "Users", success of the call alone means membership, so the
                            ' method returns before the list is read.
                            If tempgroupname = "Users" Then
                                Isuser = True
                                Return Isuser
                            End If
                            For itr As Integer = 0 To entriesRead - 1 Step 1
                                ' i is the byte offset of the current record and grows by one
                                ' struct size per entry.
                                iptr = New System.IntPtr(bufptr.ToInt64 + i)
                                groupinfo = CType(System.Runtime.InteropServices.Marshal. _
                                PtrToStructure(iptr, GetType(LOCALGROUP_USERS_INFO_0)), _
                                LOCALGROUP_USERS_INFO_0)

                                i = i + System.Runtime.InteropServices.Marshal.SizeOf(GetType(LOCALGROUP_USERS_INFO_0))

                                If tempgroupname = "Users" Then
                                    Isuser = True
                                    Exit For
                                End If
                                ' An ordinal, case-sensitive comparison, so tempgroupname must
                                ' match the exact casing the API returns, e.g. "Administrators".
                                If String.Equals(groupinfo.GroupName, tempgroupname) Then
                                    Isuser = True
                                    Exit For
                                End If
                            Next
                            NetApiBufferFree(bufptr)
                        End If
                    End If
                End If
            Else
                ' Failures other than access denied, such as an unknown user, get one retry after
                ' any buffer is freed.
                If result <> 0 Then
                    If bufptr <> IntPtr.Zero Then NetApiBufferFree(bufptr)
                    result = NetUserGetLocalGroups(Servername, username, 0, 1, bufptr, _
                    -1, entriesRead, totalEntries)
                End If
                If result = 0 Then
                    If tempgroupname = "Users" Then
                        Isuser = True
                        Return Isuser
                    End If
                    For itr As Integer = 0 To entriesRead - 1 Step 1
                        iptr = New System.IntPtr(bufptr.ToInt64 + i)
                        groupinfo = CType(System.Runtime.InteropServices.Marshal. _
                        PtrToStructure(iptr, GetType(LOCALGROUP_USERS_INFO_0)), _
                        LOCALGROUP_USERS_INFO_0)

                        i = i + System.Runtime.InteropServices.Marshal.SizeOf(GetType(LOCALGROUP_USERS_INFO_0))

                        If tempgroupname = "Users" Then
                            Isuser = True
                            Exit For
                        End If
                        If String.Equals(groupinfo.GroupName, tempgroupname) Then
                            Isuser = True
                            Exit For
                        End If
                    Next
                    NetApiBufferFree(bufptr)
                End If

            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "CheckBultinGroupMembership")
        End Try
        Return Isuser
    End Function

    ''' <summary>
    ''' Cancelling only sets blnCollectionCancelled; no work is stopped here.
    ''' </summary>
    Private Sub objProcessingDlg_onReportCollectionCanceled() Handles objProcessingDlg.onReportCollectionCanceled
        blnCollectionCancelled = True
    End Sub

    ''' <summary>
    ''' Returns True when the group with CurrentGroupSID is BUILTIN\Administrators itself or a
    ''' member of it. The check runs only when the assigned server is the assigned domain controller
    ''' and returns False otherwise.
    ''' </summary>
    Public Function IsGroupMemberOfAdminstrator(ByVal CurrentGroupSID As String) As Boolean
        Dim GroupType As Integer
        Dim GroupName As String
        Dim AdminToken As Integer
        Dim AdminPath As String
        Dim objEntry As DirectoryEntry
        Dim objResult As Object
        Dim IsMember As Boolean
        Dim strTemp As String
        Dim GroupToken As Integer
        Dim GroupPath As String = String.Empty
        IsMember = False
        AdminPath = String.Empty
        strTemp = String.Empty
        AdminToken = 0
        GroupToken = 0
        GroupName = String.Empty
        Try
            If AssignedServerName = AssignedDomainController Then
                ' The SID is turned into an account name, and both groups are then resolved to
                ' directory paths; an empty path for either group ends the check with False.
                Call TranslateAccountSidwithouttype(CurrentGroupSID, AssignedServerName, GroupName)
                Call GetGroupPathInDomainController("BUILTIN/ADMINISTRATORS", AdminPath)
                If Not AdminPath = "" Then
                    Call GetGroupPathInDomainController(GroupName, GroupPath)
                    If Not GroupPath = "" Then
                        GetGroupTokenFrompath(AdminPath, AdminToken)
                        GetGroupTokenFrompath(GroupPath, GroupToken)
                        ' Equal tokens mean the two paths name the same group. Two zero tokens are
                        ' not taken as a match, so a failed token lookup for both groups does not
                        ' count as membership.
                        If Not (AdminToken = 0 And GroupToken = 0) Then
                            If AdminToken = GroupToken Then
                                IsMember = True
                                Exit Try
                            End If
                        End If
                        ' Unless GetGroupTypeFromPath reports type 2 for the Administrators path,
                        ' the directory is asked through the ADSI ismember method whether
                        ' GroupPath is a member.
                        GetGroupTypeFromPath(AdminPath, GroupType)
                        If Not GroupType = 2 Then
                            ' When blnHasRights is False, the entry is bound with strDomainUserName and strDomainPassword as
                            ' user name and password.
                            If blnHasRights Then
                                objEntry = New DirectoryEntry(AdminPath)
                            Else
                                objEntry = New DirectoryEntry(AdminPath, strDomainUserName, strDomainPassword)
                            End If
                            ' The ismember result comes back through late binding under Option
                            ' Strict Off; an error here is caught and logged, leaving False.
                            objResult = objEntry.Invoke("ismember", GroupPath)
                            If objResult = True Then
                                IsMember = True
                                Exit Try
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsGroupMemberOfAdminstrator")
        Finally
            ' References are cleared on every exit, including the Exit Try taken on a match.
            objResult = Nothing
            GroupPath = Nothing
            AdminPath = Nothing
            strTemp = Nothing
            objEntry = Nothing
        End Try
        Return IsMember
    End Function


    ''' <summary>
    ''' Removes the first occurrence of sourcestring from inputstring, compared case-insensitively.
    ''' This is done only for strings that contain a slash or backslash and do not begin with one.
    ''' </summary>
    Public Function RemoveFirstOccurence(ByVal inputstring As String, ByVal sourcestring As String, ByVal DestinationString As String) As String
        Dim arrstrTable() As String
        Dim ResultString As String = String.Empty
        Dim TempString As String = String.Empty
        Dim i As Integer
        Try
            TempString = inputstring

            If TempString.Contains("\") Or TempString.Contains("/") Then
                If (Not TempString.StartsWith("\")) And (Not TempString.StartsWith("/")) Then
                    ' Split with a limit of 2 stops at the first match and keeps the rest whole,
                    ' so joining the non-empty parts drops only that match. Example:
                    ' "MyHost\C$\Data" with sourcestring "myhost\" gives "" and "C$\Data",
                    ' returned as "C$\Data".
                    arrstrTable = Split(TempString, sourcestring, 2, CompareMethod.Text)
                    If Not arrstrTable Is Nothing Then
                        If arrstrTable.Length = 0 Then
                            ResultString = arrstrTable(0)
                        Else
                            TempString = String.Empty
                            For i = 0 To arrstrTable.Length - 1 Step 1
                                If Not String.IsNullOrEmpty(arrstrTable(i)) Then
                                    TempString = TempString + arrstrTable(i)
                                End If
                            Next
                            ResultString = TempString
                        End If
                    End If
                End If
            End If
            ' An empty result falls back to inputstring unchanged; this covers input equal to
            ' sourcestring, input without a separator and input starting with one.
            If String.IsNullOrEmpty(ResultString) Then
                ResultString = inputstring
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "RemoveFirstOccurence")
        End Try
        RemoveFirstOccurence = ResultString
    End Function
    ''' <summary>
    ''' Inserts one five-value row (server, share, folder name, stored path, owner) into tablename.
    ''' Returns True after the insert runs, and False when the connection cannot be opened or the
    ''' insert throws.
    ''' </summary>
    Private Function StoreFolderPropertiesInSQL(ByVal tablename As String, ByVal servername As String, ByVal sharename As String, ByVal foldername As String, ByVal folderpath As String, ByVal ownername As String, ByVal auditingentries As String, ByVal folderpermission As String) As Boolean
        Dim tempfolderpath As String = String.Empty
        Dim sqlstring As String
        Dim sqlcmd As SqlCommand
        Dim SQLconn As SqlConnection = New SqlConnection
        Try
            ' GetSharePathFromUNCPathForStoring converts folderpath into the form kept in the
            ' database, and that converted value, not folderpath, is what is written.
            Call GetSharePathFromUNCPathForStoring(folderpath, tempfolderpath)


            ' The connection opens on Master, but the three-part name in the statement targets the
            ' NTFSSecurityAuditor-<machine name> database directly. No column list is given, so
            ' the table must have exactly five columns in this order.
            If mGlob.OpenSQLConnection(SQLconn, "Master") Then
                ' tablename and the machine name become part of the SQL text, so they must form
                ' valid identifiers; only the row values are bound as parameters.
                sqlstring = "Insert into [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo." & tablename & " values (@p0,@p1,@p2,@p3,@p4)"
                sqlcmd = New SqlCommand(sqlstring, SQLconn)
                ' Nothing arguments are stored as empty strings rather than left as unset
                ' parameters.
                sqlcmd.Parameters.AddWithValue("@p0", If(servername, String.Empty))
                sqlcmd.Parameters.AddWithValue("@p1", If(sharename, String.Empty))
                sqlcmd.Parameters.AddWithValue("@p2", If(foldername, String.Empty))
                sqlcmd.Parameters.AddWithValue("@p3", If(tempfolderpath, String.Empty))
                sqlcmd.Parameters.AddWithValue("@p4", If(ownername, String.Empty))
                sqlcmd.ExecuteNonQuery()
                If Not Err.Number = 0 Then
                    sqlcmd.Cancel()
                    StoreFolderPropertiesInSQL = False
                    WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFolderPropertiesInSQL")
                End If
                StoreFolderPropertiesInSQL = True
            End If
            mGlob.CloseSQLConnection(SQLconn, True)
        Catch ex As Exception
            StoreFolderPropertiesInSQL = False
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFolderPropertiesInSQL")
        Finally
            SQLconn = Nothing
            sqlcmd = Nothing
            tempfolderpath = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Inserts one permission row into tablename with an explicit column list. ownername fills
    ''' [User/Group Name], auditingentries fills [Effective Permissions] and permissionapplicablily
    ''' fills [Type (Inherited &amp; Explicit)]. Returns True after the insert, and False when the
    ''' connection fails or the insert throws.
    ''' </summary>
    Private Function StoreFolderSecuritySQL(ByVal tablename As String, ByVal servername As String, ByVal sharename As String, ByVal foldername As String, ByVal folderpath As String, ByVal ownername As String, ByVal auditingentries As String, ByVal folderpermission As String, ByVal key As String, ByVal permissionapplicablily As String) As Boolean
        Dim sqlstring As String = String.Empty
        Dim sqlcmd As SqlCommand
        Dim flag As Boolean = False
        Dim SqlConn As New SqlConnection
        Dim strTemp As String = String.Empty
        Try
            Call GetSharePathFromUNCPathForStoring(folderpath, strTemp)

            ' Unlike StoreFolderPropertiesInSQL, this opens the connection directly on the auditor
            ' database, which the statement also names in full.
            If mGlob.OpenSQLConnection(SqlConn, "NTFSSecurityAuditor-" & My.Computer.Name) Then
                sqlstring = "Insert into [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo." & tablename & "([Host Name],[SecShareName],[SecFolderName],[SecFolderPath],[User/Group Name],[Effective Permissions] ,[Type (Inherited & Explicit)]) values (@p0,@p1,@p2,@p3,@p4,@p5,@p6 )"
                sqlcmd = New SqlCommand(sqlstring, SqlConn)
                ' Each value is bound as a parameter, with Nothing stored as an empty string; the
                ' converted path in strTemp goes to [SecFolderPath].
                sqlcmd.Parameters.AddWithValue("@p0", If(servername, String.Empty))
                sqlcmd.Parameters.AddWithValue("@p1", If(sharename, String.Empty))
                sqlcmd.Parameters.AddWithValue("@p2", If(foldername, String.Empty))
                sqlcmd.Parameters.AddWithValue("@p3", If(strTemp, String.Empty))
                sqlcmd.Parameters.AddWithValue("@p4", If(ownername, String.Empty))
                sqlcmd.Parameters.AddWithValue("@p5", If(auditingentries, String.Empty))
                sqlcmd.Parameters.AddWithValue("@p6", If(permissionapplicablily, String.Empty))
                sqlcmd.ExecuteNonQuery()
                If Not Err.Number = 0 Then
                    flag = False
                    sqlcmd.Cancel()
                    WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFolderSecuritySQL")
                End If
                flag = True
            End If
            mGlob.CloseSQLConnection(SqlConn, True)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFolderSecuritySQL")
        Finally
            SqlConn = Nothing
            sqlcmd = Nothing
            strTemp = Nothing
        End Try
        Return flag
    End Function
    ''' <summary>
    ''' Inserts one row for a folder or file into six named columns. foldertype fills [Folder/File
    ''' Type] and the stored form of folderpath fills [Folder/File Path]. Returns True once the
    ''' insert runs, and False when the connection fails or the insert throws.
    ''' </summary>
    Private Function StoreFilePropertiesInSQL(ByVal tablename As String, ByVal servername As String, ByVal sharename As String, ByVal foldername As String, ByVal foldertype As String, ByVal folderpath As String, ByVal ownername As String) As Boolean
        Dim sqlstring As String = String.Empty
        Dim sqlcmd As SqlCommand
        Dim SqlConn As New SqlConnection
        Dim strTemp As String = String.Empty

        Try
            Call GetSharePathFromUNCPathForStoring(folderpath, strTemp)


            ' The connection opens on the NTFSSecurityAuditor-<machine name> database, which the
            ' statement also names in full alongside tablename.
            If mGlob.OpenSQLConnection(SqlConn, "NTFSSecurityAuditor-" & My.Computer.Name) Then
                sqlstring = "Insert into [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo." & tablename & "([Host Name],[Share Name],[Folder/File Name],[Folder/File Type],[Folder/File Path],[Owner] ) values (@p0,@p1,@p2,@p3,@p4,@p5 )"
                sqlcmd = New SqlCommand(sqlstring, SqlConn)
                sqlcmd.Parameters.AddWithValue("@p0", If(servername, String.Empty))
                sqlcmd.Parameters.AddWithValue("@p1", If(sharename, String.Empty))
                sqlcmd.Parameters.AddWithValue("@p2", If(foldername, String.Empty))
                sqlcmd.Parameters.AddWithValue("@p3", If(foldertype, String.Empty))
                sqlcmd.Parameters.AddWithValue("@p4", If(strTemp, String.Empty))
                sqlcmd.Parameters.AddWithValue("@p5", If(ownername, String.Empty))
                sqlcmd.ExecuteNonQuery()
                If Not Err.Number = 0 Then
                    sqlcmd.Cancel()
                    StoreFilePropertiesInSQL = False
                    WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFilePropertiesSQL-recorsetstore")
                End If
                StoreFilePropertiesInSQL = True
            End If
            mGlob.CloseSQLConnection(SqlConn, True)
        Catch ex As Exception
            StoreFilePropertiesInSQL = False
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFilePropertiesSQL")
        Finally
            SqlConn = Nothing
            sqlcmd = Nothing
            strTemp = Nothing
        End Try
    End Function
End Class
