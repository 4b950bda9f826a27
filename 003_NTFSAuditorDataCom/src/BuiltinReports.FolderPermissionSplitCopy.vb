Imports NTFSAuditorCommon

Imports System.DirectoryServices
Imports System.Threading
Imports System.Text.RegularExpressions
Imports System.Security
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.IO
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Runtime.InteropServices


Partial Public Class BuiltinReports


#Region "Constants"

#End Region

#Region "Variables"
    ''' <summary>
    ''' This sub only reads its Count, to choose between the two assigners.
    ''' </summary>
    Private ACLinSIDDict As Dictionary(Of String, List(Of String))

#End Region

#Region "Public Functions"
    ''' <summary>
    ''' Reads the access rules of FolderPath, sorts them by account kind, allow or deny, and
    ''' inherited or explicit into nine dictionaries, then hands them to one of two assigners that
    ''' build the folder rows. AllowUserBasicSB, AllowUserSpecialSB, ServerName and Replace are not
    ''' written in this sub; they are passed on ByRef to the assigner.
    ''' </summary>
#If False Then ' repeat: fuller SeperateBasicandSpecialPermFromAceListForFolder in BuiltinReports.FolderAuditSplit.vb
    ''' <summary>
    ''' The sub returns nothing. Its visible effects are the AssignedServerName assignment and
    ''' whatever the chosen assigner does with the nine dictionaries and the five trailing
    ''' arguments. FolderPath is read three times: to derive the server name, to read the ACL, and
    ''' as an assigner argument. This sub's own code never reassigns it.
    ''' </summary>
    Private Sub SeperateBasicandSpecialPermFromAceListForFolder(ByRef AllowUserBasicSB As String, ByRef AllowUserSpecialSB As String, _
                                                                 ByRef FolderPath As String, ByRef ServerName As String, _
                                                                 ByRef Replace As String)
        ' Declared as Nothing outside the Try, so the Finally can clear it whether or not
        ' GetDirectorySecurity returned.
        Dim DirSecurity As DirectorySecurity = Nothing
        ' Holds every access rule of the folder, explicit and inherited, in the order the rule
        ' collection returns them. That order decides the order of the pieces inside each merged
        ' dictionary value.
        Dim oAuthorizationRuleCollection As AuthorizationRuleCollection = Nothing
        ' Declared once for the whole loop rather than per entry. Each entry's branch therefore
        ' depends on the value CategorizeAccount leaves here for that entry's SID. Both Select
        ' Case statements compare it with fixed strings, so an sType outside those strings records
        ' nothing.
        Dim sType As String = String.Empty
        Dim sAccount As String = String.Empty
        ' Feeds both AssignedServerName and every CategorizeAccount call in the loop, so all
        ' entries of one folder are categorized against the same server.
        Dim sServerName As String = String.Empty
        ' Holds the basic text for the current entry only. It is overwritten at the top of each
        ' pass, and it is the value the three plain dictionaries receive, whether the entry is
        ' allow or deny.
        Dim sBasicPermission As String = String.Empty
        ' Holds the specific text for the current entry. It is copied into sSpecific before any
        ' dictionary is touched, and through sSpecific it reaches the three FOLDER dictionaries.
        Dim sSpecialPermission As String = String.Empty
        Dim sSpecificPermission As String = String.Empty
        Dim sDomainName As String = String.Empty

        ' The three plain dictionaries hold basic permission text and the three FOLDER
        ' dictionaries hold specific text, both keyed by SID plus suffix. The three
        ' ...SIDinThisACEofthisShare dictionaries are account sets keyed and valued by the bare
        ' SID.
        Dim htAccSIDWithSpecialAllowAceForThisShare As New Dictionary(Of String, String)
        ' Group entries land here whatever their AccessControlType, for both Alias and Group
        ' kinds. For a group SID S the possible keys are S & ALLOW, S & "$AllowNI", S & DENY and S
        ' & "$DenyNI". So one group can hold up to four keys, each with its own merged basic text.
        Dim htAccSIDWithBasicAllowAceForThisShare As New Dictionary(Of String, String)
        ' Uses the same four-suffix key scheme, for well-known SIDs. A key is only created when
        ' IsPermissionAppllicable accepts the entry, so a well-known SID can have none, some or
        ' all four keys here.
        Dim htAccSIDWithWellKnownAllowAceForThisShare As New Dictionary(Of String, String)
        ' Set of user SIDs seen in any allow or deny entry. Key and value are the same string, so
        ' only ContainsKey matters to the code in this sub.
        Dim htUserSIDinThisACEofthisShare As New Dictionary(Of String, String)
        ' Set of SIDs whose sType was Alias or Group. A SID enters it at most once, and only the
        ' two Alias/Group branches, allow and deny, add to it.
        Dim htGroupSIDinThisACEofthisShare As New Dictionary(Of String, String)
        ' Filled by both the allow and deny well-known branches, ahead of the applicability check
        ' that guards the well-known text dictionaries.
        Dim htWellKnownSIDinThisACEofthisShare As New Dictionary(Of String, String)
        ' User twin with the same keys as htAccSIDWithSpecialAllowAceForThisShare, but each value
        ' is built from sSpecific. Both are updated in the same pass, one piece each, so the nth
        ' piece of a value here comes from the same rule as the nth piece of the matching plain
        ' value.
        Dim htAccSIDWithSpecialAllowAceForThisShareFOLDER As New Dictionary(Of String, String)
        ' Group twin with the same pairing. For every group entry, the plain and FOLDER group
        ' dictionaries each gain one piece under the same key in the same pass.
        Dim htAccSIDWithBasicAllowAceForThisShareFOLDER As New Dictionary(Of String, String)
        ' Well-known twin. Its keys match the plain well-known dictionary only for entries where
        ' both IsPermissionAppllicable calls made for that entry agree.
        Dim htAccSIDWithWellKnownAllowAceForThisShareFOLDER As New Dictionary(Of String, String)

        ' Declared outside the loop. Within one pass it first goes to GetBasicPermissionfromFSR,
        ' then carries the specific text into every FOLDER dictionary the entry touches.
        Dim sSpecific As String
        ' The loop and the assigner call share one Try. An exception from any single entry, for
        ' example in CategorizeAccount or a permission helper, stops the loop at that entry. Later
        ' entries are never read, and the partly filled dictionaries are passed to neither
        ' assigner.
        Try
            ' The server name is derived from FolderPath itself, and this is what
            ' CategorizeAccount receives. The ServerName parameter is only passed through to the
            ' assigners.
            sServerName = GetServerNameFromUNCPath(FolderPath)
            ' AssignedServerName is set before the ACL is read, so it keeps this server even when
            ' reading the ACL fails.
            AssignedServerName = sServerName 'As a server can be added without dependency


            ' A folder that does not exist or cannot be read raises here, and the exception ends
            ' up in the Catch.
            DirSecurity = NetworkHost.GetDirectorySecurity(FolderPath)
            ' Both explicit and inherited rules are read, and identities come back as
            ' SecurityIdentifier. So IdentityReference.Value is SID text in the "S-1-..." form,
            ' never an account name, and every key below starts with it.
            oAuthorizationRuleCollection = DirSecurity.GetAccessRules(True, True, GetType(SecurityIdentifier))
            ' Rules taken from a DirectorySecurity are FileSystemAccessRule objects, so this cast
            ' holds for every item.
            For Each oAuth As FileSystemAccessRule In oAuthorizationRuleCollection

                ' sType, as left by CategorizeAccount for this SID, chooses the branch below.
                Call CategorizeAccount(oAuth.IdentityReference, sServerName, sAccount, sType)

                ' Cleared for each entry so no text from the previous rule is passed into
                ' GetBasicPermissionfromFSR.
                sSpecific = String.Empty
                ' Declared inside the loop body, so each pass hands GetBasicPermissionfromFSR a
                ' fresh False, whatever the previous call did with it.
                Dim bIsFrom As Boolean = False
                ' Both helpers receive the same FileSystemRights mask of this entry, so the basic
                ' and specific texts stored for one entry are derived from one rights value.
                sBasicPermission = GetBasicPermissionfromFSR(oAuth.FileSystemRights, bIsFrom, sSpecific)
                ' Unlike the basic helper, this call receives only the mask and has no output
                ' argument. Its result goes straight into sSpecialPermission and then into
                ' sSpecific.
                sSpecialPermission = GetSpecificPermissionfromFSR(oAuth.FileSystemRights)

                sSpecificPermission = sBasicPermission
                ' sSpecific is overwritten with the specific text, so whatever it held after the
                ' GetBasicPermissionfromFSR call is not used. In every branch below, the plain
                ' dictionaries get sBasicPermission and the FOLDER dictionaries get this value.
                sSpecific = sSpecialPermission


                ' AccessControlType has only Allow and Deny, so every entry reaches one of these
                ' two branches. Whether anything is recorded then depends on sType and, for
                ' well-known SIDs, on IsPermissionAppllicable.
                Select Case oAuth.AccessControlType
                    ' In this branch the suffix is ALLOW for inherited entries and "$AllowNI" for
                    ' explicit ones. So for one SID the inherited and explicit allow texts never
                    ' share a value.
                    Case AccessControlType.Allow

                        ' Only "Alias", "Group", "User" and "Well Known Sid" are handled; an entry
                        ' with any other sType is skipped and recorded nowhere. Both group kinds
                        ' go to the ...Basic... dictionaries, users to the ...Special...
                        ' dictionaries and well-known SIDs to the ...WellKnown... dictionaries.
                        Select Case sType
                            ' Alias and Group share one branch and one set of dictionaries. After
                            ' this point nothing in this sub records which of the two kinds a SID
                            ' was; only the account set and the key suffix carry it onward.
                            Case "Alias", "Group" 'If Local Group or Global Group
                                ' Each account set keys on the bare SID, so an account appears
                                ' once however many allow, deny, inherited or explicit entries it
                                ' has.
                                If Not htGroupSIDinThisACEofthisShare.ContainsKey(oAuth.IdentityReference.Value) Then
                                    ' The ContainsKey guard above matters because Dictionary.Add
                                    ' raises ArgumentException on a repeated key. That would send
                                    ' the whole folder into the Catch and drop all entries after
                                    ' this one.
                                    htGroupSIDinThisACEofthisShare.Add(oAuth.IdentityReference.Value, oAuth.IdentityReference.Value)
                                End If

                                ' IsInherited picks the key suffix: ALLOW for an inherited entry,
                                ' "$AllowNI" for an explicit one.
                                If oAuth.IsInherited Then

                                    ' Inherited group allow: the key is the group SID followed by
                                    ' ALLOW. The first entry for that key goes to Add; every later
                                    ' one goes to the merge in the Else.
                                    If Not htAccSIDWithBasicAllowAceForThisShare.ContainsKey(oAuth.IdentityReference.Value & ALLOW) Then
                                        ' The first text for this key is stored unchanged, with
                                        ' nothing added before or after it.
                                        htAccSIDWithBasicAllowAceForThisShare.Add(oAuth.IdentityReference.Value & ALLOW, sBasicPermission)
                                    Else
                                        Dim sCurrentAccount As String = String.Empty
                                        Dim sbCurrentAccount As New Text.StringBuilder
                                        ' ContainsKey was just true and nothing else writes this
                                        ' dictionary in between, so TryGetValue finds the key and
                                        ' sCurrentAccount receives the text merged so far.
                                        htAccSIDWithBasicAllowAceForThisShare.TryGetValue(oAuth.IdentityReference.Value & ALLOW, sCurrentAccount)
                                        ' The new entry's text goes in front of the text already
                                        ' stored, with no separator added here. If an earlier
                                        ' entry for this key stored "X" and this one yields "Y",
                                        ' the value becomes "YX". Across a whole ACL, the pieces
                                        ' for one key end up in reverse rule order. Every merge
                                        ' branch below uses this same new-then-old order.
                                        sbCurrentAccount.Append(sBasicPermission).Append(sCurrentAccount)
                                        ' Writing through Item replaces the value under the
                                        ' existing key, so a merge never adds a key and the
                                        ' dictionary's count is unchanged.
                                        htAccSIDWithBasicAllowAceForThisShare.Item(oAuth.IdentityReference.Value & ALLOW) = sbCurrentAccount.ToString
                                        ' Only clears the locals declared in this merge block.
                                        ' Each merge block declares its own pair, so nothing
                                        ' carries from one block to another.
                                        sbCurrentAccount = Nothing
                                        sCurrentAccount = Nothing
                                    End If

                                    ' The FOLDER twin uses the same key as the plain dictionary
                                    ' but stores the specific text. For group and user entries the
                                    ' two dictionaries therefore always end up with the same set
                                    ' of keys.
                                    If Not htAccSIDWithBasicAllowAceForThisShareFOLDER.ContainsKey(oAuth.IdentityReference.Value & ALLOW) Then
                                        ' The FOLDER dictionary gets sSpecific under the same
                                        ' group-SID & ALLOW key, so this key appears in both group
                                        ' dictionaries after the same entry.
                                        htAccSIDWithBasicAllowAceForThisShareFOLDER.Add(oAuth.IdentityReference.Value & ALLOW, sSpecific)
                                    Else
                                        Dim sCurrentAccount As String = String.Empty
                                        Dim sbCurrentAccount As New Text.StringBuilder
                                        htAccSIDWithBasicAllowAceForThisShareFOLDER.TryGetValue(oAuth.IdentityReference.Value & ALLOW, sCurrentAccount)
                                        ' Two inherited allow entries for group S yield basic B1
                                        ' with specific P1, then B2 with P2. They leave S & ALLOW
                                        ' mapped to B2B1 in the plain dictionary and to P2P1 here.
                                        sbCurrentAccount.Append(sSpecific).Append(sCurrentAccount)
                                        htAccSIDWithBasicAllowAceForThisShareFOLDER.Item(oAuth.IdentityReference.Value & ALLOW) = sbCurrentAccount.ToString
                                        sbCurrentAccount = Nothing
                                        sCurrentAccount = Nothing
                                    End If

                                Else
                                    ' Explicit entries use "$AllowNI" instead of ALLOW. An account
                                    ' with both inherited and explicit allow entries therefore
                                    ' gets two separate keys in the same dictionary, each merged
                                    ' on its own.
                                    If Not htAccSIDWithBasicAllowAceForThisShare.ContainsKey(oAuth.IdentityReference.Value & "$AllowNI") Then
                                        ' Explicit group allow uses the key SID & "$AllowNI". A
                                        ' group with one inherited and one explicit allow entry
                                        ' ends up with two keys, S & ALLOW and S & "$AllowNI",
                                        ' each holding one piece.
                                        htAccSIDWithBasicAllowAceForThisShare.Add(oAuth.IdentityReference.Value & "$AllowNI", sBasicPermission)
                                    Else
                                        Dim sCurrentAccount As String = String.Empty
                                        Dim sbCurrentAccount As New Text.StringBuilder
                                        htAccSIDWithBasicAllowAceForThisShare.TryGetValue(oAuth.IdentityReference.Value & "$AllowNI", sCurrentAccount)
                                        ' Merges the explicit allow text in the same new-then-old
                                        ' order. Only entries sharing this exact suffix are
                                        ' joined, so inherited text never enters this value.
                                        sbCurrentAccount.Append(sBasicPermission).Append(sCurrentAccount)
                                        htAccSIDWithBasicAllowAceForThisShare.Item(oAuth.IdentityReference.Value & "$AllowNI") = sbCurrentAccount.ToString
                                        sbCurrentAccount = Nothing
                                        sCurrentAccount = Nothing
                                    End If

                                    If Not htAccSIDWithBasicAllowAceForThisShareFOLDER.ContainsKey(oAuth.IdentityReference.Value & "$AllowNI") Then
                                        ' Specific text for an explicit group allow, keyed exactly
                                        ' as the plain entry was in the previous block.
                                        htAccSIDWithBasicAllowAceForThisShareFOLDER.Add(oAuth.IdentityReference.Value & "$AllowNI", sSpecific)
                                    Else
                                        Dim sCurrentAccount As String = String.Empty
                                        Dim sbCurrentAccount As New Text.StringBuilder
                                        htAccSIDWithBasicAllowAceForThisShareFOLDER.TryGetValue(oAuth.IdentityReference.Value & "$AllowNI", sCurrentAccount)
                                        sbCurrentAccount.Append(sSpecific).Append(sCurrentAccount)
                                        htAccSIDWithBasicAllowAceForThisShareFOLDER.Item(oAuth.IdentityReference.Value & "$AllowNI") = sbCurrentAccount.ToString
                                        sbCurrentAccount = Nothing
                                        sCurrentAccount = Nothing
                                    End If
                                End If

                            ' User entries follow the group layout but use
                            ' htUserSIDinThisACEofthisShare and the two ...Special...
                            ' dictionaries. An entry that takes this branch never touches the
                            ' group or well-known dictionaries.
                            Case "User" 'If Local User or Global User
                                If Not htUserSIDinThisACEofthisShare.ContainsKey(oAuth.IdentityReference.Value) Then
                                    ' Added before the IsInherited split, so inherited and
                                    ' explicit entries of one user leave a single entry in the
                                    ' user set.
                                    htUserSIDinThisACEofthisShare.Add(oAuth.IdentityReference.Value, oAuth.IdentityReference.Value)
                                End If

                                ' Users follow the same key and merge rules as groups, but in the
                                ' ...Special... dictionaries.
                                If oAuth.IsInherited Then
                                    ' Inherited user allow: the key is the user SID U followed by
                                    ' ALLOW, in the plain ...Special... dictionary.
                                    If Not htAccSIDWithSpecialAllowAceForThisShare.ContainsKey(oAuth.IdentityReference.Value & ALLOW) Then
                                        htAccSIDWithSpecialAllowAceForThisShare.Add(oAuth.IdentityReference.Value & ALLOW, sBasicPermission)
                                    Else
                                        Dim sCurrentAccount As String = String.Empty
                                        Dim sbCurrentAccount As New Text.StringBuilder
                                        htAccSIDWithSpecialAllowAceForThisShare.TryGetValue(oAuth.IdentityReference.Value & ALLOW, sCurrentAccount)
                                        ' Inherited allow entries for user U with basic texts B1,
                                        ' B2 and B3, in rule order, leave U & ALLOW holding
                                        ' B3B2B1.
                                        sbCurrentAccount.Append(sBasicPermission).Append(sCurrentAccount)
                                        htAccSIDWithSpecialAllowAceForThisShare.Item(oAuth.IdentityReference.Value & ALLOW) = sbCurrentAccount.ToString
                                        sbCurrentAccount = Nothing
                                        sCurrentAccount = Nothing
                                    End If

                                    ' The FOLDER key U & ALLOW is written in the same pass as the
                                    ' plain one, so both ...Special... dictionaries hold it from
                                    ' this entry on.
                                    If Not htAccSIDWithSpecialAllowAceForThisShareFOLDER.ContainsKey(oAuth.IdentityReference.Value & ALLOW) Then
                                        htAccSIDWithSpecialAllowAceForThisShareFOLDER.Add(oAuth.IdentityReference.Value & ALLOW, sSpecific)
                                    Else
                                        Dim sCurrentAccount As String = String.Empty
                                        Dim sbCurrentAccount As New Text.StringBuilder
                                        htAccSIDWithSpecialAllowAceForThisShareFOLDER.TryGetValue(oAuth.IdentityReference.Value & ALLOW, sCurrentAccount)
                                        sbCurrentAccount.Append(sSpecific).Append(sCurrentAccount)
                                        htAccSIDWithSpecialAllowAceForThisShareFOLDER.Item(oAuth.IdentityReference.Value & ALLOW) = sbCurrentAccount.ToString
                                        sbCurrentAccount = Nothing
                                        sCurrentAccount = Nothing
                                    End If

                                Else
                                    ' Explicit user allow: key U & "$AllowNI". It is kept apart
                                    ' from U & ALLOW, so inherited and explicit texts of one user
                                    ' are never merged.
                                    If Not htAccSIDWithSpecialAllowAceForThisShare.ContainsKey(oAuth.IdentityReference.Value & "$AllowNI") Then
                                        htAccSIDWithSpecialAllowAceForThisShare.Add(oAuth.IdentityReference.Value & "$AllowNI", sBasicPermission)
                                    Else
                                        Dim sCurrentAccount As String = String.Empty
                                        Dim sbCurrentAccount As New Text.StringBuilder
                                        htAccSIDWithSpecialAllowAceForThisShare.TryGetValue(oAuth.IdentityReference.Value & "$AllowNI", sCurrentAccount)
                                        sbCurrentAccount.Append(sBasicPermission).Append(sCurrentAccount)
                                        htAccSIDWithSpecialAllowAceForThisShare.Item(oAuth.IdentityReference.Value & "$AllowNI") = sbCurrentAccount.ToString
                                        sbCurrentAccount = Nothing
                                        sCurrentAccount = Nothing
                                    End If

                                    ' Specific text for an explicit user allow, under the same U &
                                    ' "$AllowNI" key as the plain entry above.
                                    If Not htAccSIDWithSpecialAllowAceForThisShareFOLDER.ContainsKey(oAuth.IdentityReference.Value & "$AllowNI") Then
                                        htAccSIDWithSpecialAllowAceForThisShareFOLDER.Add(oAuth.IdentityReference.Value & "$AllowNI", sSpecific)
                                    Else
                                        Dim sCurrentAccount As String = String.Empty
                                        Dim sbCurrentAccount As New Text.StringBuilder
                                        htAccSIDWithSpecialAllowAceForThisShareFOLDER.TryGetValue(oAuth.IdentityReference.Value & "$AllowNI", sCurrentAccount)
                                        sbCurrentAccount.Append(sSpecific).Append(sCurrentAccount)
                                        htAccSIDWithSpecialAllowAceForThisShareFOLDER.Item(oAuth.IdentityReference.Value & "$AllowNI") = sbCurrentAccount.ToString
                                        sbCurrentAccount = Nothing
                                        sCurrentAccount = Nothing
                                    End If
                                End If
                            ' The well-known SID is recorded in its account set before any
                            ' IsPermissionAppllicable check. So htWellKnownSIDinThisACEofthisShare
                            ' can hold a SID that has no text entry in either well-known
                            ' permission dictionary.
                            Case "Well Known Sid" 'If Well-Known-SID
                                ' Guarded Add, as for users and groups, so a SID repeated across
                                ' entries stays a single set entry.
                                If Not htWellKnownSIDinThisACEofthisShare.ContainsKey(oAuth.IdentityReference.Value) Then
                                    htWellKnownSIDinThisACEofthisShare.Add(oAuth.IdentityReference.Value, oAuth.IdentityReference.Value)
                                End If

                                ' Inherited versus explicit is decided before applicability, so
                                ' well-known keys use the same suffix rule as users and groups.
                                If oAuth.IsInherited Then
                                    ' Only entries that pass IsPermissionAppllicable reach the
                                    ' well-known dictionaries; group and user entries have no such
                                    ' check. The check is made once for the plain dictionary and
                                    ' again for the FOLDER dictionary.
                                    If IsPermissionAppllicable(oAuth) Then
                                        ' When the check fails, this entry adds nothing to the
                                        ' plain well-known dictionary and is not recorded under
                                        ' any other key.
                                        If Not htAccSIDWithWellKnownAllowAceForThisShare.ContainsKey(oAuth.IdentityReference.Value & ALLOW) Then
                                            htAccSIDWithWellKnownAllowAceForThisShare.Add(oAuth.IdentityReference.Value & ALLOW, sBasicPermission)
                                        Else
                                            Dim sCurrentAccount As String = String.Empty
                                            Dim sbCurrentAccount As New Text.StringBuilder
                                            htAccSIDWithWellKnownAllowAceForThisShare.TryGetValue(oAuth.IdentityReference.Value & ALLOW, sCurrentAccount)
                                            sbCurrentAccount.Append(sBasicPermission).Append(sCurrentAccount)
                                            htAccSIDWithWellKnownAllowAceForThisShare.Item(oAuth.IdentityReference.Value & ALLOW) = sbCurrentAccount.ToString
                                            sbCurrentAccount = Nothing
                                            sCurrentAccount = Nothing
                                        End If
                                    End If

                                    ' Second evaluation, with the same oAuth, for the FOLDER twin.
                                    ' Its result alone decides whether the specific text is
                                    ' stored.
                                    If IsPermissionAppllicable(oAuth) Then
                                        If Not htAccSIDWithWellKnownAllowAceForThisShareFOLDER.ContainsKey(oAuth.IdentityReference.Value & ALLOW) Then
                                            htAccSIDWithWellKnownAllowAceForThisShareFOLDER.Add(oAuth.IdentityReference.Value & ALLOW, sSpecific)
                                        Else
                                            Dim sCurrentAccount As String = String.Empty
                                            Dim sbCurrentAccount As New Text.StringBuilder
                                            htAccSIDWithWellKnownAllowAceForThisShareFOLDER.TryGetValue(oAuth.IdentityReference.Value & ALLOW, sCurrentAccount)
                                            sbCurrentAccount.Append(sSpecific).Append(sCurrentAccount)
                                            htAccSIDWithWellKnownAllowAceForThisShareFOLDER.Item(oAuth.IdentityReference.Value & ALLOW) = sbCurrentAccount.ToString
                                            sbCurrentAccount = Nothing
                                            sCurrentAccount = Nothing
                                        End If
                                    End If
                                Else
                                    ' Explicit well-known allow: key SID & "$AllowNI", created or
                                    ' merged only when IsPermissionAppllicable accepts the entry.
                                    If IsPermissionAppllicable(oAuth) Then
                                        If Not htAccSIDWithWellKnownAllowAceForThisShare.ContainsKey(oAuth.IdentityReference.Value & "$AllowNI") Then
                                            htAccSIDWithWellKnownAllowAceForThisShare.Add(oAuth.IdentityReference.Value & "$AllowNI", sBasicPermission)
                                        Else
                                            Dim sCurrentAccount As String = String.Empty
                                            Dim sbCurrentAccount As New Text.StringBuilder
                                            htAccSIDWithWellKnownAllowAceForThisShare.TryGetValue(oAuth.IdentityReference.Value & "$AllowNI", sCurrentAccount)
                                            sbCurrentAccount.Append(sBasicPermission).Append(sCurrentAccount)
                                            htAccSIDWithWellKnownAllowAceForThisShare.Item(oAuth.IdentityReference.Value & "$AllowNI") = sbCurrentAccount.ToString
                                            sbCurrentAccount = Nothing
                                            sCurrentAccount = Nothing
                                        End If
                                    End If

                                    ' The FOLDER side of the explicit well-known allow, again
                                    ' guarded by its own IsPermissionAppllicable call.
                                    If IsPermissionAppllicable(oAuth) Then
                                        If Not htAccSIDWithWellKnownAllowAceForThisShareFOLDER.ContainsKey(oAuth.IdentityReference.Value & "$AllowNI") Then
                                            htAccSIDWithWellKnownAllowAceForThisShareFOLDER.Add(oAuth.IdentityReference.Value & "$AllowNI", sSpecific)
                                        Else
                                            Dim sCurrentAccount As String = String.Empty
                                            Dim sbCurrentAccount As New Text.StringBuilder
                                            htAccSIDWithWellKnownAllowAceForThisShareFOLDER.TryGetValue(oAuth.IdentityReference.Value & "$AllowNI", sCurrentAccount)
                                            sbCurrentAccount.Append(sSpecific).Append(sCurrentAccount)
                                            htAccSIDWithWellKnownAllowAceForThisShareFOLDER.Item(oAuth.IdentityReference.Value & "$AllowNI") = sbCurrentAccount.ToString
                                            sbCurrentAccount = Nothing
                                            sCurrentAccount = Nothing
                                        End If
                                    End If
                                End If
                        End Select

                    ' Deny entries go into the same dictionaries as allow entries; only the key
                    ' suffix, DENY or "$DenyNI", tells them apart. The branches below mirror the
                    ' allow side exactly.
                    Case AccessControlType.Deny

                        ' The Deny branch tests the same three sType groups. An entry with any
                        ' other sType is skipped here too and leaves no trace in any dictionary.
                        Select Case sType
                            Case "Alias", "Group" 'If Local Group or Global Group
                                ' A group that appears only in deny entries is still added to the
                                ' group set. So the set reflects every categorized group entry,
                                ' not only the allowed ones.
                                If Not htGroupSIDinThisACEofthisShare.ContainsKey(oAuth.IdentityReference.Value) Then
                                    htGroupSIDinThisACEofthisShare.Add(oAuth.IdentityReference.Value, oAuth.IdentityReference.Value)
                                End If
                                If oAuth.IsInherited Then
                                    ' Inherited group deny: key S & DENY. A group with one
                                    ' inherited allow and one inherited deny entry holds S & ALLOW
                                    ' and S & DENY in the plain group dictionary as two separate
                                    ' values.
                                    If Not htAccSIDWithBasicAllowAceForThisShare.ContainsKey(oAuth.IdentityReference.Value & DENY) Then
                                        htAccSIDWithBasicAllowAceForThisShare.Add(oAuth.IdentityReference.Value & DENY, sBasicPermission)
                                    Else
                                        Dim sCurrentAccount As String = String.Empty
                                        Dim sbCurrentAccount As New Text.StringBuilder
                                        htAccSIDWithBasicAllowAceForThisShare.TryGetValue(oAuth.IdentityReference.Value & DENY, sCurrentAccount)
                                        sbCurrentAccount.Append(sBasicPermission).Append(sCurrentAccount)
                                        htAccSIDWithBasicAllowAceForThisShare.Item(oAuth.IdentityReference.Value & DENY) = sbCurrentAccount.ToString
                                        sbCurrentAccount = Nothing
                                        sCurrentAccount = Nothing
                                    End If

                                    ' The deny specific text goes to the group FOLDER dictionary
                                    ' under the same S & DENY key.
                                    If Not htAccSIDWithBasicAllowAceForThisShareFOLDER.ContainsKey(oAuth.IdentityReference.Value & DENY) Then
                                        htAccSIDWithBasicAllowAceForThisShareFOLDER.Add(oAuth.IdentityReference.Value & DENY, sSpecific)
                                    Else
                                        Dim sCurrentAccount As String = String.Empty
                                        Dim sbCurrentAccount As New Text.StringBuilder
                                        htAccSIDWithBasicAllowAceForThisShareFOLDER.TryGetValue(oAuth.IdentityReference.Value & DENY, sCurrentAccount)
                                        sbCurrentAccount.Append(sSpecific).Append(sCurrentAccount)
                                        htAccSIDWithBasicAllowAceForThisShareFOLDER.Item(oAuth.IdentityReference.Value & DENY) = sbCurrentAccount.ToString
                                        sbCurrentAccount = Nothing
                                        sCurrentAccount = Nothing
                                    End If

                                Else
                                    ' Explicit group deny: key S & "$DenyNI". Repeated explicit
                                    ' deny entries for one group merge new-then-old, as allow
                                    ' entries do.
                                    If Not htAccSIDWithBasicAllowAceForThisShare.ContainsKey(oAuth.IdentityReference.Value & "$DenyNI") Then
                                        htAccSIDWithBasicAllowAceForThisShare.Add(oAuth.IdentityReference.Value & "$DenyNI", sBasicPermission)
                                    Else
                                        Dim sCurrentAccount As String = String.Empty
                                        Dim sbCurrentAccount As New Text.StringBuilder
                                        htAccSIDWithBasicAllowAceForThisShare.TryGetValue(oAuth.IdentityReference.Value & "$DenyNI", sCurrentAccount)
                                        sbCurrentAccount.Append(sBasicPermission).Append(sCurrentAccount)
                                        htAccSIDWithBasicAllowAceForThisShare.Item(oAuth.IdentityReference.Value & "$DenyNI") = sbCurrentAccount.ToString
                                        sbCurrentAccount = Nothing
                                        sCurrentAccount = Nothing
                                    End If

                                    ' FOLDER counterpart of the explicit group deny, with the same
                                    ' key as the plain entry.
                                    If Not htAccSIDWithBasicAllowAceForThisShareFOLDER.ContainsKey(oAuth.IdentityReference.Value & "$DenyNI") Then
                                        htAccSIDWithBasicAllowAceForThisShareFOLDER.Add(oAuth.IdentityReference.Value & "$DenyNI", sSpecific)
                                    Else
                                        Dim sCurrentAccount As String = String.Empty
                                        Dim sbCurrentAccount As New Text.StringBuilder
                                        htAccSIDWithBasicAllowAceForThisShareFOLDER.TryGetValue(oAuth.IdentityReference.Value & "$DenyNI", sCurrentAccount)
                                        sbCurrentAccount.Append(sSpecific).Append(sCurrentAccount)
                                        htAccSIDWithBasicAllowAceForThisShareFOLDER.Item(oAuth.IdentityReference.Value & "$DenyNI") = sbCurrentAccount.ToString
                                        sbCurrentAccount = Nothing
                                        sCurrentAccount = Nothing
                                    End If
                                End If
                            ' User deny mirrors user allow, with DENY and "$DenyNI" as the
                            ' suffixes.
                            Case "User" 'If Local User or Global User
                                If Not htUserSIDinThisACEofthisShare.ContainsKey(oAuth.IdentityReference.Value) Then
                                    htUserSIDinThisACEofthisShare.Add(oAuth.IdentityReference.Value, oAuth.IdentityReference.Value)
                                End If
                                If oAuth.IsInherited Then
                                    ' Inherited user deny: key U & DENY in the plain ...Special...
                                    ' dictionary. It sits beside any U & ALLOW key rather than
                                    ' replacing it.
                                    If Not htAccSIDWithSpecialAllowAceForThisShare.ContainsKey(oAuth.IdentityReference.Value & DENY) Then
                                        htAccSIDWithSpecialAllowAceForThisShare.Add(oAuth.IdentityReference.Value & DENY, sBasicPermission)
                                    Else
                                        Dim sCurrentAccount As String = String.Empty
                                        Dim sbCurrentAccount As New Text.StringBuilder
                                        htAccSIDWithSpecialAllowAceForThisShare.TryGetValue(oAuth.IdentityReference.Value & DENY, sCurrentAccount)
                                        sbCurrentAccount.Append(sBasicPermission).Append(sCurrentAccount)
                                        htAccSIDWithSpecialAllowAceForThisShare.Item(oAuth.IdentityReference.Value & DENY) = sbCurrentAccount.ToString
                                        sbCurrentAccount = Nothing
                                        sCurrentAccount = Nothing
                                    End If

                                    If Not htAccSIDWithSpecialAllowAceForThisShareFOLDER.ContainsKey(oAuth.IdentityReference.Value & DENY) Then
                                        htAccSIDWithSpecialAllowAceForThisShareFOLDER.Add(oAuth.IdentityReference.Value & DENY, sSpecific)
                                    Else
                                        Dim sCurrentAccount As String = String.Empty
                                        Dim sbCurrentAccount As New Text.StringBuilder
                                        htAccSIDWithSpecialAllowAceForThisShareFOLDER.TryGetValue(oAuth.IdentityReference.Value & DENY, sCurrentAccount)
                                        sbCurrentAccount.Append(sSpecific).Append(sCurrentAccount)
                                        htAccSIDWithSpecialAllowAceForThisShareFOLDER.Item(oAuth.IdentityReference.Value & DENY) = sbCurrentAccount.ToString
                                        sbCurrentAccount = Nothing
                                        sCurrentAccount = Nothing
                                    End If

                                Else
                                    ' Explicit user deny: key U & "$DenyNI". One user can thus
                                    ' hold all four suffixes in each ...Special... dictionary.
                                    If Not htAccSIDWithSpecialAllowAceForThisShare.ContainsKey(oAuth.IdentityReference.Value & "$DenyNI") Then
                                        htAccSIDWithSpecialAllowAceForThisShare.Add(oAuth.IdentityReference.Value & "$DenyNI", sBasicPermission)
                                    Else
                                        Dim sCurrentAccount As String = String.Empty
                                        Dim sbCurrentAccount As New Text.StringBuilder
                                        htAccSIDWithSpecialAllowAceForThisShare.TryGetValue(oAuth.IdentityReference.Value & "$DenyNI", sCurrentAccount)
                                        sbCurrentAccount.Append(sBasicPermission).Append(sCurrentAccount)
                                        htAccSIDWithSpecialAllowAceForThisShare.Item(oAuth.IdentityReference.Value & "$DenyNI") = sbCurrentAccount.ToString
                                        sbCurrentAccount = Nothing
                                        sCurrentAccount = Nothing
                                    End If

                                    ' Specific text for an explicit user deny, under the same U &
                                    ' "$DenyNI" key.
                                    If Not htAccSIDWithSpecialAllowAceForThisShareFOLDER.ContainsKey(oAuth.IdentityReference.Value & "$DenyNI") Then
                                        htAccSIDWithSpecialAllowAceForThisShareFOLDER.Add(oAuth.IdentityReference.Value & "$DenyNI", sSpecific)
                                    Else
                                        Dim sCurrentAccount As String = String.Empty
                                        Dim sbCurrentAccount As New Text.StringBuilder
                                        htAccSIDWithSpecialAllowAceForThisShareFOLDER.TryGetValue(oAuth.IdentityReference.Value & "$DenyNI", sCurrentAccount)
                                        sbCurrentAccount.Append(sSpecific).Append(sCurrentAccount)
                                        htAccSIDWithSpecialAllowAceForThisShareFOLDER.Item(oAuth.IdentityReference.Value & "$DenyNI") = sbCurrentAccount.ToString
                                        sbCurrentAccount = Nothing
                                        sCurrentAccount = Nothing
                                    End If
                                End If
                            ' Well-known deny entries follow the well-known allow layout: set
                            ' entry first, then applicability-guarded text.
                            Case "Well Known Sid" 'If Well-Known-SID
                                If Not htWellKnownSIDinThisACEofthisShare.ContainsKey(oAuth.IdentityReference.Value) Then
                                    htWellKnownSIDinThisACEofthisShare.Add(oAuth.IdentityReference.Value, oAuth.IdentityReference.Value)
                                End If
                                If oAuth.IsInherited Then
                                    ' An inherited well-known deny is stored only if
                                    ' IsPermissionAppllicable accepts it. A rejected entry leaves
                                    ' no DENY key, while its SID stays in the well-known set.
                                    If IsPermissionAppllicable(oAuth) Then
                                        If Not htAccSIDWithWellKnownAllowAceForThisShare.ContainsKey(oAuth.IdentityReference.Value & DENY) Then
                                            htAccSIDWithWellKnownAllowAceForThisShare.Add(oAuth.IdentityReference.Value & DENY, sBasicPermission)
                                        Else
                                            Dim sCurrentAccount As String = String.Empty
                                            Dim sbCurrentAccount As New Text.StringBuilder
                                            htAccSIDWithWellKnownAllowAceForThisShare.TryGetValue(oAuth.IdentityReference.Value & DENY, sCurrentAccount)
                                            sbCurrentAccount.Append(sBasicPermission).Append(sCurrentAccount)
                                            htAccSIDWithWellKnownAllowAceForThisShare.Item(oAuth.IdentityReference.Value & DENY) = sbCurrentAccount.ToString
                                            sbCurrentAccount = Nothing
                                            sCurrentAccount = Nothing
                                        End If
                                    End If

                                    If IsPermissionAppllicable(oAuth) Then
                                        If Not htAccSIDWithWellKnownAllowAceForThisShareFOLDER.ContainsKey(oAuth.IdentityReference.Value & DENY) Then
                                            htAccSIDWithWellKnownAllowAceForThisShareFOLDER.Add(oAuth.IdentityReference.Value & DENY, sSpecific)
                                        Else
                                            Dim sCurrentAccount As String = String.Empty
                                            Dim sbCurrentAccount As New Text.StringBuilder
                                            htAccSIDWithWellKnownAllowAceForThisShareFOLDER.TryGetValue(oAuth.IdentityReference.Value & DENY, sCurrentAccount)
                                            sbCurrentAccount.Append(sSpecific).Append(sCurrentAccount)
                                            htAccSIDWithWellKnownAllowAceForThisShareFOLDER.Item(oAuth.IdentityReference.Value & DENY) = sbCurrentAccount.ToString
                                            sbCurrentAccount = Nothing
                                            sCurrentAccount = Nothing
                                        End If
                                    End If
                                Else
                                    ' Explicit well-known deny: key SID & "$DenyNI", again only
                                    ' for accepted entries.
                                    If IsPermissionAppllicable(oAuth) Then
                                        If Not htAccSIDWithWellKnownAllowAceForThisShare.ContainsKey(oAuth.IdentityReference.Value & "$DenyNI") Then
                                            htAccSIDWithWellKnownAllowAceForThisShare.Add(oAuth.IdentityReference.Value & "$DenyNI", sBasicPermission)
                                        Else
                                            Dim sCurrentAccount As String = String.Empty
                                            Dim sbCurrentAccount As New Text.StringBuilder
                                            htAccSIDWithWellKnownAllowAceForThisShare.TryGetValue(oAuth.IdentityReference.Value & "$DenyNI", sCurrentAccount)
                                            sbCurrentAccount.Append(sBasicPermission).Append(sCurrentAccount)
                                            htAccSIDWithWellKnownAllowAceForThisShare.Item(oAuth.IdentityReference.Value & "$DenyNI") = sbCurrentAccount.ToString
                                            sbCurrentAccount = Nothing
                                            sCurrentAccount = Nothing
                                        End If
                                    End If

                                    ' The FOLDER side of the explicit well-known deny, guarded by
                                    ' its own check.
                                    If IsPermissionAppllicable(oAuth) Then
                                        If Not htAccSIDWithWellKnownAllowAceForThisShareFOLDER.ContainsKey(oAuth.IdentityReference.Value & "$DenyNI") Then
                                            htAccSIDWithWellKnownAllowAceForThisShareFOLDER.Add(oAuth.IdentityReference.Value & "$DenyNI", sSpecific)
                                        Else
                                            Dim sCurrentAccount As String = String.Empty
                                            Dim sbCurrentAccount As New Text.StringBuilder
                                            htAccSIDWithWellKnownAllowAceForThisShareFOLDER.TryGetValue(oAuth.IdentityReference.Value & "$DenyNI", sCurrentAccount)
                                            sbCurrentAccount.Append(sSpecific).Append(sCurrentAccount)
                                            htAccSIDWithWellKnownAllowAceForThisShareFOLDER.Item(oAuth.IdentityReference.Value & "$DenyNI") = sbCurrentAccount.ToString
                                            sbCurrentAccount = Nothing
                                            sCurrentAccount = Nothing
                                        End If
                                    End If
                                End If
                        End Select
                End Select
            Next

            ' ACLinSIDDict must already hold a dictionary when this runs. If it is Nothing,
            ' reading Count raises, the Catch below logs it, and no folder rows are built for this
            ' path. A non-empty dictionary sends the nine collections to GlobalVariableAssigner
            ' and an empty one sends them to FolderGlobalVariableAssigner. Both get exactly the
            ' same arguments, ending with TYPE_FOLDER.
            If ACLinSIDDict.Count > 0 Then
                ' Arguments are matched by position. For each of users, groups and well-known SIDs
                ' come the account set, then the plain dictionary, then its FOLDER twin. After
                ' those come the two ByRef strings, FolderPath, the ServerName parameter (not
                ' sServerName), Replace and TYPE_FOLDER. Swapping two dictionaries of the same
                ' type here would still compile.
                Call GlobalVariableAssigner(htUserSIDinThisACEofthisShare, htAccSIDWithSpecialAllowAceForThisShare, htAccSIDWithSpecialAllowAceForThisShareFOLDER _
                                   , htGroupSIDinThisACEofthisShare, htAccSIDWithBasicAllowAceForThisShare, htAccSIDWithBasicAllowAceForThisShareFOLDER _
                                   , htWellKnownSIDinThisACEofthisShare, htAccSIDWithWellKnownAllowAceForThisShare, htAccSIDWithWellKnownAllowAceForThisShareFOLDER _
                                   , AllowUserBasicSB, AllowUserSpecialSB, FolderPath, ServerName, Replace, TYPE_FOLDER)
            Else
                ' Receives the same fifteen arguments in the same order. Only the callee differs,
                ' and it is chosen by ACLinSIDDict.Count alone.
                Call FolderGlobalVariableAssigner(htUserSIDinThisACEofthisShare, htAccSIDWithSpecialAllowAceForThisShare, htAccSIDWithSpecialAllowAceForThisShareFOLDER _
                                   , htGroupSIDinThisACEofthisShare, htAccSIDWithBasicAllowAceForThisShare, htAccSIDWithBasicAllowAceForThisShareFOLDER _
                                   , htWellKnownSIDinThisACEofthisShare, htAccSIDWithWellKnownAllowAceForThisShare, htAccSIDWithWellKnownAllowAceForThisShareFOLDER _
                                   , AllowUserBasicSB, AllowUserSpecialSB, FolderPath, ServerName, Replace, TYPE_FOLDER)
            End If


        Catch ex As Exception
            ' Any failure is logged through the Err object and swallowed, including
            ' GetAccessControl on a missing or unreadable path. The caller never sees an
            ' exception. If the failure comes before the assigner call, neither assigner runs and
            ' the ByRef strings stay as they were passed in.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SeperateBasicandSpecialPermFromAceListForFolder")
        Finally
            ' These assignments only drop local references; they do not touch the ByRef parameters
            ' or ACLinSIDDict.
            htAccSIDWithWellKnownAllowAceForThisShare = Nothing
            ' The Finally runs after success and after the Catch alike, so these assignments
            ' happen on every call that gets past the declarations.
            htWellKnownSIDinThisACEofthisShare = Nothing
            htAccSIDWithSpecialAllowAceForThisShare = Nothing
            htUserSIDinThisACEofthisShare = Nothing
            htAccSIDWithBasicAllowAceForThisShare = Nothing
            htGroupSIDinThisACEofthisShare = Nothing
            ' DirSecurity may still be Nothing here if GetDirectorySecurity raised; assigning
            ' Nothing again has no effect in that case.
            DirSecurity = Nothing
            oAuthorizationRuleCollection = Nothing
            sType = Nothing
            sAccount = Nothing
            sServerName = Nothing
            sBasicPermission = Nothing
            sSpecificPermission = Nothing
            sDomainName = Nothing
        End Try
    End Sub
#End If

#End Region

End Class
