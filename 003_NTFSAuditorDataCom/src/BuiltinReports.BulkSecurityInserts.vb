Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Data.SqlClient
Imports NTFSAuditorCommon
Imports System.Security
Imports System.Security.Principal
Imports System.Security.AccessControl
Imports System.Data.SqlClient.SqlException


Partial Public Class BuiltinReports

    ''' <summary>
    ''' Root folder path of the current search, set on entry to SearchSubFolderPermissions; it is
    ''' shown in the progress text and compared against each traversed subfolder so that the root is
    ''' not processed twice.
    ''' </summary>
    Private strAbsoluteFolderPath As String


    ''' <summary>
    ''' Writes one file-security row at once, over a connection opened for this call alone. The
    ''' seven columns are host, share, item name, the path derived from Section, account name,
    ''' effective permission and inherited/explicit type. Returns True only when the connection
    ''' opened and the insert ran without throwing; a failure to open returns False without a log
    ''' entry.
    ''' </summary>
    Private Function StoreFileSecuritySQl(ByVal strTableName As String, _
                                          ByVal HostName As String, _
                                          ByVal SecShareName As String, _
                                          ByVal SecFolderFileName As String, _
                                          ByVal Section As String, _
                                          ByVal ADName As String, _
                                          ByVal EffectivePermission As String, _
                                          ByVal ADDomain As String, _
                                          ByVal ADType As String, _
                                          ByVal TypeInheritedExplicit As String) As Boolean
        ' Starts as False so that an early exit through the Catch still reports failure.
        StoreFileSecuritySQl = False

        Dim p_SQLConnection As New SqlConnection
        Dim p_SQLInsertCommand As SqlCommand

        Dim strSqlquery As String = String.Empty
        Dim strTableQuery As String = String.Empty
        Dim strFullFolderFileName As String = String.Empty

        Try
            ' strFullFolderFileName is read afterwards as the value of the path column, so this
            ' call is expected to fill it from Section.
            GetSharePathFromUNCPathForStoring(Section, strFullFolderFileName)

            strTableQuery = "SELECT * FROM [NTFSSecurityAuditor-" & _
           My.Computer.Name & "].dbo." & strTableName & " Where 1=2"

            ' The database name is per machine: on a computer named SRV01 the catalog is
            ' [NTFSSecurityAuditor-SRV01]. The same name is used in the Insert text, so the
            ' statement targets the catalog that was just opened.
            If OpenSQLConnection(p_SQLConnection, "NTFSSecurityAuditor-" & My.Computer.Name) = True Then
                strSqlquery = "Insert into [NTFSSecurityAuditor-" & _
                My.Computer.Name & "].dbo." & _
                strTableName & _
                "([Host Name],[SecShareName],[SecFolder/FileName],[SecFolder/FilePath],[User/Group Name],[Effective Permissions] ,[Type (Inherited & Explicit)]) values (" & _
                Quotes(HostName) & "," & _
                Quotes(SecShareName) & "," & _
                Quotes(SecFolderFileName) & "," & _
                Quotes(strFullFolderFileName) & "," & _
                Quotes(ADName) & "," & _
                Quotes(EffectivePermission) & "," & _
                Quotes(TypeInheritedExplicit) & " )"

                ' The command is bound to the connection opened above, which the Finally block
                ' closes after execution.
                p_SQLInsertCommand = New SqlCommand(strSqlquery, p_SQLConnection)

                p_SQLInsertCommand.ExecuteNonQuery()
                If Err.Number <> 0 Then
                    StoreFileSecuritySQl = False
                    p_SQLInsertCommand.Cancel()

                    WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFileSecuirtySQl(Storedata)")
                End If
                ' This line is reached only if ExecuteNonQuery returned; an exception jumps to the
                ' Catch block, and the result stays False there.
                StoreFileSecuritySQl = True
            End If

            ' Leaves the Try so the Finally block runs at once.
            Exit Try

        Catch exerror As Exception
            ' The Err object carries the caught exception's number and text, so the log gets them
            ' without reading exerror.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFileSecuirtySQl")
            Exit Try
        Finally
            ' Runs on every path, including when OpenSQLConnection failed, so a half-opened
            ' connection is also passed to CloseSQLConnection.
            CloseSQLConnection(p_SQLConnection, True)
            p_SQLConnection = Nothing
            p_SQLInsertCommand = Nothing
            strTableQuery = Nothing
            strFullFolderFileName = Nothing
        End Try

    End Function




    ''' <summary>
    ''' Builds, but does not run, the insert for one folder row and appends it to strQueries so that
    ''' many rows can go out later in one InsertBulkFolderSecuritySQL call. Unlike the file variants
    ''' it targets the [SecFolderName] and [SecFolderPath] columns, so it must only be used with a
    ''' folder-security table.
    ''' </summary>
    Private Function CreateFolderBulkInsertQuery(ByVal strTableName As String, _
                                          ByVal HostName As String, _
                                          ByVal SecShareName As String, _
                                          ByVal SecFolderFileName As String, _
                                          ByVal Section As String, _
                                          ByVal ADName As String, _
                                          ByVal EffectivePermission As String, _
                                          ByVal ADDomain As String, _
                                          ByVal ADType As String, _
                                          ByVal TypeInheritedExplicit As String, _
                                          ByRef strQueries As List(Of String)) As Boolean
        ' Stays False if building the text throws, in which case nothing is added to the list.
        CreateFolderBulkInsertQuery = False

        Dim strSqlquery As String = String.Empty
        Dim strTableQuery As String = String.Empty
        Dim strFullFolderFileName As String = String.Empty

        Try
            ' Fills strFullFolderFileName, the value that goes into the [SecFolderPath] column.
            GetSharePathFromUNCPathForStoring(Section, strFullFolderFileName)

            strTableQuery = "SELECT * FROM [NTFSSecurityAuditor-" & _
            My.Computer.Name & "].dbo." & strTableName & " Where 1=2"

            strSqlquery = "Insert into [NTFSSecurityAuditor-" & _
            My.Computer.Name & "].dbo." & _
            strTableName & _
             "([Host Name],[SecShareName],[SecFolderName],[SecFolderPath],[User/Group Name],[Effective Permissions] ,[Type (Inherited & Explicit)]) values (" & _
             Quotes(HostName) & "," & _
             Quotes(SecShareName) & "," & _
             Quotes(SecFolderFileName) & "," & _
             Quotes(strFullFolderFileName) & "," & _
             Quotes(ADName) & "," & _
             Quotes(EffectivePermission) & "," & _
             Quotes(TypeInheritedExplicit) & " )"

            ' The caller's list is changed in place; each successful call adds exactly one
            ' statement, in call order.
            strQueries.Add(strSqlquery)

            ' True means the statement is in the list, not that anything has reached the database.
            CreateFolderBulkInsertQuery = True

            Exit Try

        Catch exerror As Exception

            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "CreateFolderBulkInsertQuery")
            Exit Try
        End Try
    End Function


    ''' <summary>
    ''' Executes statement text that the caller has already built, typically from the queries
    ''' collected by CreateFolderBulkInsertQuery, in a single ExecuteNonQuery on a fresh connection.
    ''' The text is run exactly as given.
    ''' </summary>
    Private Function InsertBulkFolderSecuritySQL(ByVal strTableName As String, ByVal strSQL As String) As Boolean
        InsertBulkFolderSecuritySQL = False

        Dim p_SQLConnection As New SqlConnection
        Dim p_SQLInsertCommand As SqlCommand

        Dim strSqlquery As String = String.Empty
        Dim strTableQuery As String = String.Empty

        Try
            strTableQuery = "SELECT * FROM [NTFSSecurityAuditor-" & _
            My.Computer.Name & "].dbo." & strTableName & " Where 1=2"

            ' If the connection does not open, the batch is not sent and the method returns False.
            If OpenSQLConnection(p_SQLConnection, "NTFSSecurityAuditor-" & My.Computer.Name) = True Then
                p_SQLInsertCommand = New SqlCommand(strSQL, p_SQLConnection)

                p_SQLInsertCommand.ExecuteNonQuery()
                If Err.Number <> 0 Then
                    InsertBulkFolderSecuritySQL = False
                    p_SQLInsertCommand.Cancel()

                    WriteToLog(Err.Number, Err.Description, "Built-in Reports", "InsertBulkFolderSecuritySQL")
                End If
                ' Reached only when ExecuteNonQuery did not throw, so True means the whole batch
                ' text executed.
                InsertBulkFolderSecuritySQL = True
            End If

            Exit Try

        Catch exerror As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "InsertBulkFolderSecuritySQL")
            Exit Try
        Finally
            ' The connection is closed on success, on failure and when opening failed.
            CloseSQLConnection(p_SQLConnection, True)
            p_SQLConnection = Nothing
            p_SQLInsertCommand = Nothing
            strSqlquery = Nothing
        End Try

    End Function


    ''' <summary>
    ''' File counterpart of CreateFolderBulkInsertQuery. It uses the same [SecFolder/FileName] and
    ''' [SecFolder/FilePath] columns as StoreFileSecuritySQl, so its rows match those written one at
    ''' a time. It appends exactly one statement per successful call.
    ''' </summary>
    Private Function CreateFileSecBulkInsertQuery(ByVal strTableName As String, _
                                          ByVal HostName As String, _
                                          ByVal SecShareName As String, _
                                          ByVal SecFolderFileName As String, _
                                          ByVal Section As String, _
                                          ByVal ADName As String, _
                                          ByVal EffectivePermission As String, _
                                          ByVal ADDomain As String, _
                                          ByVal ADType As String, _
                                          ByVal TypeInheritedExplicit As String, _
                                          ByRef strQueries As List(Of String)) As Boolean
        CreateFileSecBulkInsertQuery = False

        Dim strSqlquery As String = String.Empty
        Dim strTableQuery As String = String.Empty
        Dim strFullFolderFileName As String = String.Empty

        Try
            ' Supplies the [SecFolder/FilePath] value from Section.
            GetSharePathFromUNCPathForStoring(Section, strFullFolderFileName)

            strTableQuery = "SELECT * FROM [NTFSSecurityAuditor-" & _
           My.Computer.Name & "].dbo." & strTableName & " Where 1=2"

            strSqlquery = "Insert into [NTFSSecurityAuditor-" & _
            My.Computer.Name & "].dbo." & strTableName & _
             "([Host Name],[SecShareName],[SecFolder/FileName],[SecFolder/FilePath],[User/Group Name],[Effective Permissions] ,[Type (Inherited & Explicit)]) values (" & _
             Quotes(HostName) & "," & _
             Quotes(SecShareName) & "," & _
             Quotes(SecFolderFileName) & "," & _
             Quotes(strFullFolderFileName) & "," & _
             Quotes(ADName) & "," & _
             Quotes(EffectivePermission) & "," & _
             Quotes(TypeInheritedExplicit) & " )"

            ' The list keeps insertion order, and a later batch execution runs the statements in
            ' that order.
            strQueries.Add(strSqlquery)

            CreateFileSecBulkInsertQuery = True

            Exit Try

        Catch exerror As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "CreateFileSecBulkInsertQuery")
            Exit Try
        Finally
            strTableQuery = Nothing
            strFullFolderFileName = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Runs a caller-built batch of file-security inserts (see CreateFileSecBulkInsertQuery) over
    ''' its own connection. Returns True only when the connection opened and the text executed
    ''' without an exception.
    ''' </summary>
    Private Function InsertBulkFileSecurity(ByVal strTableName As String, ByVal strSQL As String) As Boolean
        InsertBulkFileSecurity = False
        Dim p_SQLConnection As New SqlConnection
        Dim p_SQLInsertCommand As SqlCommand

        Dim strTableQuery As String = String.Empty
        Dim strSqlquery As String = String.Empty
        Try
            strTableQuery = "SELECT * FROM [NTFSSecurityAuditor-" & _
           My.Computer.Name & "].dbo." & strTableName & " Where 1=2"

            If OpenSQLConnection(p_SQLConnection, "NTFSSecurityAuditor-" & My.Computer.Name) = True Then
                p_SQLInsertCommand = New SqlCommand(strSQL, p_SQLConnection)

                p_SQLInsertCommand.ExecuteNonQuery()
                If Err.Number <> 0 Then
                    InsertBulkFileSecurity = False
                    p_SQLInsertCommand.Cancel()
                    WriteToLog(Err.Number, Err.Description, "Built-in Reports", "InsertBulkFileSecurity(Storedata)")
                End If
                ' Set only after ExecuteNonQuery returned normally; exceptions leave the result
                ' False.
                InsertBulkFileSecurity = True
            End If

            Exit Try

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "InsertBulkFileSecurity")
            Exit Try
        Finally
            CloseSQLConnection(p_SQLConnection, True)
            p_SQLConnection = Nothing
            p_SQLInsertCommand = Nothing
            strTableQuery = Nothing
            strSqlquery = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Entry point of a folder search. It records the root, stores the root folder's own
    ''' permissions, then walks below it in one of two ways. With lSubFolderLevel = 0, the walk is
    ''' handed to ProcessDirectory, which receives bEnumSubFolder. Otherwise TraverseSubFolders
    ''' first fills a list of folders down to that level, and each of them is processed in turn.
    ''' </summary>
    Public Sub SearchSubFolderPermissions(ByVal strServerName As String, _
                                           ByVal strFolderPath As String, _
                                           ByVal bEnumSubFolder As Boolean, _
                                           ByVal lSubFolderLevel As Long, _
                                           ByVal bhidesameperm As Boolean, _
                                           ByVal DomainName As String)
        Dim SubFolderCol As New List(Of String)

        Dim bBuiltin As Boolean = False

        Dim objDirectoryInfo As Object = Nothing
        Dim objShareInfo As Object = Nothing
        Dim objFindFiles As Object = Nothing
        Dim strFolderPermission As String = String.Empty
        Try
            ' All three fields are set to the root before any processing, because
            ' ProcessFolderLevelPermissions derives the share name and the host-name branch from
            ' strShareFolder.
            strAbsoluteFolderPath = strFolderPath
            strShareFolder = strFolderPath
            strReportRootFolder = strFolderPath
            'Get Absolute path folder permission on the folder
            SetReportsRichTextInfo(strAbsoluteFolderPath, strAbsoluteFolderPath, "")

            'Enum folder level
            ProcessFolderLevelPermissions(strServerName, strAbsoluteFolderPath, bhidesameperm)

            ' Zero selects the unlimited path; any other value is passed as a depth to
            ' TraverseSubFolders.
            If lSubFolderLevel = 0 Then
                'PROC 1:Without Subfolder level specified
                Call ProcessDirectory(bEnumSubFolder, strAbsoluteFolderPath, strServerName, bhidesameperm)
            Else
                'PROC 2:With Subfolder level specified

                TraverseSubFolders(strFolderPath, lSubFolderLevel, SubFolderCol)

                ' SubFolderCol is filled completely before this loop starts, so the folder set is
                ' fixed while permissions are being read.
                For Each strFolder As String In SubFolderCol
                    ' The progress text shows only the last path segment, for example "Sales" for
                    ' \\srv\share\Sales, and is updated even for an entry that is then skipped.
                    SetReportsRichTextInfo(strAbsoluteFolderPath, Path.GetFileName(strFolder), "")

                    ' The root was already processed above. The comparison ignores case, so a list
                    ' entry that differs from the root only in letter case is still skipped.
                    If Not String.Equals(strFolder, strAbsoluteFolderPath, StringComparison.InvariantCultureIgnoreCase) = True Then
                        'Enum folder level
                        ProcessFolderLevelPermissions(strServerName, strFolder, bhidesameperm)
                    End If
                Next
            End If

            Exit Try

        Catch exerror As Exception
            ' Error 5 is logged with fixed access-denied text instead of the system description.
            If Err.Number = 5 Then
                WriteToLog(Err.Number, "Acess is denied", "Built-in Reports", "SearchSubFolderPermissions")
            Else
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchSubFolderPermissions")
            End If
            Exit Try
        End Try

    End Sub
    ''' <summary>
    ''' Reads one folder's security descriptor through NetworkHost, resolves its owner and
    ''' share/folder names, and then stores either its full per-principal rows or a single
    ''' same-as-parent row. IsEqualACE decides which.
    ''' </summary>
    Private Sub ProcessFolderLevelPermissions(ByVal strServerName As String, _
                                ByVal strFolder As String, _
                                ByVal bHideSamePerm As Boolean)
        Dim objredirectorySecurity As DirectorySecurity = Nothing
        Dim folderaccessRules As AuthorizationRuleCollection = Nothing

        Dim strHostName As String = String.Empty
        Dim strSharename As String = String.Empty
        Dim strAbsoluteFolderName As String = String.Empty
        Dim strADDomain As String = String.Empty
        Dim strTypeExplicitInheritedPermission As String = String.Empty
        Dim strADType As String = String.Empty
        Dim strADName As String = String.Empty
        Dim strOwnerName As String = String.Empty
        Dim fileSecurity As FileSecurity = Nothing
        Try
            objredirectorySecurity = NetworkHost.GetDirectorySecurity(strFolder)
            ' Both explicit and inherited rules are requested, with identities as SIDs rather than
            ' account names.
            folderaccessRules = objredirectorySecurity.GetAccessRules(True, True, GetType(SecurityIdentifier))

            Call GetOwnerName(objredirectorySecurity, strServerName, strOwnerName)
            ' The share name comes from the strShareFolder field, not from strFolder, so every
            ' folder under one root is recorded under the same share name.
            strSharename = GetShareFolderNameFromUNCPath(strShareFolder)
            strSharename = Path.GetFileName(strSharename)

            'Determine whether folder is original folder or symbolic link
            If (String.Equals(strShareFolder, _
                              strFolder)) Then
                ' This comparison is ordinal and case-sensitive, unlike the root check in
                ' SearchSubFolderPermissions. When it matches, the host name is the share root
                ' path itself.
                strHostName = strShareFolder

                'Get share name from uNC path
                strAbsoluteFolderName = GetShareFolderNameFromUNCPath(strFolder)
                strAbsoluteFolderName = Path.GetFileName(strAbsoluteFolderName)
            Else
                strHostName = GetShareFolderNameFromUNCPath(strFolder)
                ' The host name becomes the directory part of the value returned by
                ' GetShareFolderNameFromUNCPath, with forward slashes turned into backslashes and
                ' a leading "\\" added.
                strHostName = Path.GetDirectoryName(strHostName).Replace("/", "\")
                strHostName = "\\" & strHostName

                'Get share name from uNC path
                strAbsoluteFolderName = GetShareFolderNameFromUNCPath(strFolder)
                strAbsoluteFolderName = Path.GetFileName(strAbsoluteFolderName)
            End If

            ' When the folder's entries differ from what IsEqualACE compares against, the full
            ' rows are written. Otherwise only a marker row is written, or nothing at all.
            If Not IsEqualACE(strFolder) Then

                ' Per-principal rows are written only after the main folder row has been saved
                ' successfully, so a failed main row leaves no orphaned principal rows.
                If SaveSearchTodb(MainTable, _
                                    strServerName, _
                                    strSharename, _
                                    strAbsoluteFolderName, _
                                    strFolder, _
                                    strOwnerName, _
                                    "", "") Then
                    'Get only one SID Propogate to all
                    SeperatePrincipalsFromAceListUsingDictionary(strSharename, _
                                            strAbsoluteFolderName, _
                                            strFolder, _
                                            strServerName, _
                                            strOwnerName)
                End If

            Else
                ' With bHideSamePerm set, a folder whose entries match gets no rows at all.
                If Not bHideSamePerm Then
                    ' The account and domain both carry the SAME_AS_PARENT marker, and the type is
                    ' YES, for the single summary row.
                    strADName = SAME_AS_PARENT
                    strADDomain = SAME_AS_PARENT
                    strTypeExplicitInheritedPermission = YES

                    ' Here the main row's result is not checked; the summary permission row below
                    ' is stored either way.
                    SaveSearchTodb(MainTable, _
                                            strServerName, _
                                            strSharename, _
                                            strAbsoluteFolderName, _
                                            strFolder, _
                                            strOwnerName, _
                                            "", strADDomain)

                    ' Stored with TYPE_FOLDER and empty permission fields, so this is the only
                    ' permission row for such a folder.
                    StoreSearchBasicPermission(strADDomain, _
                                    strSharename, _
                                    strAbsoluteFolderName, _
                                    strFolder, _
                                    strServerName, _
                                    strADName, "", "", _
                                    strTypeExplicitInheritedPermission, _
                                    TYPE_FOLDER)
                End If

            End If

            Exit Try

        Catch ex As Exception
            ' Access-denied (5) is logged with fixed text; the log entry is labelled
            ' GetFolderListedPermissions in both branches.
            If Err.Number = 5 Then
                WriteToLog(Err.Number, "Access is denied", "Built-in Reports", "GetFolderListedPermissions")
            Else
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetFolderListedPermissions")
            End If

            Exit Try
        Finally

            ' Drops the security objects and working strings whether the folder succeeded or
            ' failed.
            objredirectorySecurity = Nothing
            folderaccessRules = Nothing
            strHostName = Nothing
            strAbsoluteFolderName = Nothing
            strADName = Nothing
            strADType = Nothing
            strTypeExplicitInheritedPermission = Nothing
            strADDomain = Nothing
        End Try

    End Sub


End Class
