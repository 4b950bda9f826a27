Namespace ReportScheduling
''' <summary>
''' The local-file (Mdb) halves of MoveDataForTaskEx, beside the SQL Server halves: a task's rows are
''' copied between the Schedule store and the TempScheduleInfo store. "Temp" empties the temporary
''' table and copies in the task's rows; any other mode replaces the task's rows in the Schedule
''' store with all rows of the temporary table, written under the task's name.
''' </summary>
Partial Module DatabaseHelper
    Private Sub MoveExportInfoOfReportsForTaskMdb(ByVal strMode As String, ByVal strSourceDb As String, ByVal strTargetDb As String, ByVal IsMultiFileEXI As Boolean, ByVal strTaskName As String)
        CopyTaskRowsMdb(strMode, strSourceDb, strTargetDb, "tblScheduledReports", strTaskName)
    End Sub

    Private Sub SaveTaskSettingsMdb(ByVal strMode As String, ByVal strSourceDb As String, ByVal strTargetDb As String, ByVal copyScanSettings As Boolean, ByVal strTaskName As String, ByVal copyHostInput As Boolean, ByVal copyProfiles As Boolean)
        CopyTaskRowsMdb(strMode, strSourceDb, strTargetDb, "tblSchedules", strTaskName)
        If copyScanSettings And Not ISEmpty(strTaskName) Then
            CopyTaskRowsMdb(strMode, strSourceDb, strTargetDb, "tblDomainScanOption", strTaskName)
            CopyTaskRowsMdb(strMode, strSourceDb, strTargetDb, "tblDomainSummaryHostsList", strTaskName)
        End If
        If copyScanSettings Or copyHostInput Or copyProfiles Then
            CopyTaskRowsMdb(strMode, strSourceDb, strTargetDb, "tblReportHostInputSettings", strTaskName)
        End If
    End Sub

    Private Sub MoveCriteriaInfoOfReportsForTaskMDB(ByVal strMode As String, ByVal strSourceDb As String, ByVal strTargetDb As String, ByVal strTaskName As String)
        CopyTaskRowsMdb(strMode, strSourceDb, strTargetDb, "tblCriteria1", strTaskName)
        CopyTaskRowsMdb(strMode, strSourceDb, strTargetDb, "tblCriteria2", strTaskName)
    End Sub

    Private Sub MoveCustomDataForTaskMDB(ByVal strMode As String, ByVal strSourceDb As String, ByVal strTargetDb As String)
        CopyTaskRowsMdb(strMode, strSourceDb, strTargetDb, "tbltCustomList", "Task")
    End Sub

    ''' <summary>
    ''' Copies the rows of strTable between two local stores, column by column where the target has
    ''' a column of the same name; the task's name is written into [TaskName].
    ''' </summary>
    Private Sub CopyTaskRowsMdb(ByVal strMode As String, ByVal strSourceDb As String, ByVal strTargetDb As String, ByVal strTable As String, ByVal strTaskName As String)
        Dim cnSource As Object = CreateObject("ADODB.Connection")
        Dim cnTarget As Object = CreateObject("ADODB.Connection")
        Dim rsSource As Object = Nothing
        Dim rsTarget As Object = Nothing
        Try
            If Not NTFSAuditorCommon.mGlob.OpenConnection(cnSource, strSourceDb) Then Exit Sub
            If Not NTFSAuditorCommon.mGlob.OpenConnection(cnTarget, strTargetDb) Then Exit Sub
            If strMode = "Temp" Then
                cnTarget.Execute("Delete from [" & strTable & "]", , adExecuteNoRecords)
                rsSource = RunTaskCommand(cnSource, "Select * from [" & strTable & "] Where [TaskName] = ?", strTaskName)
            Else
                RunTaskCommand(cnTarget, "Delete from [" & strTable & "] Where [TaskName] = ?", strTaskName)
                rsSource = CreateObject("ADODB.Recordset")
                If Not NTFSAuditorCommon.mGlob.OpenRecordSet(rsSource, "Select * from [" & strTable & "]", cnSource, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly) Then Exit Sub
            End If
            rsTarget = CreateObject("ADODB.Recordset")
            If Not NTFSAuditorCommon.mGlob.OpenRecordSet(rsTarget, "Select * from [" & strTable & "] Where 1=2", cnTarget, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenDynamic, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockOptimistic) Then Exit Sub
            Dim targetColumns As New List(Of String)
            For i As Integer = 0 To rsTarget.Fields.Count - 1
                targetColumns.Add(LCase(rsTarget.Fields(i).Name))
            Next
            Do While rsSource IsNot Nothing AndAlso Not rsSource.EOF
                rsTarget.AddNew()
                For i As Integer = 0 To rsSource.Fields.Count - 1
                    Dim strName As String = rsSource.Fields(i).Name
                    If targetColumns.Contains(LCase(strName)) Then rsTarget(strName).Value = rsSource(strName).Value
                Next
                If targetColumns.Contains("taskname") AndAlso Not ISEmpty(strTaskName) Then rsTarget("TaskName").Value = strTaskName
                rsTarget.Update()
                rsSource.MoveNext()
            Loop
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-DatabaseHelper", "CopyTaskRowsMdb " & strTable)
        Finally
            If rsSource IsNot Nothing Then NTFSAuditorCommon.mGlob.CloseRecordset(rsSource, True)
            If rsTarget IsNot Nothing Then NTFSAuditorCommon.mGlob.CloseRecordset(rsTarget, True)
            NTFSAuditorCommon.mGlob.CloseConnection(cnSource)
            NTFSAuditorCommon.mGlob.CloseConnection(cnTarget)
        End Try
    End Sub

    ''' <summary>
    ''' Runs a statement whose one "?" is the task's name; returns its records (Nothing for a
    ''' statement without any).
    ''' </summary>
    Private Function RunTaskCommand(ByVal cn As Object, ByVal strSQL As String, ByVal strTaskName As String) As Object
        Dim cmd As Object = CreateObject("ADODB.Command")
        cmd.ActiveConnection = cn
        cmd.CommandText = strSQL
        cmd.Parameters.Append(cmd.CreateParameter("TaskName", 200, 1, 255, strTaskName))
        Return cmd.Execute()
    End Function
End Module
End Namespace
