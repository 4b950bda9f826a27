' Builds audit-rule report rows for shared folders and for one security identifier's allow and
' deny entries. SearchShareFileAuditPermissions walks a list of shares. For each share it clears
' cached server, domain and credential values when the server changes, reloads the accounts to
' search, and hands the share to SearchFileAuditPermissions. That method reports the share root
' and then either passes the whole share to ProcessDirectoryWithFileForAudit or reports each
' folder collected down to a depth. GetSharefolderPermissions reads one item's audit rules and
' owner, writes a main row, and then either calls a file or folder splitter or writes a "Same as
' parent" row. SearchAllItemsForAllPrincipalPermissions and
' SearchAllItemsForAllAdvancedPermissions turn one SID's basic and advanced entries, keyed by SID
' plus an Allow/Deny and not-inherited suffix, into compacted rows filtered by the shared
' InheritanceMode.
Imports System.IO
Imports System.Security
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports NTFSAuditorCommon.mGlob

Partial Public Class BuiltinReports

    ''' <summary>
    ''' To Search All Items for permissions of a specific principal
    ''' </summary>
    ''' <param name="ExistingBasicPermDict"></param>
    ''' <param name="ExistingAdvancedPermsDict"></param>
    ''' <param name="Acetypes"></param>
    ''' <param name="SearchObjectSID"></param>
    ''' <param name="strUserName"></param>
    ''' <param name="strFolderpath"></param>
    ''' <param name="strShareName"></param>
    ''' <param name="strShareFolderName"></param>
    ''' <param name="strServerName"></param>
    ''' <param name="objectType"></param>
    Public Function SearchAllItemsForAllPrincipalPermissions(ByRef ExistingBasicPermDict As Dictionary(Of String, String), _
                                                ByRef ExistingAdvancedPermsDict As Dictionary(Of String, String), ByVal Acetypes As List(Of String), _
                                                ByVal SearchObjectSID As String, ByVal strUserName As String, ByVal strFolderpath As String, ByVal strShareName As String, ByVal strShareFolderName As String, ByVal strServerName As String, ByVal objectType As String, ByVal IsBasic As Boolean) As Boolean
        Dim strExistingBasicPermBSIDINHeritance As String = String.Empty

        Dim PresentBaseInheritedAceList As New List(Of String)
        ' Allow rights read under the SID + ALLOW key collect in the inherited list, and those
        ' under SID + "$AllowNI" in the not-inherited list. Both lists are declared outside the
        ' Acetypes loop, so they keep their contents across every pass of that loop.
        Dim PresentBaseInheritedAceListBasic As New List(Of String)
        Dim PresentBaseNotInheritedAceListBasic As New List(Of String)

        ' The Extra lists are created empty here and are only handed on to
        ' SearchAllItemsForAllAdvancedPermissions, which forwards them unchanged to
        ' StoreSearchCompactedPermissions.
        Dim PresentBaseInheritedAceListExtra As New List(Of String)
        Dim PresentBaseNotInheritedAceListExtra As New List(Of String)

        ' Deny counterparts of the basic lists, filled from the SID + DENY and SID + "$DenyNI"
        ' keys and kept apart from the Allow lists so the two ACE types never mix.
        Dim ExistingDenyBasicPermissions As New List(Of String)
        Dim ExistingDenyBasicPermissionsNI As New List(Of String)

        ' Deny results get their own pair of Extra lists, separate from the Allow pair, so
        ' anything added to one pair during the Allow pass never reaches the Deny rows.
        Dim PresentBaseInheritedDenyAceListExtra As New List(Of String)
        Dim PresentBaseNotInheritedDenyAceListExtra As New List(Of String)

        Dim strAce As String
        Dim strExistingBasicPermBSID As String
        Dim lstExistingBasicPerms As List(Of String)
        Dim lstSeperatedACLListNI As List(Of String)
        Dim lstSeperatedACLListDENY As List(Of String)
        Dim lstSeperatedACLListNIDENY As List(Of String)

        Try
            ' Each Acetypes entry runs one Select branch, and values other than ALLOW_ONLY and
            ' DENY_ONLY match no case and do nothing. A repeated entry reuses the already filled
            ' lists, and Contains keeps them free of duplicates, but the two search calls for that
            ' type run again.
            For Each Ace As String In Acetypes
                strExistingBasicPermBSID = String.Empty
                ' A null or empty SID skips every entry, so no key is looked up and no row is
                ' stored for this call.
                If Not String.IsNullOrEmpty(SearchObjectSID) Then
                    Select Case Ace
                        Case ALLOW_ONLY ''"Allow"
                            '' Get all permissions for Basic Permission ..Allow only ..Inherited.
                            If (ExistingBasicPermDict.ContainsKey(SearchObjectSID + ALLOW)) Then
                                ' The stored value is one packed string of basic rights for this
                                ' SID and ACE type; GetSeperatedBasicPermissions splits it into
                                ' separate right names.
                                ExistingBasicPermDict.TryGetValue(SearchObjectSID + ALLOW, strExistingBasicPermBSID)
                                ' A key that is present but holds an empty string adds nothing,
                                ' and the inherited list stays as it was.
                                If (Not String.IsNullOrEmpty(strExistingBasicPermBSID)) Then
                                    lstExistingBasicPerms = New List(Of String)
                                    lstExistingBasicPerms = GetSeperatedBasicPermissions(strExistingBasicPermBSID)
                                    ' Rights are taken only when IsBasicPermission accepts the
                                    ' split list as a whole; otherwise none of them reach the
                                    ' inherited list.
                                    If IsBasicPermission(lstExistingBasicPerms) Then
                                        For Each strAce In lstExistingBasicPerms
                                            ' Contains keeps each right once. For example, a split
                                            ' list of Read, Write, Read adds only Read and Write,
                                            ' and a second pass over the same key adds nothing
                                            ' new.
                                            If Not (PresentBaseInheritedAceListBasic.Contains(strAce)) Then
                                                PresentBaseInheritedAceListBasic.Add(strAce)
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                            strExistingBasicPermBSID = String.Empty
                            '' Get all permissions for Basic Permission ..Allow only ..NotInherited.
                            If (ExistingBasicPermDict.ContainsKey(SearchObjectSID + "$AllowNI")) Then
                                ' Same steps as the inherited lookup above, but the "$AllowNI" key
                                ' holds only the rights that are not inherited.
                                ExistingBasicPermDict.TryGetValue(SearchObjectSID + "$AllowNI", strExistingBasicPermBSID)
                                If (Not String.IsNullOrEmpty(strExistingBasicPermBSID)) Then
                                    lstSeperatedACLListNI = New List(Of String)
                                    lstSeperatedACLListNI = GetSeperatedBasicPermissions(strExistingBasicPermBSID)
                                    If IsBasicPermission(lstSeperatedACLListNI) Then
                                        For Each strAce In lstSeperatedACLListNI
                                            If Not (PresentBaseNotInheritedAceListBasic.Contains(strAce)) Then
                                                PresentBaseNotInheritedAceListBasic.Add(strAce)
                                            End If
                                        Next
                                    End If
                                End If
                            End If

                            ' The advanced search gets both basic lists so that it can still write
                            ' rows when the SID has no advanced entries. ALLOW_ONLY limits it to
                            ' the Allow and "$AllowNI" advanced keys. The full-control search that
                            ' follows works from the raw dictionaries, not from these lists.
                            SearchAllItemsForAllAdvancedPermissions(PresentBaseInheritedAceListBasic, PresentBaseNotInheritedAceListBasic, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, ALLOW_ONLY, strShareName, strShareFolderName, strServerName, objectType, PresentBaseInheritedAceListExtra, PresentBaseNotInheritedAceListExtra, IsBasic)
                            ''''''''END of Code for ACE Allow
                            SearchAllItemsForAllFullControlPermissions(ExistingBasicPermDict, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, ALLOW_ONLY, strShareName, strShareFolderName, strServerName, objectType, IsBasic)

                        ' Deny mirrors the Allow branch, using the DENY and "$DenyNI" keys, the
                        ' two deny lists and DENY_ONLY for both search calls.
                        Case DENY_ONLY ''"Deny"
                            If (ExistingBasicPermDict.ContainsKey(SearchObjectSID + DENY)) Then
                                ExistingBasicPermDict.TryGetValue(SearchObjectSID + DENY, strExistingBasicPermBSID)

                                '' Get all permissions for Basic Permission ..Deny .. Inheried.
                                lstSeperatedACLListDENY = New List(Of String)
                                lstSeperatedACLListDENY = GetSeperatedBasicPermissions(strExistingBasicPermBSID)
                                ' Only a split list that IsBasicPermission accepts is copied, and
                                ' duplicates are dropped in the same way as for Allow.
                                If IsBasicPermission(lstSeperatedACLListDENY) Then
                                    For Each strAce In lstSeperatedACLListDENY
                                        If Not (ExistingDenyBasicPermissions.Contains(strAce)) Then
                                            ExistingDenyBasicPermissions.Add(strAce)
                                        End If
                                    Next
                                End If
                            End If

                            strExistingBasicPermBSID = String.Empty
                            If (ExistingBasicPermDict.ContainsKey(SearchObjectSID + "$DenyNI")) Then
                                ExistingBasicPermDict.TryGetValue(SearchObjectSID + "$DenyNI", strExistingBasicPermBSID)

                                '' Get all permissions for Basic Permission ..Deny ..NotInherited.
                                If (Not String.IsNullOrEmpty(strExistingBasicPermBSID)) Then
                                    lstSeperatedACLListNIDENY = New List(Of String)
                                    ' Not-inherited deny rights are split and filtered in the same
                                    ' way as the inherited ones, but collect in the NI list.
                                    lstSeperatedACLListNIDENY = GetSeperatedBasicPermissions(strExistingBasicPermBSID)
                                    If IsBasicPermission(lstSeperatedACLListNIDENY) Then
                                        For Each strAce In lstSeperatedACLListNIDENY
                                            If Not (ExistingDenyBasicPermissionsNI.Contains(strAce)) Then
                                                ExistingDenyBasicPermissionsNI.Add(strAce)
                                            End If
                                        Next
                                    End If
                                End If
                            End If

                            ' The deny lists take the place of the allow lists in the same
                            ' parameter positions, so the advanced search treats inherited and
                            ' not-inherited deny rights just as it treats allow rights.
                            SearchAllItemsForAllAdvancedPermissions(ExistingDenyBasicPermissions, _
                                                 ExistingDenyBasicPermissionsNI, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, DENY_ONLY, _
                                                  strShareName, strShareFolderName, strServerName, objectType, PresentBaseInheritedDenyAceListExtra, _
                                                 PresentBaseNotInheritedDenyAceListExtra, IsBasic)

                            SearchAllItemsForAllFullControlPermissions(ExistingBasicPermDict, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, DENY_ONLY, _
                                                 strShareName, strShareFolderName, strServerName, objectType, IsBasic)
                    End Select
                End If

            Next
        Catch ex As Exception
            ' An exception ends the whole Acetypes loop, so any ACE types after the failing one
            ' are not searched; rows already stored stay in place.
            WriteToLog(Err().Number, Err.Description, "Built-in Reports", "SearchAllItemsForAllPrincipalPermissions")
        End Try
    End Function

    ''' <summary>
    ''' Writes at most one inherited and one not-inherited compacted row for one SID and one ACE
    ''' type. Advanced entries are read only when IsBasic is False. A basic-only row is written as a
    ''' fallback when the advanced lookup produced no row but basic rights exist for that half.
    ''' </summary>
    Public Function SearchAllItemsForAllAdvancedPermissions(ByVal PresentBaseInheritedPermissions As List(Of String), ByVal PresentBaseNotInheritedPermissions As List(Of String), _
                                             ByRef HoldingAdvancePerms As Dictionary(Of String, String), _
                                              ByVal Username As String, ByVal strFolderPath As String, ByVal strCurrentSID As String, ByVal InheritanceType As String, ByVal strShareName As String, ByVal strShareFolderName As String, ByVal strServerName As String, ByVal ObjectType As String, ByVal PresentBaseInheritedExtraPermisions As List(Of String), ByVal PresentBaseNotInheritedExtraPermisions As List(Of String), ByVal IsBasic As Boolean) As Boolean
        ' Both lists are filled by the SearchFor... calls below and are reused for the
        ' not-inherited half after being cleared.
        Dim ExistingAdvancedPermissions As New List(Of String)
        Dim ExtraAdvancedPermissions As New List(Of String)
        Dim strExistingAdvancedPermBSID As String = String.Empty
        ' Each flag records that a row was already written for its half, so the fallback for that
        ' half cannot write a second one.
        Dim blnIsFoundinheritedPermission As Boolean = False
        Dim blnIsFoundNotinheritedPermission As Boolean = False
        Dim blnReportProcessedA As Boolean = False
        Dim blnReportProcessedIN As Boolean = False
        Dim blnReportProcessedDNI As Boolean = False
        Try
            ' InheritanceMode chooses which halves may be written: 0 allows both, 1 only the
            ' inherited half, and 2 only the not-inherited half. Any other value sets no flag, so
            ' every store condition below is False and nothing is written.
            If InheritanceMode = 0 Then
                blnReportProcessedA = True
            ElseIf InheritanceMode = 1 Then
                blnReportProcessedIN = True
            ElseIf InheritanceMode = 2 Then
                blnReportProcessedDNI = True
            End If
            ' An InheritanceType other than ALLOW_ONLY or DENY_ONLY matches no case and writes
            ' nothing.
            Select Case InheritanceType
                Case ALLOW_ONLY
                    If Not IsBasic Then
                        If (HoldingAdvancePerms.ContainsKey(strCurrentSID + ALLOW)) Then
                            HoldingAdvancePerms.TryGetValue(strCurrentSID + ALLOW, strExistingAdvancedPermBSID)
                            If (Not String.IsNullOrEmpty(strExistingAdvancedPermBSID)) Then
                                ' Only the inherited Allow lookup uses
                                ' SearchForAllEqualityPermissions; the other three lookups use
                                ' SearchForEqualityPermissions. Each gets the packed advanced
                                ' rights and fills the existing and extra lists.
                                SearchForAllEqualityPermissions(AdvancedPermissions, strCurrentSID, strExistingAdvancedPermBSID, ExistingAdvancedPermissions, ExtraAdvancedPermissions)
                                If (blnReportProcessedA Or blnReportProcessedIN) Then
                                    ' The row is written when either basic inherited rights or
                                    ' matched advanced rights exist. If both are empty, nothing is
                                    ' written, and the fallback below cannot fire either, because
                                    ' it also needs basic inherited rights.
                                    If PresentBaseInheritedPermissions.Count > 0 OrElse ExistingAdvancedPermissions.Count > 0 Then
                                        ' Inherited rows pass YES with marker "I", and
                                        ' not-inherited rows pass NO with NOTINHERITED. Across all
                                        ' StoreSearchCompactedPermissions calls, only these two values and the Allow/Deny
                                        ' constant change.
                                        StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, ExistingAdvancedPermissions, ExtraAdvancedPermissions, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALLOW_ONLY, YES, ObjectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                                        blnIsFoundinheritedPermission = True
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' Reached in effect only when the advanced lookup was skipped: IsBasic True, a
                    ' missing key or an empty value. For example, with IsBasic True,
                    ' InheritanceMode 1 and basic inherited rights {Read}, the block above is
                    ' skipped, so this writes one row with YES, "I" and empty advanced lists.
                    If (blnReportProcessedA Or blnReportProcessedIN) AndAlso PresentBaseInheritedPermissions.Count > 0 AndAlso _
                        Not blnIsFoundinheritedPermission Then
                        If Not blnIsFoundinheritedPermission Then
                            StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, ExistingAdvancedPermissions, ExtraAdvancedPermissions, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALLOW_ONLY, YES, ObjectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                        End If
                    End If

                    ''''''For Not Inherited file and folder Permissions
                    ExistingAdvancedPermissions.Clear()
                    ' With the line above, both lists are emptied so that advanced rights matched
                    ' for the inherited half do not appear again in the NOTINHERITED row.
                    ExtraAdvancedPermissions.Clear()
                    strExistingAdvancedPermBSID = String.Empty
                    If Not IsBasic Then
                        If (HoldingAdvancePerms.ContainsKey(strCurrentSID + "$AllowNI")) Then
                            HoldingAdvancePerms.TryGetValue(strCurrentSID + "$AllowNI", strExistingAdvancedPermBSID)
                            If (Not String.IsNullOrEmpty(strExistingAdvancedPermBSID)) Then
                                SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, strExistingAdvancedPermBSID, ExistingAdvancedPermissions, ExtraAdvancedPermissions)
                                ' The not-inherited half is written only when InheritanceMode is 0
                                ' or 2, and it is marked NO with the NOTINHERITED marker.
                                If (blnReportProcessedA Or blnReportProcessedDNI) Then
                                    If PresentBaseNotInheritedPermissions.Count > 0 OrElse ExistingAdvancedPermissions.Count > 0 Then
                                        StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, ExistingAdvancedPermissions, ExtraAdvancedPermissions, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALLOW_ONLY, NO, ObjectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                                        blnIsFoundNotinheritedPermission = True
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' Not-inherited fallback, following the same rule as the inherited one: it
                    ' writes a basic-only row only if no not-inherited row was written above and
                    ' basic not-inherited rights exist.
                    If (blnReportProcessedA Or blnReportProcessedDNI) AndAlso PresentBaseNotInheritedPermissions.Count > 0 AndAlso _
                        Not blnIsFoundNotinheritedPermission Then
                        StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, ExistingAdvancedPermissions, ExtraAdvancedPermissions, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALLOW_ONLY, NO, ObjectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                    End If

                    '''''''''Deny
                Case DENY_ONLY
                    ' Deny repeats the Allow logic with the DENY and "$DenyNI" keys and DENY_ONLY.
                    ' The found flags start False in every call, and only one case runs per call,
                    ' so nothing carries over from an Allow search.
                    If Not IsBasic Then
                        If (HoldingAdvancePerms.ContainsKey(strCurrentSID + DENY)) Then
                            HoldingAdvancePerms.TryGetValue(strCurrentSID + DENY, strExistingAdvancedPermBSID)
                            If (Not String.IsNullOrEmpty(strExistingAdvancedPermBSID)) Then
                                SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, strExistingAdvancedPermBSID, ExistingAdvancedPermissions, ExtraAdvancedPermissions)
                                If (blnReportProcessedA Or blnReportProcessedIN) Then
                                    If PresentBaseInheritedPermissions.Count > 0 OrElse ExistingAdvancedPermissions.Count > 0 Then
                                        StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, ExistingAdvancedPermissions, ExtraAdvancedPermissions, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, DENY_ONLY, YES, ObjectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                                        blnIsFoundinheritedPermission = True
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' Inherited deny fallback, which writes a basic-only row under the same
                    ' conditions as the Allow one.
                    If (blnReportProcessedA Or blnReportProcessedIN) AndAlso PresentBaseInheritedPermissions.Count > 0 AndAlso _
                        Not blnIsFoundinheritedPermission Then
                        StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, ExistingAdvancedPermissions, ExtraAdvancedPermissions, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, DENY_ONLY, YES, ObjectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                    End If

                    ' The lists are cleared again so that deny rights matched for the inherited
                    ' half stay out of the NOTINHERITED deny row.
                    ExistingAdvancedPermissions.Clear()
                    ExtraAdvancedPermissions.Clear()
                    strExistingAdvancedPermBSID = String.Empty
                    If Not IsBasic Then
                        If (HoldingAdvancePerms.ContainsKey(strCurrentSID + "$DenyNI")) Then
                            HoldingAdvancePerms.TryGetValue(strCurrentSID + "$DenyNI", strExistingAdvancedPermBSID)
                            If (Not String.IsNullOrEmpty(strExistingAdvancedPermBSID)) Then
                                SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, strExistingAdvancedPermBSID, ExistingAdvancedPermissions, ExtraAdvancedPermissions)
                                If (blnReportProcessedA Or blnReportProcessedDNI) Then
                                    If PresentBaseNotInheritedPermissions.Count > 0 OrElse ExistingAdvancedPermissions.Count > 0 Then
                                        StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, ExistingAdvancedPermissions, ExtraAdvancedPermissions, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, DENY_ONLY, NO, ObjectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                                        blnIsFoundNotinheritedPermission = True
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' Not-inherited deny fallback; like the others, it runs only when no row was
                    ' written for this half.
                    If (blnReportProcessedA Or blnReportProcessedDNI) AndAlso PresentBaseNotInheritedPermissions.Count > 0 _
                        AndAlso Not blnIsFoundNotinheritedPermission Then
                        StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, ExistingAdvancedPermissions, ExtraAdvancedPermissions, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, DENY_ONLY, NO, ObjectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                    End If
            End Select
        Catch ex As Exception
            ' Rows stored before an exception stay in place, and the halves after the failing call
            ' are not processed.
            WriteToLog(Err().Number, Err.Description, "Built-in Reports", "SearchAlItemsForAdvancedPermissions")
        End Try
    End Function

    ''' <summary>
    ''' For each share this resolves the server, clears cached server and domain values if the
    ''' server changed, reloads dctSelectedAccounts, then searches. The four arrays are read in parallel by index J.
    ''' </summary>
    Public Sub SearchShareFileAuditPermissions(ByVal varShareFoldersList() As Object, ByVal varEnumShareFolderslevel() As Object, ByVal varSubFolderlevelList() As Object, ByVal strTableName1 As String, _
                       ByVal strTableName2 As String, ByVal blnHideIdenticalPermissons As Boolean, ByVal varShareDomainList() As Object)
        Dim strServerName As String = String.Empty
        Dim J As Integer
        Try

            ' The table names are kept in shared fields rather than passed on, because the methods
            ' called below take no table name argument.
            strMainTableName = strTableName1
            strSecurityTableName = strTableName2
            ' The loop stops one short of the upper bound. Arrays with upper bound 2 give J = 0
            ' and 1 only, and an upper bound of 0 gives no pass. The other three arrays are read
            ' with the same J, so each must be at least as long as the share list, or the
            ' resulting exception ends the loop.
            For J = 0 To varShareFoldersList.GetUpperBound(0) - 1
                strServerName = GetServerNameFromUNCPath(CStr(varShareFoldersList(J)))

                ' String.Compare here is case-sensitive, so the same server written in a different
                ' case also clears the cached controller, domain and credentials.
                If (String.Compare(strServerName, AssignedServerName) <> 0) Then
                    AssignedDomainController = String.Empty
                    AssignedServerName = String.Empty
                    AssignedDomainName = String.Empty
                    strDomainUserName = String.Empty
                    strDomainPassword = String.Empty
                End If
                ' The accounts dictionary is reloaded for every share, even when the server is
                ' unchanged, and replaces the previous one.
                dctSelectedAccounts = GetAccountsToSearch(ReportName) ''Insert table data into disctionary

                ' CBool and CLng convert the Object entries. A value that cannot be converted
                ' throws, and because the Try encloses the loop, the remaining shares are skipped.
                ' Errors inside SearchFileAuditPermissions are caught there and do not stop the
                ' loop.
                SearchFileAuditPermissions(strServerName, CStr(varShareFoldersList(J)), CBool(varEnumShareFolderslevel(J)), CLng(varSubFolderlevelList(J)), blnHideIdenticalPermissons, CStr(varShareDomainList(J)))
            Next
        Catch ex As Exception
            WriteToLog(Err().Number, Err.Description, "Built-in Reports", "SearchShareFilePermissions")
        End Try

    End Sub
    ''' <summary>
    ''' Writes rows for the share root, then either hands the share to
    ''' ProcessDirectoryWithFileForAudit or walks the folders TraverseSubFolders collects down to
    ''' varSubFolderlevel. blnIsEnumFolderslevel is used only in the depth-0 path.
    ''' </summary>
    Private Sub SearchFileAuditPermissions(ByVal strServerName As String, ByVal strShareFolderPAth As String, ByVal blnIsEnumFolderslevel As Boolean, ByVal varSubFolderlevel As Long, ByVal blnHideIdenticalPermissons As Boolean, ByVal varDocainName As String)
        ' TraverseSubFolders appends to this list. It starts empty, so if nothing is added, only
        ' the root rows exist for the share.
        Dim allfolders As New List(Of String)
        Dim IsfileFound As Boolean = False
        Dim FSWorker As Object = Nothing
        Dim objUncpath As Object = Nothing
        Dim objUncPath2 As Object = Nothing
        Dim strDomainName As String = String.Empty
        Try
            ' GetSharefolderPermissions compares item paths with strShareFolder to recognise the
            ' share root and takes the share name from it, so it must be set before the first call
            ' below.
            strReportRootFolder = strShareFolderPAth
            strShareFolder = strShareFolderPAth
            SetReportsRichTextInfo(strReportRootFolder, strReportRootFolder, "")
            ' The root's rows are written first on both paths below.
            GetSharefolderPermissions(strServerName, strReportRootFolder, blnHideIdenticalPermissons)
            ' Only 0 takes this path. Any other value, negative included, collects folders with
            ' TraverseSubFolders instead.
            If varSubFolderlevel = 0 Then
                ProcessDirectoryWithFileForAudit(strReportRootFolder, strServerName, blnHideIdenticalPermissons, blnIsEnumFolderslevel)
            Else
                TraverseSubFolders(strShareFolderPAth, varSubFolderlevel, allfolders)
                For Each folder As String In allfolders
                    ' Only the last segment of each folder path is passed on; for example, a path
                    ' ending in \Data\Finance gives Finance.
                    SetReportsRichTextInfo(strReportRootFolder, IO.Path.GetFileName(folder), "")
                    ' The root was already reported above, so if TraverseSubFolders returned it, it is skipped
                    ' to avoid a duplicate row.
                    If Not String.Equals(strReportRootFolder, folder) Then
                        GetSharefolderPermissions(strServerName, folder, blnHideIdenticalPermissons)
                    End If
                Next
            End If
        Catch ex As Exception
            ' Error number 5 is logged with the fixed text "Access is denied", and any other
            ' number keeps its own description. Because the error is caught here, only the rest of
            ' this share is lost, and the caller moves on to the next share.
            If Err().Number = 5 Then
                WriteToLog(Err().Number, "Access is denied", "Built-in Reports", "SearchSubFilePermissions")
            Else
                WriteToLog(Err().Number, Err.Description, "Built-in Reports", "SearchSubFilePermissions")
            End If

        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Reads the audit rules and owner of one file or folder and writes its rows. If IsEqualACEForAudit is
    ''' False, the main row is written and, when SaveSearchTodb returns True, SeperateBasicandSpecialPermFromAceFileListForFile (file) or SeperateBasicandSpecialPermFromAceListForFolder (folder) follows.
    ''' If IsEqualACEForAudit is True, a "Same as parent" row is written unless blnHideIdenticalPermissons is
    ''' set.
    ''' </summary>
    Private Sub GetSharefolderPermissions(strServerName As String, ByVal strShareFolderPAth As String, ByVal blnHideIdenticalPermissons As Boolean)
        Dim FSsecurity As System.Security.AccessControl.FileSecurity = Nothing
        Dim objFileAccesscontrol As System.Security.AccessControl.AuthorizationRuleCollection = Nothing
        Dim sec As Object = Nothing
        Dim AccessRule As Object = Nothing
        Dim strAccessControlName As String = String.Empty
        Dim strCurrentFolderName As String = String.Empty
        Dim strShareName As String = String.Empty
        Dim strShareFolderName As String = String.Empty
        Dim strFoldersNOTInheritedAccessRight As String = String.Empty
        Dim strInheritedFrom As String = String.Empty
        Dim strFoldersDeniedInheritedAccessRight As String = String.Empty
        Dim strFoldersAllowInheritedAccessRight As String = String.Empty
        Dim strFolderType As String = String.Empty
        Dim strOwnerName As String = String.Empty
        Try
            ' Only the Audit and Owner sections are requested, so access rules are not read here.
            ' GetAuditRules(True, True, ...) returns both explicit and inherited audit rules, with
            ' identities as SecurityIdentifier values.
            FSsecurity = NetworkHost.GetFileSecurity(strShareFolderPAth, AccessControlSections.Audit Or AccessControlSections.Owner)
            objFileAccesscontrol = FSsecurity.GetAuditRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))
            ' The owner name is resolved against strServerName and goes into the main row below.
            GetFileOwnerName(FSsecurity, strServerName, strOwnerName)
            CheckResourceType(strShareFolderPAth, strFolderType)
            ' The share name comes from strShareFolder, the root set by
            ' SearchFileAuditPermissions, not from the item path. Every item of one share
            ' therefore carries the same share name, reduced by GetFileName to its last segment.
            strShareName = GetShareFolderNameFromUNCPath(strShareFolder)
            strShareName = IO.Path.GetFileName(strShareName)
            ' If CheckResourceType yields neither type, strShareFolderName stays empty.
            If strFolderType = TYPE_FILE Then
                ' For a file, the helper fills strCurrentFolderName, and only its last segment
                ' becomes the reported name.
                GetShareFolderNameFromUNCPathForFile(strShareFolderPAth, strCurrentFolderName)
                strShareFolderName = IO.Path.GetFileName(strCurrentFolderName)
            ElseIf strFolderType = TYPE_FOLDER Then
                ' String.Equals compares ordinally and case-sensitively, so a root path written in
                ' a different case or with a trailing separator goes to the subfolder branch.
                If String.Equals(strShareFolder, strShareFolderPAth) Then
                    strCurrentFolderName = strShareFolder
                    strShareFolderName = GetShareFolderNameFromUNCPath(strShareFolderPAth)
                    strShareFolderName = IO.Path.GetFileName(strShareFolderName)
                Else
                    strCurrentFolderName = GetShareFolderNameFromUNCPath(strShareFolderPAth)
                    ' GetDirectoryName drops the last segment and the Replace turns forward
                    ' slashes into backslashes; the next line adds the leading \\ again.
                    strCurrentFolderName = IO.Path.GetDirectoryName(strCurrentFolderName).Replace("/", "\")
                    strCurrentFolderName = "\\" & strCurrentFolderName
                    strShareFolderName = GetShareFolderNameFromUNCPath(strShareFolderPAth)
                    strShareFolderName = IO.Path.GetFileName(strShareFolderName)
                End If
            End If

            ' When this returns False, the item's own rows are written. When it returns True, the
            ' item is reported as "Same as parent" or, if hidden, not at all.
            If Not IsEqualACEForAudit(strShareFolderPAth) Then

                ' The basic and special split runs only when SaveSearchTodb reports success, so a
                ' failed main row leaves no permission rows for the item. Any type other than
                ' TYPE_FILE, including an empty one, takes the folder splitter.
                If SaveSearchTodb(MainTable, strServerName, strShareName, strShareFolderName, strShareFolderPAth, strOwnerName, strFolderType, "") Then
                    If strFolderType = TYPE_FILE Then
                        SeperateBasicandSpecialPermFromAceFileListForFile(strShareName, strShareFolderName, strShareFolderPAth, strServerName, strOwnerName)
                    Else
                        'call this subroutine to get inherited extra permissions of subfolders
                        SeperateBasicandSpecialPermFromAceListForFolder(strShareName, strShareFolderName, strShareFolderPAth, strServerName, strOwnerName)
                    End If
                End If

            Else

                ' This branch writes a placeholder row with "Same as parent" in both rights
                ' columns and YES for inherited. Here SaveSearchTodb's result is not checked before StoreSearchBasicPermission runs.
                If Not blnHideIdenticalPermissons Then
                    strFoldersAllowInheritedAccessRight = SAME_AS_PARENT
                    strFoldersNOTInheritedAccessRight = SAME_AS_PARENT
                    strInheritedFrom = YES
                    SaveSearchTodb(MainTable, strServerName, strShareName, strShareFolderName, strShareFolderPAth, strOwnerName, strFolderType, "")
                    StoreSearchBasicPermission(strFoldersNOTInheritedAccessRight, strShareName, strShareFolderName, strShareFolderPAth, strServerName, strFoldersAllowInheritedAccessRight, "", "", strInheritedFrom, strFolderType)
                End If

            End If

        Catch ex As Exception
            ' Error number 5 is handled as in SearchFileAuditPermissions. Because the error is
            ' caught here, only this item is lost and the caller's folder loop continues.
            If Err().Number = 5 Then
                WriteToLog(Err().Number, "Access is denied", "Built-in Reports", "GetFileListedPermission")
            Else
                WriteToLog(Err().Number, Err.Description, "Built-in Reports", " GetFileListedPermission")
            End If
        Finally
            FSsecurity = Nothing
            objFileAccesscontrol = Nothing
            strCurrentFolderName = Nothing
            strShareFolderName = Nothing
            strFoldersAllowInheritedAccessRight = Nothing
            strFoldersDeniedInheritedAccessRight = Nothing
            strInheritedFrom = Nothing
            strFoldersNOTInheritedAccessRight = Nothing
        End Try
    End Sub
End Class
