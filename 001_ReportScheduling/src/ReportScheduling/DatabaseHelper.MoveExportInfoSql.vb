' Copies report export settings from [InfotblScheduledReports] in one database into the same table
' in a second database, replacing what the target held for the task. Two connections are opened
' first. The source is read through a recordset, and each row is written to the target by a built
' Insert statement. Whether query is "Temp" decides which rows are read and which are deleted.
' IsMultiFileEXI and whether TaskName is empty decide the Insert column list. Any runtime error is
' logged, and control resumes at a shared cleanup block.
Namespace ReportScheduling
Partial Module DatabaseHelper

    Private Sub MoveExportInfoOfReportsForTaskSql(ByRef query As String, ByRef strConnect As String, ByRef strRestoreConnect As String, ByRef IsMultiFileEXI As Boolean, ByVal Username As String, ByVal TaskPassword As String, Optional ByRef TaskName As String = "")
On Error GoTo ErrorHandler
Dim cn As Object = Nothing
Dim rs As Object = Nothing
Dim cnObj As Object = Nothing

Dim tableName As String = String.Empty
Dim sourceTableName As String = String.Empty
Dim strSelectSourceTable As String = String.Empty
Dim strQuery As String = String.Empty

Dim success As Boolean = False
Dim IsConnectInfo As Boolean = False
Dim selOK As Boolean = False

' cn reads from strConnect's database and cnObj writes to strRestoreConnect's. Nothing is copied
' unless both open; the cleanup block closes whichever object is set.
success = OpenDBConnectionEx(cn, strConnect)
IsConnectInfo = OpenDBConnectionEx(cnObj, strRestoreConnect)

If success = True Then
    If IsConnectInfo = True Then
        ' With query "Temp", only the source rows for TaskName are read and the whole target table
        ' is emptied. Otherwise every source row is read, and only the target rows for TaskName
        ' are deleted. For example, with TaskName "Nightly" and query "Temp", the target ends up
        ' holding just the source's "Nightly" rows.
        If query = "Temp" Then
            tableName = "[InfotblScheduledReports]"
            sourceTableName = tableName
            strSelectSourceTable = "Select * from " & tableName & " Where [TaskName] = " & Quotes(TaskName)
            ' The delete builds no recordset (adExecuteNoRecords).
            cnObj.Execute("Delete from " & sourceTableName & "", , adExecuteNoRecords)
        Else
            tableName = "[InfotblScheduledReports]"
            sourceTableName = tableName
            strSelectSourceTable = "Select * from " & tableName
            ' The delete runs before the copy loop, so the rows inserted below are not removed by
            ' it.
            cnObj.Execute("Delete from " & sourceTableName & " Where [TaskName] =" & Quotes(TaskName), , adExecuteNoRecords)
        End If
        ' The select runs on the source connection cn, while the delete and the inserts go to
        ' cnObj. If the select fails, nothing is inserted, but the target rows have already been
        ' deleted.
        selOK = NTFSAuditorCommon.mGlob.OpenRecordsetEx(cn, rs, strSelectSourceTable)
        If selOK = True Then
            Do While Not rs.EOF

                ' The multi-file form leaves out [File Name] and [Report Title], so those columns
                ' are neither read from the source nor written to the target.
                If IsMultiFileEXI = True Then
                    ' When TaskName is not empty, it is written into [TaskName] for every copied
                    ' row in place of any source value. Otherwise [TaskName] is left out of the
                    ' Insert. Every value is passed through Quotes before it is joined into the
                    ' statement text.
                    If Not (ISEmpty(TaskName)) Then
                        cnObj.Execute("Insert into " & sourceTableName & "([TaskName],[Report Name],[Export],[Export Path],[Export Format],[Print],[Printer],[Email],[Email Format],[To Address],[From Address],[Mail Subject],[Mail Body],[SMTP Server],[Is Zip],[Display Name] ) values(" & Quotes(TaskName) & "," & Quotes(rs("Report Name").value) & "," & Quotes(rs("Export").value) & "," & Quotes(rs("Export Path").value) & "," & Quotes(rs("Export Format").value) & "," & Quotes(rs("Print").value) & "," & Quotes(rs("Printer").value) & "," & Quotes(rs("Email").value) & "," & Quotes(rs("Email Format").value) & "," & Quotes(rs("To Address").value) & "," & Quotes(rs("From Address").value) & "," & Quotes(rs("Mail Subject").value) & "," & Quotes(rs("Mail Body").value) & "," & Quotes(rs("SMTP Server").value) & "," & Quotes(rs("Is Zip").value) & "," & Quotes(rs("Display Name").value) & ")")
                    Else
                        cnObj.Execute("Insert into " & sourceTableName & "([Report Name],[Export],[Export Path],[Export Format],[Print],[Printer],[Email],[Email Format],[To Address],[From Address],[Mail Subject],[Mail Body],[SMTP Server],[Is Zip],[Display Name] ) values(" & Quotes(rs("Report Name").value) & "," & Quotes(rs("Export").value) & "," & Quotes(rs("Export Path").value) & "," & Quotes(rs("Export Format").value) & "," & Quotes(rs("Print").value) & "," & Quotes(rs("Printer").value) & "," & Quotes(rs("Email").value) & "," & Quotes(rs("Email Format").value) & "," & Quotes(rs("To Address").value) & "," & Quotes(rs("From Address").value) & "," & Quotes(rs("Mail Subject").value) & "," & Quotes(rs("Mail Body").value) & "," & Quotes(rs("SMTP Server").value) & "," & Quotes(rs("Is Zip").value) & "," & Quotes(rs("Display Name").value) & ")")
                    End If
                Else
                    If Not (ISEmpty(TaskName)) Then
                        cnObj.Execute("Insert into " & sourceTableName & "([TaskName],[Report Name],[Export],[Export Path],[Export Format],[Print],[Printer],[File Name],[Report Title],[Email],[Email Format],[To Address],[From Address],[Mail Subject],[Mail Body],[SMTP Server],[Is Zip],[Display Name]) values(" & Quotes(TaskName) & "," & Quotes(rs("Report Name").value) & "," & Quotes(rs("Export").value) & "," & Quotes(rs("Export Path").value) & "," & Quotes(rs("Export Format").value) & "," & Quotes(rs("Print").value) & "," & Quotes(rs("Printer").value) & "," & Quotes(rs("File Name").value) & "," & Quotes(rs("Report Title").value) & "," & Quotes(rs("Email").value) & "," & Quotes(rs("Email Format").value) & "," & Quotes(rs("To Address").value) & "," & Quotes(rs("From Address").value) & "," & Quotes(rs("Mail Subject").value) & "," & Quotes(rs("Mail Body").value) & "," & Quotes(rs("SMTP Server").value) & "," & Quotes(rs("Is Zip").value) & "," & Quotes(rs("Display Name").value) & ")")
                    Else
                        cnObj.Execute("Insert into " & sourceTableName & "([Report Name],[Export],[Export Path],[Export Format],[Print],[Printer],[File Name],[Report Title],[Email],[Email Format],[To Address],[From Address],[Mail Subject],[Mail Body],[SMTP Server],[Is Zip],[Display Name]) values(" & Quotes(rs("Report Name").value) & "," & Quotes(rs("Export").value) & "," & Quotes(rs("Export Path").value) & "," & Quotes(rs("Export Format").value) & "," & Quotes(rs("Print").value) & "," & Quotes(rs("Printer").value) & "," & Quotes(rs("File Name").value) & "," & Quotes(rs("Report Title").value) & "," & Quotes(rs("Email").value) & "," & Quotes(rs("Email Format").value) & "," & Quotes(rs("To Address").value) & "," & Quotes(rs("From Address").value) & "," & Quotes(rs("Mail Subject").value) & "," & Quotes(rs("Mail Body").value) & "," & Quotes(rs("SMTP Server").value) & "," & Quotes(rs("Is Zip").value) & "," & Quotes(rs("Display Name").value) & ")")
                    End If
                End If
                ' Advancing the recordset is what brings the loop to EOF; without it the same row
                ' would be inserted endlessly.
                rs.MoveNext()
            Loop
            CloseRecordsetEx(rs)
        End If
        CloseDBConnectionEx(cn)
    End If
    CloseDBConnectionEx(cnObj)
End If
' This block is reached both after a normal run and from the error handler, so rs, cn and cnObj
' are closed here whenever they are still set.
ExitProc:
	If Not rs Is Nothing Then
		CloseRecordsetEx(rs)
	End If

	If Not cn Is Nothing Then
		CloseDBConnectionEx(cn)
	End If

	If Not cnObj Is Nothing Then
		CloseDBConnectionEx(cnObj)
	End If
Exit Sub
ErrorHandler:
    ' Logs the error number and description under "mGlob" and "MoveExportInfoOfReportsForTaskSQL",
    ' then resumes at cleanup so the error is not raised to the caller.
    NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "MoveExportInfoOfReportsForTaskSQL")
    Resume ExitProc
End Sub

End Module
End Namespace
