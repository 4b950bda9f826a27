' Turns one principal's stored audit permission strings into report entries, working through two
' dictionaries keyed by the principal's SID followed by a suffix, such as "<sid>" & ALLOW or
' "<sid>$AllowNI". The two entry methods read the basic strings for each selected outcome, turn
' each into a deduplicated list, and pass a pair of lists to an advanced-search method together
' with the advanced dictionary. SearchForAuditAllAdvancedPermissions resolves the matching
' advanced string through SearchForAllEqualityPermissions. Depending on
' AuditReportInfoSelection.InheritanceMode, it then hands the results to
' StoreSearchCompactedPermissions at most once per pass. Exceptions are logged through
' mGlob.WriteToLog and not rethrown.
Imports System.ComponentModel

Imports System.Data.SqlClient
Imports NTFSAuditorDBManager
Imports NTFSAuditorUtility
Imports NTFSAuditorCommon
Imports System.Management
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.DirectoryServices

Partial Public Class BuiltinReports

    ''' <summary>
    ''' Gathers one principal's basic permissions for a single item and runs one advanced search per
    ''' selected outcome. With IsSuccess it reads the SID's ALLOW and "$AllowNI" entries and runs a
    ''' SUCCESS pass. With IsFailure it reads the DENY and "$DenyNI" entries and runs a FAILURE
    ''' pass. Setting both flags gives two passes, SUCCESS first. Both dictionaries are only read
    ''' here. Storing happens further down, inside SearchForAuditAllAdvancedPermissions.
    ''' </summary>
    Public Function SearchAuditEntriesForAllPrincipalPermissions(ByRef ExistingBasicPermDict As Dictionary(Of String, String), _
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
                                                                 ByVal ItemObjectType As String) As Boolean
        Dim strInheritance As String = String.Empty
        Dim strPerms As String
        Dim PresentAllBasicPermissions As New List(Of String)
        Dim PresentExtraPermissions As New List(Of String)
        ' Each of these four lists collects the split permissions of exactly one key. The plain
        ' ALLOW and DENY entries go to the Inherited and NotInherited lists, and the NI-suffixed
        ' entries go to the matching Extra lists.
        Dim PresentBaseInheritedPermissions As New List(Of String)
        Dim PresentBaseNotInheritedPermissions As New List(Of String)
        Dim PresentBaseInheritedExtraPermisions As New List(Of String)
        Dim PresentBaseNotInheritedExtraPermisions As New List(Of String)
        ' These lists are passed empty as the last two arguments of the advanced-search calls.
        ' SUCCESS and FAILURE each get their own pair.
        Dim PresentNotInheritedExtraPermissions As New List(Of String)
        Dim FailureExtraPermissions As New List(Of String)
        Dim FailureNotInheritedExtraPermissions As New List(Of String)
        Try
            strPerms = String.Empty
            ' The SID is the prefix of every key read below, so without one nothing is looked up
            ' and only a log entry is written.
            If Not String.IsNullOrEmpty(SearchObjectSID) Then
                If IsSuccess Then
                    ' ContainsKey guards the lookup, so strPerms is assigned by TryGetValue only
                    ' when the "<sid>" & ALLOW entry exists. An empty stored string is skipped the
                    ' same way as a missing key.
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & ALLOW) Then
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID & ALLOW, strPerms)
                        If Not String.IsNullOrEmpty(strPerms) Then
                            Dim Success_Allow As New List(Of String)
                            ' GetSeperatedBasicPermissions turns the stored string into a list of
                            ' permission names. The list is kept only if IsBasicPermission accepts
                            ' it as a whole; otherwise nothing from this key is added.
                            Success_Allow = GetSeperatedBasicPermissions(strPerms)
                            If IsBasicPermission(Success_Allow) Then
                                For Each perms As String In Success_Allow
                                    ' The Contains check keeps each name once. For example, if the
                                    ' split yields Read, Write, Read, the list ends as Read,
                                    ' Write.
                                    If Not PresentBaseInheritedPermissions.Contains(perms) Then
                                        PresentBaseInheritedPermissions.Add(perms)
                                    End If
                                Next
                            End If
                        End If
                    End If
                    ' Reset between lookups, so the value read for ALLOW cannot be taken for the
                    ' "$AllowNI" value.
                    strPerms = String.Empty
                    PresentBaseInheritedExtraPermisions.Clear()
                    ' The "$AllowNI" entry fills the list that becomes the second list argument.
                    ' Inside the advanced search, that argument gates the not-inherited pass.
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & "$AllowNI") Then
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID & "$AllowNI", strPerms)
                        If Not String.IsNullOrEmpty(strPerms) Then
                            Dim Success_Allow_NI As New List(Of String)
                            Success_Allow_NI = GetSeperatedBasicPermissions(strPerms)
                            If IsBasicPermission(Success_Allow_NI) Then
                                For Each perms As String In Success_Allow_NI
                                    If Not PresentBaseInheritedExtraPermisions.Contains(perms) Then
                                        PresentBaseInheritedExtraPermisions.Add(perms)
                                    End If
                                Next
                            End If
                        End If
                    End If
                    ' SUCCESS pass. The ALLOW list goes in as the inherited-base argument and the
                    ' "$AllowNI" list as the not-inherited-base argument, followed by the advanced
                    ' dictionary, the item details and SUCCESS as the inheritance type.
                    Me.SearchForAuditAllAdvancedPermissions(PresentBaseInheritedPermissions, _
                                                          PresentBaseInheritedExtraPermisions, _
                                                          ExistingAdvancedPermsDict, _
                                                          strUserName, _
                                                          strFolderpath, _
                                                          SearchObjectSID, SUCCESS, strShareName, strShareFolderName, strServerName, ItemObjectType, PresentExtraPermissions, PresentNotInheritedExtraPermissions)

                End If
                ' The FAILURE pass uses its own lists, so nothing read for SUCCESS reaches it.
                If IsFailure Then
                    ' Same read, split and dedupe sequence as for ALLOW, here for the DENY key. It
                    ' fills the list passed as the inherited-base argument of the FAILURE pass.
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & DENY) Then
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID & DENY, strPerms)
                        If Not String.IsNullOrEmpty(strPerms) Then
                            Dim Failure_Deny As New List(Of String)
                            Failure_Deny = GetSeperatedBasicPermissions(strPerms)
                            If IsBasicPermission(Failure_Deny) Then
                                For Each perms As String In Failure_Deny
                                    If Not PresentBaseNotInheritedPermissions.Contains(perms) Then
                                        PresentBaseNotInheritedPermissions.Add(perms)
                                    End If
                                Next
                            End If
                        End If
                    End If
                    strPerms = String.Empty
                    ' "$DenyNI" entries fill the list passed as the not-inherited-base argument of
                    ' the FAILURE pass.
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & "$DenyNI") Then
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID & "$DenyNI", strPerms)
                        If Not String.IsNullOrEmpty(strPerms) Then
                            Dim Failure_Deny_NI As New List(Of String)
                            Failure_Deny_NI = GetSeperatedBasicPermissions(strPerms)
                            If IsBasicPermission(Failure_Deny_NI) Then
                                For Each perms As String In Failure_Deny_NI
                                    If Not PresentBaseNotInheritedExtraPermisions.Contains(perms) Then
                                        PresentBaseNotInheritedExtraPermisions.Add(perms)
                                    End If
                                Next
                            End If
                        End If
                    End If
                    ' FAILURE pass. FAILURE selects the failure keys and FAILURE_ONLY marking
                    ' inside the advanced search.
                    Me.SearchForAuditAllAdvancedPermissions(PresentBaseNotInheritedPermissions, _
                                                            PresentBaseNotInheritedExtraPermisions, ExistingAdvancedPermsDict, _
                                                            strUserName, strFolderpath, _
                                                            SearchObjectSID, FAILURE, _
                                                            strShareName, _
                                                            strShareFolderName, strServerName, ItemObjectType, FailureExtraPermissions, FailureNotInheritedExtraPermissions)

                End If
            Else
                mGlob.WriteToLog(Err.Number, "Unable to translate SID", _
                                "Built-in Reports", "SearchEntriesForPrincipalPermissions")
            End If
        Catch ex As Exception
            ' An exception anywhere in the lookups or the nested searches ends the whole method,
            ' so a failing SUCCESS pass also prevents the FAILURE pass. The Catch block fills the
            ' VB Err object, and its number and description are logged.
            mGlob.WriteToLog(Err.Number, Err.Description, _
                             "Built-in Reports", "SearchAuditEntriesForAllPrincipalPermissions")
        End Try
    End Function

    ''' <summary>
    ''' Resolves the advanced entry for one SID and outcome and passes the results to
    ''' StoreSearchCompactedPermissions. Each outcome runs two passes, inherited and not-inherited,
    ''' and each pass stores at most once. InheritanceMode decides which passes may store. The
    ''' inherited pass is gated by the first list argument, and the not-inherited pass by the
    ''' second.
    ''' </summary>
    Public Function SearchForAuditAllAdvancedPermissions(ByVal PresentBaseInheritedPermissions As List(Of String), _
                                                    ByVal PresentBaseNotInheritedPermissions As List(Of String),
                                                    ByRef HoldingAdvancePerms As Dictionary(Of String, String), _
                                                    ByVal Username As String,
                                                    ByVal strFolderPath As String, _
                                                    ByVal strCurrentSID As String, _
                                                    ByVal InheritanceType As String,
                                                    ByVal strShareName As String, _
                                                    ByVal strShareFolderName As String, _
                                                    ByVal strServerName As String, _
                                                    ByVal ItemObejectType As String, _
                                                    ByVal PresentBaseInheritedExtraPermisions As List(Of String), _
                                                    ByVal PresentBaseNotInheritedExtraPermisions As List(Of String)) As Boolean
        ' These flags record that a pass already stored in its advanced-entry branch, so the
        ' fallback call that follows is skipped and nothing is stored twice.
        Dim IsNotInheritEqual, IsInheritEqual As Boolean
        Dim StrPerminsMain As String = String.Empty
        ' SearchForAllEqualityPermissions fills these two lists, and their counts are checked
        ' afterwards. They are then passed on to StoreSearchCompactedPermissions and cleared
        ' between the inherited and not-inherited passes.
        Dim AdvancedpermsHolding As New List(Of String)
        Dim BasicPermsHolding As New List(Of String)
        Dim mvarReturnValue As Boolean
        Dim isAll As Boolean
        Dim isNone As Boolean
        Dim isThis As Boolean
        IsNotInheritEqual = False
        IsInheritEqual = False
        isNone = False
        isAll = False
        isThis = False
        Try
            ' Mode 0 sets isAll, 1 sets isNone and 2 sets isThis. isAll or isNone lets the
            ' inherited pass store; isAll or isThis lets the not-inherited pass store. So mode 1
            ' stores only the inherited pass, mode 2 only the not-inherited pass, and mode 0 both.
            ' Any other value leaves all three flags False, and nothing is stored.
            If AuditReportInfoSelection.InheritanceMode = 0 Then
                isAll = True
            ElseIf AuditReportInfoSelection.InheritanceMode = 1 Then
                isNone = True
            ElseIf AuditReportInfoSelection.InheritanceMode = 2 Then
                isThis = True
            End If
            ' Only SUCCESS and FAILURE are handled; any other InheritanceType matches no Case, and
            ' the method stores nothing.
            Select Case InheritanceType
                Case SUCCESS
                    ' Inherited SUCCESS pass. The advanced string is read under the SID plus
                    ' SUCCESS and resolved against AdvancedPermissions into the two holding lists.
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & SUCCESS) Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & SUCCESS, StrPerminsMain)
                        If Not String.IsNullOrEmpty(StrPerminsMain) Then
                            Me.SearchForAllEqualityPermissions(AdvancedPermissions, strCurrentSID, StrPerminsMain, AdvancedpermsHolding, BasicPermsHolding)
                            ' Stores when there is a basic inherited permission or a resolved
                            ' advanced one. If the entry exists but both lists come back empty,
                            ' nothing is stored and IsInheritEqual stays False.
                            If (isAll Or isNone) AndAlso (PresentBaseInheritedPermissions.Count > 0 OrElse AdvancedpermsHolding.Count > 0) Then
                                Me.StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, AdvancedpermsHolding, BasicPermsHolding, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, SUCCESS_ONLY, YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                IsInheritEqual = True
                            End If
                        End If
                    End If
                    ' Fallback for a missing or empty advanced entry: the basic list alone
                    ' triggers the store, with empty holding lists. Example in mode 0: basic list
                    ' {Read} and no "<sid>" & SUCCESS key. The block above is skipped,
                    ' IsInheritEqual stays False, and this call stores once. Had the key resolved
                    ' to items, the block above would have stored and this call would be skipped.
                    If (isAll Or isNone) AndAlso (PresentBaseInheritedPermissions.Count > 0 AndAlso Not IsInheritEqual) Then
                        Me.StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, AdvancedpermsHolding, BasicPermsHolding, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, SUCCESS_ONLY, YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                    End If
                    ' Without these resets, advanced items found under the SUCCESS key would be
                    ' counted again and stored a second time under NOTINHERITED in the pass below.
                    AdvancedpermsHolding.Clear()
                    BasicPermsHolding.Clear()
                    StrPerminsMain = String.Empty
                    ' Not-inherited SUCCESS pass, keyed by the SID plus "$SuccessNI". It follows
                    ' the same pattern, but is gated by the second list argument and stored with
                    ' NO and NOTINHERITED instead of YES and "I".
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & "$SuccessNI") Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & "$SuccessNI", StrPerminsMain)
                        If Not String.IsNullOrEmpty(StrPerminsMain) Then
                            Me.SearchForAllEqualityPermissions(AdvancedPermissions, strCurrentSID, StrPerminsMain, AdvancedpermsHolding, BasicPermsHolding)
                            If (isAll Or isThis) AndAlso (PresentBaseNotInheritedPermissions.Count > 0 OrElse AdvancedpermsHolding.Count > 0) Then
                                Me.StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, AdvancedpermsHolding, BasicPermsHolding, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, SUCCESS_ONLY, NO, ItemObejectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                IsNotInheritEqual = True
                            End If
                        End If
                    End If
                    ' Fallback for the not-inherited pass. It fires only when the "$SuccessNI"
                    ' entry is missing or empty and the second list argument is not empty.
                    If (isAll Or isThis) AndAlso (PresentBaseNotInheritedPermissions.Count > 0 AndAlso Not IsNotInheritEqual) Then
                        Me.StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, AdvancedpermsHolding, BasicPermsHolding, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, SUCCESS_ONLY, NO, ItemObejectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                    End If
                ' FAILURE repeats the two-pass pattern with FAILURE_ONLY. Its inherited advanced
                ' entry is keyed by the SID plus DENY, and its not-inherited one by the SID plus
                ' "$FailureNI".
                Case FAILURE
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & DENY) Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & DENY, StrPerminsMain)
                        If Not String.IsNullOrEmpty(StrPerminsMain) Then
                            Me.SearchForAllEqualityPermissions(AdvancedPermissions, strCurrentSID, StrPerminsMain, AdvancedpermsHolding, BasicPermsHolding)
                            If (isAll Or isNone) AndAlso (PresentBaseInheritedPermissions.Count > 0 OrElse AdvancedpermsHolding.Count > 0) Then
                                Me.StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, AdvancedpermsHolding, BasicPermsHolding, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, FAILURE_ONLY, YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                IsInheritEqual = True
                            End If
                        End If
                    End If
                    If (isAll Or isNone) AndAlso (PresentBaseInheritedPermissions.Count > 0 AndAlso Not IsInheritEqual) Then
                        Me.StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, AdvancedpermsHolding, BasicPermsHolding, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, FAILURE_ONLY, YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                    End If
                    ' Same reset as in the SUCCESS case, keeping the DENY results out of the
                    ' "$FailureNI" pass.
                    AdvancedpermsHolding.Clear()
                    BasicPermsHolding.Clear()
                    StrPerminsMain = String.Empty
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & "$FailureNI") Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & "$FailureNI", StrPerminsMain)
                        If Not String.IsNullOrEmpty(StrPerminsMain) Then
                            Me.SearchForAllEqualityPermissions(AdvancedPermissions, strCurrentSID, StrPerminsMain, AdvancedpermsHolding, BasicPermsHolding)
                            If (isAll Or isThis) AndAlso (PresentBaseNotInheritedPermissions.Count > 0 OrElse AdvancedpermsHolding.Count > 0) Then
                                Me.StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, AdvancedpermsHolding, BasicPermsHolding, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, FAILURE_ONLY, NO, ItemObejectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                IsNotInheritEqual = True
                            End If
                        End If
                    End If
                    ' Fallback for the FAILURE not-inherited pass, under the same conditions as
                    ' the SUCCESS one.
                    If (isAll Or isThis) AndAlso (PresentBaseNotInheritedPermissions.Count > 0 AndAlso Not IsNotInheritEqual) Then
                        Me.StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, AdvancedpermsHolding, BasicPermsHolding, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, FAILURE_ONLY, NO, ItemObejectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                    End If
            End Select

            Return mvarReturnValue
        Catch ex As Exception
            ' Exceptions from the lookups, from SearchForAllEqualityPermissions or from
            ' StoreSearchCompactedPermissions are logged here and not rethrown.
            mGlob.WriteToLog(Err.Number, Err.Description, _
                             "Built-in Reports", "SearchAuditallAdvancedPermissions")
        End Try

    End Function

    ''' <summary>
    ''' Gathers basic permissions for a principal across all items and forwards them to
    ''' SearchAllItemsForAuditAllAdvancedPermissions. The basic keys here use the SUCCESS and
    ''' FAILURE suffixes. A third pass, enabled by IsAll, reads the ALL and "$ALLNI" entries. Each
    ''' enabled flag yields one call, in the order SUCCESS, FAILURE, ALL, so all three flags give
    ''' three calls.
    ''' </summary>
    Public Function SearchAllItemsForAuditAllPrincipalPermissions(ByRef ExistingBasicPermDict As Dictionary(Of String, String), _
                                                              ByRef ExistingAdvancedPermsDict As Dictionary(Of String, String), _
                                                              ByVal IsSuccess As Boolean, _
                                                              ByVal IsFailure As Boolean, _
                                                              ByVal SearchObjectSID As String, _
                                                              ByVal strUserName As String, _
                                                              ByVal strFolderpath As String, _
                                                              ByVal strShareName As String, _
                                                              ByVal strShareFolderName As String, _
                                                              ByVal strServerName As String, _
                                                              ByVal objectType As String, ByVal IsAll As Boolean) As Boolean
        Dim strInheritance As String = String.Empty
        Dim strPerms As String
        Dim PresentAllBasicPermissions As New List(Of String)
        Dim PresentExtraPermissions As New List(Of String)
        ' As in the single-item search, each list holds the deduplicated split permissions of one
        ' key. Here the NotInherited pair is shared by the FAILURE and ALL passes.
        Dim PresentBaseInheritedPermissions As New List(Of String)
        Dim PresentBaseNotInheritedPermissions As New List(Of String)
        Dim PresentBaseInheritedExtraPermisions As New List(Of String)
        Dim PresentBaseNotInheritedExtraPermisions As New List(Of String)
        Dim PresentNotInheritedExtraPermissions As New List(Of String)
        Dim FailureExtraPermissions As New List(Of String)
        Dim FailureNotInheritedExtraPermissions As New List(Of String)
        Try
            strPerms = String.Empty
            If Not String.IsNullOrEmpty(SearchObjectSID) Then
                If IsSuccess Then
                    ' SUCCESS pass. The SID plus SUCCESS fills the first list argument, and the
                    ' SID plus "$SuccessNI" fills the second.
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & SUCCESS) Then
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID & SUCCESS, strPerms)
                        If Not String.IsNullOrEmpty(strPerms) Then
                            Dim Success_Allow As New List(Of String)
                            Success_Allow = GetSeperatedBasicPermissions(strPerms)
                            If IsBasicPermission(Success_Allow) Then
                                For Each perms As String In Success_Allow
                                    If Not PresentBaseInheritedPermissions.Contains(perms) Then
                                        PresentBaseInheritedPermissions.Add(perms)
                                    End If
                                Next
                            End If
                        End If
                    End If
                    strPerms = String.Empty
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & "$SuccessNI") Then
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID & "$SuccessNI", strPerms)
                        If Not String.IsNullOrEmpty(strPerms) Then
                            Dim Success_Allow_NI As New List(Of String)
                            Success_Allow_NI = GetSeperatedBasicPermissions(strPerms)
                            If IsBasicPermission(Success_Allow_NI) Then
                                For Each perms As String In Success_Allow_NI
                                    If Not PresentBaseInheritedExtraPermisions.Contains(perms) Then
                                        PresentBaseInheritedExtraPermisions.Add(perms)
                                    End If
                                Next
                            End If
                        End If
                    End If
                    ' The success lists are used only by this call; the later passes work on the
                    ' NotInherited pair.
                    Me.SearchAllItemsForAuditAllAdvancedPermissions(PresentBaseInheritedPermissions, _
                                                          PresentBaseInheritedExtraPermisions, _
                                                          ExistingAdvancedPermsDict, _
                                                          strUserName, _
                                                          strFolderpath, _
                                                          SearchObjectSID, SUCCESS, strShareName, strShareFolderName, strServerName, objectType, PresentExtraPermissions, PresentNotInheritedExtraPermissions)

                End If
                If IsFailure Then
                    ' Clearing here makes the FAILURE pass start from empty lists regardless of
                    ' earlier steps, just as the ALL pass clears them after FAILURE has filled
                    ' them.
                    PresentBaseNotInheritedPermissions.Clear()
                    PresentBaseNotInheritedExtraPermisions.Clear()
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & FAILURE) Then
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID & FAILURE, strPerms)
                        Dim Failure_Deny As New List(Of String)
                        Failure_Deny = GetSeperatedBasicPermissions(strPerms)
                        If IsBasicPermission(Failure_Deny) Then
                            For Each perms As String In Failure_Deny
                                If Not PresentBaseNotInheritedPermissions.Contains(perms) Then
                                    PresentBaseNotInheritedPermissions.Add(perms)
                                End If
                            Next
                        End If
                    End If
                    strPerms = String.Empty
                    ' "$FailureNI" entries fill the second list argument of the FAILURE call.
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & "$FailureNI") Then
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID & "$FailureNI", strPerms)
                        If Not String.IsNullOrEmpty(strPerms) Then
                            Dim Failure_Deny_NI As New List(Of String)
                            Failure_Deny_NI = GetSeperatedBasicPermissions(strPerms)
                            If IsBasicPermission(Failure_Deny_NI) Then
                                For Each perms As String In Failure_Deny_NI
                                    If Not PresentBaseNotInheritedExtraPermisions.Contains(perms) Then
                                        PresentBaseNotInheritedExtraPermisions.Add(perms)
                                    End If
                                Next
                            End If
                        End If
                    End If
                    ' FAILURE call. It uses the FailureExtraPermissions pair as its trailing
                    ' lists.
                    Me.SearchAllItemsForAuditAllAdvancedPermissions(PresentBaseNotInheritedPermissions, _
                                                            PresentBaseNotInheritedExtraPermisions, ExistingAdvancedPermsDict, _
                                                            strUserName, strFolderpath, _
                                                            SearchObjectSID, FAILURE, strShareName, strShareFolderName, strServerName, objectType, FailureExtraPermissions, FailureNotInheritedExtraPermissions)

                End If
                ' The ALL pass reuses the FAILURE lists, so the Clear calls drop the FAILURE
                ' entries first. For example, if FAILURE produced {Write} and the ALL key holds
                ' {Read}, without the reset the ALL call would receive {Write, Read}.
                If IsAll Then
                    PresentBaseNotInheritedPermissions.Clear()
                    PresentBaseNotInheritedExtraPermisions.Clear()
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & ALL) Then
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID & ALL, strPerms)
                        Dim AllAPTOItems As New List(Of String)
                        AllAPTOItems = GetSeperatedBasicPermissions(strPerms)
                        If IsBasicPermission(AllAPTOItems) Then
                            For Each perms As String In AllAPTOItems
                                If Not PresentBaseNotInheritedPermissions.Contains(perms) Then
                                    PresentBaseNotInheritedPermissions.Add(perms)
                                End If
                            Next
                        End If
                    End If
                    strPerms = String.Empty
                    ' "$ALLNI" entries fill the second list argument of the ALL call, read the
                    ' same way as the other NI keys.
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & "$ALLNI") Then
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID & "$ALLNI", strPerms)
                        If Not String.IsNullOrEmpty(strPerms) Then
                            Dim AllNIAPTOItems As New List(Of String)
                            AllNIAPTOItems = GetSeperatedBasicPermissions(strPerms)
                            If IsBasicPermission(AllNIAPTOItems) Then
                                For Each perms As String In AllNIAPTOItems
                                    If Not PresentBaseNotInheritedExtraPermisions.Contains(perms) Then
                                        PresentBaseNotInheritedExtraPermisions.Add(perms)
                                    End If
                                Next
                            End If
                        End If
                    End If
                    ' ALL call. It receives the same trailing pair of lists that was handed to the
                    ' FAILURE call.
                    Me.SearchAllItemsForAuditAllAdvancedPermissions(PresentBaseNotInheritedPermissions, _
                                                            PresentBaseNotInheritedExtraPermisions, ExistingAdvancedPermsDict, _
                                                            strUserName, strFolderpath, _
                                                            SearchObjectSID, ALL, strShareName, strShareFolderName, strServerName, objectType, FailureExtraPermissions, FailureNotInheritedExtraPermissions)

                End If
            End If
        Catch ex As Exception
            ' Any exception ends the remaining passes and is logged with the Err object's number
            ' and description instead of being rethrown.
            mGlob.WriteToLog(Err.Number, Err.Description, _
                             "Built-in Reports", "SearchAllItemsForPrincipalPermissions")
        End Try
    End Function

End Class
