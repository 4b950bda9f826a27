' Builds per-folder effective-permission rows for a report. The folder's access rules are read
' once and sorted by account kind, by allow or deny, and by inherited or explicit. They are
' collected as '#'-separated rights strings keyed by SID text plus a bucket suffix.
' SeperateUserAndGroupsFromAceListUsingDictionary fills three account sets and three matching
' permission dictionaries, adds the selected accounts when ReportId is Report224, and passes
' everything to GetUsersEffectivePermissionFromDictionary. That method folds group and well-known
' permissions into each user, then StoreEffectivePermissionForUser and
' StoreGroupEffectivePermissions write rows to the MDB or SQL backend. The shared
' AssignedServerName field is set at the start of the first method and read when rows are stored,
' so the methods must run in that order.
Imports NTFSAuditorCommon.ADAPI
Imports NTFSAuditorCommon.ADSchema
Imports NTFSAuditorCommon.mGlob
Imports NTFSAuditorCommon.MetaClass
Imports System.Data.Sql
Imports System.DirectoryServices
Imports System.IO
Imports System.IO.FileNotFoundException
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Text
Imports System.Threading

Partial Public Class BuiltinReports

    ''' <summary>
    ''' Entry point for one folder. It reads the folder's access rules, classifies each one by the
    ''' account type TranslateAccountSid reports and by rule type and inheritance, then feeds the
    ''' result to GetUsersEffectivePermissionFromDictionary. An exception anywhere before that call
    ''' is logged in the Catch, and the folder then produces no rows at all. Nothing is returned to
    ''' the caller.
    ''' </summary>
    Private Sub SeperateUserAndGroupsFromAceListUsingDictionary(ByRef shareName As String, ByRef folderName As String, ByRef folderPath As String, ByRef hostName As String, ByRef ownerName As String)
        Dim groupPermissions As Dictionary(Of String, String)
        Dim rules As AuthorizationRuleCollection
        Dim security As DirectorySecurity = Nothing
        rules = Nothing
        ' users, groups and wellKnownSids act as sets of SID strings. Each key maps to itself, and
        ' only the keys are read later.
        Dim groups, users, wellKnownSids As Dictionary(Of String, String)
        Dim lastRights, emptyText, rights As String

        Dim accountType As String = String.Empty
        Dim accountName As String = String.Empty
        Dim serverName As String = String.Empty
        rights = String.Empty
        lastRights = String.Empty
        Dim spareText As String = String.Empty
        ' The three permission dictionaries are keyed by SID text plus a suffix: ALLOW or DENY for
        ' inherited rules, "$AllowNI" or "$DenyNI" for explicit ones. For example, an explicit
        ' allow on S-1-1-0 is stored under "S-1-1-0$AllowNI". Each value is the concatenation of
        ' the rights text of every matching rule.
        Dim userPermissions As Dictionary(Of String, String) = New Dictionary(Of String, String)
        groupPermissions = New Dictionary(Of String, String)
        Dim wellKnownPermissions As Dictionary(Of String, String) = New Dictionary(Of String, String)
        users = New Dictionary(Of String, String)
        groups = New Dictionary(Of String, String)
        wellKnownSids = New Dictionary(Of String, String)
        emptyText = String.Empty
        Try
            Dim rule As FileSystemAccessRule
            ' The server name taken from the UNC path is the machine against which rule SIDs are
            ' translated in the loop below.
            serverName = GetServerNameFromUNCPath(folderPath)
            ' AssignedServerName is shared class state. StoreEffectivePermissionForUser reads it
            ' to translate SIDs and to fill the server column, so it must be set before
            ' GetUsersEffectivePermissionFromDictionary runs.
            AssignedServerName = serverName

            ' If reading the security descriptor fails, the Catch below logs the error and the
            ' folder gets no rows.
            security = NetworkHost.GetDirectorySecurity(folderPath)
            ' Passing True, True asks for both explicit and inherited rules.
            ' GetType(SecurityIdentifier) makes every IdentityReference a SecurityIdentifier, so
            ' IdentityReference.Value is SID text such as "S-1-5-11" and can serve as a dictionary
            ' key.
            rules = security.GetAccessRules(True,
                            True,
                            GetType(SecurityIdentifier))

            ' Each rule lands in at most one bucket. A rule whose account type is none of Alias,
            ' Group, User or Well Known Sid is skipped and recorded nowhere.
            For Each rule In rules
                ' accountName and accountType are ByRef outputs, overwritten for every rule. Only
                ' accountType steers the branches below.
                TranslateAccountSid(rule.IdentityReference, serverName, accountName, accountType)
                ' The rights text of each rule is later concatenated with that of other rules and
                ' split on '#' in StoreEffectivePermissionForUser.
                rights = InterpretAccesMaskEffectiveRights(rule.FileSystemRights)

                lastRights = rights
                ' AccessControlType has only Allow and Deny, so every rule that reaches the Else
                ' branch is a deny rule.
                If rule.AccessControlType = AccessControlType.Allow Then
                    ' Alias and Group accounts share the groups set and groupPermissions. The user
                    ' and well-known branches below follow the same layout.
                    If (accountType = "Alias") Or (accountType = "Group") Then
                        ' The SID is recorded once in the set, however many rules name it.
                        If groups.ContainsKey(rule.IdentityReference.Value) = False Then
                            groups.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                        End If
                        ' IsInherited picks the bucket: inherited allows go under the ALLOW
                        ' suffix, explicit allows under "$AllowNI".
                        If rule.IsInherited = True Then
                            ' The first rule for a key adds it. Later rules for the same key take
                            ' the Else path and merge into it.
                            If groupPermissions.ContainsKey(rule.IdentityReference.Value & ALLOW) = False Then
                                groupPermissions.Add(rule.IdentityReference.Value & ALLOW, rights)
                            Else
                                Dim existingRights As String = String.Empty
                                Dim builder As New StringBuilder
                                groupPermissions.TryGetValue(rule.IdentityReference.Value & ALLOW, existingRights)
                                ' New rights are prepended to what is already stored. Two
                                ' inherited allows of "Read Permissions#" and then "Change
                                ' Permissions#" leave "Change Permissions#Read Permissions#".
                                ' Repeats may build up here; user buckets are later passed through
                                ' RemoveRepeatedPermissionsFromString in
                                ' StoreEffectivePermissionForUser before they are used.
                                builder.Append(rights).Append(existingRights)
                                groupPermissions(rule.IdentityReference.Value & ALLOW) = builder.ToString()
                                builder = Nothing
                                existingRights = Nothing
                            End If
                        Else
                            ' Explicit group allows accumulate under "$AllowNI", using the same
                            ' prepend-and-store merge as the inherited case.
                            If groupPermissions.ContainsKey(rule.IdentityReference.Value & "$AllowNI") = False Then
                                groupPermissions.Add(rule.IdentityReference.Value & "$AllowNI", rights)
                            Else
                                Dim existingRights As String = String.Empty
                                Dim builder As New StringBuilder
                                groupPermissions.TryGetValue(rule.IdentityReference.Value & "$AllowNI", existingRights)
                                builder.Append(rights).Append(existingRights)
                                groupPermissions(rule.IdentityReference.Value & "$AllowNI") = builder.ToString()
                                builder = Nothing
                                existingRights = Nothing
                            End If
                        End If
                    ElseIf (accountType = "User") Then
                        ' User accounts mirror the group logic, but their buckets go into
                        ' userPermissions. That is the dictionary StoreEffectivePermissionForUser
                        ' resolves for each SID in users.
                        If users.ContainsKey(rule.IdentityReference.Value) = False Then
                            users.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                        End If

                        ' As for groups, inheritance alone decides between the ALLOW and
                        ' "$AllowNI" keys of this user.
                        If rule.IsInherited = True Then
                            If userPermissions.ContainsKey(rule.IdentityReference.Value & ALLOW) = False Then
                                userPermissions.Add(rule.IdentityReference.Value & ALLOW, rights)
                            Else
                                Dim existingRights As String = String.Empty
                                Dim builder As New StringBuilder
                                userPermissions.TryGetValue(rule.IdentityReference.Value & ALLOW, existingRights)
                                builder.Append(rights).Append(existingRights)
                                userPermissions(rule.IdentityReference.Value & ALLOW) = builder.ToString()
                                builder = Nothing
                                existingRights = Nothing
                            End If
                        Else
                            If userPermissions.ContainsKey(rule.IdentityReference.Value & "$AllowNI") = False Then
                                userPermissions.Add(rule.IdentityReference.Value & "$AllowNI", rights)
                            Else
                                Dim existingRights As String = String.Empty
                                Dim builder As New StringBuilder
                                userPermissions.TryGetValue(rule.IdentityReference.Value & "$AllowNI", existingRights)
                                builder.Append(rights).Append(existingRights)
                                userPermissions(rule.IdentityReference.Value & "$AllowNI") = builder.ToString()
                                builder = Nothing
                                existingRights = Nothing
                            End If
                        End If

                    ElseIf (accountType = "Well Known Sid") Then
                        ' A well-known SID enters the set even when IsPermissionAppllicable
                        ' rejects the rule. It can therefore be present in wellKnownSids with no
                        ' bucket in wellKnownPermissions.
                        If wellKnownSids.ContainsKey(rule.IdentityReference.Value) = False Then
                            wellKnownSids.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                        End If
                        If rule.IsInherited = True Then
                            ' Only rules for well-known SIDs pass through IsPermissionAppllicable.
                            ' A rejected rule adds no rights to any bucket.
                            If IsPermissionAppllicable(rule) Then
                                If wellKnownPermissions.ContainsKey(rule.IdentityReference.Value & ALLOW) = False Then
                                    wellKnownPermissions.Add(rule.IdentityReference.Value & ALLOW, rights)
                                Else
                                    Dim existingRights As String = String.Empty
                                    Dim builder As New StringBuilder
                                    wellKnownPermissions.TryGetValue(rule.IdentityReference.Value & ALLOW, existingRights)
                                    builder.Append(rights).Append(existingRights)
                                    wellKnownPermissions(rule.IdentityReference.Value & ALLOW) = builder.ToString()
                                    builder = Nothing
                                    existingRights = Nothing
                                End If

                            End If

                        Else
                            ' The same IsPermissionAppllicable gate applies to explicit well-known
                            ' allows.
                            If IsPermissionAppllicable(rule) Then
                                If wellKnownPermissions.ContainsKey(rule.IdentityReference.Value & "$AllowNI") = False Then
                                    wellKnownPermissions.Add(rule.IdentityReference.Value & "$AllowNI", rights)


                                Else
                                    Dim existingRights As String = String.Empty
                                    Dim builder As New StringBuilder
                                    wellKnownPermissions.TryGetValue(rule.IdentityReference.Value & "$AllowNI", existingRights)
                                    builder.Append(rights).Append(existingRights)
                                    wellKnownPermissions(rule.IdentityReference.Value & "$AllowNI") = builder.ToString()
                                    builder = Nothing
                                    existingRights = Nothing
                                End If
                            End If
                        End If

                    End If

                Else
                    ' Deny rules follow the allow layout exactly, using the DENY suffix for
                    ' inherited rules and "$DenyNI" for explicit ones. A SID with both allow and
                    ' deny rules therefore gets separate keys in the same dictionary.
                    If (accountType = "Alias") Or (accountType = "Group") Then
                        If groups.ContainsKey(rule.IdentityReference.Value) = False Then
                            groups.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                        End If
                        If rule.IsInherited = True Then
                            ' Inherited group denies merge by prepending, exactly as allows do.
                            If groupPermissions.ContainsKey(rule.IdentityReference.Value & DENY) = False Then
                                groupPermissions.Add(rule.IdentityReference.Value & DENY, rights)
                            Else
                                Dim existingRights As String = String.Empty
                                Dim builder As New StringBuilder
                                groupPermissions.TryGetValue(rule.IdentityReference.Value & DENY, existingRights)
                                builder.Append(rights).Append(existingRights)
                                groupPermissions(rule.IdentityReference.Value & DENY) = builder.ToString()
                                builder = Nothing
                                existingRights = Nothing
                            End If

                        Else
                            If groupPermissions.ContainsKey(rule.IdentityReference.Value & "$DenyNI") = False Then
                                groupPermissions.Add(rule.IdentityReference.Value & "$DenyNI", rights)
                            Else
                                Dim existingRights As String = String.Empty
                                Dim builder As New StringBuilder
                                groupPermissions.TryGetValue(rule.IdentityReference.Value & "$DenyNI", existingRights)
                                builder.Append(rights).Append(existingRights)
                                groupPermissions(rule.IdentityReference.Value & "$DenyNI") = builder.ToString()
                                builder = Nothing
                                existingRights = Nothing
                            End If


                        End If
                    ElseIf (accountType = "User") Then
                        ' A user named only in deny rules still enters users. It is therefore
                        ' still processed later, even with no allow bucket.
                        If users.ContainsKey(rule.IdentityReference.Value) = False Then
                            users.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                        End If
                        If rule.IsInherited = True Then
                            If userPermissions.ContainsKey(rule.IdentityReference.Value & DENY) = False Then
                                userPermissions.Add(rule.IdentityReference.Value & DENY, rights)
                            Else
                                Dim existingRights As String = String.Empty
                                Dim builder As New StringBuilder
                                userPermissions.TryGetValue(rule.IdentityReference.Value & DENY, existingRights)
                                builder.Append(rights).Append(existingRights)
                                userPermissions(rule.IdentityReference.Value & DENY) = builder.ToString()
                                builder = Nothing
                                existingRights = Nothing
                            End If
                        Else
                            ' Explicit user denies go under "$DenyNI". This is the bucket
                            ' StoreEffectivePermissionForUser pairs with explicit allows.
                            If userPermissions.ContainsKey(rule.IdentityReference.Value & "$DenyNI") = False Then
                                userPermissions.Add(rule.IdentityReference.Value & "$DenyNI", rights)
                            Else
                                Dim existingRights As String = String.Empty
                                Dim builder As New StringBuilder
                                userPermissions.TryGetValue(rule.IdentityReference.Value & "$DenyNI", existingRights)
                                builder.Append(rights).Append(existingRights)
                                userPermissions(rule.IdentityReference.Value & "$DenyNI") = builder.ToString()
                                builder = Nothing
                                existingRights = Nothing
                            End If
                        End If
                    ElseIf (accountType = "Well Known Sid") Then
                        ' As with allows, the SID is recorded before IsPermissionAppllicable is
                        ' consulted.
                        If wellKnownSids.ContainsKey(rule.IdentityReference.Value) = False Then
                            wellKnownSids.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                        End If
                        If rule.IsInherited = True Then
                            If IsPermissionAppllicable(rule) Then
                                If wellKnownPermissions.ContainsKey(rule.IdentityReference.Value & DENY) = False Then
                                    wellKnownPermissions.Add(rule.IdentityReference.Value & DENY, rights)
                                Else
                                    Dim existingRights As String = String.Empty
                                    Dim builder As New StringBuilder
                                    wellKnownPermissions.TryGetValue(rule.IdentityReference.Value & DENY, existingRights)
                                    builder.Append(rights).Append(existingRights)
                                    wellKnownPermissions(rule.IdentityReference.Value & DENY) = builder.ToString()
                                    builder = Nothing
                                    existingRights = Nothing
                                End If
                            End If

                        Else
                            If IsPermissionAppllicable(rule) Then
                                If wellKnownPermissions.ContainsKey(rule.IdentityReference.Value & "$DenyNI") = False Then
                                    wellKnownPermissions.Add(rule.IdentityReference.Value & "$DenyNI", rights)
                                Else
                                    Dim existingRights As String = String.Empty
                                    Dim builder As New StringBuilder
                                    wellKnownPermissions.TryGetValue(rule.IdentityReference.Value & "$DenyNI", existingRights)
                                    builder.Append(rights).Append(existingRights)
                                    wellKnownPermissions(rule.IdentityReference.Value & "$DenyNI") = builder.ToString()
                                    builder = Nothing
                                    existingRights = Nothing
                                End If
                            End If
                        End If
                    End If

                End If
            Next

            ' For every report except Report224, the accounts collected from the rules go straight
            ' to GetUsersEffectivePermissionFromDictionary. Report224 first adds the accounts in
            ' dctSelectedAccounts, so they can get rows even when the folder's rules never name
            ' them.
            If Not ReportId = "Report224" Then
                GetUsersEffectivePermissionFromDictionary(users, userPermissions, groups, groupPermissions, wellKnownSids, wellKnownPermissions, shareName, folderName, folderPath, hostName, ownerName)
            Else
                ' For each selected key, the first entry of its list is tried as the lookup host
                ' when it is not empty, and hostName is tried after it.
                For Each sidKey As String In dctSelectedAccounts.Keys
                    Dim UserAccountName, strGroupSid, translatedacctname, TranslatedAcctType, strDNAcctType As String
                    Dim temp As List(Of String)
                    Dim groupsid As SecurityIdentifier
                    UserAccountName = String.Empty
                    translatedacctname = String.Empty
                    TranslatedAcctType = String.Empty
                    strDNAcctType = String.Empty
                    temp = New List(Of String)
                    strGroupSid = String.Empty
                    ' strGroupSid keeps the dictionary key for the log messages and for the match
                    ' test below.
                    strGroupSid = sidKey
                    ' The key comes from dctSelectedAccounts.Keys, so this lookup always finds a list.
                    dctSelectedAccounts.TryGetValue(sidKey, temp)
                    If Not IsInteractive = "Y" Then

                        ' An empty list skips the lookup. UserAccountName then stays empty, so the
                        ' account is only logged.
                        If temp.Count > 0 Then
                            If Not String.IsNullOrEmpty(temp(0).ToString) Then
                                ' GetAccountSid is first called with temp(0) as the host.
                                UserAccountName = GetAccountSid(sidKey, temp(0).ToString)
                            End If
                            If String.IsNullOrEmpty(UserAccountName) Then
                                ' hostName is the fallback host when temp(0) is empty or its
                                ' lookup returned nothing.
                                UserAccountName = GetAccountSid(sidKey, hostName)
                            End If
                        End If
                    Else
                        If temp.Count > 0 Then
                            If Not String.IsNullOrEmpty(temp(0).ToString) Then
                                UserAccountName = GetAccountSid(sidKey, temp(0).ToString)
                            End If
                            If String.IsNullOrEmpty(UserAccountName) Then
                                UserAccountName = GetAccountSid(sidKey, hostName)
                            End If
                        End If
                    End If

                    If (Not String.IsNullOrEmpty(UserAccountName)) Then
                        ' Whatever GetAccountSid returns must be in SID string form. Otherwise
                        ' this constructor throws, the outer Catch ends the whole loop, and GetUsersEffectivePermissionFromDictionary is
                        ' never reached.
                        groupsid = New SecurityIdentifier(UserAccountName)
                        ' The SID is translated against hostName, not AssignedServerName. The name
                        ' and type come back through the ByRef arguments.
                        TranslateAccountSid(groupsid, hostName, translatedacctname, TranslatedAcctType)
                        ' A translation that returns UNKNOWN_ACCOUNT is logged, but processing
                        ' continues. The match test below decides whether anything is added.
                        If (String.Equals(translatedacctname, UNKNOWN_ACCOUNT, StringComparison.InvariantCultureIgnoreCase)) Then
                            Dim ErrorVal As Integer = Err.Number
                            mGlob.WriteToLog(ErrorVal, "Unable to translate the account" & Space(1) & strGroupSid & Space(1) & "on" & Space(1) & hostName, "Built-in Reports", "SeperateUserAndGroupsFromAceListUsingDictionary")
                        End If

                    Else
                        ' This branch runs when no SID was obtained for the key. The account is
                        ' logged and, with translatedacctname still empty, skipped.
                        Dim ErrorVal As Integer = Err.Number
                        mGlob.WriteToLog(ErrorVal, "Unable to translate the account" & Space(1) & strGroupSid & Space(1) & "on" & Space(1) & hostName, "Built-in Reports", "SeperateUserAndGroupsFromAceListUsingDictionary")

                    End If

                    ' An account is added only when the name returned for the SID equals the dctSelectedAccounts
                    ' key, ignoring case. If the lookup failed, translatedacctname stays empty and
                    ' nothing is added.
                    If (String.Compare(strGroupSid, translatedacctname, True) = 0) Then
                        ' Each matched account enters the set for its translated type with an
                        ' empty "$AllowNI" bucket, so later steps treat it like an account with no
                        ' explicit rights. Any other type is ignored.
                        Select Case TranslatedAcctType
                            Case "User"
                                ' The ContainsKey guard keeps an account already collected from
                                ' the folder's rules with its real buckets. The rule loop adds a
                                ' user's set entry before any of its buckets, so a SID missing
                                ' from users has no "$AllowNI" key and the Add below cannot
                                ' collide.
                                If users.ContainsKey(UserAccountName) = False Then
                                    users.Add(UserAccountName, UserAccountName)
                                    userPermissions.Add(UserAccountName & "$AllowNI", "")
                                End If
                            ' Alias and Group are handled together here, as in the rule loop.
                            Case "Group", "Alias"
                                If groups.ContainsKey(UserAccountName) = False Then
                                    groups.Add(UserAccountName, UserAccountName)
                                    groupPermissions.Add(UserAccountName & "$AllowNI", "")
                                End If
                            ' For well-known SIDs the guard checks wellKnownSids. A SID kept there
                            ' after an IsPermissionAppllicable rejection is not given the empty
                            ' bucket.
                            Case "Well Known Sid"
                                If wellKnownSids.ContainsKey(UserAccountName) = False Then
                                    wellKnownSids.Add(UserAccountName, UserAccountName)
                                    wellKnownPermissions.Add(UserAccountName & "$AllowNI", "")
                                End If

                        End Select

                    End If

                Next
                ' This runs once, after all selected accounts are added, with the same
                ' dictionaries the rule loop filled.
                GetUsersEffectivePermissionFromDictionary(users, userPermissions, groups, groupPermissions, wellKnownSids, wellKnownPermissions, shareName, folderName, folderPath, hostName, ownerName)
            End If

        Catch ex As Exception
            ' In a Catch block Visual Basic fills Err from the caught exception, so the log gets
            ' that number and description. No exception reaches the caller.
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SeperateUserAndGroupsFromAceListUsingDictionary")
        Finally
            ' The Finally only drops local references, on success and on failure alike.
            wellKnownPermissions = Nothing
            wellKnownSids = Nothing
            userPermissions = Nothing
            users = Nothing
            groupPermissions = Nothing
            groups = Nothing
            security = Nothing
            rules = Nothing
            accountType = Nothing
            accountName = Nothing
            serverName = Nothing
            rights = Nothing
            lastRights = Nothing
            spareText = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' For each user, every group for which CheckNestedGroupMemberShip is true is passed to MergeGroupPermissionsIntoUser with its membership text
    ''' kept as a source, then Authenticated Users and Everyone are checked. Only after that are the
    ''' user's rows stored. Group and well-known rows are written after all users.
    ''' </summary>
    Private Sub GetUsersEffectivePermissionFromDictionary(ByRef users As Dictionary(Of String, String), ByRef userPermissions As Dictionary(Of String, String),
                                   ByRef groups As Dictionary(Of String, String), ByRef groupPermissions As Dictionary(Of String, String),
                                   ByRef wellKnownSids As Dictionary(Of String, String), ByRef wellKnownPermissions As Dictionary(Of String, String),
                                   ByRef shareName As String, ByRef folderName As String,
                                   ByVal folderPath As String, ByVal hostName As String, ByVal ownerName As String)
        Dim nameText, typeText As String

        Dim sidText As String = String.Empty
        Dim rightsText As String = String.Empty
        typeText = String.Empty
        nameText = String.Empty
        Dim inheritedFrom As List(Of String)
        Dim otherList As List(Of String)
        Dim description As StringBuilder
        Dim membership As String = String.Empty
        ' inheritedFrom and description are reused for every user and emptied after each user's
        ' rows are stored.
        inheritedFrom = New List(Of String)
        otherList = New List(Of String)
        description = New StringBuilder

        Try
            ' With no users, the loop is skipped and only group and well-known rows are written.
            If users.Count > 0 Then
                For Each userSid In users.Keys
                    ' The well-known handling appears in both branches. A user therefore gets
                    ' Authenticated Users and Everyone merged whether or not the folder has group
                    ' rules.
                    If groups.Count > 0 Then
                        For Each groupSid In groups.Keys
                            ' membership is reset so that text from the previous group cannot be
                            ' reported for this one. CheckNestedGroupMemberShip fills it through
                            ' its ByRef argument.
                            membership = String.Empty
                            ' Only groups for which CheckNestedGroupMemberShip returns True are
                            ' merged. Each such group adds one "Inherited from" line built from
                            ' membership.
                            If CheckNestedGroupMemberShip(userSid, groupSid, membership) Then
                                inheritedFrom.Add(membership)
                                MergeGroupPermissionsIntoUser(groupSid, userSid, groupPermissions, userPermissions)
                            End If
                        Next
                        For Each wellKnownSid In wellKnownSids.Keys
                            ' S-1-5-11 is Authenticated Users. Its permissions are merged into
                            ' every user for which IsGuestAccount is false, and it is named in the
                            ' description.
                            If Not IsGuestAccount(userSid) Then
                                If wellKnownSid = "S-1-5-11" Then
                                    inheritedFrom.Add("Authenticated Users")
                                    MergeGroupPermissionsIntoUser(wellKnownSid, userSid, wellKnownPermissions, userPermissions)
                                End If
                            End If
                            ' S-1-1-0 is Everyone. Its permissions are merged for every user,
                            ' guests included, and no source line is added for it.
                            If wellKnownSid = "S-1-1-0" Then
                                MergeGroupPermissionsIntoUser(wellKnownSid, userSid, wellKnownPermissions, userPermissions)
                            End If
                        Next

                    Else
                        For Each wellKnownSid In wellKnownSids.Keys
                            If Not IsGuestAccount(userSid) Then
                                If wellKnownSid = "S-1-5-11" Then
                                    inheritedFrom.Add("Authenticated Users")
                                    MergeGroupPermissionsIntoUser(wellKnownSid, userSid, wellKnownPermissions, userPermissions)
                                End If
                            End If
                            If wellKnownSid = "S-1-1-0" Then
                                MergeGroupPermissionsIntoUser(wellKnownSid, userSid, wellKnownPermissions, userPermissions)
                            End If
                        Next
                    End If

                    ' Each source becomes one line. Take a user reached through one group whose
                    ' membership text is G, on a folder that also has an Authenticated Users rule.
                    ' That user gets "Inherited from: G", "Inherited from: Authenticated Users"
                    ' and "Explicitly assigned", separated by vbNewLine.
                    For Each source As String In inheritedFrom

                        If Not description.ToString() = "" Then

                            description.Append("Inherited from:").Append(Space(1)).Append(source).Append(vbNewLine)

                        Else

                            description.Append("Inherited from:").Append(Space(1)).Append(source).Append(vbNewLine)

                        End If

                    Next

                    ' This line is appended for every user, whether or not the user has explicit
                    ' rules.
                    description.Append("Explicitly assigned")

                    ' The user's merged buckets are resolved and stored here, so all the merges
                    ' above must finish first. The description becomes the source text of every
                    ' row written for this user.
                    StoreEffectivePermissionForUser(userPermissions, userSid, shareName, folderName, folderPath, description.ToString)
                    ' Clearing here keeps one user's sources out of the next user's description.
                    inheritedFrom.Clear()
                    description.Length = 0
                Next
            End If

            ' Group rows, then well-known rows, are written after every user has been merged, from
            ' the same dictionaries that served as merge sources.
            StoreGroupEffectivePermissions(groupPermissions, groups, shareName, folderName, folderPath)
            StoreGroupEffectivePermissions(wellKnownPermissions, wellKnownSids, shareName, folderName, folderPath)

        Catch ex As Exception
            ' A failure here is logged and ends the remaining work for this folder. If it happens
            ' in the user loop, that includes the group and well-known rows.
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetUsersEffectivePermissionFromDictionary")
        Finally
            sidText = Nothing
            rightsText = Nothing
            nameText = Nothing
            typeText = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Works out one account's rights from its four buckets and writes one row per right. With SQL
    ''' Server as the backend, the collected list is also sent through InsertBulkFolderSecuritySQL.
    ''' </summary>
    Private Sub StoreEffectivePermissionForUser(ByVal permissions As Dictionary(Of String, String), ByRef accountSid As String, ByRef shareName As String, ByRef folderName As String, ByRef folderPath As String, ByRef sourceText As String)
        Dim permissionList As List(Of String)
        Dim rightsArray() As String
        Dim allowInherited As String = String.Empty
        Dim allowExplicit, combined, result As String
        Dim builder As StringBuilder
        Dim denyInherited As String = String.Empty
        combined = String.Empty
        builder = New StringBuilder
        allowExplicit = String.Empty
        Dim denyExplicit As String = String.Empty
        result = String.Empty
        ' permissionList gathers this account's SQL entries for one InsertBulkFolderSecuritySQL
        ' call at the end.
        permissionList = New List(Of String)
        Dim accessIndex, sqlIndex As Integer
        Try
            allowInherited = String.Empty
            denyInherited = String.Empty
            combined = String.Empty
            ' A missing bucket comes back as Nothing from TryGetValue and is passed to RemoveRepeatedPermissionsFromString as
            ' such.
            permissions.TryGetValue(accountSid & ALLOW, allowInherited)
            permissions.TryGetValue(accountSid & DENY, denyInherited)
            permissions.TryGetValue(accountSid & "$AllowNI", allowExplicit)
            permissions.TryGetValue(accountSid & "$DenyNI", denyExplicit)

            ' Each of the four buckets is passed through RemoveRepeatedPermissionsFromString
            ' before any combining, since repeats can pile up when several rules share a key.
            allowInherited = RemoveRepeatedPermissionsFromString(allowInherited)
            denyInherited = RemoveRepeatedPermissionsFromString(denyInherited)
            allowExplicit = RemoveRepeatedPermissionsFromString(allowExplicit)
            denyExplicit = RemoveRepeatedPermissionsFromString(denyExplicit)


            ' Inherited allows are paired with inherited denies first. The output, combined, is
            ' added to the explicit allows, and the explicit deny bucket is then applied to that
            ' sum in the second call. Inherited denies thus touch only inherited allows, while
            ' explicit denies reach both.
            InterSectGrouprights(allowInherited, denyInherited, combined)
            allowExplicit += combined
            InterSectGrouprights(allowExplicit, denyExplicit, result)
            ' result is deduplicated, copied into combined and deduplicated again. From here on,
            ' combined holds the account's rights.
            result = RemoveRepeatedPermissionsFromString(result)
            combined = ""
            combined += result
            combined = RemoveRepeatedPermissionsFromString(combined)

            ' accountSid must be SID text. Otherwise this constructor throws, the Catch logs it,
            ' and no row is written for this account.
            Dim sid As SecurityIdentifier = New SecurityIdentifier(accountSid)
            Dim accountName As String = String.Empty
            Dim accountType As String = String.Empty
            ' Translation uses AssignedServerName, the server set by
            ' SeperateUserAndGroupsFromAceListUsingDictionary. accountName becomes the account
            ' column of every row.
            TranslateAccountSid(sid, AssignedServerName, accountName, accountType)
            ' Read Permissions and Change Permissions are added only for User accounts that
            ' IsMemberOfAdminstrator accepts. The next RemoveRepeatedPermissionsFromString pass is
            ' applied afterwards, so rights already present are not left doubled.
            If accountType = "User" Then
                If IsMemberOfAdminstrator(accountName) Then
                    combined = combined & "Read Permissions#Change Permissions#"
                End If

            End If
            combined = RemoveRepeatedPermissionsFromString(combined)
            ' Split on '#' leaves an empty last entry when the text ends with '#'. For example,
            ' "Read Permissions#Change Permissions#" gives "Read Permissions", "Change
            ' Permissions" and "".
            rightsArray = Split(combined, "#")
            ' Only the MDB and SQL backends are handled; with any other BackEndDatabase value no
            ' row is written. In the MDB branch each StoreFolderSecuritywithDataBase call writes
            ' its row directly.
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = modGlobal.DatabaseType.MDB Then
                ' When IsEmptyList is true, a row with an empty right is written first. The rows below may
                ' still follow it.
                If IsEmptyList(rightsArray) Then
                    Call StoreFolderSecuritywithDataBase(strSecurityTableName, AssignedServerName, shareName, folderName, folderPath, accountName, "", "", "", sourceText)
                End If
                ' When IsFullControl is true, a single "Full control" row stands in for all the
                ' individual rights.
                If IsFullControl(rightsArray) Then
                    Call StoreFolderSecuritywithDataBase(strSecurityTableName, AssignedServerName, shareName, folderName, folderPath, accountName, "Full control", "", "", sourceText)
                Else
                    ' When IsFullControl is false, one row is written per non-empty right, and
                    ' every row shares sourceText.
                    For accessIndex = 0 To rightsArray.Length - 1

                        ' Empty entries, such as the one after a trailing '#', produce no row.
                        If Not rightsArray(accessIndex) = "" Then
                            StoreFolderSecuritywithDataBase(strSecurityTableName, AssignedServerName, shareName, folderName, folderPath, accountName, rightsArray(accessIndex), "", "", sourceText)
                        End If
                    Next
                End If

            ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = modGlobal.DatabaseType.SQL Then
                If IsEmptyList(rightsArray) Then
                    ' CreateFolderBulkInsertQuery also receives permissionList, and that list is joined and sent after all
                    ' rows are written.
                    Call CreateFolderBulkInsertQuery(strSecurityTableName, AssignedServerName, shareName, folderName, folderPath, accountName, "", "", "", sourceText, permissionList)
                End If
                ' The SQL branch makes the same empty, full-control and per-right choices as the
                ' MDB branch.
                If IsFullControl(rightsArray) Then
                    CreateFolderBulkInsertQuery(strSecurityTableName, AssignedServerName, shareName, folderName, folderPath, accountName, "Full control", "", "", sourceText, permissionList)
                Else
                    For sqlIndex = 0 To rightsArray.Length - 1
                        If Not String.IsNullOrEmpty(rightsArray(sqlIndex)) Then
                            CreateFolderBulkInsertQuery(strSecurityTableName, AssignedServerName, shareName, folderName, folderPath, accountName, rightsArray(sqlIndex), "", "", sourceText, permissionList)
                        End If
                    Next
                End If
            End If
            ' The bulk send happens once per account, after all of its entries are collected.
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = modGlobal.DatabaseType.SQL Then
                Dim joinedPermissions As String = String.Empty
                If (permissionList.Count > 0) Then
                    ' Entries are joined with ';', so two entries A and B are sent as "A;B".
                    joinedPermissions = String.Join(";", permissionList.ToArray)
                End If
                ' InsertBulkFolderSecuritySQL is called even when no rights were collected, and then receives an empty
                ' string.
                InsertBulkFolderSecuritySQL(strSecurityTableName, joinedPermissions)
            End If

        Catch ex As Exception
            ' An exception here, including one from the SQL send, is logged and the account's
            ' remaining rows are not written. The caller's loop then continues with the next user.
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreEffectivePermissionForUser")
        End Try

    End Sub

End Class
