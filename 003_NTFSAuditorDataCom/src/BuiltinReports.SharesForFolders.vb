' Writes the NTFS permissions of folders under a list of shares into report tables.
' GetSharesPermissionsForFolders loops over the shares. For each share,
' GetListedSubFolderPermissions finds the domain controller and credentials when membership is
' included, writes the share root, and then walks subfolders, either recursively through
' TraverseDirectory or through a depth-limited list. For each folder,
' ReadAndWriteSubFolderSecurity writes either one row marking it the same as its parent, or a
' properties row followed by per-entry rows from ProcessUserAndGroupsFromAceList, which uses
' GetApplyTo for the scope text. These methods share class fields: the table names,
' strReportRootFolder, strShareFolder, AssignedDomainName, the domain credentials,
' AssignedServerName and blnCollectionCancelled. The table names must be set before any folder is
' written.
Imports System.IO
Imports System.Text
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Windows.Forms
Imports NTFSAuditorCommon
Imports NTFSAuditorConnect

Partial Public Class BuiltinReports

    ''' <summary>
    ''' When this is Nothing, TraverseDirectory skips the text check, and only
    ''' blnCollectionCancelled already being set can stop the walk.
    ''' </summary>
    Private txtCancelSignal As TextBox

    Private be As Object()
    ''' <summary>
    ''' Set by GetListedSubFolderPermissions to the result of ConnectToComputer, or to True without
    ''' connecting when rights or stored credentials already exist. It is left unchanged when
    ''' membership is off or the run is not interactive.
    ''' </summary>
    Private blnWmiConnected As Boolean

#If False Then ' _BACK copy of SearchAllItemsForAdvancedPermissions; left out: BC30451 'ProcessAdvancedDetails' is not declared
    ''' <summary>
    ''' For one SID, reads the permission strings stored under the SID plus an allow or deny suffix,
    ''' matches them with SearchForEqualityPermissions, and passes the matches to
    ''' ProcessAdvancedDetails. The plain key is reported with YES and the NI key with NO. Nothing
    ''' is returned explicitly, so the Boolean result stays False.
    ''' </summary>
    Public Function SearchAllItemsForAdvancedPermissions_BACK(ByRef HoldingAdvancePerms As Generic.Dictionary(Of String, String), _
                                                        ByVal Username As String, _
                                                        ByVal strFolderPath As String, _
                                                        ByVal strCurrentSID As String, _
                                                        ByVal InheritanceType As String, _
                                                        ByVal strShareName As String, _
                                                        ByVal strShareFolderName As String, _
                                                        ByVal strServerName As String, _
                                                        ByVal ObjectType As String _
                                                        ) As Boolean
        Dim HoldingAdvancePermissions As New List(Of String)
        Dim MemberItems As New List(Of String)
        Try

            Dim strPermissions As String = String.Empty


            Select Case InheritanceType
                Case ALLOW_ONLY
                    ' ContainsKey guards TryGetValue, and an empty stored string is skipped, so a
                    ' key holding no text produces no rows.
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & ALLOW) Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & ALLOW, strPermissions)

                        If Not String.IsNullOrEmpty(strPermissions) Then
                            SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, strPermissions, HoldingAdvancePermissions, MemberItems)
                            ProcessAdvancedDetails(Username, strShareName, strShareFolderName, strFolderPath, strServerName, _
                                                    HoldingAdvancePermissions, MemberItems, strCurrentSID, ALLOW_ONLY, YES, ObjectType)
                        End If
                    End If
                    ' Both lists and strPermissions are reset before the NI key is read, so the
                    ' second call sees only its own matches.
                    HoldingAdvancePermissions.Clear()
                    MemberItems.Clear()
                    strPermissions = String.Empty
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & "$AllowNI") Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & "$AllowNI", strPermissions)

                        If Not String.IsNullOrEmpty(strPermissions) Then
                            SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, strPermissions, HoldingAdvancePermissions, MemberItems)
                            ProcessAdvancedDetails(Username, strShareName, strShareFolderName, strFolderPath, strServerName, _
                                                    HoldingAdvancePermissions, MemberItems, strCurrentSID, ALLOW_ONLY, NO, ObjectType)
                        End If

                    End If
                Case DENY_ONLY
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & DENY) Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & DENY, strPermissions)

                        If Not String.IsNullOrEmpty(strPermissions) Then
                            SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, strPermissions, HoldingAdvancePermissions, MemberItems)
                            ProcessAdvancedDetails(Username, strShareName, strShareFolderName, strFolderPath, strServerName, _
                                                    HoldingAdvancePermissions, MemberItems, strCurrentSID, DENY_ONLY, YES, ObjectType)
                        End If
                    End If
                    HoldingAdvancePermissions.Clear()
                    MemberItems.Clear()
                    strPermissions = String.Empty
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & "$DenyNI") Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & "$DenyNI", strPermissions)
                        If Not String.IsNullOrEmpty(strPermissions) Then
                            SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, strPermissions, HoldingAdvancePermissions, MemberItems)
                            ProcessAdvancedDetails(Username, strShareName, strShareFolderName, strFolderPath, strServerName, _
                                                    HoldingAdvancePermissions, MemberItems, strCurrentSID, DENY_ONLY, NO, ObjectType)
                        End If
                    End If


            End Select
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAlItemsForAdvancedPermissions")
        End Try
    End Function
#End If

#Region "Methods to Identify Basic Pemissions not Used by Advanced Permissions"

    ''' <summary>
    ''' Builds the list of entries in HoldingPermisisonsFromACE that are absent from
    ''' SelectedBasicPermissions, each kept once in order of first appearance. For example, {Read,
    ''' Write, Read, Delete} against {Write} gives {Read, Delete}.
    ''' </summary>
    Public Sub GetExtraBasicPermissions(ByVal HoldingPermisisonsFromACE As List(Of String), _
                                       ByVal SelectedBasicPermissions As List(Of String), _
                                       ByRef BasicExtraPermissions As List(Of String) _
                                       )
        Dim UnusedBasicPermissons As New List(Of String)
        Try

            Dim perm As String

            For Each perm In HoldingPermisisonsFromACE
                If Not SelectedBasicPermissions.Contains(perm) Then
                    If Not UnusedBasicPermissons.Contains(perm) Then
                        UnusedBasicPermissons.Add(perm)
                    End If
                End If


            Next
            ' The result is assigned only after the loop, so on an exception the caller's list
            ' stays as it was passed.
            BasicExtraPermissions = UnusedBasicPermissons
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetExtraBasicPermissions")
        End Try

    End Sub

    ''' <summary>
    ''' Turns an entry's inheritance flags (0 none, 1 container, 2 object, 3 both) and propagation
    ''' flags (0 none, 1 NoPropagateInherit, 2 InheritOnly, 3 both) into the scope text shown in the
    ''' report.
    ''' </summary>
    Public Function GetApplyTo(ByVal iFlag As Short, ByVal PFlag As Short, ByVal path As String)
        Dim strApplyTo As String = String.Empty

        ' Select Case True takes the first Case whose expression is True. For example, iFlag 3
        ' with PFlag 2 matches the fifth Case and gives Subfolders and files only.
        Select Case True
            Case iFlag = 0 And PFlag = 0
                ' Only the no-inheritance case looks at the target itself: a path that exists as a
                ' directory is reported as a folder, and anything else as a file.
                If NetworkHost.DirectoryExists(path) Then
                    strApplyTo = "This folder only"
                Else
                    strApplyTo = "This file only"
                End If
            ' PFlag 0 and 1 read the same, and so do 2 and 3. Any pair not listed, such as iFlag 0
            ' with PFlag 2, returns an empty string.
            Case (iFlag = 3 And PFlag = 0), (iFlag = 3 And PFlag = 1)
                strApplyTo = "This folder, subfolders and files"
            Case (iFlag = 1 And PFlag = 0), (iFlag = 1 And PFlag = 1)
                strApplyTo = "This folder and subfolders"
            Case (iFlag = 2 And PFlag = 0), (iFlag = 2 And PFlag = 1)
                strApplyTo = "This folder and files"
            Case (iFlag = 3 And PFlag = 2), (iFlag = 3 And PFlag = 3)
                strApplyTo = "Subfolders and files only"
            Case (iFlag = 1 And PFlag = 2), (iFlag = 1 And PFlag = 3)
                strApplyTo = "Subfolders only"
            Case (iFlag = 2 And PFlag = 2), (iFlag = 2 And PFlag = 3)
                strApplyTo = "Files only"
        End Select

        Return strApplyTo

    End Function
#End Region

#Region "Methods to Document Shares and Permissions on Folders "

    ''' <summary>
    ''' Entry point for the folder-permissions report. It sets the table names and then hands each
    ''' share, with its traversal choice, depth and domain, to GetListedSubFolderPermissions.
    ''' </summary>
    Public Sub GetSharesPermissionsForFolders(ByVal varShareFoldersList As Object(), _
                                         ByVal varEnumShareFolderslevel As Object(), _
                                         ByVal varSubFolderlevelList As Object(), _
                                         ByVal strTableName1 As String, _
                                         ByVal strTableName2 As String, _
                                         ByVal blnHideIdenticalPermissons As Boolean, _
                                         ByVal varShareDomainList() As Object)

        Dim strServerName As String = String.Empty
        Try
            Cursor.Current = Cursors.Arrow
            Dim intIndex As Integer
            ' strSecurityTableName names the table that InsertDataIntoTable2 writes to for every folder of every
            ' share in this run.
            strMainTableName = strTableName1
            strSecurityTableName = strTableName2


            ' The input arrays are parallel by index. blnCollectionCancelled is checked before each share, so a
            ' stop request halts the remaining shares.
            For intIndex = 0 To varShareFoldersList.GetUpperBound(0) - 1
                If Not blnCollectionCancelled Then
                    ' The server part of the share's UNC path is used for the domain controller
                    ' lookup and for owner lookups on every folder of this share.
                    strServerName = GetServerNameFromUNCPath(varShareFoldersList(intIndex))
                    ' varEnumShareFolderslevel decides whether a zero level recurses through the
                    ' whole tree. varSubFolderlevelList is converted to Long as the depth, and a
                    ' non-numeric entry raises an error that Catch logs, which ends the whole run.
                    GetListedSubFolderPermissions(strServerName, varShareFoldersList(intIndex), varEnumShareFolderslevel(intIndex), CLng(varSubFolderlevelList(intIndex)), blnHideIdenticalPermissons, CStr(varShareDomainList(intIndex)))
                Else
                    Exit For
                End If
            Next

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetSharePermissionsForFolders")
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Handles one share. It records the share root in shared fields, finds the domain controller
    ''' and credentials when membership is included, writes the root's security, and then writes its
    ''' subfolders in either recursive or depth-limited mode.
    ''' </summary>
    Private Sub GetListedSubFolderPermissions(ByVal strServerName As String, _
                                            ByVal strRootFolderPath As String, _
                                            ByVal blnTraverseTree As Boolean, _
                                            ByVal lngLevel As Long, _
                                            ByVal lbhidesamperm As Boolean, _
                                            ByVal StrDomainName As String)
        Dim strSubFolders As New List(Of String)


        Dim blnUsingStoredCredentials As Boolean = False
        Dim blnSameDomain As Boolean = False
        Dim objcmobj As Object
        Dim lngErr As Boolean
        Dim strReturnStatus As Object
        Dim Objected As ConMGRConnectionStatus
        Dim objConnect As Object = Nothing
        Dim objConnect2 As Object = Nothing
        Dim objConnectInfo As Object = Nothing
        Try

            ' strReportRootFolder keeps the current share's root path. TraverseDirectory passes it to
            ' StructureForFolderPermissions for every subfolder.
            strReportRootFolder = strRootFolderPath
            strShareFolder = strRootFolderPath

            ' blnSameDomain is True only when a previous share already set a domain and the new
            ' one matches it, ignoring case. For example, CORP followed by corp counts as the same
            ' domain.
            If Not String.IsNullOrEmpty(Me.AssignedDomainName) Then
                If String.Equals(StrDomainName, AssignedDomainName, StringComparison.InvariantCultureIgnoreCase) Then
                    blnSameDomain = True
                End If
            End If
            AssignedDomainName = StrDomainName
            ' strDomainUserName and strDomainPassword are cleared for every share, so values filled for a previous
            ' domain are never reused for this one.
            strDomainUserName = String.Empty
            strDomainPassword = String.Empty

            ' The domain controller lookup runs only when membership is included, the share has a
            ' domain, and that domain differs from the previous share's. Otherwise
            ' AssignedDomainController keeps whatever an earlier share set.
            If IncludeMembership = False OrElse String.IsNullOrEmpty(StrDomainName) OrElse blnSameDomain Then
                GoTo DoTraversalWithoutAdditionalInfo
            Else
                ' The helper is created by late binding through its COM ProgID, so its members are
                ' resolved at run time.
                Dim oTrustee As Object = CreateObject("NTFSSecurityAuditorRPT.ARKStandardReports")
                oTrustee.WndHandle = 0
                oTrustee.ErrorLogFileName = Me.CurrentPath("NTFSSecurityAuditorErrorLog.Log")
                oTrustee.DBFileName = Me.CurrentPath("Reports")

                ' checking login credentials
                AssignedDomainName = StrDomainName
                strDomainUserName = String.Empty
                strDomainPassword = String.Empty
                oTrustee.GetDCName(StrDomainName, strServerName, AssignedDomainController)
                oTrustee = Nothing
                ' Every pair of backslashes is removed and whitespace is trimmed, so \\DC1 becomes
                ' DC1 before it is used as the computer for ConnectToComputer.
                AssignedDomainController = AssignedDomainController.Replace("\\", "").Trim

                ' An empty controller is only logged; the folder walk still runs.
                If AssignedDomainController = "" Then
                    WriteToLog(0, "Unable to find domain controller.The reported information may be incorrect", _
                               "Built-in Reports", "FindSubFolderPermissions")
                End If

            End If
DoTraversalWithoutAdditionalInfo:

            ' Credentials are gathered only when membership is included. Interactive runs may look
            ' up and connect, while other runs only record the rights check.
            If IncludeMembership Then
                Objected = ConMGRConnectionStatus.ConMGRConnectionStatusNotConnected

                blnUsingStoredCredentials = True
                If IsInteractive = "Y" Then

                    ' checking connection
                    If Not String.IsNullOrEmpty(AssignedDomainName) Then

                        ' Stored values for the domain, if any, are loaded into strDomainUserName and strDomainPassword.
                        ADConnectionManager.GetUserNamePasswordForDomain(AssignedDomainName, strDomainUserName, strDomainPassword)
                    End If
                    ' The connection manager is asked only when the process lacks rights and no
                    ' stored user name and password were found. And evaluates every operand, so
                    ' HasRights is called each time this line runs.
                    If Not HasRights() And String.IsNullOrEmpty(strDomainUserName) And String.IsNullOrEmpty(strDomainPassword) Then
                        strReturnStatus = objConnMgr.GetConnectionStatus(AssignedDomainName)

                        objcmobj = Nothing


                        If objConnMgr.GetConnectionObject(AssignedDomainName, objcmobj) = True Then

                            Me.strDomainUserName = objcmobj.GetInfo(ConMGRProperty.ConMGRPropertyUserName)
                            Me.strDomainPassword = objcmobj.GetInfo(ConMGRProperty.ConMGRPropertyPassword)

                            objcmobj = Nothing
                        End If

                        ' No connection is attempted if the login was cancelled. strDomainUserName and strDomainPassword
                        ' then keep whatever GetConnectionObject gave them.
                        If Not strReturnStatus = ConMGRProperty.ConMGRPropertyLoginCanceled Then


                            ' Connects to the root\cimv2 WMI namespace on the domain controller
                            ' found above, using the credentials gathered so far.
                            blnWmiConnected = ConnectToComputer(objConnMgr, AssignedDomainName, AssignedDomainController, "root\cimv2", strDomainUserName, strDomainPassword, objConnect2, blnUsingStoredCredentials, MainWindowHandle, Objected, lngErr, objConnectInfo)

                            ' When ConnectToComputer sets lngErr, strDomainUserName and strDomainPassword are read again
                            ' from the connection object held for the domain.
                            If lngErr Then

                                If objConnMgr.GetConnectionObject(AssignedDomainName, objConnect) Then

                                    Me.strDomainUserName = objConnect.GetInfo(ConMGRProperty.ConMGRPropertyUserName)
                                    Me.strDomainPassword = objConnect.GetInfo(ConMGRProperty.ConMGRPropertyPassword)

                                    objConnect = Nothing
                                End If
                            End If


                        End If
                    Else
                        ' Rights or stored values already exist, so blnWmiConnected is set without
                        ' connecting.
                        blnWmiConnected = True

                    End If

                Else
                    ' Outside interactive mode no credentials are gathered; only the result of the
                    ' rights check is kept in blnHasRights.
                    blnHasRights = HasRights()


                End If



            End If
            ' The root is written first in every mode. The depth-limited branch below skips the
            ' root when it reappears in its list, so it is not written twice.
            SetReportsRichTextInfo(strReportRootFolder, strReportRootFolder, "")
            ReadAndWriteSubFolderSecurity(strServerName, strReportRootFolder, lbhidesamperm, StrDomainName)
            ' Level 0 uses the recursive walk, where blnTraverseTree chooses between all
            ' descendants and only the root's direct children. Any other level fills strSubFolders
            ' through TraverseSubFolders and writes each listed path.
            If lngLevel = 0 Then
                TraverseDirectory(blnTraverseTree, strReportRootFolder, strServerName, lbhidesamperm)
            Else
                Call TraverseSubFolders(strRootFolderPath, lngLevel, strSubFolders)
                Dim path As String

                For Each path In strSubFolders
                    SetReportsRichTextInfo(strReportRootFolder, System.IO.Path.GetFileName(path), "")
                    ' String.Equals here is ordinal and case-sensitive, so the root is skipped
                    ' only when the listed path matches strReportRootFolder exactly.
                    If Not String.Equals(path, strReportRootFolder) Then
                        ReadAndWriteSubFolderSecurity(strServerName, path, lbhidesamperm, StrDomainName)
                    End If
                Next path
            End If


        Catch ex As Exception
            ' Error 5 is logged with a fixed access-denied text. Any error ends this share only,
            ' and GetSharesPermissionsForFolders goes on with the next one.
            If Err.Number = 5 Then
                WriteToLog(Err.Number, "Acess is denied", "Built-in Reports", "GetListedSubFolderPermissions")
            Else
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetListedSubFolderPermissions")
            End If
            Exit Sub
        Finally

        End Try


    End Sub

    ''' <summary>
    ''' Writes one folder. A folder whose entries IsEqualACE reports as matching becomes a single
    ''' same-as-parent row or is left out. Any other folder gets a properties row in MainTable and
    ''' one or more rows per access rule in the security table.
    ''' </summary>
    Private Sub ReadAndWriteSubFolderSecurity(ByVal StrServerName As String, _
                                             ByVal path As String, _
                                             ByVal lbhidesamperm As Boolean, _
                                             ByVal StrDoaincontroller As String)
        Dim dinfo As DirectorySecurity = Nothing
        Dim dacls As AuthorizationRuleCollection = Nothing

        Dim strShareName As String = String.Empty
        Dim strShareFolder As String = String.Empty
        Dim strFolderName As String = String.Empty
        Dim strAccntType As String
        Dim strPermissionDetails As String = String.Empty
        Dim strInheritance As String = String.Empty
        Dim strAccessMask As String = String.Empty
        Dim strAppliesTo As String = String.Empty
        strAccntType = String.Empty
        Dim strOwnerName As String = String.Empty


        Try

            dinfo = NetworkHost.GetDirectorySecurity(path)
            ' Both explicit and inherited rules are read, with identities given as SIDs rather
            ' than account names.
            dacls = dinfo.GetAccessRules(True, True, GetType(SecurityIdentifier))

            Call GetOwnerName(dinfo, StrServerName, strOwnerName)
            ' Me.strShareFolder is the share root set by GetListedSubFolderPermissions. The local
            ' strShareFolder becomes its last path segment and is the share value written to both
            ' tables.
            strShareFolder = GetShareFolderNameFromUNCPath(Me.strShareFolder)
            strShareFolder = System.IO.Path.GetFileName(strShareFolder)

            ' strFolderName ends up as the last segment of path in both branches.
            If String.Equals(strShareFolder, path) Then
                strShareName = strShareFolder
                strFolderName = GetShareFolderNameFromUNCPath(path)
                strFolderName = System.IO.Path.GetFileName(strFolderName)


            Else
                strShareName = GetShareFolderNameFromUNCPath(path)

                strShareName = System.IO.Path.GetDirectoryName(strShareName).Replace("/", "\")
                strShareName = "\\" & strShareName

                strFolderName = GetShareFolderNameFromUNCPath(path)
                strFolderName = System.IO.Path.GetFileName(strFolderName)
            End If


            ' IsEqualACE decides between the full write of every entry and the short
            ' same-as-parent form.
            If Not IsEqualACE(path) Then

                ' Per-rule rows are written only when the folder-properties row was stored.
                If StoreBasicFolderProperties(MainTable, StrServerName, strShareFolder, strFolderName, path, strOwnerName, "", "") Then
                    ProcessUserAndGroupsFromAceList(strShareFolder, strFolderName, path, StrServerName, strOwnerName)
                End If
            Else
                ' With lbhidesamperm set, a matching folder is left out of both tables. Otherwise
                ' one row marked SAME_AS_PARENT, with inheritance YES, stands in for its entries.
                If Not lbhidesamperm Then
                    strAppliesTo = SAME_AS_PARENT
                    strPermissionDetails = SAME_AS_PARENT
                    strInheritance = YES
                    StoreBasicFolderProperties(MainTable, StrServerName, strShareFolder, strFolderName, path, strOwnerName, "", strPermissionDetails)
                    StoreBasicFolderSecurity(strSecurityTableName, StrServerName, strShareFolder, strFolderName, path, _
                                           strPermissionDetails, strAppliesTo, strInheritance, strAccessMask, strAccntType, "", "", "")

                End If

            End If
        Catch ex As Exception
            ' Any error skips this folder only; TraverseDirectory and the list loop go on with the
            ' next path.
            If Err.Number = 5 Then
                WriteToLog(Err.Number, "Access is denied", "Built-in Reports", "GetFolderObjectPermissions")
            Else
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetFolderObjectPermissions")
            End If
            Exit Sub
        Finally
            dinfo = Nothing
            dacls = Nothing


            strShareName = Nothing
            strFolderName = Nothing
            strAppliesTo = Nothing
            strAccessMask = Nothing
            strInheritance = Nothing
            strPermissionDetails = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Depth-first walk that writes each subdirectory before descending into it. When
    ''' blnEnumSubFolder is False it writes only the direct children of targetDirectory.
    ''' </summary>
    Public Sub TraverseDirectory(ByVal blnEnumSubFolder As Boolean, ByVal targetDirectory As String, _
                                 ByVal StrServerName As String, ByVal lbhidesamperm As Boolean)
        ' On Error Resume Next lets the walk continue past a failing folder. If GetDirectories
        ' fails, fileEntries stays Nothing and this directory is skipped.
        On Error Resume Next
        Dim fileName As String

        Dim fileEntries As String() = NetworkHost.GetDirectories(targetDirectory)
        ' Any non-empty text in txtCancelSignal sets blnCollectionCancelled. This ends this walk and the share loop in
        ' GetSharesPermissionsForFolders. It is checked once per directory, before its children.
        If Not txtCancelSignal Is Nothing Then
            If Not String.IsNullOrEmpty(txtCancelSignal.Text.Trim) Then
                blnCollectionCancelled = True
                Exit Sub
            End If
        End If
        If Not fileEntries Is Nothing Then
            ' Process the list of subdirectories found in the directory.
            For Each fileName In fileEntries
                If Not String.IsNullOrEmpty(fileName) Then
                    ' The flag is rechecked for every entry, so a cancel raised deeper in the
                    ' recursion also stops the remaining siblings at each level above.
                    If Not blnCollectionCancelled Then
                        SetReportsRichTextInfo(strReportRootFolder, Path.GetFileName(fileName), String.Empty)
                        ReadAndWriteSubFolderSecurity(StrServerName, fileName, lbhidesamperm, Me.AssignedDomainName)
                        If blnEnumSubFolder Then
                            ' Recurse into subdirectories of this directory.
                            TraverseDirectory(blnEnumSubFolder, fileName, StrServerName, lbhidesamperm)
                        End If
                    Else
                        Exit For
                    End If

                End If
                ' Errors raised while handling an entry are logged and cleared here, so the next
                ' entry starts with Err at 0.
                If Err.Number Then
                    WriteToLog(Err.Number, Err.Description, "Built-in Reports", "TraverseDirectory")
                    Err.Clear()
                End If
            Next fileName
        End If
    End Sub



    ''' <summary>
    ''' Writes the security rows for one folder, one access rule at a time. For each rule it
    ''' resolves the account, works out the rights text, scope, inheritance and allow/deny values,
    ''' and, when membership is included, the account's members.
    ''' </summary>
    Private Sub ProcessUserAndGroupsFromAceList(ByRef strShareFolder As String, _
                                               ByRef strFolderName As String, _
                                                ByRef path As String, _
                                               ByRef StrServerName As String, _
                                               ByRef strOwnerName As String)
        Dim strFullName As String = String.Empty
        Dim strUserOnlyName As String = String.Empty
        Dim strServerOnly As String = String.Empty
        Dim strAdvancedList As String = String.Empty
        Dim strAccssRights As String = String.Empty
        Dim strAccessMask As String = String.Empty
        Dim blnAdvancePermissions As Boolean = False
        Dim strAppliesTo As String = String.Empty
        Dim strShare As String = String.Empty
        Dim strInheritance As String = String.Empty
        Dim strAllowDeny As String = String.Empty
        Dim strCnt As String = String.Empty
        Dim dacls As AuthorizationRuleCollection = Nothing
        Dim accountObjectType As ObjectType
        Dim AceWithMembershipInfo As New StringBuilder
        Dim HoldingMemberInfo As New List(Of String)
        Dim aclToRule As FileSystemAccessRule
        Dim objAcl As DirectorySecurity = Nothing
        Try
            strServerOnly = GetServerNameFromUNCPath(path)
            ' AssignedServerName is shared state: the membership lookup and the rows below use the
            ' server taken from this folder's path.
            AssignedServerName = strServerOnly
            objAcl = NetworkHost.GetDirectorySecurity(path)
            dacls = objAcl.GetAccessRules(True, True, GetType(SecurityIdentifier))

            ' strShare is the last segment of the share root and is written as the share column
            ' for every rule.
            strShare = GetShareFolderNameFromUNCPath(Me.strShareFolder)
            strShare = System.IO.Path.GetFileName(strShare)
            For Each aclToRule In dacls
                ' TranslateAccountSid fills strUserOnlyName with the account name and strFullName
                ' with the account type text tested below.
                TranslateAccountSid(aclToRule.IdentityReference, strServerOnly, strUserOnlyName, strFullName)
                ' blnAdvancePermissions is reset before each call so a previous rule's result does
                ' not carry over. InterpretAccessMaskBasicRights sets it and fills strAdvancedList
                ' with #-separated entries.
                blnAdvancePermissions = False
                strAccssRights = InterpretAccessMaskBasicRights(aclToRule.FileSystemRights, blnAdvancePermissions, strAdvancedList)

                ' The flag enums are passed as numbers. For example, ContainerInherit plus
                ' ObjectInherit (3) with no propagation flags (0) gives This folder, subfolders
                ' and files.
                strAppliesTo = GetApplyTo(aclToRule.InheritanceFlags, aclToRule.PropagationFlags, path)
                If aclToRule.IsInherited Then
                    strInheritance = YES
                Else
                    strInheritance = NO
                End If
                If aclToRule.AccessControlType = AccessControlType.Allow Then
                    strAllowDeny = ALLOW_ONLY
                Else
                    strAllowDeny = DENY_ONLY
                End If

                ' Alias and Group accounts are both reported and looked up as groups.
                If strFullName = "Alias" Or strFullName = "Group" Then
                    strCnt = "Group"
                    accountObjectType = ObjectType.Group
                ElseIf strFullName = "User" Then
                    strCnt = "User"
                    accountObjectType = ObjectType.User
                ElseIf strFullName = "Well Known Sid" Then
                    strCnt = "Well Known Sid"
                End If

                ' Unresolved accounts are not looked up. Membership text is cleared for each
                ' rule so members from one account do not join another's.
                AceWithMembershipInfo.Length = 0
                If IncludeMembership And Not strUserOnlyName = UNKNOWN_ACCOUNT Then
                    HoldingMemberInfo.Clear()

                    ' GetMemberShipInformation returns a new list, and each entry becomes one line
                    ' of the membership text stored with every row of this rule.
                    HoldingMemberInfo = GetMemberShipInformation(accountObjectType, strUserOnlyName, AssignedServerName)
                    Dim strAccntTypeEntry As String
                    For Each strAccntTypeEntry In HoldingMemberInfo
                        If Not String.IsNullOrEmpty(AceWithMembershipInfo.ToString) Then
                            AceWithMembershipInfo.Append(strAccntTypeEntry).Append(vbNewLine)
                        Else
                            AceWithMembershipInfo.Append(strAccntTypeEntry).Append(vbNewLine)
                        End If

                    Next strAccntTypeEntry
                End If
                ' A rule with only basic rights gives one row. A rule with advanced rights gives
                ' one row per non-empty item of strAdvancedList; for example, A#B# gives rows for
                ' A and B, and the trailing empty item is skipped.
                If Not blnAdvancePermissions Then

                    StoreBasicFolderSecurity(strSecurityTableName, AssignedServerName, strShare, strFolderName, path, strUserOnlyName, _
                            strAccssRights, strInheritance, strAppliesTo, strCnt, strAllowDeny, aclToRule.IdentityReference.ToString, AceWithMembershipInfo.ToString)
                Else
                    If blnAdvancePermissions Then
                        Dim pArray As String()
                        Dim Item As String
                        pArray = Split(strAdvancedList, "#")

                        For Each Item In pArray
                            If Not String.IsNullOrEmpty(Item) Then
                                StoreBasicFolderSecurity(strSecurityTableName, AssignedServerName, strShare, strFolderName, path, strUserOnlyName, _
                                    Item, strInheritance, strAppliesTo, strCnt, strAllowDeny, aclToRule.IdentityReference.ToString, AceWithMembershipInfo.ToString)
                            End If
                        Next

                    End If
                End If
            Next aclToRule
        Catch ex As Exception
            ' An exception in any rule ends the loop, so later rules of this folder get no rows.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "ProcessUserAndGroupsFromAceList")

        Finally

            objAcl = Nothing
            dacls = Nothing
            strFullName = Nothing
            strUserOnlyName = Nothing
            strServerOnly = Nothing
            strAdvancedList = Nothing
            strAccssRights = Nothing
            strAccessMask = Nothing


        End Try

    End Sub

#End Region

End Class
