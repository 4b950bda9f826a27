' Turns stored permission strings for one security principal on one file-system item into report
' rows, for both access entries (allow/deny) and audit entries (success/failure/all).
' SearchEntriesForAllPrincipalPermissions reads basic permission strings from a dictionary keyed
' by SID plus a suffix, splits and de-duplicates them, and passes the lists to
' SearchForAllAdvancedPermissions. SearchAllItemsForAuditAllAdvancedPermissions follows the same
' pattern for audit entries. Both look up the matching advanced string under the same kind of key,
' expand it with SearchForAllEqualityPermissions against Me.AdvancedPermissions, and write rows
' through StoreSearchCompactedPermissions. The report's inheritance mode decides whether inherited
' rows, not-inherited rows or both are written. Exceptions are logged through mGlob.WriteToLog and
' are not rethrown.
Imports NTFSAuditorCommon
Partial Public Class BuiltinReports

#Region "Global Functions"
    ''' <summary>
    ''' Writes the audit rows for one SID and one audit type (SUCCESS, FAILURE or ALL), first the
    ''' inherited row and then the not-inherited row. For each half it reads the advanced string
    ''' stored under the SID key and expands it into two extra-permission lists. It stores a row
    ''' when the matching base list or the first extra list is non-empty. If no advanced string is
    ''' found, it stores the base list alone.
    ''' </summary>
    Public Function SearchAllItemsForAuditAllAdvancedPermissions(ByVal PresentBaseInheritedPermissions As List(Of String), ByVal PresentBaseNotInheritedPermissions As List(Of String), ByRef HoldingAdvancePerms As Dictionary(Of String, String), _
                                                                 ByVal Username As String, ByVal strFolderPath As String, ByVal strCurrentSID As String, _
                                                                 ByVal InheritanceType As String, ByVal strShareName As String, ByVal strShareFolderName As String, _
                                                                 ByVal strServerName As String, ByVal ObjectType As String, _
                                                                 ByVal PresentBaseInheritedExtraPermisions As List(Of String), _
                                                                 ByVal PresentBaseNotInheritedExtraPermisions As List(Of String)) As Boolean
        ' SearchForAllEqualityPermissions fills these two lists. They are reused for the inherited
        ' half and then the not-inherited half, and are cleared between the two so results from
        ' one half never reach the other half's row.
        Dim strExtraPermissionsCat1 As List(Of String) = New List(Of String)
        Dim strExtraPermissionsCat2 As List(Of String) = New List(Of String)
        Dim result As Boolean
        Dim strPermissionString As String = String.Empty
        ' Set to True once the lookup branch has written a row for that half. The fallback that
        ' follows checks it, so a half is never written twice in one call.
        Dim IsBaseInheritedEmpty As Boolean = False
        Dim IsBaseNotInheritedEmpty As Boolean = False
        ' At most one of these three flags becomes True. BothInheritedEnabled opens both the
        ' inherited and the not-inherited halves; each of the other two opens only its own half.
        Dim BothInheritedEnabled As Boolean = False
        Dim InheritedEnabled As Boolean = False
        Dim NonInheritedEnabled As Boolean = False
        Try
            ' The mode comes from AuditReportInfoSelection here. SearchForAllAdvancedPermissions
            ' reads InheritanceMode instead. If the mode matches none of the three values, every
            ' flag stays False and no row is stored for any audit type.
            If Me.AuditReportInfoSelection.InheritanceMode = AuditReportInheritanceModeEnum.BothInheritedNotInheritedACEInOneColumnSet Then
                BothInheritedEnabled = True
            ElseIf Me.AuditReportInfoSelection.InheritanceMode = AuditReportInheritanceModeEnum.InheritedACESeparateColumnSetEnabled Then
                InheritedEnabled = True
            ElseIf Me.AuditReportInfoSelection.InheritanceMode = AuditReportInheritanceModeEnum.NotInheritedACESeparateColumnSetEnabled Then
                NonInheritedEnabled = True
            End If
            ' InheritanceType is matched against the same constants that form the dictionary key
            ' suffix. A value other than SUCCESS, FAILURE or ALL falls through the Select and
            ' nothing is stored.
            Select Case InheritanceType
                Case SUCCESS
                    ' The inherited key is the SID followed directly by the audit constant, with
                    ' no separator, for example strCurrentSID & SUCCESS. ContainsKey followed by
                    ' TryGetValue leaves strPermissionString empty when the key is missing.
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & SUCCESS) = True Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & SUCCESS, strPermissionString)
                        If String.IsNullOrEmpty(strPermissionString) = False Then
                            ' Only a non-empty advanced string is expanded. The first list (Cat1)
                            ' decides below whether a row is worth writing; the second list (Cat2)
                            ' is only handed through to the store call.
                            SearchForAllEqualityPermissions(Me.AdvancedPermissions, strCurrentSID, strPermissionString, strExtraPermissionsCat1, strExtraPermissionsCat2)
                            ' Example: with the inherited half open, an empty base inherited list
                            ' and one entry in Cat1, the row is still written. With an empty base
                            ' list and an empty Cat1, nothing is written even if Cat2 has entries.
                            If (BothInheritedEnabled Or InheritedEnabled) = True AndAlso (PresentBaseInheritedPermissions.Count > 0 OrElse strExtraPermissionsCat1.Count > 0) Then
                                StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, strExtraPermissionsCat1, strExtraPermissionsCat2, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, SUCCESS_ONLY, YES, ObjectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                IsBaseInheritedEmpty = True
                            End If
                        End If
                    End If
                    ' This fallback is reached with the base list non-empty and no row written
                    ' yet, which happens when the key is missing or its value is empty. In that
                    ' case the Cat lists are still empty, so the row carries only the base
                    ' inherited permissions.
                    If (BothInheritedEnabled Or InheritedEnabled) = True AndAlso PresentBaseInheritedPermissions.Count > 0 AndAlso IsBaseInheritedEmpty = False Then
                        StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, strExtraPermissionsCat1, strExtraPermissionsCat2, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, SUCCESS_ONLY, YES, ObjectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                    End If
                    ' Resetting the lists and the string here makes the not-inherited lookup start
                    ' clean. Without it, a missing "$SuccessNI" key would still leave the
                    ' inherited values in place for the NI row.
                    strExtraPermissionsCat1.Clear()
                    strExtraPermissionsCat2.Clear()
                    strPermissionString = String.Empty
                    ' The not-inherited key uses a fixed literal suffix rather than a constant. It
                    ' must match exactly how the caller filled HoldingAdvancePerms, or the NI
                    ' lookup silently finds nothing and only the fallback can fire.
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & "$SuccessNI") = True Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & "$SuccessNI", strPermissionString)
                        If String.IsNullOrEmpty(strPermissionString) = False Then
                            SearchForAllEqualityPermissions(Me.AdvancedPermissions, strCurrentSID, strPermissionString, strExtraPermissionsCat1, strExtraPermissionsCat2)
                            ' This mirrors the inherited test but uses the not-inherited base list
                            ' and the not-inherited half of the mode. The row is marked with NO
                            ' and NOTINHERITED instead of YES and "I".
                            If (BothInheritedEnabled Or NonInheritedEnabled) = True AndAlso (PresentBaseNotInheritedPermissions.Count > 0 OrElse strExtraPermissionsCat1.Count > 0) Then
                                StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, strExtraPermissionsCat1, strExtraPermissionsCat2, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, SUCCESS_ONLY, NO, ObjectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                IsBaseNotInheritedEmpty = True
                            End If
                        End If
                    End If
                    ' This fallback writes the base not-inherited permissions with empty extras
                    ' when no advanced NI string produced a row.
                    If (BothInheritedEnabled Or NonInheritedEnabled) = True AndAlso PresentBaseNotInheritedPermissions.Count > 0 AndAlso IsBaseNotInheritedEmpty = False Then
                        StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, strExtraPermissionsCat1, strExtraPermissionsCat2, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, SUCCESS_ONLY, NO, ObjectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                    End If
                ' The failure branch repeats the success steps with the FAILURE key suffix, the
                ' "$FailureNI" literal and FAILURE_ONLY as the row type. The two "written" flags
                ' are still False at this point because only one Case runs per call.
                Case FAILURE
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & FAILURE) = True Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & FAILURE, strPermissionString)
                        If String.IsNullOrEmpty(strPermissionString) = False Then
                            SearchForAllEqualityPermissions(Me.AdvancedPermissions, strCurrentSID, strPermissionString, strExtraPermissionsCat1, strExtraPermissionsCat2)
                            If (BothInheritedEnabled Or InheritedEnabled) = True AndAlso (PresentBaseInheritedPermissions.Count > 0 OrElse strExtraPermissionsCat1.Count > 0) Then
                                StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, strExtraPermissionsCat1, strExtraPermissionsCat2, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, FAILURE_ONLY, YES, ObjectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                IsBaseInheritedEmpty = True
                            End If
                        End If
                    End If
                    If (BothInheritedEnabled Or InheritedEnabled) = True AndAlso PresentBaseInheritedPermissions.Count > 0 AndAlso IsBaseInheritedEmpty = False Then
                        StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, strExtraPermissionsCat1, strExtraPermissionsCat2, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, FAILURE_ONLY, YES, ObjectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                    End If
                    ' Clearing here keeps the inherited failure expansion out of the not-inherited
                    ' failure row.
                    strExtraPermissionsCat1.Clear()
                    strExtraPermissionsCat2.Clear()
                    strPermissionString = String.Empty
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & "$FailureNI") = True Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & "$FailureNI", strPermissionString)
                        If String.IsNullOrEmpty(strPermissionString) = False Then
                            SearchForAllEqualityPermissions(Me.AdvancedPermissions, strCurrentSID, strPermissionString, strExtraPermissionsCat1, strExtraPermissionsCat2)
                            If (BothInheritedEnabled Or NonInheritedEnabled) = True AndAlso (PresentBaseNotInheritedPermissions.Count > 0 OrElse strExtraPermissionsCat1.Count > 0) Then
                                StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, strExtraPermissionsCat1, strExtraPermissionsCat2, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, FAILURE_ONLY, NO, ObjectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                IsBaseNotInheritedEmpty = True
                            End If
                        End If
                    End If
                    If (BothInheritedEnabled Or NonInheritedEnabled) = True AndAlso PresentBaseNotInheritedPermissions.Count > 0 AndAlso IsBaseNotInheritedEmpty = False Then
                        StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, strExtraPermissionsCat1, strExtraPermissionsCat2, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, FAILURE_ONLY, NO, ObjectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                    End If
                ' The ALL branch repeats the same two halves with the ALL suffix, the "$ALLNI"
                ' literal and ALL_ONLY as the row type.
                Case ALL
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & ALL) = True Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & ALL, strPermissionString)
                        If String.IsNullOrEmpty(strPermissionString) = False Then
                            SearchForAllEqualityPermissions(Me.AdvancedPermissions, strCurrentSID, strPermissionString, strExtraPermissionsCat1, strExtraPermissionsCat2)
                            If (BothInheritedEnabled Or InheritedEnabled) = True AndAlso (PresentBaseInheritedPermissions.Count > 0 OrElse strExtraPermissionsCat1.Count > 0) Then
                                StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, strExtraPermissionsCat1, strExtraPermissionsCat2, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALL_ONLY, YES, ObjectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                IsBaseInheritedEmpty = True
                            End If
                        End If
                    End If
                    If (BothInheritedEnabled Or InheritedEnabled) = True AndAlso PresentBaseInheritedPermissions.Count > 0 AndAlso IsBaseInheritedEmpty = False Then
                        StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, strExtraPermissionsCat1, strExtraPermissionsCat2, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALL_ONLY, YES, ObjectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                    End If
                    ' Clearing here keeps the inherited ALL expansion out of the not-inherited ALL
                    ' row.
                    strExtraPermissionsCat1.Clear()
                    strExtraPermissionsCat2.Clear()
                    strPermissionString = String.Empty
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & "$ALLNI") = True Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & "$ALLNI", strPermissionString)
                        If String.IsNullOrEmpty(strPermissionString) = False Then
                            SearchForAllEqualityPermissions(Me.AdvancedPermissions, strCurrentSID, strPermissionString, strExtraPermissionsCat1, strExtraPermissionsCat2)
                            If (BothInheritedEnabled Or NonInheritedEnabled) = True AndAlso (PresentBaseNotInheritedPermissions.Count > 0 OrElse strExtraPermissionsCat1.Count > 0) Then
                                StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, strExtraPermissionsCat1, strExtraPermissionsCat2, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALL_ONLY, NO, ObjectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                IsBaseNotInheritedEmpty = True
                            End If
                        End If
                    End If
                    If (BothInheritedEnabled Or NonInheritedEnabled) = True AndAlso PresentBaseNotInheritedPermissions.Count > 0 AndAlso IsBaseNotInheritedEmpty = False Then
                        StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, strExtraPermissionsCat1, strExtraPermissionsCat2, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALL_ONLY, NO, ObjectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                    End If
            End Select
        Catch ex As Exception
            ' Any exception ends the method after it is logged. Rows already stored before the
            ' failure stay stored, and the exception does not reach the caller.
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAlItemsForAlAdvancedPermissions")
        End Try
        Return result
    End Function

#End Region
#Region "SearchEntriesForPrincipalPermissions"
    ''' <summary>
    ''' Gathers the basic allow and/or deny permissions of one SID, as selected by Acetypes. For
    ''' each ACE type it hands them to SearchForAllAdvancedPermissions, then runs the full-control
    ''' search for the same SID and type. ExistingBasicPermDict supplies the basic strings and
    ''' ExistingAdvancedPermsDict supplies the advanced strings, under keys built from
    ''' SearchObjectSID plus a suffix.
    ''' </summary>
    Public Function SearchEntriesForAllPrincipalPermissions(ByRef ExistingBasicPermDict As Dictionary(Of String, String), _
                                                            ByRef ExistingAdvancedPermsDict As Dictionary(Of String, String), _
                                                            ByVal Acetypes As List(Of String), ByVal SearchObjectSID As String, _
                                                            ByVal strUserName As String, ByVal strFolderpath As String, _
                                                            ByVal PrincipalobjectType As String, ByVal strShareName As String, _
                                                            ByVal strShareFolderName As String, ByVal strServerName As String, _
                                                            ByVal ItemObjectType As String, ByVal IsBasic As Boolean) As Boolean
        Dim result As Boolean
        ' These lists are declared outside the Acetypes loop, so they keep their contents from one
        ' iteration to the next. The Contains checks below stop a repeated ACE type from adding
        ' the same permission twice.
        Dim AllowInheritedPerms As List(Of String) = New List(Of String)
        Dim AllowNotInheritedPerms As List(Of String) = New List(Of String)
        Dim DenyInheritedPerms As List(Of String) = New List(Of String)
        Dim DenyNotInheritedPerms As List(Of String) = New List(Of String)
        ' Nothing in this method adds to the four extra lists. They reach
        ' SearchForAllAdvancedPermissions and StoreSearchCompactedPermissions empty.
        Dim AllowInheritedExtraPerms As List(Of String) = New List(Of String)
        Dim AllowNotInheritedExtraPerms As List(Of String) = New List(Of String)
        Dim DenyInheritedExtraPerms As List(Of String) = New List(Of String)
        Dim DenyNotInheritedExtraPerms As List(Of String) = New List(Of String)
        Try
            ' Each entry of Acetypes is handled on its own. Only ALLOW_ONLY and DENY_ONLY do any
            ' work; other values are ignored.
            For Each strAceType As String In Acetypes
                Dim strPermissionString As String = String.Empty
                ' With an empty or null SID, no key can be built. The method writes one log entry
                ' per ACE type and moves to the next type without storing anything.
                If String.IsNullOrEmpty(SearchObjectSID) = False Then
                    Select Case strAceType
                        Case ALLOW_ONLY
                            ' The inherited basic allow string is stored under the SID followed by
                            ' the ALLOW constant. The not-inherited one is stored under the SID
                            ' followed by "$AllowNI".
                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID & ALLOW) = True Then
                                ExistingBasicPermDict.TryGetValue(SearchObjectSID & ALLOW, strPermissionString)
                                If String.IsNullOrEmpty(strPermissionString) = False Then
                                    Dim SeperatedPermissions As List(Of String) = New List(Of String)
                                    SeperatedPermissions = GetSeperatedBasicPermissions(strPermissionString)
                                    ' The separated list is used only when IsBasicPermission
                                    ' accepts it as a whole. Otherwise nothing from this key is
                                    ' added, and the allow half then depends on the advanced
                                    ' lookup alone.
                                    If IsBasicPermission(SeperatedPermissions) = True Then
                                        For Each strPermission As String In SeperatedPermissions
                                            ' This de-duplicates while keeping the order of first
                                            ' appearance. For example, separated permissions A, A,
                                            ' B add only A and B, and a later pass that yields B,
                                            ' C adds only C.
                                            If AllowInheritedPerms.Contains(strPermission) = False Then
                                                AllowInheritedPerms.Add(strPermission)
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                            ' The string is reset so that a missing "$AllowNI" key cannot reuse
                            ' the inherited value just read.
                            strPermissionString = String.Empty
                            ' Only the allow not-inherited list is emptied at the start of each
                            ' pass. The other three lists keep whatever earlier passes added.
                            AllowNotInheritedPerms.Clear()
                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID & "$AllowNI") = True Then
                                ExistingBasicPermDict.TryGetValue(SearchObjectSID & "$AllowNI", strPermissionString)
                                If String.IsNullOrEmpty(strPermissionString) = False Then
                                    Dim SeperatedNIPermissions As List(Of String) = New List(Of String)
                                    SeperatedNIPermissions = GetSeperatedBasicPermissions(strPermissionString)
                                    If IsBasicPermission(SeperatedNIPermissions) = True Then
                                        For Each strPermission As String In SeperatedNIPermissions
                                            If AllowNotInheritedPerms.Contains(strPermission) = False Then
                                                AllowNotInheritedPerms.Add(strPermission)
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                            ' Passes the collected basic lists and the advanced dictionary on with
                            ' ALLOW_ONLY. That method decides, using the inheritance mode and
                            ' IsBasic, which allow rows are written.
                            SearchForAllAdvancedPermissions(AllowInheritedPerms, AllowNotInheritedPerms, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, ALLOW_ONLY, strShareName, strShareFolderName, strServerName, ItemObjectType, AllowInheritedExtraPerms, AllowNotInheritedExtraPerms, IsBasic)
                            ' Runs after the allow rows are handed off. It receives both
                            ' dictionaries, so it works from the same keyed data for the same SID.
                            SearchAllItemsForAllFullControlPermissions(ExistingBasicPermDict, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, ALLOW_ONLY, strShareName, strShareFolderName, strServerName, ItemObjectType, IsBasic)
                        ' The deny branch follows the same steps as the allow branch, using the
                        ' DENY suffix and the "$DenyNI" literal.
                        Case DENY_ONLY
                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID & DENY) = True Then
                                ExistingBasicPermDict.TryGetValue(SearchObjectSID & DENY, strPermissionString)
                                If String.IsNullOrEmpty(strPermissionString) = False Then
                                    Dim SeperatedPermissions As List(Of String) = New List(Of String)
                                    SeperatedPermissions = GetSeperatedBasicPermissions(strPermissionString)
                                    If IsBasicPermission(SeperatedPermissions) = True Then
                                        For Each strPermission As String In SeperatedPermissions
                                            If DenyInheritedPerms.Contains(strPermission) = False Then
                                                DenyInheritedPerms.Add(strPermission)
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                            ' Unlike the allow branch, the deny not-inherited list is not cleared
                            ' before it is filled. Its entries therefore build up across repeated
                            ' DENY_ONLY passes, with duplicates still filtered by Contains.
                            strPermissionString = String.Empty
                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID & "$DenyNI") = True Then
                                ExistingBasicPermDict.TryGetValue(SearchObjectSID & "$DenyNI", strPermissionString)
                                If String.IsNullOrEmpty(strPermissionString) = False Then
                                    Dim SeperatedNIPermissions As List(Of String) = New List(Of String)
                                    SeperatedNIPermissions = GetSeperatedBasicPermissions(strPermissionString)
                                    If IsBasicPermission(SeperatedNIPermissions) = True Then
                                        For Each strPermission As String In SeperatedNIPermissions
                                            If DenyNotInheritedPerms.Contains(strPermission) = False Then
                                                DenyNotInheritedPerms.Add(strPermission)
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                            ' Hands the deny lists on with DENY_ONLY. In
                            ' SearchForAllAdvancedPermissions, the deny fallback rows are written
                            ' only when IsBasic is True.
                            SearchForAllAdvancedPermissions(DenyInheritedPerms, DenyNotInheritedPerms, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, DENY_ONLY, strShareName, strShareFolderName, strServerName, ItemObjectType, DenyInheritedExtraPerms, DenyNotInheritedExtraPerms, IsBasic)
                            SearchAllItemsForAllFullControlPermissions(ExistingBasicPermDict, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, DENY_ONLY, strShareName, strShareFolderName, strServerName, ItemObjectType, IsBasic)
                    End Select
                Else
                    ' Err.Number is logged as it stands here, since no exception has been raised
                    ' on this path.
                    mGlob.WriteToLog(Err.Number, "Unable to translate SID", "Built-in Reports", "SearchEntriesForPrincipalPermissions")
                End If
            Next
        Catch ex As Exception
            ' A failure inside any ACE type stops the whole loop. Types later in Acetypes are not
            ' processed, while rows already stored remain.
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchEntriesForAllPrincipalPermissions")
        End Try
        Return result
    End Function
#End Region
#Region "SearchForAllAdvancedPermissions"
    ''' <summary>
    ''' Modified to enable Identifying ACE 
    ''' </summary>
    ''' <returns>Status of Search for All advanced Permissions </returns>
    Public Function SearchForAllAdvancedPermissions(ByVal PresentBaseInheritedPermissions As List(Of String), _
                                                        ByVal PresentBaseNotInheritedPermissions As List(Of String), _
                                                        ByRef HoldingAdvancePerms As Dictionary(Of String, String), _
                                                        ByVal strUsername As String, ByVal strFolderPath As String, _
                                                        ByVal strCurrentSID As String, ByVal InheritanceType As String, _
                                                        ByVal strShareName As String, ByVal strShareFolderName As String, _
                                                        ByVal strServerName As String, ByVal ItemObejectType As String, _
                                                        ByVal PresentBaseInheritedExtraPermisions As List(Of String), _
                                                        ByVal PresentBaseNotInheritedExtraPermisions As List(Of String), _
                                                        ByVal IsBasic As Boolean) As Boolean
        ' These lists are filled by SearchForAllEqualityPermissions from an advanced string. They
        ' are emptied between the inherited and the not-inherited halves.
        Dim strExtraPermissionsCat1 As List(Of String) = New List(Of String)
        Dim strExtraPermissionsCat2 As List(Of String) = New List(Of String)
        Dim result As Boolean
        Dim strPermissionString As String = String.Empty
        ' Each flag records that the advanced lookup already wrote a row for its half, so the
        ' fallback further down does not write a second one.
        Dim IsInheritedEmpty As Boolean = False
        Dim IsNotInheritedEmpty As Boolean = False

        Dim BothInheritedEnabled As Boolean = False
        Dim InheritedEnabled As Boolean = False
        Dim NonInheritedEnabled As Boolean = False
        Try
            ' The mode is read from InheritanceMode here, not from AuditReportInfoSelection as in
            ' the audit method. Any mode other than the three tested leaves every flag False, so
            ' no row is written.
            If InheritanceMode = AuditReportInheritanceModeEnum.BothInheritedNotInheritedACEInOneColumnSet Then
                BothInheritedEnabled = True
            ElseIf InheritanceMode = AuditReportInheritanceModeEnum.InheritedACESeparateColumnSetEnabled Then
                InheritedEnabled = True
            ElseIf InheritanceMode = AuditReportInheritanceModeEnum.NotInheritedACESeparateColumnSetEnabled Then
                NonInheritedEnabled = True
            End If

            ' Only ALLOW_ONLY and DENY_ONLY are handled; any other value does nothing. Every row
            ' written here passes False as the last argument to StoreSearchCompactedPermissions,
            ' where the audit method passes True.
            Select Case InheritanceType
                Case ALLOW_ONLY
                    ' When IsBasic is True the advanced dictionary is never consulted. Rows can
                    ' then come only from the base lists through the fallbacks.
                    If IsBasic = False Then
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & ALLOW) = True Then
                            HoldingAdvancePerms.TryGetValue(strCurrentSID & ALLOW, strPermissionString)
                            If String.IsNullOrEmpty(strPermissionString) = False Then
                                SearchForAllEqualityPermissions(Me.AdvancedPermissions, strCurrentSID, strPermissionString, strExtraPermissionsCat1, strExtraPermissionsCat2)
                                ' A row is written if the base inherited list or Cat1 is
                                ' non-empty. For example, an empty base list with one Cat1 entry
                                ' still yields an inherited allow row.
                                If (BothInheritedEnabled Or InheritedEnabled) = True AndAlso (PresentBaseInheritedPermissions.Count > 0 OrElse strExtraPermissionsCat1.Count > 0) Then
                                    StoreSearchCompactedPermissions(strUsername, strShareName, strShareFolderName, strFolderPath, strServerName, strExtraPermissionsCat1, strExtraPermissionsCat2, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALLOW_ONLY, YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                                    IsInheritedEmpty = True
                                End If
                            End If
                        End If
                    End If
                    ' This allow fallback is not limited by IsBasic. It writes the base inherited
                    ' list with empty extras whenever IsBasic is True, or when the advanced key is
                    ' missing or empty.
                    If (BothInheritedEnabled Or InheritedEnabled) = True AndAlso PresentBaseInheritedPermissions.Count > 0 AndAlso IsInheritedEmpty = False Then
                        StoreSearchCompactedPermissions(strUsername, strShareName, strShareFolderName, strFolderPath, strServerName, strExtraPermissionsCat1, strExtraPermissionsCat2, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALLOW_ONLY, YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                    End If
                    ' Clearing prevents the inherited expansion from being attached to the
                    ' not-inherited allow row.
                    strExtraPermissionsCat1.Clear()
                    strExtraPermissionsCat2.Clear()
                    strPermissionString = String.Empty
                    ' The not-inherited lookup is skipped in basic mode, just like the inherited
                    ' one.
                    If IsBasic = False Then

                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & "$AllowNI") = True Then
                            HoldingAdvancePerms.TryGetValue(strCurrentSID & "$AllowNI", strPermissionString)
                            If String.IsNullOrEmpty(strPermissionString) = False Then
                                SearchForAllEqualityPermissions(Me.AdvancedPermissions, strCurrentSID, strPermissionString, strExtraPermissionsCat1, strExtraPermissionsCat2)
                                If (BothInheritedEnabled Or NonInheritedEnabled) = True AndAlso (PresentBaseNotInheritedPermissions.Count > 0 OrElse strExtraPermissionsCat1.Count > 0) Then
                                    StoreSearchCompactedPermissions(strUsername, strShareName, strShareFolderName, strFolderPath, strServerName, strExtraPermissionsCat1, strExtraPermissionsCat2, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALLOW_ONLY, NO, ItemObejectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                                    IsNotInheritedEmpty = True
                                End If
                            End If
                        End If

                    End If
                    ' The allow not-inherited fallback also runs regardless of IsBasic. It writes
                    ' the base not-inherited list marked NO and NOTINHERITED.
                    If (BothInheritedEnabled Or NonInheritedEnabled) = True AndAlso PresentBaseNotInheritedPermissions.Count > 0 AndAlso IsNotInheritedEmpty = False Then
                        StoreSearchCompactedPermissions(strUsername, strShareName, strShareFolderName, strFolderPath, strServerName, strExtraPermissionsCat1, strExtraPermissionsCat2, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALLOW_ONLY, NO, ItemObejectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                    End If

                ' The deny lookup mirrors the allow lookup, using the DENY suffix and, further
                ' down, the "$DenyNI" literal.
                Case DENY_ONLY
                    If IsBasic = False Then
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & DENY) = True Then
                            HoldingAdvancePerms.TryGetValue(strCurrentSID & DENY, strPermissionString)
                            If String.IsNullOrEmpty(strPermissionString) = False Then
                                SearchForAllEqualityPermissions(Me.AdvancedPermissions, strCurrentSID, strPermissionString, strExtraPermissionsCat1, strExtraPermissionsCat2)
                                If (BothInheritedEnabled Or InheritedEnabled) = True AndAlso (PresentBaseInheritedPermissions.Count > 0 OrElse strExtraPermissionsCat1.Count > 0) Then
                                    StoreSearchCompactedPermissions(strUsername, strShareName, strShareFolderName, strFolderPath, strServerName, strExtraPermissionsCat1, strExtraPermissionsCat2, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, DENY_ONLY, YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                                    IsInheritedEmpty = True
                                End If
                            End If
                        End If
                    End If
                    ' In the deny branch the fallback runs only when IsBasic is True. With IsBasic
                    ' False and no advanced deny string, base deny permissions produce no
                    ' inherited row, unlike the allow branch.
                    If IsBasic = True Then
                        If (BothInheritedEnabled Or InheritedEnabled) = True AndAlso PresentBaseInheritedPermissions.Count > 0 AndAlso IsInheritedEmpty = False Then
                            StoreSearchCompactedPermissions(strUsername, strShareName, strShareFolderName, strFolderPath, strServerName, strExtraPermissionsCat1, strExtraPermissionsCat2, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, DENY_ONLY, YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                        End If
                    End If
                    ' Clearing keeps the inherited deny expansion out of the not-inherited deny
                    ' row.
                    strExtraPermissionsCat1.Clear()
                    strExtraPermissionsCat2.Clear()
                    strPermissionString = String.Empty
                    ' The not-inherited deny lookup runs only when IsBasic is False. Because Cat1
                    ' was just cleared, its store test depends only on this lookup.
                    If IsBasic = False Then
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & "$DenyNI") = True Then
                            HoldingAdvancePerms.TryGetValue(strCurrentSID & "$DenyNI", strPermissionString)
                            If String.IsNullOrEmpty(strPermissionString) = False Then
                                SearchForAllEqualityPermissions(Me.AdvancedPermissions, strCurrentSID, strPermissionString, strExtraPermissionsCat1, strExtraPermissionsCat2)
                                If (BothInheritedEnabled Or NonInheritedEnabled) = True AndAlso (PresentBaseNotInheritedPermissions.Count > 0 OrElse strExtraPermissionsCat1.Count > 0) Then
                                    StoreSearchCompactedPermissions(strUsername, strShareName, strShareFolderName, strFolderPath, strServerName, strExtraPermissionsCat1, strExtraPermissionsCat2, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, DENY_ONLY, NO, ItemObejectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                                    IsNotInheritedEmpty = True
                                End If
                            End If
                        End If
                    End If
                    ' As with the inherited half, this deny not-inherited fallback runs only in
                    ' basic mode. It writes the base not-inherited deny list with empty extras.
                    If IsBasic = True Then
                        If (BothInheritedEnabled Or NonInheritedEnabled) = True AndAlso PresentBaseNotInheritedPermissions.Count > 0 AndAlso IsNotInheritedEmpty = False Then
                            StoreSearchCompactedPermissions(strUsername, strShareName, strShareFolderName, strFolderPath, strServerName, strExtraPermissionsCat1, strExtraPermissionsCat2, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, DENY_ONLY, NO, ItemObejectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                        End If
                    End If
            End Select
        Catch ex As Exception
            ' Exceptions are logged and not rethrown. Rows stored before the failure remain, and
            ' the caller continues.
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchForEmptyAdvancedPermissions")
        End Try
        Return result
    End Function
#End Region
End Class
