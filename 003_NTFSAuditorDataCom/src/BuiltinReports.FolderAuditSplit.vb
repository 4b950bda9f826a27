' Reads a folder's audit rules (its SACL), both explicit and inherited, and sorts every rule into
' dictionaries grouped by account type, then hands them to one of two report routines. For each
' rule the SID is translated to an account type, and its rights mask becomes two strings: a
' basic-rights string and a rights list used for searching. Both strings are stored under a key
' made of the SID string plus a suffix that encodes the audit outcome and whether the rule is
' inherited. Users, groups or aliases, and well-known SIDs each get a name set plus a pair of
' string dictionaries that share their keys. Once every rule is sorted, the count of
' dctSelectedAccounts decides which routine receives all nine dictionaries. The class-level
' AssignedServerName is overwritten for each folder before its security is read.
Imports System.Text
Imports NTFSAuditorCommon
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.IO

' Namespace : NTFSAuditorDataCom
' Class : BuiltinReports
' Purpose : Contains code for builtin Reports
Partial Public Class BuiltinReports

#Region "Declarations"

    Private _ALLChangeRecord As Dictionary(Of String, List(Of String))
#End Region

#Region " Functions "

    ' Function Name     : SeperateBasicandSpecialPermFromAceListForFolder
    ' Input(s)          : ByRef strShareName, ByRef strFolderName, ByRef strFolderPath, ByRef strServerName, ByRef strOwnerName
    ' Output            : None
    ' Functionality     : Get the Folder Audit Rules
    '                           Seperate them by account type and audit type
    '                           Keep inherited and not inherited rules apart
    Private Sub SeperateBasicandSpecialPermFromAceListForFolder(ByRef strShareName As String, ByRef strFolderName As String, ByRef strFolderPath As String, ByRef strServerName As String, ByRef strOwnerName As String)

        ' Filled from a request made with AccessControlSections.Audit, so only the audit (SACL)
        ' part of the folder's descriptor is asked for; owner and access rules are not requested
        ' here.
        Dim objDirSec As DirectorySecurity = Nothing

        ' Holds the folder's audit rules; the loop below casts each element to
        ' FileSystemAuditRule, which is the rule type a DirectorySecurity produces.
        Dim objACL As AuthorizationRuleCollection = Nothing

        'Variable Used to Store the account type of the Principle
        Dim DomainName As String = String.Empty

        ' Variable to store the principle name
        Dim PrincipleName As String = String.Empty

        ' Folder server name.
        Dim FldrserverName As String = String.Empty

        ' Variable used for storing the base & special permissions.
        Dim FldrbasicPermString As String = String.Empty

        'To Store Temperorary Permission
        Dim TempFldrPermString As String = String.Empty

        Dim FldrBasePermTypeString As String = String.Empty

        Dim FldrSpecialPerTypeString As String = String.Empty

        'Dictionaries to store the user permissions
        Dim fldrserverfilebase As New Dictionary(Of String, String)()

        'Dictionaries to store the group permissions
        Dim fldrSpecialbasedict As New Dictionary(Of String, String)()

        'Dictionaries to store the well known sid permissions
        Dim fldrinheritedPermissionsdict As New Dictionary(Of String, String)()

        'Dict to store the User Names
        Dim FldrUserDict As New Dictionary(Of String, String)

        'Dict to store the Group Names
        Dim FldrGroupDict As New Dictionary(Of String, String)

        'Dict to store the Well Known Sid Names
        Dim FldrWellKnownSidDict As New Dictionary(Of String, String)

        ' Second dictionary of each pair, keyed exactly like its partner: fldrserverpermissionFile
        ' pairs with fldrserverfilebase for users, fldrSpecialPermissionDict with
        ' fldrSpecialbasedict for groups and aliases, and FolderTempInheritedPermission with
        ' fldrinheritedPermissionsdict for well-known SIDs. Every write to a partner below is
        ' followed by a write under the same key here.
        Dim fldrserverpermissionFile As New Dictionary(Of String, String)()
        Dim fldrSpecialPermissionDict As New Dictionary(Of String, String)()
        ' Despite its name, this dictionary receives explicit well-known SID rules too, under the
        ' "NI" suffixes, not only inherited ones.
        Dim FolderTempInheritedPermission As New Dictionary(Of String, String)()

        ' Any exception from here on, such as a failed path split, security read or SID
        ' translation, jumps to the Catch. Both report calls sit at the end of this block, so a
        ' failure part-way through means this folder sends nothing at all, not even the rules
        ' already sorted.
        Try

            'set default values
            FldrserverName = GetServerNameFromUNCPath(strFolderPath)
            ' AssignedServerName is class-level state, so it is overwritten once per folder
            ' processed, with the server taken from the folder's UNC path.
            AssignedServerName = FldrserverName
            objDirSec = NetworkHost.GetDirectorySecurity(strFolderPath, AccessControlSections.Audit)

            'Get Folder Audit Rules including Inherited
            objACL = objDirSec.GetAuditRules(True, True, GetType(SecurityIdentifier))

            ' Rules are visited in the collection's order. Because repeated keys prepend, a later
            ' rule's text ends up in front of an earlier one's in the stored value.
            For Each objAr As FileSystemAuditRule In objACL
                'find server name
                Call TranslateAccountSid(CType(objAr.IdentityReference, SecurityIdentifier), FldrserverName, PrincipleName, DomainName)

                ' Declared inside the loop so every rule starts with an empty string before it is
                ' passed as the third argument to InterpretAccessMaskBasicRights.
                Dim FldrPermString As String = String.Empty

                'get permission string for the permission enum mentioned.
                FldrbasicPermString = InterpretAccessMaskBasicRights(objAr.FileSystemRights, False, FldrPermString)

                ' Computed from the same FileSystemRights mask. The next lines make this the value
                ' that goes into the second dictionary of each pair.
                TempFldrPermString = InterpretAccesMaskEffectiveRightsSearch(objAr.FileSystemRights)

                FldrBasePermTypeString = FldrbasicPermString
                ' From here FldrPermString holds the "#"-list of rights (as the permission split SeperateBasicandSpecialPermFromFileAccessRules
                ' keeps), which goes into the second dictionary of each pair. FldrbasicPermString goes into
                ' the first.
                FldrPermString = TempFldrPermString

                ' The flags are compared for exact equality, giving three branches: Success alone,
                ' Failure alone, or both bits together. AuditFlags.None (0) matches none of them
                ' and the rule is skipped. Example: a rule auditing both outcomes has Success (1)
                ' Or Failure (2) = 3, so it lands only in the third branch under the ALL or
                ' "$ALLNI" suffix, never under the success or failure keys.
                If objAr.AuditFlags = Security.AccessControl.AuditFlags.Success Then
                    ' Alias (a local group) and Group share one branch, so both kinds of group
                    ' fill the same name set and the same dictionary pair.
                    If DomainName = "Alias" Or DomainName = "Group" Then

                        ' The name dictionaries map a SID string to itself and act as sets. The
                        ' ContainsKey guard stops Add from throwing when one account has several
                        ' audit rules on this folder.
                        If Not FldrGroupDict.ContainsKey(objAr.IdentityReference.Value) Then
                            FldrGroupDict.Add(objAr.IdentityReference.Value, objAr.IdentityReference.Value)
                        End If

                        ' Inherited rules take the SUCCESS constant as their suffix and explicit
                        ' ones take the literal "$SuccessNI". The same SID can therefore hold an
                        ' inherited entry and an explicit entry side by side without them merging.
                        If objAr.IsInherited Then
                            ' The key is the SID string with the suffix appended. The first rule
                            ' for a key is added as is; later rules with the same key are merged
                            ' into the stored value in the Else part.
                            If Not fldrSpecialbasedict.ContainsKey(objAr.IdentityReference.Value + SUCCESS) Then
                                fldrSpecialbasedict.Add(objAr.IdentityReference.Value + SUCCESS, FldrbasicPermString)
                            Else
                                ' On a repeated key, the new rule's string is written in front of
                                ' the stored one with nothing added between them. Example: a group
                                ' has two inherited success rules whose basic strings come out as
                                ' "A" and then "B"; the stored value is "A" after the first and
                                ' "BA" after the second. Any separator between merged rules must
                                ' already be part of the strings themselves.
                                Dim FldrTempstr As String = String.Empty
                                Dim TempFldrString As New StringBuilder
                                fldrSpecialbasedict.TryGetValue(objAr.IdentityReference.Value + SUCCESS, FldrTempstr)
                                TempFldrString.Append(FldrbasicPermString).Append(FldrTempstr)
                                fldrSpecialbasedict(objAr.IdentityReference.Value + SUCCESS) = TempFldrString.ToString()
                                ' Clearing these only drops local references; the dictionary
                                ' already holds the newly built string.
                                TempFldrString = Nothing
                                FldrTempstr = Nothing
                            End If

                            ' Written under the same key as in fldrSpecialbasedict, so the two
                            ' group dictionaries always hold the same set of keys.
                            If Not fldrSpecialPermissionDict.ContainsKey(objAr.IdentityReference.Value + SUCCESS) Then
                                fldrSpecialPermissionDict.Add(objAr.IdentityReference.Value + SUCCESS, FldrPermString)
                            Else
                                Dim FldrTempstr As String = String.Empty
                                Dim TempFldrString As New StringBuilder
                                fldrSpecialPermissionDict.TryGetValue(objAr.IdentityReference.Value + SUCCESS, FldrTempstr)
                                TempFldrString.Append(FldrPermString).Append(FldrTempstr)
                                fldrSpecialPermissionDict(objAr.IdentityReference.Value + SUCCESS) = TempFldrString.ToString()
                                TempFldrString = Nothing
                                FldrTempstr = Nothing
                            End If
                        Else
                            ' Explicit (non-inherited) group rules, merged by the same prepend
                            ' rule as the inherited ones but kept under their own key.
                            If Not fldrSpecialbasedict.ContainsKey(objAr.IdentityReference.Value + "$SuccessNI") Then
                                fldrSpecialbasedict.Add(objAr.IdentityReference.Value + "$SuccessNI", FldrbasicPermString)
                            Else
                                Dim FldrTempstr As String = String.Empty
                                Dim TempFldrString As New StringBuilder
                                fldrSpecialbasedict.TryGetValue(objAr.IdentityReference.Value + "$SuccessNI", FldrTempstr)
                                TempFldrString.Append(FldrbasicPermString).Append(FldrTempstr)
                                fldrSpecialbasedict(objAr.IdentityReference.Value + "$SuccessNI") = TempFldrString.ToString()
                                TempFldrString = Nothing
                                FldrTempstr = Nothing
                            End If

                            ' Paired write for the explicit group entry, which keeps the key sets
                            ' of the two group dictionaries in step.
                            If Not fldrSpecialPermissionDict.ContainsKey(objAr.IdentityReference.Value + "$SuccessNI") Then
                                fldrSpecialPermissionDict.Add(objAr.IdentityReference.Value + "$SuccessNI", FldrPermString)
                            Else
                                Dim FldrTempstr As String = String.Empty
                                Dim TempFldrString As New StringBuilder
                                fldrSpecialPermissionDict.TryGetValue(objAr.IdentityReference.Value + "$SuccessNI", FldrTempstr)
                                TempFldrString.Append(FldrPermString).Append(FldrTempstr)
                                fldrSpecialPermissionDict(objAr.IdentityReference.Value + "$SuccessNI") = TempFldrString.ToString()
                                TempFldrString = Nothing
                                FldrTempstr = Nothing
                            End If
                        End If

                        ' User 
                    ElseIf DomainName = "User" Then

                        ' Users get their own name set and the fldrserverfilebase /
                        ' fldrserverpermissionFile pair, with the same key scheme and merge rule
                        ' as groups.
                        If Not FldrUserDict.ContainsKey(objAr.IdentityReference.Value) Then
                            FldrUserDict.Add(objAr.IdentityReference.Value, objAr.IdentityReference.Value)
                        End If

                        ' Each user SID can carry up to six key variants across the three
                        ' branches: SUCCESS, "$SuccessNI", FAILURE, "$FailureNI", ALL and
                        ' "$ALLNI".
                        If objAr.IsInherited Then
                            If Not fldrserverfilebase.ContainsKey(objAr.IdentityReference.Value + SUCCESS) Then
                                fldrserverfilebase.Add(objAr.IdentityReference.Value + SUCCESS, FldrbasicPermString)
                            Else
                                Dim FldrTempstr As String = String.Empty
                                Dim TempFldrString As New StringBuilder
                                fldrserverfilebase.TryGetValue(objAr.IdentityReference.Value + SUCCESS, FldrTempstr)
                                TempFldrString.Append(FldrbasicPermString).Append(FldrTempstr)
                                fldrserverfilebase(objAr.IdentityReference.Value + SUCCESS) = TempFldrString.ToString()
                                TempFldrString = Nothing
                                FldrTempstr = Nothing
                            End If

                            ' Paired write for inherited user rules. Unlike well-known SIDs, user
                            ' rules are stored without any applicability test.
                            If Not fldrserverpermissionFile.ContainsKey(objAr.IdentityReference.Value + SUCCESS) Then
                                fldrserverpermissionFile.Add(objAr.IdentityReference.Value + SUCCESS, FldrPermString)
                            Else
                                Dim FldrTempstr As String = String.Empty
                                Dim TempFldrString As New StringBuilder
                                fldrserverpermissionFile.TryGetValue(objAr.IdentityReference.Value + SUCCESS, FldrTempstr)
                                TempFldrString.Append(FldrPermString).Append(FldrTempstr)
                                fldrserverpermissionFile(objAr.IdentityReference.Value + SUCCESS) = TempFldrString.ToString()
                                TempFldrString = Nothing
                                FldrTempstr = Nothing
                            End If
                        Else
                            ' Explicit user success rules. Repeats prepend the newer basic string
                            ' exactly as in the inherited case.
                            If Not fldrserverfilebase.ContainsKey(objAr.IdentityReference.Value + "$SuccessNI") Then
                                fldrserverfilebase.Add(objAr.IdentityReference.Value + "$SuccessNI", FldrbasicPermString)
                            Else
                                Dim FldrTempstr As String = String.Empty
                                Dim TempFldrString As New StringBuilder
                                fldrserverfilebase.TryGetValue(objAr.IdentityReference.Value + "$SuccessNI", FldrTempstr)
                                TempFldrString.Append(FldrbasicPermString).Append(FldrTempstr)
                                fldrserverfilebase(objAr.IdentityReference.Value + "$SuccessNI") = TempFldrString.ToString()
                                TempFldrString = Nothing
                                FldrTempstr = Nothing
                            End If

                            ' Paired write for explicit user success rules, under the same
                            ' "$SuccessNI" key.
                            If Not fldrserverpermissionFile.ContainsKey(objAr.IdentityReference.Value + "$SuccessNI") Then
                                fldrserverpermissionFile.Add(objAr.IdentityReference.Value + "$SuccessNI", FldrPermString)
                            Else
                                Dim FldrTempstr As String = String.Empty
                                Dim TempFldrString As New StringBuilder
                                fldrserverpermissionFile.TryGetValue(objAr.IdentityReference.Value + "$SuccessNI", FldrTempstr)
                                TempFldrString.Append(FldrPermString).Append(FldrTempstr)
                                fldrserverpermissionFile(objAr.IdentityReference.Value + "$SuccessNI") = TempFldrString.ToString()
                                TempFldrString = Nothing
                                FldrTempstr = Nothing
                            End If
                        End If

                        'for well known sid  
                    ElseIf DomainName = "Well Known Sid" Then

                        ' The SID joins the well-known name set before any applicability test. A
                        ' SID whose rules all fail IsPermissionAppllicableAudit therefore still
                        ' appears in FldrWellKnownSidDict, yet has no entry in either of its
                        ' string dictionaries.
                        If Not FldrWellKnownSidDict.ContainsKey(objAr.IdentityReference.Value) Then
                            FldrWellKnownSidDict.Add(objAr.IdentityReference.Value, objAr.IdentityReference.Value)
                        End If

                        If objAr.IsInherited Then
                            ' Only well-known SIDs are filtered through
                            ' IsPermissionAppllicableAudit. The rule that is skipped here is the
                            ' same rule passed to the second test below, which keeps the two
                            ' well-known dictionaries paired.
                            If IsPermissionAppllicableAudit(objAr) Then
                                If Not fldrinheritedPermissionsdict.ContainsKey(objAr.IdentityReference.Value + SUCCESS) Then
                                    fldrinheritedPermissionsdict.Add(objAr.IdentityReference.Value + SUCCESS, FldrbasicPermString)
                                Else
                                    Dim FldrTempstr As String = String.Empty
                                    Dim TempFldrString As New StringBuilder
                                    fldrinheritedPermissionsdict.TryGetValue(objAr.IdentityReference.Value + SUCCESS, FldrTempstr)
                                    TempFldrString.Append(FldrbasicPermString).Append(FldrTempstr)
                                    fldrinheritedPermissionsdict(objAr.IdentityReference.Value + SUCCESS) = TempFldrString.ToString()
                                    TempFldrString = Nothing
                                    FldrTempstr = Nothing
                                End If
                            End If
                            ' Same test on the same rule object as just above, so this dictionary
                            ' gains the key exactly when fldrinheritedPermissionsdict did.
                            If IsPermissionAppllicableAudit(objAr) Then
                                If Not FolderTempInheritedPermission.ContainsKey(objAr.IdentityReference.Value + SUCCESS) Then
                                    FolderTempInheritedPermission.Add(objAr.IdentityReference.Value + SUCCESS, FldrPermString)
                                Else
                                    Dim FldrTempstr As String = String.Empty
                                    Dim TempFldrString As New StringBuilder
                                    FolderTempInheritedPermission.TryGetValue(objAr.IdentityReference.Value + SUCCESS, FldrTempstr)
                                    TempFldrString.Append(FldrPermString).Append(FldrTempstr)
                                    FolderTempInheritedPermission(objAr.IdentityReference.Value + SUCCESS) = TempFldrString.ToString()
                                    TempFldrString = Nothing
                                    FldrTempstr = Nothing
                                End If
                            End If
                        Else
                            ' Explicit well-known SID rules are stored in
                            ' fldrinheritedPermissionsdict as well, under "$SuccessNI"; the word
                            ' "inherited" in its name does not limit it to inherited rules.
                            If IsPermissionAppllicableAudit(objAr) Then
                                If Not fldrinheritedPermissionsdict.ContainsKey(objAr.IdentityReference.Value + "$SuccessNI") Then
                                    fldrinheritedPermissionsdict.Add(objAr.IdentityReference.Value + "$SuccessNI", FldrbasicPermString)
                                Else
                                    Dim FldrTempstr As String = String.Empty
                                    Dim TempFldrString As New StringBuilder
                                    fldrinheritedPermissionsdict.TryGetValue(objAr.IdentityReference.Value + "$SuccessNI", FldrTempstr)
                                    TempFldrString.Append(FldrbasicPermString).Append(FldrTempstr)
                                    fldrinheritedPermissionsdict(objAr.IdentityReference.Value + "$SuccessNI") = TempFldrString.ToString()
                                    TempFldrString = Nothing
                                    FldrTempstr = Nothing
                                End If
                            End If

                            ' Paired write for explicit well-known success rules, under the same
                            ' filter and key as the line above.
                            If IsPermissionAppllicableAudit(objAr) Then
                                If Not FolderTempInheritedPermission.ContainsKey(objAr.IdentityReference.Value + "$SuccessNI") Then
                                    FolderTempInheritedPermission.Add(objAr.IdentityReference.Value + "$SuccessNI", FldrPermString)
                                Else
                                    Dim FldrTempstr As String = String.Empty
                                    Dim TempFldrString As New StringBuilder
                                    FolderTempInheritedPermission.TryGetValue(objAr.IdentityReference.Value + "$SuccessNI", FldrTempstr)
                                    TempFldrString.Append(FldrPermString).Append(FldrTempstr)
                                    FolderTempInheritedPermission(objAr.IdentityReference.Value + "$SuccessNI") = TempFldrString.ToString()
                                    TempFldrString = Nothing
                                    FldrTempstr = Nothing
                                End If
                            End If

                        End If
                    End If

                ElseIf objAr.AuditFlags = Security.AccessControl.AuditFlags.Failure Then

                    ' The failure branch mirrors the success branch dictionary for dictionary,
                    ' swapping the suffixes to FAILURE for inherited rules and "$FailureNI" for
                    ' explicit ones.
                    If DomainName = "Alias" Or DomainName = "Group" Then

                        If Not FldrGroupDict.ContainsKey(objAr.IdentityReference.Value) Then
                            FldrGroupDict.Add(objAr.IdentityReference.Value, objAr.IdentityReference.Value)
                        End If

                        ' Inherited group failure rules. These keys never collide with success
                        ' keys, so an account audited for both outcomes through separate rules
                        ' keeps two independent entries.
                        If objAr.IsInherited Then
                            If Not fldrSpecialbasedict.ContainsKey(objAr.IdentityReference.Value + FAILURE) Then
                                fldrSpecialbasedict.Add(objAr.IdentityReference.Value + FAILURE, FldrbasicPermString)
                            Else
                                Dim FldrTempstr As String = String.Empty
                                Dim TempFldrString As New StringBuilder
                                fldrSpecialbasedict.TryGetValue(objAr.IdentityReference.Value + FAILURE, FldrTempstr)
                                TempFldrString.Append(FldrbasicPermString).Append(FldrTempstr)
                                fldrSpecialbasedict(objAr.IdentityReference.Value + FAILURE) = TempFldrString.ToString()
                                TempFldrString = Nothing
                                FldrTempstr = Nothing
                            End If

                            If Not fldrSpecialPermissionDict.ContainsKey(objAr.IdentityReference.Value + FAILURE) Then
                                fldrSpecialPermissionDict.Add(objAr.IdentityReference.Value + FAILURE, FldrPermString)
                            Else
                                Dim FldrTempstr As String = String.Empty
                                Dim TempFldrString As New StringBuilder
                                fldrSpecialPermissionDict.TryGetValue(objAr.IdentityReference.Value + FAILURE, FldrTempstr)
                                TempFldrString.Append(FldrPermString).Append(FldrTempstr)
                                fldrSpecialPermissionDict(objAr.IdentityReference.Value + FAILURE) = TempFldrString.ToString()
                                TempFldrString = Nothing
                                FldrTempstr = Nothing
                            End If
                        Else
                            ' Explicit group failure rules, merged by prepending like every other
                            ' key.
                            If Not fldrSpecialbasedict.ContainsKey(objAr.IdentityReference.Value + "$FailureNI") Then
                                fldrSpecialbasedict.Add(objAr.IdentityReference.Value + "$FailureNI", FldrbasicPermString)
                            Else
                                Dim FldrTempstr As String = String.Empty
                                Dim TempFldrString As New StringBuilder
                                fldrSpecialbasedict.TryGetValue(objAr.IdentityReference.Value + "$FailureNI", FldrTempstr)
                                TempFldrString.Append(FldrbasicPermString).Append(FldrTempstr)
                                fldrSpecialbasedict(objAr.IdentityReference.Value + "$FailureNI") = TempFldrString.ToString()
                                TempFldrString = Nothing
                                FldrTempstr = Nothing
                            End If

                            ' Paired write for explicit group failure rules.
                            If Not fldrSpecialPermissionDict.ContainsKey(objAr.IdentityReference.Value + "$FailureNI") Then
                                fldrSpecialPermissionDict.Add(objAr.IdentityReference.Value + "$FailureNI", FldrPermString)
                            Else
                                Dim FldrTempstr As String = String.Empty
                                Dim TempFldrString As New StringBuilder
                                fldrSpecialPermissionDict.TryGetValue(objAr.IdentityReference.Value + "$FailureNI", FldrTempstr)
                                TempFldrString.Append(FldrPermString).Append(FldrTempstr)
                                fldrSpecialPermissionDict(objAr.IdentityReference.Value + "$FailureNI") = TempFldrString.ToString()
                                TempFldrString = Nothing
                                FldrTempstr = Nothing
                            End If

                        End If

                        ' User 
                    ElseIf DomainName = "User" Then

                        ' A user already added to the name set by a success rule is not added
                        ' again here; the set stays per SID, not per outcome.
                        If Not FldrUserDict.ContainsKey(objAr.IdentityReference.Value) Then
                            FldrUserDict.Add(objAr.IdentityReference.Value, objAr.IdentityReference.Value)
                        End If

                        ' Inherited user failure rules go into the user pair under the FAILURE
                        ' suffix.
                        If objAr.IsInherited Then
                            If Not fldrserverfilebase.ContainsKey(objAr.IdentityReference.Value + FAILURE) Then
                                fldrserverfilebase.Add(objAr.IdentityReference.Value + FAILURE, FldrbasicPermString)
                            Else
                                Dim FldrTempstr As String = String.Empty
                                Dim TempFldrString As New StringBuilder
                                fldrserverfilebase.TryGetValue(objAr.IdentityReference.Value + FAILURE, FldrTempstr)
                                TempFldrString.Append(FldrbasicPermString).Append(FldrTempstr)
                                fldrserverfilebase(objAr.IdentityReference.Value + FAILURE) = TempFldrString.ToString()
                                TempFldrString = Nothing
                                FldrTempstr = Nothing
                            End If

                            ' Paired write for inherited user failure rules.
                            If Not fldrserverpermissionFile.ContainsKey(objAr.IdentityReference.Value + FAILURE) Then
                                fldrserverpermissionFile.Add(objAr.IdentityReference.Value + FAILURE, FldrPermString)
                            Else
                                Dim FldrTempstr As String = String.Empty
                                Dim TempFldrString As New StringBuilder
                                fldrserverpermissionFile.TryGetValue(objAr.IdentityReference.Value + FAILURE, FldrTempstr)
                                TempFldrString.Append(FldrPermString).Append(FldrTempstr)
                                fldrserverpermissionFile(objAr.IdentityReference.Value + FAILURE) = TempFldrString.ToString()
                                TempFldrString = Nothing
                                FldrTempstr = Nothing
                            End If

                        Else
                            ' Explicit user failure rules under "$FailureNI".
                            If Not fldrserverfilebase.ContainsKey(objAr.IdentityReference.Value + "$FailureNI") Then
                                fldrserverfilebase.Add(objAr.IdentityReference.Value + "$FailureNI", FldrbasicPermString)
                            Else
                                Dim FldrTempstr As String = String.Empty
                                Dim TempFldrString As New StringBuilder
                                fldrserverfilebase.TryGetValue(objAr.IdentityReference.Value + "$FailureNI", FldrTempstr)
                                TempFldrString.Append(FldrbasicPermString).Append(FldrTempstr)
                                fldrserverfilebase(objAr.IdentityReference.Value + "$FailureNI") = TempFldrString.ToString()
                                TempFldrString = Nothing
                                FldrTempstr = Nothing
                            End If

                            ' Paired write for explicit user failure rules.
                            If Not fldrserverpermissionFile.ContainsKey(objAr.IdentityReference.Value + "$FailureNI") Then
                                fldrserverpermissionFile.Add(objAr.IdentityReference.Value + "$FailureNI", FldrPermString)
                            Else
                                Dim FldrTempstr As String = String.Empty
                                Dim TempFldrString As New StringBuilder
                                fldrserverpermissionFile.TryGetValue(objAr.IdentityReference.Value + "$FailureNI", FldrTempstr)
                                TempFldrString.Append(FldrPermString).Append(FldrTempstr)
                                fldrserverpermissionFile(objAr.IdentityReference.Value + "$FailureNI") = TempFldrString.ToString()
                                TempFldrString = Nothing
                                FldrTempstr = Nothing
                            End If
                        End If

                        'for well known sid  
                    ElseIf DomainName = "Well Known Sid" Then

                        ' As with success rules, the name set is filled before the filter, so it
                        ' can list SIDs that have no failure entries.
                        If Not FldrWellKnownSidDict.ContainsKey(objAr.IdentityReference.Value) Then
                            FldrWellKnownSidDict.Add(objAr.IdentityReference.Value, objAr.IdentityReference.Value)
                        End If

                        If objAr.IsInherited Then
                            ' Inherited well-known failure rules, gated by the same applicability
                            ' test as the success rules.
                            If IsPermissionAppllicableAudit(objAr) Then
                                If Not fldrinheritedPermissionsdict.ContainsKey(objAr.IdentityReference.Value + FAILURE) Then
                                    fldrinheritedPermissionsdict.Add(objAr.IdentityReference.Value + FAILURE, FldrbasicPermString)
                                Else
                                    Dim FldrTempstr As String = String.Empty
                                    Dim TempFldrString As New StringBuilder
                                    fldrinheritedPermissionsdict.TryGetValue(objAr.IdentityReference.Value + FAILURE, FldrTempstr)
                                    TempFldrString.Append(FldrbasicPermString).Append(FldrTempstr)
                                    fldrinheritedPermissionsdict(objAr.IdentityReference.Value + FAILURE) = TempFldrString.ToString()
                                    TempFldrString = Nothing
                                    FldrTempstr = Nothing
                                End If
                            End If

                            ' Repeats the test for the paired dictionary, so both well-known
                            ' dictionaries gain or skip the FAILURE key together.
                            If IsPermissionAppllicableAudit(objAr) Then
                                If Not FolderTempInheritedPermission.ContainsKey(objAr.IdentityReference.Value + FAILURE) Then
                                    FolderTempInheritedPermission.Add(objAr.IdentityReference.Value + FAILURE, FldrPermString)
                                Else
                                    Dim FldrTempstr As String = String.Empty
                                    Dim TempFldrString As New StringBuilder
                                    FolderTempInheritedPermission.TryGetValue(objAr.IdentityReference.Value + FAILURE, FldrTempstr)
                                    TempFldrString.Append(FldrPermString).Append(FldrTempstr)
                                    FolderTempInheritedPermission(objAr.IdentityReference.Value + FAILURE) = TempFldrString.ToString()
                                    TempFldrString = Nothing
                                    FldrTempstr = Nothing
                                End If
                            End If
                        Else
                            ' Explicit well-known failure rules, stored in the same pair under
                            ' "$FailureNI" when the rule passes the test.
                            If IsPermissionAppllicableAudit(objAr) Then
                                If Not fldrinheritedPermissionsdict.ContainsKey(objAr.IdentityReference.Value + "$FailureNI") Then
                                    fldrinheritedPermissionsdict.Add(objAr.IdentityReference.Value + "$FailureNI", FldrbasicPermString)
                                Else
                                    Dim FldrTempstr As String = String.Empty
                                    Dim TempFldrString As New StringBuilder
                                    fldrinheritedPermissionsdict.TryGetValue(objAr.IdentityReference.Value + "$FailureNI", FldrTempstr)
                                    TempFldrString.Append(FldrbasicPermString).Append(FldrTempstr)
                                    fldrinheritedPermissionsdict(objAr.IdentityReference.Value + "$FailureNI") = TempFldrString.ToString()
                                    TempFldrString = Nothing
                                    FldrTempstr = Nothing
                                End If
                            End If

                            ' Paired write for explicit well-known failure rules.
                            If IsPermissionAppllicableAudit(objAr) Then
                                If Not FolderTempInheritedPermission.ContainsKey(objAr.IdentityReference.Value + "$FailureNI") Then
                                    FolderTempInheritedPermission.Add(objAr.IdentityReference.Value + "$FailureNI", FldrPermString)
                                Else
                                    Dim FldrTempstr As String = String.Empty
                                    Dim TempFldrString As New StringBuilder
                                    FolderTempInheritedPermission.TryGetValue(objAr.IdentityReference.Value + "$FailureNI", FldrTempstr)
                                    TempFldrString.Append(FldrPermString).Append(FldrTempstr)
                                    FolderTempInheritedPermission(objAr.IdentityReference.Value + "$FailureNI") = TempFldrString.ToString()
                                    TempFldrString = Nothing
                                    FldrTempstr = Nothing
                                End If
                            End If
                        End If

                    End If

                ElseIf objAr.AuditFlags = (Security.AccessControl.AuditFlags.Success Or Security.AccessControl.AuditFlags.Failure) Then

                    ' Rules carrying both flags are stored once under ALL or "$ALLNI" and are not
                    ' split into separate success and failure entries. Readers of these
                    ' dictionaries have to look for this third key family as well.
                    If DomainName = "Alias" Or DomainName = "Group" Then

                        If Not FldrGroupDict.ContainsKey(objAr.IdentityReference.Value) Then
                            FldrGroupDict.Add(objAr.IdentityReference.Value, objAr.IdentityReference.Value)
                        End If

                        ' Inherited group rules with both flags use the ALL suffix.
                        If objAr.IsInherited Then
                            If Not fldrSpecialbasedict.ContainsKey(objAr.IdentityReference.Value + ALL) Then
                                fldrSpecialbasedict.Add(objAr.IdentityReference.Value + ALL, FldrbasicPermString)
                            Else
                                Dim FldrTempstr As String = String.Empty
                                Dim TempFldrString As New StringBuilder
                                fldrSpecialbasedict.TryGetValue(objAr.IdentityReference.Value + ALL, FldrTempstr)
                                TempFldrString.Append(FldrbasicPermString).Append(FldrTempstr)
                                fldrSpecialbasedict(objAr.IdentityReference.Value + ALL) = TempFldrString.ToString()
                                TempFldrString = Nothing
                                FldrTempstr = Nothing
                            End If

                            If Not fldrSpecialPermissionDict.ContainsKey(objAr.IdentityReference.Value + ALL) Then
                                fldrSpecialPermissionDict.Add(objAr.IdentityReference.Value + ALL, FldrPermString)
                            Else
                                Dim FldrTempstr As String = String.Empty
                                Dim TempFldrString As New StringBuilder
                                fldrSpecialPermissionDict.TryGetValue(objAr.IdentityReference.Value + ALL, FldrTempstr)
                                TempFldrString.Append(FldrPermString).Append(FldrTempstr)
                                fldrSpecialPermissionDict(objAr.IdentityReference.Value + ALL) = TempFldrString.ToString()
                                TempFldrString = Nothing
                                FldrTempstr = Nothing
                            End If
                        Else
                            ' Explicit group rules with both flags use "$ALLNI".
                            If Not fldrSpecialbasedict.ContainsKey(objAr.IdentityReference.Value + "$ALLNI") Then
                                fldrSpecialbasedict.Add(objAr.IdentityReference.Value + "$ALLNI", FldrbasicPermString)
                            Else
                                Dim FldrTempstr As String = String.Empty
                                Dim TempFldrString As New StringBuilder
                                fldrSpecialbasedict.TryGetValue(objAr.IdentityReference.Value + "$ALLNI", FldrTempstr)
                                TempFldrString.Append(FldrbasicPermString).Append(FldrTempstr)
                                fldrSpecialbasedict(objAr.IdentityReference.Value + "$ALLNI") = TempFldrString.ToString()
                                TempFldrString = Nothing
                                FldrTempstr = Nothing
                            End If
                            ' Paired write for explicit group rules with both flags.
                            If Not fldrSpecialPermissionDict.ContainsKey(objAr.IdentityReference.Value + "$ALLNI") Then
                                fldrSpecialPermissionDict.Add(objAr.IdentityReference.Value + "$ALLNI", FldrPermString)
                            Else
                                Dim FldrTempstr As String = String.Empty
                                Dim TempFldrString As New StringBuilder
                                fldrSpecialPermissionDict.TryGetValue(objAr.IdentityReference.Value + "$ALLNI", FldrTempstr)
                                TempFldrString.Append(FldrPermString).Append(FldrTempstr)
                                fldrSpecialPermissionDict(objAr.IdentityReference.Value + "$ALLNI") = TempFldrString.ToString()
                                TempFldrString = Nothing
                                FldrTempstr = Nothing
                            End If
                        End If

                        ' User 
                    ElseIf DomainName = "User" Then

                        ' User branch for both-flags rules, using the same name set and pair as
                        ' the other two outcomes.
                        If Not FldrUserDict.ContainsKey(objAr.IdentityReference.Value) Then
                            FldrUserDict.Add(objAr.IdentityReference.Value, objAr.IdentityReference.Value)
                        End If

                        If objAr.IsInherited Then
                            ' Inherited user rules with both flags, under ALL.
                            If Not fldrserverfilebase.ContainsKey(objAr.IdentityReference.Value + ALL) Then
                                fldrserverfilebase.Add(objAr.IdentityReference.Value + ALL, FldrbasicPermString)
                            Else
                                Dim FldrTempstr As String = String.Empty
                                Dim TempFldrString As New StringBuilder
                                fldrserverfilebase.TryGetValue(objAr.IdentityReference.Value + ALL, FldrTempstr)
                                TempFldrString.Append(FldrbasicPermString).Append(FldrTempstr)
                                fldrserverfilebase(objAr.IdentityReference.Value + ALL) = TempFldrString.ToString()
                                TempFldrString = Nothing
                                FldrTempstr = Nothing
                            End If

                            If Not fldrserverpermissionFile.ContainsKey(objAr.IdentityReference.Value + ALL) Then
                                fldrserverpermissionFile.Add(objAr.IdentityReference.Value + ALL, FldrPermString)
                            Else
                                Dim FldrTempstr As String = String.Empty
                                Dim TempFldrString As New StringBuilder
                                fldrserverpermissionFile.TryGetValue(objAr.IdentityReference.Value + ALL, FldrTempstr)
                                TempFldrString.Append(FldrPermString).Append(FldrTempstr)
                                fldrserverpermissionFile(objAr.IdentityReference.Value + ALL) = TempFldrString.ToString()
                                TempFldrString = Nothing
                                FldrTempstr = Nothing
                            End If
                        Else
                            ' Explicit user rules with both flags, under "$ALLNI".
                            If Not fldrserverfilebase.ContainsKey(objAr.IdentityReference.Value + "$ALLNI") Then
                                fldrserverfilebase.Add(objAr.IdentityReference.Value + "$ALLNI", FldrbasicPermString)
                            Else
                                Dim FldrTempstr As String = String.Empty
                                Dim TempFldrString As New StringBuilder
                                fldrserverfilebase.TryGetValue(objAr.IdentityReference.Value + "$ALLNI", FldrTempstr)
                                TempFldrString.Append(FldrbasicPermString).Append(FldrTempstr)
                                fldrserverfilebase(objAr.IdentityReference.Value + "$ALLNI") = TempFldrString.ToString()
                                TempFldrString = Nothing
                                FldrTempstr = Nothing
                            End If
                            ' Paired write for explicit user rules with both flags.
                            If Not fldrserverpermissionFile.ContainsKey(objAr.IdentityReference.Value + "$ALLNI") Then
                                fldrserverpermissionFile.Add(objAr.IdentityReference.Value + "$ALLNI", FldrPermString)
                            Else
                                Dim FldrTempstr As String = String.Empty
                                Dim TempFldrString As New StringBuilder
                                fldrserverpermissionFile.TryGetValue(objAr.IdentityReference.Value + "$ALLNI", FldrTempstr)
                                TempFldrString.Append(FldrPermString).Append(FldrTempstr)
                                fldrserverpermissionFile(objAr.IdentityReference.Value + "$ALLNI") = TempFldrString.ToString()
                                TempFldrString = Nothing
                                FldrTempstr = Nothing
                            End If
                        End If

                        'for well known sid  
                    ElseIf DomainName = "Well Known Sid" Then

                        ' Well-known SID branch for both-flags rules; the name-set entry again
                        ' comes before, and separate from, the filter.
                        If Not FldrWellKnownSidDict.ContainsKey(objAr.IdentityReference.Value) Then
                            FldrWellKnownSidDict.Add(objAr.IdentityReference.Value, objAr.IdentityReference.Value)
                        End If

                        If objAr.IsInherited Then
                            ' Inherited well-known rules with both flags go in only when
                            ' IsPermissionAppllicableAudit accepts the rule.
                            If IsPermissionAppllicableAudit(objAr) Then
                                If Not fldrinheritedPermissionsdict.ContainsKey(objAr.IdentityReference.Value + ALL) Then
                                    fldrinheritedPermissionsdict.Add(objAr.IdentityReference.Value + ALL, FldrbasicPermString)
                                Else
                                    Dim FldrTempstr As String = String.Empty
                                    Dim TempFldrString As New StringBuilder
                                    fldrinheritedPermissionsdict.TryGetValue(objAr.IdentityReference.Value + ALL, FldrTempstr)
                                    TempFldrString.Append(FldrbasicPermString).Append(FldrTempstr)
                                    fldrinheritedPermissionsdict(objAr.IdentityReference.Value + ALL) = TempFldrString.ToString()
                                    TempFldrString = Nothing
                                    FldrTempstr = Nothing
                                End If
                            End If

                            ' Same test again for the paired dictionary under the ALL key.
                            If IsPermissionAppllicableAudit(objAr) Then
                                If Not FolderTempInheritedPermission.ContainsKey(objAr.IdentityReference.Value + ALL) Then
                                    FolderTempInheritedPermission.Add(objAr.IdentityReference.Value + ALL, FldrPermString)
                                Else
                                    Dim FldrTempstr As String = String.Empty
                                    Dim TempFldrString As New StringBuilder
                                    FolderTempInheritedPermission.TryGetValue(objAr.IdentityReference.Value + ALL, FldrTempstr)
                                    TempFldrString.Append(FldrPermString).Append(FldrTempstr)
                                    FolderTempInheritedPermission(objAr.IdentityReference.Value + ALL) = TempFldrString.ToString()
                                    TempFldrString = Nothing
                                    FldrTempstr = Nothing
                                End If
                            End If
                        Else
                            ' Explicit well-known rules with both flags, under "$ALLNI", stored
                            ' only if the filter accepts them.
                            If IsPermissionAppllicableAudit(objAr) Then
                                If Not fldrinheritedPermissionsdict.ContainsKey(objAr.IdentityReference.Value + "$ALLNI") Then
                                    fldrinheritedPermissionsdict.Add(objAr.IdentityReference.Value + "$ALLNI", FldrbasicPermString)
                                Else
                                    Dim FldrTempstr As String = String.Empty
                                    Dim TempFldrString As New StringBuilder
                                    fldrinheritedPermissionsdict.TryGetValue(objAr.IdentityReference.Value + "$ALLNI", FldrTempstr)
                                    TempFldrString.Append(FldrbasicPermString).Append(FldrTempstr)
                                    fldrinheritedPermissionsdict(objAr.IdentityReference.Value + "$ALLNI") = TempFldrString.ToString()
                                    TempFldrString = Nothing
                                    FldrTempstr = Nothing
                                End If
                            End If
                            ' Last paired write of the loop. After it, each pair of dictionaries
                            ' holds the same keys, and each value is the prepended concatenation
                            ' of every matching rule's string.
                            If IsPermissionAppllicableAudit(objAr) Then
                                If Not FolderTempInheritedPermission.ContainsKey(objAr.IdentityReference.Value + "$ALLNI") Then
                                    FolderTempInheritedPermission.Add(objAr.IdentityReference.Value + "$ALLNI", FldrPermString)
                                Else
                                    Dim FldrTempstr As String = String.Empty
                                    Dim TempFldrString As New StringBuilder
                                    FolderTempInheritedPermission.TryGetValue(objAr.IdentityReference.Value + "$ALLNI", FldrTempstr)
                                    TempFldrString.Append(FldrPermString).Append(FldrTempstr)
                                    FolderTempInheritedPermission(objAr.IdentityReference.Value + "$ALLNI") = TempFldrString.ToString()
                                    TempFldrString = Nothing
                                    FldrTempstr = Nothing
                                End If
                            End If
                        End If

                    End If

                End If
            Next

            ' Any entry in dctSelectedAccounts (the accounts the search names) sends the collected data to
            ' CallUnApplicableAuditRecord. An empty record applies it through
            ' ApplyUnapplicableAuditPermission instead. Both routines take the same fifteen
            ' arguments in the same order: the user name, base and permission dictionaries,
            ' then the group set of three, then the well-known set of three, then the report
            ' fields and TYPE_FOLDER. Swapping any set of three would file its entries under
            ' the wrong account type.
            If dctSelectedAccounts.Count > 0 Then
                ' With at least one selected account,
                ' SearchForSpecificUsersPermissionFromDictionary receives the three name sets, the
                ' six string dictionaries and the folder's report fields. The ByRef string
                ' parameters are only passed through here and are never changed by this method.
                SearchForSpecificUsersPermissionFromDictionary(FldrUserDict, fldrserverfilebase, fldrserverpermissionFile, FldrGroupDict, fldrSpecialbasedict, fldrSpecialPermissionDict, FldrWellKnownSidDict, fldrinheritedPermissionsdict, FolderTempInheritedPermission, strShareName, strFolderName, strFolderPath, strServerName, strOwnerName, TYPE_FOLDER)
            Else
                ' With an empty dctSelectedAccounts, every sorted rule goes to
                ' ApplyUnapplicableAuditPermission with the identical argument list.
                ApplyUnapplicableAuditPermission(FldrUserDict, fldrserverfilebase, fldrserverpermissionFile, FldrGroupDict, fldrSpecialbasedict, fldrSpecialPermissionDict, FldrWellKnownSidDict, fldrinheritedPermissionsdict, FolderTempInheritedPermission, strShareName, strFolderName, strFolderPath, strServerName, strOwnerName, TYPE_FOLDER)
            End If
        Catch ex As Exception
            ' Err.Number and Err.Description reflect the caught exception. The exception is not
            ' rethrown, so the caller gets no sign that this folder failed; only the log shows it.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SeperateBasicandSpecialPermFromAceListForFolder")
        Finally
            ' Runs after dispatch or after a logged failure. Setting these locals to Nothing drops
            ' only this method's references; the objects the report routines received are not
            ' affected.
            fldrinheritedPermissionsdict = Nothing
            FldrWellKnownSidDict = Nothing
            fldrserverfilebase = Nothing
            FldrUserDict = Nothing
            fldrSpecialbasedict = Nothing
            FldrGroupDict = Nothing
            objDirSec = Nothing
            objACL = Nothing
            DomainName = Nothing
            PrincipleName = Nothing
            FldrserverName = Nothing
            FldrbasicPermString = Nothing
            FldrBasePermTypeString = Nothing
            FldrSpecialPerTypeString = Nothing
        End Try

    End Sub

#End Region

End Class
