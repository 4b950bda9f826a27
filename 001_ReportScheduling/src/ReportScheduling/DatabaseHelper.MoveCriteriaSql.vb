' Copies report criteria and custom-list rows from a source report database into a destination
' report database, one table at a time. Each routine opens both connections and clears the
' destination rows it is about to replace. It then walks a source recordset and issues one INSERT
' per row on the destination connection. The type string sets the scope: for "Temp" the whole
' destination table is emptied and only one task's source rows are read; otherwise only that
' task's destination rows are deleted and every source row is read. Errors are logged and the
' routine returns without raising.
Imports NTFSAuditorCommon

Namespace ReportScheduling
Partial Module DatabaseHelper

#Region "Excel"
    ''' <summary>
    ''' Both criteria tables get the same treatment inside one destination transaction. Example:
    ''' with type "Temp" and task "T1", every row of both destination tables is deleted. Then the
    ''' source rows whose TaskName is 'T1' are copied back, each stamped with 'T1'.
    ''' </summary>
    Private Sub MoveCriteriaInfoOfReportsForTaskSQL(ByRef i_ExcelType As String, ByRef i_szSourceReportsDBPath As String, ByRef i_szDestReportDBPath As String, Optional ByRef i_szTaskName As String = "")

        ' Any runtime error below jumps to ErrHandler, which logs, rolls back if needed and
        ' resumes at the shared cleanup.
        On Error GoTo ErrHandler

        Dim SourceConn As Object
        Dim SourceRecordSet As Object
        Dim DestConn As Object
        ' True only between BeginTrans and CommitTrans, so the handler rolls back a transaction
        ' that is still open and nothing else.
        Dim bTransActive As Boolean = False

        ' Starting from Nothing lets the cleanup tell which objects were actually opened.
        SourceConn = Nothing
        SourceRecordSet = Nothing
        DestConn = Nothing

        ' If either connection fails to open, nothing is deleted or copied and this routine logs
        ' no error.
        If OpenDBConnectionEx(SourceConn, i_szSourceReportsDBPath) Then

            If OpenDBConnectionEx(DestConn, i_szDestReportDBPath) Then

                DestConn.BeginTrans()
                bTransActive = True

                Dim i_szSQLCriteria1 As String
                Dim i_szSQLCriteria2 As String
                Dim i_szUpdateCriteria1 As String
                Dim i_szUpdateCriteria2 As String
                Dim szCriteriaTable1 As String
                Dim szCriteriaTable2 As String

                ' Any value other than "Temp", including an empty string, takes the task-scoped
                ' delete branch.
                If (i_ExcelType = "Temp") Then
                    ' Delete all records which are there in the Destination Tables

                    szCriteriaTable1 = "[InfotblCriteria1]"
                    i_szUpdateCriteria1 = szCriteriaTable1
                    szCriteriaTable2 = "[InfotblCriteria2]"
                    i_szUpdateCriteria2 = szCriteriaTable2
                    i_szSQLCriteria1 = "Select * from " & szCriteriaTable1 & " Where [TaskName] = " & Quotes(i_szTaskName)
                    i_szSQLCriteria2 = "Select * from " & szCriteriaTable2 & " Where [TaskName] = " & Quotes(i_szTaskName)

                    DestConn.Execute("Delete from " & i_szUpdateCriteria1, , adExecuteNoRecords)
                    DestConn.Execute("Delete from " & i_szUpdateCriteria2, , adExecuteNoRecords)

                Else
                    szCriteriaTable1 = "[InfotblCriteria1]"
                    i_szUpdateCriteria1 = szCriteriaTable1
                    szCriteriaTable2 = "[InfotblCriteria2]"
                    i_szUpdateCriteria2 = szCriteriaTable2
                    ' Only the named task's destination rows are removed below, so other tasks'
                    ' criteria survive, while every source row is read.
                    i_szSQLCriteria1 = "Select * from " & szCriteriaTable1
                    i_szSQLCriteria2 = "Select * from " & szCriteriaTable2

                    DestConn.Execute("Delete from " & i_szUpdateCriteria1 & " Where [TaskName] =" & Quotes(i_szTaskName), , adExecuteNoRecords)
                    DestConn.Execute("Delete from " & i_szUpdateCriteria2 & " Where [TaskName] =" & Quotes(i_szTaskName), , adExecuteNoRecords)

                End If


                ' If this recordset cannot be opened, the first table is skipped, yet the
                ' transaction still commits whatever else ran.
                If OpenRecordsetEx(SourceConn, SourceRecordSet, i_szSQLCriteria1) Then

                    Do While Not SourceRecordSet.EOF

                        'Copy data from source table
                        If Not ISEmpty(i_szTaskName) Then
                            ' A non-empty task name is written onto every copied row, whatever
                            ' TaskName the source row had. With an empty name the column is left
                            ' out of the insert.
                            DestConn.Execute("Insert into " & i_szUpdateCriteria1 & "([TaskName],[ReportID],[Criteria1]) values(" & Quotes(i_szTaskName) & "," & Quotes(SourceRecordSet("ReportID").value) & "," & Quotes(SourceRecordSet("Criteria1").value) & ")")
                        Else
                            DestConn.Execute("Insert into " & i_szUpdateCriteria1 & "([ReportID],[Criteria1]) values(" & Quotes(SourceRecordSet("ReportID").value) & "," & Quotes(SourceRecordSet("Criteria1").value) & ")")
                        End If


                        SourceRecordSet.MoveNext()

                    Loop

                    ' The variable still holds the closed recordset, and OpenRecordsetEx is handed
                    ' the same variable for the second table.
                    SourceRecordSet.Close()

                End If

                If OpenRecordsetEx(SourceConn, SourceRecordSet, i_szSQLCriteria2) Then

                    Do While Not SourceRecordSet.EOF

                        'Copy data from source table
                        If Not ISEmpty(i_szTaskName) Then
                            DestConn.Execute("Insert into " & i_szUpdateCriteria2 & "([TaskName],[ReportID],[Criteria2]) values(" & Quotes(i_szTaskName) & "," & Quotes(SourceRecordSet("ReportID").value) & "," & Quotes(SourceRecordSet("Criteria2").value) & ")")
                        Else
                            DestConn.Execute("Insert into " & i_szUpdateCriteria2 & "([ReportID],[Criteria2]) values(" & Quotes(SourceRecordSet("ReportID").value) & "," & Quotes(SourceRecordSet("Criteria2").value) & ")")
                        End If

                        SourceRecordSet.MoveNext()

                    Loop

                    CloseRecordsetEx(SourceRecordSet)

                End If

                DestConn.CommitTrans()
                ' Cleared right after the commit so an error during the closes that follow does
                ' not attempt a rollback.
                bTransActive = False

                CloseDBConnectionEx(DestConn)

            End If

            CloseDBConnectionEx(SourceConn)

        End If

' Reached on success by falling through and after an error via Resume. Objects that are still set
' are closed here.
ExitHandler:

        If Not SourceRecordSet Is Nothing Then
            CloseRecordsetEx(SourceRecordSet)
        End If

        If Not SourceConn Is Nothing Then
            CloseDBConnectionEx(SourceConn)
        End If

        If Not DestConn Is Nothing Then
            CloseDBConnectionEx(DestConn)
        End If

        Exit Sub

' A transaction wraps the deletes and inserts. On failure it is rolled back, so the destination
' tables keep the rows they had before.
ErrHandler:

        ' Logs with the label "mGlob" and this routine's name before any rollback.
        WriteToLog(Err.Number, Err.Description, "mGlob", "MoveCriteriaInfoOfReportsForTaskSQL")

        If bTransActive Then
            bTransActive = False
            DestConn.RollbackTrans()
        End If

        ' Resume clears the error state before the cleanup runs, so the caller sees no error.
        Resume ExitHandler

    End Sub

    ''' <summary>
    ''' Copies the custom-list table with the same "Temp" versus task-scoped choice, but the task
    ''' name is the fixed value "Task" rather than a parameter. No transaction wraps these
    ''' statements, so each delete and insert takes effect as it runs.
    ''' </summary>
    Private Sub MoveCustomDataForTaskSQL(ByRef i_ExcelType As String, ByRef i_szSourceReportsDBPath As String, ByRef i_szDestReportDBPath As String)

        On Error GoTo ErrHandler

        Dim SourceConn As Object
        Dim DestConn As Object
        Dim SourceRecordSet As Object

        SourceConn = Nothing
        DestConn = Nothing
        SourceRecordSet = Nothing

        If OpenDBConnectionEx(SourceConn, i_szSourceReportsDBPath) Then

            If OpenDBConnectionEx(DestConn, i_szDestReportDBPath) Then

                Dim i_szSQLCriteria As String
                Dim i_szUpdateCriteria As String
                Dim szCriteriaTable As String

                If (i_ExcelType = "Temp") Then
                    ' Delete all records which are there in the Destination Tables

                    szCriteriaTable = "[InfotbltCustomList]"
                    i_szUpdateCriteria = szCriteriaTable
                    ' In "Temp" mode the whole destination table is cleared, and only source rows
                    ' already tagged "Task" are read.
                    i_szSQLCriteria = "Select * from " & szCriteriaTable & " Where [TaskName] = " & Quotes("Task")

                    DestConn.Execute("Delete from " & i_szUpdateCriteria, , adExecuteNoRecords)

                Else
                    szCriteriaTable = "[InfotbltCustomList]"
                    i_szUpdateCriteria = szCriteriaTable
                    i_szSQLCriteria = "Select * from " & szCriteriaTable

                    ' Otherwise only destination rows tagged "Task" are deleted, and every source
                    ' row is read.
                    DestConn.Execute("Delete from " & i_szUpdateCriteria & " Where [TaskName] =" & Quotes("Task"), , adExecuteNoRecords)

                End If


                If OpenRecordsetEx(SourceConn, SourceRecordSet, i_szSQLCriteria) Then

                    ' Each copied row gets TaskName "Task" and ReportID "Report114" whatever the
                    ' source holds. Only NodeText and NodeTag come from the source row.
                    Do While Not SourceRecordSet.EOF

                        'Copy data from source table
                        DestConn.Execute("Insert into " & i_szUpdateCriteria & "([TaskName],[ReportID],[NodeText],[NodeTag]) values(" & Quotes("Task") & "," & Quotes("Report114") & "," & Quotes(SourceRecordSet("NodeText").value) & "," & Quotes(SourceRecordSet("NodeTag").value) & ")")

                        SourceRecordSet.MoveNext()

                    Loop

                    CloseRecordsetEx(SourceRecordSet)

                End If

                CloseDBConnectionEx(DestConn)

            End If

            CloseDBConnectionEx(SourceConn)

        End If

ExitHandler:

        If Not SourceRecordSet Is Nothing Then
            CloseRecordsetEx(SourceRecordSet)
        End If

        If Not SourceConn Is Nothing Then
            CloseDBConnectionEx(SourceConn)
        End If

        If Not DestConn Is Nothing Then
            CloseDBConnectionEx(DestConn)
        End If

        Exit Sub

ErrHandler:

        ' Execution resumes at the cleanup, and statements already executed on the destination
        ' stay in place.
        WriteToLog(Err.Number, Err.Description, "mGlob", "MoveCustomDataForTaskSQL")

        Resume ExitHandler

    End Sub

#End Region

End Module
End Namespace
