' Builds the folder audit report for shared folders and, separately, sorts a principal's stored
' basic permissions into allow and deny lists. SearchSharedFolderAuditPermissions walks parallel
' arrays of share settings. It clears cached server values whenever the server changes, then hands
' each share to SearchSubFolderAuditPermissions. That routine records the share root in shared
' fields, reports the root folder through CheckFolderAuditPermissionsForReport, and then reports
' its subfolders either through ProcessDirectoryForAudit or through the list that
' TraverseSubFolders returns. CheckFolderAuditPermissionsForReport reads a folder's audit and
' owner sections and writes either a full row or a SAME_AS_PARENT row. The permission function
' reads SID-keyed entries from ExistingBasicPermDict and passes its lists on to the advanced and
' full-control searches.
Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Windows.Forms
Imports NTFSAuditorCommon

Partial Public Class BuiltinReports
#Region "Variables"
    ''' <summary>
    ''' Cleared together with the assigned server, domain and domain controller values each time the
    ''' share loop reaches a share on a different server, so nothing from the previous server
    ''' carries over.
    ''' </summary>
    Private _searchAceDomainName As String
    ''' <summary>
    ''' Cleared at the same points as _searchAceDomainName when the share loop moves to a different
    ''' server.
    ''' </summary>
    Private m_strDomainControllerName As String
    ''' <summary>
    ''' Read by the share loop in SearchSharedFolderAuditPermissions; when it is True that loop
    ''' exits before searching any share.
    ''' </summary>
    Private m_SearchDomainController As Boolean
    ''' <summary>
    ''' Holds the folder a SearchSubFolderAuditPermissions call started from; the subfolder loop
    ''' compares against it so the start folder is not reported twice.
    ''' </summary>
    Private m_strStartFolderPath As String
    Private m_strShareName As String
    Private m_strParentFolderPath As String
    Private Dictionary_user_perm_dicts As Dictionary(Of String, List(Of String))
#End Region
    ''With permisions seleted search for matching permissions of these users and their corresponding groups
    Public Function SearchAllItemsForPrincipalPermissions_backupon20_6_2010(ByRef ExistingBasicPermDict As Dictionary(Of String, String),
                                               ByRef ExistingAdvancedPermsDict As Dictionary(Of String, String), _
                                               ByVal Acetypes As List(Of String), _
                                               ByVal SearchObjectSID As String, _
                                               ByVal strUserName As String, _
                                               ByVal strFolderpath As String, _
                                               ByVal strShareName As String, _
                                               ByVal strShareFolderName As String, _
                                               ByVal strServerName As String, _
                                               ByVal objectType As String) As Boolean

        Dim retStr As String = String.Empty
        ' Receives the raw stored value for the current key; it is reset to empty before each
        ' lookup so that an entry read earlier is not split again under a later key.
        Dim strBasicPermItem As String
        Dim retBasicPermList As List(Of String)
        Dim retBasicPermListAllow As List(Of String)
        Dim retBasicPermListDeny As List(Of String)
        Dim retBasicPermListFinalAllow As List(Of String)
        Dim retBasicPermListWriteOnlyAllow As List(Of String)
        Dim retBasicPermListWriteOnlyFinalAllow As List(Of String)
        Dim retBasicPermListFinalDeny As List(Of String)
        Dim retBasicPermListWriteOnlyDeny As List(Of String)
        Dim retBasicPermListWriteOnlyFinalDeny As List(Of String)

        ' The Allow list is filled from the SID & ALLOW entry and the FinalAllow list from the SID
        ' & "$AllowNI" entry. Deny and FinalDeny do the same for the DENY and "$DenyNI" entries.
        ' Each WriteOnly list takes the half of a READ_AND_WRITE entry that BasicPermissions
        ' lacks. All nine lists are created once, outside the ACE-type loop, so repeated ACE types
        ' add to the same lists.
        retBasicPermList = New List(Of String)
        retBasicPermListAllow = New List(Of String)
        retBasicPermListFinalAllow = New List(Of String)
        retBasicPermListWriteOnlyAllow = New List(Of String)
        retBasicPermListWriteOnlyFinalAllow = New List(Of String)
        retBasicPermListDeny = New List(Of String)
        retBasicPermListFinalDeny = New List(Of String)
        retBasicPermListWriteOnlyDeny = New List(Of String)
        retBasicPermListWriteOnlyFinalDeny = New List(Of String)

        ' Any exception ends the loop over Acetypes and is only logged, so the ACE types after the
        ' failing one are not searched.
        Try
            'check whether this permission is allowed or denied for the principal
            For Each itemAcetype As String In Acetypes

                strBasicPermItem = String.Empty
                ' An empty or Nothing SID skips every ACE type, so no list is filled and neither
                ' the advanced search nor the full-control search is called.
                If Not String.IsNullOrEmpty(SearchObjectSID) Then

                    ' Only ALLOW_ONLY and DENY_ONLY are handled; any other string in Acetypes
                    ' passes through the loop without effect.
                    Select Case itemAcetype
                        Case Is = ALLOW_ONLY


                            ' Keys in ExistingBasicPermDict are the SID with a suffix appended.
                            ' The value is a combined permission string that
                            ' GetSeperatedBasicPermissions splits into separate permission names.
                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID & ALLOW) Then
                                ExistingBasicPermDict.TryGetValue(SearchObjectSID & ALLOW, strBasicPermItem)

                                ' An entry that exists but holds an empty string adds nothing to
                                ' the allow lists.
                                If Not String.IsNullOrEmpty(strBasicPermItem) Then
                                    retBasicPermList = New List(Of String)
                                    retBasicPermList = GetSeperatedBasicPermissions(strBasicPermItem)

                                    ' The split parts are used only when IsBasicPermission accepts
                                    ' the list; otherwise this entry contributes nothing here.
                                    If IsBasicPermission(retBasicPermList) Then
                                        'check whether allowed permission is readwrite
                                        For Each BasicPermission As String In retBasicPermList
                                            ' The test is on the whole stored string, not on the
                                            ' current part, so it gives the same answer on every
                                            ' pass of this loop. For a READ_AND_WRITE entry, READ
                                            ' and WRITE are placed by which of them
                                            ' BasicPermissions holds, and the Contains checks stop
                                            ' the repeated passes from adding duplicates.
                                            If Not (strBasicPermItem = READ_AND_WRITE) Then
                                                ' For any other entry, a part is kept only if
                                                ' BasicPermissions lists it; parts it does not list
                                                ' are dropped without notice.
                                                If BasicPermissions.Contains(BasicPermission) Then
                                                    ' The Contains check keeps each permission once,
                                                    ' even when a part repeats or an earlier entry
                                                    ' already added it.
                                                    If Not retBasicPermListAllow.Contains(BasicPermission) Then
                                                        retBasicPermListAllow.Add(BasicPermission)
                                                    End If
                                                Else

                                                End If
                                            Else
                                                ' When BasicPermissions holds both halves, both go
                                                ' into the allow list. When it holds neither, a
                                                ' READ_AND_WRITE entry adds nothing at all.
                                                If BasicPermissions.Contains(READ) And BasicPermissions.Contains(WRITE) Then
                                                    If Not retBasicPermListAllow.Contains(READ) Then
                                                        retBasicPermListAllow.Add(READ)
                                                    End If
                                                    If Not retBasicPermListAllow.Contains(WRITE) Then
                                                        retBasicPermListAllow.Add(WRITE)
                                                    End If
                                                ElseIf BasicPermissions.Contains(READ) Then
                                                    ' Example: BasicPermissions holds READ but not
                                                    ' WRITE. READ then goes to retBasicPermListAllow and
                                                    ' WRITE to retBasicPermListWriteOnlyAllow, so the
                                                    ' two halves reach the advanced search in different
                                                    ' lists.
                                                    If Not retBasicPermListWriteOnlyAllow.Contains(WRITE) Then
                                                        retBasicPermListWriteOnlyAllow.Add(WRITE)
                                                    End If
                                                    If Not retBasicPermListAllow.Contains(READ) Then
                                                        retBasicPermListAllow.Add(READ)
                                                    End If
                                                ElseIf BasicPermissions.Contains(WRITE) Then
                                                    ' The mirror case: with only WRITE held, WRITE goes
                                                    ' to the allow list and READ goes to the write-only
                                                    ' allow list.
                                                    If Not retBasicPermListWriteOnlyAllow.Contains(READ) Then
                                                        retBasicPermListWriteOnlyAllow.Add(READ)
                                                    End If
                                                    If Not retBasicPermListAllow.Contains(WRITE) Then
                                                        retBasicPermListAllow.Add(WRITE)
                                                    End If
                                                End If
                                            End If
                                        Next
                                    End If
                                End If
                            End If

                            ' The "$AllowNI" entry goes through exactly the same rules as the
                            ' ALLOW entry, but it fills retBasicPermListFinalAllow and
                            ' retBasicPermListWriteOnlyFinalAllow instead.
                            strBasicPermItem = String.Empty
                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID & "$AllowNI") Then
                                ExistingBasicPermDict.TryGetValue(SearchObjectSID & "$AllowNI", strBasicPermItem)

                                If Not String.IsNullOrEmpty(strBasicPermItem) Then
                                    retBasicPermList = New List(Of String)
                                    retBasicPermList = GetSeperatedBasicPermissions(strBasicPermItem)

                                    If IsBasicPermission(retBasicPermList) Then
                                        'check whether allowed permission is readwrite
                                        For Each BasicPermission As String In retBasicPermList
                                            If Not (strBasicPermItem = READ_AND_WRITE) Then
                                                If BasicPermissions.Contains(BasicPermission) Then
                                                    If Not retBasicPermListFinalAllow.Contains(BasicPermission) Then
                                                        retBasicPermListFinalAllow.Add(BasicPermission)
                                                    End If
                                                End If
                                            Else
                                                ' The same split of READ and WRITE by
                                                ' BasicPermissions as for the ALLOW entry, applied
                                                ' here to the Final lists.
                                                If BasicPermissions.Contains(READ) And BasicPermissions.Contains(WRITE) Then
                                                    If Not retBasicPermListFinalAllow.Contains(READ) Then
                                                        retBasicPermListFinalAllow.Add(READ)
                                                    End If
                                                    If Not retBasicPermListFinalAllow.Contains(WRITE) Then
                                                        retBasicPermListFinalAllow.Add(WRITE)
                                                    End If
                                                ElseIf BasicPermissions.Contains(READ) Then
                                                    If Not retBasicPermListWriteOnlyFinalAllow.Contains(WRITE) Then
                                                        retBasicPermListWriteOnlyFinalAllow.Add(WRITE)
                                                    End If
                                                    If Not retBasicPermListFinalAllow.Contains(READ) Then
                                                        retBasicPermListFinalAllow.Add(READ)
                                                    End If
                                                ElseIf BasicPermissions.Contains(WRITE) Then
                                                    If Not retBasicPermListWriteOnlyFinalAllow.Contains(READ) Then
                                                        retBasicPermListWriteOnlyFinalAllow.Add(READ)
                                                    End If
                                                    If Not retBasicPermListFinalAllow.Contains(WRITE) Then
                                                        retBasicPermListFinalAllow.Add(WRITE)
                                                    End If
                                                End If
                                            End If
                                        Next
                                    End If

                                End If
                            End If
                            'ExistingAdvancedPermsDict already contains advanced permission settings
                            SearchAllItemsForAdvancedPermissions(retBasicPermListAllow, retBasicPermListFinalAllow, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, ALLOW_ONLY, strShareName, strShareFolderName, strServerName, objectType, retBasicPermListWriteOnlyAllow, retBasicPermListWriteOnlyFinalAllow)
                            'check explictly for full control because this permission case is weired
                            SearchAllItemsForFullControlPermissions(ExistingBasicPermDict, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, ALLOW_ONLY, strShareName, strShareFolderName, strServerName, objectType)

                        ' The deny branch mirrors the allow branch. The DENY and "$DenyNI" entries
                        ' feed the Deny and FinalDeny lists and their write-only counterparts, and
                        ' the same two searches then run with DENY_ONLY.
                        Case Is = DENY_ONLY
                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID & BuiltinReports.DENY) Then
                                ExistingBasicPermDict.TryGetValue(SearchObjectSID & DENY, strBasicPermItem)

                                retBasicPermList = New List(Of String)
                                ' The split result replaces the list just created, so
                                ' retBasicPermList only ever holds the parts of the current entry.
                                retBasicPermList = GetSeperatedBasicPermissions(strBasicPermItem)

                                If IsBasicPermission(retBasicPermList) Then
                                    'check whether denied permission is readwrite
                                    For Each BasicPermission As String In retBasicPermList
                                        ' Same rule as the allow side: a READ_AND_WRITE entry is
                                        ' placed by BasicPermissions, and any other entry keeps
                                        ' only the parts BasicPermissions lists.
                                        If Not (strBasicPermItem = READ_AND_WRITE) Then
                                            If BasicPermissions.Contains(BasicPermission) Then
                                                If Not retBasicPermListDeny.Contains(BasicPermission) Then
                                                    retBasicPermListDeny.Add(BasicPermission)
                                                End If
                                            End If
                                        Else
                                            If BasicPermissions.Contains(READ) And BasicPermissions.Contains(WRITE) Then
                                                If Not retBasicPermListDeny.Contains(READ) Then
                                                    retBasicPermListDeny.Add(READ)
                                                End If
                                                If Not retBasicPermListDeny.Contains(WRITE) Then
                                                    retBasicPermListDeny.Add(WRITE)
                                                End If
                                            ElseIf BasicPermissions.Contains(READ) Then
                                                If Not retBasicPermListWriteOnlyDeny.Contains(WRITE) Then
                                                    retBasicPermListWriteOnlyDeny.Add(WRITE)
                                                End If
                                                If Not retBasicPermListDeny.Contains(READ) Then
                                                    retBasicPermListDeny.Add(READ)
                                                End If
                                            ElseIf BasicPermissions.Contains(WRITE) Then
                                                If Not retBasicPermListWriteOnlyDeny.Contains(READ) Then
                                                    retBasicPermListWriteOnlyDeny.Add(READ)
                                                End If
                                                If Not retBasicPermListDeny.Contains(WRITE) Then
                                                    retBasicPermListDeny.Add(WRITE)
                                                End If
                                            End If

                                        End If
                                    Next
                                End If
                            End If
                            ' Reset before the "$DenyNI" lookup so that this key is judged only on
                            ' its own stored value.
                            strBasicPermItem = String.Empty
                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID & "$DenyNI") Then
                                ExistingBasicPermDict.TryGetValue(SearchObjectSID & "$DenyNI", strBasicPermItem)
                                If Not String.IsNullOrEmpty(strBasicPermItem) Then
                                    retBasicPermList = New List(Of String)
                                    retBasicPermList = GetSeperatedBasicPermissions(strBasicPermItem)

                                    If IsBasicPermission(retBasicPermList) Then
                                        'check whether denied permission is readwrite
                                        For Each BasicPermission As String In retBasicPermList
                                            If Not (strBasicPermItem = READ_AND_WRITE) Then
                                                If BasicPermissions.Contains(BasicPermission) Then
                                                    If Not retBasicPermListFinalDeny.Contains(BasicPermission) Then
                                                        retBasicPermListFinalDeny.Add(BasicPermission)
                                                    End If
                                                End If
                                            Else
                                                ' Both halves held means both are denied outright;
                                                ' exactly one held sends the other half to
                                                ' retBasicPermListWriteOnlyFinalDeny.
                                                If BasicPermissions.Contains(READ) And BasicPermissions.Contains(WRITE) Then
                                                    If Not retBasicPermListFinalDeny.Contains(READ) Then
                                                        retBasicPermListFinalDeny.Add(READ)
                                                    End If
                                                    If Not retBasicPermListFinalDeny.Contains(WRITE) Then
                                                        retBasicPermListFinalDeny.Add(WRITE)
                                                    End If
                                                ElseIf BasicPermissions.Contains(READ) Then
                                                    If Not retBasicPermListWriteOnlyFinalDeny.Contains(WRITE) Then
                                                        retBasicPermListWriteOnlyFinalDeny.Add(WRITE)
                                                    End If
                                                    If Not retBasicPermListFinalDeny.Contains(READ) Then
                                                        retBasicPermListFinalDeny.Add(READ)
                                                    End If
                                                ElseIf BasicPermissions.Contains(WRITE) Then
                                                    If Not retBasicPermListWriteOnlyFinalDeny.Contains(READ) Then
                                                        retBasicPermListWriteOnlyFinalDeny.Add(READ)
                                                    End If
                                                    If Not retBasicPermListFinalDeny.Contains(WRITE) Then
                                                        retBasicPermListFinalDeny.Add(WRITE)
                                                    End If
                                                End If
                                            End If
                                        Next
                                    End If
                                End If
                            End If

                            ' The argument order matches the allow call: main list, final list,
                            ' advanced dictionary, identity and location values, the ACE type,
                            ' then the two write-only lists.
                            SearchAllItemsForAdvancedPermissions(retBasicPermListDeny, retBasicPermListFinalDeny, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, DENY_ONLY, strShareName, strShareFolderName, strServerName, objectType, retBasicPermListWriteOnlyDeny, retBasicPermListWriteOnlyFinalDeny)
                            ' Full control is searched separately, directly against both
                            ' dictionaries, rather than through the lists built above.
                            SearchAllItemsForFullControlPermissions(ExistingBasicPermDict, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, DENY_ONLY, strShareName, strShareFolderName, strServerName, objectType)
                    End Select
                End If
            Next
        Catch ex As Exception
            ' Failures are logged under the name SearchAllItemsForPrincipalPermissions, so log
            ' searches must use that name.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAllItemsForPrincipalPermissions")
        End Try

    End Function
    ''' <summary>
    ''' The four Object arrays are parallel. Element i of each gives the share path, the
    ''' subfolder-enumeration flag, the depth limit and the domain name for the same share, so the
    ''' arrays must be at least as long as the share list.
    ''' </summary>
    Public Sub SearchSharedFolderAuditPermissions(ByVal varShareFoldersList() As Object, _
                                                ByVal varEnumShareFolderslevel() As Object, _
                                                ByVal varSubFolderlevelList() As Object, _
                                                ByVal strTableName1 As String, _
                                                ByVal strTableName2 As String, _
                                                ByVal blnHideIdenticalPermissons As Boolean, _
                                                ByVal varShareDomainList() As Object)
        ' Holds the server of the current share; it is compared with AssignedServerName to detect
        ' a change of server between consecutive shares.
        Dim strCurrentServerName As String = String.Empty

        Try

            ' The Windows Forms cursor is set to the normal arrow for the whole search.
            Cursor.Current = Cursors.Arrow

            ' Both table names are stored in class-level fields before the loop, so every share
            ' and folder processed below works with the same pair.
            strMainTableName = strTableName1
            strSecurityTableName = strTableName2
            Dim i As Integer = 0
            For i = 0 To varShareFoldersList.GetUpperBound(0) - 1

                ' When m_SearchDomainController is True, the loop leaves on its first pass and no
                ' share in the list is searched here.
                If Not m_SearchDomainController Then

                    ' The server name comes from the share's UNC path; the Object element is
                    ' converted to String implicitly.
                    strCurrentServerName = GetServerNameFromUNCPath(varShareFoldersList(i))

                    ' String.Compare without options is case-sensitive, so server names that
                    ' differ only in case count as a change of server and clear the cached values.
                    If Not String.Compare(strCurrentServerName, AssignedServerName) = 0 Then

                        'the server has changed, reset the variables that store information about that server
                        AssignedDomainController = String.Empty
                        ' AssignedServerName is cleared along with the other cached values rather
                        ' than set to the new server name.
                        AssignedServerName = String.Empty
                        AssignedDomainName = String.Empty
                        _searchAceDomainName = String.Empty
                        m_strDomainControllerName = String.Empty

                    End If

                    ' The accounts to search are fetched again for every share before any of that
                    ' share's folders are written.
                    dctSelectedAccounts = GetAccountsToSearch(ReportName)
                    ' Element i of each parallel array is passed for the current share; the Object
                    ' values are converted implicitly to String, Boolean and Long.
                    SearchSubFolderAuditPermissions(strCurrentServerName, varShareFoldersList(i), varEnumShareFolderslevel(i), varSubFolderlevelList(i), blnHideIdenticalPermissons, varShareDomainList(i))
                Else
                    Exit For
                End If

            Next
        Catch ex As Exception
            ' Logged under the name SearchShareFoldersAuditPermissions, which differs from this
            ' method's name.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchShareFoldersAuditPermissions")
        End Try
    End Sub
    ''' <summary>
    ''' Reports one share: first the start folder itself, then its subfolders. A level of 0 leaves
    ''' subfolders to ProcessDirectoryForAudit; any other level uses the list from
    ''' TraverseSubFolders.
    ''' </summary>
    Public Sub SearchSubFolderAuditPermissions(ByVal strServerName As String, _
                                             ByVal strFolderPath As String, _
                                             ByVal bEnumSubFolder As Boolean, _
                                             ByVal lSubFolderLevel As Long, _
                                             ByVal bhidesameperm As Boolean, _
                                             ByVal DomainName As String)

        Dim strCurrentSubFolder As String
        Dim retlist As New List(Of String)
        Dim blnprocessNoMoreSiblings As Boolean = False
        Dim Usersobj As Object = Nothing
        Dim groupDict As Object = Nothing
        Dim _userDict1 As Object = Nothing
        Dim strShareFolderName As String = String.Empty
        Try

            ' These three fields all receive the same start path. strShareFolder must be set
            ' before CheckFolderAuditPermissionsForReport runs, because that method compares each
            ' folder path with it to decide whether the folder is the share root.
            m_strStartFolderPath = strFolderPath
            strShareFolder = strFolderPath
            ' The row writers tell the share root from its subfolders by strReportRootFolder, as in the other searches.
            strReportRootFolder = strFolderPath

            ' Updates the progress text before any folder is read, so the start folder shows while
            ' its security is fetched.
            SetReportsRichTextInfo(strFolderPath, m_strStartFolderPath, "")

            'the first thing we do is process the file permissions of the folder object 
            'in strItemPath, no matter what its file system object is
            CheckFolderAuditPermissionsForReport(strServerName, m_strStartFolderPath, bhidesameperm)

            ' A level of 0 passes the caller's enumerate flag to ProcessDirectoryForAudit. Any
            ' other level first collects folder paths into retlist and reports them one by one in
            ' list order.
            If lSubFolderLevel = 0 Then
                ProcessDirectoryForAudit(bEnumSubFolder, m_strStartFolderPath, strServerName, bhidesameperm)
            Else
                'at this point bEnumSubFolder will be true, so we enumerate all folders recursively from 
                'strLevelOneFolderPath (the starting folder for this call to ProcessDirectory) to level lSubFolderLevel
                TraverseSubFolders(strFolderPath, lSubFolderLevel, retlist)
                ' retlist is filled only by TraverseSubFolders; if it comes back empty, only the
                ' start folder has been reported.
                For Each strCurrentSubFolder In retlist

                    ' The progress text shows only the last path segment, e.g. "\\srv\data\hr"
                    ' appears as "hr".
                    SetReportsRichTextInfo(m_strStartFolderPath, System.IO.Path.GetFileName(strCurrentSubFolder), "")

                    ' The start folder was already reported above, so it is skipped if
                    ' TraverseSubFolders returned it. The comparison ignores case, so "\\srv\Data"
                    ' and "\\SRV\data" count as the same folder.
                    If Not String.Equals(strCurrentSubFolder, m_strStartFolderPath, StringComparison.InvariantCultureIgnoreCase) Then
                        CheckFolderAuditPermissionsForReport(strServerName, strCurrentSubFolder, bhidesameperm)
                    End If
                Next
            End If
        Catch ex As Exception
            ' Error number 5 is logged with a fixed access-denied message in place of the error's
            ' own description; every other error keeps its description.
            If Err.Number = 5 Then
                WriteToLog(Err.Number, "Acess is denied", "Built-in Reports", "SearchSubFolderAuditPermissions")
            Else
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchSubFolderAuditPermissions")
            End If

        End Try
    End Sub


#Region "Folder Permissions "
    ''' <summary>
    ''' Reads one folder's audit and owner security and derives the share name and folder name for
    ''' its row. It then writes either a full row plus the separated permissions or, when
    ''' IsEqualACEForAudit reports the folder's audit entries as matching, a single SAME_AS_PARENT
    ''' row unless bhidesameperm is set.
    ''' </summary>
    Private Sub CheckFolderAuditPermissionsForReport(ByVal strServerName As String, _
                                              ByVal strFolderpath As String, ByVal bhidesameperm As Boolean)

        Dim objSecurity As DirectorySecurity = Nothing
        Dim AP As AuthorizationRuleCollection = Nothing
        Dim strParentFolderName As String = String.Empty
        Dim strShareName As String = String.Empty
        Dim strShareFolderName As String = String.Empty
        Dim strIdentity As String = String.Empty
        Dim strACLFlags As String = String.Empty
        Dim strAccessType As String = String.Empty
        Dim ChildFolderObjectType As String = String.Empty
        Dim strOwnerName As String = String.Empty
        Dim fSec As FileSecurity = Nothing

        Try

            ' Only the Audit and Owner sections are requested. Reading audit rules from Windows
            ' normally needs the security privilege, and an access failure ends in the Catch below
            ' with no row written for this folder.
            objSecurity = NetworkHost.GetDirectorySecurity(strFolderpath, AccessControlSections.Audit Or AccessControlSections.Owner)
            ' True, True asks for both explicit and inherited audit rules, with each identity
            ' given as a SecurityIdentifier rather than an account name.
            AP = objSecurity.GetAuditRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))
            GetOwnerName(objSecurity, strServerName, strOwnerName)
            ' The share name comes from strShareFolder, the share root, not from the current
            ' folder, so every row written under one share carries the same share name.
            strShareName = GetShareFolderNameFromUNCPath(strShareFolder)
            strShareName = System.IO.Path.GetFileName(strShareName)
            ' String.Equals here is ordinal and case-sensitive. For the share root the folder is
            ' its own parent; for a subfolder the parent is the directory part of the
            ' share-relative path, with forward slashes turned into backslashes and "\\" prefixed.
            If String.Equals(strShareFolder, strFolderpath) Then
                strParentFolderName = strShareFolder
                strShareFolderName = GetShareFolderNameFromUNCPath(strFolderpath)
                strShareFolderName = System.IO.Path.GetFileName(strShareFolderName)
            Else
                strParentFolderName = GetShareFolderNameFromUNCPath(strFolderpath)
                strParentFolderName = System.IO.Path.GetDirectoryName(strParentFolderName).Replace("/", "\")
                strParentFolderName = "\\" & strParentFolderName
                strShareFolderName = GetShareFolderNameFromUNCPath(strFolderpath)
                strShareFolderName = System.IO.Path.GetFileName(strShareFolderName)
            End If

            ' A folder whose audit entries differ gets its main row first. The permissions are
            ' separated and stored only when SaveSearchTodb reports success, so a failed save
            ' writes no permission rows.
            If IsEqualACEForAudit(strFolderpath) = False Then
                If SaveSearchTodb(MainTable, strServerName, strShareName, strShareFolderName, strFolderpath, strOwnerName, "", "") = True Then
                    SeperateBasicandSpecialPermFromAceListForFolder(strShareName, strShareFolderName, strFolderpath, strServerName, strOwnerName)
                End If
            Else
                ' With bhidesameperm False, a matching folder still gets a row, with
                ' SAME_AS_PARENT as both identity and object type and the ACL flag set to YES.
                ' With it True, the folder is left out of the report entirely.
                If bhidesameperm = False Then
                    ChildFolderObjectType = SAME_AS_PARENT
                    strIdentity = SAME_AS_PARENT
                    strACLFlags = YES
                    ' SAME_AS_PARENT is passed as the last SaveSearchTodb argument, whereas a
                    ' differing folder passes an empty string there.
                    SaveSearchTodb(MainTable, strServerName, strShareName, strShareFolderName, strFolderpath, strOwnerName, "", strIdentity)
                    StoreSearchBasicPermission(strIdentity, strShareName, strShareFolderName, strFolderpath, strServerName, ChildFolderObjectType, "", "", strACLFlags, TYPE_FOLDER)

                End If

            End If
        Catch ex As Exception
            ' Errors are logged under the name GetFolderListedAuditPermissions, so log searches
            ' for this method must use that name.
            If Err.Number = 5 Then
                WriteToLog(Err.Number, "Access is denied", "Built-in Reports", "GetFolderListedAuditPermissions")
            Else
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetFolderListedAuditPermissions")
            End If
        Finally

            ' The locals are set to Nothing whether the folder succeeded or failed; this has no
            ' effect on callers, because none of them is shared.
            objSecurity = Nothing
            AP = Nothing
            strParentFolderName = Nothing
            strShareFolderName = Nothing
            ChildFolderObjectType = Nothing
            strAccessType = Nothing
            strACLFlags = Nothing
            strIdentity = Nothing

        End Try

    End Sub
#End Region

End Class
