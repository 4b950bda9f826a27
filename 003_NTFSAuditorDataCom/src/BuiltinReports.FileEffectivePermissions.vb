' Reads a file's access control list over the network and works out the effective rights of each
' user, group and well-known SID named in it, then writes the results as report rows. The main
' routine turns each access rule into a SID, an account type and a rights string, and sorts them
' into three pairs of dictionaries: accounts and their permissions for users, for aliases and
' groups, and for well-known SIDs. Permission keys are the SID plus a suffix that marks allow or
' deny, inherited or not. For the report id Report225 it first seeds extra accounts from
' dctDictionaryAccounts. The second routine folds group and well-known SID rights into each user
' and stores users, then groups, then well-known SIDs. Two further functions write single rows to
' either the local database file or the SQL back end.
Imports System.Security.Principal
Imports System.Security.AccessControl
Imports System.IO
Imports System.Text
Imports NTFSAuditorCommon
Imports NTFSAuditorCommon.mGlob

Partial Public Class BuiltinReports

    ''' <summary>
    ''' Maps an account name to a list whose first entry, when present and not empty, is the host
    ''' used to look up that name's SID. It is read only on the Report225 path and must be filled
    ''' before that path runs; if it is Nothing, the loop over its keys throws, and the outer
    ''' handler logs the error, so nothing is stored for the file.
    ''' </summary>
    Private dctDictionaryAccounts As Dictionary(Of String, List(Of String))

    ''' <summary>
    ''' Collects every allow and deny rule on one file by account type, then passes the six
    ''' dictionaries to GetUsersEffectivePermissionFromDictionary_File. Rules whose account type is
    ''' not "Alias", "Group", "User" or "Well Known Sid" are dropped without a trace. Any exception
    ''' ends the whole file and is only logged.
    ''' </summary>
    Private Sub SeperateUserAndGroupsFromAceListUsingDictionaryFile(ByRef pstrShareName As String, ByRef pstrFileName As String, _
                                                     ByRef pstrFilePath As String, ByVal pstrServerName As String)
        Dim acl As FileSecurity = Nothing
        Dim rules As AuthorizationRuleCollection = Nothing
        Dim objFileSystemAccessRule As FileSystemAccessRule
        Dim strAccountType As String = String.Empty
        Dim strAccountName As String = String.Empty
        Dim strForignAccountHostName As String = String.Empty
        Dim strFileSystemRights As String = String.Empty
        Dim strTempFileSystemRights As String = String.Empty
        Dim strTempAccountListForAllowing As String = String.Empty
        ' Each account dictionary maps a SID string to itself and acts as a set of the accounts
        ' seen. Its permission dictionary holds up to four keys per SID, one for each mix of allow
        ' or deny and inherited or not.
        Dim dctUserPermissions As New Dictionary(Of String, String)
        Dim dctAliasGroupPermissions As New Dictionary(Of String, String)
        Dim dctWellknownSidPermissions As New Dictionary(Of String, String)
        Dim dctUsers As New Dictionary(Of String, String)
        Dim dctAliasGroups As New Dictionary(Of String, String)
        Dim dctWellknownSids As New Dictionary(Of String, String)
        Try
            ' The host taken from the UNC path is stored in AssignedServerName and is also the
            ' host that each rule's SID is translated against below.
            strForignAccountHostName = GetServerNameFromUNCPath(pstrFilePath)
            AssignedServerName = strForignAccountHostName
            acl = NetworkHost.GetFileSecurity(pstrFilePath)
            ' Both explicit and inherited rules are requested, with identities returned as
            ' SecurityIdentifier. That is why the cast to SecurityIdentifier on the next line is
            ' valid.
            rules = acl.GetAccessRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))
            For Each objFileSystemAccessRule In rules
                ' Fills strAccountName and strAccountType through ByRef arguments. Only the type
                ' string decides which bucket the rule lands in.
                TranslateAccountSid(CType(objFileSystemAccessRule.IdentityReference, SecurityIdentifier), strForignAccountHostName, strAccountName, strAccountType)
                ' Turns the rule's FileSystemRights mask into the rights string that is stored and
                ' concatenated below.
                strFileSystemRights = InterpretAccesMaskEffectiveRights(objFileSystemAccessRule.FileSystemRights)
                strTempFileSystemRights = strFileSystemRights
                ' Allow rules use the ALLOW or "$AllowNI" suffix. Any other control type takes the
                ' Else branch and uses the DENY or "$DenyNI" suffix.
                If objFileSystemAccessRule.AccessControlType = AccessControlType.Allow Then
                    'User is allowed specific rights to folder (read, write, execute)
                    If strAccountType = "Alias" Or strAccountType = "Group" Then
                        ' The SID is recorded once, whatever the number of rules it has. Later
                        ' steps iterate this set rather than the permission keys.
                        If Not dctAliasGroups.ContainsKey(objFileSystemAccessRule.IdentityReference.Value) Then
                            dctAliasGroups.Add(objFileSystemAccessRule.IdentityReference.Value, objFileSystemAccessRule.IdentityReference.Value)
                        End If
                        ' Inherited rules go under the SID plus the ALLOW constant, and rules set
                        ' directly on the file go under the SID plus "$AllowNI". Keeping these
                        ' apart preserves where each right came from.
                        If objFileSystemAccessRule.IsInherited Then
                            If Not dctAliasGroupPermissions.ContainsKey(objFileSystemAccessRule.IdentityReference.Value & BuiltinReports.ALLOW) Then
                                dctAliasGroupPermissions.Add(objFileSystemAccessRule.IdentityReference.Value & BuiltinReports.ALLOW, strFileSystemRights)
                            Else
                                'If the account is not "explicitly" assigned and if the account is already added to the dictionary
                                'get its rights and then append the new rights to in
                                Dim strExistingRights As String = String.Empty
                                Dim stringResult As New StringBuilder
                                dctAliasGroupPermissions.TryGetValue(objFileSystemAccessRule.IdentityReference.Value & BuiltinReports.ALLOW, strExistingRights)
                                ' The new rule's rights are placed before the rights already
                                ' stored. For example, a second inherited allow "W" for a SID that
                                ' already holds "R" leaves "WR" under that key.
                                stringResult.Append(strFileSystemRights).Append(strExistingRights)
                                dctAliasGroupPermissions(objFileSystemAccessRule.IdentityReference.Value & BuiltinReports.ALLOW) = stringResult.ToString
                                stringResult = Nothing
                                strExistingRights = Nothing
                            End If
                        Else
                            ' A second explicit allow for the same SID is concatenated in the same
                            ' way, new rights first.
                            If Not dctAliasGroupPermissions.ContainsKey(objFileSystemAccessRule.IdentityReference.Value & "$AllowNI") Then
                                dctAliasGroupPermissions.Add(objFileSystemAccessRule.IdentityReference.Value & "$AllowNI", strFileSystemRights)
                            Else
                                Dim strExistingRights As String = String.Empty
                                Dim stringResult As New StringBuilder
                                dctAliasGroupPermissions.TryGetValue(objFileSystemAccessRule.IdentityReference.Value & "$AllowNI", strExistingRights)
                                stringResult.Append(strFileSystemRights).Append(strExistingRights)
                                dctAliasGroupPermissions(objFileSystemAccessRule.IdentityReference.Value & "$AllowNI") = stringResult.ToString
                                stringResult = Nothing
                                strExistingRights = Nothing
                            End If
                        End If
                    ElseIf strAccountType = "User" Then
                        If Not dctUsers.ContainsKey(objFileSystemAccessRule.IdentityReference.Value) Then
                            dctUsers.Add(objFileSystemAccessRule.IdentityReference.Value, objFileSystemAccessRule.IdentityReference.Value)
                        End If
                        If objFileSystemAccessRule.IsInherited Then
                            If Not dctUserPermissions.ContainsKey(objFileSystemAccessRule.IdentityReference.Value & BuiltinReports.ALLOW) Then
                                dctUserPermissions.Add(objFileSystemAccessRule.IdentityReference.Value & BuiltinReports.ALLOW, strFileSystemRights)
                            Else
                                'If the account is not "explicitly" assigned and if the account is already added to the dictionary
                                'get its rights and then append the new rights to in
                                Dim strExistingRights As String = String.Empty
                                Dim stringResult As New StringBuilder
                                dctUserPermissions.TryGetValue(objFileSystemAccessRule.IdentityReference.Value & BuiltinReports.ALLOW, strExistingRights)
                                stringResult.Append(strFileSystemRights).Append(strExistingRights)
                                dctUserPermissions(objFileSystemAccessRule.IdentityReference.Value & BuiltinReports.ALLOW) = stringResult.ToString
                                stringResult = Nothing
                                strExistingRights = Nothing
                            End If
                        Else
                            If Not dctUserPermissions.ContainsKey(objFileSystemAccessRule.IdentityReference.Value & "$AllowNI") Then
                                dctUserPermissions.Add(objFileSystemAccessRule.IdentityReference.Value & "$AllowNI", strFileSystemRights)
                            Else
                                Dim strExistingRights As String = String.Empty
                                Dim stringResult As New StringBuilder
                                dctUserPermissions.TryGetValue(objFileSystemAccessRule.IdentityReference.Value & "$AllowNI", strExistingRights)
                                stringResult.Append(strFileSystemRights).Append(strExistingRights)
                                dctUserPermissions(objFileSystemAccessRule.IdentityReference.Value & "$AllowNI") = stringResult.ToString
                                stringResult = Nothing
                                strExistingRights = Nothing
                            End If
                        End If
                    ElseIf strAccountType = "Well Known Sid" Then
                        If Not dctWellknownSids.ContainsKey(objFileSystemAccessRule.IdentityReference.Value) Then
                            dctWellknownSids.Add(objFileSystemAccessRule.IdentityReference.Value, objFileSystemAccessRule.IdentityReference.Value)
                        End If
                        If objFileSystemAccessRule.IsInherited Then
                            If Not dctWellknownSidPermissions.ContainsKey(objFileSystemAccessRule.IdentityReference.Value & BuiltinReports.ALLOW) Then
                                dctWellknownSidPermissions.Add(objFileSystemAccessRule.IdentityReference.Value & BuiltinReports.ALLOW, strFileSystemRights)
                            Else
                                'If the account is not "explicitly" assigned and if the account is already added to the dictionary
                                'get its rights and then append the new rights to in
                                Dim strExistingRights As String = String.Empty
                                Dim stringResult As New StringBuilder
                                dctWellknownSidPermissions.TryGetValue(objFileSystemAccessRule.IdentityReference.Value & BuiltinReports.ALLOW, strExistingRights)
                                stringResult.Append(strFileSystemRights).Append(strExistingRights)
                                dctWellknownSidPermissions(objFileSystemAccessRule.IdentityReference.Value & BuiltinReports.ALLOW) = stringResult.ToString
                                stringResult = Nothing
                                strExistingRights = Nothing
                            End If
                        Else
                            If Not dctWellknownSidPermissions.ContainsKey(objFileSystemAccessRule.IdentityReference.Value & "$AllowNI") Then
                                dctWellknownSidPermissions.Add(objFileSystemAccessRule.IdentityReference.Value & "$AllowNI", strFileSystemRights)
                            Else
                                Dim strExistingRights As String = String.Empty
                                Dim stringResult As New StringBuilder
                                dctWellknownSidPermissions.TryGetValue(objFileSystemAccessRule.IdentityReference.Value & "$AllowNI", strExistingRights)
                                stringResult.Append(strFileSystemRights).Append(strExistingRights)
                                dctWellknownSidPermissions(objFileSystemAccessRule.IdentityReference.Value & "$AllowNI") = stringResult.ToString
                                stringResult = Nothing
                                strExistingRights = Nothing
                            End If
                        End If
                    End If
                Else
                    ' Deny rules mirror the allow branch above, using the DENY and "$DenyNI"
                    ' suffixes in the same three buckets.
                    If strAccountType = "Alias" Or strAccountType = "Group" Then
                        If Not dctAliasGroups.ContainsKey(objFileSystemAccessRule.IdentityReference.Value) Then
                            dctAliasGroups.Add(objFileSystemAccessRule.IdentityReference.Value, objFileSystemAccessRule.IdentityReference.Value)
                        End If
                        If objFileSystemAccessRule.IsInherited Then
                            If Not dctAliasGroupPermissions.ContainsKey(objFileSystemAccessRule.IdentityReference.Value & BuiltinReports.DENY) Then
                                dctAliasGroupPermissions.Add(objFileSystemAccessRule.IdentityReference.Value & BuiltinReports.DENY, strFileSystemRights)
                            Else
                                'If the account is not "explicitly" assigned and if the account is already added to the dictionary
                                'get its rights and then append the new rights to in
                                Dim strExistingRights As String = String.Empty
                                Dim stringResult As New StringBuilder
                                dctAliasGroupPermissions.TryGetValue(objFileSystemAccessRule.IdentityReference.Value & BuiltinReports.DENY, strExistingRights)
                                stringResult.Append(strFileSystemRights).Append(strExistingRights)
                                dctAliasGroupPermissions(objFileSystemAccessRule.IdentityReference.Value & BuiltinReports.DENY) = stringResult.ToString
                                stringResult = Nothing
                                strExistingRights = Nothing
                            End If
                        Else
                            If Not dctAliasGroupPermissions.ContainsKey(objFileSystemAccessRule.IdentityReference.Value & "$DenyNI") Then
                                dctAliasGroupPermissions.Add(objFileSystemAccessRule.IdentityReference.Value & "$DenyNI", strFileSystemRights)
                            Else
                                Dim strExistingRights As String = String.Empty
                                Dim stringResult As New StringBuilder
                                dctAliasGroupPermissions.TryGetValue(objFileSystemAccessRule.IdentityReference.Value & "$DenyNI", strExistingRights)
                                stringResult.Append(strFileSystemRights).Append(strExistingRights)
                                dctAliasGroupPermissions(objFileSystemAccessRule.IdentityReference.Value & "$DenyNI") = stringResult.ToString
                                stringResult = Nothing
                                strExistingRights = Nothing
                            End If
                        End If
                    ElseIf strAccountType = "User" Then
                        If Not dctUsers.ContainsKey(objFileSystemAccessRule.IdentityReference.Value) Then
                            dctUsers.Add(objFileSystemAccessRule.IdentityReference.Value, objFileSystemAccessRule.IdentityReference.Value)
                        End If
                        If objFileSystemAccessRule.IsInherited Then
                            If Not dctUserPermissions.ContainsKey(objFileSystemAccessRule.IdentityReference.Value & BuiltinReports.DENY) Then
                                dctUserPermissions.Add(objFileSystemAccessRule.IdentityReference.Value & BuiltinReports.DENY, strFileSystemRights)
                            Else
                                'If the account is not "explicitly" assigned and if the account is already added to the dictionary
                                'get its rights and then append the new rights to in
                                Dim strExistingRights As String = String.Empty
                                Dim stringResult As New StringBuilder
                                dctUserPermissions.TryGetValue(objFileSystemAccessRule.IdentityReference.Value & BuiltinReports.DENY, strExistingRights)
                                stringResult.Append(strFileSystemRights).Append(strExistingRights)
                                dctUserPermissions(objFileSystemAccessRule.IdentityReference.Value & BuiltinReports.DENY) = stringResult.ToString
                                stringResult = Nothing
                                strExistingRights = Nothing
                            End If
                        Else
                            If Not dctUserPermissions.ContainsKey(objFileSystemAccessRule.IdentityReference.Value & "$DenyNI") Then
                                dctUserPermissions.Add(objFileSystemAccessRule.IdentityReference.Value & "$DenyNI", strFileSystemRights)
                            Else
                                Dim strExistingRights As String = String.Empty
                                Dim stringResult As New StringBuilder
                                dctUserPermissions.TryGetValue(objFileSystemAccessRule.IdentityReference.Value & "$DenyNI", strExistingRights)
                                stringResult.Append(strFileSystemRights).Append(strExistingRights)
                                dctUserPermissions(objFileSystemAccessRule.IdentityReference.Value & "$DenyNI") = stringResult.ToString
                                stringResult = Nothing
                                strExistingRights = Nothing
                            End If
                        End If
                    ElseIf strAccountType = "Well Known Sid" Then
                        If Not dctWellknownSids.ContainsKey(objFileSystemAccessRule.IdentityReference.Value) Then
                            dctWellknownSids.Add(objFileSystemAccessRule.IdentityReference.Value, objFileSystemAccessRule.IdentityReference.Value)
                        End If
                        If objFileSystemAccessRule.IsInherited Then
                            If Not dctWellknownSidPermissions.ContainsKey(objFileSystemAccessRule.IdentityReference.Value & BuiltinReports.DENY) Then
                                dctWellknownSidPermissions.Add(objFileSystemAccessRule.IdentityReference.Value & BuiltinReports.DENY, strFileSystemRights)
                            Else
                                'If the account is not "explicitly" assigned and if the account is already added to the dictionary
                                'get its rights and then append the new rights to in
                                Dim strExistingRights As String = String.Empty
                                Dim stringResult As New StringBuilder
                                dctWellknownSidPermissions.TryGetValue(objFileSystemAccessRule.IdentityReference.Value & BuiltinReports.DENY, strExistingRights)
                                stringResult.Append(strFileSystemRights).Append(strExistingRights)
                                dctWellknownSidPermissions(objFileSystemAccessRule.IdentityReference.Value & BuiltinReports.DENY) = stringResult.ToString
                                stringResult = Nothing
                                strExistingRights = Nothing
                            End If
                        Else
                            If Not dctWellknownSidPermissions.ContainsKey(objFileSystemAccessRule.IdentityReference.Value & "$DenyNI") Then
                                dctWellknownSidPermissions.Add(objFileSystemAccessRule.IdentityReference.Value & "$DenyNI", strFileSystemRights)
                            Else
                                Dim strExistingRights As String = String.Empty
                                Dim stringResult As New StringBuilder
                                dctWellknownSidPermissions.TryGetValue(objFileSystemAccessRule.IdentityReference.Value & "$DenyNI", strExistingRights)
                                stringResult.Append(strFileSystemRights).Append(strExistingRights)
                                dctWellknownSidPermissions(objFileSystemAccessRule.IdentityReference.Value & "$DenyNI") = stringResult.ToString
                                stringResult = Nothing
                                strExistingRights = Nothing
                            End If
                        End If

                    End If
                End If
            Next
            ' Every report id except Report225 goes straight to the merge step with only the
            ' accounts found in the ACL.
            If Not ReportId = "Report225" Then
                Call GetUsersEffectivePermissionFromDictionary_File(dctUsers, dctUserPermissions, dctAliasGroups, dctAliasGroupPermissions, dctWellknownSids, dctWellknownSidPermissions, pstrShareName, pstrFileName, pstrFilePath)
            Else
                'this is specifically for user effective permission report. no need to specify the name of each group/alias by which the user gain permission. as dictionary uses the user name as the key
                'there is no way we can find the group using which the user gain permission.
                For Each key As String In dctDictionaryAccounts.Keys
                    ' For each requested account name, the SID is looked up, translated back, and
                    ' added as an extra account with an empty explicit allow. The requested
                    ' account then gets a result row even when the file has no rule for it.
                    Dim strAce As String = String.Empty
                    Dim strAceName As String = String.Empty
                    Dim strTaccountType As String = String.Empty
                    Dim strResolvedAccountName As String = String.Empty
                    Dim lstTeempIsAliasGroupFromDirectory As List(Of String) = New List(Of String)
                    Dim strUserClickedOn As String = String.Empty
                    strUserClickedOn = key
                    ' The key comes from the dictionary's own Keys, so the lookup finds it and the
                    ' list is the one stored for that name.
                    dctDictionaryAccounts.TryGetValue(key, lstTeempIsAliasGroupFromDirectory)
                    ' The interactive and non-interactive branches run the same steps: try the
                    ' host in the list first, then fall back to pstrServerName.
                    If Not IsInteractive = "Y" Then
                        'If this is a noninteractive report then use the report intiator's system to get account names
                        If lstTeempIsAliasGroupFromDirectory.Count > 0 Then
                            If Not String.IsNullOrEmpty(lstTeempIsAliasGroupFromDirectory(0).ToString) Then
                                ' The SID lookup is tried against the host from the list. If that
                                ' returns an empty string, the next check retries on the server
                                ' passed in. If the list is empty, strAceName stays empty.
                                strAceName = GetAccountSid(key, lstTeempIsAliasGroupFromDirectory(0).ToString)
                            End If
                            If String.IsNullOrEmpty(strAceName) Then
                                strAceName = GetAccountSid(key, pstrServerName)
                            End If
                        End If
                    Else
                        If lstTeempIsAliasGroupFromDirectory.Count > 0 Then
                            If Not String.IsNullOrEmpty(lstTeempIsAliasGroupFromDirectory(0).ToString) Then
                                strAceName = GetAccountSid(key, lstTeempIsAliasGroupFromDirectory(0).ToString)
                            End If
                            If String.IsNullOrEmpty(strAceName) Then
                                strAceName = GetAccountSid(key, pstrServerName)
                            End If
                        End If
                    End If
                    If Not String.IsNullOrEmpty(strAceName) Then
                        ' Translating the found SID back on pstrServerName gives both a name to
                        ' compare with the requested one and the account type that picks the
                        ' bucket below.
                        TranslateAccountSid(New SecurityIdentifier(strAceName), pstrServerName, strResolvedAccountName, strTaccountType)
                        If String.Equals(strResolvedAccountName, BuiltinReports.UNKNOWN_ACCOUNT, System.StringComparison.InvariantCultureIgnoreCase) Then
                            Dim lngError As Integer
                            ' The failure is only logged and the loop goes on. The account is
                            ' added below only if the resolved name still matches the key.
                            lngError = Err.Number
                            WriteToLog(lngError, "Unable to translate the account" & Space(1) & strUserClickedOn & Space(1) & "on" & Space(1) & pstrServerName, "Built-in Reports", "SeperateUserAndGroupsFromAceListUsingDictionaryFile")
                        End If
                    Else
                        Dim lngError As Integer
                        lngError = Err.Number
                        ' With no SID, strResolvedAccountName stays empty, so the name check below
                        ' does not match a non-empty key and nothing is added.
                        WriteToLog(lngError, "Unable to translate the account" & Space(1) & strUserClickedOn & Space(1) & "on" & Space(1) & pstrServerName, "Built-in Reports", "SeperateUserAndGroupsFromAceListUsingDictionaryFile")
                    End If
                    ' The case-insensitive match is what admits the account. For example, key
                    ' "DOM\\Ann" against resolved "dom\\ann" gives 0, so Ann's SID is added with
                    ' an empty "$AllowNI" entry, and group and well-known rights can later be
                    ' merged into her.
                    If String.Compare(strUserClickedOn, strResolvedAccountName, True) = 0 Then
                        Select Case strTaccountType
                            Case "User"
                                ' An account already taken from the ACL keeps its real permission
                                ' entries. The empty placeholder is added only together with a new
                                ' account, so Add cannot meet an existing key.
                                If Not dctUsers.ContainsKey(strAceName) Then
                                    dctUsers.Add(strAceName, strAceName)
                                    dctUserPermissions.Add(strAceName & "$AllowNI", "")
                                End If
                            Case "Group", "Alias"
                                If Not dctAliasGroups.ContainsKey(strAceName) Then
                                    dctAliasGroups.Add(strAceName, strAceName)
                                    dctAliasGroupPermissions.Add(strAceName & "$AllowNI", "")
                                End If
                            Case "Well Known Sid"
                                If Not dctWellknownSids.ContainsKey(strAceName) Then
                                    dctWellknownSids.Add(strAceName, strAceName)
                                    dctWellknownSidPermissions.Add(strAceName & "$AllowNI", "")
                                End If
                        End Select

                    End If
                Next
                ' Passes the original ACL accounts plus the seeded accounts to the same merge and
                ' store step as the other reports.
                GetUsersEffectivePermissionFromDictionary_File(dctUsers, dctUserPermissions, dctAliasGroups, dctAliasGroupPermissions, dctWellknownSids, dctWellknownSidPermissions, pstrShareName, pstrFileName, pstrFilePath)
            End If
        Catch ex As Exception
            ' Logs the error under a procedure name that differs from the method's own. Accounts
            ' gathered before the failure are not stored.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SeperateUserAndGroupsFromAceListUsingDictionary_FILE")
        End Try
    End Sub

    ''' <summary>
    ''' For each user SID, finds which listed groups the user belongs to and which well-known SIDs
    ''' apply, and merges those rights into the user's permission entries. It then stores the user's
    ''' row with a text listing where the rights came from. Group and well-known SID rows are stored
    ''' after all users.
    ''' </summary>
    Private Sub GetUsersEffectivePermissionFromDictionary_File(ByRef dctUsers As Dictionary(Of String, String), ByRef dctUserPermissions As Dictionary(Of String, String), _
                                       ByRef dctAliasGroups As Dictionary(Of String, String), ByRef dctAliasGroupPermissions As Dictionary(Of String, String), _
                                       ByRef dctWellknownSids As Dictionary(Of String, String), ByRef dctWellknownSidPermissions As Dictionary(Of String, String), _
                                       ByRef pstrShareName As String, ByRef pstrFileName As String, ByVal pstrFilePath As String)
        Dim strTdeleg As String = String.Empty
        Dim strTname As String = String.Empty
        Dim strTtemp As String = String.Empty
        Dim strTperm As String = String.Empty
        Dim strGroupName As String = String.Empty
        Dim lstGroups As List(Of String) = New List(Of String)
        Dim colGroups As New StringBuilder
        Try
            ' With no users, the loop is skipped and only group and well-known SID rows are
            ' written.
            If dctUsers.Count > 0 Then
                For Each strUser As String In dctUsers.Keys
                    If dctAliasGroups.Count > 0 Then
                        For Each strGroup As String In dctAliasGroups.Keys
                            strGroupName = String.Empty
                            ' Membership is checked through nested groups. The group name returned
                            ' through strGroupName, not the SID, becomes the label shown in the
                            ' report.
                            If CheckNestedGroupMemberShip(strUser, strGroup, strGroupName) Then
                                lstGroups.Add(strGroupName)
                                ' Copies the group's permission entries into the user's entries in
                                ' dctUserPermissions before the user's row is stored.
                                MergeGroupPermissionsIntoUser(strGroup, strUser, dctAliasGroupPermissions, dctUserPermissions)
                            End If
                        Next
                        ' Well-known SIDs are checked for each user, and this runs after the group
                        ' loop, so group labels come before "Authenticated Users" in the text.
                        For Each strWellknownSid As String In dctWellknownSids.Keys
                            ' Guest accounts are kept out of Authenticated Users (S-1-5-11), so a
                            ' guest gets neither its rights nor its label.
                            If Not IsGuestAccount(strUser) Then
                                If strWellknownSid = "S-1-5-11" Then
                                    lstGroups.Add("Authenticated Users")
                                    MergeGroupPermissionsIntoUser(strWellknownSid, strUser, dctWellknownSidPermissions, dctUserPermissions)
                                End If
                            End If
                            ' Everyone (S-1-1-0) is merged for every user, guests included, but
                            ' adds no "Inherited from" line.
                            If strWellknownSid = "S-1-1-0" Then
                                MergeGroupPermissionsIntoUser(strWellknownSid, strUser, dctWellknownSidPermissions, dctUserPermissions)
                            End If
                        Next
                    Else
                        ' Same well-known SID handling as above, used when the ACL names no groups
                        ' or aliases.
                        For Each strWellknownSid As String In dctWellknownSids.Keys
                            If Not IsGuestAccount(strUser) Then
                                If strWellknownSid = "S-1-5-11" Then
                                    lstGroups.Add("Authenticated Users")
                                    MergeGroupPermissionsIntoUser(strWellknownSid, strUser, dctWellknownSidPermissions, dctUserPermissions)
                                End If
                            End If
                            If strWellknownSid = "S-1-1-0" Then
                                MergeGroupPermissionsIntoUser(strWellknownSid, strUser, dctWellknownSidPermissions, dctUserPermissions)
                            End If
                        Next
                    End If
                    ' Both branches write the same line, one per membership. Here "Inherited"
                    ' means gained through a group, not ACL inheritance.
                    For Each item As String In lstGroups
                        If Not colGroups.ToString = "" Then
                            colGroups.Append("Inherited from:").Append(Space(1)).Append(item).Append(vbCrLf)
                        Else
                            colGroups.Append("Inherited from:").Append(Space(1)).Append(item).Append(vbCrLf)
                        End If
                    Next
                    ' "Explicitly assigned" is added after the group lines for every user. A user
                    ' in group Sales who is not a guest, on a file that lists S-1-5-11, gets
                    ' "Inherited from: Sales", then "Inherited from: Authenticated Users", then
                    ' "Explicitly assigned", each on its own line.
                    colGroups.Append("Explicitly assigned")
                    ' Stores the user's row from dctUserPermissions, which by now holds that
                    ' user's own rights plus the merged group rights.
                    StoreEffectivePermissionForUser_File(dctUserPermissions, strUser, pstrShareName, pstrFileName, pstrFilePath, colGroups.ToString)
                    ' lstGroups and colGroups live outside the user loop. Without this reset, one
                    ' user's group lines would carry into the next user's text.
                    lstGroups.Clear()
                    colGroups.Length = 0
                Next
            End If
            ' Groups and well-known SIDs are stored once per file, after all users, using the same
            ' permission dictionaries that were read during the merges.
            StoreEffectivePermission_File(dctAliasGroupPermissions, dctAliasGroups, pstrShareName, pstrFileName, pstrFilePath)
            StoreEffectivePermission_File(dctWellknownSidPermissions, dctWellknownSids, pstrShareName, pstrFileName, pstrFilePath)
        Catch ex As Exception
            ' Any failure is logged, and rows already stored for earlier users remain.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetUsersEffectivePermissionFromDictionary_File")
        Finally
            strTdeleg = Nothing
            strTname = Nothing
            strTperm = Nothing
            strTtemp = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Writes one effective-permission row to the named table and returns True once the row is
    ''' committed. In the local file branch the account type and domain name are accepted but not
    ''' written. The table name is placed directly into the SQL text, so it must name an existing
    ''' table.
    ''' </summary>
    Private Function StoreFileDirUserGroupEffectivePermissions(ByVal pstrTableName As String, ByVal pstrHostName As String, _
                                           ByVal pstrShareName As String, ByVal pstrFolderFileName As String, _
                                           ByVal pstrFolderFilePath As String, ByVal pstrAccountName As String, _
                                           ByVal pstrFileSystemRights As String, ByVal pstrAccountType As String, _
                                           ByVal pstrDomainName As String, ByVal pstrInheritanceAndExplicitAssignment As String) As Boolean

        Dim cn As Object = Nothing
        Dim rs As Object = Nothing
        Dim rc As Boolean = False
        Dim sSql As String = String.Empty
        Dim msgtext As String = String.Empty
        Try
            ' The local database file is written here through a recordset. Every other back end is
            ' handled by StoreFileSecuritySQl.
            If ADConnectionManager.BackEndDatabase = modGlobal.DatabaseType.MDB Then
                ' The UNC path is converted into msgtext, and that converted path, not
                ' pstrFolderFilePath, is what goes into the path column.
                Call GetSharePathFromUNCPathForStoring(pstrFolderFilePath, msgtext)
                If OpenConnection(cn, CurrentPath("ARKBR.ark")) Then
                    ' "Where 1=2" matches no rows, so the recordset opens empty but with the
                    ' table's columns, ready for AddNew.
                    sSql = "SELECT * FROM " & pstrTableName & " Where 1=2"
                    If OpenRecordSet(rs, sSql, cn, adOpenForwardOnly, adLockOptimistic, adUseServer) Then
                        ' A blank row is started, and the field assignments below fill it by the
                        ' table's column names.
                        rs.AddNew()
                        '1
                        rs.Fields("Host Name").Value = pstrHostName
                        '2
                        rs.Fields("SecShareName").Value = pstrShareName
                        '3
                        rs.Fields("SecFolder/FileName").Value = pstrFolderFileName
                        '4
                        rs.Fields("SecFolder/FilePath").Value = msgtext
                        '5
                        rs.Fields("User/Group Name").Value = pstrAccountName
                        '6
                        rs.Fields("Effective Permissions").Value = pstrFileSystemRights
                        '7
                        rs.Fields("Type (Inherited & Explicit)").Value = pstrInheritanceAndExplicitAssignment
                        ' Checks Err.Number before committing. On a nonzero value, the pending row
                        ' is cancelled and the error is logged.
                        If Not Err.Number = 0 Then
                            rc = False
                            rs.CancelUpdate()
                            Call WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFileSecuirty(Storedata)")
                        End If
                        ' Commits the new row, and rc becomes True. If the connection or recordset
                        ' could not be opened, rc stays False.
                        rs.Update()
                        rc = True
                    End If
                    Call CloseRecordset(rs, True)
                End If
                ' The connection is closed even when the recordset could not be opened.
                Call CloseConnection(cn)
            Else
                ' The SQL branch gets every argument unchanged, including the raw UNC path, the
                ' account type and the domain name, and its result is returned as is.
                rc = StoreFileSecuritySQl(pstrTableName, pstrHostName, pstrShareName, _
                                                                   pstrFolderFileName, pstrFolderFilePath, pstrAccountName, _
                                                                   pstrFileSystemRights, pstrAccountType, pstrDomainName, pstrInheritanceAndExplicitAssignment)
            End If
        Catch ex As Exception
            ' On an exception, the recordset and connection are closed if they were created. The
            ' Finally block then releases the references.
            Call WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFileSecuirty")
            If rs IsNot Nothing Then Call CloseRecordset(rs, True)
            If cn IsNot Nothing Then Call CloseConnection(cn)
        Finally
            rs = Nothing
            cn = Nothing
            sSql = Nothing
            msgtext = Nothing
        End Try
        ' The caller learns only success or failure; the cause goes to the log.
        Return rc
    End Function

    ''' <summary>
    ''' Writes one file properties row (host, share, name, type, display path and owner) to the
    ''' named table. It returns True once the row is committed to the local database file, or
    ''' returns the SQL helper's result for other back ends.
    ''' </summary>
    Private Function StoreFileProperties(ByVal pstrTName As String, ByVal pstrServerName As String, _
                                     ByVal pstrShareName As String, ByVal pstrFileorDirectoryName As String, _
                                     ByVal pstrType As String, ByVal pstrDispFile As String, ByVal pstrUserName As String) As Boolean
        Dim sSql As String = String.Empty
        Dim cn As Object = Nothing
        Dim rs As Object = Nothing
        ' rc starts as False, so a connection or recordset that fails to open returns False
        ' without any log entry.
        Dim rc As Boolean
        Dim msgtext As String = String.Empty
        Try
            If ADConnectionManager.BackEndDatabase = modGlobal.DatabaseType.MDB Then
                ' pstrDispFile is converted into msgtext, and only the converted form is stored in
                ' the path column.
                Call GetSharePathFromUNCPathForStoring(pstrDispFile, msgtext)
                If OpenConnection(cn, CurrentPath("ARKBR.ark")) Then
                    ' The same empty "Where 1=2" query gives an updatable recordset with the
                    ' table's columns and no rows.
                    sSql = "SELECT * FROM " & pstrTName & " Where 1=2"
                    If OpenRecordSet(rs, sSql, cn, adOpenForwardOnly, adLockOptimistic, adUseServer) Then
                        rs.AddNew()
                        '1
                        rs.Fields("Host Name").Value = pstrServerName
                        ' These column names ("Share Name", "Folder/File Path") differ from those
                        ' in the effective-permission table ("SecShareName",
                        ' "SecFolder/FilePath"), so the two kinds of row are not interchangeable.
                        rs.Fields("Share Name").Value = pstrShareName
                        rs.Fields("Folder/File Name").Value = pstrFileorDirectoryName
                        rs.Fields("Folder/File Type").Value = pstrType
                        rs.Fields("Folder/File Path").Value = msgtext
                        ' The owner name is stored as passed in; nothing here resolves or checks
                        ' it.
                        rs.Fields("Owner").Value = pstrUserName
                        ' A nonzero Err.Number cancels the pending row and is logged before the
                        ' commit step.
                        If Not Err.Number = 0 Then
                            rs.CancelUpdate()
                            rc = False
                            Call WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFileProperties-RecorStore")
                        End If
                        ' Commits the row, and rc becomes True.
                        rs.Update()
                        rc = True
                    End If
                    Call CloseRecordset(rs, True)
                End If
                Call CloseConnection(cn)
            Else
                ' For back ends other than the local database file, all arguments, including the
                ' unconverted pstrDispFile, go to StoreFilePropertiesInSQL.
                rc = StoreFilePropertiesInSQL(pstrTName, pstrServerName, _
                                         pstrShareName, pstrFileorDirectoryName, _
                                         pstrType, pstrDispFile, pstrUserName)

            End If

        Catch ex As Exception
            ' Any exception returns False, and the recordset and connection are closed before the
            ' references are cleared.
            rc = False
            Call WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFileProperties")
            If rs IsNot Nothing Then Call CloseRecordset(rs, True)
            If cn IsNot Nothing Then Call CloseConnection(cn)
        Finally
            cn = Nothing
            rs = Nothing
            msgtext = Nothing
        End Try

        ' True means a row was committed or the SQL helper reported success; False means it failed
        ' or never opened.
        Return rc
    End Function
End Class
