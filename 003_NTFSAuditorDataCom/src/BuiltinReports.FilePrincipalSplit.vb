' Reads the access control list of one path and sorts its access entries into per-category
' dictionaries, then hands them to the report post-processing. The single method fetches the
' security descriptor and resolves each entry's SID to a principal kind through
' TranslateAccountSid. It turns the rights mask into report text through
' InterpretAccessMaskBasicRights and files that text under a key built from the SID plus an
' allow/deny and inherited/explicit suffix. Groups and aliases, users and well-known SIDs each get
' a SID set, a plain permission dictionary and an NI permission dictionary, nine in all. Once the
' loop ends, DictPostProcessing or SearchAllItemsPermissionFromDictionary receives all nine,
' depending on whether dctSelectedAccounts holds entries.
Imports System.Text
Imports System.IO
Imports NTFSAuditorCommon
Imports System.Security.AccessControl
Imports System.Security.Principal
Partial Public Class BuiltinReports

    Dim UserDictionary As Dictionary(Of String, List(Of String))

#Region "Separating the list of users and groups File"
    ''' <summary>
    ''' This function separate the Users and Groups from the Principal Colleciton and stores in to the relevant Dictionaries
    ''' </summary>
    Private Sub SeperatePrincipalsFromAceListUsingDictionary_FILE(ByRef strShareName As String, ByRef strFolderName As String, ByRef strFolderPath As String, ByRef strServerName As String, ByRef strOwnerName As String)

        ' Filled from fileSecurity with every rule on the path, explicit and inherited, and
        ' cleared again in the Finally block.
        Dim DACLs As AuthorizationRuleCollection = Nothing
        Dim fileSecurity As FileSecurity = Nothing

        ' Passed to TranslateAccountSid with strDomainFromSID for each entry; the routing below
        ' compares it against "Alias", "Group", "User" and "Well Known Sid", and any other value
        ' matches no branch.
        Dim strPrincipalSource As String = String.Empty
        Dim strDomainFromSID As String = String.Empty

        'will hold the server name from where we extract security on the objects
        Dim assignedServer As String = String.Empty

        ' Holds the InterpretAccessMaskBasicRights result for the current entry only; it is copied
        ' to fileAppReportType before anything is stored.
        Dim perm As String = String.Empty
        Dim permissionOnGroupsHasFullControl As String = String.Empty
        ' Same text as perm within an iteration; the plain dictionaries store and merge this
        ' variable, never permNI.
        Dim fileAppReportType As String = String.Empty

        Dim expandedPermissionForHasFullControl As String = String.Empty

        'Final user and group Dictionary
        Dim GroupAllowDictionary As New Dictionary(Of String, String)
        ' Keyed by SID string plus suffix, with the value being the concatenated perm text of
        ' every matching entry. Despite the name it also holds deny keys, told apart only by the
        ' suffix.
        Dim UserAllowDictionary As New Dictionary(Of String, String)

        ' Same key and merge scheme for well-known SIDs, but an entry reaches it only when
        ' IsPermissionAppllicable returns True for that rule.
        Dim WLSUserAllowDictionary As New Dictionary(Of String, String)

        ' The NI dictionaries hold permNI strings for entries where InterpretAccessMaskBasicRights set the flag, and the
        ' plain ones hold perm. Both use the same key forms.
        Dim GroupAllowDictionaryNI As New Dictionary(Of String, String)
        Dim UserAllowDictionaryNI As New Dictionary(Of String, String)

        ' The well-known NI dictionary is gated by IsPermissionAppllicable exactly like its plain
        ' counterpart.
        Dim WLSUserAllowDictionaryNI As New Dictionary(Of String, String)

        'to store the individual user and group SIDs
        Dim GroupSIDDictionary As New Dictionary(Of String, String)
        ' Used as sets: key and value are both the SID string, and a ContainsKey check guards each
        ' Add, so a SID named by several entries is kept once. Allow and deny entries both add
        ' their SID.
        Dim UserSIDDictionary As New Dictionary(Of String, String)
        ' A well-known SID is added here before the IsPermissionAppllicable check, so it can be
        ' present here with no key in either WLS permission dictionary.
        Dim WLSSIDDictionary As New Dictionary(Of String, String)

        ' The outer Try has only a Finally, which clears references whether the inner block
        ' finishes or its Catch logs an error.
        Try

            ' Any exception from here through the post-processing call goes to the Catch below,
            ' including one thrown partway through the loop. In that case the partly filled
            ' dictionaries are never passed on, and the caller sees no error.
            Try
                ' The server name from the UNC path goes both to the class-level
                ' AssignedServerName, which keeps it after this call returns, and to
                ' TranslateAccountSid for each entry.
                assignedServer = GetServerNameFromUNCPath(strFolderPath)
                AssignedServerName = assignedServer

                'Get the Permission and Owner Information on the File
                fileSecurity = NetworkHost.GetFileSecurity(strFolderPath)
                ' True, True requests both explicit and inherited rules. The SecurityIdentifier
                ' type makes each IdentityReference a SID, so IdentityReference.Value is the SID
                ' string (S-1-...), which is the base of every dictionary key below.
                DACLs = fileSecurity.GetAccessRules(True, True, GetType(SecurityIdentifier))

                ' Rules returned for a FileSecurity are FileSystemAccessRule objects; the loop
                ' reads their FileSystemRights, AccessControlType, IsInherited and
                ' IdentityReference.
                Dim filePermission As FileSystemAccessRule
                ' Passed to InterpretAccessMaskBasicRights as its second argument; it decides
                ' plain versus NI dictionary for the current entry.
                Dim IsAppReportType_ActualAppRpt As Boolean

                'loop through the ACL list to get the trustees and permissions in that ACL
                For Each filePermission In DACLs

                    ' The branch below reads strPrincipalSource after this call, so the principal
                    ' kind it holds for this entry decides which set of dictionaries, if any,
                    ' receives the entry.
                    TranslateAccountSid(filePermission.IdentityReference, assignedServer, strDomainFromSID, strPrincipalSource)

                    ' Declared inside the loop so each entry starts with an empty string; it is
                    ' stored only when the flag comes back True.
                    Dim permNI As String = String.Empty
                    ' This is reset for each entry so that routing depends only on this entry's
                    ' InterpretAccessMaskBasicRights result and not on a value left over from the previous entry.
                    IsAppReportType_ActualAppRpt = False
                    ' InterpretAccessMaskBasicRights sets the flag that picks the target. False stores perm in the plain
                    ' dictionaries and True stores permNI in the NI dictionaries. Each entry goes
                    ' to at most one of the two, and the other string is not kept.
                    perm = InterpretAccessMaskBasicRights(filePermission.FileSystemRights, IsAppReportType_ActualAppRpt, permNI)
                    fileAppReportType = perm


                    ' Anything that is not Allow falls to the Deny half. Both halves fill the same
                    ' nine dictionaries and differ only in the key suffix: ALLOW or "$AllowNI"
                    ' here, DENY or "$DenyNI" there.
                    If filePermission.AccessControlType = Security.AccessControl.AccessControlType.Allow Then

                        ' Alias and Group share one set of dictionaries, so later stages cannot
                        ' tell them apart. Or evaluates both comparisons, which has no side effect
                        ' here.
                        If strPrincipalSource = "Alias" Or strPrincipalSource = "Group" Then

                            ' The SID is recorded before its permission is filed; a later entry
                            ' for the same SID finds it present and skips the Add, which would
                            ' otherwise throw on a duplicate key.
                            If Not GroupSIDDictionary.ContainsKey(filePermission.IdentityReference.Value) Then
                                GroupSIDDictionary.Add(filePermission.IdentityReference.Value, filePermission.IdentityReference.Value)
                            End If


                            ' The key suffix follows IsInherited: inherited entries get "$Allow"
                            ' and explicit ones get "$AllowNI". This is separate from the NI in
                            ' the dictionary name, which follows the InterpretAccessMaskBasicRights flag, so an explicit
                            ' entry can still land in the plain dictionary.
                            If filePermission.IsInherited = True Then
                                ' Example: an inherited allow entry for SID S with the flag False
                                ' is filed in GroupAllowDictionary under S & ALLOW, holding its
                                ' perm text.
                                If IsAppReportType_ActualAppRpt = False Then
                                    ' The first entry for this key creates it; a second inherited
                                    ' allow entry for the same SID with the flag False finds the
                                    ' key and merges in the Else.
                                    If Not GroupAllowDictionary.ContainsKey(filePermission.IdentityReference.Value & ALLOW) Then
                                        GroupAllowDictionary.Add(filePermission.IdentityReference.Value & ALLOW, fileAppReportType)
                                    Else
                                        ' Merge by prepending: the new entry's text goes before
                                        ' the stored text. If the first entry gave "A" and the
                                        ' second "B", the value becomes "BA", and a third giving
                                        ' "C" makes "CBA". No separator is added, so any
                                        ' separation must come from the perm strings themselves.
                                        Dim strVal As String = String.Empty
                                        GroupAllowDictionary.TryGetValue(filePermission.IdentityReference.Value & ALLOW, strVal)
                                        Dim sbPerms As New StringBuilder()
                                        sbPerms.Append(fileAppReportType).Append(strVal)
                                        GroupAllowDictionary(filePermission.IdentityReference.Value & ALLOW) = sbPerms.ToString()

                                        ' Clearing these locals does not touch the dictionary,
                                        ' which already holds the new string.
                                        sbPerms = Nothing
                                        strVal = Nothing
                                    End If
                                Else
                                    ' With the flag True, permNI rather than perm is filed under
                                    ' the same S & ALLOW key, but in GroupAllowDictionaryNI. One
                                    ' SID can therefore have this key in both dictionaries when
                                    ' its entries differ in the flag.
                                    If Not GroupAllowDictionaryNI.ContainsKey(filePermission.IdentityReference.Value & ALLOW) Then
                                        GroupAllowDictionaryNI.Add(filePermission.IdentityReference.Value & ALLOW, permNI)
                                    Else
                                        Dim strVal As String = String.Empty
                                        ' The builder is seeded with strVal while it is still the
                                        ' empty string, so it starts empty. TryGetValue then loads
                                        ' the stored text, and the result is permNI followed by
                                        ' that text, the same order as the plain merge.
                                        Dim sbPerms As New StringBuilder(strVal)
                                        GroupAllowDictionaryNI.TryGetValue(filePermission.IdentityReference.Value & ALLOW, strVal)
                                        sbPerms.Append(permNI).Append(strVal)
                                        GroupAllowDictionaryNI(filePermission.IdentityReference.Value & ALLOW) = sbPerms.ToString()
                                        sbPerms = Nothing
                                        strVal = Nothing

                                    End If

                                End If
                            Else
                                ' Explicit allow entries use the "$AllowNI" suffix, so an
                                ' inherited and an explicit allow for the same SID stay as two
                                ' separate values rather than one merged string.
                                If IsAppReportType_ActualAppRpt = False Then
                                    If Not GroupAllowDictionary.ContainsKey(filePermission.IdentityReference.Value & "$AllowNI") Then
                                        GroupAllowDictionary.Add(filePermission.IdentityReference.Value & "$AllowNI", fileAppReportType)
                                    Else
                                        ' Same prepend merge as the inherited case, on the
                                        ' "$AllowNI" key: the newest entry's text comes first.
                                        Dim strVal As String = String.Empty
                                        GroupAllowDictionary.TryGetValue(filePermission.IdentityReference.Value & "$AllowNI", strVal)
                                        Dim sbPerms As New StringBuilder()
                                        sbPerms.Append(fileAppReportType).Append(strVal)
                                        GroupAllowDictionary(filePermission.IdentityReference.Value & "$AllowNI") = sbPerms.ToString()

                                        sbPerms = Nothing
                                        strVal = Nothing
                                    End If
                                Else
                                    ' Explicit allow with the flag True: "$AllowNI" key in the NI
                                    ' dictionary, holding permNI text only.
                                    If Not GroupAllowDictionaryNI.ContainsKey(filePermission.IdentityReference.Value & "$AllowNI") Then
                                        GroupAllowDictionaryNI.Add(filePermission.IdentityReference.Value & "$AllowNI", permNI)
                                    Else
                                        Dim strVal As String = String.Empty
                                        Dim sbPerms As New StringBuilder(strVal)
                                        GroupAllowDictionaryNI.TryGetValue(filePermission.IdentityReference.Value & "$AllowNI", strVal)
                                        sbPerms.Append(permNI).Append(strVal)
                                        GroupAllowDictionaryNI(filePermission.IdentityReference.Value & "$AllowNI") = sbPerms.ToString()
                                        sbPerms = Nothing
                                        strVal = Nothing
                                    End If
                                End If

                            End If

                        ElseIf strPrincipalSource = "User" Then
                            ' Users follow the same pattern as groups with their own three
                            ' dictionaries, and any user SID is kept once in UserSIDDictionary.
                            If Not UserSIDDictionary.ContainsKey(filePermission.IdentityReference.Value) Then
                                UserSIDDictionary.Add(filePermission.IdentityReference.Value, filePermission.IdentityReference.Value)
                            End If


                            ' The two tests, IsInherited and the flag, give four cases: the ALLOW
                            ' and "$AllowNI" keys, each in either UserAllowDictionary or
                            ' UserAllowDictionaryNI.
                            If filePermission.IsInherited = True Then
                                If IsAppReportType_ActualAppRpt = False Then
                                    If Not UserAllowDictionary.ContainsKey(filePermission.IdentityReference.Value & ALLOW) Then
                                        UserAllowDictionary.Add(filePermission.IdentityReference.Value & ALLOW, fileAppReportType)
                                    Else
                                        Dim strVal As String = String.Empty
                                        ' A repeated inherited allow for the same user merges with
                                        ' the newest text first, as in the group branch.
                                        UserAllowDictionary.TryGetValue(filePermission.IdentityReference.Value & ALLOW, strVal)
                                        Dim sbPerms As New StringBuilder()
                                        sbPerms.Append(fileAppReportType).Append(strVal)
                                        UserAllowDictionary(filePermission.IdentityReference.Value & ALLOW) = sbPerms.ToString()


                                        sbPerms = Nothing
                                        strVal = Nothing
                                    End If
                                Else
                                    ' Flag True for an inherited user allow: permNI is stored, and
                                    ' the perm text from this entry is not kept anywhere.
                                    If Not UserAllowDictionaryNI.ContainsKey(filePermission.IdentityReference.Value & ALLOW) Then
                                        UserAllowDictionaryNI.Add(filePermission.IdentityReference.Value & ALLOW, permNI)
                                    Else
                                        Dim strVal As String = String.Empty
                                        Dim sbPerms As New StringBuilder(strVal)
                                        UserAllowDictionaryNI.TryGetValue(filePermission.IdentityReference.Value & ALLOW, strVal)
                                        sbPerms.Append(permNI).Append(strVal)
                                        UserAllowDictionaryNI(filePermission.IdentityReference.Value & ALLOW) = sbPerms.ToString()
                                        sbPerms = Nothing
                                        strVal = Nothing
                                    End If
                                End If
                            Else
                                ' Explicit user allow with the flag False: key S & "$AllowNI" in
                                ' UserAllowDictionary.
                                If IsAppReportType_ActualAppRpt = False Then
                                    If Not UserAllowDictionary.ContainsKey(filePermission.IdentityReference.Value & "$AllowNI") Then
                                        UserAllowDictionary.Add(filePermission.IdentityReference.Value & "$AllowNI", fileAppReportType)
                                    Else
                                        Dim strVal As String = String.Empty
                                        UserAllowDictionary.TryGetValue(filePermission.IdentityReference.Value & "$AllowNI", strVal)
                                        Dim sbPerms As New StringBuilder()
                                        sbPerms.Append(fileAppReportType).Append(strVal)
                                        UserAllowDictionary(filePermission.IdentityReference.Value & "$AllowNI") = sbPerms.ToString()


                                        sbPerms = Nothing
                                        strVal = Nothing
                                    End If
                                Else
                                    ' Explicit user allow with the flag True: key S & "$AllowNI"
                                    ' in UserAllowDictionaryNI, merged newest-first on repeats.
                                    If Not UserAllowDictionaryNI.ContainsKey(filePermission.IdentityReference.Value & "$AllowNI") Then
                                        UserAllowDictionaryNI.Add(filePermission.IdentityReference.Value & "$AllowNI", permNI)
                                    Else
                                        Dim strVal As String = String.Empty
                                        Dim sbPerms As New StringBuilder(strVal)
                                        UserAllowDictionaryNI.TryGetValue(filePermission.IdentityReference.Value & "$AllowNI", strVal)
                                        sbPerms.Append(permNI).Append(strVal)
                                        UserAllowDictionaryNI(filePermission.IdentityReference.Value & "$AllowNI") = sbPerms.ToString()
                                        sbPerms = Nothing
                                        strVal = Nothing
                                    End If
                                End If
                            End If

                        ElseIf strPrincipalSource = "Well Known Sid" Then

                            ' Any strPrincipalSource other than the four strings tested matches no
                            ' branch, so the entry leaves no trace in any dictionary, not even a
                            ' SID set.
                            If Not WLSSIDDictionary.ContainsKey(filePermission.IdentityReference.Value) Then
                                WLSSIDDictionary.Add(filePermission.IdentityReference.Value, filePermission.IdentityReference.Value)
                            End If


                            If filePermission.IsInherited = True Then
                                If IsAppReportType_ActualAppRpt = False Then
                                    ' IsPermissionAppllicable is consulted only for well-known
                                    ' SIDs. When it returns False the entry is dropped from both
                                    ' WLS permission dictionaries, although its SID was already
                                    ' added above.
                                    If IsPermissionAppllicable(filePermission) = True Then
                                        If Not WLSUserAllowDictionary.ContainsKey(filePermission.IdentityReference.Value & ALLOW) Then
                                            WLSUserAllowDictionary.Add(filePermission.IdentityReference.Value & ALLOW, fileAppReportType)
                                        Else
                                            Dim strVal As String = String.Empty
                                            ' Merge for a repeated applicable inherited allow: the
                                            ' new text is placed before the stored text.
                                            WLSUserAllowDictionary.TryGetValue(filePermission.IdentityReference.Value & ALLOW, strVal)
                                            Dim sbPerms As New StringBuilder()
                                            sbPerms.Append(fileAppReportType).Append(strVal)
                                            WLSUserAllowDictionary(filePermission.IdentityReference.Value & ALLOW) = sbPerms.ToString()

                                            sbPerms = Nothing
                                            strVal = Nothing
                                        End If
                                    End If
                                Else
                                    ' The applicability test is repeated in each of the four
                                    ' well-known cases, so a rule that fails it is dropped
                                    ' whatever its inheritance or flag.
                                    If IsPermissionAppllicable(filePermission) = True Then
                                        If Not WLSUserAllowDictionaryNI.ContainsKey(filePermission.IdentityReference.Value & ALLOW) Then
                                            WLSUserAllowDictionaryNI.Add(filePermission.IdentityReference.Value & ALLOW, permNI)
                                        Else
                                            Dim strVal As String = String.Empty
                                            Dim sbPerms As New StringBuilder(strVal)
                                            WLSUserAllowDictionaryNI.TryGetValue(filePermission.IdentityReference.Value & ALLOW, strVal)
                                            sbPerms.Append(permNI).Append(strVal)
                                            WLSUserAllowDictionaryNI(filePermission.IdentityReference.Value & ALLOW) = sbPerms.ToString()
                                            sbPerms = Nothing
                                            strVal = Nothing
                                        End If
                                    End If
                                End If
                            Else
                                If IsAppReportType_ActualAppRpt = False Then
                                    ' Explicit well-known allow with the flag False: key S &
                                    ' "$AllowNI" in WLSUserAllowDictionary, only if the rule
                                    ' passes IsPermissionAppllicable.
                                    If IsPermissionAppllicable(filePermission) = True Then
                                        If Not WLSUserAllowDictionary.ContainsKey(filePermission.IdentityReference.Value & "$AllowNI") Then
                                            WLSUserAllowDictionary.Add(filePermission.IdentityReference.Value & "$AllowNI", fileAppReportType)
                                        Else
                                            Dim strVal As String = String.Empty
                                            WLSUserAllowDictionary.TryGetValue(filePermission.IdentityReference.Value & "$AllowNI", strVal)
                                            Dim sbPerms As New StringBuilder()
                                            sbPerms.Append(fileAppReportType).Append(strVal)
                                            WLSUserAllowDictionary(filePermission.IdentityReference.Value & "$AllowNI") = sbPerms.ToString()

                                            sbPerms = Nothing
                                            strVal = Nothing
                                        End If
                                    End If
                                Else
                                    ' Explicit well-known allow with the flag True: "$AllowNI" key
                                    ' in the NI dictionary with permNI text.
                                    If IsPermissionAppllicable(filePermission) = True Then
                                        If Not WLSUserAllowDictionaryNI.ContainsKey(filePermission.IdentityReference.Value & "$AllowNI") Then
                                            WLSUserAllowDictionaryNI.Add(filePermission.IdentityReference.Value & "$AllowNI", permNI)
                                        Else
                                            Dim strVal As String = String.Empty
                                            Dim sbPerms As New StringBuilder(strVal)
                                            WLSUserAllowDictionaryNI.TryGetValue(filePermission.IdentityReference.Value & "$AllowNI", strVal)
                                            sbPerms.Append(permNI).Append(strVal)
                                            WLSUserAllowDictionaryNI(filePermission.IdentityReference.Value & "$AllowNI") = sbPerms.ToString()
                                            sbPerms = Nothing
                                            strVal = Nothing
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Else
                        'it is a Deny ACE

                        If strPrincipalSource = "Alias" Or strPrincipalSource = "Group" Then

                            ' Deny entries add to the same SID set, so a SID in GroupSIDDictionary
                            ' may have only deny keys and no allow keys.
                            If Not GroupSIDDictionary.ContainsKey(filePermission.IdentityReference.Value) Then
                                GroupSIDDictionary.Add(filePermission.IdentityReference.Value, filePermission.IdentityReference.Value)
                            End If


                            ' An inherited group deny is keyed S & DENY and stored in
                            ' GroupAllowDictionary despite its name, so later stages tell allow
                            ' from deny by the suffix alone.
                            If filePermission.IsInherited = True Then
                                If IsAppReportType_ActualAppRpt = False Then
                                    If Not GroupAllowDictionary.ContainsKey(filePermission.IdentityReference.Value & DENY) Then
                                        GroupAllowDictionary.Add(filePermission.IdentityReference.Value & DENY, fileAppReportType)
                                    Else
                                        ' Repeated inherited denies for one group merge with the
                                        ' newest text first.
                                        Dim strVal As String = String.Empty
                                        GroupAllowDictionary.TryGetValue(filePermission.IdentityReference.Value & DENY, strVal)
                                        Dim sbPerms As New StringBuilder()
                                        sbPerms.Append(fileAppReportType).Append(strVal)
                                        GroupAllowDictionary(filePermission.IdentityReference.Value & DENY) = sbPerms.ToString()
                                        sbPerms = Nothing
                                        strVal = Nothing
                                    End If
                                Else
                                    ' Flag True: the inherited deny goes to GroupAllowDictionaryNI
                                    ' under S & DENY with permNI text.
                                    If Not GroupAllowDictionaryNI.ContainsKey(filePermission.IdentityReference.Value & DENY) Then
                                        GroupAllowDictionaryNI.Add(filePermission.IdentityReference.Value & DENY, permNI)
                                    Else
                                        Dim strVal As String = String.Empty
                                        Dim sbPerms As New StringBuilder(strVal)
                                        GroupAllowDictionaryNI.TryGetValue(filePermission.IdentityReference.Value & DENY, strVal)
                                        sbPerms.Append(permNI).Append(strVal)
                                        GroupAllowDictionaryNI(filePermission.IdentityReference.Value & DENY) = sbPerms.ToString()
                                        sbPerms = Nothing
                                        strVal = Nothing
                                    End If

                                End If
                            Else
                                ' Explicit denies use "$DenyNI". With the flag False in each case,
                                ' a SID with one inherited allow, one explicit allow and one
                                ' explicit deny ends up with three keys: S & ALLOW, S & "$AllowNI"
                                ' and S & "$DenyNI", each holding only the text of its own
                                ' entries.
                                If IsAppReportType_ActualAppRpt = False Then
                                    If Not GroupAllowDictionary.ContainsKey(filePermission.IdentityReference.Value & "$DenyNI") Then
                                        GroupAllowDictionary.Add(filePermission.IdentityReference.Value & "$DenyNI", fileAppReportType)
                                    Else
                                        Dim strVal As String = String.Empty
                                        GroupAllowDictionary.TryGetValue(filePermission.IdentityReference.Value & "$DenyNI", strVal)
                                        Dim sbPerms As New StringBuilder()
                                        sbPerms.Append(fileAppReportType).Append(strVal)
                                        GroupAllowDictionary(filePermission.IdentityReference.Value & "$DenyNI") = sbPerms.ToString()
                                        sbPerms = Nothing
                                        strVal = Nothing
                                    End If
                                Else
                                    ' Explicit group deny with the flag True: "$DenyNI" key in the
                                    ' NI dictionary.
                                    If Not GroupAllowDictionaryNI.ContainsKey(filePermission.IdentityReference.Value & "$DenyNI") Then
                                        GroupAllowDictionaryNI.Add(filePermission.IdentityReference.Value & "$DenyNI", permNI)
                                    Else
                                        Dim strVal As String = String.Empty
                                        Dim sbPerms As New StringBuilder(strVal)
                                        GroupAllowDictionaryNI.TryGetValue(filePermission.IdentityReference.Value & "$DenyNI", strVal)
                                        sbPerms.Append(permNI).Append(strVal)
                                        GroupAllowDictionaryNI(filePermission.IdentityReference.Value & "$DenyNI") = sbPerms.ToString()
                                        sbPerms = Nothing
                                        strVal = Nothing
                                    End If
                                End If
                            End If

                        ElseIf strPrincipalSource = "User" Then

                            ' User deny entries register the SID exactly as user allow entries do.
                            If Not UserSIDDictionary.ContainsKey(filePermission.IdentityReference.Value) Then
                                UserSIDDictionary.Add(filePermission.IdentityReference.Value, filePermission.IdentityReference.Value)
                            End If


                            ' Inherited user deny: key S & DENY, placed in UserAllowDictionary or
                            ' UserAllowDictionaryNI by the flag.
                            If filePermission.IsInherited = True Then
                                If IsAppReportType_ActualAppRpt = False Then
                                    If Not UserAllowDictionary.ContainsKey(filePermission.IdentityReference.Value & DENY) Then
                                        UserAllowDictionary.Add(filePermission.IdentityReference.Value & DENY, fileAppReportType)
                                    Else
                                        Dim strVal As String = String.Empty
                                        UserAllowDictionary.TryGetValue(filePermission.IdentityReference.Value & DENY, strVal)
                                        Dim sbPerms As New StringBuilder()
                                        sbPerms.Append(fileAppReportType).Append(strVal)
                                        UserAllowDictionary(filePermission.IdentityReference.Value & DENY) = sbPerms.ToString()
                                        sbPerms = Nothing
                                        strVal = Nothing
                                    End If
                                Else
                                    If Not UserAllowDictionaryNI.ContainsKey(filePermission.IdentityReference.Value & DENY) Then
                                        UserAllowDictionaryNI.Add(filePermission.IdentityReference.Value & DENY, permNI)
                                    Else
                                        Dim strVal As String = String.Empty
                                        Dim sbPerms As New StringBuilder(strVal)
                                        UserAllowDictionaryNI.TryGetValue(filePermission.IdentityReference.Value & DENY, strVal)
                                        sbPerms.Append(permNI).Append(strVal)
                                        UserAllowDictionaryNI(filePermission.IdentityReference.Value & DENY) = sbPerms.ToString()
                                        sbPerms = Nothing
                                        strVal = Nothing
                                    End If
                                End If
                            Else
                                ' Explicit user deny: key S & "$DenyNI", same two-way choice by
                                ' the flag.
                                If IsAppReportType_ActualAppRpt = False Then
                                    If Not UserAllowDictionary.ContainsKey(filePermission.IdentityReference.Value & "$DenyNI") Then
                                        UserAllowDictionary.Add(filePermission.IdentityReference.Value & "$DenyNI", fileAppReportType)
                                    Else
                                        Dim strVal As String = String.Empty
                                        UserAllowDictionary.TryGetValue(filePermission.IdentityReference.Value & "$DenyNI", strVal)
                                        Dim sbPerms As New StringBuilder()
                                        sbPerms.Append(fileAppReportType).Append(strVal)
                                        UserAllowDictionary(filePermission.IdentityReference.Value & "$DenyNI") = sbPerms.ToString()
                                        sbPerms = Nothing
                                        strVal = Nothing
                                    End If
                                Else
                                    ' Explicit user deny with the flag True merges permNI text
                                    ' newest-first under S & "$DenyNI".
                                    If Not UserAllowDictionaryNI.ContainsKey(filePermission.IdentityReference.Value & "$DenyNI") Then
                                        UserAllowDictionaryNI.Add(filePermission.IdentityReference.Value & "$DenyNI", permNI)
                                    Else
                                        Dim strVal As String = String.Empty
                                        Dim sbPerms As New StringBuilder(strVal)
                                        UserAllowDictionaryNI.TryGetValue(filePermission.IdentityReference.Value & "$DenyNI", strVal)
                                        sbPerms.Append(permNI).Append(strVal)
                                        UserAllowDictionaryNI(filePermission.IdentityReference.Value & "$DenyNI") = sbPerms.ToString()
                                        sbPerms = Nothing
                                        strVal = Nothing
                                    End If
                                End If
                            End If

                        ElseIf strPrincipalSource = "Well Known Sid" Then

                            ' As in the allow half, a well-known SID is recorded here even if
                            ' every deny rule for it fails IsPermissionAppllicable.
                            If Not WLSSIDDictionary.ContainsKey(filePermission.IdentityReference.Value) Then
                                WLSSIDDictionary.Add(filePermission.IdentityReference.Value, filePermission.IdentityReference.Value)
                            End If


                            If filePermission.IsInherited = True Then
                                If IsAppReportType_ActualAppRpt = False Then
                                    ' Inherited well-known deny with the flag False: key S & DENY
                                    ' in WLSUserAllowDictionary, only for rules that pass
                                    ' IsPermissionAppllicable.
                                    If IsPermissionAppllicable(filePermission) = True Then
                                        If Not WLSUserAllowDictionary.ContainsKey(filePermission.IdentityReference.Value & DENY) Then
                                            WLSUserAllowDictionary.Add(filePermission.IdentityReference.Value & DENY, fileAppReportType)
                                        Else
                                            Dim strVal As String = String.Empty
                                            WLSUserAllowDictionary.TryGetValue(filePermission.IdentityReference.Value & DENY, strVal)
                                            Dim sbPerms As New StringBuilder()
                                            sbPerms.Append(fileAppReportType).Append(strVal)
                                            WLSUserAllowDictionary(filePermission.IdentityReference.Value & DENY) = sbPerms.ToString()
                                            sbPerms = Nothing
                                            strVal = Nothing
                                        End If
                                    End If

                                Else
                                    ' Inherited well-known deny with the flag True: S & DENY in
                                    ' WLSUserAllowDictionaryNI with permNI text.
                                    If IsPermissionAppllicable(filePermission) = True Then
                                        If Not WLSUserAllowDictionaryNI.ContainsKey(filePermission.IdentityReference.Value & DENY) Then
                                            WLSUserAllowDictionaryNI.Add(filePermission.IdentityReference.Value & DENY, permNI)
                                        Else
                                            Dim strVal As String = String.Empty
                                            Dim sbPerms As New StringBuilder(strVal)
                                            WLSUserAllowDictionaryNI.TryGetValue(filePermission.IdentityReference.Value & DENY, strVal)
                                            sbPerms.Append(permNI).Append(strVal)
                                            WLSUserAllowDictionaryNI(filePermission.IdentityReference.Value & DENY) = sbPerms.ToString()
                                            sbPerms = Nothing
                                            strVal = Nothing
                                        End If
                                    End If
                                End If
                            Else
                                If IsAppReportType_ActualAppRpt = False Then
                                    ' Explicit well-known deny with the flag False: S & "$DenyNI"
                                    ' in WLSUserAllowDictionary.
                                    If IsPermissionAppllicable(filePermission) = True Then
                                        If Not WLSUserAllowDictionary.ContainsKey(filePermission.IdentityReference.Value & "$DenyNI") Then
                                            WLSUserAllowDictionary.Add(filePermission.IdentityReference.Value & "$DenyNI", fileAppReportType)
                                        Else
                                            Dim strVal As String = String.Empty
                                            WLSUserAllowDictionary.TryGetValue(filePermission.IdentityReference.Value & "$DenyNI", strVal)
                                            Dim sbPerms As New StringBuilder()
                                            sbPerms.Append(fileAppReportType).Append(strVal)
                                            WLSUserAllowDictionary(filePermission.IdentityReference.Value & "$DenyNI") = sbPerms.ToString()
                                            sbPerms = Nothing
                                            strVal = Nothing
                                        End If
                                    End If

                                Else
                                    ' Explicit well-known deny with the flag True: S & "$DenyNI"
                                    ' in WLSUserAllowDictionaryNI, merged newest-first on repeats.
                                    If IsPermissionAppllicable(filePermission) = True Then
                                        If Not WLSUserAllowDictionaryNI.ContainsKey(filePermission.IdentityReference.Value & "$DenyNI") Then
                                            WLSUserAllowDictionaryNI.Add(filePermission.IdentityReference.Value & "$DenyNI", permNI)
                                        Else
                                            Dim strVal As String = String.Empty
                                            Dim sbPerms As New StringBuilder(strVal)
                                            WLSUserAllowDictionaryNI.TryGetValue(filePermission.IdentityReference.Value & "$DenyNI", strVal)
                                            sbPerms.Append(permNI).Append(strVal)
                                            WLSUserAllowDictionaryNI(filePermission.IdentityReference.Value & "$DenyNI") = sbPerms.ToString()
                                            sbPerms = Nothing
                                            strVal = Nothing
                                        End If
                                    End If
                                End If
                            End If


                        End If
                    End If
                Next

                'Process the Dictionaries
                If dctSelectedAccounts.Count > 0 Then
                    ' dctSelectedAccounts holds the accounts the search names (SearchShareFilePermissions sets it).
                    ' When it holds any entries, DictPostProcessing handles the
                    ' results; otherwise SearchAllItemsPermissionFromDictionary does. Both receive
                    ' the same nine dictionaries plus TYPE_FOLDER (this split serves the folders
                    ' of a search with files; SeperateBasicandSpecialPermFromFileAccessRules serves its files).
                    DictPostProcessing(UserSIDDictionary, UserAllowDictionary, UserAllowDictionaryNI, _
                          GroupSIDDictionary, GroupAllowDictionary, GroupAllowDictionaryNI, _
                          WLSSIDDictionary, WLSUserAllowDictionary, WLSUserAllowDictionaryNI, _
                          strShareName, strFolderName, strFolderPath, strServerName, strOwnerName, TYPE_FOLDER)
                Else

                    ' Reached when dctSelectedAccounts is empty. The argument list and its order,
                    ' users then groups then well-known SIDs, match the DictPostProcessing call
                    ' above.
                    SearchAllItemsPermissionFromDictionary(UserSIDDictionary, UserAllowDictionary, UserAllowDictionaryNI, _
                          GroupSIDDictionary, GroupAllowDictionary, GroupAllowDictionaryNI, _
                          WLSSIDDictionary, WLSUserAllowDictionary, WLSUserAllowDictionaryNI, _
                          strShareName, strFolderName, strFolderPath, strServerName, strOwnerName, TYPE_FOLDER)

                End If
            Catch ex As Exception
                ' Err.Number and Err.Description are the Visual Basic view of the caught
                ' exception. It is logged under this method's name and not rethrown, so the call
                ' returns normally.
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SeperatePrincipalsFromAceListUsingDictionary_FILE")
            End Try
        Finally

            ' Runs after the Catch, on success or failure. Only local references are cleared here;
            ' the dictionaries have already been passed to whichever post-processing method ran.
            WLSUserAllowDictionary = Nothing
            WLSSIDDictionary = Nothing
            UserAllowDictionary = Nothing
            UserSIDDictionary = Nothing
            GroupAllowDictionary = Nothing
            GroupSIDDictionary = Nothing
            fileSecurity = Nothing
            DACLs = Nothing
            strPrincipalSource = Nothing
            strDomainFromSID = Nothing
            assignedServer = Nothing
            perm = Nothing
            fileAppReportType = Nothing
            expandedPermissionForHasFullControl = Nothing
        End Try

    End Sub
#End Region
End Class
