Imports System.IO

' The collection steps of the share folder and file reports (214/224, 215/225) that the other halves
' call: one share after the other, the share folder first, then its subfolders or files; and the
' effective-permission steps between reading a folder's access rules and storing its rows.
Partial Public Class BuiltinReports

    ''' <summary>
    ''' Collects one share of a folder report: the share folder, then every subfolder (blnEnumSubFolders)
    ''' or the subfolders down to lSubFolderLevel levels.
    ''' </summary>
    Private Sub GetShareFolderPermissions_Withexe(ByVal strServerName As String, ByVal strSharePath As String, ByVal blnEnumSubFolders As Boolean, _
                                                  ByVal lSubFolderLevel As Long, ByVal blnHideIdenticalPermissions As Boolean, ByVal strDomainName As String)
        Dim lstSubFolders As New List(Of String)
        Try
            BeginShare(strSharePath, strDomainName)
            SetReportsRichTextInfo(strShareFolder, strShareFolder, "")
            GetFolderObjectEffectivePermission(strServerName, strShareFolder, blnHideIdenticalPermissions)
            If lSubFolderLevel = 0 Then
                ProcessDirectory(blnEnumSubFolders, strShareFolder, strServerName, blnHideIdenticalPermissions)
            Else
                TraverseSubFolders(strShareFolder, lSubFolderLevel, lstSubFolders)
                For Each strSubFolder As String In lstSubFolders
                    If fCancelled Then Exit For
                    If Not String.Equals(strShareFolder, strSubFolder) Then
                        SetReportsRichTextInfo(strShareFolder, Path.GetFileName(strSubFolder), "")
                        GetFolderObjectEffectivePermission(strServerName, strSubFolder, blnHideIdenticalPermissions)
                    End If
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, BUILTIN_REPORTS, "GetShareFolderPermissions_Withexe")
        End Try
    End Sub

    ''' <summary>
    ''' Collects one share of a file report: the share folder, then the files of it and of its
    ''' subfolders (all of them with blnEnumSubFolders), or of the subfolders down to lSubFolderLevel.
    ''' </summary>
    Private Sub GetShareFilePermissions_Withexe(ByVal strServerName As String, ByVal strSharePath As String, ByVal blnEnumSubFolders As Boolean, _
                                                ByVal lSubFolderLevel As Long, ByVal blnHideIdenticalPermissions As Boolean, ByVal strDomainName As String)
        Dim lstSubFolders As New List(Of String)
        Try
            BeginShare(strSharePath, strDomainName)
            SetReportsRichTextInfo(strShareFolder, strShareFolder, "")
            GetFileObjectEffectivePermission(strServerName, strShareFolder, blnHideIdenticalPermissions)
            If lSubFolderLevel = 0 Then
                ProcessDirectoryWithFile(strShareFolder, strServerName, blnHideIdenticalPermissions, blnEnumSubFolders)
            Else
                TraverseSubFolders(strShareFolder, lSubFolderLevel, lstSubFolders)
                For Each strSubFolder As String In lstSubFolders
                    If fCancelled Then Exit For
                    For Each strFile As String In NetworkHost.GetFiles(strSubFolder)
                        SetReportsRichTextInfo(strSubFolder, Path.GetFileName(strFile), "")
                        GetFileObjectEffectivePermission(strServerName, strFile, blnHideIdenticalPermissions)
                    Next
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, BUILTIN_REPORTS, "GetShareFilePermissions_Withexe")
        End Try
    End Sub

    ''' <summary>
    ''' The share now collected, under the names the collecting halves read it by (share root, security
    ''' table, progress boxes, accounts of a specific-accounts report).
    ''' </summary>
    Private Sub BeginShare(ByVal strSharePath As String, ByVal strDomainName As String)
        strShareFolder = strSharePath
        strReportRootFolder = strSharePath
        strShareFolderPath = strSharePath
        strSecurityTableName = strFolderSecTableName
        AssignedDomainName = strDomainName
        interactiveMode = IsInteractive
        ' Not interactive (the schedule runner): the domain's stored credentials and the current user's rights, as GetSubFoldersAndfiles takes them.
        If IsInteractive <> "Y" Then
            ADConnectionManager.GetUserNamePasswordForDomain(strDomainName, strDomainUserName, strDomainPassword)
            blnHasRights = HasRights()
        End If
        rtReportCurrentFolderName = PermissionReportFolderTexboxORG
        rtReportSubFolderName = PermissionReportFolderProcessingTexboxORG
        tbReportCurrentFolderName = PermissionReportFolderTexboxORG_PowerExport
        tbReportSubFolderName = PermissionReportFolderProcessingTexboxORG_PowerExport
        strReportDate = Now.ToString("dd MMM, yyyy hh:mm:ss tt")
        dctSelectedAccounts = GetSelectedAccounts()
        dctDictionaryAccounts = dctSelectedAccounts
    End Sub

    ''' <summary>The advanced rights each basic permission of the security dialog stands for.</summary>
    Private Function strSetBasicPermissions() As Dictionary(Of String, List(Of String))
        Dim dictBasic As New Dictionary(Of String, List(Of String))
        Dim strRead As String = "List Folder / Read Data#Read Attributes#Read Extended Attributes#Read Permissions"
        Dim strWrite As String = "Create Files / Write Data#Create Folders / Append Data#Write Attributes#Write Extended Attributes"
        Dim strExecute As String = "Traverse Folder / Execute File#" & strRead

        dictBasic.Add("Full Control", GetSeperatedBasicPermissions(strExecute & "#" & strWrite & "#Delete Subfolders and Files#Delete#Change Permissions#Take Ownership"))
        dictBasic.Add("Modify", GetSeperatedBasicPermissions(strExecute & "#" & strWrite & "#Delete"))
        dictBasic.Add("Read & Execute", GetSeperatedBasicPermissions(strExecute))
        dictBasic.Add("List Folder Contents", GetSeperatedBasicPermissions(strExecute))
        dictBasic.Add(READ, GetSeperatedBasicPermissions(strRead))
        dictBasic.Add(WRITE, GetSeperatedBasicPermissions(strWrite))
        Return dictBasic
    End Function

    ''' <summary>
    ''' A member gets the rights of a group it belongs to: the group's inherited and explicit allow and
    ''' deny rights are added to the member's rights of the same kind.
    ''' </summary>
    Private Sub MergeGroupPermissionsIntoUser(ByVal strGroupSid As String, ByVal strUserSid As String, _
                                              ByRef dictGroupPermissions As Dictionary(Of String, String), ByRef dictUserPermissions As Dictionary(Of String, String))
        Dim strRights As String = String.Empty
        For Each strKind As String In New String() {ALLOW, DENY, "$AllowNI", "$DenyNI"}
            If dictGroupPermissions.TryGetValue(strGroupSid & strKind, strRights) AndAlso Not String.IsNullOrEmpty(strRights) Then
                If dictUserPermissions.ContainsKey(strUserSid & strKind) Then
                    dictUserPermissions(strUserSid & strKind) = dictUserPermissions(strUserSid & strKind) & strRights
                Else
                    dictUserPermissions.Add(strUserSid & strKind, strRights)
                End If
            End If
        Next
    End Sub

    ''' <summary>Stores the effective rights of each group (or well-known account) of the list as assigned to it.</summary>
    Private Sub StoreGroupEffectivePermissions(ByVal dictPermissions As Dictionary(Of String, String), ByRef dictGroups As Dictionary(Of String, String), _
                                               ByRef strShareName As String, ByRef strFolderName As String, ByRef strFolderPath As String)
        For Each strGroupSid As String In dictGroups.Keys
            StoreEffectivePermissionForUser(dictPermissions, strGroupSid, strShareName, strFolderName, strFolderPath, "Explicitly assigned")
        Next
    End Sub

    ''' <summary>
    ''' Effective rights of an item of a file report: each user gets the rights of the groups and
    ''' well-known accounts it belongs to, then users, groups and well-known accounts are stored.
    ''' </summary>
    Private Sub FillUserDictionaryAndModifySidDictionary_FOLDERFILE(ByRef dictUserList As Dictionary(Of String, String), ByRef dictUserAccessList As Dictionary(Of String, String), _
                                                                    ByRef dictGroupList As Dictionary(Of String, String), ByRef dictGroupAccessList As Dictionary(Of String, String), _
                                                                    ByRef dictWellKnownSidList As Dictionary(Of String, String), ByRef dictWellKnownSidAccessList As Dictionary(Of String, String), _
                                                                    ByRef pServerName As String, ByRef pResourceType As String, ByRef pFolderPath As String)
        Dim strMembership As String
        Dim strSource As String
        Try
            For Each strUserSid As String In dictUserList.Keys
                strSource = String.Empty
                For Each strGroupSid As String In dictGroupList.Keys
                    strMembership = String.Empty
                    If CheckNestedGroupMemberShip(strUserSid, strGroupSid, strMembership) Then
                        strSource &= "Inherited from: " & strMembership & vbNewLine
                        MergeGroupPermissionsIntoUser(strGroupSid, strUserSid, dictGroupAccessList, dictUserAccessList)
                    End If
                Next
                For Each strWellKnownSid As String In dictWellKnownSidList.Keys
                    If strWellKnownSid = "S-1-1-0" Or (strWellKnownSid = "S-1-5-11" And Not IsGuestAccount(strUserSid)) Then
                        MergeGroupPermissionsIntoUser(strWellKnownSid, strUserSid, dictWellKnownSidAccessList, dictUserAccessList)
                    End If
                Next
                StoreEffectivePermissionForUser_File(dictUserAccessList, strUserSid, pServerName, pResourceType, pFolderPath, strSource & "Explicitly assigned")
            Next
            StoreEffectivePermission_File(dictGroupAccessList, dictGroupList, pServerName, pResourceType, pFolderPath)
            StoreEffectivePermission_File(dictWellKnownSidAccessList, dictWellKnownSidList, pServerName, pResourceType, pFolderPath)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, BUILTIN_REPORTS, "FillUserDictionaryAndModifySidDictionary_FOLDERFILE")
        End Try
    End Sub

End Class
