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
        On Error GoTo Err_

        ' DBConn4 is reused for every source recordset, and each one is closed before the next is
        ' opened on it.
        Dim lDBConn As Object
        Dim DBConn5 As Object
        Dim DBConn4 As Object
        Dim DBConn3 As Object
        Dim blnInTrans As Boolean = False

        lDBConn = Nothing
        DBConn5 = Nothing
        DBConn4 = Nothing
        DBConn3 = Nothing
        If OpenDBConnectionEx(lDBConn, sourceDbPath) Then
            If OpenDBConnectionEx(DBConn5, targetDbPath) Then
                DBConn5.BeginTrans()
                blnInTrans = True
                Dim LvReportType As String , objTable As String , objTable1 As String, objTable2 As String
                objTable = "[InfotblAccountsList]"
                LvReportType = objTable
                objTable1 = "[InfotblSharedFoldersList]"
                objTable2 = "[InfotblHostsListForObjectEnum]"
                Dim hostReporttable As String = "[InfotblFolderPermReportLevelOptions]"

                Dim ObjQRepID As String
                Dim ObjQRepID1 As String
                Dim ObjQRepID2 As String
                Dim ObjQRepID3 As String

                ' The comparison is case-sensitive, and any value other than "Temp" takes the
                ' scheduled-task path. "Temp" empties the whole target tables and copies only the
                ' source rows of taskName. The task path copies every source row and replaces only
                ' the target rows of taskName.
                If taskMode = "Temp" Then
                    ObjQRepID = "Select * from " & objTable & " Where [TaskName] = " & Quotes(taskName)
                    ObjQRepID1 = "Select * from " & objTable1 & " Where [TaskName] = " & Quotes(taskName)
                    ObjQRepID2 = "Select * from " & objTable2 & " Where [TaskName] = " & Quotes(taskName)
                    ObjQRepID3 = "SELECT * FROM " & hostReporttable & " WHERE [TaskName] = " & Quotes(taskName)
                    ' Option 128 is ADO's adExecuteNoRecords, so no recordset is built for these
                    ' statements.
                    DBConn5.Execute("Delete from " & LvReportType, , adExecuteNoRecords)
                    DBConn5.Execute("Delete from " & objTable1, , adExecuteNoRecords)
                    DBConn5.Execute("Delete from " & objTable2, , adExecuteNoRecords)
                    DBConn5.Execute("DELETE FROM " & hostReporttable, , adExecuteNoRecords)
                Else
                    ObjQRepID = "Select * from " & objTable
                    ObjQRepID1 = "Select * from " & objTable1
                    ObjQRepID2 = "Select * from " & objTable2
                    ObjQRepID3 = "SELECT * FROM " & hostReporttable
                    ' Target rows of other tasks are kept. Only the rows tagged with taskName are
                    ' removed, and they are then refilled with that same name.
                    DBConn5.Execute("Delete from " & LvReportType & " Where [TaskName] =" & Quotes(taskName), , adExecuteNoRecords)
                    DBConn5.Execute("Delete from " & objTable1 & " Where [TaskName] =" & Quotes(taskName), , adExecuteNoRecords)
                    DBConn5.Execute("Delete from " & objTable2 & " Where [TaskName] =" & Quotes(taskName), , adExecuteNoRecords)
                    DBConn5.Execute("DELETE FROM " & hostReporttable & " WHERE [TaskName] = " & Quotes(taskName), , adExecuteNoRecords)
                End If
                ' Report options and the host list are always copied. Accounts and shared folders
                ' are copied only when their flags are set.
                If NTFSAuditorCommon.mGlob.OpenRecordsetEx(lDBConn, DBConn4, ObjQRepID3) Then
                    Do While Not DBConn4.EOF
                        ' When taskName is empty, the TaskName column is left out of the insert
                        ' and is never written for these rows.
                        If Not ISEmpty(taskName) Then
                            DBConn5.Execute("Insert into " & hostReporttable & "([TaskName],[ReportID],[Hide Identical Permissions],[Include Membership],[Include SID]) values(" & Quotes(taskName) & "," & Quotes(DBConn4("ReportID").value) & "," & Quotes(DBConn4("Hide Identical Permissions").value) & "," & Quotes(DBConn4("Include Membership").value) & "," & Quotes(DBConn4("Include SID").value) & ")")
                        Else
                            DBConn5.Execute("Insert into " & hostReporttable & "([ReportID],[Hide Identical Permissions],[Include Membership],[Include SID]) values(" & Quotes(DBConn4("ReportID").value) & "," & Quotes(DBConn4("Hide Identical Permissions").value) & "," & Quotes(DBConn4("Include Membership").value) & "," & Quotes(DBConn4("Include SID").value) & ")")
                        End If
                        DBConn4.MoveNext()
                    Loop
                    DBConn4.Close()
                End If

                If copyAccounts Then
                    If NTFSAuditorCommon.mGlob.OpenRecordsetEx(lDBConn, DBConn4, ObjQRepID) Then
                        Do While Not DBConn4.EOF
                            Dim OfServer As String
                            OfServer = ""
                            ' A DBNull ServerName is turned into Nothing before it is passed to
                            ' Quotes.
                            If Not IsDBNull(DBConn4("ServerName").value) Then
                                OfServer = DBConn4("ServerName").value
                            Else : OfServer = Nothing
                            End If
                            If Not ISEmpty(taskName) Then
                                DBConn5.Execute("Insert into " & objTable & "([TaskName],[ReportID],[ServerName],[Account Name]) values(" & Quotes(taskName) & "," & Quotes(DBConn4("ReportID").value) & "," & Quotes(OfServer) & "," & Quotes(DBConn4("Account Name").value) & ")")
                            Else
                                DBConn5.Execute("Insert into " & objTable & "([ReportID],[ServerName],[Account Name]) values(" & Quotes(DBConn4("ReportID").value) & "," & Quotes(OfServer) & "," & Quotes(DBConn4("Account Name").value) & ")")
                            End If
                            DBConn4.MoveNext()
                        Loop
                        DBConn4.Close()
                    End If
                End If

                If copySharedFolders Then
                    If NTFSAuditorCommon.mGlob.OpenRecordsetEx(lDBConn, DBConn4, ObjQRepID1) Then
                        ' The filter 1=2 opens an empty, updatable recordset on the target, so no
                        ' existing rows are loaded. It is used only for AddNew. Field values are
                        ' assigned through the recordset rather than joined into SQL text.
                        If NTFSAuditorCommon.mGlob.OpenRecordsetEx(DBConn5, DBConn3, "SELECT * FROM " & objTable1 & " WHERE 1=2") Then
                            Do While Not DBConn4.EOF
                                ' Each source row adds exactly one target row. Update is called in
                                ' both branches, so a new row is never left pending.
                                DBConn3.AddNew()
                                If Not ISEmpty(taskName) Then
                                    DBConn3("TaskName").Value = taskName
                                    DBConn3("ReportID").Value = DBConn4("ReportID").Value
                                    DBConn3("ServerName").Value = DBConn4("ServerName").Value
                                    DBConn3("Folder Path").Value = DBConn4("Folder Path").Value
                                    DBConn3("Folder Level").Value = DBConn4("Folder Level").Value
                                    DBConn3("Include subFolders").Value = DBConn4("Include subFolders").Value
                                    DBConn3("DomainName").Value = DBConn4("DomainName").Value

                                    DBConn3.Update()
                                Else
                                    DBConn3("ReportID").Value = DBConn4("ReportID").Value
                                    DBConn3("ServerName").Value = DBConn4("ServerName").Value
                                    DBConn3("Folder Path").Value = DBConn4("Folder Path").Value
                                    DBConn3("Folder Level").Value = DBConn4("Folder Level").Value
                                    DBConn3("Include subFolders").Value = DBConn4("Include subFolders").Value
                                    DBConn3("DomainName").Value = DBConn4("DomainName").Value

                                    DBConn3.Update()
                                End If
                                DBConn4.MoveNext()
                            Loop
                            CloseRecordset(DBConn3, True)
                        End If
                        DBConn4.Close()
                    End If
                End If

                If NTFSAuditorCommon.mGlob.OpenRecordsetEx(lDBConn, DBConn4, ObjQRepID2) Then
                    Do While Not DBConn4.EOF
                        If Not ISEmpty(taskName) Then
                            ' There are three insert shapes. With no ProfileName, HostOption is
                            ' not copied even if it holds a value. With a ProfileName, HostOption
                            ' is written only when it is not DBNull.
                            If IsDBNull(DBConn4("ProfileName").value) Then
                                DBConn5.Execute("Insert into " & objTable2 & "([TaskName],[Host Name],[Report Name],[Enum Object Type]) values(" & Quotes(taskName) & "," & Quotes(DBConn4("Host Name").value) & "," & Quotes(DBConn4("Report Name").value) & "," & Quotes(DBConn4("Enum Object Type").value) & ")")
                            Else
                                If Not IsDBNull(DBConn4("HostOption").value) Then
                                    DBConn5.Execute("Insert into " & objTable2 & "([TaskName],[Host Name],[Report Name],[Enum Object Type],[HostOption],[ProfileName]) values(" & Quotes(taskName) & "," & Quotes(DBConn4("Host Name").value.ToString) & "," & Quotes(DBConn4("Report Name").value.ToString) & "," & Quotes(DBConn4("Enum Object Type").value.ToString) & "," & Quotes(DBConn4("HostOption").value.ToString) & "," & Quotes(DBConn4("ProfileName").value.ToString) & ")")
                                Else
                                    DBConn5.Execute("Insert into " & objTable2 & "([TaskName],[Host Name],[Report Name],[Enum Object Type],[ProfileName]) values(" & Quotes(taskName) & "," & Quotes(DBConn4("Host Name").value.ToString) & "," & Quotes(DBConn4("Report Name").value.ToString) & "," & Quotes(DBConn4("Enum Object Type").value.ToString) & "," & Quotes(DBConn4("ProfileName").value.ToString) & ")")
                                End If
                            End If
                        Else
                            If IsDBNull(DBConn4("ProfileName").value) Then
                                DBConn5.Execute("Insert into " & objTable2 & "([Host Name],[Report Name],[Enum Object Type]) values(" & Quotes(DBConn4("Host Name").value) & "," & Quotes(DBConn4("Report Name").value) & "," & Quotes(DBConn4("Enum Object Type").value) & ")")
                            Else
                                If Not IsDBNull(DBConn4("HostOption").value) Then
                                    DBConn5.Execute("Insert into " & objTable2 & "([Host Name],[Report Name],[Enum Object Type],[HostOption],[ProfileName]) values(" & Quotes(DBConn4("Host Name").value) & "," & Quotes(DBConn4("Report Name").value) & "," & Quotes(DBConn4("Enum Object Type").value) & "," & Quotes(DBConn4("HostOption").value.ToString) & "," & Quotes(DBConn4("ProfileName").value) & ")")
                                Else
                                    DBConn5.Execute("Insert into " & objTable2 & "([Host Name],[Report Name],[Enum Object Type],[ProfileName]) values(" & Quotes(DBConn4("Host Name").value) & "," & Quotes(DBConn4("Report Name").value) & "," & Quotes(DBConn4("Enum Object Type").value) & "," & Quotes(DBConn4("ProfileName").value) & ")")
                                End If
                            End If
                        End If
                        DBConn4.MoveNext()
                    Loop
                    CloseRecordsetEx(DBConn4)
                End If
                DBConn5.CommitTrans()
                blnInTrans = False
                CloseDBConnectionEx(DBConn5)
            End If
            CloseDBConnectionEx(lDBConn)
        End If
' Both the normal exit and the error path (via Resume Cleanup) pass through here. Anything still
' open is released.
Cleanup:
        If Not DBConn4 Is Nothing Then CloseRecordsetEx(DBConn4)
        If Not DBConn3 Is Nothing Then CloseRecordsetEx(DBConn3)
        If Not lDBConn Is Nothing Then CloseDBConnectionEx(lDBConn)
        If Not DBConn5 Is Nothing Then CloseDBConnectionEx(DBConn5)
        Exit Sub
Err_:
        ' Deletes and inserts already run against the target are rolled back, so the target is
        ' not left partly cleared or partly refilled.
        Call NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "MoveSettingsInfoOfPermissionsReportForTaskSQL")
        If blnInTrans Then
            blnInTrans = False
            DBConn5.RollbackTrans()
        End If
        Resume Cleanup
    End Sub
End Module
End Namespace
