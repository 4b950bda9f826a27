' Copies a scheduled task's permission-report settings from the source database at strTempDbPath
' into the destination database at strPermissionsDbPath, with every destination delete and insert
' inside one transaction on the destination connection. strDbType picks which side is filtered by
' task name. For "Temp", only the task's source rows are read and the destination tables are
' emptied. Otherwise every source row is read and only the task's destination rows are deleted.
' Report-level options and host enumeration rows are copied whatever the flags say, account rows
' only when blnFromConsole is set, and shared-folder rows only when blnIsSharePermReport is set.
' Errors are logged, roll the transaction back and fall through to shared cleanup.
Imports NTFSAuditorCommon

Namespace ReportScheduling
Partial Module DatabaseHelper
    '----------------------------------------------------------------------------------
    ' Description: Moves the associated information with permission report options 
    ' for task to new database
    '------------------------------------------------------------------------------------
    Private Sub MoveReportSettingsForTask(ByRef strDbType As String, ByRef strTempDbPath As String, ByRef strPermissionsDbPath As String, Optional ByVal strTaskName As String = "", Optional ByVal blnFromConsole As Boolean = False, Optional ByVal blnIsSharePermReport As Boolean = False)
        ' Any runtime error from here on jumps to ErrHandler, which rolls back if needed and
        ' resumes at endofthis, so the sub returns normally to its caller even after a failure.
        On Error GoTo ErrHandler
        Dim OldConn As Object
        Dim NewConn As Object
        Dim OldRs As Object
        Dim NewRs As Object
        ' True only between BeginTrans and CommitTrans, so the handler calls RollbackTrans only on
        ' a transaction that is still open.
        Dim blnInTrans As Boolean = False
        ' Starting every ADO variable as Nothing lets the cleanup block tell which objects were
        ' actually created if an error stops this sequence part-way.
        OldConn = Nothing
        NewConn = Nothing
        OldRs = Nothing
        NewRs = Nothing
        OldConn = CreateObject("ADODB.Connection")
        NewConn = CreateObject("ADODB.Connection")
        ' OldRs is reused for each source table in turn, and each block closes it before the next
        ' OpenRecordSet; NewRs is only created for the shared-folder copy.
        OldRs = CreateObject("ADODB.Recordset")

        Dim strSelectFromAccountsTable As String
        Dim strSelectFromSharedFoldersTable As String
        Dim strSelectFromEnumObjectsTypeTable As String
        Dim strInsertIntoReportParamsTable As String
        Const Const_AccountsList = "tblAccountsList"
        Const Const_SharedFoldersList = "tblSharedFoldersList"
        Const Const_HostsListForObjectEnum = "tblHostsListForObjectEnum"
        Const Const_FolderPermReportParams = "tblFolderPermReportLevelOptions"

        ' The opens are nested: if the source fails to open, the destination is never touched, and
        ' if the destination fails, no transaction starts and only the source is closed.
        If OpenConnection(OldConn, strTempDbPath) Then
            If OpenConnection(NewConn, strPermissionsDbPath) Then
                ' The transaction starts before the deletes so that clearing old rows and writing
                ' new ones commit or roll back as a single unit.
                NewConn.BeginTrans()
                blnInTrans = True
                ' Any other strDbType value, including an empty one, takes the Else branch.
                If strDbType = "Temp" Then
                    strSelectFromAccountsTable = "Select * from " & Const_AccountsList & " Where [TaskName] = " & Quotes(strTaskName)
                    strSelectFromSharedFoldersTable = "Select * from " & Const_SharedFoldersList & _
                    " Where [TaskName] = " & Quotes(strTaskName)

                    strSelectFromEnumObjectsTypeTable = "Select * from " & Const_HostsListForObjectEnum & _
                    " Where [TaskName] = " & Quotes(strTaskName)
                    strInsertIntoReportParamsTable = "SELECT * FROM " & Const_FolderPermReportParams & _
                    " WHERE [TaskName] = " & Quotes(strTaskName)

                    ' Deleting before the inserts below makes the copy replace the task's
                    ' settings rather than add to them.
                    NewConn.Execute("Delete from " & Const_AccountsList, , adExecuteNoRecords)
                    NewConn.Execute("Delete from " & Const_SharedFoldersList, , adExecuteNoRecords)
                    NewConn.Execute("Delete from " & Const_HostsListForObjectEnum, , adExecuteNoRecords)
                    NewConn.Execute("DELETE FROM " & Const_FolderPermReportParams, , adExecuteNoRecords)
                Else
                    ' Here every source row is read, whatever its task, but only rows of
                    ' strTaskName are cleared in the destination, so other tasks' destination rows
                    ' survive the copy.
                    strSelectFromAccountsTable = "Select * from " & Const_AccountsList
                    strSelectFromSharedFoldersTable = "Select * from " & Const_SharedFoldersList
                    strSelectFromEnumObjectsTypeTable = "Select * from " & Const_HostsListForObjectEnum
                    strInsertIntoReportParamsTable = "SELECT * FROM " & Const_FolderPermReportParams

                    NewConn.Execute("Delete from " & Const_AccountsList & " Where [TaskName] =" & Quotes(strTaskName), , adExecuteNoRecords)
                    NewConn.Execute("Delete from " & Const_SharedFoldersList & " Where [TaskName] =" & Quotes(strTaskName), , adExecuteNoRecords)
                    NewConn.Execute("Delete from " & Const_HostsListForObjectEnum & " Where [TaskName] =" & Quotes(strTaskName), , adExecuteNoRecords)
                    NewConn.Execute("DELETE FROM " & Const_FolderPermReportParams & " WHERE [TaskName] = " & Quotes(strTaskName), , adExecuteNoRecords)


                End If
                ' Report-level options are copied first and regardless of the flags; a
                ' forward-only, read-only cursor is enough because each row is read once.
                If OpenRecordSet(OldRs, strInsertIntoReportParamsTable, OldConn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly) Then
                    Do While Not OldRs.EOF
                        ' When strTaskName is given, TaskName is written as strTaskName rather
                        ' than copied from the source row. When it is empty, the column is left
                        ' out of the insert and gets whatever default the table defines.
                        If (Not ISEmpty(strTaskName)) Then
                            ' One Execute per source row, with each value passed through Quotes
                            ' and joined into the SQL text.
                            NewConn.Execute("Insert into " & Const_FolderPermReportParams & "([TaskName],[ReportID],[Hide Identical Permissions],[Include Membership],[Include SID]) values(" & Quotes(strTaskName) & "," & Quotes(OldRs("ReportID").value) & "," & Quotes(OldRs("Hide Identical Permissions").value) & "," & Quotes(OldRs("Include Membership").value) & "," & Quotes(OldRs("Include SID").value) & ")")
                        Else
                            NewConn.Execute("Insert into " & Const_FolderPermReportParams & "([ReportID],[Hide Identical Permissions],[Include Membership],[Include SID]) values(" & Quotes(OldRs("ReportID").value) & "," & Quotes(OldRs("Hide Identical Permissions").value) & "," & Quotes(OldRs("Include Membership").value) & "," & Quotes(OldRs("Include SID").value) & ")")
                        End If
                        OldRs.MoveNext()
                    Loop
                    OldRs.Close()
                End If

                ' The account deletes above run even when this flag is off, so in that case the
                ' destination ends with no account rows for the cleared scope.
                If blnFromConsole = True Then
                    If OpenRecordSet(OldRs, strSelectFromAccountsTable, OldConn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly) Then
                        Do While Not OldRs.EOF
                            Dim strServerName As String = String.Empty
                            ' A DBNull ServerName is turned into Nothing before it reaches Quotes
                            ' instead of passing the DBNull itself.
                            If Not IsDBNull(OldRs("ServerName").value) Then
                                strServerName = OldRs("ServerName").value
                            Else
                                strServerName = Nothing
                            End If

                            If Not ISEmpty(strTaskName) Then
                                NewConn.Execute("Insert into " & Const_AccountsList & "([TaskName],[ReportID],[ServerName],[Account Name]) values(" & Quotes(strTaskName) & "," & Quotes(OldRs("ReportID").value) & "," & Quotes(strServerName) & "," & Quotes(OldRs("Account Name").value) & ")")
                            Else
                                NewConn.Execute("Insert into " & Const_AccountsList & "([ReportID],[ServerName],[Account Name]) values(" & Quotes(OldRs("ReportID").value) & "," & Quotes(strServerName) & "," & Quotes(OldRs("Account Name").value) & ")")
                            End If


                            OldRs.MoveNext()
                        Loop
                        OldRs.Close()
                    End If
                End If
                ' Shared folders are written through an updatable recordset instead of INSERT
                ' text. It sits on the same NewConn, so these rows belong to the same transaction.
                If blnIsSharePermReport = True Then
                    NewRs = CreateObject("ADODB.Recordset")

                    If OpenRecordSet(OldRs, strSelectFromSharedFoldersTable, OldConn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly) Then
                        ' WHERE 1=2 matches no rows, which yields an empty recordset that carries
                        ' the table's columns and serves only as a target for AddNew; optimistic
                        ' locking makes it updatable.
                        If OpenRecordSet(NewRs, "SELECT * FROM " & Const_SharedFoldersList & " WHERE 1=2", NewConn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockOptimistic) Then
                            Do While Not OldRs.EOF
                                ' AddNew, the field assignments and Update together write one
                                ' destination row for each source row.
                                NewRs.AddNew()
                                If (Not ISEmpty(strTaskName)) Then
                                    NewRs("TaskName").Value = strTaskName
                                    NewRs("ReportID").Value = OldRs("ReportID").Value
                                    NewRs("ServerName").Value = OldRs("ServerName").Value
                                    NewRs("Folder Path").Value = OldRs("Folder Path").Value
                                    NewRs("Folder Level").Value = OldRs("Folder Level").Value
                                    NewRs("Include subFolders").Value = OldRs("Include subFolders").Value
                                    NewRs("DomainName").Value = OldRs("DomainName").Value
                                    NewRs.Update()
                                Else
                                    NewRs("ReportID").Value = OldRs("ReportID").Value
                                    NewRs("ServerName").Value = OldRs("ServerName").Value
                                    NewRs("Folder Path").Value = OldRs("Folder Path").Value
                                    NewRs("Folder Level").Value = OldRs("Folder Level").Value
                                    NewRs("Include subFolders").Value = OldRs("Include subFolders").Value
                                    NewRs("DomainName").Value = OldRs("DomainName").Value
                                    NewRs.Update()
                                End If
                                OldRs.MoveNext()
                            Loop
                            CloseRecordset(NewRs, True)
                        End If
                        OldRs.Close()
                    End If
                End If

                ' Host enumeration rows are copied whatever the flags say, using one of three
                ' column sets depending on which optional columns are null.
                If OpenRecordSet(OldRs, strSelectFromEnumObjectsTypeTable, OldConn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly) Then
                    Do While Not OldRs.EOF
                        If (Not ISEmpty(strTaskName)) Then
                            ' A null ProfileName gives the three base columns only, and HostOption
                            ' is not written even if it has a value. A present ProfileName adds
                            ' HostOption only when that is also non-null.
                            If IsDBNull(OldRs("ProfileName").value) Then

                                NewConn.Execute("Insert into " & Const_HostsListForObjectEnum & "([TaskName],[Host Name],[Report Name],[Enum Object Type]) values(" & Quotes(strTaskName) & "," & Quotes(OldRs("Host Name").value) & "," & Quotes(OldRs("Report Name").value) & "," & Quotes(OldRs("Enum Object Type").value) & ")")
                            Else
                                If Not IsDBNull(OldRs("HostOption").value) Then
                                    NewConn.Execute("Insert into " & Const_HostsListForObjectEnum & "([TaskName],[Host Name],[Report Name],[Enum Object Type],[HostOption],[ProfileName]) values(" & Quotes(strTaskName) & "," & Quotes(OldRs("Host Name").value.ToString) & "," & Quotes(OldRs("Report Name").value.ToString) & "," & Quotes(OldRs("Enum Object Type").value.ToString) & "," & Quotes(OldRs("HostOption").value.ToString) & "," & Quotes(OldRs("ProfileName").value.ToString) & ")")
                                Else
                                    NewConn.Execute("Insert into " & Const_HostsListForObjectEnum & "([TaskName],[Host Name],[Report Name],[Enum Object Type],[ProfileName]) values(" & Quotes(strTaskName) & "," & Quotes(OldRs("Host Name").value.ToString) & "," & Quotes(OldRs("Report Name").value.ToString) & "," & Quotes(OldRs("Enum Object Type").value.ToString) & "," & Quotes(OldRs("ProfileName").value.ToString) & ")")
                                End If
                            End If

                        Else
                            ' The same three-way column choice as above, but without TaskName, so
                            ' the destination default applies.
                            If IsDBNull(OldRs("ProfileName").value) Then
                                NewConn.Execute("Insert into " & Const_HostsListForObjectEnum & "([Host Name],[Report Name],[Enum Object Type]) values(" & Quotes(OldRs("Host Name").value) & "," & Quotes(OldRs("Report Name").value) & "," & Quotes(OldRs("Enum Object Type").value) & ")")
                            Else
                                If Not IsDBNull(OldRs("HostOption").value) Then
                                    NewConn.Execute("Insert into " & Const_HostsListForObjectEnum & "([Host Name],[Report Name],[Enum Object Type],[HostOption],[ProfileName]) values(" & Quotes(OldRs("Host Name").value) & "," & Quotes(OldRs("Report Name").value) & "," & Quotes(OldRs("Enum Object Type").value) & "," & Quotes(OldRs("HostOption").value.ToString) & "," & Quotes(OldRs("ProfileName").value) & ")")
                                Else
                                    NewConn.Execute("Insert into " & Const_HostsListForObjectEnum & "([Host Name],[Report Name],[Enum Object Type],[ProfileName]) values(" & Quotes(OldRs("Host Name").value) & "," & Quotes(OldRs("Report Name").value) & "," & Quotes(OldRs("Enum Object Type").value) & "," & Quotes(OldRs("ProfileName").value) & ")")
                                End If
                            End If

                        End If
                        OldRs.MoveNext()
                    Loop

                    CloseRecordset(OldRs, True)
                End If
                ' The commit is reached only when every delete and insert above ran without error.
                NewConn.CommitTrans()
                ' The flag is cleared right after the commit so that a later error, such as one
                ' while closing, does not try to roll back a finished transaction.
                blnInTrans = False
                CloseConnection(NewConn)

            End If


            CloseConnection(OldConn)
        End If
' Success and error both end up here. A transaction wraps the deletes and inserts, so an error
' part-way rolls them all back and leaves the destination as it was.
endofthis:
        ' Each object is checked against Nothing because an error may have come before it was
        ' created; this runs on both the success and the error path.
        If Not OldRs Is Nothing Then
            CloseRecordset(OldRs, True)
        End If
        If Not NewRs Is Nothing Then
            CloseRecordset(NewRs, True)
        End If
        If Not OldConn Is Nothing Then
            CloseConnection(OldConn)
        End If
        If Not NewConn Is Nothing Then
            CloseConnection(NewConn)
        End If
        Exit Sub
ErrHandler:
        ' Err.Number and Err.Description are logged before the rollback, and the error is not
        ' passed on to the caller.
        WriteToLog(Err.Number, Err.Description, "mGlob", "MoveSettingsInfoOfPermissionsReportForTask")
        If blnInTrans Then
            blnInTrans = False
            ' The rollback undoes the deletes, the Execute inserts and the shared-folder recordset
            ' updates, since all of them went through NewConn.
            NewConn.RollbackTrans()
        End If
        ' Resume clears the error state and continues at the cleanup label instead of re-entering
        ' the code that failed.
        Resume endofthis
    End Sub


End Module
End Namespace
