' Copies a report task's scheduling setup from one database to another: schedule rows first, then
' per-domain scan options and host lists, then host input settings. Each block uses databaseMode
' to pick its queries, clears the matching rows in the target, and replays each source row as an
' Insert on the target connection. One recordset variable serves all four reads, so each read is
' closed before the next one opens. Both connections stay open for the whole copy and are closed
' in reverse order of opening.
Namespace ReportScheduling
Partial Module DatabaseHelper
    ''' <summary>
    ''' With databaseMode "Temp", only taskName's rows are read and the whole target table is
    ''' emptied, so the target ends up holding just that task. With any other value, every source
    ''' row is read and only taskName's rows in the target are replaced.
    ''' </summary>
    Private Sub SaveTaskSettings(ByRef databaseMode As String, ByRef sourceDatabase As String, ByRef targetDatabase As String, ByRef copyScanSettings As Boolean, ByVal reserved1 As String, ByVal reserved2 As String, Optional ByRef taskName As String = "", Optional ByRef copyHostInput As Boolean = False, Optional ByRef copyProfiles As Boolean = False)

        ' A failing statement is skipped and the next one runs. A failed Insert therefore drops
        ' just that row and the copy goes on, and nothing is reported to the caller.
        On Error Resume Next
        Dim targetConnection, sourceRecordset
        Dim sourceConnection = Nothing
        Dim schedulesSource, schedulesTarget, scanOptionSource, scanOptionTarget, hostsListSource, hostsListTarget, hostInputSource, hostInputTarget, selectSql, hostsListSql, hostInputSql As String
        targetConnection = Nothing
        sourceRecordset = Nothing
        ' The target is opened only after the source opens, and nothing is written unless both
        ' connections succeed.
        If OpenDBConnectionEx(sourceConnection, sourceDatabase) Then
            If OpenDBConnectionEx(targetConnection, targetDatabase) Then
                If databaseMode = "Temp" Then
                    schedulesSource = "[InfotblSchedules]"
                    schedulesTarget = schedulesSource
                    selectSql = "Select * from " & schedulesSource & " Where [TaskName] = " & Quotes(taskName)
                    targetConnection.Execute("Delete from " & schedulesTarget, , adExecuteNoRecords)
                Else
                    schedulesSource = "[InfotblSchedules]"
                    schedulesTarget = schedulesSource
                    ' Example for the non-Temp case: with taskName "Weekly" and three source rows,
                    ' the target's "Weekly" rows are deleted and all three rows are inserted
                    ' tagged "Weekly". Rows belonging to other tasks stay in the target.
                    selectSql = "Select * from " & schedulesSource
                    targetConnection.Execute("Delete from " & schedulesTarget & " Where [TaskName] =" & Quotes(taskName), , adExecuteNoRecords)
                End If

                ' If this read fails, the schedule table in the target has still been cleared by
                ' the Delete above.
                If NTFSAuditorCommon.mGlob.OpenRecordsetEx(sourceConnection, sourceRecordset, selectSql) Then
                    Do While (Not sourceRecordset.EOF)
                        If copyScanSettings Then
                            ' With an empty taskName, the TaskName column is left out of the
                            ' insert entirely rather than filled.
                            If Not ISEmpty(taskName) Then
                                ' Nvl turns a null Host Input Option into 0, which is written
                                ' unquoted as a number, while the text columns go through Quotes.
                                targetConnection.Execute("Insert into " & schedulesTarget & "([TaskName],[Src Name],[RLevel],[STab],[Host Input Option]) " & "values(" & Quotes(taskName) & "," & Quotes(sourceRecordset("Src Name").value) & "," & Quotes(sourceRecordset("RLevel").value) & "," & Quotes(sourceRecordset("STab").value) & "," & Nvl(sourceRecordset("Host Input Option").value, 0) & ")")
                            Else
                                targetConnection.Execute("Insert into " & schedulesTarget & "([Src Name],[RLevel],[STab],[Host Input Option]) " & "values(" & Quotes(sourceRecordset("Src Name").value) & "," & Quotes(sourceRecordset("RLevel").value) & "," & Quotes(sourceRecordset("STab").value) & "," & Nvl(sourceRecordset("Host Input Option").value, 0) & ")")
                            End If
                        Else
                            If Not ISEmpty(taskName) Then
                                targetConnection.Execute("Insert into " & schedulesTarget & "([TaskName],[Src Name],[RLevel],[STab], [Host Input Option]) " & "values(" & Quotes(taskName) & "," & Quotes(sourceRecordset("Src Name").value) & "," & Quotes(sourceRecordset("RLevel").value) & "," & Quotes(sourceRecordset("STab").value) & "," & Nvl(sourceRecordset("Host Input Option").value, 0) & ")")
                            Else
                                targetConnection.Execute("Insert into " & schedulesTarget & "([Src Name],[RLevel],[STab], [Host Input Option]) " & "values(" & Quotes(sourceRecordset("Src Name").value) & "," & Quotes(sourceRecordset("RLevel").value) & "," & Quotes(sourceRecordset("STab").value) & "," & Nvl(sourceRecordset("Host Input Option").value, 0) & ")")
                            End If
                        End If
                        ' Without this step the loop would never reach EOF.
                        sourceRecordset.MoveNext()
                    Loop
                    ' Closing here frees the shared recordset variable for the next
                    ' OpenRecordsetEx call.
                    sourceRecordset.Close()
                End If

                ' Scan options and host lists are copied only when copyScanSettings is set and a
                ' task name is given, because every inserted row is keyed by that name.
                If copyScanSettings And Not ISEmpty(taskName) Then
                    ' Same mode split as the schedule copy: Temp reads this task's rows and
                    ' empties both target tables, otherwise it reads everything and replaces only
                    ' this task's rows.
                    If databaseMode = "Temp" Then
                        scanOptionSource = "[InfotblDomainScanOption]"
                        scanOptionTarget = scanOptionSource
                        hostsListSource = "[InfotblDomainSummaryHostsList]"
                        hostsListTarget = hostsListSource
                        selectSql = "Select * from " & scanOptionSource & " Where [TaskName] = " & Quotes(taskName)
                        hostsListSql = "Select * from " & hostsListSource & " Where [TaskName] = " & Quotes(taskName)
                        targetConnection.Execute("Delete from " & scanOptionTarget, , adExecuteNoRecords)
                        targetConnection.Execute("Delete from " & hostsListTarget, , adExecuteNoRecords)
                    Else
                        scanOptionSource = "[InfotblDomainScanOption]"
                        scanOptionTarget = scanOptionSource
                        hostsListSource = "[InfotblDomainSummaryHostsList]"
                        hostsListTarget = hostsListSource
                        selectSql = "Select * from " & scanOptionSource
                        hostsListSql = "Select * from " & hostsListSource
                        targetConnection.Execute("Delete from " & scanOptionTarget & " Where [TaskName] =" & Quotes(taskName), , adExecuteNoRecords)
                        targetConnection.Execute("Delete from " & hostsListTarget & " Where [TaskName] =" & Quotes(taskName), , adExecuteNoRecords)
                    End If

                    If NTFSAuditorCommon.mGlob.OpenRecordsetEx(sourceConnection, sourceRecordset, selectSql) Then
                        Do While (Not sourceRecordset.EOF)
                            ' Each copied row is stamped with taskName, whatever TaskName it
                            ' carried in the source.
                            targetConnection.Execute("Insert into " & scanOptionTarget & "([TaskName],[Report Name],[Domain Name],[Scan Option]) " & "values(" & Quotes(taskName) & "," & Quotes(sourceRecordset("Report Name").value) & "," & Quotes(sourceRecordset("Domain Name").value) & "," & Quotes(sourceRecordset("Scan Option").value) & ")")
                            sourceRecordset.MoveNext()
                        Loop
                        sourceRecordset.Close()
                    End If

                    ' Each read is checked on its own, so the hosts list is still copied even if
                    ' the scan option read failed.
                    If NTFSAuditorCommon.mGlob.OpenRecordsetEx(sourceConnection, sourceRecordset, hostsListSql) Then
                        Do While (Not sourceRecordset.EOF)
                            targetConnection.Execute("Insert into " & hostsListTarget & "([TaskName],[Domain Name],[Host Name]) " & "values(" & Quotes(taskName) & "," & Quotes(sourceRecordset("Domain Name").value) & "," & Quotes(sourceRecordset("Host Name").value) & ")")
                            sourceRecordset.MoveNext()
                        Loop
                        sourceRecordset.Close()
                    End If
                End If

                ' This block runs when any of the three flags is set, and unlike the scan option
                ' block it does not check taskName first.
                If copyScanSettings Or copyHostInput Or copyProfiles Then
                    If databaseMode = "Temp" Then
                        hostInputSource = "[InfotblReportHostInputSettings]"
                        hostInputTarget = "[InfotblReportHostInputSettings]"
                        hostInputSql = "SELECT * FROM " & hostInputSource & " WHERE [TaskName] = " & Quotes(taskName)
                        targetConnection.Execute("DELETE FROM " & hostInputTarget, , adExecuteNoRecords)
                    Else
                        hostInputSource = "[InfotblReportHostInputSettings]"
                        hostInputTarget = "[InfotblReportHostInputSettings]"
                        hostInputSql = "SELECT * FROM " & hostInputSource
                        targetConnection.Execute("DELETE FROM " & hostInputTarget & " WHERE [TaskName] =" & Quotes(taskName), , adExecuteNoRecords)
                    End If

                    If NTFSAuditorCommon.mGlob.OpenRecordsetEx(sourceConnection, sourceRecordset, hostInputSql) Then
                        Do While (Not sourceRecordset.EOF)
                            ' Unlike the schedule copy, Host Input Option is passed through Quotes
                            ' here rather than through Nvl.
                            targetConnection.Execute("INSERT INTO " & hostInputTarget & "([TaskName], [Report Name], [Host Input Option], [Profile Name], [Profile Type]) VALUES(" & Quotes(taskName) & "," & Quotes(sourceRecordset("Report Name").value) & "," & Quotes(sourceRecordset("Host Input Option").value) & "," & Quotes(sourceRecordset("Profile Name").value) & "," & Quotes(sourceRecordset("Profile Type").value) & ")")
                            sourceRecordset.MoveNext()
                        Loop
                        sourceRecordset.Close()
                    End If
                End If
                ' The target is closed inside the block where it opened, so if the target fails to
                ' open, only the source needs closing.
                CloseDBConnectionEx(targetConnection)
            End If
            ' The source is closed last, after every read from it is done.
            CloseDBConnectionEx(sourceConnection)
        End If

        ' Clearing the variables drops the references even when an error caused a Close above to
        ' be skipped.
        sourceRecordset = Nothing
        sourceConnection = Nothing
        targetConnection = Nothing
    End Sub

End Module
End Namespace
