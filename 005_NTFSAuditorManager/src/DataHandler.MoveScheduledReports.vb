Option Strict Off
Option Explicit On

Imports System.Security.Principal
Imports NTFSAuditorCommon
Imports System.Math
Imports NTFSAuditorDataCom
Imports App.SystemReport

Partial Public Class DataHandler

    ''' <summary>
    ''' Copies schedules from sOldTableName into sNewTableName, then adds default HTML-export rows
    ''' for schedules in the tblSchedules table that carries the sTable prefix. Table names are
    ''' pasted into the SQL as given.
    ''' </summary>
    Private Sub MoveScheduledReportsToNewTable(ByRef sDBPath As String, ByRef sOldTableName As String, ByRef sNewTableName As String, ByVal sTable As String)
        ' cn starts as Nothing so that the Finally block can test it safely even when
        ' OpenDBConnectionEx returns False and the Exit Sub runs before any connection exists.
        Dim cn As Object = Nothing
        Dim rsNew As Object
        Dim rsRecs As Object = Nothing
        
        ' rsNew stays Nothing unless the first phase obtains a recordset, and the second phase
        ' creates one only in that case.
        rsNew = Nothing
        ' psPrinter remains empty when no copied schedule has a non-null Printer, so the default
        ' rows then get an empty printer value.
        Dim psPrinter As String = ""
        Try
            If Not OpenDBConnectionEx(cn, sDBPath) Then Exit Sub
            ' The ADO State is nonzero once the connection is open, and with late binding a
            ' nonzero State counts as True here.
            If cn.State Then
                ' Move the ones without filters first
                OpenRecordsetEx(cn, rsRecs, "Select * from " & sOldTableName & " where [File Name] is not null and [Report Title] is not null")
                ' If the old-table query does not open, the copy is skipped, but the second phase
                ' still runs on the same connection.
                If rsRecs.State Then
                    ' The 1=2 filter returns no rows, giving an empty recordset with the new
                    ' table's columns for AddNew.
                    OpenRecordsetEx(cn, rsNew, "Select * from " & sNewTableName & " where 1=2")
                    If rsNew.State Then
                        ' Each source row becomes exactly one new row. Src Name maps to Report
                        ' Name, and every other column copies to the field of the same name, nulls
                        ' included.
                        Do While Not rsRecs.EOF
                            rsNew.AddNew()
                            rsNew("TaskName") = rsRecs("TaskName").value
                            rsNew("Report Name") = rsRecs("Src Name").value
                            rsNew("Export") = rsRecs("Export").value
                            rsNew("Export Path") = rsRecs("Export Path").value
                            rsNew("Export Format") = rsRecs("Export Format").value
                            rsNew("Print") = rsRecs("Print").value
                            rsNew("Printer") = rsRecs("Printer").value
                            rsNew("File Name") = rsRecs("File Name").value
                            rsNew("Report Title") = rsRecs("Report Title").value
                            rsNew("Email") = rsRecs("Email").value
                            rsNew("Email Format") = rsRecs("Email Format").value
                            rsNew("To Address") = rsRecs("To Address").value
                            rsNew("From Address") = rsRecs("From Address").value
                            rsNew("Mail Subject") = rsRecs("Mail Subject").value
                            rsNew("Mail Body") = rsRecs("Mail Body").value
                            rsNew("SMTP Server") = rsRecs("SMTP Server").value
                            rsNew("Is Zip") = rsRecs("Is Zip").value
                            rsNew("Display Name") = rsRecs("Display Name").value
                            ' Update commits each row on its own, so a failure on a later row
                            ' leaves the earlier rows in the new table.
                            rsNew.Update()
                            ' Keeps the first printer found so the default rows below can reuse
                            ' it.
                            If DatabaseHelpers.ISEmpty(psPrinter) AndAlso Not IsDBNull(rsRecs("Printer").value) Then
                                psPrinter = rsRecs("Printer").value
                            End If
                            rsRecs.MoveNext()
                        Loop
                        rsNew.Close()
                    End If
                    rsRecs.Close()
                End If
                ' Now to the historical ones
                OpenRecordsetEx(cn, rsRecs, "Select [TaskName], [STab] from [" & sTable & "tblSchedules] where [Option] is null group by [STab], [TaskName] order by [TaskName]")
                ' The grouping gives one row per distinct TaskName and STab pair whose Option is
                ' null. For example, a task with schedules on three tabs produces three default
                ' rows.
                If rsRecs.State Then
                    If rsNew Is Nothing Then rsNew = CreateObject("ADODB.Recordset")
                    ' The statement reopens the object that was closed after the first phase, or
                    ' the newly created one, against the same new table.
                    rsNew.Open("Select * from " & sNewTableName & " where 1=2", cn, DatabaseHelpers.AdoCursorType.adOpenForwardOnly, DatabaseHelpers.AdoLockType.adLockPessimistic)
                    If rsNew.State Then
                        Do While Not rsRecs.EOF
                            rsNew.AddNew()
                            rsNew("TaskName") = rsRecs("TaskName").Value
                            rsNew("Report Name") = rsRecs("STab").Value
                            rsNew("Export") = "Y"
                            ' CurrentPath is evaluated again for every inserted row rather than
                            ' once before the loop.
                            rsNew("Export Path") = CurrentPath("Export", True)
                            rsNew("Export Format") = "HTML"
                            rsNew("Print") = "N"
                            rsNew("Printer") = psPrinter
                            rsNew.Update()
                            rsRecs.MoveNext()
                        Loop
                        rsNew.Close()
                    End If
                    rsRecs.Close()
                End If
                ' The connection is closed here on success, and the State check in Finally then
                ' skips a second Close.
                cn.Close()
            End If
        Catch exError As Exception
            ' Errors are logged, not rethrown. No transaction is used, so rows already written by
            ' Update stay in the new table.
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MoveScheduledReportsToNewTableSQL")
        Finally
            ' Finally runs after success, after a logged error and after the early Exit Sub, so
            ' any connection still open is closed on every path.
            If cn IsNot Nothing AndAlso cn.State <> 0 Then cn.Close()
            rsRecs = Nothing
            rsNew = Nothing
            cn = Nothing
        End Try
        
    End Sub

End Class
