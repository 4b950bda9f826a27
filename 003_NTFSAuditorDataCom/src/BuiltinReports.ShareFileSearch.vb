Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports System.DirectoryServices
Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Data.SqlClient
Imports NTFSAuditorCommon
Partial Public Class BuiltinReports


#Region "Private Variables"
    Private YLHfmZ As String
#End Region

#Region "Class Constants"
#End Region


    ''' <summary>
    ''' Get Accounts which are scheduled to search.
    ''' </summary>
    ''' <param name="strReportTitle"></param>
    ''' <returns>Generic Dictionary object of list</returns>
    ''' <remarks></remarks>
    Private Function GetAccountsToSearch(ByVal strReportTitle As String) As Dictionary(Of String, List(Of String))
        Dim dbconn As Object = Nothing
        Dim recset As Object = Nothing
        '' To hold the accounts list for the schedule, keyed by account name
        Dim lsta As Dictionary(Of String, List(Of String)) = New Dictionary(Of String, List(Of String))
        Dim strDatabase As String = String.Empty
        Dim strQuery As String
        Dim lstServers As List(Of String)
        Dim lstSQLServers As List(Of String)
        Try
            ' Only the two known back ends are handled; any other value returns an empty
            ' dictionary.
            If ADConnectionManager.BackEndDatabase = modGlobal.DatabaseType.MDB Then
                '' Open the Connection
                strDatabase = Me.CurrentPath("PowerSearch.dat")
                If mGlob.OpenConnection(dbconn, strDatabase) Then
                    strQuery = "SELECT * FROM  [tblAccountsList] Where [TaskName]=" & mGlob.Quotes(strReportTitle)
                    If mGlob.OpenRecordSet(recset, strQuery, dbconn, ADODB.CursorTypeEnum.adOpenForwardOnly, ADODB.LockTypeEnum.adLockReadOnly, ADODB.CursorLocationEnum.adUseServer) Then
                        ' Only the first row for each account name is kept, so each list holds one
                        ' server and later rows for that account are ignored.
                        Do While Not recset.Eof
                            ' If accounts collection does not contain the account name, create a new one
                            If Not lsta.ContainsKey(recset("Account Name").value) Then
                                '' Create a new list and add the server ref and account name
                                lstServers = New List(Of String)
                                '' add items to the list
                                lstServers.Add(recset("ServerName").value)
                                '' Add Account & serverName
                                lsta.Add(recset("Account Name").value, lstServers)
                                '' Set Nothing to Accounts ECollection object to delete the reference
                                lstServers = Nothing
                            End If
                            recset.movenext()
                        Loop
                    End If
                    Call mGlob.CloseRecordset(recset, True)
                End If
                '' Close the connection
                Call mGlob.CloseConnection(dbconn)
            ElseIf ADConnectionManager.BackEndDatabase = modGlobal.DatabaseType.SQL Then
                ' The SQL database name includes the local computer name, so results are read from
                ' this machine's database.
                strDatabase = "NTFSSecurityAuditor-" & My.Computer.Name
                If mGlob.OpenDBConnectionEx(dbconn, strDatabase) Then
                    strQuery = "SELECT * FROM  [" & Me.TimeStampName & "tblAccountsList] Where [TaskName]=" & mGlob.Quotes(strReportTitle)
                    If mGlob.OpenRecordsetEx(dbconn, recset, strQuery) Then
                        Do While Not recset.Eof
                            ' If accounts collection does not contain the account name, create a new one
                            If Not lsta.ContainsKey(recset("Account Name").value) Then
                                '' Create a new list and add the server ref and account name
                                lstSQLServers = New List(Of String)
                                '' add items to the list
                                lstSQLServers.Add(recset("ServerName").value)
                                '' Add Account & serverName
                                lsta.Add(recset("Account Name").value, lstSQLServers)
                                '' Set Nothing to Accounts ECollection object to delete the reference
                                lstSQLServers = Nothing
                            End If
                            recset.movenext()
                        Loop
                    End If
                    Call mGlob.CloseRecordsetEx(recset)
                End If
                '' Close the connection
                Call mGlob.CloseDBConnectionEx(dbconn)
            End If
        Catch ex As Exception
            ' Errors are logged and not rethrown; the caller gets whatever accounts were read
            ' before the failure, possibly none.
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetAccountsToSearch")
        End Try
        Return lsta
    End Function
    ''' <summary>
    ''' Stores Extra Permission Data Caught By Power Search
    ''' </summary>
    ''' <param name="strUserName"></param>
    ''' <param name="strShareName"></param>
    ''' <param name="strFileName"></param>
    ''' <param name="strFolderName"></param>
    ''' <remarks>an extra permission can be ntfs or share or both, it may have special ntfs permissions etc...
    ''' </remarks>
    Private Sub StoreSearchAdvancedPermissions(ByVal strUserName As String, ByRef strShareName As String, ByRef strFileName As String, ByRef strFolderName As String, ByVal strHostName As String, ByVal lstSpecialPermissions As List(Of String), ByVal lstExtraPermissions As List(Of String), ByVal strSID As String, ByVal strACEType As String, ByVal strIsInherited As String, ByVal strObjectType As String)
        Dim blnResult As Boolean = False
        Dim dbconn As Object = Nothing
        Dim recset As Object = Nothing
        'Variables to store
        Dim blnRecordsetOpen As Boolean = False
        Dim blnConnectionOpen As Boolean = False
        'Extra permission string builder
        Dim sbExtraPermissions As New System.Text.StringBuilder()
        'special permission string builder
        Dim sbSpecialPermissions As New System.Text.StringBuilder()
        Dim strQuery As String = String.Empty
        Dim strFolderPath As String = String.Empty
        Try
            ' With exact permissions on, the Extra Permissions column is stored as an empty string
            ' even if extra permissions were passed in.
            If ExactPermissions = False Then
                For Each strExtraPermission As String In lstExtraPermissions
                    ' Each entry ends with a new line, so ["Read", "Write"] becomes "Read" +
                    ' vbNewLine + "Write" + vbNewLine.
                    If sbExtraPermissions.ToString() <> "" Then
                        sbExtraPermissions.Append(strExtraPermission).Append(vbNewLine)
                    Else
                        sbExtraPermissions.Append(strExtraPermission).Append(vbNewLine)
                    End If
                Next
            End If
            For Each strSpecialPermission As String In lstSpecialPermissions
                If sbSpecialPermissions.ToString() <> "" Then
                    sbSpecialPermissions.Append(strSpecialPermission).Append(vbNewLine)
                Else
                    sbSpecialPermissions.Append(strSpecialPermission).Append(vbNewLine)
                End If
            Next
            ' Nothing is stored when both lists are empty.
            If lstSpecialPermissions.Count > 0 Or lstExtraPermissions.Count > 0 Then
                If ADConnectionManager.BackEndDatabase = modGlobal.DatabaseType.MDB Then
                    'Open the Connection
                    blnConnectionOpen = mGlob.OpenConnection(dbconn, Me.CurrentPath("PowerSearch.dat"))
                    'Get the folder path of the folder
                    Call GetSharePathFromUNCPathForStoring(strFolderName, strFolderPath)
                    If blnConnectionOpen Then
                        ' "Where 1=2" returns no rows, so this opens an empty recordset that has
                        ' the table's columns and is used only for AddNew.
                        strQuery = "SELECT * FROM  [tblFolders-PowerSearch-Security] Where 1=2"
                        ' An optimistic lock is used because a read-only recordset cannot take
                        ' AddNew and Update.
                        blnRecordsetOpen = mGlob.OpenRecordSet(recset, strQuery, dbconn, ADODB.CursorTypeEnum.adOpenForwardOnly, ADODB.LockTypeEnum.adLockOptimistic, ADODB.CursorLocationEnum.adUseServer)
                        If blnRecordsetOpen Then
                            recset.AddNew()
                            recset("TaskName") = Me.ReportName
                            recset("Host Name") = strHostName
                            recset("SecShareName") = strShareName
                            recset("SecFolder/FileName") = strFileName
                            recset("SecFolder/FilePath") = strFolderPath
                            recset("User/Group Name") = strUserName
                            recset("Special Permissions") = sbSpecialPermissions.ToString()
                            recset("Extra Permissions") = sbExtraPermissions.ToString()
                            recset("SID") = strSID
                            recset("Access Control Type") = strACEType
                            recset("Inherited") = strIsInherited
                            recset("Object Type") = strObjectType
                            If Err.Number <> 0 Then
                                blnResult = False
                                recset.CancelUpdate()
                                Call mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreSearchAdvancedPermissions-Storedata")
                            End If
                            '' commit
                            recset.Update()
                            blnResult = True
                        End If
                        'Close Recordset
                        Call mGlob.CloseRecordset(recset, True)
                    End If
                    'Close the connection
                    Call mGlob.CloseConnection(dbconn)
                ElseIf ADConnectionManager.BackEndDatabase = modGlobal.DatabaseType.SQL Then
                    Dim AllFileNames As New List(Of String)
                    Dim strFileNames As String = String.Empty
                    If AllFileNames.Count > 0 Then
                        strFileNames = String.Join(";", AllFileNames.ToArray())
                        Me.InsertSearchBulkFolderSecuritySQL(Me.strSecurityTableName, strFileNames)
                    End If
                End If
            End If
        Catch ex As Exception
            ' Errors are logged and not rethrown; the caller is not told whether a row was
            ' written.
            Call mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreSearchAdvancedPermissions")
        End Try
    End Sub
    ''' <summary>
    ''' Creates the insert query for the folder security permissions search
    ''' </summary>
    ''' <param name="strTableName"></param>
    ''' <returns>True if the insert query has been added to the list</returns>
    ''' <remarks></remarks>
    Private Function CreateFolderSearchBulkInsertQuery(ByVal strTableName As String, ByVal strHostName As String, ByVal strShareName As String, ByVal strFileName As String, ByVal strFolderName As String, ByVal strUserName As String, ByVal strPermissions As String, ByVal strAdditionalPermissions As String, ByVal strSID As String, ByVal strACEType As String, ByVal strIsInherited As String, ByVal strObjectType As String, ByRef lstQueries As List(Of String), ByVal strNTFSPermissions As String, ByVal strSharePermissions As String, ByVal strExtraPermissions As String, ByVal blnExactPermissions As Boolean) As Boolean
        Dim blnResult As Boolean = False
        Dim strInsertQuery As String
        Dim strSelectQuery As String = String.Empty
        Dim strFolderPath As String = String.Empty
        strInsertQuery = String.Empty
        Try
            Call GetSharePathFromUNCPathForStoring(strFolderName, strFolderPath)
            strSelectQuery = "SELECT * FROM [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo." & strTableName & " Where 1=2"
            ' The two modes write different column sets. When exact permissions are off,
            ' strNTFSPermissions goes to Permissions and strPermissions goes to Special
            ' Permissions. When they are on, strPermissions goes to Permissions.
            If blnExactPermissions = False Then
                ' The value list must stay in the same order as the column list, 14 in each; the
                ' table name is inserted unquoted, so it must already be a valid identifier.
                strInsertQuery = "Insert into [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo." & strTableName & "([TaskName],[Host Name],[SecShareName],[SecFolder/FileName],[SecFolder/FilePath],[User/Group Name],[Permissions],[Extra Permissions],[Special Permissions],[Special Extra Permissions],[SID],[Access Control Type],[Inherited],[Object Type]) values (" & mGlob.Quotes(Me.ReportName) & "," & mGlob.Quotes(strHostName) & "," & mGlob.Quotes(strShareName) & "," & mGlob.Quotes(strFileName) & "," & mGlob.Quotes(strFolderPath) & "," & mGlob.Quotes(strUserName) & "," & mGlob.Quotes(strNTFSPermissions) & "," & mGlob.Quotes(strExtraPermissions) & "," & mGlob.Quotes(strPermissions) & "," & mGlob.Quotes(strAdditionalPermissions) & "," & mGlob.Quotes(strSID) & "," & mGlob.Quotes(strACEType) & "," & mGlob.Quotes(strIsInherited) & "," & mGlob.Quotes(strObjectType) & " )"
            Else
                ' Twelve columns and twelve values; keep both lists in step when adding a column.
                strInsertQuery = "Insert into [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo." & strTableName & "([TaskName],[Host Name],[SecShareName],[SecFolder/FileName],[SecFolder/FilePath],[User/Group Name],[Permissions],[Additional Permissions],[SID],[Access Control Type],[Inherited],[Object Type]) values (" & mGlob.Quotes(Me.ReportName) & "," & mGlob.Quotes(strHostName) & "," & mGlob.Quotes(strShareName) & "," & mGlob.Quotes(strFileName) & "," & mGlob.Quotes(strFolderPath) & "," & mGlob.Quotes(strUserName) & "," & mGlob.Quotes(strPermissions) & "," & mGlob.Quotes(strAdditionalPermissions) & "," & mGlob.Quotes(strSID) & "," & mGlob.Quotes(strACEType) & "," & mGlob.Quotes(strIsInherited) & "," & mGlob.Quotes(strObjectType) & " )"
            End If
            ' The statement is only queued here; the caller must execute the list.
            lstQueries.Add(strInsertQuery)
            blnResult = True
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "CreateFolderSearchBulkInsertQuery")
        End Try
        ' False means an exception occurred and nothing was added to lstQueries.
        Return blnResult
    End Function

    Private Function InsertSearchBulkFolderSecuritySQL(ByVal strTableName As String, ByVal strQuery As String) As Boolean
        Dim sqlConn As New SqlConnection
        Dim sqlCmd As SqlCommand
        Dim blnResult As Boolean = False
        Dim strSelectQuery As String = String.Empty
        Dim strInsertQuery As String = String.Empty
        Dim strFileName As String = String.Empty
        Try
            strSelectQuery = "SELECT * FROM [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo." & strTableName & " Where 1=2"
            ' The database name includes the local computer name, so the statement runs against
            ' this machine's database.
            If mGlob.OpenSQLConnection(sqlConn, "NTFSSecurityAuditor-" & My.Computer.Name) Then
                sqlCmd = New SqlCommand(strQuery, sqlConn)
                ' strQuery is run as one batch, so several statements joined with ";" go to the
                ' server in one call.
                sqlCmd.ExecuteNonQuery()
                If Err.Number <> 0 Then
                    blnResult = False
                    sqlCmd.Cancel()
                    Call mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "InsertSearchBulkFolderSecuritySQL")
                End If
                blnResult = True
            End If
            Call mGlob.CloseSQLConnection(sqlConn, True)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "InsertSearchBulkFolderSecuritySQL")
        Finally
            sqlConn = Nothing
            sqlCmd = Nothing
            strFileName = Nothing
        End Try
        Return blnResult
    End Function
    ''' <summary>
    ''' This routine Search all the shares in the domain/machine for the user String Permissions
    ''' </summary>
    ''' <remarks>For each share in the list the permissions of the share and of its files and folders
    ''' are searched up to the given sub folder level.
    ''' </remarks>
    Public Sub SearchShareFilePermissions(ByVal varShareFoldersList As Object(), ByVal varEnumShareFolderslevel As Object(), ByVal varSubFolderlevelList As Object(), ByVal strTableName1 As String, ByVal strTableName2 As String, ByVal blnHideIdenticalPermissons As Boolean, ByVal varShareDomainList As Object())
        Dim strServerName As String = String.Empty
        Dim intIndex As Integer
        Try
            strMainTableName = strTableName1
            strSecurityTableName = strTableName2
            ' The same index is read from the level, sub folder level and domain arrays, so they
            ' must be at least as long as the share list.
            For intIndex = 0 To (varShareFoldersList.GetUpperBound(0) - 1)
                'Get Server Name
                strServerName = GetServerNameFromUNCPath(varShareFoldersList(intIndex))
                ' String.Compare here is case-sensitive, so "SERVER1" and "server1" count as
                ' different servers and cause a reset.
                If String.Compare(strServerName, Me.AssignedServerName) <> 0 Then
                    Me.AssignedDomainController = String.Empty
                    Me.AssignedServerName = String.Empty
                    Me.AssignedDomainName = String.Empty
                    strDomainUserName = String.Empty
                    strDomainPassword = String.Empty
                End If
                ' Accounts are read again for every share, replacing the previous dictionary.
                dctSelectedAccounts = GetAccountsToSearch(Me.ReportName)
                'Call method by passing server name, share path, sub folder level and domain name
                'for getting the ACE details on the share and its files and folders
                SearchSubFilePermissions(strServerName, varShareFoldersList(intIndex), varEnumShareFolderslevel(intIndex), varSubFolderlevelList(intIndex), blnHideIdenticalPermissons, varShareDomainList(intIndex))
            Next intIndex
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchShareFilePermissions")
        End Try
    End Sub
    ''' <summary>
    ''' Gets file Permissions list
    ''' </summary>
    ''' <param name="strHostName"></param>
    ''' <param name="strFilePath"></param>
    ''' <param name="blnHideIdenticalPermissions"></param>
    ''' <remarks> this method simply Checks whether the acl is either inherited or is different if it is different then
    '''           we add it else we simply pass it silently
    ''' </remarks>
    Private Sub GetFileListedPermission(ByVal strHostName As String, ByVal strFilePath As String, ByVal blnHideIdenticalPermissions As Boolean)
        Dim objFileSecurity As FileSecurity = Nothing
        ''uses protected autorization collection
        Dim objRules As AuthorizationRuleCollection = Nothing
        Dim objRule As Object = Nothing
        Dim objAccount As Object = Nothing
        Dim strPermission As String = String.Empty
        Dim strSpecialPermission As String = String.Empty
        '' Variable to store the account name
        Dim strOwnerName As String = String.Empty
        Dim strInherited As String = String.Empty
        Dim strACEType As String = String.Empty
        '' this variable holds file name or folder name only of the fully qualified path
        Dim strFileFolderName As String = String.Empty
        '' this variable holds the fully qualified unc path of the folder
        Dim strQualifiedPath As String = String.Empty
        '' this variable holds the share folder name
        Dim strShareName As String = String.Empty
        Dim strObjectType As String = String.Empty
        Dim strParentPermission As String = String.Empty
        Try
            'Get The acl (access control list items as collection of rules)
            objFileSecurity = NetworkHost.GetFileSecurity(strFilePath)
            '' get the access rules from the method call, we now have all the users access on this given file
            objRules = objFileSecurity.GetAccessRules(True, True, GetType(SecurityIdentifier))
            '' GET THE OWNER'S ACCOUNT NAME, A USER OR A GROUP
            Call GetFileOwnerName(objFileSecurity, strHostName, strOwnerName)
            Call CheckResourceType(strFilePath, strObjectType)
            'Get Share Folder Name
            strShareName = GetShareFolderNameFromUNCPath(strShareFolder)
            ' Keeps only the last path segment, for example server\Share gives Share.
            strShareName = System.IO.Path.GetFileName(strShareName)
            ' An object type that is neither File nor Folder leaves the qualified path and item
            ' name empty.
            If strObjectType = TYPE_FILE Then
                Call GetShareFolderNameFromUNCPathForFile(strFilePath, strQualifiedPath)
                ''Get Qualified Path
                strFileFolderName = System.IO.Path.GetFileName(strQualifiedPath)
            ElseIf strObjectType = TYPE_FOLDER Then
                ' The comparison is ordinal and case-sensitive, so a share root written with
                ' different case takes the sub folder branch.
                If String.Equals(strShareFolder, strFilePath) = True Then
                    '' share name is the qualified name 
                    strQualifiedPath = strShareFolder
                    '' foldername is the name from qualified path
                    strFileFolderName = GetShareFolderNameFromUNCPath(strFilePath)
                    strFileFolderName = System.IO.Path.GetFileName(strFileFolderName)
                Else
                    '' the parent folder is the qualified name 
                    strQualifiedPath = GetShareFolderNameFromUNCPath(strFilePath)
                    ' GetDirectoryName drops the folder's own name and leaves its parent; "\\" is
                    ' then added in front, which assumes the value has no leading "\\" already.
                    strQualifiedPath = System.IO.Path.GetDirectoryName(strQualifiedPath).Replace("/", "\")
                    strQualifiedPath = "\\" & strQualifiedPath
                    '' foldername is the name from qualified path
                    strFileFolderName = GetShareFolderNameFromUNCPath(strFilePath)
                    strFileFolderName = System.IO.Path.GetFileName(strFileFolderName)
                End If
            End If
            '' ONLY ADD THE CURRENT ACE TO OUR LIST IF THE CURRENT ACE IS DIFFERENT FROM PARENT ACE
            If IsEqualACE_File(strFilePath) = False Then
                If SaveSearchTodb(MainTable, strHostName, strShareName, strFileFolderName, strFilePath, strOwnerName, strObjectType, "") Then
                    '' check whether the current traversed item is a file , if so add it to list of file permissions
                    If strObjectType = TYPE_FILE Then
                        Call SeperateBasicandSpecialPermFromFileAccessRules(strShareName, strFileFolderName, strFilePath, strHostName, strOwnerName)
                    Else
                        '' check whether the current traversed item is a folder , if so add it to list of folder permissions 
                        Call SeperatePrincipalsFromAceListUsingDictionary_FILE(strShareName, strFileFolderName, strFilePath, strHostName, strOwnerName)
                    End If
                End If
            Else
                If blnHideIdenticalPermissions = False Then
                    strPermission = SAME_AS_PARENT
                    strParentPermission = SAME_AS_PARENT
                    strInherited = YES
                    ' The result of SaveSearchTodb is not checked here, so StoreSearchBasicPermission runs whether or not SaveSearchTodb succeeds.
                    SaveSearchTodb(MainTable, strHostName, strShareName, strFileFolderName, strFilePath, strOwnerName, strObjectType, "")
                    StoreSearchBasicPermission(strParentPermission, strShareName, strFileFolderName, strFilePath, strHostName, strPermission, "", "", strInherited, strObjectType)
                End If
            End If
        Catch ex As Exception
            ' Error number 5 is logged with the fixed text "Access is denied". Errors are not
            ' rethrown, so the caller moves on to the next item.
            If Err.Number = 5 Then
                Call mGlob.WriteToLog(Err.Number, "Access is denied", "Built-in Reports", "GetFileListedPermission")
            Else
                Call mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", " GetFileListedPermission")
            End If
        Finally
            objFileSecurity = Nothing
            objRules = Nothing
            strQualifiedPath = Nothing
            strFileFolderName = Nothing
            strPermission = Nothing
            strSpecialPermission = Nothing
            strInherited = Nothing
            strParentPermission = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' This will get the list of folder permissions for a given share folder and its sub folders
    ''' </summary>
    Private Sub SearchSubFilePermissions(ByVal strHostName As String, ByVal strShareFolder As String, ByVal blnEnumShareFolder As Boolean, ByVal lngSubFolderLevel As Long, ByVal blnHideIdenticalPermissions As Boolean, ByVal strDomainName As String)
        Dim lstSubFolders As New List(Of String)
        Dim blnOK As Boolean = False
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Dim objCommand As Object = Nothing
        Dim strConnection As String = String.Empty
        Try
            '' Change the share folder to Global variable
            strReportRootFolder = strShareFolder
            Me.strShareFolder = strShareFolder
            SetReportsRichTextInfo(strReportRootFolder, strReportRootFolder, "")
            ' The share root is always processed first, whatever the sub folder level.
            GetFileListedPermission(strHostName, strReportRootFolder, blnHideIdenticalPermissions)
            ' A level of 0 hands the whole tree to ProcessDirectoryWithFile; any other level walks
            ' only the folders that TraverseSubFolders returns.
            If lngSubFolderLevel = 0 Then
                ProcessDirectoryWithFile(strReportRootFolder, strHostName, blnHideIdenticalPermissions, blnEnumShareFolder)
            Else
                TraverseSubFolders(strShareFolder, lngSubFolderLevel, lstSubFolders)
                For Each strSubFolder As String In lstSubFolders
                    ' SetReportsRichTextInfo is called for every listed folder, including one equal to the share root.
                    SetReportsRichTextInfo(strReportRootFolder, System.IO.Path.GetFileName(strSubFolder), "")
                    'Call method to get the Permissions for the sub folder
                    If Not String.Equals(strReportRootFolder, strSubFolder) Then
                        GetFileListedPermission(strHostName, strSubFolder, blnHideIdenticalPermissions)
                    End If
                Next
            End If
        Catch ex As Exception
            ' A failure stops the rest of this share only; SearchShareFilePermissions continues
            ' with the next share.
            If Err.Number = 5 Then
                Call mGlob.WriteToLog(Err.Number, "Access is denied", "Built-in Reports", "SearchSubFilePermissions")
            Else
                Call mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchSubFilePermissions")
            End If
        End Try
    End Sub
End Class
