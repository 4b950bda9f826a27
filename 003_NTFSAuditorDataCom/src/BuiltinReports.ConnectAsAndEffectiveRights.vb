Imports System.IO
Imports System.DirectoryServices
Imports System.Security.Principal
Imports System.Security.AccessControl
Imports NTFSAuditorCommon


Partial Public Class BuiltinReports


#Region "Classwide Variable Declaration"

    Private strErrorDatabase As String
    Private strSecurityTableName As String

    'Default Parameters 

#End Region

#Region "Private Functions"

    ' Summary:
    '     Translates account SID (ex. S-1-5-18) to account name.
    '
    ' Parameters:
    '   AccountSid: SID in String format, can be retrieved from FileSystemAccessRule,
    '   SystemName: Specified the system to do a lookup on. Typically is either NULL
    ' Returns:
    '     Account name for that SID, in Tname
    Private Function TranslateAccountSidwithouttype(ByVal AccountSid As String, ByVal SystemName As String, ByRef Tname As String) As Boolean
        ' This buffer receives the binary SID from GetBinaryForm. At 101 bytes it exceeds the
        ' 68-byte maximum a SecurityIdentifier can hold.
        Dim sidBytes(100) As Byte
        Dim lenName As Integer
        Dim retval As Long, lRetVal As Long
        Dim targName As String = ""
        Dim tDomainName As String
        Dim tUsername As String
        retval = 0
        lRetVal = 0
        tDomainName = String.Empty
        tUsername = String.Empty
        Dim blnRetVal As Boolean
        Dim lpCBUsername As Integer = 0
        lenName = 0

        ' Get the bytes for this SID
        Try
            Dim sidObject As SecurityIdentifier
            sidObject = New SecurityIdentifier(AccountSid)
            ' Tname is cleared only after the SID string parses. An invalid SID throws first and
            ' leaves the caller's value unchanged.
            Tname = ""
            sidObject.GetBinaryForm(sidBytes, 0)
            ' This first call passes zero-length buffers so that LookupAccountSid reports the
            ' required name and domain lengths in lpCBUsername and lenName. Its failure result is
            ' expected and ignored.
            lRetVal = LookupAccountSid _
            (SystemName, sidBytes, tUsername, lpCBUsername, tDomainName, lenName, retval)

            ' The buffers are sized one past the reported lengths to leave room for the
            ' terminator. The second call then writes the actual lengths back, and the Substring
            ' calls below use them.
            tUsername = StrDup(lpCBUsername + 1, " ")
            tDomainName = StrDup(lenName + 1, " ")
            lRetVal = LookupAccountSid _
            (SystemName, sidBytes, tUsername, lpCBUsername, tDomainName, lenName, retval)

            ' An empty domain produces a leading backslash, e.g. an empty domain with name
            ' "Everyone" gives "\Everyone", which is reduced below to "Everyone".
            targName = tDomainName.Substring(0, lenName) + "\" + tUsername.Substring(0, lpCBUsername)
            If targName.StartsWith("\") Then
                ' Replace removes every backslash in the name, not only the leading one.
                targName = Trim(targName.Replace("\", ""))
            End If
            ' When both lengths stay zero, targName starts as "\" and is emptied above, so
            ' UNKNOWN_ACCOUNT is reported.
            If String.IsNullOrEmpty(targName) Then
                Tname = UNKNOWN_ACCOUNT
            Else
                Tname = targName
            End If

        Catch ex As System.Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "TranslateAccountSidwithouttype")
            targName = ""

        End Try
    End Function

    ' Call : AddSplittedEntries(acc, tmparray)
    ' Purpose:  Separates the account entries and adds them to the collection for further use.
    ' Input  : (1) The string that is to be splitted.and (2) The collection to which the list of members are to be added.
    ' Output : Splitteed list of names added to the sent collection.
    ' PreCond: The process has to be initiated after the call. The input strings have to be valid.
    ' PostCond: None.
    Private Sub AddSplittedEntries(ByVal Input As String, ByRef objColl As List(Of String))
        Try
            ' Split keeps empty segments. "a##b" adds "a", "" and "b", and an empty input adds a
            ' single empty string.
            Dim tarr As String() = Split(Input, "#")
            For Each str As String In tarr
                ' Entries already in objColl, from this call or earlier, are skipped. The
                ' comparison is case-sensitive.
                If (Not objColl.Contains(str)) Then
                    objColl.Add(str)
                End If

            Next

        Catch ex As System.Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "AddSplittedEntries")
        End Try
    End Sub

    ' Call :  GetGroupPathInDomainController(Group, strGroupPath).
    ' Purpose: Returns the Path the group object in domain controller.
    ' Input  : (1)  Group for which the path is to be identified .(2)  Out parameter that returns the path found.
    ' Output : The path of the group as string in the parameter supplied.
    ' PreCond: Process to be initiated after the call. String to be passed as input.
    Private Sub GetGroupPathInDomainController(ByVal strGroup As String, ByRef strGroupPath As String)
        Dim strLDAP As String = "LDAP://"
        Dim objDomainEntry As DirectoryEntry
        Dim objSearch As DirectorySearcher
        Dim objResults As SearchResult
        Dim strDname As String = String.Empty
        Dim strAccname As String = String.Empty
        Try
            strAccname = strGroup

            ' For example, "BUILTIN\Administrators" becomes "\Administrators". The remaining
            ' backslash is removed further down, before the search.
            If (strAccname.Contains("BUILTIN")) Then
                strAccname = Trim(strAccname.Replace("BUILTIN", ""))
            End If

            ' When blnHasRights is True, the bind uses the process's own identity. Otherwise it uses the
            ' credentials stored by ShowConnectAsDialog.
            If (blnHasRights) Then
                objDomainEntry = New DirectoryEntry(strLDAP & AssignedDomainController)
            Else
                objDomainEntry = New DirectoryEntry(strLDAP & AssignedDomainController, strDomainUserName, strDomainPassword)
            End If

            With objDomainEntry

                .RefreshCache(New String() {"msds-principalname", "primarygrouptoken"})
                ' If the attribute has several values, the last one wins. An empty result falls
                ' back to AssignedDomainName.
                For Each DNP As Object In objDomainEntry.Properties("msds-principalname")
                    strDname = DNP.ToString()
                Next

                If strDname = "" Then
                    strDname = AssignedDomainName
                    If (IsFormattedPathForLDAP(strAccname, strDname)) Then
                        strAccname = RemoveFirstOccurence(strAccname, strDname, "")
                    End If
                Else
                    If (IsFormattedPathForLDAP(strAccname, strDname)) Then
                        strAccname = RemoveFirstOccurence(strAccname, strDname, "")
                    End If

                End If
                ' Strips any remaining separators so that only the bare account name goes into the
                ' filter.
                strAccname = Trim(strAccname.Replace("\", ""))
                strAccname = Trim(strAccname.Replace("/", ""))
            End With
            ' The backslash is escaped first because the later escapes insert backslashes of their
            ' own. In the other order "*" would end up as "\5c2a". For example, "a*b" becomes
            ' "a\2ab" and "x(y)" becomes "x\28y\29".
            objSearch = New DirectorySearcher(objDomainEntry, "( & (objectclass=group)" + "(samaccountname=" + strAccname.Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29") + "))")
            ' The path of the last match is kept. With no match, strGroupPath is left as passed
            ' in.
            Using colResults As SearchResultCollection = objSearch.FindAll()
                For Each objResults In colResults
                    strGroupPath = objResults.Path

                Next
            End Using
        Catch ex As System.Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetGroupPathInDomainController")

        Finally
            If objSearch IsNot Nothing Then objSearch.Dispose()
            If objDomainEntry IsNot Nothing Then objDomainEntry.Dispose()
            objDomainEntry = Nothing
            objSearch = Nothing
        End Try


    End Sub

    ' Call :  GetUserPathInDomainController(Group, strGroupPath).
    ' Purpose: Returns the Path the user object in domain controller.
    ' Input  : (1)  Group for which the path is to be identified .(2)  Out parameter that returns the path found.
    ' Output : The path of the user as string in the parameter supplied.
    ' PreCond: Process to be initiated after the call. String to be passed as input.
    Private Sub GetUserPathInDomainController(ByVal strUser As String, ByRef strUserPath As String)
        Dim strLDAP As String = "LDAP://"
        Dim objDomainEntry As DirectoryEntry
        Dim objSearch As DirectorySearcher
        Dim objResults As SearchResult
        Dim strDname As String = String.Empty
        Dim strAccname As String = String.Empty

        Try
            strAccname = strUser

            If (blnHasRights) Then
                objDomainEntry = New DirectoryEntry(strLDAP & AssignedDomainController)
            Else
                objDomainEntry = New DirectoryEntry(strLDAP & AssignedDomainController, strDomainUserName, strDomainPassword)
            End If

            With objDomainEntry

                .RefreshCache(New String() {"msds-principalname"})
                ' If several values are returned, the last one wins. An empty result falls back to
                ' AssignedDomainName.
                For Each DNP As Object In objDomainEntry.Properties("msds-principalname")
                    strDname = DNP.ToString()
                Next


                If strDname = "" Then
                    strDname = AssignedDomainName
                    If (IsFormattedPathForLDAP(strAccname, strDname)) Then
                        strAccname = RemoveFirstOccurence(strAccname, strDname, "")
                    End If
                    ' Separators are stripped in both branches so that only the bare account name
                    ' goes into the filter.
                    strAccname = Trim(strAccname.Replace("\", ""))
                    strAccname = Trim(strAccname.Replace("/", ""))
                Else
                    If (IsFormattedPathForLDAP(strAccname, strDname)) Then
                        strAccname = RemoveFirstOccurence(strAccname, strDname, "")
                    End If
                    strAccname = Trim(strAccname.Replace("\", ""))
                    strAccname = Trim(strAccname.Replace("/", ""))
                End If
            End With
            ' The same escaping as the group search, with the backslash handled first, so "a*b"
            ' becomes "a\2ab".
            objSearch = New DirectorySearcher(objDomainEntry, "(& (objectclass=user)" + "(samaccountname=" + strAccname.Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29") + "))")
            ' The path of the last match is kept. With no match, strUserPath is left as passed in.
            Using colResults As SearchResultCollection = objSearch.FindAll()
                For Each objResults In colResults
                    strUserPath = objResults.Path

                Next
            End Using
        Catch ex As System.Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetUserPathInDomainController")

        Finally
            If objSearch IsNot Nothing Then objSearch.Dispose()
            If objDomainEntry IsNot Nothing Then objDomainEntry.Dispose()
            objDomainEntry = Nothing
            objSearch = Nothing
            strDname = Nothing
            strAccname = Nothing
        End Try

    End Sub
#End Region

#Region "Server Related Functions"

    ' Call :  ConnectDialog(strServerName, L_Handle)
    ' Purpose: Connects to a remote computer by specifying across Lan server name and handle
    ' Input  : (1) Server name (2) Handle of the parent window.
    ' Output : True - If connection with the server is possible , else False.
    ' PreCond: Method to be called after specifying the server name also arguments should have Valid data.
    ' PostCond: None
    Public Function ConnectDialog(ByVal strServerName As String, ByVal lngParentHandle As Long) As Boolean
        Dim MyNetResource As Connectivity.NETRESOURCE = New Connectivity.NETRESOURCE
        Dim dwResult As Integer = 0
        Dim strConnectResult As String = String.Empty
        ConnectDialog = False


        Try
            MyNetResource.dwType = Connectivity.NETRESOURCEType.RESOURCETYPE_ANY
            MyNetResource.dwScope = Connectivity.NETRESOURCEScope.RESOURCE_GLOBALNET
            MyNetResource.dwDisplayType = Connectivity.NETRESOURCEDisplayType.RESOURCEDISPLAYTYPE_SERVER
            MyNetResource.dwUsage = Connectivity.NETRESOURCEUsage.RESOURCEUSAGE_CONNECTABLE
            ' This connects to the server's c$ administrative share. Any dialog raised by
            ' WNetAddConnection3 is parented to lngParentHandle.
            MyNetResource.lpRemoteName = "\\" & strServerName & "\" & "c$"
            dwResult = Connectivity.WNetAddConnection3(lngParentHandle, MyNetResource, "", "", Connectivity.CONNECT_INTERACTIVE Or Connectivity.CONNECT_UPDATE_PROFILE)

            ' Error Code
            GetErrorInfo(dwResult, strConnectResult)
            ' This compares against the exact text GetErrorInfo sets for code 1223. Changing
            ' either string stops cancellations from being recorded.
            If strConnectResult = "The operation was cancelled by the user" Then
                ErrorTracking.ErrorInfo.SetErrorInfo(strErrorDatabase, strServerName, _
                                                     "Builtin-Folder Permissions", "Operation Cancelled", _
                                                     -1, "The operation was cancelled by the user.", _
                                                     "Built-in Reports", "Getenvironment Info")
            End If


            ' Only code 0 leaves the message empty, so every other code, listed or not, reports
            ' failure.
            If strConnectResult.Length = 0 Then
                ConnectDialog = True
            Else : ConnectDialog = False
            End If


        Catch ex As System.Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "ConnectDialog")
        End Try
    End Function


    ' Call : GetErrorInfo(dwResult, connectResult)
    ' Purpose: Acts as a wrapper function to get the correct error message from the call to WNetAddconnection3 function
    ' Input : (1) Error code from calling function (2) Error string to be returned in this function
    ' Output : Error information in string format
    Private Function GetErrorInfo(ByRef ErrCode As Integer, ByRef ErrMessage As String) As Boolean
        Try
            ErrMessage = ""

            ' Every nonzero code yields a non-empty message. ConnectDialog relies on an empty
            ' message meaning success.
            If ErrCode = 0 Then

                'Noop

            ElseIf ErrCode = Connectivity.ERROR_CANCELLED Then
                ErrMessage = "The operation was cancelled by the user"
            ElseIf ErrCode = Connectivity.ERROR_NO_NET_OR_BAD_PATH Then
                ErrMessage = "Network Error"
            ElseIf ErrCode = modGlobal.ERROR_ACCESS_DENIED Then
                ErrMessage = "Access is denied"
            Else
                ErrMessage = " Net Connection Failed"
            End If

        Catch ex As System.Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetErrorInfo")
        End Try

    End Function

    ' Call :  ShowConnectAsDialog(strServerName, L_Handle, ownername, pswd)
    ' Purpose:  Displays a dialog box for credentials and also returns username and password, validates at
    '           the target server.    
    ' Input  : (1) Name of the server to connect to  (2) Handle to the parent window passed as an out parameter
    '          (3) Username (4) Password
    ' Output : Username and password which the user entered
    Public Function ShowConnectAsDialog(ByVal ServerName As String, ByVal DomainName As String, ByVal lnghwnd As Long, ByRef EntredUsername As String, ByRef EnteredPassword As String) As Boolean


        ShowConnectAsDialog = False
        Dim CainResult As CredentialManager.CredUIReturnCodes

        Dim credUIInfo As New CredentialManager.CREDUI_INFO
        Dim strUsername As String = ""
        Dim strPassword As String = ""
        Dim strServer As String = ""
        Dim blnSaveCheck As Boolean = False
        Dim UseCheck As String = String.Empty
        Dim acc As DirectoryEntry

        Dim objGuid As Guid

        Try
            strServer = ServerName
            blnSaveCheck = True

            credUIInfo.hwndParent = lnghwnd
            credUIInfo.cbSize = 15

            credUIInfo.pszCaptionText = "Connect to" & Space(1) & ServerName.ToLower()
            credUIInfo.pszMessageText = "Connecting to" & Space(1) & ServerName.ToLower()

            Dim dwFlags As CredentialManager.CREDUI_FLAGS = _
            CredentialManager.CREDUI_FLAGS.VALIDATE_USERNAME Or CredentialManager.CREDUI_FLAGS.EXPECT_CONFIRMATION Or CredentialManager.CREDUI_FLAGS.GENERIC_CREDENTIALS
            CainResult = CredentialManager.CredUI.PromptForCredentials(credUIInfo, strServer, _
            0, strUsername, strPassword, blnSaveCheck, dwFlags)


            ' Every other return code, including a cancel, leaves the result False and the ByRef
            ' outputs untouched.
            If CainResult = CredentialManager.CredUIReturnCodes.NO_ERROR Then
                credUIInfo.cbSize = 0

                UseCheck = String.Empty
                ' Reading Guid forces the bind, so wrong credentials throw here. The Catch then
                ' returns False before any credential is stored or confirmed.
                acc = New DirectoryEntry("WinNT://" & strServer, strUsername, strPassword)
                objGuid = acc.Guid
                UseCheck = objGuid.ToString()

                ShowConnectAsDialog = True
                EntredUsername = strUsername
                EnteredPassword = strPassword
                strDomainUserName = strUsername
                strDomainPassword = strPassword
                ' Because EXPECT_CONFIRMATION is set, CredUI waits for this call before saving. It
                ' runs only after the bind has succeeded.
                CredentialManager.CredUI.ConfirmCredentials(strServer, True)

            ElseIf CainResult = CredentialManager.CredUIReturnCodes.ERROR_CANCELLED Then

            ElseIf CainResult = CredentialManager.CredUIReturnCodes.ERROR_INVALID_ACCOUNT_NAME Then

            ElseIf CainResult = CredentialManager.CredUIReturnCodes.ERROR_NOT_FOUND Then

            ElseIf CainResult = CredentialManager.CredUIReturnCodes.ERROR_INVALID_FLAGS Then

            ElseIf CainResult <> CredentialManager.CredUIReturnCodes.ERROR_INSUFFICIENT_BUFFER Then

            End If
        Catch ex As System.Exception
            ShowConnectAsDialog = False
        Finally
            If acc IsNot Nothing Then acc.Dispose()
            credUIInfo = Nothing
        End Try

    End Function
#End Region


#Region "Get Effective Permission Functions"

    ' Call :  GetFolderObjectEffectivePermission(objFolder, strPath).
    ' Purpose: Returns Folder Object Effective permission (i.e Account name and SID)
    ' Input  : (1) Folder object for which the permission is to be retrieved (2) Folderpath 
    ' Output : 1. Retrieves Effective permission on a folder object and writes to respective tables
    Private Sub GetFolderObjectEffectivePermission(ByVal strServerName As String, ByVal strPath As String, ByVal blnHideSamePermissions As Boolean)

        Dim diacl As System.Security.AccessControl.DirectorySecurity = Nothing
        Dim colRules As System.Security.AccessControl.AuthorizationRuleCollection = Nothing
        Dim strGroupSID As String = String.Empty
        Dim strShareName As String = String.Empty
        Dim strserver1 As String = String.Empty
        Dim strUsername As String
        Dim strAccess As String
        Dim strCaclErrMessage As String = String.Empty
        Dim strFolderName As String = String.Empty
        Dim temptype As String = String.Empty
        Dim strOwnerName As String = String.Empty

        Try
            ' GetAccessControl throws on a denied or missing path. The Catch logs it, and no row
            ' is written for this folder.
            diacl = NetworkHost.GetDirectorySecurity(strPath)
            colRules = diacl.GetAccessRules(True, True, GetType(SecurityIdentifier))
            GetOwnerName(diacl, strServerName, strOwnerName)
            strShareName = GetShareFolderNameFromUNCPath(strShareFolder)
            strShareName = Path.GetFileName(strShareName)

            ' The share root is matched by exact string comparison, so a trailing separator or
            ' different casing takes the Else branch.
            If String.Equals(strShareFolder, strPath) Then
                strserver1 = strShareFolder
                strFolderName = GetShareFolderNameFromUNCPath(strPath)
                strFolderName = Path.GetFileName(strFolderName)
            Else
                strserver1 = GetShareFolderNameFromUNCPath(strPath)
                strserver1 = Path.GetDirectoryName(strserver1).Replace("/", "\")
                strserver1 = "\\" & strserver1
                strFolderName = GetShareFolderNameFromUNCPath(strPath)
                strFolderName = Path.GetFileName(strFolderName)
            End If

            ' Non-root folders get explicit rows only when CheckSSARIfFolderStatusDataExists
            ' returns True.
            If (Not IsEqualACE(strPath)) Then
                If (StoreBasicFolderProperties(MainTable, strServerName, strShareName, strFolderName, strPath, strOwnerName, "", "")) Then
                    SeperateUserAndGroupsFromAceListUsingDictionary(strShareName, strFolderName, strPath, strServerName, strOwnerName)
                End If
            Else
                ' For a root path with blnHideSamePermissions False, one row is written with "Same as parent" as
                ' account and access and "Yes" as type.
                If (Not blnHideSamePermissions) Then

                    strUsername = SAME_AS_PARENT
                    strAccess = SAME_AS_PARENT
                    temptype = YES

                    ' The result is ignored here, and the inherited row below is written either
                    ' way.
                    StoreBasicFolderProperties(MainTable, strServerName, strShareName, strFolderName, strPath, strOwnerName, "", strAccess)

                    StoreFolderSecuritywithDataBase(strSecurityTableName, strServerName, strShareName, strFolderName, strPath, strAccess, strUsername, temptype, strGroupSID, strCaclErrMessage)


                End If
            End If

        Catch ex As Exception


            If Err.Number = 5 Then
                mGlob.WriteToLog(Err.Number, "Access is denied", "Built-in Reports", "GetFolderObjectEffectivePermission")

            Else
                mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetFolderObjectEffectivePermission")
            End If


        Finally
            diacl = Nothing
            colRules = Nothing
            strGroupSID = Nothing
            strserver1 = Nothing
            strUsername = Nothing
            strAccess = Nothing
            strFolderName = Nothing
            temptype = Nothing

        End Try

    End Sub

    ' Call :  GetFileObjectEffectivePermission(objFolder, strPath).
    ' Purpose: Returns Folder Object Effective permission (i.e Account name and SID)
    ' Input  : (1) Folder object for which the permission is to be retrieved (2) Folderpath 
    ' Output : 1. Retrieves Effective permission on a folder object and writes to respective tables
    Private Sub GetFileObjectEffectivePermission(ByVal strServerName As String, ByVal strPath As String, ByVal blnHideSamePermissions As Boolean)
        Dim diacl As System.Security.AccessControl.FileSecurity = Nothing
        Dim colRules As System.Security.AccessControl.AuthorizationRuleCollection = Nothing
        Dim strGroupSID As String = String.Empty
        Dim strUsername As String = String.Empty
        Dim strAccess As String = String.Empty
        Dim temptype As String = String.Empty
        Dim strOwnerName As String = String.Empty
        Dim tFiletype As String = String.Empty

        Dim tPath As String = String.Empty
        Dim strShareName As String = String.Empty
        Dim tfileName As String = String.Empty
        Dim tFolderPath As String = String.Empty
        Try
            ' GetAccessControl throws on a denied or missing path. The Catch logs it, and no row
            ' is written for this entry.
            diacl = NetworkHost.GetFileSecurity(strPath)
            colRules = diacl.GetAccessRules(True, True, GetType(SecurityIdentifier))

            GetFileOwnerName(diacl, strServerName, strOwnerName)

            CheckResourceType(strPath, tFiletype)
            strShareName = GetShareFolderNameFromUNCPath(strShareFolder)
            strShareName = Path.GetFileName(strShareName)

            ' When tFiletype matches neither constant, tPath and tfileName stay empty.
            If tFiletype = TYPE_FILE Then
                GetShareFolderNameFromUNCPathForFile(strPath, tPath)
                tfileName = Path.GetFileName(tPath)
            ElseIf tFiletype = TYPE_FOLDER Then
                ' The share root is matched by exact string comparison, as in the folder routine.
                If String.Equals(strShareFolder, strPath) Then
                    tPath = strShareFolder
                    tfileName = GetShareFolderNameFromUNCPath(strPath)
                    tfileName = Path.GetFileName(tfileName)
                Else
                    tPath = GetShareFolderNameFromUNCPath(strPath)
                    tPath = Path.GetDirectoryName(tPath).Replace("/", "\")
                    tPath = "\\" & tPath
                    tfileName = GetShareFolderNameFromUNCPath(strPath)
                    tfileName = Path.GetFileName(tfileName)
                End If
            End If

            ' Non-root entries get rows only when CheckSSARIfFileStatusDataExists returns True.
            ' tFiletype then picks the file or folder writer.
            If Not IsEqualACE_File(strPath) Then

                If (StoreFileProperties(MainTable, strServerName, strShareName, tfileName, tFiletype, strPath, strOwnerName)) Then
                    If tFiletype = TYPE_FILE Then
                        SeperateUserAndGroupsFromAceListUsingDictionaryFile(strShareName, tfileName, strPath, strServerName)
                    Else
                        SeperateUserAndGroupsFromAceListUsingDictionary_FolderFile(strShareName, tfileName, strPath, strServerName)
                    End If
                End If
            Else
                ' For a root path with blnHideSamePermissions False, one "Same as parent" row is written with type
                ' "Yes".
                If Not blnHideSamePermissions Then
                    strUsername = SAME_AS_PARENT
                    strAccess = SAME_AS_PARENT
                    temptype = YES
                    ' The result is ignored here, and the inherited row below is written either
                    ' way.
                    StoreFileProperties(MainTable, strServerName, strShareName, tfileName, tFiletype, strPath, strOwnerName)
                    StoreFileDirUserGroupEffectivePermissions(strSecurityTableName, strServerName, strShareName, tfileName, strPath, strAccess, strUsername, temptype, strGroupSID, tFiletype)
                End If
            End If

        Catch ex As Exception
            If Err.Number = 5 Then
                mGlob.WriteToLog(Err.Number, "Access is denied", "Built-in Reports", " GetFileObjectEffectivePermission")
            Else
                mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", " GetFileObjectEffectivePermission")
            End If

        Finally
            diacl = Nothing
            colRules = Nothing
            strGroupSID = Nothing
            strUsername = Nothing
            strAccess = Nothing
            temptype = Nothing
            tfileName = Nothing
            tPath = Nothing
        End Try

    End Sub

#End Region


End Class
