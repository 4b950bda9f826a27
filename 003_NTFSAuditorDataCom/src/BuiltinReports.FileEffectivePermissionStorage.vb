' Works out each account's effective NTFS permissions on a file or folder and writes them to the
' report database as one row per right. The ACL reader goes through the access rules of the path
' and sorts each SID into a user, group or well-known-SID dictionary. It files each rule's
' permission text under a key made of the SID plus a suffix that marks allow or deny and inherited
' or explicit. The two Store methods read those four keys per SID, combine allow with deny through
' two InterSectGrouprights passes, and write the '#'-separated rights either directly for an MDB
' back end or as bulk-insert queries for SQL. AssignedServerName is set by the ACL reader from the
' path and read by both Store methods for name lookups, so it must be set before they run.
Imports NTFSAuditorCommon
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.DirectoryServices
Imports System.Text
Imports System.Threading
Imports Microsoft.VisualBasic.Compatibility
Partial Public Class BuiltinReports

    ''' <summary>
    ''' Compared with a folder path in GetSharePathFromUNCPathForStoring; a path equal to it keeps
    ''' its full value as the share path instead of being cut back to its parent.
    ''' </summary>
    Private strReportRootFolder As String

#Region "Class member declarations"


    ''' <summary>
    ''' Read only by the Report225 branch of the ACL reader. Each key is an account name to resolve
    ''' to a SID and is compared with the translated name. When present, the first item of its list
    ''' is the server tried first for the lookup.
    ''' </summary>
    Private dctSelectedAccounts As Dictionary(Of String, List(Of String))
#End Region


    ''' <summary>
    ''' Description: Stores the effective permission for each account.
    ''' </summary>
    ''' <param name="pSourceDictionary">Specifies the ACE list.</param>
    ''' <param name="pUserSid">Specifies the SID of the account.</param>
    ''' <remarks></remarks>
    Private Sub StoreEffectivePermissionForUser_File(ByVal pSourceDictionary As Dictionary(Of String, String), _
    ByRef pUserSid As String, ByRef pServerName As String, ByRef pFolderPath As String, _
    ByRef pShareName As String, ByRef pUserGroupName As String)
        ' Ends up holding the second-pass result, optionally extended with the two administrator
        ' rights, and is then split on '#' into one row per right.
        Dim strEffectivePermission As String = String.Empty

        Dim strAllowAccessList As String = String.Empty
        Dim strAllowAccessListNI As String = String.Empty
        Dim strDenyAccessList As String = String.Empty
        Dim strDenyAccessListNI As String = String.Empty

        Dim arrPermissionSplitVariable() As String
        Dim intCounter As Integer
        Dim isDataFound As Boolean

        ' Only used for SQL: the queued deleted-account entries joined with ';' for
        ' InsertBulkFileSecurity.
        Dim strDeletedAccounts As String
        ' Passed to every CreateFileSecBulkInsertQuery call for this account so entries from all
        ' its rows are gathered in one list.
        Dim listOfDeletedAccount As New List(Of String)
        Dim strclassdata As String = String.Empty
        Try
            strAllowAccessList = String.Empty
            strDenyAccessList = String.Empty
            strEffectivePermission = String.Empty


            ' A SID can have up to four entries, written by the ACL reader: inherited allow and
            ' deny under the ALLOW and DENY suffixes, explicit allow and deny under "$AllowNI" and
            ' "$DenyNI". TryGetValue sets the variable to Nothing when the key is missing, so the
            ' String.Empty set earlier does not survive an absent entry.
            pSourceDictionary.TryGetValue(pUserSid & BuiltinReports.ALLOW, strAllowAccessList)
            pSourceDictionary.TryGetValue(pUserSid & BuiltinReports.DENY, strDenyAccessList)
            ' The "NI" keys hold only rules that are not inherited, so each SID's explicit grants
            ' and denies stay apart from its inherited ones until the second pass.
            pSourceDictionary.TryGetValue(pUserSid & "$AllowNI", strAllowAccessListNI)
            pSourceDictionary.TryGetValue(pUserSid & "$DenyNI", strDenyAccessListNI)

            ' The ACL reader puts each rule's text in front of what it already held for the same
            ' key, so one right can occur several times; removing repeats first keeps the
            ' intersection and the rows free of duplicates.
            strAllowAccessList = RemoveRepeatedPermissionsFromString(strAllowAccessList)
            strDenyAccessList = RemoveRepeatedPermissionsFromString(strDenyAccessList)
            strAllowAccessListNI = RemoveRepeatedPermissionsFromString(strAllowAccessListNI)
            strDenyAccessListNI = RemoveRepeatedPermissionsFromString(strDenyAccessListNI)

            'Generate the effective permission for the account
            InterSectGrouprights(strAllowAccessList, strDenyAccessList, strEffectivePermission)
            ' The inherited result is appended to the explicit allow list, so the second
            ' InterSectGrouprights call weighs the explicit deny list against inherited and
            ' explicit grants together.
            strAllowAccessListNI = strAllowAccessListNI & strEffectivePermission


            'Now generate the effective permission without considering this/subfolder & files
            InterSectGrouprights(strAllowAccessListNI, strDenyAccessListNI, strclassdata)
            ' The concatenation above can bring the same right in from both lists, so the
            ' second-pass result is deduplicated again.
            strclassdata = RemoveRepeatedPermissionsFromString(strclassdata)


            ' The first-pass result is discarded here; it reaches the output only through the
            ' explicit allow list it was appended to.
            strEffectivePermission = ""
            strEffectivePermission = strEffectivePermission & strclassdata
            ' remove the multiple occurance of hash
            strEffectivePermission = RemoveRepeatedPermissionsFromString(strEffectivePermission)

            ' New SecurityIdentifier throws when pUserSid is not a valid SID string; the Catch
            ' logs it and no row is written for this account.
            Dim userSID As New SecurityIdentifier(pUserSid)
            Dim strAccountName As String = String.Empty
            Dim strAccountType As String = String.Empty
            'Members of the administrators group also get "Read Permissions" and "Change Permissions"
            Call TranslateAccountSid(userSID, AssignedServerName, strAccountName, strAccountType)
            ' Only an account translated as "User" is checked for administrator membership, and
            ' the name is resolved against AssignedServerName.
            If strAccountType = "User" Then
                isDataFound = IsMemberOfAdminstrator(strAccountName)
                If isDataFound = True Then
                    ' The two names are added with '#' terminators so the text keeps the same
                    ' '#'-separated form as the rest of the list.
                    strEffectivePermission = strEffectivePermission & "Read Permissions" & "#" & "Change Permissions" & "#"
                End If
            End If

            'Split the effective permission now
            arrPermissionSplitVariable = Split(strEffectivePermission, "#")


            ' Both back ends follow the same three rules: an empty list gives a row with an empty
            ' permission, full control gives a single "Full control" row, and otherwise each
            ' non-empty element becomes its own row.
            If ADConnectionManager.BackEndDatabase = modGlobal.DatabaseType.MDB Then
                'If the effective permission is contains "No Permission" record add it
                If IsEmptyList(arrPermissionSplitVariable) = True Then
                    ' The empty permission argument still records the account on this path, so an
                    ' account with no effective right appears in the report.
                    StoreFileDirUserGroupEffectivePermissions(strSecurityTableName, AssignedServerName, pServerName, pFolderPath, pShareName, _
                    strAccountName, "", "", "", pUserGroupName)
                End If

                ' When IsFullControl is true only the "Full control" row is written, not one row
                ' per individual right.
                If IsFullControl(arrPermissionSplitVariable) = True Then
                    StoreFileDirUserGroupEffectivePermissions(strSecurityTableName, AssignedServerName, pServerName, pFolderPath, pShareName, _
                    strAccountName, "Full control", "", "", pUserGroupName)
                Else
                    For intCounter = 0 To arrPermissionSplitVariable.Length - 1
                        ' Split leaves an empty element after a trailing '#': "Read
                        ' Permissions#Change Permissions#" gives "Read Permissions", "Change
                        ' Permissions" and "", and this test skips the last.
                        If arrPermissionSplitVariable(intCounter) <> "" Then
                            StoreFileDirUserGroupEffectivePermissions(strSecurityTableName, AssignedServerName, pServerName, pFolderPath, pShareName, _
                            strAccountName, arrPermissionSplitVariable(intCounter), "", "", pUserGroupName)
                        End If
                    Next

                End If
            ElseIf ADConnectionManager.BackEndDatabase = modGlobal.DatabaseType.SQL Then

                ' The SQL path queues rows through CreateFileSecBulkInsertQuery instead of writing
                ' them at once; listOfDeletedAccount collects entries across every call for this
                ' account.
                If IsEmptyList(arrPermissionSplitVariable) = True Then
                    CreateFileSecBulkInsertQuery(strSecurityTableName, AssignedServerName, pServerName, pFolderPath, pShareName, _
                    strAccountName, "", "", "", pUserGroupName, listOfDeletedAccount)
                End If

                ' Same full-control rule as the MDB branch: one "Full control" row replaces the
                ' per-right rows.
                If IsFullControl(arrPermissionSplitVariable) = True Then
                    CreateFileSecBulkInsertQuery(strSecurityTableName, AssignedServerName, pServerName, pFolderPath, pShareName, _
                    strAccountName, "Full control", "", "", pUserGroupName, listOfDeletedAccount)
                Else
                    For intCounter = 0 To arrPermissionSplitVariable.Length - 1
                        If arrPermissionSplitVariable(intCounter) <> "" Then
                            CreateFileSecBulkInsertQuery(strSecurityTableName, AssignedServerName, pServerName, pFolderPath, pShareName, _
                            strAccountName, arrPermissionSplitVariable(intCounter), "", "", pUserGroupName, listOfDeletedAccount)

                        End If
                    Next

                End If
            End If

            'Create entry for deleted account
            If ADConnectionManager.BackEndDatabase = modGlobal.DatabaseType.SQL Then
                strDeletedAccounts = String.Empty
                If listOfDeletedAccount.Count > 0 Then
                    ' Entries are joined with ';', for example the entries A and B become "A;B".
                    strDeletedAccounts = String.Join(";", listOfDeletedAccount.ToArray)
                End If
                ' Called even when no entries were gathered, in which case it gets an empty
                ' string.
                InsertBulkFileSecurity(strSecurityTableName, strDeletedAccounts)
            End If
        Catch ex As Exception
            ' An exception ends this account after whatever rows were already written or queued;
            ' the log takes its number and text from the VB Err object, not from ex.
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", _
        "StoreEffectivePermissionForUser_File")
        End Try
       
    End Sub
   

    ''' <summary>
    ''' Description: Stores the effective permissions for a group.
    ''' </summary>
    ''' <param name="pSourceDictionary">Specifies the ACE list.</param>
    ''' <param name="pAccountSidAndUserDictionary">Specifies the accounts list retried from the ACL.</param>
    ''' <remarks></remarks>
    Private Sub StoreEffectivePermission_File(ByVal pSourceDictionary As Dictionary(Of String, String), _
    ByRef pAccountSidAndUserDictionary As Dictionary(Of String, String), ByRef pServerName As String, ByRef pFolderPath As String, _
    ByRef pShareName As String)
        Dim accountSid As String
        Dim strEffectivePermission As String = String.Empty
        Dim strAllowAccessList As String = String.Empty
        Dim strDenyAccessList As String = String.Empty
        Dim strAllowAccessListNI As String = String.Empty
        Dim strDenyAccessListNI As String = String.Empty
        Dim arrPermissionSplitVariable() As String
        Dim intCounter As Integer

        Dim strAccountName As String
        Dim strDeletedAccounts As String
        ' Shared by all accounts in the loop, so one bulk insert at the end covers every
        ' deleted-account entry gathered.
        Dim listOfDeletedAccount As New List(Of String)
        Dim strclassdata As String = String.Empty

        Try

            ' Each key is handled with the same two-pass combination as
            ' StoreEffectivePermissionForUser_File, but no administrator rights are added and
            ' every row gets the fixed text "Explicitly assigned group" as its last argument.
            For Each accountSid In pAccountSidAndUserDictionary.Keys
                ' The inherited lists are reset at the start of each pass; the explicit ones are
                ' not, but TryGetValue always assigns them, with Nothing when the key is absent,
                ' so no value carries over from the previous account.
                strAllowAccessList = String.Empty
                strDenyAccessList = String.Empty
                strEffectivePermission = String.Empty

                pSourceDictionary.TryGetValue(accountSid & BuiltinReports.ALLOW, strAllowAccessList)
                pSourceDictionary.TryGetValue(accountSid & BuiltinReports.DENY, strDenyAccessList)

                ' Explicit (not inherited) allow and deny entries for this SID, as filed by the
                ' ACL reader.
                pSourceDictionary.TryGetValue(accountSid & "$AllowNI", strAllowAccessListNI)
                pSourceDictionary.TryGetValue(accountSid & "$DenyNI", strDenyAccessListNI)

                strAllowAccessList = RemoveRepeatedPermissionsFromString(strAllowAccessList)
                strDenyAccessList = RemoveRepeatedPermissionsFromString(strDenyAccessList)
                strAllowAccessListNI = RemoveRepeatedPermissionsFromString(strAllowAccessListNI)
                strDenyAccessListNI = RemoveRepeatedPermissionsFromString(strDenyAccessListNI)

                ' First pass: inherited allow against inherited deny; its result is then appended
                ' to the explicit allow list.
                InterSectGrouprights(strAllowAccessList, strDenyAccessList, strEffectivePermission)
                strAllowAccessListNI = strAllowAccessListNI & strEffectivePermission

                ' Second pass: explicit deny against explicit plus inherited grants; this result
                ' becomes the account's effective permission.
                InterSectGrouprights(strAllowAccessListNI, strDenyAccessListNI, strclassdata)
                strclassdata = RemoveRepeatedPermissionsFromString(strclassdata)

                strEffectivePermission = ""
                strEffectivePermission = strEffectivePermission & strclassdata
                strEffectivePermission = RemoveRepeatedPermissionsFromString(strEffectivePermission)

                ' A key that is not a valid SID string throws here, and the Catch ends the whole
                ' loop, so later accounts and the deleted-account insert are skipped.
                Dim userSID As New SecurityIdentifier(accountSid)
                strAccountName = String.Empty

                ' Only the name is resolved, against AssignedServerName; the type is not needed
                ' because no administrator rights are added here.
                Call TranslateAccountSidwithouttype(userSID.Value, AssignedServerName, strAccountName)

                'Split the effective permission now
                arrPermissionSplitVariable = Split(strEffectivePermission, "#")
                ' Same three row rules as the user method: empty list, then full control, then one
                ' row per non-empty element.
                If ADConnectionManager.BackEndDatabase = modGlobal.DatabaseType.MDB Then

                    'If the effective permission is contains "No Permission" record add it
                    If IsEmptyList(arrPermissionSplitVariable) = True Then
                        ' An empty permission still records the account so it appears in the
                        ' report with no right.
                        StoreFileDirUserGroupEffectivePermissions(strSecurityTableName, AssignedServerName, pServerName, pFolderPath, pShareName, _
                        strAccountName, "", "", "", "Explicitly assigned group")
                    End If

                    If IsFullControl(arrPermissionSplitVariable) = True Then
                        StoreFileDirUserGroupEffectivePermissions(strSecurityTableName, AssignedServerName, pServerName, pFolderPath, pShareName, _
                        strAccountName, "Full control", "", "", "Explicitly assigned group")
                    Else
                        For intCounter = 0 To arrPermissionSplitVariable.Length - 1
                            If arrPermissionSplitVariable(intCounter) <> "" Then
                                StoreFileDirUserGroupEffectivePermissions(strSecurityTableName, AssignedServerName, pServerName, pFolderPath, pShareName, _
                                strAccountName, arrPermissionSplitVariable(intCounter), "", "", "Explicitly assigned group")
                            End If
                        Next


                    End If

                ElseIf ADConnectionManager.BackEndDatabase = modGlobal.DatabaseType.SQL Then

                    'If the effective permission is contains "No Permission" record add it
                    If IsEmptyList(arrPermissionSplitVariable) = True Then
                        ' The SQL path queues the rows; each call may add to the shared
                        ' listOfDeletedAccount.
                        CreateFileSecBulkInsertQuery(strSecurityTableName, AssignedServerName, pServerName, pFolderPath, pShareName, _
                        strAccountName, "", "", "", "Explicitly assigned group", listOfDeletedAccount)
                    End If

                    If IsFullControl(arrPermissionSplitVariable) = True Then
                        CreateFileSecBulkInsertQuery(strSecurityTableName, AssignedServerName, pServerName, pFolderPath, pShareName, _
                        strAccountName, "Full control", "", "", "Explicitly assigned group", listOfDeletedAccount)
                    Else
                        For intCounter = 0 To arrPermissionSplitVariable.Length - 1
                            If arrPermissionSplitVariable(intCounter) <> "" Then
                                CreateFileSecBulkInsertQuery(strSecurityTableName, AssignedServerName, pServerName, pFolderPath, pShareName, _
                                strAccountName, arrPermissionSplitVariable(intCounter), "", "", "Explicitly assigned group", listOfDeletedAccount)
                            End If
                        Next


                    End If

                End If
            Next

            'Create entry for deleted account
            If ADConnectionManager.BackEndDatabase = modGlobal.DatabaseType.SQL Then
                ' Unlike the user method, InsertBulkFileSecurity is only called when at least one
                ' entry was gathered.
                strDeletedAccounts = String.Empty
                If listOfDeletedAccount.Count > 0 Then

                    ' Entries are joined with ';', for example A and B become "A;B".
                    strDeletedAccounts = String.Join(";", listOfDeletedAccount.ToArray)
                    InsertBulkFileSecurity(strSecurityTableName, strDeletedAccounts)
                End If

            End If


        Catch ex As Exception
            ' Logged through the VB Err object; accounts after the failing one are not processed.
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", _
        "StoreEffectivePermission_File")
        End Try

    End Sub


   

    ''' <summary>
    ''' Any path for which NetworkHost.FileExists returns False, including one that does not exist,
    ''' is classed as TYPE_FOLDER.
    ''' </summary>
    Private Sub CheckResourceType(ByVal resrouceName As String, ByRef resourceType As String)

        Try
            If NetworkHost.FileExists(resrouceName) Then
                resourceType = TYPE_FILE
            Else
                resourceType = TYPE_FOLDER
            End If
        Catch ex As Exception
            ' On an exception resourceType keeps whatever value the caller passed in.
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", _
        "CheckResourceType")
        End Try


    End Sub

    ''' <summary>
    ''' Drops only the leading "\\" and keeps the rest of the path: "\\srv\share\a.txt" gives
    ''' "srv\share\a.txt".
    ''' </summary>
    Public Sub GetShareFolderNameFromUNCPathForFile(ByVal ShareFolderUNCPath As String, ByRef strShareName As String)
        Try
            ' A path that does not start with "\\" leaves strShareName as the caller passed it.
            If ShareFolderUNCPath.StartsWith("\\") Then
                strShareName = ShareFolderUNCPath.Remove(0, 2)
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", _
        "GetShareFolderNameFromUNCPathForFile")
        End Try
    End Sub

    ''' <summary>
    ''' Returns FolderUNCPath unchanged when it equals strReportRootFolder under an ordinal, case-sensitive
    ''' comparison. Otherwise Path.GetDirectoryName drops the last segment and "\\" is put in front
    ''' again; for example, the name "srv\share\docs" becomes "\\srv\share".
    ''' </summary>
    Private Sub GetSharePathFromUNCPathForStoring(ByVal FolderUNCPath As String, ByRef sharePath As String)
        ' Holds the intermediate path while it is cut back and prefixed; cleared in Finally.
        Dim warningAccessedFolderPath As String = String.Empty
        Try
            If Not String.Equals(strReportRootFolder, FolderUNCPath) Then

                warningAccessedFolderPath = GetShareFolderNameFromUNCPath(FolderUNCPath)
                warningAccessedFolderPath = System.IO.Path.GetDirectoryName(warningAccessedFolderPath)
                ' Any '/' in the parent path is turned into '\' before the "\\" prefix is added.
                warningAccessedFolderPath = "\\" & Replace(warningAccessedFolderPath, "/", "\")
                sharePath = warningAccessedFolderPath

            Else
                sharePath = FolderUNCPath
            End If

        Catch ex As Exception
            ' On an exception sharePath keeps the value the caller passed in.
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", _
        "GetSharePathFromUNCPathForStoring")
        Finally
            warningAccessedFolderPath = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Separates the users, groups and well known SIDs specified in the ACL of the folder/file
    ''' and collects their access.
    ''' </summary>
    ''' <param name="pFolderPath">Folder path</param>
    ''' <param name="pResourceType">Type of the resource</param>
    ''' <param name="pLookupServerName">Server used to resolve the deleted accounts</param>
    ''' <remarks></remarks>
    Private Sub SeperateUserAndGroupsFromAceListUsingDictionary_FolderFile(ByRef pServerName As String, _
    ByRef pResourceType As String, _
    ByRef pFolderPath As String, _
    ByVal pLookupServerName As String)
        ' Directory security is read even when pResourceType names a file; pResourceType is only
        ' passed on to FillUserDictionaryAndModifySidDictionary_FOLDERFILE.
        Dim dirSecurity As System.Security.AccessControl.DirectorySecurity = Nothing
        Dim rules As System.Security.AccessControl.AuthorizationRuleCollection = Nothing
        Dim strCurrentAccountType As String = String.Empty
        Dim strCurrentSid As String = String.Empty
        Dim strServerName As String = String.Empty
        Dim strAccessType As String = String.Empty
        Dim strPermission As String = String.Empty
        ' The three access-list dictionaries map SID plus suffix to accumulated permission text,
        ' and the Store methods read them by the same four suffixes.
        Dim dictUserAccessList As New Dictionary(Of String, String)
        Dim dictGroupAccessList As New Dictionary(Of String, String)
        Dim dictWellKnownSidAccessList As New Dictionary(Of String, String)
        ' The three list dictionaries map each SID to itself and record it once, however many
        ' rules it has.
        Dim dictUserList As New Dictionary(Of String, String)
        Dim dictGroupList As New Dictionary(Of String, String)
        Dim dictWellKnownSidList As New Dictionary(Of String, String)
        Dim rule As System.Security.AccessControl.FileSystemAccessRule
        Try
            ' AssignedServerName is shared state: it is set here from the path's server and read
            ' by both Store methods for name lookups.
            strServerName = GetServerNameFromUNCPath(pFolderPath)
            AssignedServerName = strServerName
            dirSecurity = NetworkHost.GetDirectorySecurity(pFolderPath)

            ' Passing True twice returns both explicit and inherited rules, and asking for
            ' SecurityIdentifier makes IdentityReference.Value the SID string used in every key.
            rules = dirSecurity.GetAccessRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))
            For Each rule In rules

                'Modified to resolve SID using DLL 
                TranslateAccountSid(rule.IdentityReference, strServerName, strCurrentSid, strCurrentAccountType)
                ' The name returned in the third argument is not read again here; only
                ' strCurrentAccountType decides where the rule goes. The rights are turned into
                ' permission text that the Store methods later split on '#'.
                strAccessType = InterpretAccesMaskEffectiveRights(rule.FileSystemRights)
                strPermission = strAccessType

                ' Each rule lands in one of twelve slots: groups (including aliases), users or
                ' well-known SIDs, times allow or deny, times inherited or explicit. A type
                ' outside these four strings is skipped and leaves no entry for that SID.
                If rule.AccessControlType = System.Security.AccessControl.AccessControlType.Allow Then

                    '@107
                    If strCurrentAccountType = "Alias" Or strCurrentAccountType = "Group" Then
                        ' The ContainsKey check keeps Add from throwing when a second rule names
                        ' the same SID.
                        If dictGroupList.ContainsKey(rule.IdentityReference.Value) = False Then
                            dictGroupList.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                        End If
                        ' Inherited rules go under the ALLOW suffix and explicit ones under
                        ' "$AllowNI", which is the split the Store methods' two passes rely on.
                        If rule.IsInherited Then

                            If dictGroupAccessList.ContainsKey(rule.IdentityReference.Value & BuiltinReports.ALLOW) = False Then
                                dictGroupAccessList.Add(rule.IdentityReference.Value & BuiltinReports.ALLOW, strPermission)
                            Else

                                Dim tempPermission As String = String.Empty
                                Dim builder As New System.Text.StringBuilder()
                                dictGroupAccessList.TryGetValue(rule.IdentityReference.Value & BuiltinReports.ALLOW, tempPermission)
                                ' A later rule for the same SID and slot puts its text in front of
                                ' the stored text: stored "B" and new "A" give "AB". Repeats are
                                ' left for RemoveRepeatedPermissionsFromString in the Store
                                ' methods.
                                builder.Append(strPermission).Append(tempPermission)
                                dictGroupAccessList.Item(rule.IdentityReference.Value & BuiltinReports.ALLOW) = builder.ToString
                                builder = Nothing
                                tempPermission = Nothing
                            End If


                        Else

                            ' Explicit allow for a group: the same create-or-prepend pattern under
                            ' "$AllowNI".
                            If dictGroupAccessList.ContainsKey(rule.IdentityReference.Value & "$AllowNI") = False Then
                                dictGroupAccessList.Add(rule.IdentityReference.Value & "$AllowNI", strPermission)
                            Else

                                Dim tempPermission As String = String.Empty
                                Dim builder As New System.Text.StringBuilder()
                                dictGroupAccessList.TryGetValue(rule.IdentityReference.Value & "$AllowNI", tempPermission)
                                builder.Append(strPermission).Append(tempPermission)
                                dictGroupAccessList.Item(rule.IdentityReference.Value & "$AllowNI") = builder.ToString
                                builder = Nothing
                                tempPermission = Nothing
                            End If

                        End If
                        'END_1

                        '@107
                    ElseIf strCurrentAccountType = "User" Then
                        ' Users follow the same pattern in their own pair of dictionaries, so a
                        ' SID's entries never mix across account kinds.
                        If dictUserList.ContainsKey(rule.IdentityReference.Value) = False Then
                            dictUserList.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                        End If
                        If rule.IsInherited Then


                            If dictUserAccessList.ContainsKey(rule.IdentityReference.Value & BuiltinReports.ALLOW) = False Then
                                dictUserAccessList.Add(rule.IdentityReference.Value & BuiltinReports.ALLOW, strPermission)
                            Else
                                Dim tempPermission As String = String.Empty
                                Dim builder As New System.Text.StringBuilder()
                                dictUserAccessList.TryGetValue(rule.IdentityReference.Value & BuiltinReports.ALLOW, tempPermission)
                                builder.Append(strPermission).Append(tempPermission)
                                dictUserAccessList.Item(rule.IdentityReference.Value & BuiltinReports.ALLOW) = builder.ToString
                                builder = Nothing
                                tempPermission = Nothing
                            End If


                        Else

                            If dictUserAccessList.ContainsKey(rule.IdentityReference.Value & "$AllowNI") = False Then
                                dictUserAccessList.Add(rule.IdentityReference.Value & "$AllowNI", strPermission)
                            Else
                                Dim tempPermission As String = String.Empty
                                Dim builder As New System.Text.StringBuilder()
                                dictUserAccessList.TryGetValue(rule.IdentityReference.Value & "$AllowNI", tempPermission)
                                builder.Append(strPermission).Append(tempPermission)
                                dictUserAccessList.Item(rule.IdentityReference.Value & "$AllowNI") = builder.ToString
                                builder = Nothing
                                tempPermission = Nothing
                            End If

                        End If
                        'END_2
                        '@107
                    ElseIf strCurrentAccountType = "Well Known Sid" Then
                        ' Well-known SIDs get their own pair of dictionaries, filled the same way.
                        If dictWellKnownSidList.ContainsKey(rule.IdentityReference.Value) = False Then
                            dictWellKnownSidList.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                        End If
                        If rule.IsInherited Then

                            If dictWellKnownSidAccessList.ContainsKey(rule.IdentityReference.Value & BuiltinReports.ALLOW) = False Then
                                dictWellKnownSidAccessList.Add(rule.IdentityReference.Value & BuiltinReports.ALLOW, strPermission)
                            Else

                                Dim tempPermission As String = String.Empty
                                Dim builder As New System.Text.StringBuilder()
                                dictWellKnownSidAccessList.TryGetValue(rule.IdentityReference.Value & BuiltinReports.ALLOW, tempPermission)
                                builder.Append(strPermission).Append(tempPermission)
                                dictWellKnownSidAccessList.Item(rule.IdentityReference.Value & BuiltinReports.ALLOW) = builder.ToString
                                builder = Nothing
                                tempPermission = Nothing
                            End If


                        Else

                            If dictWellKnownSidAccessList.ContainsKey(rule.IdentityReference.Value & "$AllowNI") = False Then
                                dictWellKnownSidAccessList.Add(rule.IdentityReference.Value & "$AllowNI", strPermission)
                            Else

                                Dim tempPermission As String = String.Empty
                                Dim builder As New System.Text.StringBuilder()
                                dictWellKnownSidAccessList.TryGetValue(rule.IdentityReference.Value & "$AllowNI", tempPermission)
                                builder.Append(strPermission).Append(tempPermission)
                                dictWellKnownSidAccessList.Item(rule.IdentityReference.Value & "$AllowNI") = builder.ToString
                                builder = Nothing
                                tempPermission = Nothing
                            End If

                        End If
                    End If
                    'END_3

                Else


                    ' @107
                    If strCurrentAccountType = "Alias" Or strCurrentAccountType = "Group" Then
                        ' Deny rules mirror the allow side, with DENY for inherited rules and
                        ' "$DenyNI" for explicit ones.
                        If dictGroupList.ContainsKey(rule.IdentityReference.Value) = False Then
                            dictGroupList.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                        End If

                        If rule.IsInherited Then

                            ' DENY is the same constant the Store methods read as
                            ' BuiltinReports.DENY.
                            If dictGroupAccessList.ContainsKey(rule.IdentityReference.Value & DENY) = False Then
                                dictGroupAccessList.Add(rule.IdentityReference.Value & DENY, strPermission)
                            Else

                                Dim tempPermission As String = String.Empty
                                Dim builder As New System.Text.StringBuilder()
                                dictGroupAccessList.TryGetValue(rule.IdentityReference.Value & DENY, tempPermission)
                                builder.Append(strPermission).Append(tempPermission)
                                dictGroupAccessList.Item(rule.IdentityReference.Value & DENY) = builder.ToString
                                builder = Nothing
                                tempPermission = Nothing
                            End If


                        Else

                            ' Explicit group denies are prepended in the same way as the allow
                            ' entries.
                            If dictGroupAccessList.ContainsKey(rule.IdentityReference.Value & "$DenyNI") = False Then
                                dictGroupAccessList.Add(rule.IdentityReference.Value & "$DenyNI", strPermission)
                            Else

                                Dim tempPermission As String = String.Empty
                                Dim builder As New System.Text.StringBuilder()
                                dictGroupAccessList.TryGetValue(rule.IdentityReference.Value & "$DenyNI", tempPermission)
                                builder.Append(strPermission).Append(tempPermission)
                                dictGroupAccessList.Item(rule.IdentityReference.Value & "$DenyNI") = builder.ToString
                                builder = Nothing
                                tempPermission = Nothing
                            End If

                        End If
                        'END_4

                        ' @107
                    ElseIf strCurrentAccountType = "User" Then
                        If dictUserList.ContainsKey(rule.IdentityReference.Value) = False Then
                            dictUserList.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                        End If
                        If rule.IsInherited Then


                            ' User denies use the same create-or-prepend step as every other slot.
                            If dictUserAccessList.ContainsKey(rule.IdentityReference.Value & DENY) = False Then
                                dictUserAccessList.Add(rule.IdentityReference.Value & DENY, strPermission)
                            Else

                                Dim tempPermission As String = String.Empty
                                Dim builder As New System.Text.StringBuilder()
                                dictUserAccessList.TryGetValue(rule.IdentityReference.Value & DENY, tempPermission)
                                builder.Append(strPermission).Append(tempPermission)
                                dictUserAccessList.Item(rule.IdentityReference.Value & DENY) = builder.ToString
                                builder = Nothing
                                tempPermission = Nothing
                            End If


                        Else

                            If dictUserAccessList.ContainsKey(rule.IdentityReference.Value & "$DenyNI") = False Then
                                dictUserAccessList.Add(rule.IdentityReference.Value & "$DenyNI", strPermission)
                            Else

                                Dim tempPermission As String = String.Empty
                                Dim builder As New System.Text.StringBuilder()
                                dictUserAccessList.TryGetValue(rule.IdentityReference.Value & "$DenyNI", tempPermission)
                                builder.Append(strPermission).Append(tempPermission)
                                dictUserAccessList.Item(rule.IdentityReference.Value & "$DenyNI") = builder.ToString
                                builder = Nothing
                                tempPermission = Nothing
                            End If

                        End If
                        'END_5

                        ' @107
                    ElseIf strCurrentAccountType = "Well Known Sid" Then
                        If dictWellKnownSidList.ContainsKey(rule.IdentityReference.Value) = False Then
                            dictWellKnownSidList.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                        End If
                        If rule.IsInherited Then

                            If dictWellKnownSidAccessList.ContainsKey(rule.IdentityReference.Value & DENY) = False Then
                                dictWellKnownSidAccessList.Add(rule.IdentityReference.Value & DENY, strPermission)
                            Else

                                Dim tempPermission As String = String.Empty
                                Dim builder As New System.Text.StringBuilder()
                                dictWellKnownSidAccessList.TryGetValue(rule.IdentityReference.Value & DENY, tempPermission)
                                builder.Append(strPermission).Append(tempPermission)
                                dictWellKnownSidAccessList.Item(rule.IdentityReference.Value & DENY) = builder.ToString
                                builder = Nothing
                                tempPermission = Nothing
                            End If


                        Else

                            If dictWellKnownSidAccessList.ContainsKey(rule.IdentityReference.Value & "$DenyNI") = False Then
                                dictWellKnownSidAccessList.Add(rule.IdentityReference.Value & "$DenyNI", strPermission)
                            Else

                                Dim tempPermission As String = String.Empty
                                Dim builder As New System.Text.StringBuilder()
                                dictWellKnownSidAccessList.TryGetValue(rule.IdentityReference.Value & "$DenyNI", tempPermission)
                                builder.Append(strPermission).Append(tempPermission)
                                dictWellKnownSidAccessList.Item(rule.IdentityReference.Value & "$DenyNI") = builder.ToString
                                builder = Nothing
                                tempPermission = Nothing
                            End If

                        End If
                        'END_6
                    End If
                End If

            Next


            ' Only Report225 adds the accounts named in dctSelectedAccounts and uses FILLUP_Custom. Every other
            ' report works from the access rules alone.
            If ReportId <> "Report225" Then

                ' Every other report passes the dictionaries on exactly as built from the access
                ' rules.
                FillUserDictionaryAndModifySidDictionary_FOLDERFILE(dictUserList, dictUserAccessList, dictGroupList, dictGroupAccessList, _
                dictWellKnownSidList, dictWellKnownSidAccessList, pServerName, pResourceType, pFolderPath)
            Else
                ' Each selected account is resolved to a SID, translated back to a name, and added
                ' with an empty entry only when the round trip gives the same name.
                Dim strSid As String

                ' The keys here are account names, not SIDs; each is looked up to a SID first.
                For Each strSid In dctSelectedAccounts.Keys
                    Dim strAccountSid As String = String.Empty
                    Dim strTranslatedAccount As String = String.Empty
                    Dim strTranslatedType As String = String.Empty
                    Dim itemlist As New List(Of String)
                    Dim strAccount As String = String.Empty
                    strAccount = strSid
                    ' The key comes from the same dictionary, so TryGetValue always finds it and
                    ' itemlist is the stored list.
                    dctSelectedAccounts.TryGetValue(strSid, itemlist)
                    ' Both values of IsInteractive take the same lookup: first the server in the
                    ' list's first item if it is not empty, then pLookupServerName if that gives
                    ' no SID. An empty list leaves strAccountSid empty, and the account is only
                    ' logged.
                    If IsInteractive <> "Y" Then
                        If itemlist.Count > 0 Then
                            If String.IsNullOrEmpty(itemlist(0).ToString) = False Then
                                strAccountSid = GetAccountSid(strSid, itemlist(0).ToString)
                            End If

                            If String.IsNullOrEmpty(strAccountSid) Then
                                strAccountSid = GetAccountSid(strSid, pLookupServerName)
                            End If
                        End If
                    Else
                        If itemlist.Count > 0 Then
                            If String.IsNullOrEmpty(itemlist(0).ToString) = False Then
                                strAccountSid = GetAccountSid(strSid, itemlist(0).ToString)
                            End If

                            If String.IsNullOrEmpty(strAccountSid) Then
                                strAccountSid = GetAccountSid(strSid, pLookupServerName)
                            End If
                        End If
                    End If
                    ' The SID is translated back to a name on pLookupServerName; a result equal to
                    ' UNKNOWN_ACCOUNT, ignoring case, is logged but processing goes on.
                    If String.IsNullOrEmpty(strAccountSid) = False Then
                        Dim userSID As New SecurityIdentifier(strAccountSid)

                        TranslateAccountSid(userSID, pLookupServerName, strTranslatedAccount, strTranslatedType)
                        ' The log number is read from the VB Err object; it does not come from
                        ' this lookup.
                        If String.Equals(strTranslatedAccount, UNKNOWN_ACCOUNT, System.StringComparison.InvariantCultureIgnoreCase) Then
                            Dim errNumber As Integer = Err.Number
                            mGlob.WriteToLog(errNumber, "Unable to translate the account" & Space(1) & strAccount & Space(1) & "on" & Space(1) & pLookupServerName, "Built-in Reports", "SeperateUserAndGroupsFromAceListUsingDictionaryFolderFile")
                        End If
                    Else
                        Dim errNumber As Integer = Err.Number
                        mGlob.WriteToLog(errNumber, "Unable to translate the account" & Space(1) & strAccount & Space(1) & "on" & Space(1) & pLookupServerName, "Built-in Reports", "SeperateUserAndGroupsFromAceListUsingDictionaryFolderFile")
                    End If


                    ' Only an account whose name survives the round trip, compared ignoring case,
                    ' is added. A failed translation leaves strTranslatedAccount empty or
                    ' different, so the account is left out.
                    If (String.Compare(strAccount, strTranslatedAccount, True) = 0) Then
                        Select Case strTranslatedType
                            Case "User"
                                ' A SID that is not yet listed has no key in the matching access
                                ' dictionary, so the Add cannot collide. The empty "$AllowNI"
                                ' value gives the account an entry even though no rule names it. A
                                ' SID already listed from the rules keeps its entries and gets
                                ' nothing new.
                                If dictUserList.ContainsKey(strAccountSid) = False Then
                                    dictUserList.Add(strAccountSid, strAccountSid)
                                    dictUserAccessList.Add(strAccountSid & "$AllowNI", "")

                                End If

                            ' Aliases go with groups here, as in the rule loop.
                            Case "Group", "Alias"
                                If dictGroupList.ContainsKey(strAccountSid) = False Then
                                    dictGroupList.Add(strAccountSid, strAccountSid)
                                    dictGroupAccessList.Add(strAccountSid & "$AllowNI", "")

                                End If

                            ' Well-known SIDs get the same empty explicit-allow entry in their own
                            ' dictionaries.
                            Case "Well Known Sid"
                                If dictWellKnownSidList.ContainsKey(strAccountSid) = False Then
                                    dictWellKnownSidList.Add(strAccountSid, strAccountSid)
                                    dictWellKnownSidAccessList.Add(strAccountSid & "$AllowNI", "")

                                End If
                        End Select
                    End If

                Next

                ' Runs after the selected accounts are merged, so their entries are passed on
                ' together with the ones taken from the rules.
                FillUserDictionaryAndModifySidDictionary_FOLDERFILE(dictUserList, dictUserAccessList, dictGroupList, dictGroupAccessList, _
                dictWellKnownSidList, dictWellKnownSidAccessList, pServerName, pResourceType, pFolderPath)
            End If

        Catch ex As Exception
            ' An exception anywhere, including while reading the ACL, skips
            ' FillUserDictionaryAndModifySidDictionary_FOLDERFILE, so nothing is passed on for
            ' this path.
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", _
        "SeperateUserAndGroupsFromAceListUsingDictionaryFOLDERFILE")
        End Try

    End Sub

End Class
