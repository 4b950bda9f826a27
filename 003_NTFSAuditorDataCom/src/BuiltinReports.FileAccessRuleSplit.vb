' Reads the NTFS access rules of one file and sorts them by principal kind into users, groups
' (aliases included) and well-known SIDs. For each rule it converts the rights mask into
' basic-permission text and special-permission text. It then stores both in per-principal
' dictionaries whose keys join the SID string with an allow or deny and inherited or explicit
' suffix. Repeated rules for the same key are joined into one string. Once every rule is
' processed, all nine dictionaries go to one of two report builders, chosen by
' dctSelectedAccounts. A failure anywhere is logged, and that file yields no report output.
Imports System.Text
Imports System.IO
Imports System.Security
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.DirectoryServices
Imports NTFSAuditorDataCom.clsDBOperations
Imports NTFSAuditorCommon.NativeMethods
Imports System.Data.SqlClient

Partial Public Class BuiltinReports
#Region "Local Variables"
#End Region

#Region "Other Functions"
    ''' -----------------------------------------------------------------------------
    ''' Project		:   NTFSAuditor
    ''' Class		:   BuiltinReports
    ''' Procedure	:   SeperateBasicandSpecialPermFromFileAccessRules
    ''' Description	:   Separates ACE list for file from basic permission and
    '''                 special permissions
    ''' Inputs		:	[byRef]                     strShareName		 As String
    '''                 [byRef]                     strFileName	 As String
    '''                 [ByRef]                     strFilePath 	 As String
    '''                 [ByRef]                     strServerName	 As String
    '''                 [ByRef]                     strOwnerName      As String
    ''' Returns		:   Void
    ''' Errors		:   None
    ''' Date		:   1/16/2010
    ''' -----------------------------------------------------------------------------
    Private Sub SeperateBasicandSpecialPermFromFileAccessRules(ByRef strShareName As String, ByRef strFileName As String, ByRef strFilePath As String, ByRef strServerName As String, ByRef strOwnerName As String)
        ' Each names dictionary maps a SID string to itself and serves only as a duplicate-free
        ' set of the principals seen in the file's rules. Each basic and special permissions
        ' dictionary is keyed by that SID string plus one of four suffixes: ALLOW, DENY,
        ' "$AllowNI" or "$DenyNI". One principal can therefore own up to four entries per
        ' dictionary, one for each combination of allow or deny and inherited or explicit.
        Dim groupBasicPermissions, groupSpecialPermissions As Dictionary(Of String, String)
        Dim accessRuleCollection As AuthorizationRuleCollection
        Dim securitySettings As FileSecurity = Nothing
        accessRuleCollection = Nothing
        ' TranslateAccountSid fills identityName and identityType for each rule, and identityType
        ' alone decides which of the branches below receives the rule.
        Dim groupNames, userNames, wellKnownSidNames As Dictionary(Of String, String)
        Dim identityType As String = String.Empty
        Dim identityName As String = String.Empty
        Dim serverName As String = String.Empty
        ' principalCSVList carries the basic-permission text and permissionSum the
        ' special-permission text of the current rule only. Both are overwritten on every pass, so
        ' only the dictionaries carry data from one rule to the next.
        Dim principalCSVList As String = String.Empty
        Dim permissionSum As String = String.Empty
        Dim permissionPrincipalList As String = String.Empty
        Dim permissionType As String = String.Empty
        Dim userBasicPermissions As New Dictionary(Of String, String)
        groupBasicPermissions = New Dictionary(Of String, String)
        Dim userSpecialPermissions As Dictionary(Of String, String)
        Dim wellKnownBasicPermissions As New Dictionary(Of String, String)
        userNames = New Dictionary(Of String, String)
        groupNames = New Dictionary(Of String, String)
        wellKnownSidNames = New Dictionary(Of String, String)
        userSpecialPermissions = New Dictionary(Of String, String)
        groupSpecialPermissions = New Dictionary(Of String, String)
        Dim wellKnownSpecialPermissions As New Dictionary(Of String, String)
        Try
            ' The server name is derived from the UNC path, so strFilePath is expected in
            ' server-share form. The same name is handed to TranslateAccountSid for every rule of
            ' this file.
            serverName = GetServerNameFromUNCPath(strFilePath)
            ' AssignedServerName is set before the security descriptor is read, so it already
            ' names this file's server even when the read below throws and the method ends in the
            ' Catch.
            Me.AssignedServerName = serverName
            ' If GetFileSecurity handed back Nothing, the GetAccessRules call on the next line
            ' would throw, and the Catch would log it like any other failure.
            securitySettings = NetworkHost.GetFileSecurity(strFilePath)
            ' Passing True twice returns both explicit and inherited rules. Asking for
            ' SecurityIdentifier makes every IdentityReference a SID, which the DirectCast below
            ' depends on. It also makes IdentityReference.Value the SID string that every
            ' dictionary key is built from.
            accessRuleCollection = securitySettings.GetAccessRules(True, True, GetType(SecurityIdentifier))
            ' Rules are visited in the order GetAccessRules yields them. Because merges below put
            ' new text in front of stored text, this order decides the order of pieces inside each
            ' merged value.
            For Each accessRule As FileSystemAccessRule In accessRuleCollection
                ' identityType is declared outside the loop, so it keeps the previous entry's
                ' value unless TranslateAccountSid sets it for this entry. Any value other than "Alias", "Group",
                ' "User" or "Well Known Sid" means the entry is stored in no dictionary at all.
                TranslateAccountSid(DirectCast(accessRule.IdentityReference, SecurityIdentifier), serverName, identityName, identityType)
                ' rightsFlag and sidstring are reset for every rule before
                ' InterpretAccessMaskBasicRights_Special receives them, so nothing from the
                ' previous rule reaches that call through them.
                Dim sidstring As String = String.Empty
                Dim rightsFlag As Boolean = False
                ' Each interpreter sees only the current rule's own FileSystemRights mask. Rights
                ' from several rules for the same principal are combined only by string
                ' concatenation in the dictionaries, never by OR-ing masks.
                principalCSVList = InterpretAccessMaskBasicRights_Special(accessRule.FileSystemRights, rightsFlag, sidstring)
                permissionSum = InterpretAccesMaskEffectiveRightsSearch(accessRule.FileSystemRights)
                permissionPrincipalList = principalCSVList
                ' From here sidstring holds the result of InterpretAccesMaskEffectiveRightsSearch, replacing whatever it held after the
                ' InterpretAccessMaskBasicRights_Special call. This value feeds every special-permission dictionary, while
                ' principalCSVList from InterpretAccessMaskBasicRights_Special feeds every basic-permission dictionary.
                sidstring = permissionSum
                ' AccessControlType has only Allow and Deny, so the Else half at the bottom
                ' handles every deny rule. The two halves mirror each other and differ only in the
                ' key suffixes they use.
                If accessRule.AccessControlType = AccessControlType.Allow Then
                    ' Alias and Group SIDs share groupNames and the two group permission
                    ' dictionaries, so later processing receives them mixed together under one
                    ' group category.
                    If identityType = "Alias" Or identityType = "Group" Then
                        ' The name is recorded before the inherited check, so a principal is
                        ' listed exactly once whether it has inherited rules, explicit rules or
                        ' both.
                        If groupNames.ContainsKey(accessRule.IdentityReference.Value) = False Then
                            groupNames.Add(accessRule.IdentityReference.Value, accessRule.IdentityReference.Value)
                        End If
                        ' Inherited allow rules are keyed with the ALLOW suffix and explicit allow
                        ' rules with "$AllowNI". This keeps the two sources of the same SID in
                        ' separate entries instead of one merged string.
                        If accessRule.IsInherited = True Then
                            If groupBasicPermissions.ContainsKey(accessRule.IdentityReference.Value & ALLOW) = False Then
                                groupBasicPermissions.Add(accessRule.IdentityReference.Value & ALLOW, principalCSVList)
                            Else
                                ' When the key already exists, the new rule's text is placed in
                                ' front of the stored text with no separator added here. For
                                ' example, if an earlier rule stored "X" and this rule yields "Y",
                                ' the entry becomes "YX". Whether the result stays readable
                                ' depends on the format InterpretAccessMaskBasicRights_Special
                                ' returns.
                                Dim existingList As String = String.Empty
                                Dim listBuilder As New StringBuilder
                                groupBasicPermissions.TryGetValue(accessRule.IdentityReference.Value & ALLOW, existingList)
                                listBuilder.Append(principalCSVList).Append(existingList)
                                groupBasicPermissions(accessRule.IdentityReference.Value & ALLOW) = listBuilder.ToString
                                ' Setting the builder and string to Nothing only drops these local
                                ' references, and both leave scope at End If anyway.
                                listBuilder = Nothing
                                existingList = Nothing
                            End If
                            ' The special entry uses exactly the same key as the basic entry just
                            ' written. Every key present in groupBasicPermissions therefore also
                            ' exists in groupSpecialPermissions, and their values are built from
                            ' the same rules in the same order.
                            If groupSpecialPermissions.ContainsKey(accessRule.IdentityReference.Value & ALLOW) = False Then
                                groupSpecialPermissions.Add(accessRule.IdentityReference.Value & ALLOW, sidstring)
                            Else
                                Dim existingList As String = String.Empty
                                Dim listBuilder As New StringBuilder
                                groupSpecialPermissions.TryGetValue(accessRule.IdentityReference.Value & ALLOW, existingList)
                                ' Same prepend rule as the basic merge, applied to the
                                ' special-permission text. With stored "P" and new "Q", the entry
                                ' becomes "QP".
                                listBuilder.Append(sidstring).Append(existingList)
                                groupSpecialPermissions(accessRule.IdentityReference.Value & ALLOW) = listBuilder.ToString
                                listBuilder = Nothing
                                existingList = Nothing
                            End If
                        Else
                            ' For explicit group rules the literal "$AllowNI" is appended directly
                            ' to the SID string, giving keys of the form SID followed by $AllowNI.
                            If groupBasicPermissions.ContainsKey(accessRule.IdentityReference.Value & "$AllowNI") = False Then
                                groupBasicPermissions.Add(accessRule.IdentityReference.Value & "$AllowNI", principalCSVList)
                            Else
                                Dim existingList As String = String.Empty
                                Dim listBuilder As New StringBuilder
                                groupBasicPermissions.TryGetValue(accessRule.IdentityReference.Value & "$AllowNI", existingList)
                                ' Explicit allow rules for one group merge only with other
                                ' explicit allow rules, never with that group's inherited entry
                                ' under the ALLOW suffix.
                                listBuilder.Append(principalCSVList).Append(existingList)
                                groupBasicPermissions(accessRule.IdentityReference.Value & "$AllowNI") = listBuilder.ToString
                                listBuilder = Nothing
                                existingList = Nothing
                            End If
                            If groupSpecialPermissions.ContainsKey(accessRule.IdentityReference.Value & "$AllowNI") = False Then
                                ' The explicit special entry is created under the same "$AllowNI"
                                ' key as its basic counterpart, keeping the pair aligned.
                                groupSpecialPermissions.Add(accessRule.IdentityReference.Value & "$AllowNI", sidstring)
                            Else
                                Dim existingList As String = String.Empty
                                Dim listBuilder As New StringBuilder
                                groupSpecialPermissions.TryGetValue(accessRule.IdentityReference.Value & "$AllowNI", existingList)
                                listBuilder.Append(sidstring).Append(existingList)
                                groupSpecialPermissions(accessRule.IdentityReference.Value & "$AllowNI") = listBuilder.ToString
                                listBuilder = Nothing
                                existingList = Nothing
                            End If
                        End If
                    ElseIf identityType = "User" Then
                        ' User SIDs go only into userNames and the user dictionaries, using the
                        ' same four-suffix keying as groups.
                        If userNames.ContainsKey(accessRule.IdentityReference.Value) = False Then
                            userNames.Add(accessRule.IdentityReference.Value, accessRule.IdentityReference.Value)
                        End If
                        ' Inherited user allow rules land under the ALLOW suffix, while explicit
                        ' ones fall through to the "$AllowNI" branch further down.
                        If accessRule.IsInherited = True Then
                            ' This condition is used while adding list of permission for the key. (new file or existing file)
                            If userBasicPermissions.ContainsKey(accessRule.IdentityReference.Value & ALLOW) = False Then
                                userBasicPermissions.Add(accessRule.IdentityReference.Value & ALLOW, principalCSVList)
                            Else
                                Dim existingList As String = String.Empty
                                Dim listBuilder As New StringBuilder
                                userBasicPermissions.TryGetValue(accessRule.IdentityReference.Value & ALLOW, existingList)
                                ' With two inherited allow rules for one user yielding "A" then
                                ' "B", the stored value ends as "BA".
                                listBuilder.Append(principalCSVList).Append(existingList)
                                userBasicPermissions(accessRule.IdentityReference.Value & ALLOW) = listBuilder.ToString
                                listBuilder = Nothing
                                existingList = Nothing
                            End If
                            ' This condition is used while adding list of permission for the key. (new file or existing file)
                            If userSpecialPermissions.ContainsKey(accessRule.IdentityReference.Value & ALLOW) = False Then
                                userSpecialPermissions.Add(accessRule.IdentityReference.Value & ALLOW, sidstring)
                            Else
                                Dim existingList As String = String.Empty
                                Dim listBuilder As New StringBuilder
                                userSpecialPermissions.TryGetValue(accessRule.IdentityReference.Value & ALLOW, existingList)
                                listBuilder.Append(sidstring).Append(existingList)
                                userSpecialPermissions(accessRule.IdentityReference.Value & ALLOW) = listBuilder.ToString
                                listBuilder = Nothing
                                existingList = Nothing
                            End If
                        Else
                            If userBasicPermissions.ContainsKey(accessRule.IdentityReference.Value & "$AllowNI") = False Then
                                ' Explicit user allow rules get their own "$AllowNI" entry, so a
                                ' user with both inherited and explicit grants has two separate
                                ' basic entries.
                                userBasicPermissions.Add(accessRule.IdentityReference.Value & "$AllowNI", principalCSVList)
                            Else
                                Dim existingList As String = String.Empty
                                Dim listBuilder As New StringBuilder
                                userBasicPermissions.TryGetValue(accessRule.IdentityReference.Value & "$AllowNI", existingList)
                                listBuilder.Append(principalCSVList).Append(existingList)
                                userBasicPermissions(accessRule.IdentityReference.Value & "$AllowNI") = listBuilder.ToString
                                listBuilder = Nothing
                                existingList = Nothing
                            End If
                            ' This condition is used while adding list of permission for the key. (new file or existing file)
                            If userSpecialPermissions.ContainsKey(accessRule.IdentityReference.Value & "$AllowNI") = False Then
                                userSpecialPermissions.Add(accessRule.IdentityReference.Value & "$AllowNI", sidstring)
                            Else
                                Dim existingList As String = String.Empty
                                Dim listBuilder As New StringBuilder
                                userSpecialPermissions.TryGetValue(accessRule.IdentityReference.Value & "$AllowNI", existingList)
                                listBuilder.Append(sidstring).Append(existingList)
                                userSpecialPermissions(accessRule.IdentityReference.Value & "$AllowNI") = listBuilder.ToString
                                listBuilder = Nothing
                                existingList = Nothing
                            End If
                        End If
                    ElseIf identityType = "Well Known Sid" Then
                        ' Well-known SIDs are recorded in wellKnownSidNames before
                        ' IsPermissionAppllicable is checked. A well-known SID whose rules are all
                        ' rejected still appears in the names dictionary but has no basic or
                        ' special entries.
                        If wellKnownSidNames.ContainsKey(accessRule.IdentityReference.Value) = False Then
                            wellKnownSidNames.Add(accessRule.IdentityReference.Value, accessRule.IdentityReference.Value)
                        End If
                        If accessRule.IsInherited = True Then
                            ' This condition is used while adding list of permission for the key. (new file or existing file)
                            If IsPermissionAppllicable(accessRule) Then
                                ' Unlike the user and group branches, well-known SID entries are
                                ' stored only when IsPermissionAppllicable accepts the rule. The
                                ' basic update and the special update each call it separately,
                                ' with the same rule.
                                If wellKnownBasicPermissions.ContainsKey(accessRule.IdentityReference.Value & ALLOW) = False Then
                                    wellKnownBasicPermissions.Add(accessRule.IdentityReference.Value & ALLOW, principalCSVList)
                                Else
                                    Dim existingList As String = String.Empty
                                    Dim listBuilder As New StringBuilder
                                    wellKnownBasicPermissions.TryGetValue(accessRule.IdentityReference.Value & ALLOW, existingList)
                                    listBuilder.Append(principalCSVList).Append(existingList)
                                    wellKnownBasicPermissions(accessRule.IdentityReference.Value & ALLOW) = listBuilder.ToString
                                    listBuilder = Nothing
                                    existingList = Nothing
                                End If
                            End If
                            ' This condition is used while adding list of permission for the key. (new file or existing file)
                            If IsPermissionAppllicable(accessRule) Then
                                If wellKnownSpecialPermissions.ContainsKey(accessRule.IdentityReference.Value & ALLOW) = False Then
                                    ' The special entry for a well-known SID sits behind its own
                                    ' IsPermissionAppllicable call, so it stays paired with the
                                    ' basic entry only as long as both calls answer the same way
                                    ' for this rule.
                                    wellKnownSpecialPermissions.Add(accessRule.IdentityReference.Value & ALLOW, sidstring)
                                Else
                                    Dim existingList As String = String.Empty
                                    Dim listBuilder As New StringBuilder
                                    wellKnownSpecialPermissions.TryGetValue(accessRule.IdentityReference.Value & ALLOW, existingList)
                                    listBuilder.Append(sidstring).Append(existingList)
                                    wellKnownSpecialPermissions(accessRule.IdentityReference.Value & ALLOW) = listBuilder.ToString
                                    listBuilder = Nothing
                                    existingList = Nothing
                                End If
                            End If
                        Else
                            ' This condition is used while adding list of permission for the key. (new file or existing file)
                            If IsPermissionAppllicable(accessRule) Then
                                ' Explicit rules for well-known SIDs go under "$AllowNI", subject
                                ' to the same IsPermissionAppllicable filter as inherited ones.
                                If wellKnownBasicPermissions.ContainsKey(accessRule.IdentityReference.Value & "$AllowNI") = False Then
                                    wellKnownBasicPermissions.Add(accessRule.IdentityReference.Value & "$AllowNI", principalCSVList)
                                Else
                                    Dim existingList As String = String.Empty
                                    Dim listBuilder As New StringBuilder
                                    wellKnownBasicPermissions.TryGetValue(accessRule.IdentityReference.Value & "$AllowNI", existingList)
                                    listBuilder.Append(principalCSVList).Append(existingList)
                                    wellKnownBasicPermissions(accessRule.IdentityReference.Value & "$AllowNI") = listBuilder.ToString
                                    listBuilder = Nothing
                                    existingList = Nothing
                                End If
                            End If
                            ' This condition is used while adding list of permission for the key. (new file or existing file)
                            If IsPermissionAppllicable(accessRule) Then
                                If wellKnownSpecialPermissions.ContainsKey(accessRule.IdentityReference.Value & "$AllowNI") = False Then
                                    ' The explicit special entry for a well-known SID uses the
                                    ' same "$AllowNI" key as the basic entry above it.
                                    wellKnownSpecialPermissions.Add(accessRule.IdentityReference.Value & "$AllowNI", sidstring)
                                Else
                                    Dim existingList As String = String.Empty
                                    Dim listBuilder As New StringBuilder
                                    wellKnownSpecialPermissions.TryGetValue(accessRule.IdentityReference.Value & "$AllowNI", existingList)
                                    listBuilder.Append(sidstring).Append(existingList)
                                    wellKnownSpecialPermissions(accessRule.IdentityReference.Value & "$AllowNI") = listBuilder.ToString
                                    listBuilder = Nothing
                                    existingList = Nothing
                                End If
                            End If
                        End If
                    End If
                Else
                    ' Deny rules use the DENY suffix when inherited and "$DenyNI" when explicit. A
                    ' principal with both allow and deny rules therefore keeps them under distinct
                    ' keys and never in one merged string.
                    If identityType = "Alias" Or identityType = "Group" Then
                        If groupNames.ContainsKey(accessRule.IdentityReference.Value) = False Then
                            groupNames.Add(accessRule.IdentityReference.Value, accessRule.IdentityReference.Value)
                        End If
                        ' Inherited deny rules for groups are keyed with DENY, and explicit ones
                        ' with "$DenyNI" in the Else part.
                        If accessRule.IsInherited = True Then
                            ' This condition is used while adding list of permission for the key. (new file or existing file)
                            If groupBasicPermissions.ContainsKey(accessRule.IdentityReference.Value & DENY) = False Then
                                groupBasicPermissions.Add(accessRule.IdentityReference.Value & DENY, principalCSVList)
                            Else
                                Dim existingList As String = String.Empty
                                Dim listBuilder As New StringBuilder
                                groupBasicPermissions.TryGetValue(accessRule.IdentityReference.Value & DENY, existingList)
                                ' Deny texts merge by the same prepend rule as allow texts, with
                                ' the newest rule's text first.
                                listBuilder.Append(principalCSVList).Append(existingList)
                                groupBasicPermissions(accessRule.IdentityReference.Value & DENY) = listBuilder.ToString
                                listBuilder = Nothing
                                existingList = Nothing
                            End If
                            ' This condition is used while adding list of permission for the key. (new file or existing file)
                            If groupSpecialPermissions.ContainsKey(accessRule.IdentityReference.Value & DENY) = False Then
                                ' The special deny entry shares the DENY-suffixed key with the
                                ' basic deny entry written just above.
                                groupSpecialPermissions.Add(accessRule.IdentityReference.Value & DENY, sidstring)
                            Else
                                Dim existingList As String = String.Empty
                                Dim listBuilder As New StringBuilder
                                groupSpecialPermissions.TryGetValue(accessRule.IdentityReference.Value & DENY, existingList)
                                listBuilder.Append(sidstring).Append(existingList)
                                groupSpecialPermissions(accessRule.IdentityReference.Value & DENY) = listBuilder.ToString
                                listBuilder = Nothing
                                existingList = Nothing
                            End If
                        Else
                            ' This condition is used while adding list of permission for the key. (new file or existing file)
                            If groupBasicPermissions.ContainsKey(accessRule.IdentityReference.Value & "$DenyNI") = False Then
                                ' Explicit group deny rules get a "$DenyNI" entry, separate from
                                ' the group's inherited deny entry and from both of its allow
                                ' entries.
                                groupBasicPermissions.Add(accessRule.IdentityReference.Value & "$DenyNI", principalCSVList)
                            Else
                                Dim existingList As String = String.Empty
                                Dim listBuilder As New StringBuilder
                                groupBasicPermissions.TryGetValue(accessRule.IdentityReference.Value & "$DenyNI", existingList)
                                listBuilder.Append(principalCSVList).Append(existingList)
                                groupBasicPermissions(accessRule.IdentityReference.Value & "$DenyNI") = listBuilder.ToString
                                listBuilder = Nothing
                                existingList = Nothing
                            End If
                            ' This condition is used while adding list of permission for the key. (new file or existing file)
                            If groupSpecialPermissions.ContainsKey(accessRule.IdentityReference.Value & "$DenyNI") = False Then
                                groupSpecialPermissions.Add(accessRule.IdentityReference.Value & "$DenyNI", sidstring)
                            Else
                                Dim existingList As String = String.Empty
                                Dim listBuilder As New StringBuilder
                                groupSpecialPermissions.TryGetValue(accessRule.IdentityReference.Value & "$DenyNI", existingList)
                                listBuilder.Append(sidstring).Append(existingList)
                                groupSpecialPermissions(accessRule.IdentityReference.Value & "$DenyNI") = listBuilder.ToString
                                listBuilder = Nothing
                                existingList = Nothing
                            End If
                        End If
                    ElseIf identityType = "User" Then
                        ' A user with only deny rules is still added to userNames, so the names
                        ' dictionary lists every user seen in allow or deny rules.
                        If userNames.ContainsKey(accessRule.IdentityReference.Value) = False Then
                            userNames.Add(accessRule.IdentityReference.Value, accessRule.IdentityReference.Value)
                        End If
                        ' Inherited user deny rules use DENY, and explicit ones use "$DenyNI" in
                        ' the Else part.
                        If accessRule.IsInherited = True Then
                            ' This condition is used while adding list of permission for the key. (new file or existing file)
                            If userBasicPermissions.ContainsKey(accessRule.IdentityReference.Value & DENY) = False Then
                                userBasicPermissions.Add(accessRule.IdentityReference.Value & DENY, principalCSVList)
                            Else
                                Dim existingList As String = String.Empty
                                Dim listBuilder As New StringBuilder
                                userBasicPermissions.TryGetValue(accessRule.IdentityReference.Value & DENY, existingList)
                                listBuilder.Append(principalCSVList).Append(existingList)
                                userBasicPermissions(accessRule.IdentityReference.Value & DENY) = listBuilder.ToString
                                listBuilder = Nothing
                                existingList = Nothing
                            End If
                            ' This condition is used while adding list of permission for the key. (new file or existing file)
                            If userSpecialPermissions.ContainsKey(accessRule.IdentityReference.Value & DENY) = False Then
                                ' Same key as the basic deny entry above, so user basic and
                                ' special deny entries stay paired.
                                userSpecialPermissions.Add(accessRule.IdentityReference.Value & DENY, sidstring)
                            Else
                                Dim existingList As String = String.Empty
                                Dim listBuilder As New StringBuilder
                                userSpecialPermissions.TryGetValue(accessRule.IdentityReference.Value & DENY, existingList)
                                listBuilder.Append(sidstring).Append(existingList)
                                userSpecialPermissions(accessRule.IdentityReference.Value & DENY) = listBuilder.ToString
                                listBuilder = Nothing
                                existingList = Nothing
                            End If
                        Else
                            ' This condition is used while adding list of permission for the key. (new file or existing file)
                            If userBasicPermissions.ContainsKey(accessRule.IdentityReference.Value & "$DenyNI") = False Then
                                ' An explicit deny for a user creates or extends the "$DenyNI"
                                ' entry, leaving the user's inherited DENY entry untouched.
                                userBasicPermissions.Add(accessRule.IdentityReference.Value & "$DenyNI", principalCSVList)
                            Else
                                Dim existingList As String = String.Empty
                                Dim listBuilder As New StringBuilder
                                userBasicPermissions.TryGetValue(accessRule.IdentityReference.Value & "$DenyNI", existingList)
                                listBuilder.Append(principalCSVList).Append(existingList)
                                userBasicPermissions(accessRule.IdentityReference.Value & "$DenyNI") = listBuilder.ToString
                                listBuilder = Nothing
                                existingList = Nothing
                            End If
                            ' This condition is used while adding list of permission for the key. (new file or existing file)
                            If userSpecialPermissions.ContainsKey(accessRule.IdentityReference.Value & "$DenyNI") = False Then
                                userSpecialPermissions.Add(accessRule.IdentityReference.Value & "$DenyNI", sidstring)
                            Else
                                Dim existingList As String = String.Empty
                                Dim listBuilder As New StringBuilder
                                userSpecialPermissions.TryGetValue(accessRule.IdentityReference.Value & "$DenyNI", existingList)
                                listBuilder.Append(sidstring).Append(existingList)
                                userSpecialPermissions(accessRule.IdentityReference.Value & "$DenyNI") = listBuilder.ToString
                                listBuilder = Nothing
                                existingList = Nothing
                            End If
                        End If
                    ElseIf identityType = "Well Known Sid" Then
                        ' As in the allow half, the well-known SID is recorded here even if
                        ' IsPermissionAppllicable later rejects every deny rule for it.
                        If wellKnownSidNames.ContainsKey(accessRule.IdentityReference.Value) = False Then
                            wellKnownSidNames.Add(accessRule.IdentityReference.Value, accessRule.IdentityReference.Value)
                        End If
                        If accessRule.IsInherited = True Then
                            ' This condition is used while adding list of permission for the key. (new file or existing file)
                            If IsPermissionAppllicable(accessRule) Then
                                ' Inherited deny rules for well-known SIDs are stored under DENY
                                ' only when IsPermissionAppllicable accepts them.
                                If wellKnownBasicPermissions.ContainsKey(accessRule.IdentityReference.Value & DENY) = False Then
                                    wellKnownBasicPermissions.Add(accessRule.IdentityReference.Value & DENY, principalCSVList)
                                Else
                                    Dim existingList As String = String.Empty
                                    Dim listBuilder As New StringBuilder
                                    wellKnownBasicPermissions.TryGetValue(accessRule.IdentityReference.Value & DENY, existingList)
                                    listBuilder.Append(principalCSVList).Append(existingList)
                                    wellKnownBasicPermissions(accessRule.IdentityReference.Value & DENY) = listBuilder.ToString
                                    listBuilder = Nothing
                                    existingList = Nothing
                                End If
                            End If
                            ' This condition is used while adding list of permission for the key. (new file or existing file)
                            If IsPermissionAppllicable(accessRule) Then
                                If wellKnownSpecialPermissions.ContainsKey(accessRule.IdentityReference.Value & DENY) = False Then
                                    wellKnownSpecialPermissions.Add(accessRule.IdentityReference.Value & DENY, sidstring)
                                Else
                                    Dim existingList As String = String.Empty
                                    Dim listBuilder As New StringBuilder
                                    wellKnownSpecialPermissions.TryGetValue(accessRule.IdentityReference.Value & DENY, existingList)
                                    listBuilder.Append(sidstring).Append(existingList)
                                    wellKnownSpecialPermissions(accessRule.IdentityReference.Value & DENY) = listBuilder.ToString
                                    listBuilder = Nothing
                                    existingList = Nothing
                                End If
                            End If
                        Else
                            ' This condition is used while adding list of permission for the key. (new file or existing file)
                            If IsPermissionAppllicable(accessRule) Then
                                ' Explicit deny rules for well-known SIDs go under "$DenyNI",
                                ' again only after IsPermissionAppllicable accepts the rule.
                                If wellKnownBasicPermissions.ContainsKey(accessRule.IdentityReference.Value & "$DenyNI") = False Then
                                    wellKnownBasicPermissions.Add(accessRule.IdentityReference.Value & "$DenyNI", principalCSVList)
                                Else
                                    Dim existingList As String = String.Empty
                                    Dim listBuilder As New StringBuilder
                                    wellKnownBasicPermissions.TryGetValue(accessRule.IdentityReference.Value & "$DenyNI", existingList)
                                    listBuilder.Append(principalCSVList).Append(existingList)
                                    wellKnownBasicPermissions(accessRule.IdentityReference.Value & "$DenyNI") = listBuilder.ToString
                                    listBuilder = Nothing
                                    existingList = Nothing
                                End If
                            End If
                            ' This condition is used while adding list of permission for the key. (new file or existing file)
                            If IsPermissionAppllicable(accessRule) Then
                                If wellKnownSpecialPermissions.ContainsKey(accessRule.IdentityReference.Value & "$DenyNI") = False Then
                                    ' The special "$DenyNI" entry for a well-known SID mirrors the
                                    ' basic one, each behind its own applicability check.
                                    wellKnownSpecialPermissions.Add(accessRule.IdentityReference.Value & "$DenyNI", sidstring)
                                Else
                                    Dim existingList As String = String.Empty
                                    Dim listBuilder As New StringBuilder
                                    wellKnownSpecialPermissions.TryGetValue(accessRule.IdentityReference.Value & "$DenyNI", existingList)
                                    listBuilder.Append(sidstring).Append(existingList)
                                    wellKnownSpecialPermissions(accessRule.IdentityReference.Value & "$DenyNI") = listBuilder.ToString
                                    listBuilder = Nothing
                                    existingList = Nothing
                                End If
                            End If
                        End If
                    End If
                End If
            Next
            ' dctSelectedAccounts is never assigned in this method, so it must be set before SeperateBasicandSpecialPermFromFileAccessRules runs. A non-empty
            ' dctSelectedAccounts sends the results to DictPostProcessing, otherwise they go to SearchAllItemsPermissionFromDictionary. Both receive the same nine
            ' dictionaries, the ByRef report strings and TYPE_FILE.
            If dctSelectedAccounts.Count > 0 Then
                ' strServerName passed here is the caller's ByRef argument, not the serverName
                ' derived from the UNC path, so the two may differ. Only AssignedServerName
                ' carries the derived value.
                DictPostProcessing(userNames, userBasicPermissions, userSpecialPermissions, groupNames, groupBasicPermissions, groupSpecialPermissions, wellKnownSidNames, wellKnownBasicPermissions, wellKnownSpecialPermissions, strShareName, strFileName, strFilePath, strServerName, strOwnerName, TYPE_FILE)
            Else
                SearchAllItemsPermissionFromDictionary(userNames, userBasicPermissions, userSpecialPermissions, groupNames, groupBasicPermissions, groupSpecialPermissions, wellKnownSidNames, wellKnownBasicPermissions, wellKnownSpecialPermissions, strShareName, strFileName, strFilePath, strServerName, strOwnerName, TYPE_FILE)
            End If
        Catch ex As Exception
            ' Any failure ends here, including a missing file or an unreadable security descriptor
            ' in GetAccessControl. The error is logged and neither DictPostProcessing nor SearchAllItemsPermissionFromDictionary runs, so the report
            ' strings get nothing for this file and the partly filled dictionaries are dropped.
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SeperateBasicandSpecialPermFromAceFileListForFile")
        Finally
            ' Clearing these locals does not touch the ByRef report strings, which keep whatever
            ' DictPostProcessing or SearchAllItemsPermissionFromDictionary wrote into them.
            wellKnownBasicPermissions = Nothing
            wellKnownSidNames = Nothing
            userBasicPermissions = Nothing
            userNames = Nothing
            groupBasicPermissions = Nothing
            groupNames = Nothing
            ' These resets sit in Finally, so they run after a successful report call and after a
            ' logged failure alike.
            securitySettings = Nothing
            accessRuleCollection = Nothing
            identityType = Nothing
            identityName = Nothing
            serverName = Nothing
            principalCSVList = Nothing
            permissionPrincipalList = Nothing
            permissionType = Nothing
        End Try
    End Sub
#End Region

End Class
