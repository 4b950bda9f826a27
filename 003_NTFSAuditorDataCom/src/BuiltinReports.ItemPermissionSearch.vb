' Searches one principal's stored permission entries for the permissions a report has selected,
' and passes each match on for storage through StoreSearchCompactedPermissions.
' SearchAllItemsForPrincipalPermissions reads a SID's basic allow and deny entries and splits them
' into permissions found in BasicPermissions and extras. It then hands these lists to
' SearchAllItemsForAdvancedPermissions and SearchAllItemsForFullControlPermissions. The advanced
' search compares the SID's advanced entries with AdvancedPermissions through
' SearchForEqualityPermissions and IsListMatchesExactly, and uses InheritanceMode to decide which
' inherited and not-inherited records get stored. Stored permission strings are '#'-separated, and
' each method catches its own errors and writes them with WriteToLog instead of rethrowing.
Imports NTFSAuditorCommon
Partial Public Class BuiltinReports

    ''' <summary>
    ''' For each requested ACE type, reads two basic entries for the SID, keyed by the SID plus the
    ''' ALLOW or DENY suffix and then that key with NOTINHERITED appended, and classifies both
    ''' before running the advanced and full-control searches. Results reach callers only through
    ''' those searches' store calls; no return value is assigned, so the function returns False.
    ''' </summary>
    Public Function SearchAllItemsForPrincipalPermissions(ByRef ExistingBasicPermDict As Dictionary(Of String, String), ByRef ExistingAdvancedPermsDict As Dictionary(Of String, String), ByVal Acetypes As List(Of String), ByVal SearchObjectSID As String, ByVal strUserName As String, ByVal strFolderpath As String, ByVal strShareName As String, ByVal strShareFolderName As String, ByVal strServerName As String, ByVal objectType As String) As Boolean
        Dim strStoredPermissions As String = String.Empty
        ' These lists are created outside the Acetypes loop, so a repeated ACE type in Acetypes
        ' appends to the same lists, and the Contains checks keep each permission only once.
        Dim lstpresentExactBasicperms As New List(Of String)
        Dim lstpresentExactBasicperms_Denies As New List(Of String)
        Dim lstpresentExtraBasicperms_Allows As New List(Of String)
        Dim lstpresentExtraBasicperms_Denies As New List(Of String)
        Dim lstpresentExactAdvancedperms_Allows As New List(Of String)
        ' The allownis and denynis lists receive the not-inherited entries; the extraAdvancedPerms
        ' ones hold not-inherited permissions that fall outside BasicPermissions.
        Dim lstpresentexactBasicperms_allownis As New List(Of String)
        Dim lstpresentextraAdvancedPerms_allownis As New List(Of String)
        Dim lstpresentexactBasicperms_denynis As New List(Of String)
        Dim lstpresentextraAdvancedPerms_denynis As New List(Of String)

        Try
            For Each acetype As String In Acetypes
                Dim strValue As String = String.Empty
                ' An empty or Nothing SID skips every ACE type, so no search and no store happens
                ' for this principal.
                If Not String.IsNullOrEmpty(SearchObjectSID) Then
                    ' ACE types other than ALLOW_ONLY and DENY_ONLY match no case and are ignored.
                    Select Case acetype
                        Case ALLOW_ONLY
                            ' ContainsKey guards the lookup, so TryGetValue only fetches a value
                            ' that is known to exist.
                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID + ALLOW) Then
                                ExistingBasicPermDict.TryGetValue(SearchObjectSID + ALLOW, strValue)
                                If Not String.IsNullOrEmpty(strValue) Then
                                    Dim lstperms As New List(Of String)
                                    lstperms = GetSeperatedBasicPermissions(strValue)
                                    ' The split list is classified only when IsBasicPermission
                                    ' accepts it; otherwise both lists stay as they were. Entries
                                    ' in BasicPermissions go to the exact list and all others to
                                    ' the extra list, e.g. [Read, X] gives exact [Read] and extra
                                    ' [X] if only Read is in BasicPermissions.
                                    If IsBasicPermission(lstperms) Then
                                        For Each strperm As String In lstperms
                                            If BasicPermissions.Contains(strperm) Then
                                                If Not lstpresentExactBasicperms.Contains(strperm) Then
                                                    lstpresentExactBasicperms.Add(strperm)
                                                End If
                                            ElseIf Not BasicPermissions.Contains(strperm) Then
                                                If Not lstpresentExtraBasicperms_Allows.Contains(strperm) Then
                                                    lstpresentExtraBasicperms_Allows.Add(strperm)
                                                End If
                                            End If
                                        Next
                                    End If

                                End If
                            End If
                            strValue = String.Empty

                            '***************No Inheritance permissions**************
                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID + ALLOW + NOTINHERITED) Then
                                ExistingBasicPermDict.TryGetValue(SearchObjectSID + ALLOW + NOTINHERITED, strValue)
                                If Not String.IsNullOrEmpty(strValue) Then
                                    Dim lstpermsNoInheritance As New List(Of String)
                                    lstpermsNoInheritance = GetSeperatedBasicPermissions(strValue)
                                    ' Same classification for the not-inherited allow entry, kept
                                    ' in separate lists so the advanced search can store inherited
                                    ' and not-inherited records independently.
                                    If IsBasicPermission(lstpermsNoInheritance) Then
                                        For Each striperm As String In lstpermsNoInheritance
                                            If BasicPermissions.Contains(striperm) Then
                                                If Not lstpresentexactBasicperms_allownis.Contains(striperm) Then
                                                    lstpresentexactBasicperms_allownis.Add(striperm)
                                                End If
                                            ElseIf Not BasicPermissions.Contains(striperm) Then
                                                If Not lstpresentextraAdvancedPerms_allownis.Contains(striperm) Then
                                                    lstpresentextraAdvancedPerms_allownis.Add(striperm)
                                                End If
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                            ' end of no inheritance
                            SearchAllItemsForAdvancedPermissions(lstpresentExactBasicperms, lstpresentexactBasicperms_allownis, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, ALLOW_ONLY, strShareName, strShareFolderName, strServerName, objectType, lstpresentExtraBasicperms_Allows, lstpresentextraAdvancedPerms_allownis)
                            ' Runs after the advanced search for the same SID and ACE type,
                            ' working from the two dictionaries rather than the lists built above.
                            SearchAllItemsForFullControlPermissions(ExistingBasicPermDict, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, ALLOW_ONLY, strShareName, strShareFolderName, strServerName, objectType)

                        Case DENY_ONLY
                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID + DENY) Then
                                ExistingBasicPermDict.TryGetValue(SearchObjectSID + DENY, strValue)
                                Dim lstdenyperms As New List(Of String)
                                lstdenyperms = GetSeperatedBasicPermissions(strValue)
                                ' Denied permissions are sorted into their own exact and extra
                                ' lists, so allow results never mix into the deny search.
                                If IsBasicPermission(lstdenyperms) Then
                                    For Each strperm As String In lstdenyperms
                                        If BasicPermissions.Contains(strperm) Then
                                            If Not lstpresentExactBasicperms_Denies.Contains(strperm) Then
                                                lstpresentExactBasicperms_Denies.Add(strperm)
                                            End If
                                        ElseIf Not BasicPermissions.Contains(strperm) Then
                                            If Not lstpresentExtraBasicperms_Denies.Contains(strperm) Then
                                                lstpresentExtraBasicperms_Denies.Add(strperm)
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                            strValue = String.Empty
                            'deny no inheritance
                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID + DENY + NOTINHERITED) Then
                                ExistingBasicPermDict.TryGetValue(SearchObjectSID + DENY + NOTINHERITED, strValue)
                                If Not String.IsNullOrEmpty(strValue) Then
                                    Dim lstdenypermsnis As New List(Of String)
                                    lstdenypermsnis = GetSeperatedBasicPermissions(strValue)
                                    ' Same classification for the not-inherited deny entry,
                                    ' feeding the denynis lists.
                                    If IsBasicPermission(lstdenypermsnis) Then
                                        For Each strperm As String In lstdenypermsnis
                                            If BasicPermissions.Contains(strperm) Then
                                                If Not lstpresentexactBasicperms_denynis.Contains(strperm) Then
                                                    lstpresentexactBasicperms_denynis.Add(strperm)
                                                End If
                                            ElseIf Not BasicPermissions.Contains(strperm) Then
                                                If Not lstpresentextraAdvancedPerms_denynis.Contains(strperm) Then
                                                    lstpresentextraAdvancedPerms_denynis.Add(strperm)
                                                End If
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                            'end of deny no inheritance
                            SearchAllItemsForAdvancedPermissions(lstpresentExactBasicperms_Denies, lstpresentexactBasicperms_denynis, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, DENY_ONLY, strShareName, strShareFolderName, strServerName, objectType, lstpresentExtraBasicperms_Denies, lstpresentextraAdvancedPerms_denynis)
                            ' Passes DENY_ONLY as the ACE type, mirroring the allow call above.
                            SearchAllItemsForFullControlPermissions(ExistingBasicPermDict, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, DENY_ONLY, strShareName, strShareFolderName, strServerName, objectType)
                    End Select
                End If

            Next

        Catch ex As Exception
            ' Any exception ends the whole Acetypes loop, so later ACE types are not searched;
            ' only Err.Number and Err.Description reach the log.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAllItemsForPrincipalPermissions")
        End Try

    End Function

    ''' <summary>
    ''' Stores at most one inherited and one not-inherited record per call for the SID and ACE type.
    ''' InheritanceType is matched against the literals "Allow" and "Deny", so any other value
    ''' stores nothing.
    ''' </summary>
    Public Function SearchAllItemsForAdvancedPermissions(ByVal PresentBaseInheritedPermissions As List(Of String), ByVal PresentBaseNotInheritedPermissions As List(Of String), ByRef HoldingAdvancePerms As Dictionary(Of String, String), ByVal Username As String, ByVal strFolderPath As String, ByVal strCurrentSID As String, ByVal InheritanceType As String, ByVal strShareName As String, ByVal strShareFolderName As String, ByVal strServerName As String, ByVal ObjectType As String, ByVal PresentBaseInheritedExtraPermisions As List(Of String), ByVal PresentBaseNotInheritedExtraPermisions As List(Of String)) As Boolean
        Dim lstpresentexactadvancedperms As New List(Of String)
        Dim lstpresentextraadvancedperms As New List(Of String)
        Dim strHoldingPermissions As String = String.Empty
        Dim lstadvancedinheritedperms_Allows As Boolean = False
        Dim lstadvancednoinheritedperms_Allows As Boolean = False
        Dim includeInheritance As Boolean = False
        Dim includeNoinheritance As Boolean = False
        Dim lstadvancednoinheritedperms_Denys As Boolean = False
        Try
            ' Mode 0 sets lstadvancednoinheritedperms_Denys, which every store condition ORs with
            ' the specific flag, so mode 0 admits both inherited and not-inherited records. Mode 1
            ' admits only inherited, mode 2 only not-inherited, and any other value sets no flag
            ' and stores nothing.
            If Me.InheritanceMode = 0 Then
                lstadvancednoinheritedperms_Denys = True
            ElseIf Me.InheritanceMode = 1 Then
                includeInheritance = True
            ElseIf Me.InheritanceMode = 2 Then
                includeNoinheritance = True
            End If
            Select Case InheritanceType
                Case "Allow"
                    ' Advanced entries are compared only when the report selected some advanced
                    ' permissions; otherwise only the fallback store below can run.
                    If Me.AdvancedPermissions.Count > 0 Then

                        ' Inherited allow entries are keyed by the SID plus the literal "$Allow",
                        ' not the ALLOW constant used for the basic dictionary.
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & "$Allow") Then
                            HoldingAdvancePerms.TryGetValue(strCurrentSID & "$Allow", strHoldingPermissions)
                            If Not String.IsNullOrEmpty(strHoldingPermissions) Then
                                ' On a match the exact list gets a copy of AdvancedPermissions and
                                ' the extra list is replaced by the stored extras; without a match
                                ' both stay empty.
                                SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, strHoldingPermissions, lstpresentexactadvancedperms, lstpresentextraadvancedperms)
                                ' A record is stored when the mode admits inherited results and
                                ' there are either basic or advanced exact matches; e.g. mode 2
                                ' skips this even when both lists are filled.
                                If ((includeInheritance Or lstadvancednoinheritedperms_Denys) AndAlso (PresentBaseInheritedPermissions.Count > 0 OrElse lstpresentexactadvancedperms.Count > 0)) Then
                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, lstpresentexactadvancedperms, lstpresentextraadvancedperms, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALLOW_ONLY, YES, ObjectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                                    lstadvancedinheritedperms_Allows = True
                                End If
                            End If
                        End If
                    End If
                    ' Fallback for when no advanced entry was compared. If the block above ran
                    ' under an admitting mode with basic matches, it already stored and set the
                    ' flag; without basic matches this test fails as well. So the fallback only
                    ' stores with empty advanced lists, giving a basic-only record, and never a
                    ' second inherited one.
                    If (includeInheritance Or lstadvancednoinheritedperms_Denys) AndAlso PresentBaseInheritedPermissions.Count > 0 AndAlso Not lstadvancedinheritedperms_Allows Then
                        If Not lstadvancedinheritedperms_Allows Then StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, lstpresentexactadvancedperms, lstpresentextraadvancedperms, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALLOW_ONLY, YES, ObjectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                    End If
                    ' Cleared before the not-inherited pass so inherited advanced matches are not
                    ' reported again under NOTINHERITED. If SearchForEqualityPermissions replaced
                    ' the extra list through ByRef, this clears the replacement, which is what the
                    ' variable now refers to.
                    lstpresentexactadvancedperms.Clear()
                    lstpresentextraadvancedperms.Clear()
                    strHoldingPermissions = String.Empty
                    If AdvancedPermissions.Count > 0 Then
                        ' Not-inherited allow entries use the literal "$AllowNI" key and are
                        ' stored with NO and NOTINHERITED instead of YES and "I".
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & "$AllowNI") Then
                            HoldingAdvancePerms.TryGetValue(strCurrentSID & "$AllowNI", strHoldingPermissions)
                            If Not String.IsNullOrEmpty(strHoldingPermissions) Then
                                SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, strHoldingPermissions, lstpresentexactadvancedperms, lstpresentextraadvancedperms)
                                If ((includeNoinheritance Or lstadvancednoinheritedperms_Denys) AndAlso (PresentBaseNotInheritedPermissions.Count > 0 OrElse lstpresentexactadvancedperms.Count > 0)) Then
                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, lstpresentexactadvancedperms, lstpresentextraadvancedperms, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALLOW_ONLY, NO, ObjectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                                    lstadvancednoinheritedperms_Allows = True
                                End If
                            End If
                        End If
                    End If
                    ' Same fallback as the inherited pass, driven by the not-inherited basic list
                    ' and its own flag.
                    If ((includeNoinheritance Or lstadvancednoinheritedperms_Denys) AndAlso PresentBaseNotInheritedPermissions.Count > 0 AndAlso Not lstadvancednoinheritedperms_Allows) Then
                        StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, lstpresentexactadvancedperms, lstpresentextraadvancedperms, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALLOW_ONLY, NO, ObjectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                    End If

                ' Mirrors the allow branch with DENY_ONLY, reusing the same flags; only the keys
                ' and the ACE type passed on differ.
                Case "Deny"
                    If Me.AdvancedPermissions.Count > 0 Then
                        ' Inherited deny entries use the DENY constant as suffix, while the
                        ' not-inherited key below is the literal "$DenyNI".
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID + DENY) Then
                            HoldingAdvancePerms.TryGetValue(strCurrentSID + DENY, strHoldingPermissions)
                            If Not String.IsNullOrEmpty(strHoldingPermissions) Then
                                SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, strHoldingPermissions, lstpresentexactadvancedperms, lstpresentextraadvancedperms)
                                If ((includeInheritance Or lstadvancednoinheritedperms_Denys) AndAlso (PresentBaseInheritedPermissions.Count > 0 OrElse lstpresentexactadvancedperms.Count > 0)) Then
                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, lstpresentexactadvancedperms, lstpresentextraadvancedperms, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, DENY_ONLY, YES, ObjectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                                    lstadvancedinheritedperms_Allows = True
                                End If
                            End If
                        End If
                    End If
                    If ((includeInheritance Or lstadvancednoinheritedperms_Denys) AndAlso PresentBaseInheritedPermissions.Count > 0 AndAlso Not lstadvancedinheritedperms_Allows) Then
                        StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, lstpresentexactadvancedperms, lstpresentextraadvancedperms, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, DENY_ONLY, YES, ObjectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                    End If
                    ' Reset between passes for the same reason as in the allow branch.
                    lstpresentexactadvancedperms.Clear()
                    lstpresentextraadvancedperms.Clear()
                    strHoldingPermissions = String.Empty
                    If AdvancedPermissions.Count > 0 Then
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID + "$DenyNI") Then
                            HoldingAdvancePerms.TryGetValue(strCurrentSID + "$DenyNI", strHoldingPermissions)
                            If Not String.IsNullOrEmpty(strHoldingPermissions) Then
                                SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, strHoldingPermissions, lstpresentexactadvancedperms, lstpresentextraadvancedperms)
                                If ((includeNoinheritance Or lstadvancednoinheritedperms_Denys) AndAlso (PresentBaseNotInheritedPermissions.Count > 0 OrElse lstpresentexactadvancedperms.Count > 0)) Then
                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, lstpresentexactadvancedperms, lstpresentextraadvancedperms, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, DENY_ONLY, NO, ObjectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                                    lstadvancednoinheritedperms_Allows = True
                                End If
                            End If
                        End If
                    End If
                    ' Deny fallback, stored only when there are not-inherited basic matches and no
                    ' not-inherited record was written above.
                    If ((includeNoinheritance Or lstadvancednoinheritedperms_Denys) AndAlso PresentBaseNotInheritedPermissions.Count > 0 AndAlso Not lstadvancednoinheritedperms_Allows) Then
                        StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, lstpresentexactadvancedperms, lstpresentextraadvancedperms, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, DENY_ONLY, NO, ObjectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                    End If
            End Select

        Catch ex As Exception
            ' A failure partway through can leave the inherited record stored without the
            ' not-inherited one.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAlItemsForAdvancedPermissions")
        End Try
    End Function


    ''' <summary>
    ''' Parses a '#'-separated stored permission string and tests it against SelectedPermissions,
    ''' returning matches through the ByRef lists; no return value is assigned.
    ''' </summary>
    Public Function SearchForEqualityPermissions(ByRef SelectedPermissions As List(Of String), ByVal ObjectSID As String, ByVal StoredPermissions As String, ByRef PresentPermissions As List(Of String), ByRef Extrapermissions As List(Of String)) As Boolean

        Dim lstperms As New List(Of String)
        Dim lstpresentbasicperms As New List(Of String)
        Dim lstextrapresentBasicperms As New List(Of String)
        Dim arrperms As String()
        Dim separators(0) As String
        separators(0) = "#"
        Dim permexists As Boolean
        Dim extrapermsarepresent As Boolean = False
        Try

            ' RemoveEmptyEntries drops the pieces from leading, trailing or doubled separators,
            ' e.g. "Read##Write#" yields Read and Write. A Nothing StoredPermissions throws here
            ' and ends up in the log.
            arrperms = StoredPermissions.Split(separators, StringSplitOptions.RemoveEmptyEntries)
            ' When IsFullControl accepts the entries no comparison is made: "Full Control" is
            ' added only if it was selected, and PresentPermissions is not cleared first.
            If Not IsFullControl(arrperms) Then
                For Each perm As String In arrperms
                    If Not String.IsNullOrEmpty(perm) Then
                        If Not lstperms.Contains(perm) Then lstperms.Add(perm)
                    End If
                Next
                ' Every selected permission must be among the stored ones; stored extras do not
                ' fail the match. Example: "Read#Write#Delete" against [Read, Write] matches,
                ' giving PresentPermissions [Read, Write] and Extrapermissions [Delete]; against
                ' [Read, Execute] it fails and neither list changes. An empty selection never
                ' matches.
                permexists = IsListMatchesExactly(lstperms, SelectedPermissions, extrapermsarepresent, lstextrapresentBasicperms)
                If permexists Then
                    PresentPermissions.Clear()
                    Extrapermissions.Clear()
                    For Each strPermission As String In SelectedPermissions
                        PresentPermissions.Add(strPermission)
                    Next
                    If extrapermsarepresent Then
                        ' Replaces the caller's variable through ByRef instead of copying into it,
                        ' so the caller then holds lstextrapresentBasicperms itself.
                        Extrapermissions = lstextrapresentBasicperms
                    End If
                End If
            Else
                If SelectedPermissions.Contains("Full Control") Then
                    PresentPermissions.Add("Full Control")
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchForEqualityPermissions")
        End Try
    End Function

    ''' <summary>
    ''' Same parsing as SearchForEqualityPermissions but without any comparison: PresentPermissions
    ''' receives every distinct stored permission, or only "Full Control" when IsFullControl accepts
    ''' the entries.
    ''' </summary>
    Public Function SearchForAllEqualityPermissions(ByRef SelectedPermissions As List(Of String), ByVal ObjectSID As String, ByVal StoredPermissions As String, ByRef PresentPermissions As List(Of String), ByRef Extrapermissions As List(Of String)) As Boolean

        Dim lstperms As New List(Of String)
        Dim lstpresentbasicperms As New List(Of String)
        Dim lstextrapresentBasicperms As New List(Of String)
        Dim arrperms As String()
        Dim separators(0) As String
        separators(0) = "#"
        Dim extrapermsarepresent As Boolean = False
        Try

            arrperms = StoredPermissions.Split(separators, StringSplitOptions.RemoveEmptyEntries)
            If Not IsFullControl(arrperms) Then
                For Each perm As String In arrperms
                    If Not String.IsNullOrEmpty(perm) Then
                        If Not lstperms.Contains(perm) Then lstperms.Add(perm)
                    End If
                Next
            Else
                If Not lstperms.Contains("Full Control") Then lstperms.Add("Full Control")
            End If
            ' The caller's original list is emptied before its variable is re-pointed at lstperms,
            ' so any other reference to that original list also sees it empty.
            PresentPermissions.Clear()
            PresentPermissions = lstperms
        Catch ex As Exception
            ' Logs under the label "SearchForEqualityPermissions".
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchForEqualityPermissions")
        End Try
    End Function

    ''' <summary>
    ''' Returns True when every entry of SelectedPermissionsList appears in PresentPermissionList,
    ''' then collects the present entries that were not selected. Extra present entries do not make
    ''' the result False.
    ''' </summary>
    Public Function IsListMatchesExactly(ByVal PresentPermissionList As List(Of String), ByVal SelectedPermissionsList As List(Of String), ByRef IsExtraPermissionsPresent As Boolean, ByRef ExtraPermissionsList As List(Of String)) As Boolean
        Dim permsExists As Boolean = False
        Try
            ' The flag is reset on every call, but ExtraPermissionsList is not cleared, so entries
            ' from earlier calls remain and still count toward the flag.
            IsExtraPermissionsPresent = False
            ' permsExists starts False and changes only while checking selected entries, so an
            ' empty selection returns False; the first missing entry stops the loop with False.
            For Each PresentExactperm As String In SelectedPermissionsList
                If PresentPermissionList.Contains(PresentExactperm) Then
                    permsExists = True
                Else
                    permsExists = False
                    Exit For
                End If
            Next
            If permsExists Then
                ' Extras are gathered only after a full match; Nothing or empty entries are
                ' skipped and duplicates are added once. E.g. present [Read, Write, Delete] with
                ' selected [Write] returns True and extras [Read, Delete].
                For Each presentperm As String In PresentPermissionList
                    If Not String.IsNullOrEmpty(presentperm) Then
                        If Not SelectedPermissionsList.Contains(presentperm) Then
                            If Not ExtraPermissionsList.Contains(presentperm) Then ExtraPermissionsList.Add(presentperm)
                        End If
                    End If
                Next
                If ExtraPermissionsList.Count > 0 Then
                    IsExtraPermissionsPresent = True
                End If

            End If
        Catch ex As Exception
            ' After an exception the function returns whatever permsExists held at that moment.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsListMatchesExactly")
        End Try
        Return permsExists
    End Function

    ''' <summary>
    ''' Same test with the roles named differently: ReferenceList must be wholly contained in
    ''' ToCompareList, and extras are ToCompareList entries outside ReferenceList. Calling it with
    ''' (selected, present) gives the same result as IsListMatchesExactly(present, selected).
    ''' </summary>
    Public Function IsListMatchesExactly_BACK(ByVal ReferenceList As List(Of String), ByVal ToCompareList As List(Of String), ByRef IsExtraPermissionsPresent As Boolean, ByRef ExtraPermissionsList As List(Of String)) As Boolean
        Dim permsExists As Boolean = False
        Try
            ' As in IsListMatchesExactly, ExtraPermissionsList is appended to and never cleared
            ' here.
            IsExtraPermissionsPresent = False
            For Each PresentExactperm As String In ReferenceList
                If ToCompareList.Contains(PresentExactperm) Then
                    permsExists = True
                Else
                    permsExists = False
                    Exit For
                End If
            Next
            If permsExists Then
                For Each presentperm As String In ToCompareList
                    If Not String.IsNullOrEmpty(presentperm) Then
                        If Not ReferenceList.Contains(presentperm) Then
                            If Not ExtraPermissionsList.Contains(presentperm) Then ExtraPermissionsList.Add(presentperm)
                        End If
                    End If
                Next
                If ExtraPermissionsList.Count > 0 Then
                    IsExtraPermissionsPresent = True
                End If

            End If
        Catch ex As Exception
            ' Logs under the label "IsListMatchesExactly".
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsListMatchesExactly")
        End Try
        Return permsExists
    End Function
End Class
