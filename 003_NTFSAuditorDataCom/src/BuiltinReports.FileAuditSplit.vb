' Reads the audit (SACL) rules of one file through NetworkHost and sorts every rule into per-file
' dictionaries, then hands them to one of two report routines. Each rule is classed three ways: by
' the account type TranslateAccountSid reports (alias or group, user, or well-known SID), by its
' audited outcome (success, failure or both) and by whether it is inherited. Its rights are
' rendered twice, as basic text and as a special-rights list. Keys are the rule's SID string plus
' an outcome suffix, so several rules for one SID and outcome are merged into one value. The
' server taken from the path is stored in AssignedServerName first, and dctSelectedAccounts
' decides which report routine receives the nine dictionaries.
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports NTFSAuditorCommon.mGlob
Partial Public Class BuiltinReports

#Region "Class Constants"

#End Region
#Region "Class Variables"
    ''' <summary>
    ''' Class-level map from a string key to a list of strings; as a reference-type field it stays
    ''' Nothing until a new Dictionary is assigned, so any reader has to check for Nothing first.
    ''' </summary>
    Private htWellknownAllUsers As Dictionary(Of String, List(Of String))
#End Region
#Region "File code"
    ''' <summary>
    ''' Reads the audit rules of one file and sorts each rule by account kind, audited outcome and
    ''' inheritance into dictionaries. It then hands all of them to a report routine.
    ''' strShareName and strFileName are never assigned here; they are only passed
    ''' ByRef to that routine. On any exception the error is logged and the report routine is not
    ''' called. The two outputs are then left as the caller passed them.
    ''' </summary>
    Private Sub SeperateBasicandSpecialPermFromAceFileListForFile(ByRef strShareName As String, ByRef strFileName As String, ByRef strFilePath As String, ByRef strServerName As String, ByRef strOwnerName As String)

        ' Declared outside the Try and set to Nothing so the Finally block can reach and clear
        ' them whether GetFileSecurity succeeded, threw, or was never reached.
        Dim fs As FileSecurity = Nothing
        Dim Auths As AuthorizationRuleCollection = Nothing

        ' Scratch strings for the whole file; strServer, strDomain and strAccountNameObj are
        ' passed to TranslateAccountSid for each rule, and strAccountNameObj is then compared with
        ' "Alias", "Group", "User" and "Well Known Sid" to pick a branch.
        Dim strAccountNameObj As String = String.Empty
        Dim strDomain As String = String.Empty
        Dim strServer As String = String.Empty
        Dim strPermissions As String = String.Empty
        Dim strNTFSPermissions As String = String.Empty
        Dim strDispPerm As String = String.Empty
        Dim strOwner As String = String.Empty
        ' Despite their names, the three "Inherited" dictionaries hold basic-rights text for both
        ' inherited and explicit rules, and the key suffix tells them apart. Inherited rules get
        ' SUCCESS, FAILURE or ALL; explicit ones get the literals $SuccessNI, $FailureNI or
        ' $ALLNI.
        Dim dicInheritedAllUsers As New Dictionary(Of String, String)
        Dim dicInheritedGroups As New Dictionary(Of String, String)
        Dim dicSpecialPermissions As Dictionary(Of String, String)
        Dim dicInheritedAllWinKnownSIDS As New Dictionary(Of String, String)
        ' dicUsers, dicGroups and dicWellknownSIDUsers are name sets: each SID string is stored
        ' once as both key and value, whatever its outcome or inheritance, so a SID audited for
        ' both success and failure still appears once.
        Dim dicUsers As New Dictionary(Of String, String)
        Dim dicGroups As New Dictionary(Of String, String)
        Dim dicWellknownSIDUsers As New Dictionary(Of String, String)
        ' Created here rather than at the declaration, but it still starts empty on every call; it
        ' holds special-rights text for user accounts under the same keys as dicInheritedAllUsers.
        dicSpecialPermissions = New Dictionary(Of String, String)
        ' dicsplPermGroup is the special-rights partner of dicInheritedGroups, and dicSplUsers is
        ' the partner of dicInheritedAllWinKnownSIDS; each basic entry gets a special entry under
        ' the identical key, written from the same rule.
        Dim dicsplPermGroup As New Dictionary(Of String, String)
        Dim dicSplUsers As New Dictionary(Of String, String)
        ' The path parse, the read and the sorting all sit in one Try. A failure at any of these
        ' steps ends the whole file: later rules are not sorted and no report routine runs.
        Try
            Dim rule As FileSystemAuditRule
            ' The server part of the file path is worked out once per file, not per rule, and is
            ' used to translate the SID of every rule below.
            strServer = GetServerNameFromUNCPath(strFilePath)
            ' Stored in the shared AssignedServerName before the security descriptor is read, so
            ' that member already names this file's server even if the read below throws.
            AssignedServerName = strServer
            ' Only the audit and owner sections are requested and no access rules are loaded. Any
            ' exception from this call goes to the Catch and is logged.
            fs = NetworkHost.GetFileSecurity(strFilePath, AccessControlSections.Audit Or AccessControlSections.Owner)
            ' Passing True, True returns both explicit and inherited audit rules. Asking for
            ' SecurityIdentifier makes each IdentityReference.Value a SID string (S-1-...) rather
            ' than an account name, so every key below is built from a SID.
            Auths = fs.GetAuditRules(True, True, GetType(SecurityIdentifier))
            ' Each element is treated as a FileSystemAuditRule. When a file has no audit rules the
            ' body never runs, and the report routine below still gets nine empty dictionaries.
            For Each rule In Auths
                ' Parse the account name to get the domain name & account type
                TranslateAccountSid(rule.IdentityReference, strServer, strDomain, strAccountNameObj)
                ' Created fresh for every rule so text from the previous rule cannot carry over;
                ' flag and strNTFSPerm are handed to InterpretAccessMaskBasicRights.
                Dim strNTFSPerm As String = String.Empty
                Dim flag As Boolean = False

                ' This basic-rights text is what the three "Inherited" dictionaries store, and
                ' what a later rule with the same key is prepended to.
                strPermissions = InterpretAccessMaskBasicRights(rule.FileSystemRights, flag, strNTFSPerm)
                ' Both interpretations read the same FileSystemRights mask, so the basic entry and
                ' the special entry written for one rule describe the same rights.
                strNTFSPermissions = InterpretAccesMaskEffectiveRightsSearch(rule.FileSystemRights)
                strDispPerm = strPermissions
                ' From here on strNTFSPerm holds the "#"-list of rights, and that text is what goes
                ' into the special dictionaries. strPermissions goes into the basic
                ' ones.
                strNTFSPerm = strNTFSPermissions
                ' The comparisons are exact: Success alone, Failure alone, or both together each
                ' select one block. A flag value matching none of the three adds nothing, not even
                ' to the name sets.
                If rule.AuditFlags = AuditFlags.Success Then
                    ' This is success scenario
                    ' If the accoun type is Alias / Group
                    If strAccountNameObj = "Alias" Or strAccountNameObj = "Group" Then
                        ' A group or alias is recorded once in dicGroups before the inherited
                        ' test, so it is listed whether or not any of its rules is inherited.
                        If Not dicGroups.ContainsKey(rule.IdentityReference.Value) Then
                            dicGroups.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                        End If
                        ' Inherited rules take the SUCCESS constant as suffix and explicit ones
                        ' take the literal $SuccessNI, so a group with both kinds of success rule
                        ' gets two separate entries.
                        If rule.IsInherited Then
                            ' The key is the SID string plus SUCCESS. ContainsKey guards the Add
                            ' because Dictionary.Add throws on an existing key, and that exception
                            ' would abort the whole file through the Catch.
                            If Not dicInheritedGroups.ContainsKey(rule.IdentityReference.Value & SUCCESS) Then
                                dicInheritedGroups.Add(rule.IdentityReference.Value & SUCCESS, strPermissions)
                            Else
                                ' A repeated key is merged by putting the new rule's text in front
                                ' of the stored text. If rules yielding A, then B, then C share
                                ' one key, the final value is CBA; no separator is inserted here.
                                Dim builder As New System.Text.StringBuilder()
                                Dim strPermsExist2 As String = String.Empty
                                dicInheritedGroups.TryGetValue(rule.IdentityReference.Value & SUCCESS, strPermsExist2)
                                builder.Append(strPermissions).Append(strPermsExist2)
                                dicInheritedGroups.Item(rule.IdentityReference.Value & SUCCESS) = builder.ToString()
                                ' Clearing the builder and the temporary string only drops local
                                ' references; the merged string is already in the dictionary.
                                builder = Nothing
                                strPermsExist2 = Nothing
                            End If
                            'add NTGFS Access rights
                            If Not dicsplPermGroup.ContainsKey(rule.IdentityReference.Value & SUCCESS) Then
                                ' The special-rights list for the same group key is built the same
                                ' way as the basic entry above, so both dictionaries hold matching
                                ' keys for this rule.
                                dicsplPermGroup.Add(rule.IdentityReference.Value & SUCCESS, strNTFSPerm)
                            Else
                                Dim builder As New System.Text.StringBuilder()
                                Dim strPermsExist2 As String = String.Empty
                                dicsplPermGroup.TryGetValue(rule.IdentityReference.Value & SUCCESS, strPermsExist2)
                                builder.Append(strNTFSPerm).Append(strPermsExist2)
                                dicsplPermGroup.Item(rule.IdentityReference.Value & SUCCESS) = builder.ToString()
                                builder = Nothing
                                strPermsExist2 = Nothing
                            End If
                        Else
                            ' An explicit group rule with success auditing is keyed as SID plus
                            ' the literal $SuccessNI, for example
                            ' S-1-5-21-10-20-30-1105$SuccessNI.
                            If Not dicInheritedGroups.ContainsKey(rule.IdentityReference.Value & "$SuccessNI") Then
                                dicInheritedGroups.Add(rule.IdentityReference.Value & "$SuccessNI", strPermissions)
                            Else
                                Dim builder As New System.Text.StringBuilder()
                                Dim strPermsExist2 As String = String.Empty
                                dicInheritedGroups.TryGetValue(rule.IdentityReference.Value & "$SuccessNI", strPermsExist2)
                                builder.Append(strPermissions).Append(strPermsExist2)
                                dicInheritedGroups.Item(rule.IdentityReference.Value & "$SuccessNI") = builder.ToString()
                                builder = Nothing
                                strPermsExist2 = Nothing
                            End If
                            'add NTGFS Access rights
                            If Not dicsplPermGroup.ContainsKey(rule.IdentityReference.Value & "$SuccessNI") Then
                                ' Special rights for the explicit group rule go to dicsplPermGroup
                                ' under the same $SuccessNI key used for the basic text just
                                ' above.
                                dicsplPermGroup.Add(rule.IdentityReference.Value & "$SuccessNI", strNTFSPerm)
                            Else
                                Dim builder As New System.Text.StringBuilder()
                                Dim strPermsExist2 As String = String.Empty
                                dicsplPermGroup.TryGetValue(rule.IdentityReference.Value & "$SuccessNI", strPermsExist2)
                                builder.Append(strNTFSPerm).Append(strPermsExist2)
                                dicsplPermGroup.Item(rule.IdentityReference.Value & "$SuccessNI") = builder.ToString()
                                builder = Nothing
                                strPermsExist2 = Nothing
                            End If
                        End If
                    ElseIf (strAccountNameObj = "User") Then
                        ' User accounts are listed once in dicUsers. Unlike well-known SIDs, user
                        ' rules are stored with no applicability check.
                        If Not dicUsers.ContainsKey(rule.IdentityReference.Value) Then
                            dicUsers.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                        End If
                        If rule.IsInherited Then
                            ' For an inherited user success rule the basic text goes to
                            ' dicInheritedAllUsers under SID plus SUCCESS, merging with any
                            ' earlier inherited success rules of that user.
                            If Not dicInheritedAllUsers.ContainsKey(rule.IdentityReference.Value & SUCCESS) Then
                                dicInheritedAllUsers.Add(rule.IdentityReference.Value & SUCCESS, strPermissions)
                            Else
                                Dim builder As New System.Text.StringBuilder()
                                Dim strPermsExist2 As String = String.Empty
                                dicInheritedAllUsers.TryGetValue(rule.IdentityReference.Value & SUCCESS, strPermsExist2)
                                builder.Append(strPermissions).Append(strPermsExist2)
                                dicInheritedAllUsers.Item(rule.IdentityReference.Value & SUCCESS) = builder.ToString()
                                builder = Nothing
                                strPermsExist2 = Nothing
                            End If
                            'add NTGFS Access rights
                            If Not dicSpecialPermissions.ContainsKey(rule.IdentityReference.Value & SUCCESS) Then
                                ' Special-rights lists for users go to dicSpecialPermissions, not
                                ' to dicSplUsers, which in this routine receives well-known SIDs
                                ' only.
                                dicSpecialPermissions.Add(rule.IdentityReference.Value & SUCCESS, strNTFSPerm)
                            Else
                                Dim builder As New System.Text.StringBuilder()
                                Dim strPermsExist2 As String = String.Empty
                                dicSpecialPermissions.TryGetValue(rule.IdentityReference.Value & SUCCESS, strPermsExist2)
                                builder.Append(strNTFSPerm).Append(strPermsExist2)
                                dicSpecialPermissions.Item(rule.IdentityReference.Value & SUCCESS) = builder.ToString()
                                builder = Nothing
                                strPermsExist2 = Nothing
                            End If
                        Else
                            ' An explicit user success rule uses the suffix $SuccessNI, so an
                            ' inherited rule and an explicit rule for the same user stay apart in
                            ' dicInheritedAllUsers.
                            If Not dicInheritedAllUsers.ContainsKey(rule.IdentityReference.Value & "$SuccessNI") Then
                                dicInheritedAllUsers.Add(rule.IdentityReference.Value & "$SuccessNI", strPermissions)
                            Else
                                Dim builder As New System.Text.StringBuilder()
                                Dim strPermsExist2 As String = String.Empty
                                dicInheritedAllUsers.TryGetValue(rule.IdentityReference.Value & "$SuccessNI", strPermsExist2)
                                builder.Append(strPermissions).Append(strPermsExist2)
                                dicInheritedAllUsers.Item(rule.IdentityReference.Value & "$SuccessNI") = builder.ToString()
                                builder = Nothing
                                strPermsExist2 = Nothing
                            End If
                            'add NTGFS Access rights
                            If Not dicSpecialPermissions.ContainsKey(rule.IdentityReference.Value & "$SuccessNI") Then
                                ' The special list for the explicit user rule is stored under the
                                ' same $SuccessNI key as its basic text.
                                dicSpecialPermissions.Add(rule.IdentityReference.Value & "$SuccessNI", strNTFSPerm)
                            Else
                                Dim builder As New System.Text.StringBuilder()
                                Dim strPermsExist2 As String = String.Empty
                                dicSpecialPermissions.TryGetValue(rule.IdentityReference.Value & "$SuccessNI", strPermsExist2)
                                builder.Append(strNTFSPerm).Append(strPermsExist2)
                                dicSpecialPermissions.Item(rule.IdentityReference.Value & "$SuccessNI") = builder.ToString()
                                builder = Nothing
                                strPermsExist2 = Nothing
                            End If
                        End If
                    ElseIf (strAccountNameObj = "Well Known Sid") Then
                        ' The well-known SID is listed before IsPermissionAppllicableAudit is
                        ' consulted. It can therefore appear in dicWellknownSIDUsers while neither
                        ' of its permission dictionaries has an entry for it.
                        If Not dicWellknownSIDUsers.ContainsKey(rule.IdentityReference.Value) Then
                            dicWellknownSIDUsers.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                        End If
                        ' For well-known SIDs, the basic entry and the special entry are each
                        ' written only when IsPermissionAppllicableAudit(rule) returns True; a
                        ' rejected rule leaves no permission text at all.
                        If rule.IsInherited Then
                            'NTFS Permission
                            If IsPermissionAppllicableAudit(rule) Then
                                ' Inherited success text for the well-known SID is stored in
                                ' dicInheritedAllWinKnownSIDS under SID plus SUCCESS, using the
                                ' same prepend merge as the other dictionaries.
                                If Not dicInheritedAllWinKnownSIDS.ContainsKey(rule.IdentityReference.Value & SUCCESS) Then
                                    dicInheritedAllWinKnownSIDS.Add(rule.IdentityReference.Value & SUCCESS, strPermissions)
                                Else
                                    Dim builder As New System.Text.StringBuilder()
                                    Dim strPermsExist2 As String = String.Empty
                                    dicInheritedAllWinKnownSIDS.TryGetValue(rule.IdentityReference.Value & SUCCESS, strPermsExist2)
                                    builder.Append(strPermissions).Append(strPermsExist2)
                                    dicInheritedAllWinKnownSIDS.Item(rule.IdentityReference.Value & SUCCESS) = builder.ToString()
                                    builder = Nothing
                                    strPermsExist2 = Nothing
                                End If
                            End If
                            ' The check runs again on the same rule before the special entry is
                            ' written to dicSplUsers under the same SID plus SUCCESS key.
                            If IsPermissionAppllicableAudit(rule) Then
                                If Not dicSplUsers.ContainsKey(rule.IdentityReference.Value & SUCCESS) Then
                                    dicSplUsers.Add(rule.IdentityReference.Value & SUCCESS, strNTFSPerm)
                                Else
                                    Dim builder As New System.Text.StringBuilder()
                                    Dim strPermsExist2 As String = String.Empty
                                    dicSplUsers.TryGetValue(rule.IdentityReference.Value & SUCCESS, strPermsExist2)
                                    builder.Append(strNTFSPerm).Append(strPermsExist2)
                                    dicSplUsers.Item(rule.IdentityReference.Value & SUCCESS) = builder.ToString()
                                    builder = Nothing
                                    strPermsExist2 = Nothing
                                End If
                            End If
                        Else
                            ' An explicit well-known SID success rule takes the suffix $SuccessNI
                            ' and is still gated by the applicability check.
                            If IsPermissionAppllicableAudit(rule) Then
                                If Not dicInheritedAllWinKnownSIDS.ContainsKey(rule.IdentityReference.Value & "$SuccessNI") Then
                                    dicInheritedAllWinKnownSIDS.Add(rule.IdentityReference.Value & "$SuccessNI", strPermissions)
                                Else
                                    Dim builder As New System.Text.StringBuilder()
                                    Dim strPermsExist2 As String = String.Empty
                                    dicInheritedAllWinKnownSIDS.TryGetValue(rule.IdentityReference.Value & "$SuccessNI", strPermsExist2)
                                    builder.Append(strPermissions).Append(strPermsExist2)
                                    dicInheritedAllWinKnownSIDS.Item(rule.IdentityReference.Value & "$SuccessNI") = builder.ToString()
                                    builder = Nothing
                                    strPermsExist2 = Nothing
                                End If
                            End If
                            ' The special list for the explicit well-known rule goes to
                            ' dicSplUsers, which stays separate from the user special dictionary,
                            ' dicSpecialPermissions.
                            If IsPermissionAppllicableAudit(rule) Then
                                'add NTGFS Access rights
                                If Not dicSplUsers.ContainsKey(rule.IdentityReference.Value & "$SuccessNI") Then
                                    dicSplUsers.Add(rule.IdentityReference.Value & "$SuccessNI", strNTFSPerm)
                                Else
                                    Dim builder As New System.Text.StringBuilder()
                                    Dim strPermsExist2 As String = String.Empty
                                    dicSplUsers.TryGetValue(rule.IdentityReference.Value & "$SuccessNI", strPermsExist2)
                                    builder.Append(strNTFSPerm).Append(strPermsExist2)
                                    dicSplUsers.Item(rule.IdentityReference.Value & "$SuccessNI") = builder.ToString()
                                    builder = Nothing
                                    strPermsExist2 = Nothing
                                End If
                            End If
                        End If
                    End If
                ElseIf rule.AuditFlags = AuditFlags.Failure Then
                    ' This is failure scenario
                    ' If the accoun type is Alias / Group
                    If strAccountNameObj = "Alias" Or strAccountNameObj = "Group" Then
                        ' The failure-only block mirrors the success block: the same three account
                        ' branches and the same six target dictionaries, with FAILURE and
                        ' $FailureNI as suffixes. Only the suffix keeps a SID's success text apart
                        ' from its failure text.
                        If Not dicGroups.ContainsKey(rule.IdentityReference.Value) Then
                            dicGroups.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                        End If
                        ' A group with one inherited failure rule and one explicit failure rule
                        ' ends up with one entry under SID plus FAILURE and another under SID plus
                        ' $FailureNI.
                        If rule.IsInherited Then
                            ' Repeated inherited failure rules for one group collapse into a
                            ' single entry; with two rules yielding X and then Y, the stored value
                            ' is YX.
                            If Not dicInheritedGroups.ContainsKey(rule.IdentityReference.Value & FAILURE) Then
                                dicInheritedGroups.Add(rule.IdentityReference.Value & FAILURE, strPermissions)
                            Else
                                Dim builder As New System.Text.StringBuilder()
                                Dim strPermsExist2 As String = String.Empty
                                dicInheritedGroups.TryGetValue(rule.IdentityReference.Value & FAILURE, strPermsExist2)
                                builder.Append(strPermissions).Append(strPermsExist2)
                                dicInheritedGroups.Item(rule.IdentityReference.Value & FAILURE) = builder.ToString()
                                builder = Nothing
                                strPermsExist2 = Nothing
                            End If
                            'add NTGFS Access rights
                            If Not dicsplPermGroup.ContainsKey(rule.IdentityReference.Value & FAILURE) Then
                                ' This is the special-rights list for the inherited group failure
                                ' key, paired with the basic entry just written.
                                dicsplPermGroup.Add(rule.IdentityReference.Value & FAILURE, strNTFSPerm)
                            Else
                                Dim builder As New System.Text.StringBuilder()
                                Dim strPermsExist2 As String = String.Empty
                                dicsplPermGroup.TryGetValue(rule.IdentityReference.Value & FAILURE, strPermsExist2)
                                builder.Append(strNTFSPerm).Append(strPermsExist2)
                                dicsplPermGroup.Item(rule.IdentityReference.Value & FAILURE) = builder.ToString()
                                builder = Nothing
                                strPermsExist2 = Nothing
                            End If
                        Else
                            ' An explicit group failure rule is keyed with the literal $FailureNI
                            ' suffix in both group dictionaries.
                            If Not dicInheritedGroups.ContainsKey(rule.IdentityReference.Value & "$FailureNI") Then
                                dicInheritedGroups.Add(rule.IdentityReference.Value & "$FailureNI", strPermissions)
                            Else
                                Dim builder As New System.Text.StringBuilder()
                                Dim strPermsExist2 As String = String.Empty
                                dicInheritedGroups.TryGetValue(rule.IdentityReference.Value & "$FailureNI", strPermsExist2)
                                builder.Append(strPermissions).Append(strPermsExist2)
                                dicInheritedGroups.Item(rule.IdentityReference.Value & "$FailureNI") = builder.ToString()
                                builder = Nothing
                                strPermsExist2 = Nothing
                            End If
                            'add NTGFS Access rights
                            If Not dicsplPermGroup.ContainsKey(rule.IdentityReference.Value & "$FailureNI") Then
                                dicsplPermGroup.Add(rule.IdentityReference.Value & "$FailureNI", strNTFSPerm)
                            Else
                                Dim builder As New System.Text.StringBuilder()
                                Dim strPermsExist2 As String = String.Empty
                                dicsplPermGroup.TryGetValue(rule.IdentityReference.Value & "$FailureNI", strPermsExist2)
                                builder.Append(strNTFSPerm).Append(strPermsExist2)
                                dicsplPermGroup.Item(rule.IdentityReference.Value & "$FailureNI") = builder.ToString()
                                builder = Nothing
                                strPermsExist2 = Nothing
                            End If
                        End If
                    ElseIf (strAccountNameObj = "User") Then
                        ' The ContainsKey check matters here because a success rule earlier in the
                        ' loop may already have added this user's SID.
                        If Not dicUsers.ContainsKey(rule.IdentityReference.Value) Then
                            dicUsers.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                        End If
                        If rule.IsInherited Then
                            ' An inherited user failure rule goes under SID plus FAILURE in
                            ' dicInheritedAllUsers, with the matching special list in
                            ' dicSpecialPermissions below.
                            If Not dicInheritedAllUsers.ContainsKey(rule.IdentityReference.Value & FAILURE) Then
                                dicInheritedAllUsers.Add(rule.IdentityReference.Value & FAILURE, strPermissions)
                            Else
                                Dim builder As New System.Text.StringBuilder()
                                Dim strPermsExist2 As String = String.Empty
                                dicInheritedAllUsers.TryGetValue(rule.IdentityReference.Value & FAILURE, strPermsExist2)
                                builder.Append(strPermissions).Append(strPermsExist2)
                                dicInheritedAllUsers.Item(rule.IdentityReference.Value & FAILURE) = builder.ToString()
                                builder = Nothing
                                strPermsExist2 = Nothing
                            End If
                            'add NTGFS Access rights
                            If Not dicSpecialPermissions.ContainsKey(rule.IdentityReference.Value & FAILURE) Then
                                dicSpecialPermissions.Add(rule.IdentityReference.Value & FAILURE, strNTFSPerm)
                            Else
                                Dim builder As New System.Text.StringBuilder()
                                Dim strPermsExist2 As String = String.Empty
                                dicSpecialPermissions.TryGetValue(rule.IdentityReference.Value & FAILURE, strPermsExist2)
                                builder.Append(strNTFSPerm).Append(strPermsExist2)
                                dicSpecialPermissions.Item(rule.IdentityReference.Value & FAILURE) = builder.ToString()
                                builder = Nothing
                                strPermsExist2 = Nothing
                            End If
                        Else
                            ' An explicit user failure rule uses the $FailureNI suffix in both
                            ' user dictionaries.
                            If Not dicInheritedAllUsers.ContainsKey(rule.IdentityReference.Value & "$FailureNI") Then
                                dicInheritedAllUsers.Add(rule.IdentityReference.Value & "$FailureNI", strPermissions)
                            Else
                                Dim builder As New System.Text.StringBuilder()
                                Dim strPermsExist2 As String = String.Empty
                                dicInheritedAllUsers.TryGetValue(rule.IdentityReference.Value & "$FailureNI", strPermsExist2)
                                builder.Append(strPermissions).Append(strPermsExist2)
                                dicInheritedAllUsers.Item(rule.IdentityReference.Value & "$FailureNI") = builder.ToString()
                                builder = Nothing
                                strPermsExist2 = Nothing
                            End If
                            'add NTGFS Access rights
                            If Not dicSpecialPermissions.ContainsKey(rule.IdentityReference.Value & "$FailureNI") Then
                                dicSpecialPermissions.Add(rule.IdentityReference.Value & "$FailureNI", strNTFSPerm)
                            Else
                                Dim builder As New System.Text.StringBuilder()
                                Dim strPermsExist2 As String = String.Empty
                                dicSpecialPermissions.TryGetValue(rule.IdentityReference.Value & "$FailureNI", strPermsExist2)
                                builder.Append(strNTFSPerm).Append(strPermsExist2)
                                dicSpecialPermissions.Item(rule.IdentityReference.Value & "$FailureNI") = builder.ToString()
                                builder = Nothing
                                strPermsExist2 = Nothing
                            End If
                        End If
                    ElseIf (strAccountNameObj = "Well Known Sid") Then
                        ' Well-known SID failure rules are listed without any condition, but their
                        ' text is gated by IsPermissionAppllicableAudit, as in the success block.
                        If Not dicWellknownSIDUsers.ContainsKey(rule.IdentityReference.Value) Then
                            dicWellknownSIDUsers.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                        End If
                        If rule.IsInherited Then
                            'NTFS Permission
                            If IsPermissionAppllicableAudit(rule) Then
                                ' Inherited well-known failure text is stored under SID plus
                                ' FAILURE, and only when the check passes.
                                If Not dicInheritedAllWinKnownSIDS.ContainsKey(rule.IdentityReference.Value & FAILURE) Then
                                    dicInheritedAllWinKnownSIDS.Add(rule.IdentityReference.Value & FAILURE, strPermissions)
                                Else
                                    Dim builder As New System.Text.StringBuilder()
                                    Dim strPermsExist2 As String = String.Empty
                                    dicInheritedAllWinKnownSIDS.TryGetValue(rule.IdentityReference.Value & FAILURE, strPermsExist2)
                                    builder.Append(strPermissions).Append(strPermsExist2)
                                    dicInheritedAllWinKnownSIDS.Item(rule.IdentityReference.Value & FAILURE) = builder.ToString()
                                    builder = Nothing
                                    strPermsExist2 = Nothing
                                End If
                            End If
                            ' The paired special list goes into dicSplUsers under the same FAILURE
                            ' key, again only if the check passes.
                            If IsPermissionAppllicableAudit(rule) Then
                                'add NTGFS Access rights
                                If Not dicSplUsers.ContainsKey(rule.IdentityReference.Value & FAILURE) Then
                                    dicSplUsers.Add(rule.IdentityReference.Value & FAILURE, strNTFSPerm)
                                Else
                                    Dim builder As New System.Text.StringBuilder()
                                    Dim strPermsExist2 As String = String.Empty
                                    dicSplUsers.TryGetValue(rule.IdentityReference.Value & FAILURE, strPermsExist2)
                                    builder.Append(strNTFSPerm).Append(strPermsExist2)
                                    dicSplUsers.Item(rule.IdentityReference.Value & FAILURE) = builder.ToString()
                                    builder = Nothing
                                    strPermsExist2 = Nothing
                                End If
                            End If
                        Else
                            If IsPermissionAppllicableAudit(rule) Then
                                ' An explicit well-known failure rule takes the suffix $FailureNI.
                                If Not dicInheritedAllWinKnownSIDS.ContainsKey(rule.IdentityReference.Value & "$FailureNI") Then
                                    dicInheritedAllWinKnownSIDS.Add(rule.IdentityReference.Value & "$FailureNI", strPermissions)
                                Else
                                    Dim builder As New System.Text.StringBuilder()
                                    Dim strPermsExist2 As String = String.Empty
                                    dicInheritedAllWinKnownSIDS.TryGetValue(rule.IdentityReference.Value & "$FailureNI", strPermsExist2)
                                    builder.Append(strPermissions).Append(strPermsExist2)
                                    dicInheritedAllWinKnownSIDS.Item(rule.IdentityReference.Value & "$FailureNI") = builder.ToString()
                                    builder = Nothing
                                    strPermsExist2 = Nothing
                                End If
                            End If
                            ' The special list for the explicit well-known failure rule uses the
                            ' same $FailureNI key in dicSplUsers.
                            If IsPermissionAppllicableAudit(rule) Then
                                'add NTGFS Access rights
                                If Not dicSplUsers.ContainsKey(rule.IdentityReference.Value & "$FailureNI") Then
                                    dicSplUsers.Add(rule.IdentityReference.Value & "$FailureNI", strNTFSPerm)
                                Else
                                    Dim builder As New System.Text.StringBuilder()
                                    Dim strPermsExist2 As String = String.Empty
                                    dicSplUsers.TryGetValue(rule.IdentityReference.Value & "$FailureNI", strPermsExist2)
                                    builder.Append(strNTFSPerm).Append(strPermsExist2)
                                    dicSplUsers.Item(rule.IdentityReference.Value & "$FailureNI") = builder.ToString()
                                    builder = Nothing
                                    strPermsExist2 = Nothing
                                End If
                            End If
                        End If
                    End If
                ElseIf rule.AuditFlags = (AuditFlags.Success Or AuditFlags.Failure) Then

                    ' This is success and failure scenario
                    ' If the accoun type is Alias / Group
                    If strAccountNameObj = "Alias" Or strAccountNameObj = "Group" Then
                        ' Rules auditing both outcomes are kept under their own ALL and $ALLNI
                        ' suffixes. They are not split into a success entry plus a failure entry,
                        ' so they never add to the SUCCESS or FAILURE entries of the same SID.
                        If Not dicGroups.ContainsKey(rule.IdentityReference.Value) Then
                            dicGroups.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                        End If
                        If rule.IsInherited Then
                            ' For example, a group SID with an inherited Success-and-Failure rule
                            ' is stored under SID plus ALL, apart from any SID plus SUCCESS entry
                            ' that group also has.
                            If Not dicInheritedGroups.ContainsKey(rule.IdentityReference.Value & ALL) Then
                                dicInheritedGroups.Add(rule.IdentityReference.Value & ALL, strPermissions)
                            Else
                                Dim builder As New System.Text.StringBuilder()
                                Dim strPermsExist2 As String = String.Empty
                                dicInheritedGroups.TryGetValue(rule.IdentityReference.Value & ALL, strPermsExist2)
                                builder.Append(strPermissions).Append(strPermsExist2)
                                dicInheritedGroups.Item(rule.IdentityReference.Value & ALL) = builder.ToString()
                                builder = Nothing
                                strPermsExist2 = Nothing
                            End If
                            'add NTGFS Access rights
                            If Not dicsplPermGroup.ContainsKey(rule.IdentityReference.Value & ALL) Then
                                dicsplPermGroup.Add(rule.IdentityReference.Value & ALL, strNTFSPerm)
                            Else
                                Dim builder As New System.Text.StringBuilder()
                                Dim strPermsExist2 As String = String.Empty
                                dicsplPermGroup.TryGetValue(rule.IdentityReference.Value & ALL, strPermsExist2)
                                builder.Append(strNTFSPerm).Append(strPermsExist2)
                                dicsplPermGroup.Item(rule.IdentityReference.Value & ALL) = builder.ToString()
                                builder = Nothing
                                strPermsExist2 = Nothing
                            End If
                        Else
                            ' An explicit group rule auditing both outcomes uses the $ALLNI suffix
                            ' in dicInheritedGroups and dicsplPermGroup.
                            If Not dicInheritedGroups.ContainsKey(rule.IdentityReference.Value & "$ALLNI") Then
                                dicInheritedGroups.Add(rule.IdentityReference.Value & "$ALLNI", strPermissions)
                            Else
                                Dim builder As New System.Text.StringBuilder()
                                Dim strPermsExist2 As String = String.Empty
                                dicInheritedGroups.TryGetValue(rule.IdentityReference.Value & "$ALLNI", strPermsExist2)
                                builder.Append(strPermissions).Append(strPermsExist2)
                                dicInheritedGroups.Item(rule.IdentityReference.Value & "$ALLNI") = builder.ToString()
                                builder = Nothing
                                strPermsExist2 = Nothing
                            End If
                            'add NTGFS Access rights
                            If Not dicsplPermGroup.ContainsKey(rule.IdentityReference.Value & "$ALLNI") Then
                                dicsplPermGroup.Add(rule.IdentityReference.Value & "$ALLNI", strNTFSPerm)
                            Else
                                Dim builder As New System.Text.StringBuilder()
                                Dim strPermsExist2 As String = String.Empty
                                dicsplPermGroup.TryGetValue(rule.IdentityReference.Value & "$ALLNI", strPermsExist2)
                                builder.Append(strNTFSPerm).Append(strPermsExist2)
                                dicsplPermGroup.Item(rule.IdentityReference.Value & "$ALLNI") = builder.ToString()
                                builder = Nothing
                                strPermsExist2 = Nothing
                            End If
                        End If
                    ElseIf (strAccountNameObj = "User") Then
                        ' User rules auditing both outcomes follow the same listing and merge
                        ' steps as the single-outcome user blocks.
                        If Not dicUsers.ContainsKey(rule.IdentityReference.Value) Then
                            dicUsers.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                        End If
                        If rule.IsInherited Then
                            ' Inherited both-outcome user text is stored under SID plus ALL.
                            If Not dicInheritedAllUsers.ContainsKey(rule.IdentityReference.Value & ALL) Then
                                dicInheritedAllUsers.Add(rule.IdentityReference.Value & ALL, strPermissions)
                            Else
                                Dim builder As New System.Text.StringBuilder()
                                Dim strPermsExist2 As String = String.Empty
                                dicInheritedAllUsers.TryGetValue(rule.IdentityReference.Value & ALL, strPermsExist2)
                                builder.Append(strPermissions).Append(strPermsExist2)
                                dicInheritedAllUsers.Item(rule.IdentityReference.Value & ALL) = builder.ToString()
                                builder = Nothing
                                strPermsExist2 = Nothing
                            End If
                            'add NTGFS Access rights
                            If Not dicSpecialPermissions.ContainsKey(rule.IdentityReference.Value & ALL) Then
                                dicSpecialPermissions.Add(rule.IdentityReference.Value & ALL, strNTFSPerm)
                            Else
                                Dim builder As New System.Text.StringBuilder()
                                Dim strPermsExist2 As String = String.Empty
                                dicSpecialPermissions.TryGetValue(rule.IdentityReference.Value & ALL, strPermsExist2)
                                builder.Append(strNTFSPerm).Append(strPermsExist2)
                                dicSpecialPermissions.Item(rule.IdentityReference.Value & ALL) = builder.ToString()
                                builder = Nothing
                                strPermsExist2 = Nothing
                            End If
                        Else
                            ' Explicit both-outcome user text uses the $ALLNI suffix in both user
                            ' dictionaries.
                            If Not dicInheritedAllUsers.ContainsKey(rule.IdentityReference.Value & "$ALLNI") Then
                                dicInheritedAllUsers.Add(rule.IdentityReference.Value & "$ALLNI", strPermissions)
                            Else
                                Dim builder As New System.Text.StringBuilder()
                                Dim strPermsExist2 As String = String.Empty
                                dicInheritedAllUsers.TryGetValue(rule.IdentityReference.Value & "$ALLNI", strPermsExist2)
                                builder.Append(strPermissions).Append(strPermsExist2)
                                dicInheritedAllUsers.Item(rule.IdentityReference.Value & "$ALLNI") = builder.ToString()
                                builder = Nothing
                                strPermsExist2 = Nothing
                            End If
                            'add NTGFS Access rights
                            If Not dicSpecialPermissions.ContainsKey(rule.IdentityReference.Value & "$ALLNI") Then
                                dicSpecialPermissions.Add(rule.IdentityReference.Value & "$ALLNI", strNTFSPerm)
                            Else
                                Dim builder As New System.Text.StringBuilder()
                                Dim strPermsExist2 As String = String.Empty
                                dicSpecialPermissions.TryGetValue(rule.IdentityReference.Value & "$ALLNI", strPermsExist2)
                                builder.Append(strNTFSPerm).Append(strPermsExist2)
                                dicSpecialPermissions.Item(rule.IdentityReference.Value & "$ALLNI") = builder.ToString()
                                builder = Nothing
                                strPermsExist2 = Nothing
                            End If
                        End If
                    ElseIf (strAccountNameObj = "Well Known Sid") Then
                        ' The well-known SID is listed before the applicability check, as in the
                        ' other two outcome blocks.
                        If Not dicWellknownSIDUsers.ContainsKey(rule.IdentityReference.Value) Then
                            dicWellknownSIDUsers.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                        End If
                        If rule.IsInherited Then
                            'NTFS Permission
                            If IsPermissionAppllicableAudit(rule) Then
                                ' Inherited both-outcome well-known text goes under SID plus ALL,
                                ' and only if IsPermissionAppllicableAudit accepts the rule.
                                If Not dicInheritedAllWinKnownSIDS.ContainsKey(rule.IdentityReference.Value & ALL) Then
                                    dicInheritedAllWinKnownSIDS.Add(rule.IdentityReference.Value & ALL, strPermissions)
                                Else
                                    Dim builder As New System.Text.StringBuilder()
                                    Dim strPermsExist2 As String = String.Empty
                                    dicInheritedAllWinKnownSIDS.TryGetValue(rule.IdentityReference.Value & ALL, strPermsExist2)
                                    builder.Append(strPermissions).Append(strPermsExist2)
                                    dicInheritedAllWinKnownSIDS.Item(rule.IdentityReference.Value & ALL) = builder.ToString()
                                    builder = Nothing
                                    strPermsExist2 = Nothing
                                End If
                            End If
                            If IsPermissionAppllicableAudit(rule) Then
                                'add NTGFS Access rights
                                If Not dicSplUsers.ContainsKey(rule.IdentityReference.Value & ALL) Then
                                    dicSplUsers.Add(rule.IdentityReference.Value & ALL, strNTFSPerm)
                                Else
                                    Dim builder As New System.Text.StringBuilder()
                                    Dim strPermsExist2 As String = String.Empty
                                    dicSplUsers.TryGetValue(rule.IdentityReference.Value & ALL, strPermsExist2)
                                    builder.Append(strNTFSPerm).Append(strPermsExist2)
                                    dicSplUsers.Item(rule.IdentityReference.Value & ALL) = builder.ToString()
                                    builder = Nothing
                                    strPermsExist2 = Nothing
                                End If
                            End If
                        Else
                            ' Explicit both-outcome well-known text goes under SID plus $ALLNI,
                            ' again gated by the same check.
                            If IsPermissionAppllicableAudit(rule) Then
                                If Not dicInheritedAllWinKnownSIDS.ContainsKey(rule.IdentityReference.Value & "$ALLNI") Then
                                    dicInheritedAllWinKnownSIDS.Add(rule.IdentityReference.Value & "$ALLNI", strPermissions)
                                Else
                                    Dim builder As New System.Text.StringBuilder()
                                    Dim strPermsExist2 As String = String.Empty
                                    dicInheritedAllWinKnownSIDS.TryGetValue(rule.IdentityReference.Value & "$ALLNI", strPermsExist2)
                                    builder.Append(strPermissions).Append(strPermsExist2)
                                    dicInheritedAllWinKnownSIDS.Item(rule.IdentityReference.Value & "$ALLNI") = builder.ToString()
                                    builder = Nothing
                                    strPermsExist2 = Nothing
                                End If
                            End If
                            ' The paired special list is stored in dicSplUsers under the same
                            ' $ALLNI key.
                            If IsPermissionAppllicableAudit(rule) Then
                                'add NTGFS Access rights
                                If Not dicSplUsers.ContainsKey(rule.IdentityReference.Value & "$ALLNI") Then
                                    dicSplUsers.Add(rule.IdentityReference.Value & "$ALLNI", strNTFSPerm)
                                Else
                                    Dim builder As New System.Text.StringBuilder()
                                    Dim strPermsExist2 As String = String.Empty
                                    dicSplUsers.TryGetValue(rule.IdentityReference.Value & "$ALLNI", strPermsExist2)
                                    builder.Append(strNTFSPerm).Append(strPermsExist2)
                                    dicSplUsers.Item(rule.IdentityReference.Value & "$ALLNI") = builder.ToString()
                                    builder = Nothing
                                    strPermsExist2 = Nothing
                                End If
                            End If
                        End If
                    End If
                End If
            Next

            ' A non-empty dctSelectedAccounts (the accounts the search names) selects SeperateBasicandSpecialPermFromAce2;
            ' otherwise SeperateBasicandSpecialPermFromAce is used. This check runs only after all
            ' rules are sorted.
            If dctSelectedAccounts.Count > 0 Then
                ' When accounts are selected, the nine dictionaries, the ByRef file strings and
                ' TYPE_FILE go to SearchForSpecificUsersPermissionFromDictionary, in the same
                ' order as the other call. dctSelectedAccounts must not be Nothing: if it is,
                ' Count throws, the Catch logs it and neither routine runs.
                SearchForSpecificUsersPermissionFromDictionary(dicUsers, dicInheritedAllUsers, dicSpecialPermissions, dicGroups, dicInheritedGroups, dicsplPermGroup, dicWellknownSIDUsers, dicInheritedAllWinKnownSIDS, dicSplUsers, strShareName, strFileName, strFilePath, strServerName, strOwnerName, TYPE_FILE)
            Else
                ' When no accounts are selected, the same arguments go to
                ' ApplyUnapplicableAuditPermission instead, with TYPE_FILE as the item type.
                ApplyUnapplicableAuditPermission(dicUsers, dicInheritedAllUsers, dicSpecialPermissions, dicGroups, dicInheritedGroups, dicsplPermGroup, dicWellknownSIDUsers, dicInheritedAllWinKnownSIDS, dicSplUsers, strShareName, strFileName, strFilePath, strServerName, strOwnerName, TYPE_FILE)
            End If

        Catch ex As Exception
            ' In a VB Catch block the Err object describes the caught exception, so Err.Number and
            ' Err.Description refer to it. Nothing is rethrown, so the caller cannot tell that
            ' this file was skipped.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SeperateBasicandSpecialPermFromAceFileListForFile")
        Finally
            ' The Finally block runs after a normal run and after a logged failure alike. Setting
            ' these locals to Nothing releases only this method's references: the dictionaries
            ' were already handed to a report routine, and the ByRef parameters are left
            ' untouched.
            dicInheritedAllWinKnownSIDS = Nothing
            dicWellknownSIDUsers = Nothing
            dicInheritedAllUsers = Nothing
            dicUsers = Nothing
            dicInheritedGroups = Nothing
            dicGroups = Nothing
            ' fs and Auths are local to this call, so clearing them affects no other file's
            ' processing.
            fs = Nothing
            Auths = Nothing
            strAccountNameObj = Nothing
            strDomain = Nothing
            strServer = Nothing
            strPermissions = Nothing
            strDispPerm = Nothing
            strOwner = Nothing
        End Try
    End Sub

#End Region

End Class
