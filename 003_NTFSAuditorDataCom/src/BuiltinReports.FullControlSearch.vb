' Scans the permission lists held for one SID on one file-system object and records matches
' through StoreSearchBasicPermission. The two searches differ only in their test: one accepts any
' entry found in CommonPermissions, the other only the token "FullControl". Both read two
' caller-built dictionaries, basic and advanced, keyed by the SID plus a suffix. The ALLOW and
' DENY suffixes are paired with inherited entries and "$AllowNI" and "$DenyNI" with explicit ones,
' each value being a "#"-separated list of permission names. The class-level InheritanceMode
' decides which key groups may match, and InheritanceType picks the allow or the deny side; the
' dictionaries are only read, and exceptions are logged instead of raised.
Imports NTFSAuditorCommon

Partial Public Class BuiltinReports

#Region "Variables / Property Setting"

#End Region

#Region "Search For Full Control Permissions"

#Region "Specific User & Specific Permissions Search"

#Region "Single Folder Search"

    ''' <summary>
    ''' Searches the current object for the common permissions.
    ''' </summary>
    Public Function SearchAllItemsForFullControlPermissions(ByRef HoldingBasicPermssions As Dictionary(Of String, String), _
                ByRef HoldingAdvancedPermissions As Dictionary(Of String, String), ByVal Username As String, _
                ByVal strFolderPath As String, ByVal strCurrentSID As String, _
                ByVal InheritanceType As String, ByVal strShareName As String, _
                ByVal strShareFolderName As String, ByVal strServerName As String, _
                ByVal ObjectType As String) As Boolean

        Dim mHoldingGroups As New Generic.List(Of String)
        Dim mHoldingGroupSIDs As New Generic.List(Of String)
        Dim strSplitChar As String() = New String() {"#"}
        Dim strPermission As String = String.Empty
        Dim strAdvPermission As String = String.Empty
        Dim PermissionSplit() As String
        Dim PermissionSplit1() As String

        ' Exactly one of these flags becomes True when InheritanceMode is 0, 1 or 2. For any other
        ' value all three stay False, so every match test below fails and nothing is stored.
        Dim localBoth As Boolean = False
        Dim localInheritedFromParent As Boolean = False
        Dim localNoParent As Boolean = False

        Try

            If InheritanceMode = 0 Then 'Search both
                localBoth = True
            ElseIf InheritanceMode = 1 Then 'Search only inherited permissions
                localInheritedFromParent = True
            ElseIf InheritanceMode = 2 Then 'Search only explicit permissions
                localNoParent = True
            End If

            ' Only the ALLOW_ONLY and DENY_ONLY constants are handled; any other InheritanceType
            ' passes through the Select without a lookup or a record.
            Select Case InheritanceType

                Case NTFSAuditorDataCom.BuiltinReports.ALLOW_ONLY

                    ' Keys ending in ALLOW are treated as inherited entries: they match only in
                    ' inherited or both mode and are stored with YES. Example: with
                    ' InheritanceMode 1 and a basic value of "Read#FullControl", the first token
                    ' that CommonPermissions contains is stored once with YES, while the
                    ' "$AllowNI" lists below never match because localNoParent stays False.
                    If HoldingBasicPermssions.ContainsKey(strCurrentSID & NTFSAuditorDataCom.BuiltinReports.ALLOW) Then

                        ' ContainsKey has just confirmed the key, so TryGetValue always fills
                        ' strPermission here.
                        HoldingBasicPermssions.TryGetValue(strCurrentSID & NTFSAuditorDataCom.BuiltinReports.ALLOW, strPermission)
                        ' Splitting on "#" with RemoveEmptyEntries drops blanks left by leading,
                        ' trailing or doubled separators, so "#Read##Write#" gives just Read and
                        ' Write; an empty value gives no tokens and the loop does nothing.
                        PermissionSplit = strPermission.Split(strSplitChar, StringSplitOptions.RemoveEmptyEntries)

                        For Each strSinglePermission In PermissionSplit
                            ' The inheritance flags never change inside the loop, so when they
                            ' reject this key group no token can match and the loop simply runs
                            ' out.
                            If CommonPermissions.Contains(strSinglePermission) = True AndAlso (localInheritedFromParent = True Or localBoth = True) Then
                                Call StoreSearchBasicPermission( _
                                        Username, strShareName, strShareFolderName, strFolderPath, strServerName, strSinglePermission, strCurrentSID, _
                                        NTFSAuditorDataCom.BuiltinReports.ALLOW_ONLY, NTFSAuditorDataCom.BuiltinReports.YES, ObjectType)
                                ' Leaving at the first match stores at most one permission per
                                ' dictionary and key, even when several tokens qualify.
                                Exit For
                            End If
                        Next

                    End If

                    ' Clears the basic value before the advanced lookup, so nothing read from the
                    ' basic list is carried into it.
                    strPermission = String.Empty

                    ' The advanced dictionary is checked on its own with the same key, so one SID
                    ' can be recorded twice for the inherited allow group, once from each
                    ' dictionary.
                    If HoldingAdvancedPermissions.ContainsKey(strCurrentSID & NTFSAuditorDataCom.BuiltinReports.ALLOW) Then

                        HoldingAdvancedPermissions.TryGetValue(strCurrentSID & NTFSAuditorDataCom.BuiltinReports.ALLOW, strPermission)
                        PermissionSplit1 = strPermission.Split(strSplitChar, StringSplitOptions.RemoveEmptyEntries)

                        For Each strSinglePermission In PermissionSplit1
                            If CommonPermissions.Contains(strSinglePermission) = True AndAlso (localInheritedFromParent = True Or localBoth = True) Then
                                ' Advanced matches go through the same StoreSearchBasicPermission
                                ' call with the same arguments as basic ones, so the stored record
                                ' does not show which dictionary it came from.
                                Call StoreSearchBasicPermission( _
                                        Username, strShareName, strShareFolderName, strFolderPath, strServerName, strSinglePermission, strCurrentSID, _
                                        NTFSAuditorDataCom.BuiltinReports.ALLOW_ONLY, NTFSAuditorDataCom.BuiltinReports.YES, ObjectType)
                                Exit For
                            End If
                        Next

                    End If

                    ' Both arrays are released before the explicit-entry lookups, which fill them
                    ' again from new keys.
                    PermissionSplit = Nothing
                    PermissionSplit1 = Nothing

                    ' Keys ending in "$AllowNI" are treated as explicit allow entries: they match
                    ' only in explicit or both mode and are stored with NO in place of YES.
                    If HoldingBasicPermssions.ContainsKey(strCurrentSID & "$AllowNI") Then

                        HoldingBasicPermssions.TryGetValue(strCurrentSID & "$AllowNI", strPermission)
                        PermissionSplit = strPermission.Split(strSplitChar, StringSplitOptions.RemoveEmptyEntries)

                        For Each strSinglePermission In PermissionSplit
                            If CommonPermissions.Contains(strSinglePermission) = True AndAlso (localNoParent = True Or localBoth = True) Then
                                Call StoreSearchBasicPermission( _
                                        Username, strShareName, strShareFolderName, strFolderPath, strServerName, strSinglePermission, strCurrentSID, _
                                        NTFSAuditorDataCom.BuiltinReports.ALLOW_ONLY, NTFSAuditorDataCom.BuiltinReports.NO, ObjectType)
                                Exit For
                            End If
                        Next

                    End If

                    strPermission = String.Empty

                    ' The same explicit key is read from the advanced dictionary, so as with the
                    ' inherited group a second record for the SID is possible.
                    If HoldingAdvancedPermissions.ContainsKey(strCurrentSID & "$AllowNI") Then

                        HoldingAdvancedPermissions.TryGetValue(strCurrentSID & "$AllowNI", strPermission)
                        PermissionSplit1 = strPermission.Split(strSplitChar, StringSplitOptions.RemoveEmptyEntries)

                        For Each strSinglePermission In PermissionSplit1
                            If CommonPermissions.Contains(strSinglePermission) = True AndAlso (localNoParent = True Or localBoth = True) Then
                                Call StoreSearchBasicPermission( _
                                        Username, strShareName, strShareFolderName, strFolderPath, strServerName, strSinglePermission, strCurrentSID, _
                                        NTFSAuditorDataCom.BuiltinReports.ALLOW_ONLY, NTFSAuditorDataCom.BuiltinReports.NO, ObjectType)
                                Exit For
                            End If
                        Next

                    End If

                ' The deny branch follows the allow branch step for step, using the DENY and
                ' "$DenyNI" keys and passing DENY_ONLY to the storing call.
                Case NTFSAuditorDataCom.BuiltinReports.DENY_ONLY

                    If HoldingBasicPermssions.ContainsKey(strCurrentSID & NTFSAuditorDataCom.BuiltinReports.DENY) Then

                        HoldingBasicPermssions.TryGetValue(strCurrentSID & NTFSAuditorDataCom.BuiltinReports.DENY, strPermission)
                        PermissionSplit = strPermission.Split(strSplitChar, StringSplitOptions.RemoveEmptyEntries)

                        For Each strSinglePermission In PermissionSplit
                            ' Inherited deny entries need inherited or both mode and are stored
                            ' with YES.
                            If CommonPermissions.Contains(strSinglePermission) = True AndAlso (localInheritedFromParent = True Or localBoth = True) Then
                                Call StoreSearchBasicPermission( _
                                        Username, strShareName, strShareFolderName, strFolderPath, strServerName, strSinglePermission, strCurrentSID, _
                                        NTFSAuditorDataCom.BuiltinReports.DENY_ONLY, NTFSAuditorDataCom.BuiltinReports.YES, ObjectType)
                                Exit For
                            End If
                        Next

                    End If

                    strPermission = String.Empty

                    ' Advanced inherited deny entries are checked separately, so a SID can gain a
                    ' second deny record here.
                    If HoldingAdvancedPermissions.ContainsKey(strCurrentSID & NTFSAuditorDataCom.BuiltinReports.DENY) Then

                        HoldingAdvancedPermissions.TryGetValue(strCurrentSID & NTFSAuditorDataCom.BuiltinReports.DENY, strPermission)
                        PermissionSplit1 = strPermission.Split(strSplitChar, StringSplitOptions.RemoveEmptyEntries)

                        For Each strSinglePermission In PermissionSplit1
                            If CommonPermissions.Contains(strSinglePermission) = True AndAlso (localInheritedFromParent = True Or localBoth = True) Then
                                Call StoreSearchBasicPermission( _
                                        Username, strShareName, strShareFolderName, strFolderPath, strServerName, strSinglePermission, strCurrentSID, _
                                        NTFSAuditorDataCom.BuiltinReports.DENY_ONLY, NTFSAuditorDataCom.BuiltinReports.YES, ObjectType)
                                Exit For
                            End If
                        Next

                    End If

                    ' Released before the explicit deny lookups, as on the allow side.
                    PermissionSplit = Nothing
                    PermissionSplit1 = Nothing

                    If HoldingBasicPermssions.ContainsKey(strCurrentSID & "$DenyNI") Then

                        HoldingBasicPermssions.TryGetValue(strCurrentSID & "$DenyNI", strPermission)
                        PermissionSplit = strPermission.Split(strSplitChar, StringSplitOptions.RemoveEmptyEntries)

                        For Each strSinglePermission In PermissionSplit
                            ' Explicit deny entries need explicit or both mode and are stored with
                            ' NO.
                            If CommonPermissions.Contains(strSinglePermission) = True AndAlso (localNoParent = True Or localBoth = True) Then
                                Call StoreSearchBasicPermission( _
                                        Username, strShareName, strShareFolderName, strFolderPath, strServerName, strSinglePermission, strCurrentSID, _
                                        NTFSAuditorDataCom.BuiltinReports.DENY_ONLY, NTFSAuditorDataCom.BuiltinReports.NO, ObjectType)
                                Exit For
                            End If
                        Next

                    End If

                    strPermission = String.Empty

                    ' Advanced explicit deny entries, same test and same stored values as the
                    ' basic ones just above.
                    If HoldingAdvancedPermissions.ContainsKey(strCurrentSID & "$DenyNI") Then

                        HoldingAdvancedPermissions.TryGetValue(strCurrentSID & "$DenyNI", strPermission)
                        PermissionSplit1 = strPermission.Split(strSplitChar, StringSplitOptions.RemoveEmptyEntries)

                        For Each strSinglePermission In PermissionSplit1
                            If CommonPermissions.Contains(strSinglePermission) = True AndAlso (localNoParent = True Or localBoth = True) Then
                                Call StoreSearchBasicPermission( _
                                        Username, strShareName, strShareFolderName, strFolderPath, strServerName, strSinglePermission, strCurrentSID, _
                                        NTFSAuditorDataCom.BuiltinReports.DENY_ONLY, NTFSAuditorDataCom.BuiltinReports.NO, ObjectType)
                                Exit For
                            End If
                        Next

                    End If

            End Select

        Catch ex As Exception
            ' Inside a Catch block, VB fills the Err object from the caught exception, so its
            ' number and description go to the log under this method's name. The error is not
            ' rethrown, so the caller continues and any records already stored stay in place.
            Call mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAllItemsForFullControlPermissions")
        End Try

    End Function

#End Region

#Region "Search All Folders"

    ''' <summary>
    ''' Searches the current object for FullControl permissions.
    ''' </summary>
    Public Function SearchAllItemsForAllFullControlPermissions(ByRef HoldingBasicPermssions As Dictionary(Of String, String), _
                ByRef HoldingAdvancedPermissions As Dictionary(Of String, String), ByVal Username As String, _
                ByVal strFolderPath As String, ByVal strCurrentSID As String, _
                ByVal InheritanceType As String, ByVal strShareName As String, _
                ByVal strShareFolderName As String, ByVal strServerName As String, _
                ByVal ObjectType As String, ByVal IsBasic As Boolean) As Boolean

        Dim mHoldingGroups As New Generic.List(Of String)
        Dim mHoldingGroupSIDs As New Generic.List(Of String)
        Dim strSplitChar As String() = New String() {"#"}
        Dim strPermission As String = String.Empty
        Dim strAdvPermission As String = String.Empty
        Dim PermissionSplit() As String
        Dim PermissionSplit1() As String

        ' Mode flags, branch selection, key suffixes and the YES or NO values all work as in
        ' SearchAllItemsForFullControlPermissions; only the token test below differs.
        Dim localBoth As Boolean = False
        Dim localInheritedFromParent As Boolean = False
        Dim localNoParent As Boolean = False

        Try

            If InheritanceMode = 0 Then 'Search both
                localBoth = True
            ElseIf InheritanceMode = 1 Then 'Search only inherited permissions
                localInheritedFromParent = True
            ElseIf InheritanceMode = 2 Then 'Search only explicit permissions
                localNoParent = True
            End If

            ' An InheritanceType other than the two handled constants again leads to no lookup and
            ' no record.
            Select Case InheritanceType

                Case NTFSAuditorDataCom.BuiltinReports.ALLOW_ONLY

                    ' Inherited allow entries from the basic dictionary, read and split on "#" in
                    ' the same way as in the common-permissions search.
                    If HoldingBasicPermssions.ContainsKey(strCurrentSID & NTFSAuditorDataCom.BuiltinReports.ALLOW) Then

                        HoldingBasicPermssions.TryGetValue(strCurrentSID & NTFSAuditorDataCom.BuiltinReports.ALLOW, strPermission)
                        PermissionSplit = strPermission.Split(strSplitChar, StringSplitOptions.RemoveEmptyEntries)

                        For Each strSinglePermission In PermissionSplit
                            ' Only a token equal to "FullControl" qualifies, not any entry of
                            ' CommonPermissions. Example: in inherited or both mode, "Read#Write"
                            ' stores nothing, while "Read#FullControl" stores FullControl with
                            ' YES.
                            If strSinglePermission = "FullControl" AndAlso (localInheritedFromParent = True Or localBoth = True) Then
                                Call StoreSearchBasicPermission( _
                                        Username, strShareName, strShareFolderName, strFolderPath, strServerName, strSinglePermission, strCurrentSID, _
                                        NTFSAuditorDataCom.BuiltinReports.ALLOW_ONLY, NTFSAuditorDataCom.BuiltinReports.YES, ObjectType)
                                ' A list that repeats FullControl still produces one record,
                                ' because the loop ends at the first match.
                                Exit For
                            End If
                        Next

                    End If

                    strPermission = String.Empty

                    ' Advanced inherited allow entries are tested for the same token and stored
                    ' through the same call, so a SID can appear twice when both dictionaries list
                    ' FullControl.
                    If HoldingAdvancedPermissions.ContainsKey(strCurrentSID & NTFSAuditorDataCom.BuiltinReports.ALLOW) Then

                        HoldingAdvancedPermissions.TryGetValue(strCurrentSID & NTFSAuditorDataCom.BuiltinReports.ALLOW, strPermission)
                        PermissionSplit1 = strPermission.Split(strSplitChar, StringSplitOptions.RemoveEmptyEntries)

                        For Each strSinglePermission In PermissionSplit1
                            If strSinglePermission = "FullControl" AndAlso (localInheritedFromParent = True Or localBoth = True) Then
                                Call StoreSearchBasicPermission( _
                                        Username, strShareName, strShareFolderName, strFolderPath, strServerName, strSinglePermission, strCurrentSID, _
                                        NTFSAuditorDataCom.BuiltinReports.ALLOW_ONLY, NTFSAuditorDataCom.BuiltinReports.YES, ObjectType)
                                Exit For
                            End If
                        Next

                    End If

                    PermissionSplit = Nothing
                    PermissionSplit1 = Nothing

                    ' Explicit allow entries need explicit or both mode and are stored with NO. In
                    ' inherited-only mode this lookup and the advanced one after it record
                    ' nothing.
                    If HoldingBasicPermssions.ContainsKey(strCurrentSID & "$AllowNI") Then

                        HoldingBasicPermssions.TryGetValue(strCurrentSID & "$AllowNI", strPermission)
                        PermissionSplit = strPermission.Split(strSplitChar, StringSplitOptions.RemoveEmptyEntries)

                        For Each strSinglePermission In PermissionSplit
                            If strSinglePermission = "FullControl" AndAlso (localNoParent = True Or localBoth = True) Then
                                Call StoreSearchBasicPermission( _
                                        Username, strShareName, strShareFolderName, strFolderPath, strServerName, strSinglePermission, strCurrentSID, _
                                        NTFSAuditorDataCom.BuiltinReports.ALLOW_ONLY, NTFSAuditorDataCom.BuiltinReports.NO, ObjectType)
                                Exit For
                            End If
                        Next

                    End If

                    strPermission = String.Empty

                    ' Advanced explicit allow entries, with the same token test and stored values
                    ' as the basic ones above.
                    If HoldingAdvancedPermissions.ContainsKey(strCurrentSID & "$AllowNI") Then

                        HoldingAdvancedPermissions.TryGetValue(strCurrentSID & "$AllowNI", strPermission)
                        PermissionSplit1 = strPermission.Split(strSplitChar, StringSplitOptions.RemoveEmptyEntries)

                        For Each strSinglePermission In PermissionSplit1
                            If strSinglePermission = "FullControl" AndAlso (localNoParent = True Or localBoth = True) Then
                                Call StoreSearchBasicPermission( _
                                        Username, strShareName, strShareFolderName, strFolderPath, strServerName, strSinglePermission, strCurrentSID, _
                                        NTFSAuditorDataCom.BuiltinReports.ALLOW_ONLY, NTFSAuditorDataCom.BuiltinReports.NO, ObjectType)
                                Exit For
                            End If
                        Next

                    End If

                ' Deny side: the same four lookups on the DENY and "$DenyNI" keys, with each match
                ' stored as DENY_ONLY.
                Case NTFSAuditorDataCom.BuiltinReports.DENY_ONLY

                    If HoldingBasicPermssions.ContainsKey(strCurrentSID & NTFSAuditorDataCom.BuiltinReports.DENY) Then

                        HoldingBasicPermssions.TryGetValue(strCurrentSID & NTFSAuditorDataCom.BuiltinReports.DENY, strPermission)
                        PermissionSplit = strPermission.Split(strSplitChar, StringSplitOptions.RemoveEmptyEntries)

                        For Each strSinglePermission In PermissionSplit
                            ' Inherited deny FullControl is recorded with YES, but only in
                            ' inherited or both mode.
                            If strSinglePermission = "FullControl" AndAlso (localInheritedFromParent = True Or localBoth = True) Then
                                Call StoreSearchBasicPermission( _
                                        Username, strShareName, strShareFolderName, strFolderPath, strServerName, strSinglePermission, strCurrentSID, _
                                        NTFSAuditorDataCom.BuiltinReports.DENY_ONLY, NTFSAuditorDataCom.BuiltinReports.YES, ObjectType)
                                Exit For
                            End If
                        Next

                    End If

                    strPermission = String.Empty

                    ' Advanced inherited deny entries are checked independently and can add a
                    ' second record for the SID.
                    If HoldingAdvancedPermissions.ContainsKey(strCurrentSID & NTFSAuditorDataCom.BuiltinReports.DENY) Then

                        HoldingAdvancedPermissions.TryGetValue(strCurrentSID & NTFSAuditorDataCom.BuiltinReports.DENY, strPermission)
                        PermissionSplit1 = strPermission.Split(strSplitChar, StringSplitOptions.RemoveEmptyEntries)

                        For Each strSinglePermission In PermissionSplit1
                            If strSinglePermission = "FullControl" AndAlso (localInheritedFromParent = True Or localBoth = True) Then
                                Call StoreSearchBasicPermission( _
                                        Username, strShareName, strShareFolderName, strFolderPath, strServerName, strSinglePermission, strCurrentSID, _
                                        NTFSAuditorDataCom.BuiltinReports.DENY_ONLY, NTFSAuditorDataCom.BuiltinReports.YES, ObjectType)
                                Exit For
                            End If
                        Next

                    End If

                    PermissionSplit = Nothing
                    PermissionSplit1 = Nothing

                    ' Explicit deny entries from the basic dictionary, used only in explicit or
                    ' both mode.
                    If HoldingBasicPermssions.ContainsKey(strCurrentSID & "$DenyNI") Then

                        HoldingBasicPermssions.TryGetValue(strCurrentSID & "$DenyNI", strPermission)
                        PermissionSplit = strPermission.Split(strSplitChar, StringSplitOptions.RemoveEmptyEntries)

                        For Each strSinglePermission In PermissionSplit
                            ' A match here is stored as DENY_ONLY with NO, which marks it as not
                            ' inherited.
                            If strSinglePermission = "FullControl" AndAlso (localNoParent = True Or localBoth = True) Then
                                Call StoreSearchBasicPermission( _
                                        Username, strShareName, strShareFolderName, strFolderPath, strServerName, strSinglePermission, strCurrentSID, _
                                        NTFSAuditorDataCom.BuiltinReports.DENY_ONLY, NTFSAuditorDataCom.BuiltinReports.NO, ObjectType)
                                Exit For
                            End If
                        Next

                    End If

                    strPermission = String.Empty

                    ' Advanced explicit deny entries follow the same rule and are the last lookup,
                    ' so they are the final point at which a record can be stored.
                    If HoldingAdvancedPermissions.ContainsKey(strCurrentSID & "$DenyNI") Then

                        HoldingAdvancedPermissions.TryGetValue(strCurrentSID & "$DenyNI", strPermission)
                        PermissionSplit1 = strPermission.Split(strSplitChar, StringSplitOptions.RemoveEmptyEntries)

                        For Each strSinglePermission In PermissionSplit1
                            If strSinglePermission = "FullControl" AndAlso (localNoParent = True Or localBoth = True) Then
                                Call StoreSearchBasicPermission( _
                                        Username, strShareName, strShareFolderName, strFolderPath, strServerName, strSinglePermission, strCurrentSID, _
                                        NTFSAuditorDataCom.BuiltinReports.DENY_ONLY, NTFSAuditorDataCom.BuiltinReports.NO, ObjectType)
                                Exit For
                            End If
                        Next

                    End If

            End Select

        Catch ex As Exception
            ' The failure is logged under this method's name and not passed on, so a partly
            ' finished scan leaves only the records stored before the error.
            Call mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAllItemsForAllFullControlPermissions")
        End Try

    End Function

#End Region

#End Region

#End Region

End Class
