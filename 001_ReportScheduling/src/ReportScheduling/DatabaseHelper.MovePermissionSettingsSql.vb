' Copies the permissions-report settings of a scheduled task from one database to another inside a
' single transaction on the target. The routine opens both connections, clears the target tables
' according to the task mode, then reads each source table row by row into the target. Most rows
' go in through built INSERT statements; shared folders go in through an empty updatable
' recordset. taskMode decides which side is filtered by task name: in "Temp" mode the source is
' filtered and the target is emptied, otherwise the whole source is read and only that task's
' target rows are replaced. Any runtime error is logged, the target is rolled back and whatever is
' still open is closed.
Option Strict Off
Option Explicit On

Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports VB = Microsoft.VisualBasic
Imports System.Security.Principal
Imports Pelvera.Win32

Imports vb_accountauditor_common.usefulModule


Namespace ReportScheduling
Partial Module DatabaseHelper


    ''' <summary>
    ''' Copies the report options, host list and, when flagged, the account and shared-folder lists
    ''' from the source database to the target. Report options are copied before accounts, then
    ''' shared folders, then hosts. Errors are logged, and a transaction on the target rolls back
    ''' its deletes and inserts, so the target keeps the rows it had.
    ''' </summary>
    Private Sub MoveSettingsInfoOfPermissionsReportForTaskSql(ByRef taskMode As String, ByRef sourceDbPath As String, ByRef targetDbPath As String, Optional ByVal taskName As String = "", Optional ByVal copyAccounts As Boolean = False, Optional ByVal copySharedFolders As Boolean = False)
        ' Every runtime error from here on, including a failed insert partway through a loop,
        ' jumps to Err_, which logs it and rolls back the target before cleanup.
        On Error GoTo Err_

        ' sourceRecordset is reused for every source recordset, and each one is closed before the next is
        ' opened on it.
        Dim sourceConnection As Object
        Dim targetConnection As Object
        Dim sourceRecordset As Object
        Dim targetRecordset As Object
        Dim blnInTrans As Boolean = False

        ' Starting every handle at Nothing lets the Cleanup block tell which ones were actually
        ' opened when an error cut the run short.
        sourceConnection = Nothing
        targetConnection = Nothing
        sourceRecordset = Nothing
        targetRecordset = Nothing
        ' If either database fails to open, nothing is deleted or copied and no transaction
        ' starts; a source that opened without a target is still closed further down.
        If OpenDBConnectionEx(sourceConnection, sourceDbPath) Then
            If OpenDBConnectionEx(targetConnection, targetDbPath) Then
                ' The transaction covers every delete and insert on the target, and blnInTrans
                ' records whether it is open so the error handler rolls back only a live
                ' transaction.
                targetConnection.BeginTrans()
                blnInTrans = True
                Dim LvReportType As String , objTable As String , objTable1 As String, objTable2 As String
                objTable = "[InfotblAccountsList]"
                ' LvReportType names the same table as objTable, so the first delete in each
                ' branch clears the accounts table.
                LvReportType = objTable
                objTable1 = "[InfotblSharedFoldersList]"
                objTable2 = "[InfotblHostsListForObjectEnum]"
                Dim hostReporttable As String = "[InfotblFolderPermReportLevelOptions]"

                Dim accountsQuery As String
                Dim sharedFoldersQuery As String
                Dim hostsQuery As String
                Dim reportOptionsQuery As String

                ' The mode decides which side the task filter applies to. In "Temp" mode only the
                ' task's source rows are read and the target tables are emptied outright. In any
                ' other mode every source row is read and only target rows already tagged with
                ' taskName are removed, so rows of other tasks in the target survive.
                If taskMode = "Temp" Then
                    accountsQuery = "Select * from " & objTable & " Where [TaskName] = " & Quotes(taskName)
                    sharedFoldersQuery = "Select * from " & objTable1 & " Where [TaskName] = " & Quotes(taskName)
                    hostsQuery = "Select * from " & objTable2 & " Where [TaskName] = " & Quotes(taskName)
                    reportOptionsQuery = "SELECT * FROM " & hostReporttable & " WHERE [TaskName] = " & Quotes(taskName)
                    ' No recordset is built for these statements (adExecuteNoRecords).
                    targetConnection.Execute("Delete from " & LvReportType, , adExecuteNoRecords)
                    targetConnection.Execute("Delete from " & objTable1, , adExecuteNoRecords)
                    targetConnection.Execute("Delete from " & objTable2, , adExecuteNoRecords)
                    targetConnection.Execute("DELETE FROM " & hostReporttable, , adExecuteNoRecords)
                Else
                    accountsQuery = "Select * from " & objTable
                    sharedFoldersQuery = "Select * from " & objTable1
                    hostsQuery = "Select * from " & objTable2
                    reportOptionsQuery = "SELECT * FROM " & hostReporttable
                    targetConnection.Execute("Delete from " & LvReportType & " Where [TaskName] =" & Quotes(taskName), , adExecuteNoRecords)
                    targetConnection.Execute("Delete from " & objTable1 & " Where [TaskName] =" & Quotes(taskName), , adExecuteNoRecords)
                    targetConnection.Execute("Delete from " & objTable2 & " Where [TaskName] =" & Quotes(taskName), , adExecuteNoRecords)
                    targetConnection.Execute("DELETE FROM " & hostReporttable & " WHERE [TaskName] = " & Quotes(taskName), , adExecuteNoRecords)
                End If
                ' Report-level options are copied whatever the copy flags say; if this recordset
                ' fails to open, the step is skipped without error and the run goes on to
                ' accounts.
                If NTFSAuditorCommon.mGlob.OpenRecordsetEx(sourceConnection, sourceRecordset, reportOptionsQuery) Then
                    Do While Not sourceRecordset.EOF
                        ' With a task name, each inserted row is stamped with it in place of
                        ' whatever TaskName the source row had. With an empty name, the TaskName
                        ' column is left out of the insert, so the target table decides its value.
                        If Not ISEmpty(taskName) Then
                            targetConnection.Execute("Insert into " & hostReporttable & "([TaskName],[ReportID],[Hide Identical Permissions],[Include Membership],[Include SID]) values(" & Quotes(taskName) & "," & Quotes(sourceRecordset("ReportID").value) & "," & Quotes(sourceRecordset("Hide Identical Permissions").value) & "," & Quotes(sourceRecordset("Include Membership").value) & "," & Quotes(sourceRecordset("Include SID").value) & ")")
                        Else
                            targetConnection.Execute("Insert into " & hostReporttable & "([ReportID],[Hide Identical Permissions],[Include Membership],[Include SID]) values(" & Quotes(sourceRecordset("ReportID").value) & "," & Quotes(sourceRecordset("Hide Identical Permissions").value) & "," & Quotes(sourceRecordset("Include Membership").value) & "," & Quotes(sourceRecordset("Include SID").value) & ")")
                        End If
                        sourceRecordset.MoveNext()
                    Loop
                    sourceRecordset.Close()
                End If

                If copyAccounts Then
                    If NTFSAuditorCommon.mGlob.OpenRecordsetEx(sourceConnection, sourceRecordset, accountsQuery) Then
                        Do While Not sourceRecordset.EOF
                            Dim OfServer As String
                            OfServer = ""
                            ' A NULL server name becomes Nothing rather than a string before it
                            ' goes through Quotes; the other account fields are passed on as read.
                            If Not IsDBNull(sourceRecordset("ServerName").value) Then
                                OfServer = sourceRecordset("ServerName").value
                            Else : OfServer = Nothing
                            End If
                            If Not ISEmpty(taskName) Then
                                targetConnection.Execute("Insert into " & objTable & "([TaskName],[ReportID],[ServerName],[Account Name]) values(" & Quotes(taskName) & "," & Quotes(sourceRecordset("ReportID").value) & "," & Quotes(OfServer) & "," & Quotes(sourceRecordset("Account Name").value) & ")")
                            Else
                                targetConnection.Execute("Insert into " & objTable & "([ReportID],[ServerName],[Account Name]) values(" & Quotes(sourceRecordset("ReportID").value) & "," & Quotes(OfServer) & "," & Quotes(sourceRecordset("Account Name").value) & ")")
                            End If
                            sourceRecordset.MoveNext()
                        Loop
                        sourceRecordset.Close()
                    End If
                End If

                If copySharedFolders Then
                    If NTFSAuditorCommon.mGlob.OpenRecordsetEx(sourceConnection, sourceRecordset, sharedFoldersQuery) Then
                        ' WHERE 1=2 is never true, so this opens the target shared-folders table
                        ' with no rows. That gives an updatable recordset with the table's
                        ' columns, to which rows are appended through AddNew and Update. Field
                        ' values are assigned as objects, so NULLs carry across without going
                        ' through Quotes.
                        If NTFSAuditorCommon.mGlob.OpenRecordsetEx(targetConnection, targetRecordset, "SELECT * FROM " & objTable1 & " WHERE 1=2") Then
                            Do While Not sourceRecordset.EOF
                                targetRecordset.AddNew()
                                ' Both branches copy the same six source fields; they differ only
                                ' in whether TaskName is set.
                                If Not ISEmpty(taskName) Then
                                    targetRecordset("TaskName").Value = taskName
                                    targetRecordset("ReportID").Value = sourceRecordset("ReportID").Value
                                    targetRecordset("ServerName").Value = sourceRecordset("ServerName").Value
                                    targetRecordset("Folder Path").Value = sourceRecordset("Folder Path").Value
                                    targetRecordset("Folder Level").Value = sourceRecordset("Folder Level").Value
                                    targetRecordset("Include subFolders").Value = sourceRecordset("Include subFolders").Value
                                    targetRecordset("DomainName").Value = sourceRecordset("DomainName").Value

                                    targetRecordset.Update()
                                Else
                                    targetRecordset("ReportID").Value = sourceRecordset("ReportID").Value
                                    targetRecordset("ServerName").Value = sourceRecordset("ServerName").Value
                                    targetRecordset("Folder Path").Value = sourceRecordset("Folder Path").Value
                                    targetRecordset("Folder Level").Value = sourceRecordset("Folder Level").Value
                                    targetRecordset("Include subFolders").Value = sourceRecordset("Include subFolders").Value
                                    targetRecordset("DomainName").Value = sourceRecordset("DomainName").Value

                                    targetRecordset.Update()
                                End If
                                sourceRecordset.MoveNext()
                            Loop
                            CloseRecordset(targetRecordset, True)
                        End If
                        ' The source recordset is closed even when the target recordset could not
                        ' be opened, because it has to be closed before it is reused for the hosts
                        ' query.
                        sourceRecordset.Close()
                    End If
                End If

                ' Like the report options, the host list is copied regardless of the flags.
                If NTFSAuditorCommon.mGlob.OpenRecordsetEx(sourceConnection, sourceRecordset, hostsQuery) Then
                    Do While Not sourceRecordset.EOF
                        If Not ISEmpty(taskName) Then
                            ' The insert shape depends on two nullable columns. If ProfileName is
                            ' NULL, only host, report and object type are inserted, and HostOption
                            ' is not copied even if it holds a value. If ProfileName is set and
                            ' HostOption is NULL, HostOption is left out. If both are set, both
                            ' are copied.
                            If IsDBNull(sourceRecordset("ProfileName").value) Then
                                targetConnection.Execute("Insert into " & objTable2 & "([TaskName],[Host Name],[Report Name],[Enum Object Type]) values(" & Quotes(taskName) & "," & Quotes(sourceRecordset("Host Name").value) & "," & Quotes(sourceRecordset("Report Name").value) & "," & Quotes(sourceRecordset("Enum Object Type").value) & ")")
                            Else
                                If Not IsDBNull(sourceRecordset("HostOption").value) Then
                                    targetConnection.Execute("Insert into " & objTable2 & "([TaskName],[Host Name],[Report Name],[Enum Object Type],[HostOption],[ProfileName]) values(" & Quotes(taskName) & "," & Quotes(sourceRecordset("Host Name").value.ToString) & "," & Quotes(sourceRecordset("Report Name").value.ToString) & "," & Quotes(sourceRecordset("Enum Object Type").value.ToString) & "," & Quotes(sourceRecordset("HostOption").value.ToString) & "," & Quotes(sourceRecordset("ProfileName").value.ToString) & ")")
                                Else
                                    targetConnection.Execute("Insert into " & objTable2 & "([TaskName],[Host Name],[Report Name],[Enum Object Type],[ProfileName]) values(" & Quotes(taskName) & "," & Quotes(sourceRecordset("Host Name").value.ToString) & "," & Quotes(sourceRecordset("Report Name").value.ToString) & "," & Quotes(sourceRecordset("Enum Object Type").value.ToString) & "," & Quotes(sourceRecordset("ProfileName").value.ToString) & ")")
                                End If
                            End If
                        Else
                            If IsDBNull(sourceRecordset("ProfileName").value) Then
                                targetConnection.Execute("Insert into " & objTable2 & "([Host Name],[Report Name],[Enum Object Type]) values(" & Quotes(sourceRecordset("Host Name").value) & "," & Quotes(sourceRecordset("Report Name").value) & "," & Quotes(sourceRecordset("Enum Object Type").value) & ")")
                            Else
                                If Not IsDBNull(sourceRecordset("HostOption").value) Then
                                    targetConnection.Execute("Insert into " & objTable2 & "([Host Name],[Report Name],[Enum Object Type],[HostOption],[ProfileName]) values(" & Quotes(sourceRecordset("Host Name").value) & "," & Quotes(sourceRecordset("Report Name").value) & "," & Quotes(sourceRecordset("Enum Object Type").value) & "," & Quotes(sourceRecordset("HostOption").value.ToString) & "," & Quotes(sourceRecordset("ProfileName").value) & ")")
                                Else
                                    targetConnection.Execute("Insert into " & objTable2 & "([Host Name],[Report Name],[Enum Object Type],[ProfileName]) values(" & Quotes(sourceRecordset("Host Name").value) & "," & Quotes(sourceRecordset("Report Name").value) & "," & Quotes(sourceRecordset("Enum Object Type").value) & "," & Quotes(sourceRecordset("ProfileName").value) & ")")
                                End If
                            End If
                        End If
                        sourceRecordset.MoveNext()
                    Loop
                    CloseRecordsetEx(sourceRecordset)
                End If
                ' Committing only after all tables are written means the target receives either
                ' the whole copy or none of it.
                targetConnection.CommitTrans()
                ' The flag is cleared right after the commit, so an error raised while closing
                ' cannot lead the handler to roll back a transaction that has already ended.
                blnInTrans = False
                CloseDBConnectionEx(targetConnection)
            End If
            CloseDBConnectionEx(sourceConnection)
        End If
Cleanup:
        ' Cleanup runs both after success and after Resume from the error handler, closing any
        ' handle that is still set.
        If Not sourceRecordset Is Nothing Then CloseRecordsetEx(sourceRecordset)
        If Not targetRecordset Is Nothing Then CloseRecordsetEx(targetRecordset)
        If Not sourceConnection Is Nothing Then CloseDBConnectionEx(sourceConnection)
        If Not targetConnection Is Nothing Then CloseDBConnectionEx(targetConnection)
        Exit Sub
Err_:
        ' Deletes and inserts already run against the target are rolled back, so the target is
        ' not left partly cleared or partly refilled.
        Call NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "MoveSettingsInfoOfPermissionsReportForTaskSQL")
        ' Only an open transaction is rolled back; an error before BeginTrans or after CommitTrans
        ' skips this.
        If blnInTrans Then
            blnInTrans = False
            targetConnection.RollbackTrans()
        End If
        ' Resume clears the error state and continues at Cleanup, so the sub returns normally and
        ' the caller sees no exception.
        Resume Cleanup
    End Sub
End Module
End Namespace
