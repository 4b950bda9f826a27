' Walks a directory tree through NetworkHost, reads the NTFS access rules of every file and
' folder, and stores them as report rows. TraverseDirectoryWithFile drives the walk and calls
' GetFileObjectPermission for each entry. That method works out the share and item names and
' writes one main-table row through AddDataToAdoRecordSet, then hands the item to
' ProcessFileAceList. ProcessFileAceList resolves each rule's account, rights, inheritance and
' optional membership, and writes security rows through AddFileSecurityDataToAdoRecordSet. Both
' writers use ADConnectionManager.BackEndDatabase to choose between an ADO recordset on a local
' MDB file and a parameterised INSERT into a SQL Server database named after the local machine.
' The walk depends on class-level state: strShareFolder, MainTable, strSecurityTableName,
' IncludeMembership, the cancel text box and the cancel flag.
Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal

Imports NTFSAuditorCommon
Imports NTFSAuditorCommon.mGlob

Imports DataComGlobals

Partial Public Class BuiltinReports

#Region " Methods For File Security Processing "
    ''' <summary>
    ''' Writes one main-table row for the object, then either one row per access rule or a single
    ''' "Same as parent" row, depending on what IsEqualACE_File returns for the path.
    ''' </summary>
    Private Sub GetFileObjectPermission(ByVal StrServerName As String, ByVal strFileObject As String, ByVal lhidesampermissions As Boolean)
        '############################################################################################################################
        ' Routine Name:	GetFileobjectPermission 
        ' Descrption: Gets the basic properties and the permissions of a file/folder and stores them in the database
        '############################################################################################################################
        Dim isFolderData As Boolean
        Dim objTempList As System.Security.AccessControl.AuthorizationRuleCollection
        Dim objTempWhoId As Object
        Dim security As System.Security.AccessControl.FileSecurity = Nothing
        objTempList = Nothing
        objTempWhoId = Nothing
        Dim objSecurity As Object = Nothing
        Dim sAppliesToParentAur, AppliesTo, strOwner, sInheritedAur As String
        Dim tempStrFileObject As String = String.Empty
        Dim shareFolderType As String
        Dim shareFolderPath As String = String.Empty
        Dim shareFolder As String = String.Empty
        shareFolderType = String.Empty
        Dim sidType As String
        Dim sInheritedFromAur As String = String.Empty
        sInheritedAur = String.Empty
        AppliesTo = String.Empty
        sAppliesToParentAur = String.Empty
        sidType = String.Empty
        strOwner = String.Empty

        isFolderData = False

        Try
            ' The descriptor is read with the file API for both files and folders and is used here
            ' for the owner. If the read throws, the Catch below logs it and nothing is written
            ' for this item.
            security = NetworkHost.GetFileSecurity(strFileObject)

            objTempList = security.GetAccessRules(True, True, GetType(SecurityIdentifier))

            ' strOwner, sidType and shareFolderPath start empty and are passed to the helpers
            ' below to be filled. Whatever they hold afterwards goes into the main-table row.
            GetFileOwnerName(security, StrServerName, strOwner)

            CheckResourceType(strFileObject, sidType)

            ' The share name comes from the class-level strShareFolder, not from the item, so
            ' every row written during one walk carries the same share name. GetFileName keeps
            ' only its last path segment.
            shareFolder = GetShareFolderNameFromUNCPath(strShareFolder)
            shareFolder = IO.Path.GetFileName(shareFolder)

            ' If sidType matches neither TYPE_FILE nor TYPE_FOLDER, isFolderData stays False and
            ' shareFolderType stays empty. The item is still written, but with an empty name
            ' column, and its rules are read as a file's.
            If sidType = TYPE_FILE Then
                '' Gets the Folder Path of the File (Shared-Folder)
                isFolderData = False
                ' For a file, the helper fills shareFolderPath, and the name column gets that
                ' path's last segment.
                GetShareFolderNameFromUNCPathForFile(strFileObject, shareFolderPath)
                shareFolderType = IO.Path.GetFileName(shareFolderPath)
            ElseIf sidType = TYPE_FOLDER Then
                isFolderData = True
                ' The shared root itself is stored with strShareFolder as its path; anything below it gets the
                ' parent directory of the helper's result.
                If String.Equals(strShareFolder, strFileObject) Then
                    shareFolderPath = strShareFolder
                    shareFolderType = GetShareFolderNameFromUNCPath(strFileObject)
                    shareFolderType = IO.Path.GetFileName(shareFolderType)
                Else
                    shareFolderPath = GetShareFolderNameFromUNCPath(strFileObject)
                    ' Example: if the helper returns server/share/dir/sub, the directory part with
                    ' backslashes is server\share\dir. The prefix then makes it
                    ' \\server\share\dir, and shareFolderType below becomes sub.
                    shareFolderPath = IO.Path.GetDirectoryName(shareFolderPath).Replace("/", "\")
                    shareFolderPath = "\\" + shareFolderPath

                    shareFolderType = GetShareFolderNameFromUNCPath(strFileObject)
                    shareFolderType = IO.Path.GetFileName(shareFolderType)
                End If
            End If

            ' When IsEqualACE_File is true and lhidesampermissions is True, neither branch writes
            ' anything, so the item is left out of the report entirely, main row included.
            If Not IsEqualACE_File(strFileObject) Then
                ' Rule rows are written only after the main row reports success, so a failed main
                ' insert leaves no security rows for this item.
                If AddDataToAdoRecordSet(MainTable, StrServerName, shareFolder, shareFolderType, sidType, strFileObject, strOwner) Then
                    'Storing User/Group Permission on File/Folder
                    ProcessFileAceList(isFolderData, shareFolder, shareFolderType, strFileObject, StrServerName)
                End If
            Else
                If Not (lhidesampermissions) Then
                    sAppliesToParentAur = SAME_AS_PARENT
                    sInheritedFromAur = SAME_AS_PARENT
                    sInheritedAur = YES

                    AddDataToAdoRecordSet(MainTable, StrServerName, shareFolder, shareFolderType, sidType, strFileObject, strOwner)
                    ' The marker goes into the User Name and Security columns, Inherited gets YES
                    ' and Apply To stays empty. sidType fills Account Type, and Access Type, SID
                    ' and Member of get empty strings.
                    AddFileSecurityDataToAdoRecordSet(strSecurityTableName, StrServerName, shareFolder, shareFolderType, strFileObject, sInheritedFromAur, sAppliesToParentAur, sInheritedAur, AppliesTo, sidType, "", "", "")
                End If
            End If

        Catch ex As System.Exception
            ' Error number 5 is logged as access denied and ends the method; any other error is
            ' logged with its own description. In both cases the Finally block still runs, and the
            ' caller's walk moves on to the next item.
            If (Err.Number = 5) Then
                WriteToLog(Err.Number, "Access is denied", "Built-in Reports", " GetFileobjectPermission")
                Return
            Else
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", " GetFileObjectPermission")
            End If

        Finally
            ' All of these are locals, so clearing them has no effect outside this call.
            security = Nothing
            objTempList = Nothing
            shareFolderPath = Nothing
            shareFolderType = Nothing
            sAppliesToParentAur = Nothing
            AppliesTo = Nothing
            sInheritedAur = Nothing
            sInheritedFromAur = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Files of targetDirectory are processed first. Then each subdirectory gets its own row and is
    ''' walked completely before its next sibling, so output is depth-first with each folder ahead
    ''' of its contents.
    ''' </summary>
    Public Sub TraverseDirectoryWithFile(ByVal targetDirectory As String, ByVal StrServerName As String, ByVal lbhidesamperm As Boolean)
        ' With this setting, a runtime error on any line moves on to the next statement. For
        ' example, if GetFiles throws, filePaths stays Nothing, the file loop is skipped, and
        ' subdirectories are still walked.
        On Error Resume Next
        Dim filePaths() As String
        Dim subdirectoryEntries() As String
        ' Any text in txtCancelSignal sets blnCollectionCancelled. Nothing in this code clears it again, so once it is set
        ' every remaining file, folder and recursion level is skipped.
        If Not (Me.txtCancelSignal Is Nothing) AndAlso Not (Me.txtCancelSignal.Text.Trim() = System.String.Empty) Then
            blnCollectionCancelled = True
            Return
        End If

        ' gets files in the selected folder
        filePaths = NetworkHost.GetFiles(targetDirectory)
        Dim fileName As String = String.Empty
        Dim subdirectory As String

        ' A Nothing array means no files are processed, and empty entries inside the array are
        ' skipped one by one.
        If Not (filePaths Is Nothing) Then
            For Each fileName In filePaths
                ' The flag is rechecked for each entry so a cancel during a long folder stops
                ' further work. The loop still runs to its end but only skips.
                If Not (Me.txtCancelSignal Is Nothing) AndAlso Not (Me.txtCancelSignal.Text.Trim() = System.String.Empty) Then
                    blnCollectionCancelled = True
                End If
                If Not (fileName = System.String.Empty) Then
                    If Not (blnCollectionCancelled) Then
                        ' The progress display is updated with the root folder and just the item's
                        ' name before its permissions are gathered.
                        SetReportsRichTextInfo(strReportRootFolder, IO.Path.GetFileName(fileName), "")
                        GetFileObjectPermission(StrServerName, fileName, lbhidesamperm)
                    End If
                End If

            Next
        End If

        ' Subdirectories are listed even after a cancel, but the flag then stops every entry from
        ' being processed or recursed into.
        subdirectoryEntries = NetworkHost.GetDirectories(targetDirectory)
        'recursive call for each directory
        If Not (subdirectoryEntries Is Nothing) Then

            For Each subdirectory In subdirectoryEntries
                If Not (Me.txtCancelSignal Is Nothing) Then
                    ' Unlike the other two checks, this one does not trim the text, so text made
                    ' only of spaces sets the flag here but not at the top or in the file loop.
                    If Not (Me.txtCancelSignal.Text = System.String.Empty) Then
                        blnCollectionCancelled = True
                    End If
                End If
                If Not (subdirectory = System.String.Empty) Then

                    If Not (blnCollectionCancelled) Then
                        SetReportsRichTextInfo(strReportRootFolder, IO.Path.GetFileName(subdirectory), "")
                        ' The folder's own row is written before recursing. The nested call checks
                        ' the cancel text again before touching any of the folder's files.
                        GetFileObjectPermission(StrServerName, subdirectory, lbhidesamperm)
                        TraverseDirectoryWithFile(subdirectory, StrServerName, lbhidesamperm)
                    End If
                End If

            Next
        End If

    End Sub

#End Region

#Region " MISC "

#Region " Create Record in DataBase "
#Region " AddDataToAdoRecordSet "
    ''' <summary>
    ''' Returns True when the row reached the database. Each call opens and closes its own
    ''' connection on either back end, so no connection is held between rows.
    ''' </summary>
    Private Function AddDataToAdoRecordSet(ByVal Maintable As String, ByVal StrServerName As String, ByVal shareFolder As String, ByVal shareFolderType As String, ByVal sidType As String, ByVal strFileObject As String, ByVal strOwner As String) As Boolean
        '############################################################################################################################
        ' Routine Name:	AddDataToAdoRecordSet 
        ' Get Th File Folder Data and add it to database
        ' Parameters: strFileObject->path for the FolderFile
        '             sharefolder,FolderType,objType->are basic properties of the FileFolder
        '             Maintable -> DatabaseTable
        '             ServerName-> server in which data is scanned
        '############################################################################################################################
        Dim blnReturn As Boolean
        Dim cnConnFile As Object = Nothing
        Dim rsRecordSetFile As Object = Nothing
        Dim strsql As String = String.Empty
        Dim strFolderPath As String = String.Empty

        Try
            If ADConnectionManager.BackEndDatabase = modGlobal.DatabaseType.MDB Then
                ' The stored path is produced from strFileObject by
                ' GetSharePathFromUNCPathForStoring, not copied raw.
                GetSharePathFromUNCPathForStoring(strFileObject, strFolderPath)
                If mGlob.OpenConnection(cnConnFile, CurrentPath("ARKBR.ark")) Then
                    ' A predicate that is never true returns no rows. That gives an empty
                    ' recordset carrying the table's columns, so AddNew can append one row.
                    strsql = "SELECT * FROM " & Maintable & " Where 1=2"
                    ' A forward-only, server-side cursor with optimistic locking; the new row is
                    ' written by Update below.
                    If mGlob.OpenRecordSet(rsRecordSetFile, strsql, cnConnFile, modGlobal.CursorTypeEnum.adOpenForwardOnly, modGlobal.LockTypeEnum.adLockOptimistic, modGlobal.CursorLocationEnum.adUseServer) Then
                        rsRecordSetFile.AddNew()
                        rsRecordSetFile("Host Name") = StrServerName
                        rsRecordSetFile("Share Name") = shareFolder
                        rsRecordSetFile("Folder/File Name") = shareFolderType
                        rsRecordSetFile("Folder/File Type") = sidType
                        rsRecordSetFile("Folder/File Path") = strFolderPath
                        rsRecordSetFile("Owner") = strOwner
                        If Err.Number <> 0 Then
                            rsRecordSetFile.CancelUpdate()
                            blnReturn = False
                            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFileProperties-recorsetstore")
                        End If
                        rsRecordSetFile.Update()
                        blnReturn = True
                    End If
                    ' The recordset is closed before the connection. CloseConnection is reached
                    ' whether or not OpenConnection succeeded.
                    mGlob.CloseRecordset(rsRecordSetFile, True)
                End If
                mGlob.CloseConnection(cnConnFile)
            Else
                ' Any back end other than MDB goes to the SQL Server path with the same arguments.
                blnReturn = AddDataToAdoRecordSetSQL(Maintable, StrServerName, shareFolder, shareFolderType, sidType, strFileObject, strOwner)
            End If

        Catch ex As System.Exception
            blnReturn = False
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFileProperties")
        Finally

            cnConnFile = Nothing
            rsRecordSetFile = Nothing
            strFolderPath = Nothing

        End Try

        Return blnReturn
    End Function
#End Region
#Region " AddDataToAdoRecordSetSQL "
    ''' <summary>
    ''' Inserts the same six columns into SQL Server. The database name is built from the local
    ''' machine's name, not the scanned host. The table name is joined into the statement text,
    ''' while every value is bound as a parameter.
    ''' </summary>
    Private Function AddDataToAdoRecordSetSQL(ByVal Maintable As String, ByVal StrServerName As String, ByVal shareFolder As String, ByVal shareFolderType As String, ByVal sidType As String, ByVal strFileObject As String, ByVal strOwner As String) As Boolean
        '############################################################################################################################
        ' Routine Name:	AddDataToAdoRecordSetSQL 
        ' Get Th File Folder Data and add it to database
        ' Parameters: strFileObject->path for the FolderFile
        '             sharefolder,FolderType(Type),objType->are basic properties of the FileFolder
        '             Maintable -> DatabaseTable
        '             ServerName-> server in which data is scanned
        '############################################################################################################################
        Dim blnReturn As Boolean
        Dim cnConnFile As New SqlClient.SqlConnection
        Dim rsRecordSetFile As SqlClient.SqlCommand
        Dim strsql As String
        Dim strSelectSql As String = String.Empty
        Dim strFolderPath As String = String.Empty
        strsql = String.Empty

        Try
            GetSharePathFromUNCPathForStoring(strFileObject, strFolderPath)

            strSelectSql = "SELECT * FROM [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo." & Maintable & " Where 1=2"

            ' If the connection does not open, nothing is inserted and the result stays False.
            If mGlob.OpenSQLConnection(cnConnFile, "NTFSSecurityAuditor-" & My.Computer.Name) Then

                strsql = "Insert into [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo." & Maintable & "([Host Name],[Share Name],[Folder/File Name],[Folder/File Type],[Folder/File Path],[Owner] ) values (" & _
                         "@HostName,@ShareName,@FolderFileName,@FolderFileType,@FolderFilePath,@Owner )"

                rsRecordSetFile = New SqlClient.SqlCommand(strsql, cnConnFile)
                ' Each Nothing argument is replaced by an empty string, so every parameter carries
                ' a value and the column receives an empty string.
                rsRecordSetFile.Parameters.AddWithValue("@HostName", If(StrServerName, String.Empty))
                rsRecordSetFile.Parameters.AddWithValue("@ShareName", If(shareFolder, String.Empty))
                rsRecordSetFile.Parameters.AddWithValue("@FolderFileName", If(shareFolderType, String.Empty))
                rsRecordSetFile.Parameters.AddWithValue("@FolderFileType", If(sidType, String.Empty))
                rsRecordSetFile.Parameters.AddWithValue("@FolderFilePath", If(strFolderPath, String.Empty))
                rsRecordSetFile.Parameters.AddWithValue("@Owner", If(strOwner, String.Empty))

                ' An exception from the insert goes to the Catch below, which logs it and returns
                ' False.
                rsRecordSetFile.ExecuteNonQuery()
                If Err.Number <> 0 Then
                    rsRecordSetFile.Cancel()
                    blnReturn = False
                    WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFilePropertiesSQL-recorsetstore")
                End If

                blnReturn = True
            End If
            mGlob.CloseSQLConnection(cnConnFile, True)

        Catch ex As System.Exception
            blnReturn = False
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFilePropertiesSQL")

        Finally

            cnConnFile = Nothing
            rsRecordSetFile = Nothing
            strFolderPath = Nothing
        End Try

        Return blnReturn
    End Function
#End Region
#Region " AddFileSecurityDataToAdoRecordSet "
    ''' <summary>
    ''' Writes one row into the security table named by Maintable, with the same back-end choice as
    ''' AddDataToAdoRecordSet. blnReturn starts False, so an exception leaves the result False
    ''' without setting it again.
    ''' </summary>
    Private Function AddFileSecurityDataToAdoRecordSet(ByVal Maintable As String, ByVal StrServerName As String, ByVal shareFolder As String, ByVal shareFolderType As String, ByVal strFileObject As String, ByVal strUserName As String, ByVal strSecurity As String, ByVal strInherited As String, ByVal strApplyTo As String, ByVal strAccountType As String, ByVal StrAccessType As String, ByVal strSID As String, ByVal strMemberOf As String) As Boolean
        '############################################################################################################################
        ' Routine Name:	AddFileSecurityDataToAdoRecordSet 
        ' Get the Security of Folder File and add to database
        '############################################################################################################################
        Dim cnConnFile, rsRecordSetFile As Object
        Dim blnReturn As Boolean = False
        cnConnFile = Nothing
        rsRecordSetFile = Nothing
        Dim strsql As String = String.Empty
        Dim strFolderPath As String = String.Empty

        Try
            If ADConnectionManager.BackEndDatabase = modGlobal.DatabaseType.MDB Then
                GetSharePathFromUNCPathForStoring(strFileObject, strFolderPath)
                If mGlob.OpenConnection(cnConnFile, CurrentPath("ARKBR.ark")) Then
                    strsql = "SELECT * FROM " & Maintable & " Where 1=2"
                    If mGlob.OpenRecordSet(rsRecordSetFile, strsql, cnConnFile, modGlobal.CursorTypeEnum.adOpenForwardOnly, modGlobal.LockTypeEnum.adLockOptimistic, modGlobal.CursorLocationEnum.adUseServer) Then
                        rsRecordSetFile.AddNew()
                        rsRecordSetFile("Host Name") = StrServerName
                        ' The security table uses Sec-prefixed share, name and path columns, while
                        ' Host Name and the remaining columns keep plain names.
                        rsRecordSetFile("SecShareName") = shareFolder
                        rsRecordSetFile("SecFolder/FileName") = shareFolderType
                        rsRecordSetFile("SecFolder/FilePath") = strFolderPath
                        rsRecordSetFile("User Name") = strUserName
                        rsRecordSetFile("Security") = strSecurity
                        rsRecordSetFile("Inherited") = strInherited
                        rsRecordSetFile("Apply To") = strApplyTo
                        rsRecordSetFile("Access Type") = StrAccessType
                        rsRecordSetFile("SID") = strSID
                        rsRecordSetFile("Account Type") = strAccountType
                        rsRecordSetFile("Member of") = strMemberOf
                        If Err.Number <> 0 Then
                            blnReturn = False
                            rsRecordSetFile.CancelUpdate()
                            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFileSecurity(Storedata)")
                        End If
                        rsRecordSetFile.Update()
                        blnReturn = True
                    End If
                    mGlob.CloseRecordset(rsRecordSetFile, True)
                End If
                mGlob.CloseConnection(cnConnFile)
            Else
                ' The SQL Server path receives all twelve values in the same argument order.
                blnReturn = AddFileSecurityDataToAdoRecordSetSQL(Maintable, StrServerName, shareFolder, shareFolderType, strFileObject, strUserName, strSecurity, strInherited, strApplyTo, strAccountType, StrAccessType, strSID, strMemberOf)
            End If

        Catch ex As System.Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFileSecuirty")
        Finally
            cnConnFile = Nothing
            rsRecordSetFile = Nothing
            strsql = Nothing
            strFolderPath = Nothing
        End Try

        Return blnReturn
    End Function
#End Region
#Region " AddFileSecurityDataToAdoRecordSetSQL "
    ''' <summary>
    ''' The SQL Server counterpart fills twelve columns from bound parameters, turning each Nothing
    ''' into an empty string. The target database is named after the local machine.
    ''' </summary>
    Private Function AddFileSecurityDataToAdoRecordSetSQL(ByVal Maintable As String, ByVal StrServerName As String, ByVal shareFolder As String, ByVal shareFolderType As String, ByVal strFileObject As String, ByVal strUserName As String, ByVal strSecurity As String, ByVal strInherited As String, ByVal strApplyTo As String, ByVal strAccountType As String, ByVal StrAccessType As String, ByVal strSID As String, ByVal strMemberOf As String) As Boolean
        '############################################################################################################################
        ' Routine Name:	AddFileSecurityDataToAdoRecordSetSQL 
        ' Get the Security of Folder File and add to database
        '############################################################################################################################
        Dim cnConnFile As SqlClient.SqlConnection
        Dim rsRecordSetFile As SqlClient.SqlCommand
        Dim blnReturn As Boolean = False
        cnConnFile = New SqlClient.SqlConnection
        Dim strsql As String
        Dim strSelectSql As String = String.Empty
        Dim strFolderPath As String = String.Empty
        strsql = String.Empty

        Try
            GetSharePathFromUNCPathForStoring(strFileObject, strFolderPath)

            strSelectSql = "SELECT * FROM [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo." & Maintable & " Where 1=2"

            ' Without an open connection nothing is inserted and False is returned.
            If mGlob.OpenSQLConnection(cnConnFile, "NTFSSecurityAuditor-" & My.Computer.Name) Then

                strsql = "Insert into [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo." & Maintable & "([Host Name],[SecShareName],[SecFolder/FileName],[SecFolder/FilePath],[User Name],[Security] ,[Inherited],[Apply To],[Access Type],[SID],[Account Type],[Member of]) values (" & _
                         "@HostName,@SecShareName,@SecFolderFileName,@SecFolderFilePath,@UserName,@Security,@Inherited,@ApplyTo,@AccessType,@SID,@AccountType,@MemberOf )"

                rsRecordSetFile = New SqlClient.SqlCommand(strsql, cnConnFile)
                rsRecordSetFile.Parameters.AddWithValue("@HostName", If(StrServerName, String.Empty))
                rsRecordSetFile.Parameters.AddWithValue("@SecShareName", If(shareFolder, String.Empty))
                rsRecordSetFile.Parameters.AddWithValue("@SecFolderFileName", If(shareFolderType, String.Empty))
                rsRecordSetFile.Parameters.AddWithValue("@SecFolderFilePath", If(strFolderPath, String.Empty))
                rsRecordSetFile.Parameters.AddWithValue("@UserName", If(strUserName, String.Empty))
                rsRecordSetFile.Parameters.AddWithValue("@Security", If(strSecurity, String.Empty))
                rsRecordSetFile.Parameters.AddWithValue("@Inherited", If(strInherited, String.Empty))
                rsRecordSetFile.Parameters.AddWithValue("@ApplyTo", If(strApplyTo, String.Empty))
                rsRecordSetFile.Parameters.AddWithValue("@AccessType", If(StrAccessType, String.Empty))
                rsRecordSetFile.Parameters.AddWithValue("@SID", If(strSID, String.Empty))
                rsRecordSetFile.Parameters.AddWithValue("@AccountType", If(strAccountType, String.Empty))
                rsRecordSetFile.Parameters.AddWithValue("@MemberOf", If(strMemberOf, String.Empty))

                ' A failure here throws into the Catch, which only logs, so the result stays
                ' False.
                rsRecordSetFile.ExecuteNonQuery()
                If Err.Number <> 0 Then
                    blnReturn = False
                    rsRecordSetFile.Cancel()
                    WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFileSecuirtySQL(Storedata)")
                End If

                blnReturn = True
            End If
            ' The connection is closed once the insert has run or the open has failed.
            mGlob.CloseSQLConnection(cnConnFile, True)

        Catch ex As System.Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFileSecuirtySQL")

        Finally
            cnConnFile = Nothing
            rsRecordSetFile = Nothing
            strSelectSql = Nothing
            strFolderPath = Nothing
        End Try

        Return blnReturn
    End Function
#End Region
#End Region

#Region " ProcessFileAceList "
    'this dunction will process file permission
    Private Sub ProcessFileAceList(ByVal isFolderData As Boolean, ByRef shareFolder As String, ByRef shareFolderType As String, ByRef strFileobject As String, ByVal StrServerName As String)
        '############################################################################################################################
        ' Routine Name:	ProcessFileAceList 
        ' Parameters: strFileobject->file/folder for which the permissions are read
        '             isFolderData-> will tell the permisin is for file/folder
        '             shareFolder->Name of share in which file is located
        '############################################################################################################################
        Dim who As NTFSAuditorCommon.mGlob.ObjectType
        ' Each rule's rights go to InterpretAccessMaskBasicRightsForDefaultreports together with
        ' createPermission and gstrPermCollection. When it sets createPermission, the text in
        ' gstrPermCollection is split on "#" into one row per part.
        Dim createPermission As Boolean
        Dim strMemberList As System.Collections.Generic.List(Of String)
        Dim objTempList As AuthorizationRuleCollection
        objTempList = Nothing
        Dim strPermission, bAccessTypeAur, gSidType, strAccessType As String
        Dim strGroupMemberCollection As System.Text.StringBuilder
        Dim gstrPermCollection, bInheritedAur As String
        Dim objAceSID As String = String.Empty
        Dim ObjAceName As String = String.Empty
        gstrPermCollection = String.Empty
        strPermission = String.Empty
        createPermission = False
        strAccessType = String.Empty
        bAccessTypeAur = String.Empty
        bInheritedAur = String.Empty
        gSidType = String.Empty
        strMemberList = New System.Collections.Generic.List(Of String)
        strGroupMemberCollection = New System.Text.StringBuilder
        Dim strGroupMember As String

        Try

            ' VB names ignore case, so this assigns the ByVal parameter StrServerName, replacing
            ' the caller's value with the server parsed from the path. AssignedServerName keeps
            ' that value for membership lookups and the Host Name column.
            strServerName = GetServerNameFromUNCPath(strFileobject)
            AssignedServerName = strServerName

            ' The ACL is read again with the API matching the item type, including explicit and
            ' inherited rules. Identities come back as SecurityIdentifier, so
            ' IdentityReference.ToString() later gives the SID string.
            If isFolderData Then
                Dim fSecurity As DirectorySecurity = NetworkHost.GetDirectorySecurity(strFileobject)
                objTempList = fSecurity.GetAccessRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))
            Else
                Dim fSecurity As System.Security.AccessControl.FileSecurity = NetworkHost.GetFileSecurity(strFileobject)
                objTempList = fSecurity.GetAccessRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))
            End If

            For Each tempAcl As FileSystemAccessRule In objTempList
                'Get the account name and its type
                TranslateAccountSid(tempAcl.IdentityReference, strServerName, ObjAceName, objAceSID)

                ' strPermission is the rights text for the single-row case, used when
                ' createPermission comes back False.
                strPermission = InterpretAccessMaskBasicRightsForDefaultreports(tempAcl.FileSystemRights, createPermission, gstrPermCollection)

                ' GetApplyTo turns the rule's inheritance and propagation flags, together with the
                ' path, into the Apply To text.
                strAccessType = GetApplyTo(tempAcl.InheritanceFlags, tempAcl.PropagationFlags, strFileobject)
                If tempAcl.IsInherited Then
                    bInheritedAur = YES
                Else
                    bInheritedAur = NO
                End If
                If tempAcl.AccessControlType = AccessControlType.Allow Then
                    bAccessTypeAur = ALLOW_ONLY
                Else
                    bAccessTypeAur = DENY_ONLY
                End If
                ' Alias and Group both lead to a group membership lookup, and User to a user
                ' lookup. who selects the branch taken in GetMemberShipInformation.
                If objAceSID = "Alias" Or objAceSID = "Group" Then
                    gSidType = "Group"
                    who = NTFSAuditorCommon.mGlob.ObjectType.Group
                ElseIf objAceSID = "User" Then
                    gSidType = "User"
                    who = NTFSAuditorCommon.mGlob.ObjectType.User
                ElseIf objAceSID = "Well Known Sid" Then
                    gSidType = "Well Known Sid"
                End If

                ' Membership is looked up only when it is switched on and the account resolved to
                ' a name; an unresolved account has nothing to look up. The builder is shared by
                ' every rule in the loop, so it is emptied first for every rule to keep one
                ' account's members out of the next account's row.
                strGroupMemberCollection.Length = 0
                If IncludeMembership = True And ObjAceName <> UNKNOWN_ACCOUNT Then
                    strMemberList.Clear()
                    strMemberList = GetMemberShipInformation(who, ObjAceName, AssignedServerName)
                    ' Both branches append the member followed by vbNewLine, so members A and B
                    ' give A, CrLf, B, CrLf, ending with a line break.
                    For Each strGroupMember In strMemberList
                        If Not String.IsNullOrEmpty(strGroupMemberCollection.ToString()) Then
                            strGroupMemberCollection.Append(strGroupMember).Append(vbNewLine)
                        Else
                            strGroupMemberCollection.Append(strGroupMember).Append(vbNewLine)
                        End If
                    Next

                End If

                If Not (createPermission) Then
                    ' ObjAceName fills User Name and strAccessType fills Apply To. objAceSID fills
                    ' Account Type, bAccessTypeAur fills Access Type, and the identity's SID
                    ' string fills SID.
                    AddFileSecurityDataToAdoRecordSet(strSecurityTableName, AssignedServerName, shareFolder, shareFolderType, strFileobject, ObjAceName, strPermission, bInheritedAur, strAccessType, objAceSID, bAccessTypeAur, tempAcl.IdentityReference.ToString(), strGroupMemberCollection.ToString())
                Else
                    If (createPermission) Then
                        ' Example: X#Y# splits into X, Y and a trailing empty piece. The empty
                        ' piece is skipped, so two rows are written with the same account, flags
                        ' and members.
                        Dim strMultiPerm() As String = Split(gstrPermCollection, "#")
                        For Each mine As String In strMultiPerm
                            If Not (mine = System.String.Empty) Then
                                AddFileSecurityDataToAdoRecordSet(strSecurityTableName, AssignedServerName, shareFolder, shareFolderType, strFileobject, ObjAceName, mine, bInheritedAur, strAccessType, objAceSID, bAccessTypeAur, tempAcl.IdentityReference.ToString(), strGroupMemberCollection.ToString())
                            End If
                        Next
                    End If
                End If

            Next
        Catch ex As System.Exception
            ' An exception stops the remaining rules of this item, and rows already written stay
            ' in the table.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "ProcessFileAceList")
        End Try
    End Sub
#End Region

#Region " GetMemberShipInformation "
    ''' <summary>
    ''' Returns the member names for the account. A type other than User or Group, or an exception,
    ''' returns the empty list created here.
    ''' </summary>
    Public Function GetMemberShipInformation(ByVal objType As NTFSAuditorCommon.mGlob.ObjectType, ByVal strObjectName As String, ByVal strServerName As String) As System.Collections.Generic.List(Of String)
        '############################################################################################################################
        ' Routine Name:	GetMemberShipInformation
        ' Gets membership of group/local user 
        ' Parameters: Objtype-> to know whether its group/localuser
        '             strObjectName->group/user name
        '             strServerName-> server name
        '############################################################################################################################
        Dim groupMember As New System.Collections.Generic.List(Of String)
        Try

            ' A user found to be local to the machine is looked up against strServerName's
            ' built-in groups. Any other user, and every group, is looked up from the domain
            ' controller.
            If (objType = NTFSAuditorCommon.mGlob.ObjectType.User) Then
                If IslocalMachineuser(strObjectName) Then
                    groupMember = GetBultinGroupMembers(strServerName, strObjectName)
                Else
                    groupMember = GetMembershipForUserFromDC(strObjectName)
                End If
            ElseIf objType = NTFSAuditorCommon.mGlob.ObjectType.Group Then
                groupMember = GetMembershipForGroupFromDC(strObjectName)
            End If
        Catch ex As System.Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetMemberShipInformation")
        End Try
        Return groupMember

    End Function
#End Region
#End Region
End Class
