' Searches the audit entries recorded for one folder, for each account chosen for an audit report,
' and passes the matching rights on to be stored as report rows.
' SearchForSpecificUsersPermissionFromDictionary resolves each chosen account to a SID and a type,
' picks a pair of dictionaries by that type, and hands them to
' SearchAuditEntriesForPrincipalPermissions, or to SearchAuditEntriesForPrincipalAllPermissions
' when AdvancedPermissions is empty. SearchAuditEntriesForPrincipalPermissions reads keys made of
' the SID plus a success, failure or all suffix, each with and without an NI ending. It splits
' each value into basic rights and sorts them against the shared BasicPermissions list.
' SearchForAuditAdvancedPermissions then reads the same keys in the advanced dictionary and
' compares them with AdvancedPermissions. It calls StoreSearchCompactedPermissions for each
' inherited or not-inherited half that has something to report, filtered by
' AuditReportInfoSelection.InheritanceMode.
Imports System.Security
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.ComponentModel
Imports System.Security.Principal
Imports System.Security.AccessControl
Imports System.Runtime.InteropServices
Imports NTFSAuditorCommon

Partial Public Class BuiltinReports

#Region "Constants"
#End Region

#Region "Private member variables"

#End Region

#Region " Private Functions "
    ''' <summary>
    ''' Walks every account in dctSelectedAccounts, resolves it to a SID and an account type, and then searches the
    ''' folder's audit dictionaries for that SID. Which dictionaries are searched depends on whether
    ''' the account is a user, a group or alias, or a well-known SID.
    ''' </summary>
    Private Sub SearchForSpecificUsersPermissionFromDictionary( _
                        ByRef ExistingFolderBasicSuccessDict As Dictionary(Of String, String), _
                        ByRef ExistingFolderBasicFailureDict As Dictionary(Of String, String), _
                        ByRef ExistingFolderBasicSuccessNoSubDict As Dictionary(Of String, String), _
                        ByRef ExistingFolderBasicFailureNoSubDict As Dictionary(Of String, String), _
                        ByRef ExistingfolderBasicAllDict As Dictionary(Of String, String), _
                        ByRef ExistingfolderBasicAllNoSubDict As Dictionary(Of String, String), _
                        ByRef ExistingfolderADVSuccessDict As Dictionary(Of String, String), _
                        ByRef ExistingfolderADVFailureDict As Dictionary(Of String, String), _
                        ByRef ExistingFolderADVAllDict As Dictionary(Of String, String), _
                        ByRef strShareName As String, _
                        ByRef strShareFolderName As String, _
                        ByVal strFolderpath As String, _
                        ByVal strServerName As String, _
                        ByVal strOwnerName As String, _
                        ByVal ItemObjectType As String)
        Dim strPrincipalName As String = String.Empty
        Dim strPrincipalType As String = String.Empty
        Dim strPrincipalSID As String = String.Empty
        Dim strPrincipalDomain As String = String.Empty
        Dim lstBasicPermissions As List(Of String) = New List(Of String)
        Dim lstAdvancedPermissions As List(Of String) = New List(Of String)
        Dim sbPermissions As System.Text.StringBuilder = New StringBuilder
        Dim strPermissionText As String = String.Empty

        ' Any exception raised by a lookup or a search for one account is caught once below and
        ' stops the walk over dctSelectedAccounts.
        Try
            Dim strAccountSID As String
            Dim strObjectSID As String
            Dim strAccountName As String
            Dim strAccountType As String
            Dim strDomainName As String
            Dim lstAccountInfo As List(Of String)
            Dim ischildobjectType As String
            Dim ObjectAccountSID As SecurityIdentifier
            ' The keys of dctSelectedAccounts are compared below with the resolved account name, so each key must
            ' be the account name exactly as GetNameAndSID returns it, compared without regard to
            ' case.
            For Each strAccountSID In dctSelectedAccounts.Keys
                ' Per-account values are reset at the top of each pass. Without this, a name, type
                ' or SID resolved for the previous account could satisfy the name check or the
                ' dictionary lookups for this one.
                strObjectSID = String.Empty
                strAccountName = String.Empty
                strAccountType = String.Empty
                strDomainName = String.Empty
                lstAccountInfo = New List(Of String)
                ischildobjectType = String.Empty
                ' The selection key is kept in ischildobjectType for the log messages and for the
                ' name check that gates the search.
                ischildobjectType = strAccountSID
                ' When the key is present, lstAccountInfo is replaced by the stored list, and only
                ' its first element is read here.
                Call dctSelectedAccounts.TryGetValue(strAccountSID, lstAccountInfo)
                ' Both branches resolve the SID in the same two steps: first GetAccountSid with
                ' the first element of the account's info list as its second argument, then
                ' GetAccountSid with strServerName if that gave an empty result.
                If IsInteractive <> "Y" Then
                    ' With an empty info list neither lookup runs, so strObjectSID stays empty and
                    ' the account is only logged below.
                    If lstAccountInfo.Count > 0 Then
                        If Not String.IsNullOrEmpty(lstAccountInfo.Item(0).ToString) Then
                            strObjectSID = GetAccountSid(strAccountSID, lstAccountInfo.Item(0).ToString)
                        End If
                        ' The server fallback runs both when the first element is empty and when
                        ' the lookup with it returned nothing.
                        If String.IsNullOrEmpty(strObjectSID) Then
                            strObjectSID = GetAccountSid(strAccountSID, strServerName)
                        End If
                    End If
                Else
                    If lstAccountInfo.Count > 0 Then
                        If Not String.IsNullOrEmpty(lstAccountInfo.Item(0).ToString) Then
                            strObjectSID = GetAccountSid(strAccountSID, lstAccountInfo.Item(0).ToString)
                        End If
                        If String.IsNullOrEmpty(strObjectSID) Then
                            strObjectSID = GetAccountSid(strAccountSID, strServerName)
                        End If
                    End If
                End If
                ' An empty SID skips translation and goes straight to the logging in the Else
                ' branch.
                If Not String.IsNullOrEmpty(strObjectSID) Then
                    ' The SecurityIdentifier constructor throws on a string that is not a valid
                    ' SID. That exception goes to the outer Catch and ends the loop, so the
                    ' remaining accounts in dctSelectedAccounts are not processed for this folder.
                    ObjectAccountSID = New SecurityIdentifier(strObjectSID)
                    ' The name and type tested below come from this translation. The name is
                    ' compared with the selection key, and the type chooses the dictionaries.
                    Call TranslateAccountSid(ObjectAccountSID, strServerName, strAccountName, strAccountType)
                    ' A SID that translates to UNKNOWN_ACCOUNT is logged with the selection key
                    ' and the server name. The search still depends only on the name check that
                    ' follows.
                    If String.Equals(strAccountName, UNKNOWN_ACCOUNT, StringComparison.InvariantCultureIgnoreCase) Then
                        Dim intTranslationError As Integer = Err.Number
                        Call NTFSAuditorCommon.mGlob.WriteToLog(intTranslationError, "Unable to translate the account" & Space(1) & ischildobjectType & Space(1) & "on" & Space(1) & strServerName, "Built-in Reports", "SearchForSpecificUsersPermissionFromDictionary")
                    End If
                Else
                    ' No SID was found for this key, so the failure is logged with the key and the
                    ' server name.
                    Dim intTranslationError As Integer = Err.Number
                    Call NTFSAuditorCommon.mGlob.WriteToLog(intTranslationError, "Unable to translate the account" & Space(1) & ischildobjectType & Space(1) & "on" & Space(1) & strServerName, "Built-in Reports", "SearchForSpecificUsersPermissionFromDictionary")
                End If


                ' Only an account whose resolved name equals its dctSelectedAccounts key goes on to the search.
                ' When resolution fails, strAccountName stays empty, so the account is skipped
                ' after the failure has been logged.
                If String.Equals(ischildobjectType, strAccountName, StringComparison.InvariantCultureIgnoreCase) Then
                    ' The type string picks which of the nine dictionaries are searched. A type
                    ' other than these four values triggers no search at all.
                    Select Case strAccountType
                        Case "User"
                            ' For a user, the bare SID must be a key of
                            ' ExistingFolderBasicSuccessDict. The searches then read
                            ' SID-plus-suffix keys from ExistingFolderBasicFailureDict as the
                            ' basic dictionary and from ExistingFolderBasicSuccessNoSubDict as the
                            ' advanced one.
                            If ExistingFolderBasicSuccessDict.ContainsKey(strObjectSID) Then
                                ' With advanced permissions selected,
                                ' SearchAuditEntriesForPrincipalPermissions also compares them.
                                ' Otherwise the all-permissions search gets the same arguments.
                                ' The success, failure and all flags come from
                                ' AuditReportInfoSelection, so the shown search skips any pass
                                ' that was not chosen.
                                If AdvancedPermissions.Count > 0 Then
                                    Call SearchAuditEntriesForPrincipalPermissions(ExistingFolderBasicFailureDict, ExistingFolderBasicSuccessNoSubDict, AuditReportInfoSelection.IsSuccess, AuditReportInfoSelection.IsFailure, strObjectSID, strAccountName, strFolderpath, strAccountType, strShareName, strShareFolderName, strServerName, ItemObjectType, AuditReportInfoSelection.IsAll)
                                Else
                                    Call SearchAuditEntriesForPrincipalAllPermissions(ExistingFolderBasicFailureDict, ExistingFolderBasicSuccessNoSubDict, AuditReportInfoSelection.IsSuccess, AuditReportInfoSelection.IsFailure, strObjectSID, strAccountName, strFolderpath, strAccountType, strShareName, strShareFolderName, strServerName, ItemObjectType, AuditReportInfoSelection.IsAll)
                                End If
                            End If
                        Case "Group", "Alias"
                            ' Groups and aliases are gated on ExistingFolderBasicFailureNoSubDict
                            ' and searched in ExistingfolderBasicAllDict and
                            ' ExistingfolderBasicAllNoSubDict.
                            If ExistingFolderBasicFailureNoSubDict.ContainsKey(strObjectSID) Then
                                If AdvancedPermissions.Count > 0 Then
                                    Call SearchAuditEntriesForPrincipalPermissions(ExistingfolderBasicAllDict, ExistingfolderBasicAllNoSubDict, AuditReportInfoSelection.IsSuccess, AuditReportInfoSelection.IsFailure, strObjectSID, strAccountName, strFolderpath, strAccountType, strShareName, strShareFolderName, strServerName, ItemObjectType, AuditReportInfoSelection.IsAll)
                                Else
                                    Call SearchAuditEntriesForPrincipalAllPermissions(ExistingfolderBasicAllDict, ExistingfolderBasicAllNoSubDict, AuditReportInfoSelection.IsSuccess, AuditReportInfoSelection.IsFailure, strObjectSID, strAccountName, strFolderpath, strAccountType, strShareName, strShareFolderName, strServerName, ItemObjectType, AuditReportInfoSelection.IsAll)
                                End If
                            End If
                        Case "Well Known Sid"
                            ' Well-known SIDs are gated on ExistingfolderADVSuccessDict and
                            ' searched in ExistingfolderADVFailureDict and
                            ' ExistingFolderADVAllDict.
                            If ExistingfolderADVSuccessDict.ContainsKey(strObjectSID) Then
                                If AdvancedPermissions.Count > 0 Then
                                    Call SearchAuditEntriesForPrincipalPermissions(ExistingfolderADVFailureDict, ExistingFolderADVAllDict, AuditReportInfoSelection.IsSuccess, AuditReportInfoSelection.IsFailure, strObjectSID, strAccountName, strFolderpath, strAccountType, strShareName, strShareFolderName, strServerName, ItemObjectType, AuditReportInfoSelection.IsAll)
                                Else
                                    Call SearchAuditEntriesForPrincipalAllPermissions(ExistingfolderADVFailureDict, ExistingFolderADVAllDict, AuditReportInfoSelection.IsSuccess, AuditReportInfoSelection.IsFailure, strObjectSID, strAccountName, strFolderpath, strAccountType, strShareName, strShareFolderName, strServerName, ItemObjectType, AuditReportInfoSelection.IsAll)
                                End If
                            End If
                    End Select

                End If
            Next
        Catch ex As Exception
            ' The log entry carries the error number and text of the exception that stopped the
            ' loop.
            Call NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAuditEntriesForPrincipalPermissions")
        Finally
            strPrincipalName = Nothing
            strPrincipalType = Nothing
            strPrincipalDomain = Nothing
            strPrincipalSID = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Reads one principal's basic audit rights from ExistingBasicPermDict for each selected pass
    ''' and sends them, split by inheritance, to SearchForAuditAdvancedPermissions together with
    ''' ExistingAdvancedPermsDict. Keys are SearchObjectSID followed by SUCCESS, FAILURE or ALL for
    ''' one half, and by $SuccessNI, $FailureNI or $ALLNI for the other. Rights under the plain
    ''' suffix go into the lists passed as inherited. Callers in this file discard the Boolean
    ''' result.
    ''' </summary>
    Public Function SearchAuditEntriesForPrincipalPermissions( _
                              ByRef ExistingBasicPermDict As Dictionary(Of String, String), _
                              ByRef ExistingAdvancedPermsDict As Dictionary(Of String, String), _
                              ByVal IsSuccess As Boolean, _
                              ByVal IsFailure As Boolean, _
                              ByVal SearchObjectSID As String, _
                              ByVal strUserName As String, _
                              ByVal strFolderpath As String, _
                              ByVal PrincipalobjectType As String, _
                              ByVal strShareName As String, _
                              ByVal strShareFolderName As String, _
                              ByVal strServerName As String, _
                              ByVal ItemObjectType As String, _
                              ByVal IsAll As Boolean) As Boolean

        Dim strExistingPermissions As String = String.Empty
        ' The Present lists collect rights found in BasicPermissions and the Holding lists collect
        ' the rest. Each pass fills one inherited pair and one not-inherited pair.
        Dim PresentBaseInheritedPermissions As New List(Of String)
        Dim PresentBaseNotInheritedPermissions As New List(Of String)
        Dim PresentBaseInheritedExtraPermisions As New List(Of String)
        Dim PresentBaseNotInheritedPExtraPermisions As New List(Of String)
        Dim HoldingBaseInheritedExtraPermisions As New List(Of String)
        Dim HoldingBaseNotInheritedExtraPermisions As New List(Of String)
        Dim HoldingBaseInheritedRemovedPermisions As New List(Of String)
        Dim HoldingBaseNotInheritedRemovedPermisions As New List(Of String)
        Dim PresentBaseInheritedRemovedPermisions As New List(Of String)
        Dim strSplitPermissions As List(Of String)

        Try
            Dim strBasicPermission As String

            strExistingPermissions = String.Empty
            ' With an empty SID no key can be built, so no pass runs and the case is logged in the
            ' Else branch.
            If Not String.IsNullOrEmpty(SearchObjectSID) Then
                If IsSuccess Then
                    ' ContainsKey guards the read, so the value is used only when the key exists.
                    ' An empty value adds nothing.
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & SUCCESS) Then
                        Call ExistingBasicPermDict.TryGetValue(SearchObjectSID & SUCCESS, strExistingPermissions)
                        If Not String.IsNullOrEmpty(strExistingPermissions) Then
                            strSplitPermissions = New List(Of String)
                            ' The stored value is split into separate right names. The list is
                            ' sorted only when IsBasicPermission accepts it; otherwise this key
                            ' contributes nothing.
                            strSplitPermissions = GetSeperatedBasicPermissions(strExistingPermissions)
                            If IsBasicPermission(strSplitPermissions) Then
                                ' Each right lands in exactly one list, and only once. If the
                                ' split gives Read, Delete, Read and BasicPermissions holds Read
                                ' and Write, PresentBaseInheritedPermissions gets Read and
                                ' HoldingBaseInheritedRemovedPermisions gets Delete.
                                For Each strbasicPermission In strSplitPermissions
                                    If BasicPermissions.Contains(strbasicPermission) Then
                                        If Not PresentBaseInheritedPermissions.Contains(strbasicPermission) Then
                                            PresentBaseInheritedPermissions.Add(strbasicPermission)
                                        End If
                                    Else
                                        If Not BasicPermissions.Contains(strbasicPermission) Then
                                            If Not HoldingBaseInheritedRemovedPermisions.Contains(strbasicPermission) Then
                                                HoldingBaseInheritedRemovedPermisions.Add(strbasicPermission)
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If

                    strExistingPermissions = String.Empty
                    PresentBaseNotInheritedPermissions.Clear()
                    ' The $SuccessNI value is sorted the same way into the not-inherited pair.
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & "$SuccessNI") Then
                        Call ExistingBasicPermDict.TryGetValue(SearchObjectSID & "$SuccessNI", strExistingPermissions)
                        If Not String.IsNullOrEmpty(strExistingPermissions) Then
                            strSplitPermissions = New List(Of String)
                            strSplitPermissions = GetSeperatedBasicPermissions(strExistingPermissions)
                            If IsBasicPermission(strSplitPermissions) Then
                                For Each strBasicPermission In strSplitPermissions
                                    If BasicPermissions.Contains(strBasicPermission) Then
                                        If Not PresentBaseNotInheritedPermissions.Contains(strBasicPermission) Then
                                            PresentBaseNotInheritedPermissions.Add(strBasicPermission)
                                        End If
                                    Else
                                        If Not BasicPermissions.Contains(strBasicPermission) Then
                                            If Not HoldingBaseNotInheritedRemovedPermisions.Contains(strBasicPermission) Then
                                                HoldingBaseNotInheritedRemovedPermisions.Add(strBasicPermission)
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If

                    ' The rights found in BasicPermissions go in as the present lists and the
                    ' others fill the parameters that SearchForAuditAdvancedPermissions names as
                    ' extra lists. The SUCCESS tag makes it read only the success keys of the
                    ' advanced dictionary.
                    Call SearchForAuditAdvancedPermissions(PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, SUCCESS, strShareName, strShareFolderName, strServerName, ItemObjectType, HoldingBaseInheritedRemovedPermisions, HoldingBaseNotInheritedRemovedPermisions)

                End If

                ' The failure pass and the all pass fill the same four lists, so the all pass
                ' starts them afresh before it reads the ALL keys.
                If IsFailure Then
                    ' The failure pass mirrors the success pass with the FAILURE and $FailureNI
                    ' keys, filling the Extra-named lists. TryGetValue overwrites
                    ' strExistingPermissions whenever the key exists, so no reset is needed before
                    ' this read.
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & FAILURE) Then
                        Call ExistingBasicPermDict.TryGetValue(SearchObjectSID & FAILURE, strExistingPermissions)
                        If Not String.IsNullOrEmpty(strExistingPermissions) Then
                            strSplitPermissions = New List(Of String)
                            strSplitPermissions = GetSeperatedBasicPermissions(strExistingPermissions)
                            If IsBasicPermission(strSplitPermissions) Then
                                For Each strbasicPermission In strSplitPermissions
                                    If BasicPermissions.Contains(strbasicPermission) Then
                                        If Not PresentBaseInheritedExtraPermisions.Contains(strbasicPermission) Then
                                            PresentBaseInheritedExtraPermisions.Add(strbasicPermission)
                                        End If
                                    Else
                                        If Not BasicPermissions.Contains(strbasicPermission) Then
                                            If Not HoldingBaseInheritedExtraPermisions.Contains(strbasicPermission) Then
                                                HoldingBaseInheritedExtraPermisions.Add(strbasicPermission)
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If

                    strExistingPermissions = String.Empty
                    ' The $FailureNI value fills the not-inherited pair. A right can appear in
                    ' both pairs, because each list only removes duplicates within itself.
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & "$FailureNI") Then
                        Call ExistingBasicPermDict.TryGetValue(SearchObjectSID & "$FailureNI", strExistingPermissions)
                        If Not String.IsNullOrEmpty(strExistingPermissions) Then
                            strSplitPermissions = New List(Of String)
                            strSplitPermissions = GetSeperatedBasicPermissions(strExistingPermissions)
                            If IsBasicPermission(strSplitPermissions) Then
                                For Each strBasicPermission In strSplitPermissions
                                    If BasicPermissions.Contains(strBasicPermission) Then
                                        If Not PresentBaseNotInheritedPExtraPermisions.Contains(strBasicPermission) Then
                                            PresentBaseNotInheritedPExtraPermisions.Add(strBasicPermission)
                                        End If
                                    Else
                                        If Not BasicPermissions.Contains(strBasicPermission) Then
                                            If Not HoldingBaseNotInheritedExtraPermisions.Contains(strBasicPermission) Then
                                                HoldingBaseNotInheritedExtraPermisions.Add(strBasicPermission)
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If
                    ' Tagged FAILURE, so the advanced search reads the FAILURE and $FailureNI keys
                    ' and stores FAILURE_ONLY rows.
                    Call SearchForAuditAdvancedPermissions(PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedPExtraPermisions, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, FAILURE, strShareName, strShareFolderName, strServerName, ItemObjectType, HoldingBaseInheritedExtraPermisions, HoldingBaseNotInheritedExtraPermisions)
                End If


                If IsAll Then
                    PresentBaseInheritedExtraPermisions = New List(Of String)
                    PresentBaseNotInheritedPExtraPermisions = New List(Of String)
                    HoldingBaseInheritedExtraPermisions = New List(Of String)
                    HoldingBaseNotInheritedExtraPermisions = New List(Of String)
                    ' The ALL and $ALLNI values are sorted exactly like the failure values, into
                    ' the freshly created lists.
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & ALL) Then
                        Call ExistingBasicPermDict.TryGetValue(SearchObjectSID & ALL, strExistingPermissions)
                        If Not String.IsNullOrEmpty(strExistingPermissions) Then
                            strSplitPermissions = New List(Of String)
                            strSplitPermissions = GetSeperatedBasicPermissions(strExistingPermissions)
                            If IsBasicPermission(strSplitPermissions) Then
                                For Each strbasicPermission In strSplitPermissions
                                    If BasicPermissions.Contains(strbasicPermission) Then
                                        If Not PresentBaseInheritedExtraPermisions.Contains(strbasicPermission) Then
                                            PresentBaseInheritedExtraPermisions.Add(strbasicPermission)
                                        End If
                                    Else
                                        If Not BasicPermissions.Contains(strbasicPermission) Then
                                            If Not HoldingBaseInheritedExtraPermisions.Contains(strbasicPermission) Then
                                                HoldingBaseInheritedExtraPermisions.Add(strbasicPermission)
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If

                    strExistingPermissions = String.Empty
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & "$ALLNI") Then
                        Call ExistingBasicPermDict.TryGetValue(SearchObjectSID & "$ALLNI", strExistingPermissions)
                        If Not String.IsNullOrEmpty(strExistingPermissions) Then
                            strSplitPermissions = New List(Of String)
                            strSplitPermissions = GetSeperatedBasicPermissions(strExistingPermissions)
                            If IsBasicPermission(strSplitPermissions) Then
                                For Each strBasicPermission In strSplitPermissions
                                    If BasicPermissions.Contains(strBasicPermission) Then
                                        If Not PresentBaseNotInheritedPExtraPermisions.Contains(strBasicPermission) Then
                                            PresentBaseNotInheritedPExtraPermisions.Add(strBasicPermission)
                                        End If
                                    Else
                                        If Not BasicPermissions.Contains(strBasicPermission) Then
                                            If Not HoldingBaseNotInheritedExtraPermisions.Contains(strBasicPermission) Then
                                                HoldingBaseNotInheritedExtraPermisions.Add(strBasicPermission)
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If

                    ' Tagged ALL, so the advanced search reads the ALL and $ALLNI keys and stores
                    ' ALL_ONLY rows.
                    Call SearchForAuditAdvancedPermissions(PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedPExtraPermisions, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, ALL, strShareName, strShareFolderName, strServerName, ItemObjectType, HoldingBaseInheritedExtraPermisions, HoldingBaseNotInheritedExtraPermisions)
                End If

            Else
                Call NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, "Unable to translate SID", "Built-in Reports", "SearchEntriesForPrincipalPermissions")
            End If


        Catch ex As Exception
            ' An exception in any pass skips the remaining passes for this principal. It is logged
            ' and not rethrown, so the caller moves on to its next account.
            Call NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAuditEntriesForPrincipalPermissions")
        End Try
    End Function

    ''' <summary>
    ''' Turns the basic rights gathered for one pass into report rows and adds advanced-right
    ''' comparisons when AdvancedPermissions is not empty. InheritanceType selects which pair of
    ''' keys is read from HoldingAdvancePerms and which outcome constant is stored; any other value
    ''' stores nothing. Each call makes at most two StoreSearchCompactedPermissions calls: one for
    ''' the inherited half flagged YES and "I", and one for the not-inherited half flagged NO and
    ''' NOTINHERITED.
    ''' </summary>
    Public Function SearchForAuditAdvancedPermissions( _
                   ByVal PresentBaseInheritedPermissions As List(Of String), _
                   ByVal PresentBaseNotInheritedPermissions As List(Of String), _
                   ByRef HoldingAdvancePerms As Dictionary(Of String, String), _
                   ByVal Username As String, _
                   ByVal strFolderPath As String, _
                   ByVal strCurrentSID As String, _
                   ByVal InheritanceType As String, _
                   ByVal strShareName As String, _
                   ByVal strShareFolderName As String, _
                   ByVal strServerName As String, _
                   ByVal ItemObejectType As String, _
                   ByVal PresentBaseInheritedExtraPermisions As List(Of String), _
                   ByVal PresentBaseNotInheritedExtraPermisions As List(Of String)) As Boolean

        ' These two lists are handed to SearchForEqualityPermissions, then counted and passed on
        ' to the store call.
        Dim iExtraPermissons As List(Of String) = New List(Of String)
        Dim nExtraPermissions As List(Of String) = New List(Of String)
        Dim strExistingPermissions As String = String.Empty
        ' PolicyAdvancedGood and NotPolicyAdvancedGood record that a half was already stored
        ' through the advanced path, so the fallback store for that half does not add a second
        ' row.
        Dim PolicyAdvancedGood As Boolean = False
        Dim NotPolicyAdvancedGood As Boolean = False
        Dim AllAdvancedGood As Boolean = False
        Dim InheritedAdvanceGood As Boolean = False
        Dim NotInherietedAdvancedGood As Boolean = False

        Try
            ' InheritanceMode 0 allows both halves, 1 only the inherited half, and 2 only the
            ' not-inherited half. Any other value leaves all three flags False, so nothing is
            ' stored even though the advanced comparisons still run.
            If AuditReportInfoSelection.InheritanceMode = 0 Then
                AllAdvancedGood = True
            ElseIf AuditReportInfoSelection.InheritanceMode = 1 Then
                InheritedAdvanceGood = True
            ElseIf AuditReportInfoSelection.InheritanceMode = 2 Then
                NotInherietedAdvancedGood = True
            End If

            ' Only SUCCESS, FAILURE and ALL are handled. The same two-half pattern repeats for
            ' each, with its own keys and outcome constant.
            Select Case InheritanceType

                Case SUCCESS
                    ' The advanced path needs selected advanced permissions, a stored key for this
                    ' SID and pass, and a non-empty value. If any of these is missing, the
                    ' fallback below decides alone.
                    If AdvancedPermissions.Count > 0 Then
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & SUCCESS) Then
                            Call HoldingAdvancePerms.TryGetValue(strCurrentSID & SUCCESS, strExistingPermissions)
                            If Not String.IsNullOrEmpty(strExistingPermissions) Then
                                ' The comparison result is read through iExtraPermissons. A row is
                                ' stored when that list is non-empty, even if no basic inherited
                                ' right was found.
                                Call SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, strExistingPermissions, iExtraPermissons, nExtraPermissions)
                                If (AllAdvancedGood Or InheritedAdvanceGood) Then
                                    If PresentBaseInheritedPermissions.Count > 0 OrElse iExtraPermissons.Count > 0 Then
                                        Call StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, iExtraPermissons, nExtraPermissions, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, SUCCESS_ONLY, YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                        PolicyAdvancedGood = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' The fallback can fire only when the advanced path above was skipped, because
                    ' with basic rights present that path would already have stored a row.
                    ' Example: with AdvancedPermissions empty, mode 0 and
                    ' PresentBaseInheritedPermissions holding Read, this stores one SUCCESS_ONLY
                    ' row with empty comparison lists.
                    If (AllAdvancedGood Or InheritedAdvanceGood) AndAlso PresentBaseInheritedPermissions.Count > 0 AndAlso PolicyAdvancedGood = False Then
                        Call StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, iExtraPermissons, nExtraPermissions, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, SUCCESS_ONLY, YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                    End If

                    ' Clearing here keeps the inherited half's comparison results out of the
                    ' not-inherited store, whose fallback passes these lists on unchanged.
                    iExtraPermissons.Clear()
                    nExtraPermissions.Clear()
                    strExistingPermissions = String.Empty
                    If AdvancedPermissions.Count > 0 Then
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & "$SuccessNI") Then

                            ' The $SuccessNI comparison runs even when mode 1 excludes the
                            ' not-inherited half; only the store is then skipped.
                            HoldingAdvancePerms.TryGetValue(strCurrentSID & "$SuccessNI", strExistingPermissions)
                            If Not String.IsNullOrEmpty(strExistingPermissions) Then
                                Call SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, strExistingPermissions, iExtraPermissons, nExtraPermissions)
                                If (AllAdvancedGood Or NotInherietedAdvancedGood) Then
                                    If PresentBaseNotInheritedPermissions.Count > 0 OrElse iExtraPermissons.Count > 0 Then
                                        ' The store call always receives all four basic lists. NO
                                        ' and NOTINHERITED mark the row as belonging to the
                                        ' not-inherited half.
                                        Call StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, iExtraPermissons, nExtraPermissions, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, SUCCESS_ONLY, NO, ItemObejectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                        NotPolicyAdvancedGood = True
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' Same fallback rule as for the inherited half, based on
                    ' PresentBaseNotInheritedPermissions and NotPolicyAdvancedGood.
                    If (AllAdvancedGood Or NotInherietedAdvancedGood) AndAlso PresentBaseNotInheritedPermissions.Count > 0 AndAlso NotPolicyAdvancedGood = False Then
                        Call StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, iExtraPermissons, nExtraPermissions, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, SUCCESS_ONLY, NO, ItemObejectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                    End If

                ' FAILURE repeats the success logic with the FAILURE and $FailureNI keys and
                ' stores FAILURE_ONLY rows.
                Case FAILURE
                    If AdvancedPermissions.Count > 0 Then
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & FAILURE) Then
                            Call HoldingAdvancePerms.TryGetValue(strCurrentSID & FAILURE, strExistingPermissions)
                            If Not String.IsNullOrEmpty(strExistingPermissions) Then
                                Call SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, strExistingPermissions, iExtraPermissons, nExtraPermissions)
                                If (AllAdvancedGood Or InheritedAdvanceGood) Then
                                    If PresentBaseInheritedPermissions.Count > 0 OrElse iExtraPermissons.Count > 0 Then
                                        Call StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, iExtraPermissons, nExtraPermissions, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, FAILURE_ONLY, YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                        PolicyAdvancedGood = True
                                    End If
                                End If
                            End If
                        End If
                    End If

                    If (AllAdvancedGood Or InheritedAdvanceGood) AndAlso PresentBaseInheritedPermissions.Count > 0 AndAlso PolicyAdvancedGood = False Then
                        Call StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, iExtraPermissons, nExtraPermissions, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, FAILURE_ONLY, YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                    End If

                    ' Reset between the halves for the same reason as in the success case.
                    iExtraPermissons.Clear()
                    nExtraPermissions.Clear()
                    strExistingPermissions = String.Empty
                    If AdvancedPermissions.Count > 0 Then
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & "$FailureNI") Then
                            Call HoldingAdvancePerms.TryGetValue(strCurrentSID & "$FailureNI", strExistingPermissions)
                            If Not String.IsNullOrEmpty(strExistingPermissions) Then
                                Call SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, strExistingPermissions, iExtraPermissons, nExtraPermissions)

                                If (AllAdvancedGood Or NotInherietedAdvancedGood) Then
                                    If PresentBaseNotInheritedPermissions.Count > 0 OrElse iExtraPermissons.Count > 0 Then
                                        Call StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, iExtraPermissons, nExtraPermissions, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, FAILURE_ONLY, NO, ItemObejectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                        NotPolicyAdvancedGood = True
                                    End If
                                End If
                            End If
                        End If
                    End If

                    If (AllAdvancedGood Or NotInherietedAdvancedGood) AndAlso PresentBaseNotInheritedPermissions.Count > 0 AndAlso NotPolicyAdvancedGood = False Then
                        Call StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, iExtraPermissons, nExtraPermissions, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, FAILURE_ONLY, NO, ItemObejectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                    End If

                ' ALL uses the ALL and $ALLNI keys and stores ALL_ONLY rows.
                Case ALL
                    If AdvancedPermissions.Count > 0 Then
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & ALL) Then
                            Call HoldingAdvancePerms.TryGetValue(strCurrentSID & ALL, strExistingPermissions)
                            If Not String.IsNullOrEmpty(strExistingPermissions) Then
                                Call SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, strExistingPermissions, iExtraPermissons, nExtraPermissions)

                                If (AllAdvancedGood Or InheritedAdvanceGood) Then
                                    If PresentBaseInheritedPermissions.Count > 0 OrElse iExtraPermissons.Count > 0 Then
                                        Call StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, iExtraPermissons, nExtraPermissions, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALL_ONLY, YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                        PolicyAdvancedGood = True
                                    End If
                                End If
                            End If
                        End If
                    End If

                    If (AllAdvancedGood Or InheritedAdvanceGood) AndAlso PresentBaseInheritedPermissions.Count > 0 AndAlso PolicyAdvancedGood = False Then
                        Call StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, iExtraPermissons, nExtraPermissions, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALL_ONLY, YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                    End If
                    ' Cleared before the $ALLNI half, as in the other two cases.
                    iExtraPermissons.Clear()
                    nExtraPermissions.Clear()
                    strExistingPermissions = String.Empty
                    If AdvancedPermissions.Count > 0 Then
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & "$ALLNI") Then

                            HoldingAdvancePerms.TryGetValue(strCurrentSID & "$ALLNI", strExistingPermissions)
                            If Not String.IsNullOrEmpty(strExistingPermissions) Then
                                Call SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, strExistingPermissions, iExtraPermissons, nExtraPermissions)

                                If (AllAdvancedGood Or NotInherietedAdvancedGood) Then
                                    If PresentBaseNotInheritedPermissions.Count > 0 OrElse iExtraPermissons.Count > 0 Then
                                        Call StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, iExtraPermissons, nExtraPermissions, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALL_ONLY, NO, ItemObejectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                        NotPolicyAdvancedGood = True
                                    End If
                                End If
                            End If
                        End If
                    End If

                    If (AllAdvancedGood Or NotInherietedAdvancedGood) AndAlso PresentBaseNotInheritedPermissions.Count > 0 AndAlso NotPolicyAdvancedGood = False Then
                        Call StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, iExtraPermissons, nExtraPermissions, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALL_ONLY, NO, ItemObejectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                    End If
            End Select
        Catch ex As Exception
            ' Errors are logged and not rethrown, so the calling method continues with its next
            ' pass.
            Call NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAuditAdvancedPermissions")
        End Try
    End Function


#End Region

End Class
