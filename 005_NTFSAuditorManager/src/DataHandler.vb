' Copies report schedules within one Jet database in two passes over a single ADO connection. The
' first pass copies each complete row from the old schedule table into the report table. The
' second pass adds a default HTML-export row for each task and source table listed in
' tblSchedules. The first printer found in the first pass is reused for every row of the second. A
' Finally block cancels any unfinished insert and closes whatever is still open.
Imports NTFSAuditorCommon.mGlob
Imports App.SystemReport

Partial Public Class DataHandler

    ''' <summary>
    ''' sDB is the database file path; sSTab and sRTab are joined directly into the SQL text, so
    ''' they must be exact table names in that file.
    ''' </summary>
    Private Sub ProcessScheduleDatabase(ByRef sDB As String, ByRef sSTab As String, ByRef sRTab As String)

        'copies schedules from the old schedule table into the report table
        Dim cnData As Object 'ADODB.Connection
        Dim rsData As Object 'ADODB.Recordset
        Dim rsData1 As Object 'ADODB.Recordset
        ' Stays empty until the first copied row with a non-null Printer; for rows with Printer
        ' null, "P1", "P2" it ends as "P1".
        Dim sPrinter As String = ""

        'connect to old database
        cnData = CreateObject("ADODB.Connection")
        cnData.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sDB)
        Try

        If cnData.State Then
            rsData = CreateObject("ADODB.Recordset")

            ' Rows lacking File Name or Report Title are not copied; each row is read once in
            ' order, so a forward-only read-only cursor is enough.
            rsData.Open("Select * from " & sSTab & " where [File Name] is not null and [Report Title] is not null", cnData, DatabaseHelpers.AdoCursorType.adOpenForwardOnly, DatabaseHelpers.AdoLockType.adLockReadOnly)
            If rsData.State Then

                'open new table for data insert
                rsData1 = CreateObject("ADODB.Recordset")

                ' The always-false filter returns no rows, opening only the table's schema so
                ' AddNew can append without loading existing records.
                rsData1.Open("Select * from " & sRTab & " where 1=2", cnData, DatabaseHelpers.AdoCursorType.adOpenForwardOnly, DatabaseHelpers.AdoLockType.adLockPessimistic)
                If rsData1.State Then

                    Do While Not rsData.EOF
                        rsData1.AddNew()

                        rsData1("TaskName") = rsData("TaskName").value
                        ' The source column Src Name is stored under Report Name in the new table.
                        rsData1("Report Name") = rsData("Src Name").value
                        rsData1("Export") = rsData("Export").value
                        rsData1("Export Path") = rsData("Export Path").value
                        rsData1("Export Format") = rsData("Export Format").value
                        rsData1("Print") = rsData("Print").value
                        rsData1("Printer") = rsData("Printer").value
                        rsData1("File Name") = rsData("File Name").value
                        rsData1("Report Title") = rsData("Report Title").value
                        rsData1("Email") = rsData("Email").value
                        rsData1("Email Format") = rsData("Email Format").value
                        rsData1("To Address") = rsData("To Address").value
                        rsData1("From Address") = rsData("From Address").value
                        rsData1("Mail Subject") = rsData("Mail Subject").value
                        rsData1("Mail Body") = rsData("Mail Body").value
                        rsData1("SMTP Server") = rsData("SMTP Server").value
                        rsData1("Is Zip") = rsData("Is Zip").value
                        rsData1("Display Name") = rsData("Display Name").value

                        rsData1.Update()

                        ' Only the first non-null printer is kept; later values never overwrite
                        ' it.
                        If DatabaseHelpers.ISEmpty(sPrinter) AndAlso Not IsDBNull(rsData("Printer").value) Then
                            sPrinter = rsData("Printer").value
                        End If

                        rsData.MoveNext()
                    Loop
                    rsData1.Close()
                End If
                rsData.Close()
            End If

            '*** move NTFS schedules to table
            rsData.Open("Select [TaskName], [STab] from tblSchedules where [Option] is null group by [STab], [TaskName] order by [TaskName]", cnData, DatabaseHelpers.AdoCursorType.adOpenForwardOnly, DatabaseHelpers.AdoLockType.adLockReadOnly)
            If rsData.State Then
                'open new table for data insert
                rsData1.Open("Select * from " & sRTab & " where 1=2", cnData, DatabaseHelpers.AdoCursorType.adOpenForwardOnly, DatabaseHelpers.AdoLockType.adLockPessimistic)
                If rsData1.State Then

                    Do While Not rsData.EOF
                        rsData1.AddNew()

                        rsData1("TaskName") = rsData("TaskName").Value
                        rsData1("Report Name") = rsData("STab").Value
                        ' Fixed defaults: export HTML to the application's Export path, no
                        ' printing.
                        rsData1("Export") = "Y"
                        rsData1("Export Path") = CurrentPath("Export", True)
                        rsData1("Export Format") = "HTML"
                        rsData1("Print") = "N"
                        rsData1("Printer") = sPrinter

                        rsData1.Update()

                        rsData.MoveNext()
                    Loop
                    rsData1.Close()
                End If
                rsData.Close()
            End If

            cnData.Close()
        End If

        Finally
            ' A nonzero EditMode means an AddNew was never completed, for example when Update
            ' threw; cancelling it before Close discards the partial row.
            If rsData1 IsNot Nothing AndAlso rsData1.State Then
                If rsData1.EditMode <> 0 Then rsData1.CancelUpdate()
                rsData1.Close()
            End If
            If rsData IsNot Nothing AndAlso rsData.State Then rsData.Close()
            If cnData.State Then cnData.Close()
        ' Dropping the references lets the COM objects be released.
        rsData = Nothing
        rsData1 = Nothing
        cnData = Nothing
        End Try

    End Sub

End Class
