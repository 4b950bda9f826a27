Option Strict Off
Option Explicit On

Imports System.IO
Imports System.DirectoryServices
Imports System.Security.Principal
Imports System.Text
Imports System.Security.AccessControl
Imports System.Windows.Forms
Imports NTFSAuditorCommon

Partial Public Class BuiltinReports
    ''' <summary>
    ''' Per-server cache for the localized name of the Everyone principal.
    ''' SearchSharedFolderPermissions empties it whenever the next share's server name differs from
    ''' AssignedServerName.
    ''' </summary>
    Private LanguageSpecificSID_Everyone As String
    ''' <summary>
    ''' Same per-server rule as the Everyone cache above, for the localized name of Authenticated
    ''' Users.
    ''' </summary>
    Private LanguageSpecificWellKnownSid_Authenticated_Users As String
    ''' <summary>
    ''' Read by SearchSharedFolderPermissions once before each share; when True the loop exits
    ''' before starting that share. Nothing in this file sets it back to False.
    ''' </summary>
    Private blnUserAbort As Boolean
    Private MainTableName As String
    Private LookupTable As String

    Private RequiredLists As Dictionary(Of String, List(Of String))

#If False Then ' repeat: fuller SeperatePrincipalsFromAceListUsingDictionary in BuiltinReports.PrincipalSplit.vb
    Private Sub SeperatePrincipalsFromAceListUsingDictionary(ByRef AssignedDomainController As String, ByRef _
    AssignedDomainName As String, ByRef strDirectoryShareFolder As String, _
    ByRef strShareDaclTypeAllowed As String, ByRef strShareDaclTypeDenied As String)

        Dim objDACL As DirectorySecurity = Nothing
        Dim ReportCollection As AuthorizationRuleCollection = Nothing
        Dim strPrincipalAccountType As String = String.Empty
        Dim strDomainFQDN As String = String.Empty
        Dim strComputerName As String = String.Empty
        Dim strBasicAclRightsDecoded As String = String.Empty
        Dim strShareFolderName As String = String.Empty
        Dim strSharedFolderNameOnResource As String = String.Empty
        Dim blnIsSpecialPermission As Boolean
        Dim strSpecialPermissionList As String = String.Empty

        Dim UserPrincipal_NotAssigned_Shared_Indirect As New Dictionary(Of String, String)()
        Dim GroupPrincipal_NotAssigned_Shared_Indirect As New Dictionary(Of String, String)()
        Dim WellKnownPrincipal_NotAssigned_Shared_Inherited As New Dictionary(Of String, String)()
        Dim UserPrincipal_NotAssigned_Shared_Direct As New Dictionary(Of String, String)()
        Dim GroupPrincipal_NotAssigned_Shared_Direct As New Dictionary(Of String, String)()
        Dim WellKnownPrincipal_NotAssigned_Shared_Direct As New Dictionary(Of String, String)()
        Dim ExplicitUserPrincipalList As New Dictionary(Of String, String)()
        Dim ExplicitGroupPrincipalList As New Dictionary(Of String, String)()
        Dim ExplicitWellKnownPrincipalList As New Dictionary(Of String, String)()

        Try
            strComputerName = GetServerNameFromUNCPath(strDirectoryShareFolder)
            AssignedServerName = strComputerName
            objDACL = NetworkHost.GetDirectorySecurity(strDirectoryShareFolder)

            ReportCollection = objDACL.GetAccessRules(True, True, GetType(SecurityIdentifier))

            Dim objAce As FileSystemAccessRule
            For Each objAce In ReportCollection
                GetObjectFullName_Safe(objAce.IdentityReference, strComputerName, strDomainFQDN, strPrincipalAccountType)

                '''''Interpret the access mask to retrieve the ACE rights
                Dim strAceRight As String = String.Empty
                blnIsSpecialPermission = False
                strBasicAclRightsDecoded = InterpretAccessMaskBasicRights(objAce.FileSystemRights)
                strSharedFolderNameOnResource = strBasicAclRightsDecoded
                strAceRight = strBasicAclRightsDecoded

                ''''''Allowed
                If objAce.AccessControlType = AccessControlType.Allow Then
                    If strPrincipalAccountType = "Alias" Or strPrincipalAccountType = "Group" Then
                        If Not GroupPrincipal_NotAssigned_Shared_Direct.ContainsKey(objAce.IdentityReference.Value) Then
                            GroupPrincipal_NotAssigned_Shared_Direct.Add(objAce.IdentityReference.Value, objAce.IdentityReference.Value)
                        End If
                        If objAce.IsInherited = True Then
                            If Not ExplicitGroupPrincipalList.ContainsKey(objAce.IdentityReference.Value & ALLOW) Then
                                ExplicitGroupPrincipalList.Add(objAce.IdentityReference.Value & ALLOW, strAceRight)
                            Else
                                Dim strTemp1 As String = String.Empty
                                Dim sb As New StringBuilder()
                                ExplicitGroupPrincipalList.TryGetValue(objAce.IdentityReference.Value & ALLOW, strTemp1)
                                sb.Append(strAceRight).Append(strTemp1)
                                ExplicitGroupPrincipalList(objAce.IdentityReference.Value & ALLOW) = sb.ToString()
                                sb = Nothing
                                strTemp1 = Nothing
                            End If
                        Else
                            If Not ExplicitGroupPrincipalList.ContainsKey(objAce.IdentityReference.Value & "$AllowNI") Then
                                ExplicitGroupPrincipalList.Add(objAce.IdentityReference.Value & "$AllowNI", strAceRight)
                            Else
                                Dim strTemp2 As String = String.Empty
                                Dim sb As New StringBuilder()
                                ExplicitGroupPrincipalList.TryGetValue(objAce.IdentityReference.Value & "$AllowNI", strTemp2)
                                sb.Append(strAceRight).Append(strTemp2)
                                ExplicitGroupPrincipalList(objAce.IdentityReference.Value & "$AllowNI") = sb.ToString()
                                sb = Nothing
                                strTemp2 = Nothing
                            End If
                        End If
                    ElseIf strPrincipalAccountType = "User" Then
                        If Not UserPrincipal_NotAssigned_Shared_Direct.ContainsKey(objAce.IdentityReference.Value) Then
                            UserPrincipal_NotAssigned_Shared_Direct.Add(objAce.IdentityReference.Value, objAce.IdentityReference.Value)
                        End If
                        If objAce.IsInherited = True Then
                            If Not ExplicitUserPrincipalList.ContainsKey(objAce.IdentityReference.Value & ALLOW) Then
                                ExplicitUserPrincipalList.Add(objAce.IdentityReference.Value & ALLOW, strAceRight)
                            Else
                                Dim strTemp1 As String = String.Empty
                                Dim sb As New StringBuilder()
                                ExplicitUserPrincipalList.TryGetValue(objAce.IdentityReference.Value & ALLOW, strTemp1)
                                sb.Append(strAceRight).Append(strTemp1)
                                ExplicitUserPrincipalList(objAce.IdentityReference.Value & ALLOW) = sb.ToString()
                                sb = Nothing
                                strTemp1 = Nothing
                            End If
                        Else
                            If Not ExplicitUserPrincipalList.ContainsKey(objAce.IdentityReference.Value & "$AllowNI") Then
                                ExplicitUserPrincipalList.Add(objAce.IdentityReference.Value & "$AllowNI", strAceRight)
                            Else
                                Dim strTemp2 As String = String.Empty
                                Dim sb As New StringBuilder()
                                ExplicitUserPrincipalList.TryGetValue(objAce.IdentityReference.Value & "$AllowNI", strTemp2)
                                sb.Append(strAceRight).Append(strTemp2)
                                ExplicitUserPrincipalList(objAce.IdentityReference.Value & "$AllowNI") = sb.ToString()
                                sb = Nothing
                                strTemp2 = Nothing
                            End If
                        End If
                    ElseIf strPrincipalAccountType = "Well Known Sid" Then
                        If Not WellKnownPrincipal_NotAssigned_Shared_Direct.ContainsKey(objAce.IdentityReference.Value) Then
                            WellKnownPrincipal_NotAssigned_Shared_Direct.Add(objAce.IdentityReference.Value, objAce.IdentityReference.Value)
                        End If
                        If objAce.IsInherited = True Then
                            If IsPermissionAppllicable(objAce) Then
                                If Not ExplicitWellKnownPrincipalList.ContainsKey(objAce.IdentityReference.Value & ALLOW) Then
                                    ExplicitWellKnownPrincipalList.Add(objAce.IdentityReference.Value & ALLOW, strAceRight)
                                Else
                                    Dim strTemp1 As String = String.Empty
                                    Dim sb As New StringBuilder()
                                    ExplicitWellKnownPrincipalList.TryGetValue(objAce.IdentityReference.Value & ALLOW, strTemp1)
                                    sb.Append(strAceRight).Append(strTemp1)
                                    ExplicitWellKnownPrincipalList(objAce.IdentityReference.Value & ALLOW) = sb.ToString()
                                    sb = Nothing
                                    strTemp1 = Nothing
                                End If
                            End If
                        Else
                            If IsPermissionAppllicable(objAce) Then
                                If Not ExplicitWellKnownPrincipalList.ContainsKey(objAce.IdentityReference.Value & "$AllowNI") Then
                                    ExplicitWellKnownPrincipalList.Add(objAce.IdentityReference.Value & "$AllowNI", strAceRight)
                                Else
                                    Dim strTemp2 As String = String.Empty
                                    Dim sb As New StringBuilder()
                                    ExplicitWellKnownPrincipalList.TryGetValue(objAce.IdentityReference.Value & "$AllowNI", strTemp2)
                                    sb.Append(strAceRight).Append(strTemp2)
                                    ExplicitWellKnownPrincipalList(objAce.IdentityReference.Value & "$AllowNI") = sb.ToString()
                                    sb = Nothing
                                    strTemp2 = Nothing
                                End If
                            End If
                        End If
                    End If
                Else
                    ''''Denied
                    If strPrincipalAccountType = "Alias" Or strPrincipalAccountType = "Group" Then
                        If Not GroupPrincipal_NotAssigned_Shared_Direct.ContainsKey(objAce.IdentityReference.Value) Then
                            GroupPrincipal_NotAssigned_Shared_Direct.Add(objAce.IdentityReference.Value, objAce.IdentityReference.Value)
                        End If
                        If objAce.IsInherited = True Then
                            If Not ExplicitGroupPrincipalList.ContainsKey(objAce.IdentityReference.Value & DENY) Then
                                ExplicitGroupPrincipalList.Add(objAce.IdentityReference.Value & DENY, strAceRight)
                            Else
                                Dim strTemp1 As String = String.Empty
                                Dim sb As New StringBuilder()
                                ExplicitGroupPrincipalList.TryGetValue(objAce.IdentityReference.Value & DENY, strTemp1)
                                sb.Append(strAceRight).Append(strTemp1)
                                ExplicitGroupPrincipalList(objAce.IdentityReference.Value & DENY) = sb.ToString()
                                sb = Nothing
                                strTemp1 = Nothing
                            End If
                        Else
                            If Not ExplicitGroupPrincipalList.ContainsKey(objAce.IdentityReference.Value & "$DenyNI") Then
                                ExplicitGroupPrincipalList.Add(objAce.IdentityReference.Value & "$DenyNI", strAceRight)
                            Else
                                Dim strTemp2 As String = String.Empty
                                Dim sb As New StringBuilder()
                                ExplicitGroupPrincipalList.TryGetValue(objAce.IdentityReference.Value & "$DenyNI", strTemp2)
                                sb.Append(strAceRight).Append(strTemp2)
                                ExplicitGroupPrincipalList(objAce.IdentityReference.Value & "$DenyNI") = sb.ToString()
                                sb = Nothing
                                strTemp2 = Nothing
                            End If
                        End If
                    ElseIf strPrincipalAccountType = "User" Then
                        If Not UserPrincipal_NotAssigned_Shared_Direct.ContainsKey(objAce.IdentityReference.Value) Then
                            UserPrincipal_NotAssigned_Shared_Direct.Add(objAce.IdentityReference.Value, objAce.IdentityReference.Value)
                        End If
                        If objAce.IsInherited = True Then
                            If Not ExplicitUserPrincipalList.ContainsKey(objAce.IdentityReference.Value & DENY) Then
                                ExplicitUserPrincipalList.Add(objAce.IdentityReference.Value & DENY, strAceRight)
                            Else
                                Dim strTemp1 As String = String.Empty
                                Dim sb As New StringBuilder()
                                ExplicitUserPrincipalList.TryGetValue(objAce.IdentityReference.Value & DENY, strTemp1)
                                sb.Append(strAceRight).Append(strTemp1)
                                ExplicitUserPrincipalList(objAce.IdentityReference.Value & DENY) = sb.ToString()
                                sb = Nothing
                                strTemp1 = Nothing
                            End If
                        Else
                            If Not ExplicitUserPrincipalList.ContainsKey(objAce.IdentityReference.Value & "$DenyNI") Then
                                ExplicitUserPrincipalList.Add(objAce.IdentityReference.Value & "$DenyNI", strAceRight)
                            Else
                                Dim strTemp2 As String = String.Empty
                                Dim sb As New StringBuilder()
                                ExplicitUserPrincipalList.TryGetValue(objAce.IdentityReference.Value & "$DenyNI", strTemp2)
                                sb.Append(strAceRight).Append(strTemp2)
                                ExplicitUserPrincipalList(objAce.IdentityReference.Value & "$DenyNI") = sb.ToString()
                                sb = Nothing
                                strTemp2 = Nothing
                            End If
                        End If
                    ElseIf strPrincipalAccountType = "Well Known Sid" Then
                        If Not WellKnownPrincipal_NotAssigned_Shared_Direct.ContainsKey(objAce.IdentityReference.Value) Then
                            WellKnownPrincipal_NotAssigned_Shared_Direct.Add(objAce.IdentityReference.Value, objAce.IdentityReference.Value)
                        End If
                        If objAce.IsInherited = True Then
                            If IsPermissionAppllicable(objAce) Then
                                If Not ExplicitWellKnownPrincipalList.ContainsKey(objAce.IdentityReference.Value & DENY) Then
                                    ExplicitWellKnownPrincipalList.Add(objAce.IdentityReference.Value & DENY, strAceRight)
                                Else
                                    Dim strTemp1 As String = String.Empty
                                    Dim sb As New StringBuilder()
                                    ExplicitWellKnownPrincipalList.TryGetValue(objAce.IdentityReference.Value & DENY, strTemp1)
                                    sb.Append(strAceRight).Append(strTemp1)
                                    ExplicitWellKnownPrincipalList(objAce.IdentityReference.Value & DENY) = sb.ToString()
                                    sb = Nothing
                                    strTemp1 = Nothing
                                End If
                            End If
                        Else
                            If IsPermissionAppllicable(objAce) Then
                                If Not ExplicitWellKnownPrincipalList.ContainsKey(objAce.IdentityReference.Value & "$DenyNI") Then
                                    ExplicitWellKnownPrincipalList.Add(objAce.IdentityReference.Value & "$DenyNI", strAceRight)
                                Else
                                    Dim strTemp2 As String = String.Empty
                                    Dim sb As New StringBuilder()
                                    ExplicitWellKnownPrincipalList.TryGetValue(objAce.IdentityReference.Value & "$DenyNI", strTemp2)
                                    sb.Append(strAceRight).Append(strTemp2)
                                    ExplicitWellKnownPrincipalList(objAce.IdentityReference.Value & "$DenyNI") = sb.ToString()
                                    sb = Nothing
                                    strTemp2 = Nothing
                                End If
                            End If
                        End If
                    End If

                End If


            Next objAce


            If RequiredLists.Count > 0 Then
                AssignSharedSIDPermissionsReadUsingDictionary(UserPrincipal_NotAssigned_Shared_Direct, _
                UserPrincipal_NotAssigned_Shared_Indirect, _
                ExplicitUserPrincipalList, _
                GroupPrincipal_NotAssigned_Shared_Direct, _
                GroupPrincipal_NotAssigned_Shared_Indirect, _
                ExplicitGroupPrincipalList, _
                WellKnownPrincipal_NotAssigned_Shared_Direct, _
                WellKnownPrincipal_NotAssigned_Shared_Inherited, _
                ExplicitWellKnownPrincipalList, _
                AssignedDomainController, _
                AssignedDomainName, _
                strDirectoryShareFolder, _
                strShareDaclTypeAllowed, _
                strShareDaclTypeDenied, _
                TYPE_FOLDER)
            Else
                AssignSharedSIDPermissionsReadUsingDictionaryLowFootPrint(UserPrincipal_NotAssigned_Shared_Direct, _
                UserPrincipal_NotAssigned_Shared_Indirect, _
                ExplicitUserPrincipalList, _
                GroupPrincipal_NotAssigned_Shared_Direct, _
                GroupPrincipal_NotAssigned_Shared_Indirect, _
                ExplicitGroupPrincipalList, _
                WellKnownPrincipal_NotAssigned_Shared_Direct, _
                WellKnownPrincipal_NotAssigned_Shared_Inherited, _
                ExplicitWellKnownPrincipalList, _
                AssignedDomainController, _
                AssignedDomainName, _
                strDirectoryShareFolder, _
                strShareDaclTypeAllowed, _
                strShareDaclTypeDenied, _
                TYPE_FOLDER)

            End If

        Catch objException As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SeperatePrincipalsFromAceListUsingDictionary")
        Finally
            WellKnownPrincipal_NotAssigned_Shared_Inherited = Nothing
            WellKnownPrincipal_NotAssigned_Shared_Direct = Nothing
            UserPrincipal_NotAssigned_Shared_Indirect = Nothing
            UserPrincipal_NotAssigned_Shared_Direct = Nothing
            GroupPrincipal_NotAssigned_Shared_Indirect = Nothing
            GroupPrincipal_NotAssigned_Shared_Direct = Nothing
            objDACL = Nothing
            ReportCollection = Nothing
            strPrincipalAccountType = Nothing
            strDomainFQDN = Nothing
            strComputerName = Nothing
            strBasicAclRightsDecoded = Nothing
            strSharedFolderNameOnResource = Nothing
            strSpecialPermissionList = Nothing
        End Try
    End Sub
#End If

    ''' <summary>
    ''' Turns one ACE's FileSystemRights into a single basic category name.
    ''' InterpretAccesMaskEffectiveRights first renders the mask as text, then GetBasicCategory
    ''' looks that text up among its fixed right lists. The result is a name such as "Modify", or an
    ''' empty string when no list matches; in that case blnIsSpecialAce is True and
    ''' strSpecialAceControlString holds the decoded text. If the decode throws, the error is logged
    ''' and the empty string is returned.
    ''' </summary>
    Private Function InterpretAccessMaskBasicRights(ByVal strAceRigths As FileSystemRights, ByRef blnIsSpecialAce As Boolean, ByRef strSpecialAceControlString As String) As String
        Dim strAceStringRepresentation As String = String.Empty
        Dim strBasicAclRightsDecodedAllowed As String = String.Empty
        Try
            '''''Interpret the access mask to retrieve the ACE rights
            strBasicAclRightsDecodedAllowed = String.Empty
            ' The value is set to empty just before this test, so the decode runs on every call.
            If String.IsNullOrEmpty(strBasicAclRightsDecodedAllowed) Then
                ' Produces the '#'-joined right list that GetBasicCategory compares against, so
                ' its spelling, order and trailing '#' must match the lists there exactly.
                strBasicAclRightsDecodedAllowed = InterpretAccesMaskEffectiveRights(strAceRigths)
                ' GetBasicCategory resets blnIsSpecialAce to False itself, so a True left by an
                ' earlier call does not carry over. strSpecialAceControlString, however, is
                ' written only when the rights are special; on a basic match it keeps whatever the
                ' caller passed in.
                strBasicAclRightsDecodedAllowed = GetBasicCategory(strBasicAclRightsDecodedAllowed, blnIsSpecialAce, strSpecialAceControlString)
            End If

        Catch objException As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "InterpretAccessMaskBasicRights")
        End Try
        Return strBasicAclRightsDecodedAllowed
    End Function
    ''' <summary>
    ''' Same pipeline as InterpretAccessMaskBasicRights, but through GetBasicCategorySpecial. The
    ''' result is therefore a '#'-terminated list such as "Modify#", or the READ and WRITE constants
    ''' as two entries, rather than a single name. Special rights give an empty string, the flag
    ''' set, and the decoded text in strSpecialAceControlString.
    ''' </summary>
    Private Function InterpretAccessMaskBasicRights_Special(ByVal strAceRigths As FileSystemRights, ByRef blnIsSpecialAce As Boolean, ByRef strSpecialAceControlString As String) As String
        Dim strAceStringRepresentation As String = String.Empty
        Dim strBasicAclRightsDecodedAllowed As String = String.Empty
        Try
            '''''Interpret the access mask to retrieve the ACE rights
            strBasicAclRightsDecodedAllowed = String.Empty
            If String.IsNullOrEmpty(strBasicAclRightsDecodedAllowed) Then
                strBasicAclRightsDecodedAllowed = InterpretAccesMaskEffectiveRights(strAceRigths)
                ' GetBasicCategorySpecial clears blnIsSpecialAce at its start, so the flag tested
                ' on the next line comes from this call only.
                strBasicAclRightsDecodedAllowed = GetBasicCategorySpecial(strBasicAclRightsDecodedAllowed, blnIsSpecialAce, strSpecialAceControlString)
                ' Guarantees an empty result whenever the rights did not match a basic set, so
                ' callers can test either the flag or the empty string.
                If blnIsSpecialAce = True Then strBasicAclRightsDecodedAllowed = String.Empty
            End If

        Catch objException As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "InterpretAccessMaskBasicRights_Special")
        End Try
        Return strBasicAclRightsDecodedAllowed
    End Function
    ''' <summary>
    ''' Used for the default reports: it maps to a single category name like
    ''' InterpretAccessMaskBasicRights. The result is explicitly blanked when the rights are
    ''' special, so a non-empty return is always one of the fixed category names from
    ''' GetBasicCategory.
    ''' </summary>
    Private Function InterpretAccessMaskBasicRightsForDefaultreports(ByVal strAceRigths As FileSystemRights, ByRef blnIsSpecialAce As Boolean, ByRef strSpecialAceControlString As String) As String
        Dim strAceStringRepresentation As String = String.Empty
        Dim strBasicAclRightsDecodedAllowed As String = String.Empty
        Try
            '''''Interpret the access mask to retrieve the ACE rights
            strBasicAclRightsDecodedAllowed = String.Empty
            If String.IsNullOrEmpty(strBasicAclRightsDecodedAllowed) Then
                strBasicAclRightsDecodedAllowed = InterpretAccesMaskEffectiveRights(strAceRigths)
                strBasicAclRightsDecodedAllowed = GetBasicCategory(strBasicAclRightsDecodedAllowed, blnIsSpecialAce, strSpecialAceControlString)
                ' On a special ACE the caller gets an empty string and must read
                ' strSpecialAceControlString for the individual rights.
                If blnIsSpecialAce = True Then strBasicAclRightsDecodedAllowed = String.Empty
            End If

        Catch objException As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "InterpretAccessMaskBasicRightsForDefaultreports")
        End Try
        Return strBasicAclRightsDecodedAllowed
    End Function

    ''' <summary>
    ''' Maps an already decoded right list to a category by whole-string comparison against fixed
    ''' sequences of right names, each ending in '#'. Because the whole string must match, order and
    ''' the trailing '#' matter, and one extra or missing right makes the ACE special. Each If is
    ''' tested independently, but the lists all differ, so at most one sets strBasicCategory.
    ''' Example: "Traverse Folder / Execute File#List Folder / Read Data#Read Attributes#Read
    ''' Extended Attributes#Read Permissions#" returns "Read and Execute (List Folder Contents)".
    ''' The same text without "Read Permissions#" returns "" with blnIsSpecial True.
    ''' </summary>
    Public Function GetBasicCategory(ByVal strAceRight As String, ByRef blnIsSpecial As Boolean, ByRef SpecialPermissions As String) As String
        Dim strBasicCategory As String = String.Empty
        Try
            ' Reset first so the flag reflects only this call; SpecialPermissions is left
            ' untouched unless no category matches.
            blnIsSpecial = False
            ' InvariantCultureIgnoreCase lets this list match regardless of letter case, e.g.
            ' "read attributes" in place of "Read Attributes".
            If String.Equals(strAceRight, "List Folder / Read Data#Read Attributes#Read Extended Attributes#Read Permissions#", StringComparison.InvariantCultureIgnoreCase) = True Then
                strBasicCategory = "Read"
            End If

            ' The write set has no Read Permissions entry, so a write ACE that also carries Read
            ' Permissions does not land here and ends up special.
            If String.Equals(strAceRight, "Create Files / Write Data#Create Folders / Append Data#Write Attributes#Write Extended Attributes#", StringComparison.InvariantCultureIgnoreCase) = True Then
                strBasicCategory = WRITE

            End If

            ' This test and the Full Control test below use the default ordinal comparison, so
            ' they match only when the casing is exactly as written, unlike the other categories.
            If String.Equals(strAceRight, "List Folder / Read Data#Read Attributes#Read Extended Attributes#Create Files / Write Data#Create Folders / Append Data#Write Attributes#Write Extended Attributes#Read Permissions#") = True Then
                strBasicCategory = READ_AND_WRITE
            End If

            ' Read and write plus "Traverse Folder / Execute File#" at the front; without
            ' "Delete#" this stays below Modify.
            If String.Equals(strAceRight, "Traverse Folder / Execute File#List Folder / Read Data#Read Attributes#Read Extended Attributes#Create Files / Write Data#Create Folders / Append Data#Write Attributes#Write Extended Attributes#Read Permissions#", StringComparison.InvariantCultureIgnoreCase) = True Then
                strBasicCategory = "Read,Write and Execute"
            End If

            ' Read plus Traverse Folder / Execute File, with no write rights; the name covers both
            ' the file and folder views of this set.
            If String.Equals(strAceRight, "Traverse Folder / Execute File#List Folder / Read Data#Read Attributes#Read Extended Attributes#Read Permissions#", StringComparison.InvariantCultureIgnoreCase) = True Then
                strBasicCategory = "Read and Execute (List Folder Contents)"
            End If

            ' Modify is the Read,Write and Execute list with "Delete#" placed just before "Read
            ' Permissions#"; that position matters because the whole string is compared.
            If String.Equals(strAceRight, "Traverse Folder / Execute File#List Folder / Read Data#Read Attributes#Read Extended Attributes#Create Files / Write Data#Create Folders / Append Data#Write Attributes#Write Extended Attributes#Delete#Read Permissions#", StringComparison.InvariantCultureIgnoreCase) = True Then
                strBasicCategory = "Modify"
            End If

            ' Full Control additionally needs Delete Subfolders and Files, Change Permissions and
            ' Take Ownership, in exactly this order, and is case-sensitive.
            If String.Equals(strAceRight, "Traverse Folder / Execute File#List Folder / Read Data#Read Attributes#Read Extended Attributes#Create Files / Write Data#Create Folders / Append Data#Write Attributes#Write Extended Attributes#Delete Subfolders and Files#Delete#Read Permissions#Change Permissions#Take Ownership#") = True Then
                strBasicCategory = "Full Control"
            End If

            ' An empty category means no list matched. The caller gets "" back, the flag set, and
            ' the raw decoded text in SpecialPermissions, so the individual rights are still
            ' available.
            If String.IsNullOrEmpty(strBasicCategory) Then
                blnIsSpecial = True
                SpecialPermissions = strAceRight

            End If

        Catch objException As Exception
            ' After an exception the flag and category hold whatever was set before it, and the
            ' function still returns normally with that category.
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetBasicCategory")
        End Try
        Return strBasicCategory
    End Function
    ''' <summary>
    ''' Same matching as GetBasicCategory, but the result is built in a StringBuilder as category
    ''' names, each followed by "#", e.g. "Modify#". The read-and-write set is the one case that
    ''' yields two entries, the READ and WRITE constants each followed by "#". For that set
    ''' strBasicCategoryDecoded holds "Read and Write", but only the builder's text is returned.
    ''' Since at most one list matches, every other match yields exactly one entry.
    ''' </summary>
    Public Function GetBasicCategorySpecial(ByVal strAceRight As String, ByRef blnIsSpecial As Boolean, ByRef SpecialPermissions As String) As String
        Dim strBasicCategoryDecoded As String = String.Empty
        Dim sb As StringBuilder = New StringBuilder()
        ' Appended after every category, so a non-empty result always ends in "#" and can be split
        ' on it.
        Dim strSeperator As String = "#"
        Try
            blnIsSpecial = False

            ' Case-insensitive like the other sets, except read-and-write and Full Control below,
            ' which use the ordinal default.
            If String.Equals(strAceRight, "List Folder / Read Data#Read Attributes#Read Extended Attributes#Read Permissions#", StringComparison.InvariantCultureIgnoreCase) = True Then
                strBasicCategoryDecoded = "Read"
                sb.Append(strBasicCategoryDecoded).Append(strSeperator)
            End If

            If String.Equals(strAceRight, "Create Files / Write Data#Create Folders / Append Data#Write Attributes#Write Extended Attributes#", StringComparison.InvariantCultureIgnoreCase) = True Then
                strBasicCategoryDecoded = WRITE
                sb.Append(strBasicCategoryDecoded).Append(strSeperator)
            End If

            If String.Equals(strAceRight, "List Folder / Read Data#Read Attributes#Read Extended Attributes#Create Files / Write Data#Create Folders / Append Data#Write Attributes#Write Extended Attributes#Read Permissions#") = True Then
                strBasicCategoryDecoded = "Read and Write"
                ' Emits READ and WRITE as separate entries instead of the combined name, so a
                ' caller splitting on "#" sees both basic rights.
                sb.Append(READ).Append(strSeperator).Append(WRITE).Append(strSeperator)
            End If

            If String.Equals(strAceRight, "Traverse Folder / Execute File#List Folder / Read Data#Read Attributes#Read Extended Attributes#Create Files / Write Data#Create Folders / Append Data#Write Attributes#Write Extended Attributes#Read Permissions#", StringComparison.InvariantCultureIgnoreCase) = True Then
                strBasicCategoryDecoded = "Read,Write and Execute"
                sb.Append(strBasicCategoryDecoded).Append(strSeperator)
            End If

            If String.Equals(strAceRight, "Traverse Folder / Execute File#List Folder / Read Data#Read Attributes#Read Extended Attributes#Read Permissions#", StringComparison.InvariantCultureIgnoreCase) = True Then
                strBasicCategoryDecoded = "Read and Execute (List Folder Contents)"
                sb.Append(strBasicCategoryDecoded).Append(strSeperator)
            End If

            If String.Equals(strAceRight, "Traverse Folder / Execute File#List Folder / Read Data#Read Attributes#Read Extended Attributes#Create Files / Write Data#Create Folders / Append Data#Write Attributes#Write Extended Attributes#Delete#Read Permissions#", StringComparison.InvariantCultureIgnoreCase) = True Then
                strBasicCategoryDecoded = "Modify"
                sb.Append(strBasicCategoryDecoded).Append(strSeperator)
            End If

            If String.Equals(strAceRight, "Traverse Folder / Execute File#List Folder / Read Data#Read Attributes#Read Extended Attributes#Create Files / Write Data#Create Folders / Append Data#Write Attributes#Write Extended Attributes#Delete Subfolders and Files#Delete#Read Permissions#Change Permissions#Take Ownership#") = True Then
                strBasicCategoryDecoded = "Full Control"
                sb.Append(strBasicCategoryDecoded).Append(strSeperator)
            End If

            ' An empty builder means no list matched: the flag is set, SpecialPermissions gets the
            ' decoded text, and "" is returned.
            If String.IsNullOrEmpty(sb.ToString()) Then
                blnIsSpecial = True
                SpecialPermissions = strAceRight

            End If

        Catch objException As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetBasicCategorySpecial")
        End Try
        ' Returned outside the Try, so after a logged exception the caller receives whatever
        ' entries were appended before it.
        Return sb.ToString()
    End Function
    ''' <summary>
    ''' Runs the built-in search over shares given as parallel arrays. For index i,
    ''' varShareFoldersList(i) is the UNC path, varEnumShareFolderslevel(i) a flag read with CBool,
    ''' varSubFolderlevelList(i) a depth read with CLng and varShareDomainList(i) the domain. All
    ''' four go to SearchSubFolderPermissions together. Both table names are stored in class fields
    ''' before any share is processed. Any exception, including a failed conversion or a shorter
    ''' array, is logged once and ends the whole loop, so later shares are not searched.
    ''' </summary>
    Public Sub SearchSharedFolderPermissions(ByVal varShareFoldersList() As Object, ByVal varEnumShareFolderslevel() As Object, ByVal varSubFolderlevelList() As Object, ByVal strTableName1 As String, ByVal strTableName2 As String, ByVal blnHideIdenticalPermissons As Boolean, ByVal varShareDomainList() As Object)
        Dim strCurrentServerName As String = String.Empty
        Try
            ' Sets the mouse cursor to the arrow before the search begins.
            Cursor.Current = Cursors.Arrow
            strMainTableName = strTableName1
            strSecurityTableName = strTableName2
            ' The range stops at GetUpperBound(0) - 1: for arrays with upper bound 3, entries 0, 1
            ' and 2 are searched. An empty array, with upper bound -1, gives 0 To -2, so no share
            ' is searched.
            For intShareLoop As Integer = 0 To varShareFoldersList.GetUpperBound(0) - 1
                ' The abort flag is read only here, between shares; a search already running
                ' inside SearchSubFolderPermissions is not stopped by this check.
                If blnUserAbort = True Then Exit For
                strCurrentServerName = GetServerNameFromUNCPath(CStr(varShareFoldersList(intShareLoop)))
                ' String.Compare with default settings is case-sensitive, so the same server
                ' written in different case counts as a change. On a change, the cached domain
                ' controller, server name, domain name and both localized principal names are
                ' emptied together.
                If String.Compare(strCurrentServerName, AssignedServerName) <> 0 Then
                    AssignedDomainController = String.Empty
                    AssignedServerName = String.Empty
                    AssignedDomainName = String.Empty
                    LanguageSpecificSID_Everyone = String.Empty
                    LanguageSpecificWellKnownSid_Authenticated_Users = String.Empty
                End If
                ''Control with local lists is required as different servers have
                ''different principals. When server is different from the previous lists need to be built again
                dctSelectedAccounts = GetAccountsToSearch(ReportName)
                ' The server name comes from the share path itself. The enumeration flag and depth
                ' are converted here; a value that cannot convert throws and ends the loop through
                ' the Catch below.
                SearchSubFolderPermissions(strCurrentServerName, CStr(varShareFoldersList(intShareLoop)), CBool(varEnumShareFolderslevel(intShareLoop)), CLng(varSubFolderlevelList(intShareLoop)), blnHideIdenticalPermissons, CStr(varShareDomainList(intShareLoop)))
            Next intShareLoop
        Catch objException As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchShareFoldersPermissions")
        End Try

    End Sub

    ''' <summary>
    ''' Records the permissions of one file or folder. It reads the object's security descriptor
    ''' through NetworkHost, resolves the owner, decides the object type and derives the share and
    ''' object names used in the report. When IsEqualACE_File returns False, it writes a property
    ''' row and then, only if that write succeeds, the permission rows. Otherwise it writes a "Same
    ''' as parent" row unless identical permissions are hidden. The class field strShareFolder must
    ''' hold the current share root before this is called.
    ''' </summary>
    Private Sub SearchFileObjectPermission(ByVal strServerName As String, ByVal strFileObject As String, ByVal blnHideIdenticalPermissons As Boolean)
        Dim objFS As FileSecurity = Nothing
        Dim ReportCollection As AuthorizationRuleCollection = Nothing
        Dim objAce As Object = Nothing
        Dim objAceRule As Object = Nothing
        Dim strAccountPrincipalTypeAceIsAssignedTo As String = String.Empty
        Dim strShareFolderName As String = String.Empty
        Dim strShareSubFolderName As String = String.Empty
        Dim strTempFileName As String = String.Empty
        Dim strInheritance As String = String.Empty
        Dim strInheritThisObjectFolderOnly As String = String.Empty
        Dim strFolderSpecificPermissionToReport As String = String.Empty
        Dim strFileObjectType As String = String.Empty
        Dim strTypeOfEntity As String = String.Empty
        Dim strOwnerName As String = String.Empty

        Try
            objFS = NetworkHost.GetFileSecurity(strFileObject)
            ' Both explicit and inherited rules are requested, with identities as
            ' SecurityIdentifier values rather than account names.
            ReportCollection = objFS.GetAccessRules(True, True, GetType(SecurityIdentifier))


            ' GetFileOwnerName fills strOwnerName through its ByRef parameter, using the server
            ' name for the lookup.
            GetFileOwnerName(objFS, strServerName, strOwnerName)
            ' Sets strFileObjectType, which the branches below compare with TYPE_FILE and
            ' TYPE_FOLDER.
            CheckResourceType(strFileObject, strFileObjectType)
            ' The share name comes from the class field strShareFolder, not from strFileObject.
            ' Path.GetFileName then keeps only its last segment, so every object under one share
            ' reports the same share name.
            strShareFolderName = GetShareFolderNameFromUNCPath(strShareFolder)
            strShareFolderName = System.IO.Path.GetFileName(strShareFolderName)
            ' For any type other than TYPE_FILE and TYPE_FOLDER, strShareSubFolderName and
            ' strTempFileName stay empty, and the empty name is what gets saved.
            If strFileObjectType = TYPE_FILE Then
                GetShareFolderNameFromUNCPathForFile(strFileObject, strShareSubFolderName)
                ' Only the last segment of the path that GetShareFolderNameFromUNCPathForFile
                ' fills in is used as the file name.
                strTempFileName = System.IO.Path.GetFileName(strShareSubFolderName)
            ElseIf strFileObjectType = TYPE_FOLDER Then
                ' Ordinal, case-sensitive equality: the share root is recognised only when the
                ' path matches strShareFolder exactly; any other spelling is handled as a
                ' subfolder.
                If String.Equals(strShareFolder, strFileObject) Then
                    ''''If it is the same then is the top folder of the share.
                    strShareSubFolderName = strShareFolder
                    strTempFileName = GetShareFolderNameFromUNCPath(strFileObject)
                    strTempFileName = System.IO.Path.GetFileName(strTempFileName)
                Else
                    ' For a subfolder, the parent directory of the share-relative path is taken,
                    ' forward slashes become backslashes and "\\" is prefixed. strTempFileName
                    ' keeps only the folder's own last segment.
                    strShareSubFolderName = GetShareFolderNameFromUNCPath(strFileObject)
                    strShareSubFolderName = System.IO.Path.GetDirectoryName(strShareSubFolderName).Replace("/", "\")
                    strShareSubFolderName = "\\" & strShareSubFolderName
                    strTempFileName = GetShareFolderNameFromUNCPath(strFileObject)
                    strTempFileName = System.IO.Path.GetFileName(strTempFileName)

                End If
            End If
            '''''Update report
            If Not IsEqualACE_File(strFileObject) Then
                ' The search's own writers (as GetFileListedPermission): the property row in the
                ' search store, then the matching permission rows, only when the row insert reports success.
                If SaveSearchTodb(MainTable, strServerName, strShareFolderName, strTempFileName, strFileObject, strOwnerName, strFileObjectType, "") Then
                    ' Files go to the file-specific splitter; every other type, folders included,
                    ' goes to the dictionary-based splitter. Both receive the same share name,
                    ' object name, path, server and owner.
                    If strFileObjectType = TYPE_FILE Then
                        SeperateBasicandSpecialPermFromFileAccessRules(strShareFolderName, strTempFileName, strFileObject, strServerName, strOwnerName)
                    Else
                        SeperatePrincipalsFromAceListUsingDictionary_FILE(strShareFolderName, strTempFileName, strFileObject, strServerName, strOwnerName)
                    End If
                End If
            Else
                ' With blnHideIdenticalPermissons True, nothing at all is written for an object
                ' that reaches this branch.
                If Not blnHideIdenticalPermissons Then
                    ' Both inheritance columns carry the SAME_AS_PARENT marker, and the
                    ' folder-specific flag is YES.
                    strInheritance = SAME_AS_PARENT
                    strInheritThisObjectFolderOnly = SAME_AS_PARENT
                    strFolderSpecificPermissionToReport = YES
                    ' The insert result is ignored here, so the "Same as parent" row is written even
                    ' if no property row was added.
                    SaveSearchTodb(MainTable, strServerName, strShareFolderName, strTempFileName, strFileObject, strOwnerName, strFileObjectType, "")
                    ' Also receives strFileObjectType, so the marker row is typed as file or
                    ' folder like the property row.
                    StoreSearchBasicPermission(strInheritance, strShareFolderName, strTempFileName, strFileObject, strServerName, strInheritThisObjectFolderOnly, "", "", strFolderSpecificPermissionToReport, strFileObjectType)
                End If
            End If

        Catch objException As System.Exception
            ' Error number 5 is logged with the fixed text "Access is denied" instead of
            ' Err.Description; every other error keeps its own description. The exception does not
            ' propagate, so the caller goes on to its next object.
            If Err.Number = 5 Then
                mGlob.WriteToLog(Err.Number, "Access is denied", "Built-in Reports", " SearchFileObjectPermission")
            Else
                mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", " SearchFileObjectPermission")
            End If
        Finally
            ' Runs on success and failure alike; it only drops local references and writes
            ' nothing.
            objFS = Nothing
            ReportCollection = Nothing
            strShareSubFolderName = Nothing
            strTempFileName = Nothing
            strInheritance = Nothing
            strInheritThisObjectFolderOnly = Nothing
            strFolderSpecificPermissionToReport = Nothing
            strTypeOfEntity = Nothing
        End Try
    End Sub

End Class
