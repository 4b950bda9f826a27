' Records the permission entries that a built-in report finds for selected accounts.
' DictPostProcessing resolves each selected account to a SID and translates it back. When the
' translated name equals the account key and the SID is in the user, group or well-known
' dictionary, it hands that principal's permission dictionaries to one of two searchers.
' SearchEntriesForPrincipalPermissions reads the principal's allow and deny strings, sorts them
' into basic and advanced lists and passes them to SearchForAdvancedPermissions and
' SearchAllItemsForFullControlPermissions. StoreSearchBasicPermission writes one result row,
' choosing the MDB file or SQL Server through ADConnectionManager.BackEndDatabase. The selected
' accounts, permission selections, ACE types and ReportName come from class members, not
' parameters.
Imports System.Security.Principal
Imports NTFSAuditorCommon
Imports NTFSAuditorCom

Partial Public Class BuiltinReports

    ''' <summary>
    ''' Store the search results with the given search object basic Permissions(like Read,Write etc)
    ''' </summary>
    ''' <param name="strUserName">User or group name</param>
    ''' <param name="strShareFolderName">Share name</param>
    ''' <param name="strFolderName">Folder or file name</param>
    ''' <param name="strFolderPath">Folder or file path</param>
    ''' <param name="strServerName">Host name</param>
    ''' <param name="strBasicPermissions">Permissions to store</param>
    ''' <param name="PrincipalSid">SID of the user or group</param>
    ''' <param name="strAccessControl">Access control type</param>
    ''' <param name="strIsInherited">Inherited flag</param>
    ''' <param name="ItemObjectType">Object type of the item</param>
    Private Sub StoreSearchBasicPermission(ByVal strUserName As String, ByRef strShareFolderName As String, ByRef strFolderName As String, ByRef strFolderPath As String, ByVal strServerName As String, ByVal strBasicPermissions As String, ByVal PrincipalSid As String, ByVal strAccessControl As String, ByVal strIsInherited As String, ByVal ItemObjectType As String)

        Dim blnLog As Boolean = False
        Dim cnReportData As Object = Nothing
        Dim rsReportData As Object = Nothing
        Dim strSqlValue As String = String.Empty
        Dim strItemPath As String = String.Empty
        ' dbConnection records whether the connection opened and gates all recordset work;
        ' cnConnection records whether the recordset opened and gates adding the row.
        Dim cnConnection As Boolean = False
        Dim dbConnection As Boolean = False
        Try

            ' The back end decides both the target and the helper family: an MDB file named
            ' PowerSearch.dat under CurrentPath, or a SQL Server connection whose name ends in the
            ' local computer name. The matching Close helpers must be used later.
            If ADConnectionManager.BackEndDatabase = modGlobal.DatabaseType.MDB Then
                dbConnection = OpenConnection(cnReportData, CurrentPath("PowerSearch.dat"))
            Else
                dbConnection = OpenDBConnectionEx(cnReportData, "NTFSSecurityAuditor-" + My.Computer.Name)
            End If

            ' strItemPath receives the path derived from strFolderPath, and strItemPath rather
            ' than strFolderPath is what goes into SecFolder/FilePath. This runs before the
            ' connection check, so an unopened connection still pays for the conversion.
            GetSharePathFromUNCPathForStoring(strFolderPath, strItemPath)
            If dbConnection = True Then

                Dim strTableName As String
                strTableName = strSecurityTableName
                ' Brackets are stripped so the name can be wrapped exactly once below; for example
                ' "[SecTable]" becomes "SecTable" and then "[SecTable]" in the SQL, instead of
                ' "[[SecTable]]".
                strTableName = strTableName.Replace("[", "").Trim
                strTableName = strTableName.Replace("]", "").Trim
                If ADConnectionManager.BackEndDatabase = modGlobal.DatabaseType.MDB Then
                    ' "Where 1=2" matches no rows, so the recordset only supplies the table's
                    ' columns for AddNew and reads no existing data.
                    strSqlValue = "SELECT * FROM  [" & strTableName & "] Where 1=2"
                    cnConnection = OpenRecordSet(rsReportData, strSqlValue, cnReportData, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockOptimistic, CursorLocationEnum.adUseServer)
                Else
                    ' On SQL Server the table name 005 hands over already carries the resource's
                    ' prefix ("PowerSearch..."), as the other search writers use it.
                    strSqlValue = "SELECT * FROM  [" & strTableName & "] Where 1=2"
                    cnConnection = OpenRecordsetEx(cnReportData, rsReportData, strSqlValue)
                End If

                If cnConnection = True Then

                    ' Field names below must match the table's column names exactly, including the
                    ' spaces and slashes in names such as "SecFolder/FileName".
                    rsReportData.AddNew()

                    rsReportData("TaskName") = ReportName
                    rsReportData("Host Name") = strServerName
                    rsReportData("SecShareName") = strShareFolderName
                    rsReportData("SecFolder/FileName") = strFolderName
                    rsReportData("SecFolder/FilePath") = strItemPath
                    rsReportData("User/Group Name") = strUserName

                    ' Only one trailing "#" is removed; "Read#" becomes "Read", while "Read##"
                    ' becomes "Read#".
                    If strBasicPermissions.EndsWith("#") Then
                        strBasicPermissions = strBasicPermissions.Remove(strBasicPermissions.Length - 1, 1).Trim
                    End If
                    rsReportData("Permissions") = strBasicPermissions
                    rsReportData("SID") = PrincipalSid
                    rsReportData("Access Control Type") = strAccessControl
                    rsReportData("Inherited") = strIsInherited
                    rsReportData("Object Type") = ItemObjectType

                    ' If the Err object reports an error after the fields are set, the pending row
                    ' is cancelled and logged before Update runs.
                    If Err.Number <> 0 Then
                        blnLog = False
                        rsReportData.CancelUpdate()
                        WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreSearchbasicpermissions-Storedata")
                    End If
                    rsReportData.Update()
                    blnLog = True

                End If
                ' The recordset is closed with the helper of the back end that opened it; this
                ' happens whenever the connection opened, even if the recordset did not.
                If ADConnectionManager.BackEndDatabase = modGlobal.DatabaseType.MDB Then
                    CloseRecordset(rsReportData, True)
                Else

                    CloseRecordsetEx(rsReportData)
                End If
            End If


            ' The connection is closed whether or not it opened successfully.
            If ADConnectionManager.BackEndDatabase = modGlobal.DatabaseType.MDB Then
                CloseConnection(cnReportData)
            Else
                CloseDBConnectionEx(cnReportData)
            End If
        Catch ex As Exception
            ' The cleanup call sits in its own empty Try so that a failure while closing cannot
            ' escape this method after the original error has been logged.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreSearchBasicPermission")
            Try
                CloseRecordsetAndConnection(rsReportData, cnReportData)
            Catch
            End Try
        End Try

    End Sub

    ''' <summary>
    ''' Resolves each account of the account dictionary to its SID and searches the permission entries
    ''' of the matching user, group or well known SID in the existing dictionaries
    ''' </summary>
    Private Sub DictPostProcessing(ByRef UsersDictionary As Dictionary(Of String, String), ByRef UserBasicPermDictionary As Dictionary(Of String, String), ByRef UserAdvancedPermDictionary As Dictionary(Of String, String), ByRef GroupsDictionary As Dictionary(Of String, String), ByRef GroupBasicPermDictionary As Dictionary(Of String, String), ByRef GroupAdvancedPermDictionary As Dictionary(Of String, String), ByRef WellknownDictionary As Dictionary(Of String, String), ByRef wellknownPermDictionary As Dictionary(Of String, String), ByRef WellknownAdvPermDictionary As Dictionary(Of String, String), ByRef strShareName As String, ByRef strShareFolderName As String, ByVal strFolderPath As String, ByVal strServerName As String, ByVal strOwnerName As String, ByVal ItemObjectType As String)
        Dim groupBasicPerm As String = String.Empty
        Dim strGroupName As String = String.Empty
        Dim strDomain As String = String.Empty
        Dim GroupSid As String = String.Empty

        ' The Try wraps the whole loop, so an exception for one account, such as an invalid SID
        ' string, ends processing of every account after it.
        Try

            ' Each key of dctSelectedAccounts is an account name whose value is a list; the first
            ' list entry is passed to GetAccountSid where the fallback passes strServerName.
            For Each strKey As String In dctSelectedAccounts.Keys

                Dim strSid As String = String.Empty
                Dim strAccountName As String = String.Empty
                Dim strAccountType As String = String.Empty
                Dim MemberList As New List(Of String)
                Dim strAccountKey As String = String.Empty
                strAccountKey = strKey
                dctSelectedAccounts.TryGetValue(strKey, MemberList)

                ' Both values of IsInteractive make the same lookups: first with MemberList(0) if
                ' it is non-empty, then with strServerName if no SID came back. An empty member
                ' list leaves strSid empty, and the account is logged as untranslatable.
                If IsInteractive <> "Y" Then
                    If MemberList.Count > 0 Then
                        If Not String.IsNullOrEmpty(MemberList(0).ToString()) Then strSid = GetAccountSid(strKey, MemberList(0).ToString())
                        If String.IsNullOrEmpty(strSid) Then strSid = GetAccountSid(strKey, strServerName)
                    End If
                Else
                    If MemberList.Count > 0 Then
                        If Not String.IsNullOrEmpty(MemberList(0).ToString()) Then strSid = GetAccountSid(strKey, MemberList(0).ToString())
                        If String.IsNullOrEmpty(strSid) Then strSid = GetAccountSid(strKey, strServerName)
                    End If
                End If

                If Not String.IsNullOrEmpty(strSid) Then
                    ' SecurityIdentifier parses the SID string form, for example "S-1-5-32-544",
                    ' and throws on malformed text, which the outer Catch handles.
                    Dim objSid As New SecurityIdentifier(strSid)
                    TranslateAccountSid(objSid, strServerName, strAccountName, strAccountType)
                    ' An account that translates to UNKNOWN_ACCOUNT is logged, but the loop
                    ' continues; the name check below then decides whether it is searched.
                    If String.Equals(strAccountName, UNKNOWN_ACCOUNT, StringComparison.InvariantCultureIgnoreCase) Then
                        WriteToLog(Err.Number, "Unable to translate the account" & Space(1) & strAccountKey & Space(1) & "on" & Space(1) & strServerName, "Built-in Reports", "SearchForSpecificUsersPermissionFromDictionary")
                    End If
                Else
                    WriteToLog(Err.Number, "Unable to translate the account" & Space(1) & strAccountKey & Space(1) & "on" & Space(1) & strServerName, "Built-in Reports", "SearchForSpecificUsersPermissionFromDictionary")
                End If

                ' Only accounts whose translated name equals the key, ignoring case, are searched;
                ' "Admins" and "ADMINS" match. With no SID the name stays empty, so the account is
                ' skipped.
                If String.Equals(strAccountKey, strAccountName, StringComparison.InvariantCultureIgnoreCase) Then
                    ' The Case labels must match the type strings TranslateAccountSid returns; any
                    ' other type is skipped without logging.
                    Select Case strAccountType
                        Case "User"
                            If UsersDictionary.ContainsKey(strSid) Then
                                ' If any basic, common or advanced permission was selected, only those
                                ' are searched. With no selection, all permissions of the principal
                                ' are reported.
                                If BasicPermissions.Count > 0 Or AdvancedPermissions.Count > 0 Or CommonPermissions.Count > 0 Then
                                    SearchEntriesForPrincipalPermissions(UserBasicPermDictionary, UserAdvancedPermDictionary, SelectedAceTypes, strSid, strAccountName, strFolderPath, strAccountType, strShareName, strShareFolderName, strServerName, ItemObjectType)
                                Else
                                    SearchEntriesForAllPrincipalPermissions(UserBasicPermDictionary, UserAdvancedPermDictionary, SelectedAceTypes, strSid, strAccountName, strFolderPath, strAccountType, strShareName, strShareFolderName, strServerName, ItemObjectType, IsBasic)
                                End If
                            End If
                        ' "Alias" accounts are searched in the group dictionaries, the same as
                        ' "Group".
                        Case "Group", "Alias"
                            If GroupsDictionary.ContainsKey(strSid) Then
                                If BasicPermissions.Count > 0 Or AdvancedPermissions.Count > 0 Or CommonPermissions.Count > 0 Then
                                    SearchEntriesForPrincipalPermissions(GroupBasicPermDictionary, GroupAdvancedPermDictionary, SelectedAceTypes, strSid, strAccountName, strFolderPath, strAccountType, strShareName, strShareFolderName, strServerName, ItemObjectType)
                                Else
                                    SearchEntriesForAllPrincipalPermissions(GroupBasicPermDictionary, GroupAdvancedPermDictionary, SelectedAceTypes, strSid, strAccountName, strFolderPath, strAccountType, strShareName, strShareFolderName, strServerName, ItemObjectType, IsBasic)
                                End If
                            End If
                        Case "Well Known Sid"
                            ' Like users and groups, well known SIDs are searched only when the
                            ' SID is a key of WellknownDictionary.
                            If WellknownDictionary.ContainsKey(strSid) Then
                                If BasicPermissions.Count > 0 Or AdvancedPermissions.Count > 0 Or CommonPermissions.Count > 0 Then
                                    SearchEntriesForPrincipalPermissions(wellknownPermDictionary, WellknownAdvPermDictionary, SelectedAceTypes, strSid, strAccountName, strFolderPath, strAccountType, strShareName, strShareFolderName, strServerName, ItemObjectType)
                                Else
                                    SearchEntriesForAllPrincipalPermissions(wellknownPermDictionary, WellknownAdvPermDictionary, SelectedAceTypes, strSid, strAccountName, strFolderPath, strAccountType, strShareName, strShareFolderName, strServerName, ItemObjectType, IsBasic)
                                End If
                            End If
                    End Select
                End If

            Next

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchForSpecificUsersPermissionFromDictionary")
        Finally
            ' The Finally only clears locals; the dictionaries passed ByRef are not modified here.
            groupBasicPerm = Nothing
            strGroupName = Nothing
            GroupSid = Nothing
            strDomain = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Searches the allow and deny entries of the given SID in the existing basic permission dictionary
    ''' and stores the matching basic and advanced permissions
    ''' </summary>
    Public Function SearchEntriesForPrincipalPermissions(ByRef ExistingBasicPermDict As Dictionary(Of String, String), ByRef ExistingAdvancedPermsDict As Dictionary(Of String, String), ByVal Acetypes As List(Of String), ByVal SearchObjectSID As String, ByVal strUserName As String, ByVal strFolderpath As String, ByVal PrincipalobjectType As String, ByVal strShareName As String, ByVal strShareFolderName As String, ByVal strServerName As String, ByVal ItemObjectType As String) As Boolean
        ' The eight lists collect permissions across every pass over Acetypes. The NI lists are
        ' filled from the "$AllowNI" and "$DenyNI" keys, and the others from the keys built with
        ' ALLOW and DENY.
        Dim AllowBasicList As New List(Of String)
        Dim AllowNIBasicList As New List(Of String)
        Dim DenyBasicList As New List(Of String)
        Dim DenyNIBasicList As New List(Of String)
        Dim AllowAdvancedList As New List(Of String)
        Dim AllowNIAdvancedList As New List(Of String)
        Dim DenyAdvancedList As New List(Of String)
        Dim DenyNIAdvancedList As New List(Of String)

        Try

            ' Only ALLOW_ONLY and DENY_ONLY entries do any work; other values fall through the
            ' Select. An empty Acetypes does nothing. No return value is assigned, so the function
            ' yields False.
            For Each eachAcetype As String In Acetypes

                Dim strPermissions As String = String.Empty

                ' An empty SID is logged once for every ACE type in Acetypes.
                If Not String.IsNullOrEmpty(SearchObjectSID) Then

                    Select Case eachAcetype
                        Case ALLOW_ONLY
                            ' Entries are keyed by the SID followed by a suffix, so one SID can
                            ' hold separate allow, deny and NI entries in the same dictionary.
                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID + ALLOW) = True Then

                                ExistingBasicPermDict.TryGetValue(SearchObjectSID + ALLOW, strPermissions)

                                If String.IsNullOrEmpty(strPermissions) = False Then
                                    Dim AllowAceList As New List(Of String)
                                    AllowAceList = GetSeperatedBasicPermissions(strPermissions)
                                    ' A string is used only if IsBasicPermission accepts its split
                                    ' list. Each entry then goes to the basic list if
                                    ' BasicPermissions contains it, and otherwise to the advanced
                                    ' list, with duplicates skipped.
                                    If IsBasicPermission(AllowAceList) = True Then
                                        For Each eachAllowedPermission As String In AllowAceList
                                            If BasicPermissions.Contains(eachAllowedPermission) = True Then
                                                If AllowBasicList.Contains(eachAllowedPermission) = False Then
                                                    AllowBasicList.Add(eachAllowedPermission)
                                                End If
                                            Else
                                                If BasicPermissions.Contains(eachAllowedPermission) = False Then
                                                    If AllowAdvancedList.Contains(eachAllowedPermission) = False Then
                                                        AllowAdvancedList.Add(eachAllowedPermission)
                                                    End If
                                                End If
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                            ' strPermissions is reset before the NI lookup. Only AllowNIBasicList
                            ' is cleared, so the other allow lists keep entries from an earlier
                            ' ALLOW_ONLY pass.
                            strPermissions = String.Empty
                            AllowNIBasicList.Clear()
                            ' The NI entry is read and sorted the same way as the ALLOW entry, but
                            ' it fills the separate NI lists.
                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID + "$AllowNI") = True Then

                                ExistingBasicPermDict.TryGetValue(SearchObjectSID + "$AllowNI", strPermissions)

                                If String.IsNullOrEmpty(strPermissions) = False Then
                                    Dim AllowNIAceList As New List(Of String)
                                    AllowNIAceList = GetSeperatedBasicPermissions(strPermissions)
                                    If IsBasicPermission(AllowNIAceList) = True Then
                                        For Each eachAllowedPermission As String In AllowNIAceList
                                            If BasicPermissions.Contains(eachAllowedPermission) = True Then
                                                If AllowNIBasicList.Contains(eachAllowedPermission) = False Then
                                                    AllowNIBasicList.Add(eachAllowedPermission)
                                                End If
                                            Else
                                                If BasicPermissions.Contains(eachAllowedPermission) = False Then
                                                    If AllowNIAdvancedList.Contains(eachAllowedPermission) = False Then
                                                        AllowNIAdvancedList.Add(eachAllowedPermission)
                                                    End If
                                                End If
                                            End If
                                        Next
                                    End If
                                End If
                            End If

                            ' Both basic lists and both advanced lists for allow entries are
                            ' passed together with ALLOW_ONLY. The full-control search then
                            ' receives the whole dictionaries rather than the lists built here.
                            SearchForAdvancedPermissions(AllowBasicList, AllowNIBasicList, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, ALLOW_ONLY, strShareName, strShareFolderName, strServerName, ItemObjectType, AllowAdvancedList, AllowNIAdvancedList)
                            SearchAllItemsForFullControlPermissions(ExistingBasicPermDict, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, ALLOW_ONLY, strShareName, strShareFolderName, strServerName, ItemObjectType)

                        Case DENY_ONLY

                            ' The deny case mirrors the allow case with the DENY and "$DenyNI"
                            ' keys and the deny lists.
                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID + DENY) = True Then

                                ExistingBasicPermDict.TryGetValue(SearchObjectSID + DENY, strPermissions)

                                If String.IsNullOrEmpty(strPermissions) = False Then
                                    Dim DenyAceList As New List(Of String)
                                    DenyAceList = GetSeperatedBasicPermissions(strPermissions)
                                    If IsBasicPermission(DenyAceList) = True Then
                                        For Each eachDeniedPermission As String In DenyAceList
                                            If BasicPermissions.Contains(eachDeniedPermission) = True Then
                                                If DenyBasicList.Contains(eachDeniedPermission) = False Then
                                                    DenyBasicList.Add(eachDeniedPermission)
                                                End If
                                            Else
                                                If BasicPermissions.Contains(eachDeniedPermission) = False Then
                                                    If DenyAdvancedList.Contains(eachDeniedPermission) = False Then
                                                        DenyAdvancedList.Add(eachDeniedPermission)
                                                    End If
                                                End If
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                            ' Unlike the allow case, no list is cleared here, so repeated
                            ' DENY_ONLY passes add to the deny lists already built.
                            strPermissions = String.Empty
                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID + "$DenyNI") = True Then

                                ExistingBasicPermDict.TryGetValue(SearchObjectSID + "$DenyNI", strPermissions)

                                If String.IsNullOrEmpty(strPermissions) = False Then
                                    Dim DenyNIAceList As New List(Of String)
                                    DenyNIAceList = GetSeperatedBasicPermissions(strPermissions)
                                    If IsBasicPermission(DenyNIAceList) = True Then
                                        For Each eachDeniedPermission As String In DenyNIAceList
                                            If BasicPermissions.Contains(eachDeniedPermission) = True Then
                                                If DenyNIBasicList.Contains(eachDeniedPermission) = False Then
                                                    DenyNIBasicList.Add(eachDeniedPermission)
                                                End If
                                            Else
                                                If BasicPermissions.Contains(eachDeniedPermission) = False Then
                                                    If DenyNIAdvancedList.Contains(eachDeniedPermission) = False Then
                                                        DenyNIAdvancedList.Add(eachDeniedPermission)
                                                    End If
                                                End If
                                            End If
                                        Next
                                    End If
                                End If
                            End If

                            ' The deny lists and DENY_ONLY go to the same two searchers used for
                            ' allow entries, so stored rows are told apart by that access type.
                            SearchForAdvancedPermissions(DenyBasicList, DenyNIBasicList, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, DENY_ONLY, strShareName, strShareFolderName, strServerName, ItemObjectType, DenyAdvancedList, DenyNIAdvancedList)
                            SearchAllItemsForFullControlPermissions(ExistingBasicPermDict, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, DENY_ONLY, strShareName, strShareFolderName, strServerName, ItemObjectType)

                    End Select

                Else
                    WriteToLog(Err.Number, "Unable to translate SID", "Built-in Reports", "SearchEntriesForPrincipalPermissions")
                End If

            Next

        Catch ex As Exception
            ' Any exception stops the remaining ACE types; lists already passed on are unaffected,
            ' and the function returns False.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchEntriesForPrincipalPermissions")
        End Try

    End Function

End Class
