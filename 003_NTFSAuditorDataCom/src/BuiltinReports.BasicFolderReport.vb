' Builds the basic folder report for a list of shares by resolving domain details for each share,
' collecting permissions for its root folder and then for its subfolders, and storing folder and
' permission rows. GetSharePermisisonsForFiles walks the share list and calls
' GetSubFoldersAndfiles once per share; the two Store functions at the top then write one row
' each. Every Store call checks ADConnectionManager.BackEndDatabase and either writes through ADO
' to the local report file ARKBR.ark or hands the same arguments to its SQL Server twin. Per-share
' state such as the domain, domain controller, credentials and table names lives in instance
' fields, so each share's run depends on what the previous one left behind. Option Strict Off is
' what allows the late-bound calls on the Object-typed ADO recordsets and COM objects.
Option Strict Off
Option Explicit On
Imports System.IO
Imports System.Data.SqlClient
Imports NTFSAuditorCommon
Imports DataComCommon

Partial Public Class BuiltinReports

    '/*********************************************************************
    '   Procedure     : StoreBasicFolderProperties
    '   Description   : Store the basic properties of a folder in the report database.
    ' *********************************************************************/
    Private Function StoreBasicFolderProperties(ByVal strTableName As String, ByVal strHostName As String, ByVal strShareName As String, ByVal strSubFolders As String, ByVal strFolderPath As String, ByVal strOwner As String, ByVal strSecurity As String, ByVal strInherited As String) As Boolean
        ' Starts False and becomes True only once a row has been written or the SQL variant
        ' reports success.
        Dim blnResult As Boolean
        Dim objConnection As Object = Nothing
        Dim objRecordSet As Object = Nothing
        Dim strSQL As String = String.Empty
        Dim strLocalPath As String = String.Empty

        Try
            ' BackEndDatabase MDB writes to the local report file ARKBR.ark through ADO. Any
            ' other value sends the row to SQL Server.
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = modGlobal.DatabaseType.MDB Then
                ' strLocalPath, filled from strFolderPath here, is what goes into the Folder Path
                ' column; the incoming strFolderPath itself is not stored.
                GetSharePathFromUNCPathForStoring(strFolderPath, strLocalPath)
                If mGlob.OpenConnection(objConnection, Me.CurrentPath("ARKBR.ark")) Then
                    ' 1=2 is never true, so the recordset opens empty. It is used only to get the
                    ' table's columns for AddNew, and no existing rows are read.
                    strSQL = "SELECT * FROM " & strTableName & " Where 1=2"
                    ' Optimistic locking is what lets AddNew and Update write through this
                    ' forward-only recordset.
                    If mGlob.OpenRecordSet(objRecordSet, strSQL, objConnection, modGlobal.CursorTypeEnum.adOpenForwardOnly, modGlobal.LockTypeEnum.adLockOptimistic, modGlobal.CursorLocationEnum.adUseServer) Then
                        ' AddNew starts a buffered row. The field names, spaces included, must
                        ' match the MDB table's column names exactly, or the late-bound assignment
                        ' throws into the Catch.
                        objRecordSet.AddNew()
                        objRecordSet("Host Name") = strHostName
                        objRecordSet("Share Name") = strShareName
                        objRecordSet("Sub-Folders") = strSubFolders
                        objRecordSet("Folder Path") = strLocalPath
                        objRecordSet("Owner") = strOwner
                        If Err.Number <> 0 Then
                            objRecordSet.CancelUpdate()
                            blnResult = False
                            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFolderProperties-RecordSetStore")
                        End If
                        ' Update commits the buffered row. blnResult becomes True once it returns
                        ' without throwing.
                        objRecordSet.Update()
                        blnResult = True
                    End If
                    ' On the normal path the recordset is closed before the connection, and the
                    ' connection is closed even when the recordset failed to open.
                    mGlob.CloseRecordset(objRecordSet, True)
                End If
                mGlob.CloseConnection(objConnection)
            Else
                ' The SQL variant gets the raw UNC path and converts it itself.
                blnResult = StoreBasicFolderPropertiesInSQL(strTableName, strHostName, strShareName, strSubFolders, strFolderPath, strOwner, strSecurity, strInherited)
            End If
        Catch ex As Exception
            ' In a VB Catch block the Err object reflects the caught exception, so Err.Number and
            ' Err.Description here describe ex.
            blnResult = False
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFolderProperties")
        Finally
            ' Finally only drops references. Nothing is closed if an exception skipped the close
            ' calls above.
            objConnection = Nothing
            objRecordSet = Nothing
            strLocalPath = Nothing
        End Try
        Return blnResult
    End Function

    '/*********************************************************************
    '   Procedure     : StoreBasicFolderPropertiesInSQL
    '   Description   : Store the basic properties of a folder in the SQL Server database.
    ' *********************************************************************/
    Private Function StoreBasicFolderPropertiesInSQL(ByVal strTableName As String, ByVal strHostName As String, ByVal strShareName As String, ByVal strSubFolders As String, ByVal strFolderPath As String, ByVal strOwner As String, ByVal strSecurity As String, ByVal strInherited As String) As Boolean
        Dim blnResult As Boolean
        Dim objConnection As New SqlConnection()
        Dim objCommand As SqlCommand = Nothing
        Dim strSQL As String = String.Empty
        Dim strLocalPath As String = String.Empty
        Dim strInsertSQL As String

        Try
            ' Same conversion as the MDB branch, so both back ends store the same form of the
            ' folder path.
            GetSharePathFromUNCPathForStoring(strFolderPath, strLocalPath)
            strSQL = "SELECT * FROM [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo." & strTableName & " Where 1=2"
            ' The connection opens against "Master", but the insert names its database in a
            ' three-part name. On a computer called SRV1 the row goes to
            ' [NTFSSecurityAuditor-SRV1].dbo.<table> whatever database the connection starts in.
            If mGlob.OpenSQLConnection(objConnection, "Master") Then
                ' There is no column list, so the five values fill the table's columns by
                ' position. The table's insertable columns must match HostName, ShareName,
                ' SubFolders, FolderPath and Owner in that order.
                strInsertSQL = "Insert into [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo." & strTableName & " values (@HostName,@ShareName,@SubFolders,@FolderPath,@Owner)"
                objCommand = New SqlCommand(strInsertSQL, objConnection)
                ' If(x, String.Empty) turns Nothing into an empty string, so every parameter
                ' carries a value and empty text is stored instead of NULL.
                objCommand.Parameters.AddWithValue("@HostName", If(strHostName, String.Empty))
                objCommand.Parameters.AddWithValue("@ShareName", If(strShareName, String.Empty))
                objCommand.Parameters.AddWithValue("@SubFolders", If(strSubFolders, String.Empty))
                objCommand.Parameters.AddWithValue("@FolderPath", If(strLocalPath, String.Empty))
                objCommand.Parameters.AddWithValue("@Owner", If(strOwner, String.Empty))
                ' A failed insert raises a SqlException, which jumps to the Catch and leaves the
                ' result False.
                objCommand.ExecuteNonQuery()
                If Err.Number <> 0 Then
                    objCommand.Cancel()
                    blnResult = False
                    mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFolderPropertiesInSQL")
                End If
                blnResult = True
            End If
            ' This close runs only when no exception occurred.
            mGlob.CloseSQLConnection(objConnection, True)
        Catch ex As Exception
            blnResult = False
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFolderPropertiesInSQL")
        Finally
            objConnection = Nothing
            objCommand = Nothing
            strLocalPath = Nothing
        End Try
        Return blnResult
    End Function

    '/*********************************************************************
    '   Procedure     : StoreBasicFolderSecurity
    '   Description   : Store a permission entry of a folder in the report database.
    ' *********************************************************************/
    Private Function StoreBasicFolderSecurity(ByVal strTableName As String, ByVal strHostName As String, ByVal strShareName As String, ByVal strFolderName As String, ByVal strFolderPath As String, ByVal strUserName As String, ByVal strSecurity As String, ByVal strInherited As String, ByVal strApplyTo As String, ByVal strAccountType As String, ByVal strAccessType As String, ByVal strSID As String, ByVal strMemberOf As String) As Boolean
        Dim objConnection, objRecordSet As Object
        ' Starts False. The Catch below does not reset it, so an exception after a successful
        ' Update, for example while closing, still returns True.
        Dim blnResult As Boolean = False
        objConnection = Nothing
        objRecordSet = Nothing
        Dim strSQL As String = String.Empty
        Dim strLocalPath As String = String.Empty

        Try
            ' Same back-end switch as StoreBasicFolderProperties: MDB writes to the local
            ' report file, anything else goes to SQL Server.
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = modGlobal.DatabaseType.MDB Then
                ' As in the properties writer, the converted local path is stored in SecFolderPath
                ' instead of the UNC path.
                GetSharePathFromUNCPathForStoring(strFolderPath, strLocalPath)
                If mGlob.OpenConnection(objConnection, Me.CurrentPath("ARKBR.ark")) Then
                    strSQL = "SELECT * FROM " & strTableName & " Where 1=2"
                    If mGlob.OpenRecordSet(objRecordSet, strSQL, objConnection, modGlobal.CursorTypeEnum.adOpenForwardOnly, modGlobal.LockTypeEnum.adLockOptimistic, modGlobal.CursorLocationEnum.adUseServer) Then
                        ' The security table uses its own column names (SecShareName,
                        ' SecFolderName, SecFolderPath), which differ from the properties table's.
                        objRecordSet.AddNew()
                        objRecordSet("Host Name") = strHostName
                        objRecordSet("SecShareName") = strShareName
                        objRecordSet("SecFolderName") = strFolderName
                        objRecordSet("SecFolderPath") = strLocalPath
                        objRecordSet("User Name") = strUserName
                        objRecordSet("Security") = strSecurity
                        objRecordSet("Inherited") = strInherited
                        objRecordSet("Apply To") = strApplyTo
                        objRecordSet("Access Type") = strAccessType
                        objRecordSet("SID") = strSID
                        objRecordSet("Account Type") = strAccountType
                        objRecordSet("Member of") = strMemberOf
                        If Err.Number <> 0 Then
                            blnResult = False
                            objRecordSet.CancelUpdate()
                            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFolderSecurity-Storedata")
                        End If
                        objRecordSet.Update()
                        blnResult = True
                    End If
                    mGlob.CloseRecordset(objRecordSet, True)
                End If
                mGlob.CloseConnection(objConnection)
            Else
                ' The SQL twin takes the same thirteen arguments in the same order.
                blnResult = StoreBasicFolderSecuritySQL(strTableName, strHostName, strShareName, strFolderName, strFolderPath, strUserName, strSecurity, strInherited, strApplyTo, strAccountType, strAccessType, strSID, strMemberOf)
            End If
        Catch ex As Exception
            ' The result is not changed here, so it stays whatever value it had when the exception
            ' was thrown.
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFolderSecurity")
        Finally
            objConnection = Nothing
            objRecordSet = Nothing
            strLocalPath = Nothing
        End Try
        Return blnResult
    End Function

    '/*********************************************************************
    '   Procedure     : StoreBasicFolderSecuritySQL
    '   Description   : Store a permission entry of a folder in the SQL Server database.
    ' *********************************************************************/
    Private Function StoreBasicFolderSecuritySQL(ByVal strTableName As String, ByVal strHostName As String, ByVal strShareName As String, ByVal strFolderName As String, ByVal strFolderPath As String, ByVal strUserName As String, ByVal strSecurity As String, ByVal strInherited As String, ByVal strApplyTo As String, ByVal strAccountType As String, ByVal strAccessType As String, ByVal strSID As String, ByVal strMemberOf As String) As Boolean
        Dim objConnection As SqlConnection
        Dim objCommand As SqlCommand = Nothing
        Dim blnResult As Boolean = False
        objConnection = New SqlConnection()
        Dim strInsertSQL As String
        Dim strSQL As String = String.Empty
        Dim strLocalPath As String = String.Empty
        strInsertSQL = String.Empty

        Try
            GetSharePathFromUNCPathForStoring(strFolderPath, strLocalPath)
            strSQL = "SELECT * FROM [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo." & strTableName & " Where 1=2"
            ' Unlike the properties insert, this connection opens directly on the
            ' NTFSSecurityAuditor-<computer name> database. The table name is still fully
            ' qualified.
            If mGlob.OpenSQLConnection(objConnection, "NTFSSecurityAuditor-" & My.Computer.Name) Then
                ' The explicit column list pairs each parameter with its column by name, so the
                ' table's column order does not matter. It also does not matter that the signature
                ' lists account type before access type while the list does the reverse.
                strInsertSQL = "Insert into [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo." & strTableName & "([Host Name],[SecShareName],[SecFolderName],[SecFolderPath],[User Name],[Security] ,[Inherited],[Apply To],[Access Type],[SID],[Account Type],[Member of]) values (@HostName,@ShareName,@FolderName,@FolderPath,@UserName,@Security,@Inherited,@ApplyTo,@AccessType,@SID,@AccountType,@MemberOf )"
                objCommand = New SqlCommand(strInsertSQL, objConnection)
                ' Nothing becomes an empty string for every parameter, as in the properties
                ' insert.
                objCommand.Parameters.AddWithValue("@HostName", If(strHostName, String.Empty))
                objCommand.Parameters.AddWithValue("@ShareName", If(strShareName, String.Empty))
                objCommand.Parameters.AddWithValue("@FolderName", If(strFolderName, String.Empty))
                objCommand.Parameters.AddWithValue("@FolderPath", If(strLocalPath, String.Empty))
                objCommand.Parameters.AddWithValue("@UserName", If(strUserName, String.Empty))
                objCommand.Parameters.AddWithValue("@Security", If(strSecurity, String.Empty))
                objCommand.Parameters.AddWithValue("@Inherited", If(strInherited, String.Empty))
                objCommand.Parameters.AddWithValue("@ApplyTo", If(strApplyTo, String.Empty))
                objCommand.Parameters.AddWithValue("@AccessType", If(strAccessType, String.Empty))
                objCommand.Parameters.AddWithValue("@SID", If(strSID, String.Empty))
                objCommand.Parameters.AddWithValue("@AccountType", If(strAccountType, String.Empty))
                objCommand.Parameters.AddWithValue("@MemberOf", If(strMemberOf, String.Empty))
                ' A failing insert throws to the Catch, and the result stays False.
                objCommand.ExecuteNonQuery()
                If Err.Number <> 0 Then
                    blnResult = False
                    objCommand.Cancel()
                    mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFolderSecuritySQL")
                End If
                blnResult = True
            End If
            mGlob.CloseSQLConnection(objConnection, True)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFolderSecuritySQL")
        Finally
            objConnection = Nothing
            objCommand = Nothing
            strLocalPath = Nothing
        End Try
        Return blnResult
    End Function

    '/*********************************************************************
    '   Procedure     : GetSharePermisisonsForFiles
    '   Description   : Find the NTFS permissions for files/folders.
    '   Parameters    :  varShareFoldersList - The paths of the different files/folders
    '                    varEnumShareFolderslevel - The flag for including subfolders
    '                    varSubFolderlevelList - The number of subfolders to be searched
    '                                            for permissions.
    ' *********************************************************************/
    Public Sub GetSharePermisisonsForFiles(ByVal varShareFoldersList() As Object, ByVal varEnumShareFolderslevel() As Object, ByVal varSubFolderlevelList() As Object, ByVal strTableName1 As String, ByVal strTableName2 As String, ByVal blnHideIdenticalPermissons As Boolean, ByVal varShareDomainList() As Object)
        Dim strSharePath As String = String.Empty
        Dim intLoopCount As Integer

        Try
            ' The two table names are kept on the instance rather than passed on, since
            ' GetSubFoldersAndfiles takes no table argument.
            Me.strMainTableName = strTableName1
            Me.strSecurityTableName = strTableName2

            'Perform the code for all the share/disks.
            For intLoopCount = 0 To varShareFoldersList.GetUpperBound(0) - 1
                ' The loop stops one short of the upper bound. With three entries (upper bound 2),
                ' only indexes 0 and 1 are processed.
                strSharePath = GetServerNameFromUNCPath(CStr(varShareFoldersList(intLoopCount)))
                ' The four arrays are parallel: entry i of each describes the same share. A value
                ' that CBool, CLng or CStr cannot convert throws into the Catch, which ends the
                ' whole loop and skips the remaining shares.
                GetSubFoldersAndfiles(strSharePath, CStr(varShareFoldersList(intLoopCount)), CBool(varEnumShareFolderslevel(intLoopCount)), CLng(varSubFolderlevelList(intLoopCount)), blnHideIdenticalPermissons, CStr(varShareDomainList(intLoopCount)))
            Next

        Catch ex As Exception
            ' One log line covers any failure in the loop, and the caller gets no error back.
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetSharePermissionsForFiles")
        End Try

    End Sub

    '/**************************************************************
    's Procedure: Called by: Find Folder Permissions
    '  Purpose  : to enumerate all the subfolders in a folder
    '  Inputs   : path of the folder
    '             blnCheckForSubDirectories - Indicates list subdirectories flag is checked
    '             lngSubFolderLevels - The sub folder levels to which the search is to be made
    '             blnHideIdenticalPermissons - Indicates to show permissions checkbox is checked
    ' *********************************************************************/
    Private Sub GetSubFoldersAndfiles(ByVal strServerName As String, ByVal strFolderPath As String, ByVal blnCheckForSubDirectories As Boolean, ByVal lngSubFolderLevels As Long, ByVal blnHideIdenticalPermissons As Boolean, ByVal strDomainName As String)
        Dim blnIsConnected As Boolean
        Dim blnIsFirstTime, blnSameDomain As Boolean
        Dim strdomainPart As String
        Dim intStatus As modGlobal.ConMGRConnectionStatus
        Dim objConnAsInfo, objWMIObjects As Object
        Dim colFolderList As New List(Of String)
        blnIsFirstTime = False
        Dim varConnectionStatus As Object
        Dim objError As Object = Nothing
        strdomainPart = String.Empty
        objWMIObjects = Nothing
        objConnAsInfo = Nothing
        blnSameDomain = False

        Try
            Dim objReportsBI As Object
            Dim varPath() As String
            Dim objConnAs As Object
            Dim strFolder As String

            ' Both fields point at the share path for the whole run of this share.
            Me.strReportRootFolder = strFolderPath
            Me.strShareFolder = strFolderPath

            ' blnSameDomain is True only when a domain was already assigned and the new one
            ' matches it, ignoring case. An empty previous domain never counts as the same.
            If Not (String.IsNullOrEmpty(Me.AssignedDomainName)) Then
                If (String.Equals(strDomainName, Me.AssignedDomainName, StringComparison.InvariantCultureIgnoreCase)) Then
                    blnSameDomain = True
                End If
            End If

            ' Credentials are cleared on every call, so a previous share's user name and password
            ' never carry over.
            Me.AssignedDomainName = strDomainName
            Me.strDomainUserName = String.Empty
            Me.strDomainPassword = String.Empty

            ' A domain controller is looked up only when membership is wanted, a domain is given
            ' and it differs from the previous share's. Otherwise AssignedDomainController keeps
            ' the value from the earlier lookup.
            If Me.IncludeMembership = True AndAlso Not (String.IsNullOrEmpty(strDomainName)) AndAlso blnSameDomain = False Then
                ' The late-bound COM object is created from its ProgID. If it cannot be created,
                ' the exception goes to the Catch and this share is skipped.
                objReportsBI = CreateObject("NTFSSecurityAuditorRPT.ARKStandardReports")
                objReportsBI.WndHandle = 0
                objReportsBI.ErrorLogFileName = Me.CurrentPath("NTFSSecurityAuditorErrorLog.Log")
                objReportsBI.DBFileName = Me.CurrentPath("Reports")
                varPath = strDomainName.Split("\"c)
                If varPath.Length > 0 Then
                    If Not (String.IsNullOrEmpty(varPath(0))) Then
                        strdomainPart = varPath(0).Remove(0, 1)
                    End If
                End If
                Me.AssignedDomainName = strDomainName
                Me.strDomainUserName = String.Empty
                Me.strDomainPassword = String.Empty
                objReportsBI.GetDCName(strDomainName, strServerName, Me.AssignedDomainController)
                objReportsBI = Nothing
                ' Every "\\" pair is removed and the result is trimmed, so "\\DC1 " becomes "DC1".
                Me.AssignedDomainController = Me.AssignedDomainController.Replace("\\", "").Trim()

                ' An empty controller name is only logged. Permission collection still goes ahead
                ' for this share.
                If Me.AssignedDomainController = "" Then
                    mGlob.WriteToLog(0, "Unable to find domain controller.The reported information may be incorrect", "Built-in Reports", "FindSubFolderPermissions")
                End If
            End If

            If Me.IncludeMembership = True Then
                If Not (String.IsNullOrEmpty(Me.AssignedDomainName)) Then
                    ' Stored credentials for the domain are fetched first. The connection-manager
                    ' path below runs only if none come back.
                    NTFSAuditorCommon.ADConnectionManager.GetUserNamePasswordForDomain(Me.AssignedDomainName, Me.strDomainUserName, Me.strDomainPassword)
                End If
                intStatus = modGlobal.ConMGRConnectionStatus.ConMGRConnectionStatusNotConnected
                blnIsFirstTime = True
                ' The interactive flag is the string "Y", compared case-sensitively.
                If (Me.IsInteractive = "Y") Then
                    ' And does not short-circuit, so HasRights() is called even when credentials
                    ' were found. The connection manager is used only when the user lacks rights
                    ' and both credentials are empty.
                    If (Not HasRights()) And String.IsNullOrEmpty(Me.strDomainUserName) And String.IsNullOrEmpty(Me.strDomainPassword) Then

                        ' The status is read before any credentials are taken from an existing
                        ' connection object for the domain.
                        varConnectionStatus = Me.objConnMgr.GetConnectionStatus(Me.AssignedDomainName)
                        objConnAs = Nothing
                        If (Me.objConnMgr.GetConnectionObject(Me.AssignedDomainName, objConnAs)) Then
                            Me.strDomainUserName = objConnAs.GetInfo(modGlobal.ConMGRProperty.ConMGRPropertyUserName)
                            Me.strDomainPassword = objConnAs.GetInfo(modGlobal.ConMGRProperty.ConMGRPropertyPassword)
                            objConnAs = Nothing
                        End If

                        ' If the recorded status is a cancelled login, no connection to the domain
                        ' controller is attempted.
                        If Not (varConnectionStatus = modGlobal.ConMGRProperty.ConMGRPropertyLoginCanceled) Then
                            ' Connects to the root\cimv2 WMI namespace on the domain controller.
                            ' The return value sets blnWmiConnected, and blnIsConnected reports
                            ' whether a connection was made.
                            Me.blnWmiConnected = ConnectToComputer(Me.objConnMgr, Me.AssignedDomainName, Me.AssignedDomainController, "root\cimv2", Me.strDomainUserName, Me.strDomainPassword, objWMIObjects, blnIsFirstTime, Me.MainWindowHandle, intStatus, blnIsConnected, objError)
                            If (blnIsConnected = True) Then
                                ' After a successful connection, the credentials are read again
                                ' from the connection object and overwrite those read before
                                ' connecting.
                                If (Me.objConnMgr.GetConnectionObject(Me.AssignedDomainName, objConnAsInfo)) Then
                                    Me.strDomainUserName = objConnAsInfo.GetInfo(modGlobal.ConMGRProperty.ConMGRPropertyUserName)
                                    Me.strDomainPassword = objConnAsInfo.GetInfo(modGlobal.ConMGRProperty.ConMGRPropertyPassword)
                                    objConnAsInfo = Nothing
                                End If
                            End If

                        End If
                    Else
                        ' With rights or stored credentials, the share is marked connected without
                        ' contacting the controller.
                        Me.blnWmiConnected = True
                    End If
                Else
                    'if Current user has admin rights then no need to
                    '   specify user name/ password
                    Me.blnHasRights = HasRights()
                End If
            End If
            'Insert folder name and path for traversing later
            SetReportsRichTextInfo(Me.strReportRootFolder, Me.strReportRootFolder, "")
            ' The root folder's permissions are always gathered first, before the depth choice
            ' below.
            GetFileObjectPermission(strServerName, Me.strReportRootFolder, blnHideIdenticalPermissons)

            ' A depth of 0 walks the whole tree, folders and files, from the root. Any other value
            ' limits the work to the folders that TraverseSubFolders puts into colFolderList.
            If lngSubFolderLevels = 0 Then
                'This call is to enumerate both folders & its files
                TraverseDirectoryWithFile(Me.strReportRootFolder, strServerName, blnHideIdenticalPermissons)
            Else
                'Get the list of folders which are at lngSubFolderLevels depth from the top folder.
                TraverseSubFolders(strFolderPath, lngSubFolderLevels, colFolderList)
                'Loop through the collection object to get the folder list to be searched.
                For Each strFolder In colFolderList
                    'Inserts the folders name in SQL table for later traversing
                    SetReportsRichTextInfo(Me.strReportRootFolder, Path.GetFileName(strFolder), "")

                    ' The top folder was already stored before the branch. String.Equals is
                    ' ordinal and case-sensitive, so a listed path that differs from Me.strReportRootFolder only in
                    ' case is stored a second time.
                    If Not String.Equals(Me.strReportRootFolder, strFolder) Then
                        ' Skipping the root avoids gathering its permissions a second time.
                        GetFileObjectPermission(strServerName, strFolder, blnHideIdenticalPermissons)
                    End If
                Next
            End If

            Exit Sub
        Catch ex As Exception
            ' Error number 5 is logged with the fixed text "Access is denied" instead of its own
            ' description. Any error ends the work for this share only.
            If (Err.Number = 5) Then
                mGlob.WriteToLog(Err.Number, "Access is denied", "Built-in Reports", "GetListedSubFilePermissions")
            Else
                mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetListedSubFilePermissions")
            End If
        Finally
        End Try
    End Sub


End Class
