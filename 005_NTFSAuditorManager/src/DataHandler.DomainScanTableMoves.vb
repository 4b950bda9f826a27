' Copies domain scan configuration from a source table into a destination table over a connection
' opened from a connection string, and tags each new row with the report name "Domains-Summary".
' One routine copies per-domain scan option rows and the other copies domain host rows. A row tied
' to a task keeps its task name only when that task is found in the schedule table named by the
' taskTable prefix. Rows without a task are inserted without a task name. Each routine opens one
' connection object, uses it for both the reads and the inserts, and closes it at the end.
Option Strict Off
Option Explicit On

Imports NTFSAuditorCommon
Imports App.SystemReport
Partial Public Class DataHandler

    ''' <summary>
    ''' Moves domain scan settings from the source table to a new table
    ''' </summary>
    Private Sub MoveDomainScanSettingsToNewTable(ByRef external_conn As String, ByRef mysourcetable As String, ByRef mydesttable As String, ByVal taskTable As String)
        ' If any statement fails, the handler logs it and Resume Next continues with the following
        ' statement, so one failed insert does not stop the rest of the copy.
        On Error GoTo ErrorHandler

        Dim bIsExistinTask As Boolean
        Dim bisactiveTask As Boolean
        Dim lngCount As Short
        Dim s_SQLQuery As String
        Dim s_Sub_sqlQuery As String
        Dim objTable As Object = Nothing
        Dim rs1 As Object = Nothing
        Dim s_innerSQL As String

        ' The column list is left open on purpose, so each branch can append ", [TaskName]" before
        ' closing it, as in ") Values('corp', 0, 'Domains-Summary')".
        s_SQLQuery = "Insert into " & mydesttable & "([Domain Name], [Scan Option], " & "[Report Name]"
        If Not (OpenDBConnectionEx(rs1, external_conn)) Then
            Exit Sub
        End If
        ' A State of zero means the connection did not open; in that case nothing is copied and
        ' only the references are cleared.
        If rs1.State Then
            lngCount = 0
            ' The first pass reads rows of the "summary" task with option 0. These are always
            ' inserted without a task name, and lngCount supplies the option value.
            OpenRecordsetExWithLocation(rs1, objTable, "Select [TaskName], [Domain Name], [Option Number] from " & mysourcetable & " Where [TaskName] = " & DatabaseHelpers.Quotes("summary") & " And [Option Number] = " & lngCount, mGlob.CursorLocationEnum.adUseClient)
            While objTable.State <> 0 AndAlso Not objTable.EOF
                s_innerSQL = s_SQLQuery & ") Values(" & DatabaseHelpers.Quotes((objTable("Domain Name").Value)) & ", " & lngCount & ", " & DatabaseHelpers.Quotes("Domains-Summary") & ")"
                ' No recordset is built for an insert (adExecuteNoRecords).
                rs1.execute(s_innerSQL, , mGlob.adExecuteNoRecords)
                objTable.MoveNext()
            End While
            objTable.Close()

            ' This is checked once, before the option 1 loop, because it does not depend on the
            ' row. It tells whether "summary" is scheduled as a Standard task.
            bisactiveTask = DatabaseHelpers.HasData("Select [TaskName] from [" & taskTable & "tblScheduleMain] where [TaskName] = " & DatabaseHelpers.Quotes("summary") & " And [TaskType] = " & DatabaseHelpers.Quotes("Standard"), external_conn)

            lngCount = 1
            OpenRecordsetEx(rs1, objTable, "Select [TaskName], [Domain Name], [Option Number] from " & mysourcetable & " Where [TaskName] = " & DatabaseHelpers.Quotes("summary") & " And [Option Number] = " & lngCount)
            While objTable.State <> 0 AndAlso Not objTable.EOF
                ' For option 1, a domain already listed in the summary hosts list is copied with
                ' its task name, but only while the summary task is active. A domain that is not
                ' listed is copied without a task name.
                bIsExistinTask = DatabaseHelpers.HasData("Select [TaskName] from [" & taskTable & "tblDomSummaryHostsList]  where [TaskName] = " & DatabaseHelpers.Quotes("summary") & " and [Domain Name] = " & DatabaseHelpers.Quotes(objTable("Domain Name").Value), external_conn)

                ' Clearing the query first means a listed domain with an inactive task builds no
                ' statement, so the length check below skips the insert.
                s_Sub_sqlQuery = vbNullString
                If bIsExistinTask Then
                    If bisactiveTask Then
                        s_Sub_sqlQuery = s_SQLQuery & ", [TaskName]) Values(" & DatabaseHelpers.Quotes((objTable("Domain Name").Value)) & ", " & lngCount & ", " & DatabaseHelpers.Quotes("Domains-Summary") & ", " & DatabaseHelpers.Quotes((objTable("TaskName").Value)) & ")"
                    End If
                Else
                    s_Sub_sqlQuery = s_SQLQuery & ") Values(" & DatabaseHelpers.Quotes((objTable("Domain Name").Value)) & ", " & lngCount & ", " & DatabaseHelpers.Quotes("Domains-Summary") & ")"
                End If

                If Len(s_Sub_sqlQuery) > 0 Then
                    rs1.execute(s_Sub_sqlQuery, , mGlob.adExecuteNoRecords)
                End If

                objTable.MoveNext()
            End While
            objTable.Close()

            'move only if task selected
            OpenRecordsetEx(rs1, objTable, "Select [TaskName], [Domain Name], [Option Number] from " & mysourcetable & " Where [TaskName] <> " & DatabaseHelpers.Quotes("summary"))
            While objTable.State <> 0 AndAlso Not objTable.EOF
                'check if this task present in tblScheduleMain
                If DatabaseHelpers.HasData("Select [TaskName] from [" & taskTable & "tblScheduleMain] where [TaskName] = " & DatabaseHelpers.Quotes(objTable("TaskName").Value), external_conn) Then
                    ' Here the option number comes from the row itself and is passed through
                    ' Quotes, while the summary passes write the counter unquoted.
                    s_innerSQL = s_SQLQuery & ", [TaskName]) Values(" & DatabaseHelpers.Quotes(objTable("Domain Name").Value) & ", " & DatabaseHelpers.Quotes(objTable("Option Number").Value) & ", " & DatabaseHelpers.Quotes("Domains-Summary") & ", " & DatabaseHelpers.Quotes(objTable("TaskName").Value) & ")"
                    rs1.execute(s_innerSQL, , mGlob.adExecuteNoRecords)
                End If
                objTable.MoveNext()
            End While
            rs1.Close()
        End If
        objTable = Nothing
        rs1 = Nothing
        Exit Sub

ErrorHandler:
        WriteToLog(Err.Number, Err.Description, "Datahandler", "MoveDomainScanSettingsToNewTable")
        ' Resume Next returns to the statement after the one that failed.
        Resume Next
    End Sub
    ''' <summary>
    ''' Moves scan hosts from the source table to a new table
    ''' </summary>
    Private Sub MoveDomainScanHostsListToNewTable(ByRef external_conn As String, ByRef mysourcetable As String, ByRef mydesttable As String, ByVal taskTable As String)
        ' These are declared outside the Try so that Finally can still close them after an
        ' exception.
        Dim objTable As Object = Nothing
        Dim rs1 As Object = Nothing

        Try
            Dim s_SQLQuery As String
            Dim s_innerSQL As String

            If Not (OpenDBConnectionEx(rs1, external_conn)) Then
                Exit Sub
            End If
            If rs1.State Then
                s_SQLQuery = "Insert into " & mydesttable & "([Domain Name], [Host Name], " & "[Report Name]"
                ' Host rows that have no task are copied first, using the shorter column list.
                OpenRecordsetEx(rs1, objTable, "Select [TaskName], [Domain Name], [Host Name] from " & mysourcetable & " where [TaskName] is null")
                If objTable.State Then
                    While Not objTable.EOF
                        s_innerSQL = s_SQLQuery & ") Values(" & DatabaseHelpers.Quotes(objTable("Domain Name").Value) & ", " & DatabaseHelpers.Quotes(objTable("Host Name").Value) & ", " & DatabaseHelpers.Quotes("Domains-Summary") & ")"
                        rs1.execute(s_innerSQL, , mGlob.adExecuteNoRecords)
                        objTable.MoveNext()
                    End While
                    objTable.Close()
                End If

                OpenRecordsetEx(rs1, objTable, "Select [TaskName], [Domain Name], [Host Name] from " & mysourcetable & " where [TaskName] is not null order by [TaskName]")
                If objTable.State Then
                    ' The column list is extended only after the untasked pass has finished, so
                    ' every insert in this pass includes the task name.
                    s_SQLQuery = s_SQLQuery & ", [TaskName]"
                    While Not objTable.EOF
                        ' A lookup runs for every row, and hosts whose task is missing from the
                        ' schedule table are dropped.
                        If DatabaseHelpers.HasData("Select [TaskName] from [" & taskTable & "tblScheduleMain] where [TaskName] = " & DatabaseHelpers.Quotes((objTable("TaskName").Value)), external_conn) = True Then
                            s_innerSQL = s_SQLQuery & ") Values(" & DatabaseHelpers.Quotes((objTable("Domain Name").Value)) & ", " & DatabaseHelpers.Quotes((objTable("Host Name").Value)) & ", " & DatabaseHelpers.Quotes("Domains-Summary") & ", " & DatabaseHelpers.Quotes((objTable("TaskName").Value)) & ")"
                            rs1.execute(s_innerSQL, , mGlob.adExecuteNoRecords)
                        End If
                        objTable.MoveNext()
                    End While
                    objTable.Close()
                End If

                rs1.Close()
            End If
        Catch Excep As Exception
            ' Inserts that ran before the exception are not undone here. The method logs the error
            ' and ends through Finally.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MoveDomainScanHostsListToNewTableSQL")
        Finally
            ' An exception can leave either object open, so whatever still reports a nonzero State
            ' is closed here.
            If objTable IsNot Nothing AndAlso objTable.State Then objTable.Close()
            If rs1 IsNot Nothing AndAlso rs1.State Then rs1.Close()
            objTable = Nothing
            rs1 = Nothing
        End Try
    End Sub
End Class
