' Reads the access rules of one folder and sorts them into nine dictionaries: an identity table, a
' plain-permission table and a cumulative-permission table for each of three principal kinds
' (users, groups with aliases, and well-known SIDs). For each rule, TranslateAccountSid decides
' the principal kind and InterpretAccessMaskBasicRights interprets the rights mask; the flag it
' returns chooses between the plain and the cumulative table. Permission keys join the SID string
' to a suffix that marks allow or deny and inherited or explicit. When a key repeats, the new text
' is put in front of the stored text. Once every rule is sorted, the nine tables and the caller's
' folder details go to one of two report builders, chosen by whether any selected accounts exist.
' The server name taken from the folder path is also stored in the class member
' AssignedServerName.
#Region "Imports directives"

Imports System.DirectoryServices
Imports System.Security.Permissions
Imports System.Security.Principal
Imports System.IO
Imports System.Security.AccessControl

#End Region

Partial Public Class BuiltinReports

#Region "Declarations"


    ' $ sign is used in the beginning to eliminate conflicts with user names

    ' Dictionary to store list of users with same name
    Private dic_IdentitiesWithSameName As Dictionary(Of String, List(Of String))

#End Region

#Region "Private Functions"


    ' Purpose   : Separate the ACEs of a folder into dictionaries by principal type
    ' Inputs    : strShareName, strFolderName, strFolderPath, strHostName, strOwnerName
    ' Outputs   : none
    Private Sub SeperatePrincipalsFromAceListUsingDictionary(ByRef strShareName As String, ByRef strFolderName As String, ByRef strFolderPath As String, ByRef strHostName As String, ByRef strOwnerName As String)
        ' The five ByRef arguments are never assigned in this method; they are only passed on,
        ' unchanged, to the report builder at the end. acl and rules hold the folder's security
        ' descriptor and its rule list for the length of one call.
        Dim acl As DirectorySecurity = Nothing
        Dim rules As AuthorizationRuleCollection = Nothing

        ' The loop reads strIdentityType and strLogonName only after each TranslateAccountSid call
        ' and assigns them nowhere else in the loop. Their values for each rule therefore come
        ' from that call, and strIdentityType is the value every branch below tests.
        Dim strIdentityType As String = String.Empty
        Dim strLogonName As String = String.Empty
        Dim strServerName As String = String.Empty
        Dim strAccessType As String = String.Empty
        Dim strSIDString As String = String.Empty
        Dim strItemType As String = String.Empty
        Dim strItemPath As String = String.Empty

        'Assign new dictionary for each call
        Dim dic_PermissionsUSER As New Dictionary(Of String, String)
        ' Plain-permission tables map a SID string plus one of four suffixes to the text
        ' InterpretAccessMaskBasicRights returns. They are used only when that call's cumulative
        ' flag comes back False.
        Dim dic_PermissionsGROUP As New Dictionary(Of String, String)
        Dim dic_PermissionsWKS As New Dictionary(Of String, String)

        ' Identity tables map each SID string to itself, so they act as sets of the distinct
        ' principals of each kind on this folder. A SID with many rules is still entered once.
        Dim dic_IdentitiesUSER As New Dictionary(Of String, String)
        Dim dic_IdentitiesGROUP As New Dictionary(Of String, String)
        Dim dic_IdentitiesWKS As New Dictionary(Of String, String)

        ' Cumulative tables use the same SID-plus-suffix keys as the plain tables but store the
        ' text that InterpretAccessMaskBasicRights places in its third argument. They are used
        ' only when the flag comes back True. One SID can have entries in both tables if its rules
        ' interpret differently.
        Dim dic_CumulativePermissionsUSER As New Dictionary(Of String, String)
        Dim dic_CumulativePermissionsGROUP As New Dictionary(Of String, String)
        Dim dic_CumulativePermissionsWKS As New Dictionary(Of String, String)

        ' Any failure from here on, such as a folder whose rules Directory.GetAccessControl cannot
        ' read, is logged by the Catch. The method then returns without calling DictPostProcessing or SearchAllItemsPermissionFromDictionary, so
        ' whatever tables were built for this folder are dropped.
        Try


            ' The server is taken from the folder's UNC path and then passed to
            ' TranslateAccountSid for every rule on this folder.
            strServerName = GetServerNameFromUNCPath(strFolderPath)

            ' Written to a class member so it outlives this call; each folder processed overwrites
            ' it, so it reflects the most recent folder only.
            AssignedServerName = strServerName

            ' Retrieve the ACL.
            acl = NetworkHost.GetDirectorySecurity(strFolderPath)

            ' Get the ACL as a set of access rules.
            ' List the access rules.
            rules = acl.GetAccessRules(True, True, GetType(SecurityIdentifier))

            ' GetAccessRules was called with explicit and inherited rules both included and with
            ' identities as SecurityIdentifier. rule.IdentityReference.Value is therefore a SID
            ' string in S-1-… form, not an account name, and every key in the nine tables is built
            ' from it.
            Dim rule As FileSystemAccessRule
            ' The rules of a DirectorySecurity are FileSystemAccessRule objects, which expose
            ' FileSystemRights and IsInherited. Rules are visited in collection order, and that
            ' order decides the order of text inside any merged value.
            For Each rule In rules
                ' We wish to retrieve the following information from SID
                ' user name (trusted or domain SID)
                ' logon name
                ' Object type
                ' logon server name
                ' logon type

                ' ----------------------------------------------------------------------------------

                TranslateAccountSid(rule.IdentityReference, strServerName, strLogonName, strIdentityType)

                ' Declared inside the loop so each rule starts from an empty string. Text from the
                ' previous rule cannot carry over into this rule's cumulative entry.
                Dim strRetvalFromParseFileSystemRights As String = String.Empty
                ' Starts False for each rule, is passed to InterpretAccessMaskBasicRights, then
                ' tested. False stores strAccessType in a plain table; True stores
                ' strRetvalFromParseFileSystemRights in a cumulative table.
                Dim bln_IsCumulativePermission As Boolean = False
                ' The rights mask is interpreted once per rule. Every branch below reuses this
                ' result instead of reading the mask again.
                strAccessType = InterpretAccessMaskBasicRights(rule.FileSystemRights, bln_IsCumulativePermission, strRetvalFromParseFileSystemRights)

                strItemType = strAccessType

                ' Any rule that is not Allow goes to the Else branch. AccessControlType has only
                ' Allow and Deny, so that branch handles deny rules and uses the DENY and $DenyNI
                ' suffixes.
                If rule.AccessControlType = AccessControlType.Allow Then
                    ' Alias and Group share the same GROUP tables. A rule whose type from TranslateAccountSid is
                    ' none of Alias, Group, User or Well Known Sid matches no branch and is left
                    ' out of every table.
                    If strIdentityType = "Alias" Or strIdentityType = "Group" Then
                        ' Do cumulative Sort nonetheless
                        If Not dic_IdentitiesGROUP.ContainsKey(rule.IdentityReference.Value) Then
                            ' Key and value are both the SID string. The ContainsKey check stops
                            ' Dictionary.Add from throwing on the second rule for the same group.
                            dic_IdentitiesGROUP.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                        End If

                        ' Inherited rules are keyed with the ALLOW suffix and explicit rules with
                        ' the $AllowNI suffix. A group with both kinds of rule keeps two separate
                        ' entries, one per key.
                        If rule.IsInherited = True Then
                            If bln_IsCumulativePermission = False Then
                                ' The first rule for a key creates the entry. A later rule with
                                ' the same SID, the same Allow outcome and the same inheritance
                                ' reaches the Else branch and is merged into that entry.
                                If Not dic_PermissionsGROUP.ContainsKey(rule.IdentityReference.Value & ALLOW) Then
                                    dic_PermissionsGROUP.Add(rule.IdentityReference.Value & ALLOW, strAccessType)
                                Else
                                    ' A merge puts the new text in front of the stored text, with
                                    ' no separator. Example: stored A, this rule yields B, and the
                                    ' entry becomes BA; a third rule yielding C makes it CBA, so
                                    ' the newest rule's text comes first.
                                    Dim strMultiplePermission As String = String.Empty
                                    Dim sb As New System.Text.StringBuilder
                                    ' The key is known to exist here, so TryGetValue fills
                                    ' strMultiplePermission with the text already stored.
                                    dic_PermissionsGROUP.TryGetValue(rule.IdentityReference.Value & ALLOW, strMultiplePermission)
                                    sb.Append(strAccessType).Append(strMultiplePermission)
                                    dic_PermissionsGROUP(rule.IdentityReference.Value & ALLOW) = sb.ToString
                                    ' Setting sb and strMultiplePermission to Nothing only drops
                                    ' local references. The merged string is already stored under
                                    ' the key.
                                    sb = Nothing
                                    strMultiplePermission = Nothing
                                End If
                            Else
                                ' Same add-or-merge pattern as the plain table, but the value is
                                ' the third-argument text from InterpretAccessMaskBasicRights, not
                                ' its return value.
                                If Not dic_CumulativePermissionsGROUP.ContainsKey(rule.IdentityReference.Value & ALLOW) Then
                                    dic_CumulativePermissionsGROUP.Add(rule.IdentityReference.Value & ALLOW, strRetvalFromParseFileSystemRights)
                                Else
                                    Dim strMultiplePermission As String = String.Empty
                                    Dim sb As New System.Text.StringBuilder
                                    dic_CumulativePermissionsGROUP.TryGetValue(rule.IdentityReference.Value & ALLOW, strMultiplePermission)
                                    ' The newest text is prepended here as well. Stored X plus a
                                    ' new rule's Y becomes YX.
                                    sb.Append(strRetvalFromParseFileSystemRights).Append(strMultiplePermission)
                                    dic_CumulativePermissionsGROUP(rule.IdentityReference.Value & ALLOW) = sb.ToString
                                    sb = Nothing
                                    strMultiplePermission = Nothing
                                End If
                            End If
                        Else
                            If bln_IsCumulativePermission = False Then
                                ' Explicit Allow rules get the literal $AllowNI suffix, while
                                ' inherited ones take the ALLOW member. The four suffixes must all
                                ' differ, or allow, deny, inherited and explicit entries for one
                                ' SID would merge into one key.
                                If Not dic_PermissionsGROUP.ContainsKey(rule.IdentityReference.Value & "$AllowNI") Then
                                    dic_PermissionsGROUP.Add(rule.IdentityReference.Value & "$AllowNI", strAccessType)
                                Else
                                    Dim strMultiplePermission As String = String.Empty
                                    Dim sb As New System.Text.StringBuilder
                                    dic_PermissionsGROUP.TryGetValue(rule.IdentityReference.Value & "$AllowNI", strMultiplePermission)

                                    ' Explicit entries merge newest-first, the same way as
                                    ' inherited ones.
                                    sb.Append(strAccessType).Append(strMultiplePermission)

                                    dic_PermissionsGROUP(rule.IdentityReference.Value & "$AllowNI") = sb.ToString
                                    sb = Nothing
                                    strMultiplePermission = Nothing
                                End If
                            Else
                                ' Explicit Allow rules whose flag came back True go to the
                                ' cumulative group table under the same $AllowNI key. That key can
                                ' exist in the plain table too without clashing.
                                If Not dic_CumulativePermissionsGROUP.ContainsKey(rule.IdentityReference.Value & "$AllowNI") Then
                                    dic_CumulativePermissionsGROUP.Add(rule.IdentityReference.Value & "$AllowNI", strRetvalFromParseFileSystemRights)
                                Else
                                    Dim strMultiplePermission As String = String.Empty
                                    Dim sb As New System.Text.StringBuilder
                                    dic_CumulativePermissionsGROUP.TryGetValue(rule.IdentityReference.Value & "$AllowNI", strMultiplePermission)
                                    sb.Append(strRetvalFromParseFileSystemRights).Append(strMultiplePermission)
                                    dic_CumulativePermissionsGROUP(rule.IdentityReference.Value & "$AllowNI") = sb.ToString
                                    sb = Nothing
                                    strMultiplePermission = Nothing
                                End If
                            End If
                        End If
                    ElseIf strIdentityType = "User" Then
                        ' Do cumulative Sort nonetheless
                        If Not dic_IdentitiesUSER.ContainsKey(rule.IdentityReference.Value) Then
                            ' User SIDs are kept in their own set, apart from groups and
                            ' well-known SIDs. Each report builder receives the three kinds as
                            ' separate table triples.
                            dic_IdentitiesUSER.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                        End If

                        ' The user branch repeats the group logic step for step. It differs only
                        ' in writing to the three USER tables.
                        If rule.IsInherited = True Then
                            If bln_IsCumulativePermission = False Then
                                If Not dic_PermissionsUSER.ContainsKey(rule.IdentityReference.Value & ALLOW) Then
                                    dic_PermissionsUSER.Add(rule.IdentityReference.Value & ALLOW, strAccessType)
                                Else
                                    Dim strMultiplePermission As String = String.Empty
                                    Dim sb As New System.Text.StringBuilder
                                    dic_PermissionsUSER.TryGetValue(rule.IdentityReference.Value & ALLOW, strMultiplePermission)
                                    ' Example: two inherited Allow rules for one user, the first
                                    ' yielding P and the second Q, leave the key SID plus ALLOW
                                    ' holding QP.
                                    sb.Append(strAccessType).Append(strMultiplePermission)
                                    dic_PermissionsUSER(rule.IdentityReference.Value & ALLOW) = sb.ToString
                                    sb = Nothing
                                    strMultiplePermission = Nothing
                                End If
                            Else
                                If Not dic_CumulativePermissionsUSER.ContainsKey(rule.IdentityReference.Value & ALLOW) Then
                                    dic_CumulativePermissionsUSER.Add(rule.IdentityReference.Value & ALLOW, strRetvalFromParseFileSystemRights)
                                Else
                                    Dim strMultiplePermission As String = String.Empty
                                    Dim sb As New System.Text.StringBuilder
                                    ' The key is known to exist here, so TryGetValue fills
                                    ' strMultiplePermission before the newer cumulative text is
                                    ' placed in front of it.
                                    dic_CumulativePermissionsUSER.TryGetValue(rule.IdentityReference.Value & ALLOW, strMultiplePermission)
                                    sb.Append(strRetvalFromParseFileSystemRights).Append(strMultiplePermission)
                                    dic_CumulativePermissionsUSER(rule.IdentityReference.Value & ALLOW) = sb.ToString
                                    sb = Nothing
                                    strMultiplePermission = Nothing
                                End If
                            End If
                        Else
                            If bln_IsCumulativePermission = False Then
                                ' An explicit Allow rule for a user goes under SID plus $AllowNI,
                                ' kept apart from that user's inherited Allow entry.
                                If Not dic_PermissionsUSER.ContainsKey(rule.IdentityReference.Value & "$AllowNI") Then
                                    dic_PermissionsUSER.Add(rule.IdentityReference.Value & "$AllowNI", strAccessType)
                                Else
                                    Dim strMultiplePermission As String = String.Empty
                                    Dim sb As New System.Text.StringBuilder
                                    dic_PermissionsUSER.TryGetValue(rule.IdentityReference.Value & "$AllowNI", strMultiplePermission)
                                    sb.Append(strAccessType).Append(strMultiplePermission)
                                    dic_PermissionsUSER(rule.IdentityReference.Value & "$AllowNI") = sb.ToString
                                    sb = Nothing
                                    strMultiplePermission = Nothing
                                End If
                            Else
                                ' Explicit Allow rules with the cumulative flag set are collected
                                ' for users here, keyed the same way as in the plain user table.
                                If Not dic_CumulativePermissionsUSER.ContainsKey(rule.IdentityReference.Value & "$AllowNI") Then
                                    dic_CumulativePermissionsUSER.Add(rule.IdentityReference.Value & "$AllowNI", strRetvalFromParseFileSystemRights)
                                Else
                                    Dim strMultiplePermission As String = String.Empty
                                    Dim sb As New System.Text.StringBuilder
                                    dic_CumulativePermissionsUSER.TryGetValue(rule.IdentityReference.Value & "$AllowNI", strMultiplePermission)
                                    sb.Append(strRetvalFromParseFileSystemRights).Append(strMultiplePermission)
                                    dic_CumulativePermissionsUSER(rule.IdentityReference.Value & "$AllowNI") = sb.ToString
                                    sb = Nothing
                                    strMultiplePermission = Nothing
                                End If
                            End If
                        End If
                    ElseIf strIdentityType = "Well Known Sid" Then
                        ' Do cumulative Sort nonetheless
                        If Not dic_IdentitiesWKS.ContainsKey(rule.IdentityReference.Value) Then
                            ' A well-known SID enters its identity table before the
                            ' IsPermissionAppllicable test. If every rule of that SID is filtered
                            ' out, the SID is still listed but has no permission entries.
                            dic_IdentitiesWKS.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                        End If

                        ' Inheritance splits the keys here just as it does for users and groups.
                        ' Only this kind also runs each rule through IsPermissionAppllicable.
                        If rule.IsInherited = True Then
                            If bln_IsCumulativePermission = False Then
                                ' Following IF statement is added to eliminate all the unwanted permissions like CreatorGroup, etc
                                If IsPermissionAppllicable(rule) = True Then
                                    ' Reached only when IsPermissionAppllicable returns True for
                                    ' the rule. User and group rules never pass through that test.
                                    If Not dic_PermissionsWKS.ContainsKey(rule.IdentityReference.Value & ALLOW) Then
                                        dic_PermissionsWKS.Add(rule.IdentityReference.Value & ALLOW, strAccessType)
                                    Else
                                        Dim strMultiplePermission As String = String.Empty
                                        Dim sb As New System.Text.StringBuilder
                                        ' The key is known to exist here, so TryGetValue fills
                                        ' strMultiplePermission, and the new text goes in front of
                                        ' the stored text.
                                        dic_PermissionsWKS.TryGetValue(rule.IdentityReference.Value & ALLOW, strMultiplePermission)
                                        sb.Append(strAccessType).Append(strMultiplePermission)
                                        dic_PermissionsWKS(rule.IdentityReference.Value & ALLOW) = sb.ToString
                                        sb = Nothing
                                        strMultiplePermission = Nothing
                                    End If
                                End If
                            Else
                                ' Following IF statement is added to eliminate all the unwanted permissions like CreatorGroup, etc
                                If IsPermissionAppllicable(rule) = True Then
                                    ' Cumulative entries for well-known SIDs pass the same filter
                                    ' as plain ones, so a rule left out of one table is not added
                                    ' to the other.
                                    If Not dic_CumulativePermissionsWKS.ContainsKey(rule.IdentityReference.Value & ALLOW) Then
                                        dic_CumulativePermissionsWKS.Add(rule.IdentityReference.Value & ALLOW, strRetvalFromParseFileSystemRights)
                                    Else
                                        Dim strMultiplePermission As String = String.Empty
                                        Dim sb As New System.Text.StringBuilder
                                        dic_CumulativePermissionsWKS.TryGetValue(rule.IdentityReference.Value & ALLOW, strMultiplePermission)
                                        sb.Append(strRetvalFromParseFileSystemRights).Append(strMultiplePermission)
                                        dic_CumulativePermissionsWKS(rule.IdentityReference.Value & ALLOW) = sb.ToString
                                        sb = Nothing
                                        strMultiplePermission = Nothing
                                    End If
                                End If
                            End If
                        Else
                            ' Explicit well-known-SID rules take the $AllowNI suffix, again only
                            ' after IsPermissionAppllicable accepts them.
                            If bln_IsCumulativePermission = False Then
                                ' Following IF statement is added to eliminate all the unwanted permissions like CreatorGroup, etc
                                If IsPermissionAppllicable(rule) = True Then
                                    ' A first accepted explicit rule creates the entry; later
                                    ' accepted rules with the same key are merged newest-first.
                                    If Not dic_PermissionsWKS.ContainsKey(rule.IdentityReference.Value & "$AllowNI") Then
                                        dic_PermissionsWKS.Add(rule.IdentityReference.Value & "$AllowNI", strAccessType)
                                    Else
                                        Dim strMultiplePermission As String = String.Empty
                                        Dim sb As New System.Text.StringBuilder

                                        dic_PermissionsWKS.TryGetValue(rule.IdentityReference.Value & "$AllowNI", strMultiplePermission)

                                        sb.Append(strAccessType).Append(strMultiplePermission)

                                        dic_PermissionsWKS(rule.IdentityReference.Value & "$AllowNI") = sb.ToString
                                        sb = Nothing
                                        strMultiplePermission = Nothing
                                    End If
                                End If
                            Else
                                ' Following IF statement is added to eliminate all the unwanted permissions like CreatorGroup, etc
                                If IsPermissionAppllicable(rule) = True Then
                                    ' Explicit, cumulative and accepted: the third-argument text
                                    ' is stored, or prepended to the text already stored under the
                                    ' same key.
                                    If Not dic_CumulativePermissionsWKS.ContainsKey(rule.IdentityReference.Value & "$AllowNI") Then
                                        dic_CumulativePermissionsWKS.Add(rule.IdentityReference.Value & "$AllowNI", strRetvalFromParseFileSystemRights)
                                    Else
                                        Dim strMultiplePermission As String = String.Empty
                                        Dim sb As New System.Text.StringBuilder
                                        dic_CumulativePermissionsWKS.TryGetValue(rule.IdentityReference.Value & "$AllowNI", strMultiplePermission)
                                        sb.Append(strRetvalFromParseFileSystemRights).Append(strMultiplePermission)
                                        dic_CumulativePermissionsWKS(rule.IdentityReference.Value & "$AllowNI") = sb.ToString
                                        sb = Nothing
                                        strMultiplePermission = Nothing
                                    End If
                                End If
                            End If
                        End If
                    End If
                Else
                    ' The deny branch mirrors the allow branch key for key, swapping ALLOW for
                    ' DENY and $AllowNI for $DenyNI. An allow entry and a deny entry for the same
                    ' SID therefore never merge.
                    If strIdentityType = "Alias" Or strIdentityType = "Group" Then
                        ' Do cumulative Sort nonetheless
                        If Not dic_IdentitiesGROUP.ContainsKey(rule.IdentityReference.Value) Then
                            ' Identity tables are shared by allow and deny rules. A group with
                            ' rules of both types is still listed only once.
                            dic_IdentitiesGROUP.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                        End If

                        If rule.IsInherited = True Then
                            If bln_IsCumulativePermission = False Then
                                ' Inherited deny rules for a group whose flag came back False are
                                ' keyed with the DENY suffix.
                                If Not dic_PermissionsGROUP.ContainsKey(rule.IdentityReference.Value & DENY) Then
                                    dic_PermissionsGROUP.Add(rule.IdentityReference.Value & DENY, strAccessType)
                                Else
                                    Dim strMultiplePermission As String = String.Empty
                                    Dim sb As New System.Text.StringBuilder
                                    dic_PermissionsGROUP.TryGetValue(rule.IdentityReference.Value & DENY, strMultiplePermission)
                                    ' Deny text merges newest-first too. Stored D plus a new
                                    ' rule's E becomes ED.
                                    sb.Append(strAccessType).Append(strMultiplePermission)
                                    dic_PermissionsGROUP(rule.IdentityReference.Value & DENY) = sb.ToString
                                    sb = Nothing
                                    strMultiplePermission = Nothing
                                End If
                            Else
                                ' Inherited deny rules with the cumulative flag set go to the
                                ' cumulative group table under the DENY key.
                                If Not dic_CumulativePermissionsGROUP.ContainsKey(rule.IdentityReference.Value & DENY) Then
                                    dic_CumulativePermissionsGROUP.Add(rule.IdentityReference.Value & DENY, strRetvalFromParseFileSystemRights)
                                Else
                                    Dim strMultiplePermission As String = String.Empty
                                    Dim sb As New System.Text.StringBuilder
                                    dic_CumulativePermissionsGROUP.TryGetValue(rule.IdentityReference.Value & DENY, strMultiplePermission)
                                    sb.Append(strRetvalFromParseFileSystemRights).Append(strMultiplePermission)
                                    dic_CumulativePermissionsGROUP(rule.IdentityReference.Value & DENY) = sb.ToString
                                    sb = Nothing
                                    strMultiplePermission = Nothing
                                End If
                            End If
                        Else
                            If bln_IsCumulativePermission = False Then
                                ' Explicit deny rules for a group use the literal $DenyNI suffix,
                                ' kept apart from the inherited DENY entry.
                                If Not dic_PermissionsGROUP.ContainsKey(rule.IdentityReference.Value & "$DenyNI") Then
                                    dic_PermissionsGROUP.Add(rule.IdentityReference.Value & "$DenyNI", strAccessType)
                                Else
                                    Dim strMultiplePermission As String = String.Empty
                                    Dim sb As New System.Text.StringBuilder
                                    dic_PermissionsGROUP.TryGetValue(rule.IdentityReference.Value & "$DenyNI", strMultiplePermission)
                                    sb.Append(strAccessType).Append(strMultiplePermission)
                                    dic_PermissionsGROUP(rule.IdentityReference.Value & "$DenyNI") = sb.ToString
                                    sb = Nothing
                                    strMultiplePermission = Nothing
                                End If
                            Else
                                ' Explicit cumulative deny text for a group is added or prepended
                                ' under the $DenyNI key.
                                If Not dic_CumulativePermissionsGROUP.ContainsKey(rule.IdentityReference.Value & "$DenyNI") Then
                                    dic_CumulativePermissionsGROUP.Add(rule.IdentityReference.Value & "$DenyNI", strRetvalFromParseFileSystemRights)
                                Else
                                    Dim strMultiplePermission As String = String.Empty
                                    Dim sb As New System.Text.StringBuilder
                                    dic_CumulativePermissionsGROUP.TryGetValue(rule.IdentityReference.Value & "$DenyNI", strMultiplePermission)
                                    sb.Append(strRetvalFromParseFileSystemRights).Append(strMultiplePermission)
                                    dic_CumulativePermissionsGROUP(rule.IdentityReference.Value & "$DenyNI") = sb.ToString
                                    sb = Nothing
                                    strMultiplePermission = Nothing
                                End If
                            End If
                        End If
                    ElseIf strIdentityType = "User" Then
                        ' Do cumulative Sort nonetheless
                        If Not dic_IdentitiesUSER.ContainsKey(rule.IdentityReference.Value) Then
                            ' A user seen only in deny rules is still added to the user identity
                            ' table, so the identity set does not depend on whether a rule allows
                            ' or denies.
                            dic_IdentitiesUSER.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                        End If

                        If rule.IsInherited = True Then
                            If bln_IsCumulativePermission = False Then
                                ' Inherited deny rules for a user are keyed with the DENY suffix
                                ' in the plain user table.
                                If Not dic_PermissionsUSER.ContainsKey(rule.IdentityReference.Value & DENY) Then
                                    dic_PermissionsUSER.Add(rule.IdentityReference.Value & DENY, strAccessType)
                                Else
                                    Dim strMultiplePermission As String = String.Empty
                                    Dim sb As New System.Text.StringBuilder
                                    dic_PermissionsUSER.TryGetValue(rule.IdentityReference.Value & DENY, strMultiplePermission)
                                    sb.Append(strAccessType).Append(strMultiplePermission)
                                    dic_PermissionsUSER(rule.IdentityReference.Value & DENY) = sb.ToString
                                    sb = Nothing
                                    strMultiplePermission = Nothing
                                End If
                            Else
                                ' Inherited deny rules for a user whose flag came back True store
                                ' the third-argument text under the same DENY key, in the
                                ' cumulative table.
                                If Not dic_CumulativePermissionsUSER.ContainsKey(rule.IdentityReference.Value & DENY) Then
                                    dic_CumulativePermissionsUSER.Add(rule.IdentityReference.Value & DENY, strRetvalFromParseFileSystemRights)
                                Else
                                    Dim strMultiplePermission As String = String.Empty
                                    Dim sb As New System.Text.StringBuilder
                                    dic_CumulativePermissionsUSER.TryGetValue(rule.IdentityReference.Value & DENY, strMultiplePermission)
                                    sb.Append(strRetvalFromParseFileSystemRights).Append(strMultiplePermission)
                                    dic_CumulativePermissionsUSER(rule.IdentityReference.Value & DENY) = sb.ToString
                                    sb = Nothing
                                    strMultiplePermission = Nothing
                                End If
                            End If
                        Else
                            If bln_IsCumulativePermission = False Then
                                ' Explicit deny rules for a user use the $DenyNI key in the plain
                                ' table.
                                If Not dic_PermissionsUSER.ContainsKey(rule.IdentityReference.Value & "$DenyNI") Then
                                    dic_PermissionsUSER.Add(rule.IdentityReference.Value & "$DenyNI", strAccessType)
                                Else
                                    Dim strMultiplePermission As String = String.Empty
                                    Dim sb As New System.Text.StringBuilder
                                    dic_PermissionsUSER.TryGetValue(rule.IdentityReference.Value & "$DenyNI", strMultiplePermission)
                                    sb.Append(strAccessType).Append(strMultiplePermission)
                                    dic_PermissionsUSER(rule.IdentityReference.Value & "$DenyNI") = sb.ToString
                                    sb = Nothing
                                    strMultiplePermission = Nothing
                                End If
                            Else
                                ' Explicit cumulative deny text for a user is added or prepended
                                ' under the $DenyNI key.
                                If Not dic_CumulativePermissionsUSER.ContainsKey(rule.IdentityReference.Value & "$DenyNI") Then
                                    dic_CumulativePermissionsUSER.Add(rule.IdentityReference.Value & "$DenyNI", strRetvalFromParseFileSystemRights)
                                Else
                                    Dim strMultiplePermission As String = String.Empty
                                    Dim sb As New System.Text.StringBuilder
                                    dic_CumulativePermissionsUSER.TryGetValue(rule.IdentityReference.Value & "$DenyNI", strMultiplePermission)
                                    sb.Append(strRetvalFromParseFileSystemRights).Append(strMultiplePermission)
                                    dic_CumulativePermissionsUSER(rule.IdentityReference.Value & "$DenyNI") = sb.ToString
                                    sb = Nothing
                                    strMultiplePermission = Nothing
                                End If
                            End If
                        End If
                    ElseIf strIdentityType = "Well Known Sid" Then
                        ' Do cumulative Sort nonetheless
                        If Not dic_IdentitiesWKS.ContainsKey(rule.IdentityReference.Value) Then
                            ' As in the allow branch, the SID is listed before any filtering. It
                            ' appears even if IsPermissionAppllicable rejects all of its deny
                            ' rules.
                            dic_IdentitiesWKS.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                        End If
                        ' Inherited deny rules for well-known SIDs take the DENY suffix; explicit
                        ' ones take $DenyNI.
                        If rule.IsInherited = True Then
                            If bln_IsCumulativePermission = False Then
                                ' Following IF statement is added to eliminate all the unwanted permissions like CreatorGroup, etc
                                If IsPermissionAppllicable(rule) = True Then
                                    ' Only deny rules that IsPermissionAppllicable accepts reach
                                    ' the plain well-known-SID table.
                                    If Not dic_PermissionsWKS.ContainsKey(rule.IdentityReference.Value & DENY) Then
                                        dic_PermissionsWKS.Add(rule.IdentityReference.Value & DENY, strAccessType)
                                    Else
                                        Dim strMultiplePermission As String = String.Empty
                                        Dim sb As New System.Text.StringBuilder
                                        dic_PermissionsWKS.TryGetValue(rule.IdentityReference.Value & DENY, strMultiplePermission)
                                        sb.Append(strAccessType).Append(strMultiplePermission)
                                        dic_PermissionsWKS(rule.IdentityReference.Value & DENY) = sb.ToString
                                        sb = Nothing
                                        strMultiplePermission = Nothing
                                    End If
                                End If
                            Else
                                ' Following IF statement is added to eliminate all the unwanted permissions like CreatorGroup, etc
                                If IsPermissionAppllicable(rule) = True Then
                                    ' Accepted inherited deny rules with the cumulative flag set
                                    ' store their third-argument text here under the DENY key.
                                    If Not dic_CumulativePermissionsWKS.ContainsKey(rule.IdentityReference.Value & DENY) Then
                                        dic_CumulativePermissionsWKS.Add(rule.IdentityReference.Value & DENY, strRetvalFromParseFileSystemRights)
                                    Else
                                        Dim strMultiplePermission As String = String.Empty
                                        Dim sb As New System.Text.StringBuilder
                                        dic_CumulativePermissionsWKS.TryGetValue(rule.IdentityReference.Value & DENY, strMultiplePermission)
                                        sb.Append(strRetvalFromParseFileSystemRights).Append(strMultiplePermission)
                                        dic_CumulativePermissionsWKS(rule.IdentityReference.Value & DENY) = sb.ToString
                                        sb = Nothing
                                        strMultiplePermission = Nothing
                                    End If
                                End If
                            End If
                        Else
                            ' This last case covers explicit deny rules for well-known SIDs. The
                            ' same filter applies to both the plain and the cumulative table.
                            If bln_IsCumulativePermission = False Then
                                ' Following IF statement is added to eliminate all the unwanted permissions like CreatorGroup, etc
                                If IsPermissionAppllicable(rule) = True Then
                                    ' An accepted explicit deny rule creates, or merges
                                    ' newest-first into, the SID plus $DenyNI entry.
                                    If Not dic_PermissionsWKS.ContainsKey(rule.IdentityReference.Value & "$DenyNI") Then
                                        dic_PermissionsWKS.Add(rule.IdentityReference.Value & "$DenyNI", strAccessType)
                                    Else
                                        Dim strMultiplePermission As String = String.Empty
                                        Dim sb As New System.Text.StringBuilder
                                        dic_PermissionsWKS.TryGetValue(rule.IdentityReference.Value & "$DenyNI", strMultiplePermission)
                                        sb.Append(strAccessType).Append(strMultiplePermission)
                                        dic_PermissionsWKS(rule.IdentityReference.Value & "$DenyNI") = sb.ToString
                                        sb = Nothing
                                        strMultiplePermission = Nothing
                                    End If
                                End If
                            Else
                                ' Following IF statement is added to eliminate all the unwanted permissions like CreatorGroup, etc
                                If IsPermissionAppllicable(rule) = True Then
                                    ' Accepted explicit deny rules with the cumulative flag set
                                    ' are collected under the $DenyNI key in the cumulative table.
                                    If Not dic_CumulativePermissionsWKS.ContainsKey(rule.IdentityReference.Value & "$DenyNI") Then
                                        dic_CumulativePermissionsWKS.Add(rule.IdentityReference.Value & "$DenyNI", strRetvalFromParseFileSystemRights)
                                    Else
                                        Dim strMultiplePermission As String = String.Empty
                                        Dim sb As New System.Text.StringBuilder
                                        dic_CumulativePermissionsWKS.TryGetValue(rule.IdentityReference.Value & "$DenyNI", strMultiplePermission)
                                        sb.Append(strRetvalFromParseFileSystemRights).Append(strMultiplePermission)
                                        ' The merged string replaces the stored value through the
                                        ' indexer. The indexer overwrites the entry instead of
                                        ' throwing as Add would.
                                        dic_CumulativePermissionsWKS(rule.IdentityReference.Value & "$DenyNI") = sb.ToString
                                        sb = Nothing
                                        strMultiplePermission = Nothing
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Next rule

            ' dctSelectedAccounts holds the accounts the search names (SearchSharedFolderPermissions sets
            ' it). If it holds any entry, all nine tables go to DictPostProcessing; otherwise they go to SearchAllItemsPermissionFromDictionary, with
            ' the same arguments.
            If dctSelectedAccounts.Count > 0 Then
                ' The caller's share name, folder name, path, host and owner pass through
                ' unchanged, with TYPE_FOLDER as the last argument. The tables are new on every
                ' call, so no entries from an earlier folder reach the receiver.
                DictPostProcessing(dic_IdentitiesUSER, dic_PermissionsUSER, dic_CumulativePermissionsUSER, dic_IdentitiesGROUP, dic_PermissionsGROUP, dic_CumulativePermissionsGROUP, dic_IdentitiesWKS, dic_PermissionsWKS, dic_CumulativePermissionsWKS, strShareName, strFolderName, strFolderPath, strHostName, strOwnerName, TYPE_FOLDER)
            Else
                ' Receives exactly the same nine tables and folder details as DictPostProcessing
                ' would; only the receiving method differs.
                SearchAllItemsPermissionFromDictionary(dic_IdentitiesUSER, dic_PermissionsUSER, dic_CumulativePermissionsUSER, dic_IdentitiesGROUP, dic_PermissionsGROUP, dic_CumulativePermissionsGROUP, dic_IdentitiesWKS, dic_PermissionsWKS, dic_CumulativePermissionsWKS, strShareName, strFolderName, strFolderPath, strHostName, strOwnerName, TYPE_FOLDER)
            End If


        Catch ex As Exception
            ' Err.Number and Err.Description are read from Visual Basic's Err object, which is
            ' filled from the caught exception when the Catch runs. The log entry names the report
            ' area and this method.
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SeperatePrincipalsFromAceListUsingDictionary")
        Finally
            ' Setting these locals to Nothing drops only this method's references; dictionaries
            ' already handed to DictPostProcessing or SearchAllItemsPermissionFromDictionary are not emptied by it.
            dic_PermissionsWKS = Nothing
            dic_IdentitiesWKS = Nothing
            dic_PermissionsUSER = Nothing
            dic_IdentitiesUSER = Nothing
            dic_PermissionsGROUP = Nothing
            dic_IdentitiesGROUP = Nothing

            ' Finally runs after a normal hand-off and after a logged error alike, so acl and
            ' rules are released on both paths.
            acl = Nothing
            rules = Nothing
            ' These strings are locals, so setting them to Nothing affects nothing outside this
            ' call.
            strIdentityType = Nothing
            strLogonName = Nothing
            strServerName = Nothing
            strAccessType = Nothing
            strItemType = Nothing
            strItemPath = Nothing
        End Try
    End Sub
#End Region


End Class
