' Filters the stored audit entries of one item against the permissions chosen in the GUI and hands
' the matches to the report store. For each owner, group and user SID, the entry routine resolves
' an account name. It then reads the stored basic-permission strings keyed by the SID plus a
' success, failure or all suffix, with an optional not-inherited suffix after it, and splits them
' into entries inside the selected basic set and entries outside it. Those lists go to the
' advanced step. That step looks up the SID's advanced string for the same key, runs the equality
' search, and stores one row for each inheritance kind the selected inheritance mode allows. All
' three methods share the report selection (success, failure and all flags, inheritance mode) and
' the selected BasicPermissions and AdvancedPermissions sets held by the class.
Imports Microsoft.VisualBasic.FileIO
Imports System.Text
Imports NTFSAuditorCommon

Partial Public Class BuiltinReports

#Region "Searching within stroed Permissions extracted for each item for Audit - used from GUI"

    ''' <summary>
    ''' Drives the audit search for one item. It walks the owner, group and user SID dictionaries in
    ''' that order and, for each SID, sends that principal's basic and advanced audit dictionaries
    ''' to one of two search routines. The SID dictionaries are read only for their keys. The share
    ''' name, share folder name, path, server and object type are passed down unchanged. The account
    ''' name handed on is the one resolved from each SID here, not strUserName.
    ''' </summary>
    Private Sub ApplyUnapplicableAuditPermission(ByRef OwnerSIDDict As System.Collections.Generic.Dictionary(Of String, String), ByRef OwnerDictBasicPerms As System.Collections.Generic.Dictionary(Of String, String), ByRef OwnerDictAdvancedPerms As System.Collections.Generic.Dictionary(Of String, String), ByRef GroupSIDDict As System.Collections.Generic.Dictionary(Of String, String), ByRef GroupDictBasicPerms As System.Collections.Generic.Dictionary(Of String, String), ByRef GroupDictAdvancedPerms As System.Collections.Generic.Dictionary(Of String, String), ByRef UserSIDDict As System.Collections.Generic.Dictionary(Of String, String), ByRef UserDictBasicPerms As System.Collections.Generic.Dictionary(Of String, String), ByRef UserDictAdvancedPerms As System.Collections.Generic.Dictionary(Of String, String), ByRef strShareName As String, ByRef strShareFolderName As String, ByVal strFolderPath As String, ByVal strServerName As String, ByVal strUserName As String, ByVal objectType As String)

        Dim strInheritedBasicpermissions As String = String.Empty
        Dim strAdvancedPermissionLocal As String = String.Empty
        Dim strAllObjectUserBasicLocal As String = String.Empty
        Dim strAllObjectUserAdvancedLocal As String = String.Empty
        Dim strCurrentPermissionLocal As String = String.Empty


        'Current Object Inherited Basic Permission Secondary string Collection
        Dim currentUserInheritedSecondaryPermissions As List(Of String) = New List(Of String)()

        'Current Object Inherited Advanced Permission secondary string Collection
        Dim currentUserInheritedSecondaryAdvPermissions As List(Of String) = New List(Of String)

        Dim sbPermissions As StringBuilder = New StringBuilder()

        ' One Try covers all three loops, so an exception on any SID stops the remaining owners,
        ' groups and users for this item; the error is only logged and the routine returns
        ' normally.
        Try

            ' Owners are processed first; an empty key is skipped without a lookup.
            For Each objsid As String In OwnerSIDDict.Keys

                If Not String.IsNullOrEmpty(objsid) Then

                    Dim strcurrbasicperms As String = String.Empty

                    ' Resolves the SID to an account name on strServerName and writes it into
                    ' strcurrbasicperms despite that variable's name. When the name comes back
                    ' empty the SID is skipped and no search runs for it.
                    Call TranslateAccountSidwithouttype(objsid, strServerName, strcurrbasicperms)

                    If Not String.IsNullOrEmpty(strcurrbasicperms) Then

                        ' With at least one advanced permission selected, the per-principal search
                        ' is used, which also matches advanced entries. With none selected, the
                        ' routine for all principal permissions is used instead. Both receive the
                        ' same arguments, including the success, failure and all flags from the
                        ' report selection.
                        If AdvancedPermissions.Count > 0 Then

                            SearchAllItemsForAuditPrincipalPermissions(OwnerDictBasicPerms, OwnerDictAdvancedPerms, AuditReportInfoSelection.IsSuccess, AuditReportInfoSelection.IsFailure, objsid, strcurrbasicperms, strFolderPath, strShareName, strShareFolderName, strServerName, objectType, AuditReportInfoSelection.IsAll)

                        Else

                            SearchAllItemsForAuditAllPrincipalPermissions(OwnerDictBasicPerms, OwnerDictAdvancedPerms, AuditReportInfoSelection.IsSuccess, AuditReportInfoSelection.IsFailure, objsid, strcurrbasicperms, strFolderPath, strShareName, strShareFolderName, strServerName, objectType, AuditReportInfoSelection.IsAll)

                        End If


                    End If
                End If
            Next objsid

            ' Groups go through the same resolve-then-search steps with the group basic and
            ' advanced dictionaries.
            For Each grpsid As String In GroupSIDDict.Keys
                ' Declared inside the loop, so a name resolved for one SID never carries over to
                ' the next one.
                Dim strcurrbasicperms As String = String.Empty

                If Not String.IsNullOrEmpty(grpsid) Then

                    Call TranslateAccountSidwithouttype(grpsid, strServerName, strcurrbasicperms)

                    If Not String.IsNullOrEmpty(strcurrbasicperms) Then

                        If AdvancedPermissions.Count > 0 Then

                            SearchAllItemsForAuditPrincipalPermissions(GroupDictBasicPerms, GroupDictAdvancedPerms, AuditReportInfoSelection.IsSuccess, AuditReportInfoSelection.IsFailure, grpsid, strcurrbasicperms, strFolderPath, strShareName, strShareFolderName, strServerName, objectType, AuditReportInfoSelection.IsAll)

                        Else

                            SearchAllItemsForAuditAllPrincipalPermissions(GroupDictBasicPerms, GroupDictAdvancedPerms, AuditReportInfoSelection.IsSuccess, AuditReportInfoSelection.IsFailure, grpsid, strcurrbasicperms, strFolderPath, strShareName, strShareFolderName, strServerName, objectType, AuditReportInfoSelection.IsAll)

                        End If

                    End If
                End If
            Next


            ' Users come last, with the user basic and advanced dictionaries; the branching on
            ' AdvancedPermissions is the same as for owners and groups.
            For Each usrsid As String In UserSIDDict.Keys
                Dim strcurrbasicperms As String = String.Empty

                If Not String.IsNullOrEmpty(usrsid) Then

                    Call TranslateAccountSidwithouttype(usrsid, strServerName, strcurrbasicperms)

                    If Not String.IsNullOrEmpty(strcurrbasicperms) Then

                        If AdvancedPermissions.Count > 0 Then

                            SearchAllItemsForAuditPrincipalPermissions(UserDictBasicPerms, UserDictAdvancedPerms, AuditReportInfoSelection.IsSuccess, AuditReportInfoSelection.IsFailure, usrsid, strcurrbasicperms, strFolderPath, strShareName, strShareFolderName, strServerName, objectType, AuditReportInfoSelection.IsAll)

                        Else

                            SearchAllItemsForAuditAllPrincipalPermissions(UserDictBasicPerms, UserDictAdvancedPerms, AuditReportInfoSelection.IsSuccess, AuditReportInfoSelection.IsFailure, usrsid, strcurrbasicperms, strFolderPath, strShareName, strShareFolderName, strServerName, objectType, AuditReportInfoSelection.IsAll)

                        End If

                    End If
                End If
            Next

        Catch ex As Exception

            ' Logged under the label SearchAllItemsPermissionFromDictionary rather than this
            ' method's name, so look for that label when tracing a failure here.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAllItemsPermissionFromDictionary")

        Finally

            strInheritedBasicpermissions = Nothing
            strAdvancedPermissionLocal = Nothing
            strAllObjectUserBasicLocal = Nothing
            strAllObjectUserAdvancedLocal = Nothing

        End Try

    End Sub

    ''' <summary>
    ''' Builds, for one SID, the lists of basic audit entries to report, then calls the advanced
    ''' step once for each selected kind: success, failure and all, in that order. Each kind reads
    ''' two keys from ExistingBasicPermDict: the SID with the kind suffix (inherited entries) and
    ''' the same key with NOTINHERITED appended. Entries found in the selected BasicPermissions go
    ''' into one list per key; any other entry goes into a separate extra list passed alongside it.
    ''' strUserName is the account name carried into the stored rows.
    ''' </summary>
    Public Function SearchAllItemsForAuditPrincipalPermissions(ByRef ExistingBasicPermDict As System.Collections.Generic.Dictionary(Of String, String), ByRef ExistingAdvancedPermsDict As System.Collections.Generic.Dictionary(Of String, String), ByVal IsSuccess As Boolean, ByVal IsFailure As Boolean, ByVal SearchObjectSID As String, ByVal strUserName As String, ByVal strFolderpath As String, ByVal strShareName As String, ByVal strShareFolderName As String, ByVal strServerName As String, ByVal objectType As String, ByVal IsAll As Boolean) As Boolean

        ' Holds the raw stored string from each dictionary read and is reused for every key. VB
        ' names ignore case, so CurrentuserBasicInheritedSuccessPermissions below is the same list
        ' later written as currentUserBasicInheritedSuccessPermissions. Lists named Basic hold
        ' selected entries, and lists named Base hold the unselected extras.
        Dim retStoredBasicPerms As String = String.Empty

        ' Current Object Inherited Successful Basic Permissions
        Dim CurrentuserBasicInheritedSuccessPermissions As List(Of String) = New List(Of String)()


        ' Current Object Inherited Not Successful Basic Permissions
        Dim CurrentuserBasicInheritedNotSuccessPermissions As List(Of String) = New List(Of String)()

        'current object not inherited successful permission 
        Dim currentUserNotInheritedSuccessPermissions As List(Of String) = New List(Of String)

        'Current Object Not inherited Failure Permissions
        Dim currentUserNotInheritedFailurePermissions As List(Of String) = New List(Of String)()

        'Current Object Inherited Failure Permissions
        Dim currentUserBasicInheritedFailurePermissions As List(Of String) = New List(Of String)()

        'Current Object Inherited Successful Permisions
        Dim currentUserBaseInheritedSuccessPermissions As List(Of String) = New List(Of String)

        'Current Object Inherited Failure permissions
        Dim currentUserBaseInheritedFailurePermissions As List(Of String) = New List(Of String)

        'Current Object Not Inherited Failure permissions
        Dim currentUserBaseNotInheritedFailurePermissions As List(Of String) = New List(Of String)

        'Current Object Not Inherited successful premissions
        Dim currentUserBaseNotInheritedSuccessPermissions As List(Of String) = New List(Of String)


        Try

            retStoredBasicPerms = String.Empty

            ' An empty SID skips every lookup, so the advanced step is never called and nothing is
            ' stored for it.
            If Not String.IsNullOrEmpty(SearchObjectSID) Then

                ' Success pass: inherited entries come from the key SID & SUCCESS, and
                ' not-inherited entries from SID & SUCCESS & NOTINHERITED.
                If IsSuccess Then

                    ' The key is the SID with the SUCCESS constant appended directly, with no
                    ' separator, so it must be built the same way wherever the dictionary was
                    ' filled.
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & SUCCESS) Then

                        ExistingBasicPermDict.TryGetValue((SearchObjectSID & SUCCESS), retStoredBasicPerms)

                        If Not String.IsNullOrEmpty(retStoredBasicPerms) Then

                            Dim UserBasicSuccessPermSeperatedlist As List(Of String) = New List(Of String)()

                            ' GetSeperatedBasicPermissions turns the stored string into separate
                            ' entries; IsBasicPermission must accept the whole list, or none of
                            ' its entries is used.
                            UserBasicSuccessPermSeperatedlist = GetSeperatedBasicPermissions(retStoredBasicPerms)
                            If IsBasicPermission(UserBasicSuccessPermSeperatedlist) Then

                                ' Each entry is routed by membership in the selected
                                ' BasicPermissions: selected entries go to the inherited success
                                ' list and the rest to the extra list. The Contains checks keep
                                ' duplicates out. For example, stored entries A, B, A with only A
                                ' selected give [A] and [B].
                                For Each UserBasicPermissionSuccess As String In UserBasicSuccessPermSeperatedlist

                                    If Me.BasicPermissions.Contains(UserBasicPermissionSuccess) Then

                                        If Not currentUserBasicInheritedSuccessPermissions.Contains(UserBasicPermissionSuccess) Then

                                            currentUserBasicInheritedSuccessPermissions.Add(UserBasicPermissionSuccess)

                                        End If

                                    ElseIf Not Me.BasicPermissions.Contains(UserBasicPermissionSuccess) Then

                                        If Not currentUserBaseInheritedSuccessPermissions.Contains(UserBasicPermissionSuccess) Then


                                            currentUserBaseInheritedSuccessPermissions.Add(UserBasicPermissionSuccess)

                                        End If

                                    End If

                                Next

                            End If

                        End If

                    End If

                    ' Cleared before the not-inherited read so the inherited value is not taken
                    ' for it.
                    retStoredBasicPerms = String.Empty

                    ' Not-inherited success entries are split the same way into their own pair of
                    ' lists, kept apart from the inherited pair.
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & SUCCESS & NOTINHERITED) Then

                        ExistingBasicPermDict.TryGetValue((SearchObjectSID &
                                                           SUCCESS & NOTINHERITED), retStoredBasicPerms)

                        If Not String.IsNullOrEmpty(retStoredBasicPerms) Then

                            Dim userNotInheritedBasicPerms As List(Of String) = New List(Of String)()
                            userNotInheritedBasicPerms = GetSeperatedBasicPermissions(retStoredBasicPerms)

                            ' The same whole-list acceptance rule applies to the not-inherited
                            ' entries.
                            If IsBasicPermission(userNotInheritedBasicPerms) Then

                                For Each userNotInheritedBasicperm As String In userNotInheritedBasicPerms

                                    If Me.BasicPermissions.Contains(userNotInheritedBasicperm) Then

                                        If Not currentUserNotInheritedSuccessPermissions.Contains(userNotInheritedBasicperm) Then

                                            currentUserNotInheritedSuccessPermissions.Add(userNotInheritedBasicperm)

                                        End If

                                    Else
                                        If Not Me.BasicPermissions.Contains(userNotInheritedBasicperm) Then

                                            If Not currentUserBaseNotInheritedSuccessPermissions.Contains(userNotInheritedBasicperm) Then

                                                currentUserBaseNotInheritedSuccessPermissions.Add(userNotInheritedBasicperm)

                                            End If
                                        End If
                                    End If

                                Next


                            End If

                        End If

                    End If

                    ' Runs even when neither success key exists, passing empty lists; the advanced
                    ' step can still store a row if an advanced entry matches.
                    SearchAllItemsForAuditAdvancedPermissions(currentUserBasicInheritedSuccessPermissions, currentUserNotInheritedSuccessPermissions, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, SUCCESS, strShareName, strShareFolderName, strServerName, objectType, currentUserBaseInheritedSuccessPermissions, currentUserBaseNotInheritedSuccessPermissions)


                End If

                ' Failure pass mirrors the success pass, using the FAILURE suffix and the failure
                ' lists.
                If IsFailure Then

                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & FAILURE) Then

                        ExistingBasicPermDict.TryGetValue((SearchObjectSID & FAILURE), retStoredBasicPerms)
                        Dim currentUserBasicinheritedFailureSeperatedPermission As List(Of String) = New List(Of String)()

                        ' The stored failure string is split as read; the pair of lists it fills
                        ' is the same kind as in the success pass.
                        currentUserBasicinheritedFailureSeperatedPermission = GetSeperatedBasicPermissions(retStoredBasicPerms)
                        If IsBasicPermission(currentUserBasicinheritedFailureSeperatedPermission) Then

                            For Each currUserinheritsFailure As String In currentUserBasicinheritedFailureSeperatedPermission

                                If BasicPermissions.Contains(currUserinheritsFailure) Then
                                    If Not currentUserBasicInheritedFailurePermissions.Contains(currUserinheritsFailure) Then

                                        currentUserBasicInheritedFailurePermissions.Add(currUserinheritsFailure)

                                    End If
                                Else

                                    If Not BasicPermissions.Contains(currUserinheritsFailure) Then

                                        If Not currentUserBaseInheritedFailurePermissions.Contains(currUserinheritsFailure) Then

                                            currentUserBaseInheritedFailurePermissions.Add(currUserinheritsFailure)

                                        End If
                                    End If
                                End If
                            Next

                        End If
                    End If

                    ' Cleared before the not-inherited failure read.
                    retStoredBasicPerms = String.Empty

                    ' Not-inherited failure entries come from SID & FAILURE & NOTINHERITED.
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & FAILURE & NOTINHERITED) Then

                        ExistingBasicPermDict.TryGetValue((SearchObjectSID &
                                                           FAILURE & NOTINHERITED), retStoredBasicPerms)

                        If Not String.IsNullOrEmpty(retStoredBasicPerms) Then

                            Dim userNotinheritedFailurePerms As List(Of String) = New List(Of String)()
                            userNotinheritedFailurePerms = GetSeperatedBasicPermissions(retStoredBasicPerms)

                            If IsBasicPermission(userNotinheritedFailurePerms) Then

                                For Each notInheritedFailure As String In userNotinheritedFailurePerms

                                    If BasicPermissions.Contains(notInheritedFailure) Then

                                        If Not currentUserNotInheritedFailurePermissions.Contains(notInheritedFailure) Then

                                            currentUserNotInheritedFailurePermissions.Add(notInheritedFailure)

                                        End If
                                    Else

                                        If Not BasicPermissions.Contains(notInheritedFailure) Then

                                            If Not currentUserBaseNotInheritedFailurePermissions.Contains(notInheritedFailure) Then

                                                currentUserBaseNotInheritedFailurePermissions.Add(notInheritedFailure)

                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If
                    ' Hands the failure lists to the advanced step with FAILURE, so that step
                    ' takes its failure case.
                    SearchAllItemsForAuditAdvancedPermissions(currentUserBasicInheritedFailurePermissions, currentUserNotInheritedFailurePermissions, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, FAILURE, strShareName, strShareFolderName, strServerName, objectType, currentUserBaseInheritedFailurePermissions, currentUserBaseNotInheritedFailurePermissions)
                End If


                ' The all pass reuses the four failure lists as holders for the ALL entries.
                If IsAll Then

                    ' Fresh lists are created first so that failure entries gathered above are not
                    ' reported again under ALL; the failure call has already run with them.
                    currentUserBasicInheritedFailurePermissions = New List(Of String)()
                    currentUserBaseInheritedFailurePermissions = New List(Of String)()
                    currentUserNotInheritedFailurePermissions = New List(Of String)()
                    currentUserBaseNotInheritedFailurePermissions = New List(Of String)()

                    ' Inherited ALL entries come from the key SID & ALL and land in the reused
                    ' inherited failure pair.
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & ALL) Then

                        ExistingBasicPermDict.TryGetValue((SearchObjectSID & ALL), retStoredBasicPerms)

                        Dim UserBasicAllPermSeperatedlist As List(Of String) = New List(Of String)()

                        UserBasicAllPermSeperatedlist = GetSeperatedBasicPermissions(retStoredBasicPerms)
                        If IsBasicPermission(UserBasicAllPermSeperatedlist) Then

                            For Each UserBasicPermission As String In UserBasicAllPermSeperatedlist

                                If Me.BasicPermissions.Contains(UserBasicPermission) Then
                                    If Not currentUserBasicInheritedFailurePermissions.Contains(UserBasicPermission) Then

                                        currentUserBasicInheritedFailurePermissions.Add(UserBasicPermission)

                                    End If
                                Else

                                    If Not Me.BasicPermissions.Contains(UserBasicPermission) Then
                                        If Not currentUserBaseInheritedFailurePermissions.Contains(UserBasicPermission) Then

                                            currentUserBaseInheritedFailurePermissions.Add(UserBasicPermission)

                                        End If

                                    End If

                                End If

                            Next

                        End If

                    End If

                    ' Cleared before the not-inherited ALL read.
                    retStoredBasicPerms = String.Empty

                    ' Not-inherited ALL entries come from SID & ALL & NOTINHERITED and go into the
                    ' reused not-inherited failure pair.
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & ALL & NOTINHERITED) Then

                        ExistingBasicPermDict.TryGetValue((SearchObjectSID & ALL & NOTINHERITED), retStoredBasicPerms)

                        If Not String.IsNullOrEmpty(retStoredBasicPerms) Then

                            Dim userNotinheritedAllPerms As List(Of String) = New List(Of String)()
                            userNotinheritedAllPerms = GetSeperatedBasicPermissions(retStoredBasicPerms)

                            If IsBasicPermission(userNotinheritedAllPerms) Then
                                For Each notInheritedperm As String In userNotinheritedAllPerms

                                    If Me.BasicPermissions.Contains(notInheritedperm) Then
                                        If Not currentUserNotInheritedFailurePermissions.Contains(notInheritedperm) Then

                                            currentUserNotInheritedFailurePermissions.Add(notInheritedperm)

                                        End If

                                    Else
                                        If Not Me.BasicPermissions.Contains(notInheritedperm) Then
                                            If Not currentUserBaseNotInheritedFailurePermissions.Contains(notInheritedperm) Then

                                                currentUserBaseNotInheritedFailurePermissions.Add(notInheritedperm)

                                            End If
                                        End If
                                    End If

                                Next
                            End If
                        End If
                    End If

                    ' Passes ALL so the advanced step takes its ALL case and stores rows with the
                    ' ALL_ONLY marker.
                    SearchAllItemsForAuditAdvancedPermissions(currentUserBasicInheritedFailurePermissions, currentUserNotInheritedFailurePermissions, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, ALL, strShareName, strShareFolderName, strServerName, objectType, currentUserBaseInheritedFailurePermissions, currentUserBaseNotInheritedFailurePermissions)

                End If
            End If
        Catch ex As Exception

            ' Logged as SearchAllItemsForPrincipalPermissions. An error in one pass also skips the
            ' passes after it for this SID.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAllItemsForPrincipalPermissions")

        End Try
    End Function

    ''' <summary>
    ''' Stores report rows for one SID and one audit kind, given in InheritanceType as SUCCESS,
    ''' FAILURE or ALL. The kind is handled in two halves, inherited and then not inherited. Each
    ''' half looks up the SID's advanced string for that kind in HoldingAdvancePerms, splits out
    ''' matches against the selected AdvancedPermissions with SearchForEqualityPermissions, and
    ''' calls StoreSearchCompactedPermissions with the kind's _ONLY marker plus YES and "I" or NO
    ''' and NOTINHERITED. Any other InheritanceType matches no case and stores nothing.
    ''' </summary>
    Public Function SearchAllItemsForAuditAdvancedPermissions(ByVal PresentBaseInheritedPermissions As System.Collections.Generic.List(Of String), ByVal PresentBaseNotInheritedPermissions As System.Collections.Generic.List(Of String), ByRef HoldingAdvancePerms As System.Collections.Generic.Dictionary(Of String, String), ByVal Username As String, ByVal strFolderPath As String, ByVal strCurrentSID As String, ByVal InheritanceType As String, ByVal strShareName As String, ByVal strShareFolderName As String, ByVal strServerName As String, ByVal ObjectType As String, ByVal PresentBaseInheritedExtraPermisions As System.Collections.Generic.List(Of String), ByVal PresentBaseNotInheritedExtraPermisions As System.Collections.Generic.List(Of String)) As Boolean

        ' Filled by SearchForEqualityPermissions for whichever half is running, and cleared
        ' between the two halves.
        Dim currentUserCurrentSidInheritedAdvancedPermissions As List(Of String) = New List(Of String)()
        Dim currentUserCurrentSidNotInheritedAdvancedPermissions As List(Of String) = New List(Of String)()

        ' At most one of the three search flags is set from the inheritance mode below.
        Dim IsSearchBoth As Boolean

        ' IsBaseFound and IsNIBaseFound record that the inherited or not-inherited half already
        ' stored a row, so that half's fallback store is skipped and the row is not written twice.
        Dim IsBaseFound As Boolean

        Dim IsNIBaseFound As Boolean

        Dim IsSearchNotInherited As Boolean

        Dim IsSearchInherited As Boolean

        Dim currentUserCurrentSidAdvanedPerms As String = String.Empty
        IsBaseFound = False
        IsNIBaseFound = False
        IsSearchBoth = False
        IsSearchInherited = False
        IsSearchNotInherited = False

        Try

            ' InheritanceMode 0 allows both halves, 1 only the inherited half, and 2 only the
            ' not-inherited half. Any other value sets no flag, so no row is stored for any kind.
            If Me.AuditReportInfoSelection.InheritanceMode = 0 Then

                IsSearchBoth = True

            ElseIf Me.AuditReportInfoSelection.InheritanceMode = 1 Then

                IsSearchInherited = True

            ElseIf Me.AuditReportInfoSelection.InheritanceMode = 2 Then

                IsSearchNotInherited = True

            End If


            ' InheritanceType is compared with the same constants the caller appended to the
            ' dictionary keys.
            Select Case InheritanceType

                Case SUCCESS

                    ' With no advanced permission selected, the lookup is skipped and only the
                    ' fallback below can store a row.
                    If AdvancedPermissions.Count > 0 Then

                        ' The inherited advanced string for the success kind sits under SID &
                        ' SUCCESS, matching the basic key built by the caller.
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & SUCCESS) Then

                            'Exists and pick the dictony value SID is key , adv perm is value for corresponding to SUCCESS audit item
                            HoldingAdvancePerms.TryGetValue(strCurrentSID & SUCCESS, currentUserCurrentSidAdvanedPerms)

                            If Not String.IsNullOrEmpty(currentUserCurrentSidAdvanedPerms) Then

                                ' current adv permission audit item to be compared with base object (inherited)
                                SearchForEqualityPermissions(Me.AdvancedPermissions, strCurrentSID, currentUserCurrentSidAdvanedPerms, currentUserCurrentSidInheritedAdvancedPermissions, currentUserCurrentSidNotInheritedAdvancedPermissions)

                                ' A row is stored if there are selected basic inherited entries or
                                ' an inherited advanced match. For example, in mode 0 with no
                                ' basic entries but one selected advanced entry that the search
                                ' puts into the inherited list, the second test holds and the row
                                ' is stored with IsBaseFound set.
                                If (IsSearchBoth Or IsSearchInherited) AndAlso (PresentBaseInheritedPermissions.Count > 0 OrElse currentUserCurrentSidInheritedAdvancedPermissions.Count > 0) Then

                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath,
                                        strServerName, currentUserCurrentSidInheritedAdvancedPermissions, currentUserCurrentSidNotInheritedAdvancedPermissions,
                                        PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, SUCCESS_ONLY,
                                        YES, ObjectType, "I", PresentBaseInheritedExtraPermisions,
                                        PresentBaseNotInheritedExtraPermisions, True)

                                    ' Marks the inherited half as stored so the fallback below
                                    ' does not write it again.
                                    IsBaseFound = True

                                End If

                            End If

                        End If

                    End If

                    ' The fallback is reached only when the advanced lookup did not run (nothing
                    ' selected, no key, or an empty value). Had the lookup run with basic entries
                    ' present and the mode allowing it, the store above would already have fired.
                    ' The advanced lists passed here are therefore empty, and the row carries only
                    ' the basic entries.
                    If (IsSearchBoth Or IsSearchInherited) AndAlso (PresentBaseInheritedPermissions.Count > 0 AndAlso Not IsBaseFound) Then

                        If Not IsBaseFound Then

                            StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath,
                                strServerName, currentUserCurrentSidInheritedAdvancedPermissions, currentUserCurrentSidNotInheritedAdvancedPermissions,
                                PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, SUCCESS_ONLY,
                                YES, ObjectType, "I", PresentBaseInheritedExtraPermisions,
                                PresentBaseNotInheritedExtraPermisions, True)
                        End If


                    End If

                    ' Reset so the not-inherited half starts from empty lists and an empty value
                    ' rather than from the inherited half's matches.
                    currentUserCurrentSidInheritedAdvancedPermissions.Clear()
                    currentUserCurrentSidNotInheritedAdvancedPermissions.Clear()
                    currentUserCurrentSidAdvanedPerms = String.Empty

                    If AdvancedPermissions.Count > 0 Then

                        ' The not-inherited half reads the key SID & SUCCESS & NOTINHERITED.
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & SUCCESS & NOTINHERITED) Then
                            'Exists and pick the dictony value SID is key , adv perm is value for corresponding to SUCCESS_NI audit item

                            HoldingAdvancePerms.TryGetValue(strCurrentSID & SUCCESS & NOTINHERITED, currentUserCurrentSidAdvanedPerms)

                            If Not String.IsNullOrEmpty(currentUserCurrentSidAdvanedPerms) Then

                                ' current adv permission audit item to be compared with base object (not inherited)
                                SearchForEqualityPermissions(Me.AdvancedPermissions, strCurrentSID, currentUserCurrentSidAdvanedPerms, currentUserCurrentSidInheritedAdvancedPermissions, currentUserCurrentSidNotInheritedAdvancedPermissions)

                                ' The test combines the not-inherited basic entries with the
                                ' inherited advanced list filled by this second search; the row is
                                ' stored with NO and the NOTINHERITED marker.
                                If (IsSearchBoth Or IsSearchNotInherited) AndAlso (PresentBaseNotInheritedPermissions.Count > 0 OrElse currentUserCurrentSidInheritedAdvancedPermissions.Count > 0) Then

                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath,
                                        strServerName, currentUserCurrentSidInheritedAdvancedPermissions, currentUserCurrentSidNotInheritedAdvancedPermissions,
                                        PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, SUCCESS_ONLY,
                                        NO, ObjectType, NOTINHERITED, PresentBaseInheritedExtraPermisions,
                                        PresentBaseNotInheritedExtraPermisions, True)

                                    ' Marks the not-inherited half as stored so its fallback is
                                    ' skipped.
                                    IsNIBaseFound = True


                                End If

                            End If

                        End If

                    End If

                    ' The not-inherited fallback follows the same reasoning: it fires only when
                    ' the lookup above did not run, so it stores the basic entries with empty
                    ' advanced lists.
                    If (IsSearchBoth Or IsSearchNotInherited) AndAlso (PresentBaseNotInheritedPermissions.Count > 0 AndAlso Not IsNIBaseFound) Then

                        StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath,
                            strServerName, currentUserCurrentSidInheritedAdvancedPermissions, currentUserCurrentSidNotInheritedAdvancedPermissions,
                            PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, SUCCESS_ONLY,
                            NO, ObjectType, NOTINHERITED, PresentBaseInheritedExtraPermisions,
                            PresentBaseNotInheritedExtraPermisions, True)

                    End If

                ' FAILURE repeats the SUCCESS steps with the FAILURE key suffix and the
                ' FAILURE_ONLY marker.
                Case FAILURE

                    If AdvancedPermissions.Count > 0 Then
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & FAILURE) Then
                            'Exists and pick the dictony value SID is key , adv perm is value for corresponding to FAILURE audit item
                            HoldingAdvancePerms.TryGetValue(strCurrentSID & FAILURE, currentUserCurrentSidAdvanedPerms)

                            If Not String.IsNullOrEmpty(currentUserCurrentSidAdvanedPerms) Then
                                ' current adv permission audit item to be compared with base object (inherited)
                                SearchForEqualityPermissions(Me.AdvancedPermissions, strCurrentSID, currentUserCurrentSidAdvanedPerms, currentUserCurrentSidInheritedAdvancedPermissions, currentUserCurrentSidNotInheritedAdvancedPermissions)

                                ' Same storing test as the success case: selected inherited basic
                                ' entries, or an inherited advanced match from the failure string.
                                If (IsSearchBoth Or IsSearchInherited) AndAlso (PresentBaseInheritedPermissions.Count > 0 OrElse currentUserCurrentSidInheritedAdvancedPermissions.Count > 0) Then

                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath,
                                        strServerName, currentUserCurrentSidInheritedAdvancedPermissions, currentUserCurrentSidNotInheritedAdvancedPermissions,
                                        PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, FAILURE_ONLY,
                                        YES, ObjectType, "I", PresentBaseInheritedExtraPermisions,
                                        PresentBaseNotInheritedExtraPermisions, True)

                                    IsBaseFound = True


                                End If

                            End If

                        End If

                    End If

                    ' Failure fallback for the inherited half, reached only when the advanced
                    ' failure lookup was skipped.
                    If (IsSearchBoth Or IsSearchInherited) AndAlso (PresentBaseInheritedPermissions.Count > 0 AndAlso Not IsBaseFound) Then

                        StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath,
                            strServerName, currentUserCurrentSidInheritedAdvancedPermissions, currentUserCurrentSidNotInheritedAdvancedPermissions,
                            PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, FAILURE_ONLY,
                            YES, ObjectType, "I", PresentBaseInheritedExtraPermisions,
                            PresentBaseNotInheritedExtraPermisions, True)

                    End If

                    ' Reset before the not-inherited failure half, for the same reason as in the
                    ' success case.
                    currentUserCurrentSidInheritedAdvancedPermissions.Clear()
                    currentUserCurrentSidNotInheritedAdvancedPermissions.Clear()
                    currentUserCurrentSidAdvanedPerms = String.Empty

                    ' There is a Not Inherited Failure

                    If AdvancedPermissions.Count > 0 Then

                        ' Not-inherited failure advanced entries sit under SID & FAILURE &
                        ' NOTINHERITED.
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & FAILURE & NOTINHERITED) Then
                            'Exists and pick the dictony value SID is key , adv perm is value for corresponding to FAILURE_NI audit item

                            HoldingAdvancePerms.TryGetValue(strCurrentSID & FAILURE & NOTINHERITED, currentUserCurrentSidAdvanedPerms)

                            If Not String.IsNullOrEmpty(currentUserCurrentSidAdvanedPerms) Then

                                ' current adv permission audit item to be compared with base object (not inherited)
                                SearchForEqualityPermissions(Me.AdvancedPermissions, strCurrentSID, currentUserCurrentSidAdvanedPerms, currentUserCurrentSidInheritedAdvancedPermissions, currentUserCurrentSidNotInheritedAdvancedPermissions)

                                If (IsSearchBoth Or IsSearchNotInherited) AndAlso (PresentBaseNotInheritedPermissions.Count > 0 OrElse currentUserCurrentSidInheritedAdvancedPermissions.Count > 0) Then

                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath,
                                        strServerName, currentUserCurrentSidInheritedAdvancedPermissions, currentUserCurrentSidNotInheritedAdvancedPermissions,
                                        PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, FAILURE_ONLY,
                                        NO, ObjectType, NOTINHERITED, PresentBaseInheritedExtraPermisions,
                                        PresentBaseNotInheritedExtraPermisions, True)

                                    IsNIBaseFound = True


                                End If

                            End If

                        End If

                    End If

                    ' Not-inherited failure fallback, storing only the basic entries when no
                    ' advanced lookup took place.
                    If (IsSearchBoth Or IsSearchNotInherited) AndAlso (PresentBaseNotInheritedPermissions.Count > 0 AndAlso Not IsNIBaseFound) Then

                        StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath,
                            strServerName, currentUserCurrentSidInheritedAdvancedPermissions, currentUserCurrentSidNotInheritedAdvancedPermissions,
                            PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, FAILURE_ONLY,
                            NO, ObjectType, NOTINHERITED, PresentBaseInheritedExtraPermisions,
                            PresentBaseNotInheritedExtraPermisions, True)

                    End If

                ' ALL repeats the same steps with the ALL suffix and the ALL_ONLY marker; the
                ' caller fills the lists passed here from the ALL keys.
                Case ALL
                    ' There is a Inherited Permission

                    If AdvancedPermissions.Count > 0 Then

                        ' Inherited ALL advanced entries are read from SID & ALL.
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & ALL) Then
                            'Exists and pick the dictony value SID is key , adv perm is value for corresponding to ALL audit item

                            HoldingAdvancePerms.TryGetValue(strCurrentSID & ALL, currentUserCurrentSidAdvanedPerms)

                            If Not String.IsNullOrEmpty(currentUserCurrentSidAdvanedPerms) Then

                                ' current adv permission audit item to be compared with base object (inherited)
                                SearchForEqualityPermissions(Me.AdvancedPermissions, strCurrentSID, currentUserCurrentSidAdvanedPerms, currentUserCurrentSidInheritedAdvancedPermissions, currentUserCurrentSidNotInheritedAdvancedPermissions)

                                If (IsSearchBoth Or IsSearchInherited) AndAlso (PresentBaseInheritedPermissions.Count > 0 OrElse currentUserCurrentSidInheritedAdvancedPermissions.Count > 0) Then

                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath,
                                        strServerName, currentUserCurrentSidInheritedAdvancedPermissions, currentUserCurrentSidNotInheritedAdvancedPermissions,
                                        PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALL_ONLY,
                                        YES, ObjectType, "I", PresentBaseInheritedExtraPermisions,
                                        PresentBaseNotInheritedExtraPermisions, True)

                                    IsBaseFound = True


                                End If

                            End If

                        End If

                    End If

                    ' ALL fallback for the inherited half, with empty advanced lists.
                    If (IsSearchBoth Or IsSearchInherited) AndAlso (PresentBaseInheritedPermissions.Count > 0 AndAlso Not IsBaseFound) Then

                        StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath,
                            strServerName, currentUserCurrentSidInheritedAdvancedPermissions, currentUserCurrentSidNotInheritedAdvancedPermissions,
                            PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALL_ONLY,
                            YES, ObjectType, "I", PresentBaseInheritedExtraPermisions,
                            PresentBaseNotInheritedExtraPermisions, True)

                    End If

                    ' Reset before the not-inherited ALL half.
                    currentUserCurrentSidInheritedAdvancedPermissions.Clear()
                    currentUserCurrentSidNotInheritedAdvancedPermissions.Clear()
                    currentUserCurrentSidAdvanedPerms = String.Empty
                    ' There is a Not Inherited Permission

                    If AdvancedPermissions.Count > 0 Then

                        ' Not-inherited ALL advanced entries are read from SID & ALL &
                        ' NOTINHERITED.
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & ALL & NOTINHERITED) Then
                            'Exists and pick the dictony value SID is key , adv perm is value for corresponding to not inherited Permission audit item

                            HoldingAdvancePerms.TryGetValue(strCurrentSID & ALL & NOTINHERITED, currentUserCurrentSidAdvanedPerms)

                            If Not String.IsNullOrEmpty(currentUserCurrentSidAdvanedPerms) Then

                                ' current adv permission audit item to be compared with base object (not inherited)
                                SearchForEqualityPermissions(Me.AdvancedPermissions, strCurrentSID, currentUserCurrentSidAdvanedPerms, currentUserCurrentSidInheritedAdvancedPermissions, currentUserCurrentSidNotInheritedAdvancedPermissions)

                                If (IsSearchBoth Or IsSearchNotInherited) AndAlso (PresentBaseNotInheritedPermissions.Count > 0 OrElse currentUserCurrentSidInheritedAdvancedPermissions.Count > 0) Then

                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath,
                                        strServerName, currentUserCurrentSidInheritedAdvancedPermissions, currentUserCurrentSidNotInheritedAdvancedPermissions,
                                        PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALL_ONLY,
                                        NO, ObjectType, NOTINHERITED, PresentBaseInheritedExtraPermisions,
                                        PresentBaseNotInheritedExtraPermisions, True)

                                    IsNIBaseFound = True


                                End If

                            End If

                        End If

                    End If

                    ' Last store for the not-inherited ALL entries; after this the case ends and
                    ' nothing else is stored for this call.
                    If (IsSearchBoth Or IsSearchNotInherited) AndAlso (PresentBaseNotInheritedPermissions.Count > 0 AndAlso Not IsNIBaseFound) Then

                        StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath,
                            strServerName, currentUserCurrentSidInheritedAdvancedPermissions, currentUserCurrentSidNotInheritedAdvancedPermissions,
                            PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALL_ONLY,
                            NO, ObjectType, NOTINHERITED, PresentBaseInheritedExtraPermisions,
                            PresentBaseNotInheritedExtraPermisions, True)

                    End If

            End Select

        Catch ex As Exception

            ' Logged under SearchAlItemsForAdvancedPermissions. An error in the inherited half
            ' also skips the not-inherited half for this kind.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAlItemsForAdvancedPermissions")

        End Try
    End Function


#End Region
End Class
