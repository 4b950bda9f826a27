Imports System.Data
Imports System.Net
Imports System.Net.Sockets
Imports Pelvera.DirectoryServices

''' <summary>Part 009: a scheduled report goes out by e-mail with the report attached.</summary>
Public Class MailerTests

    ''' <summary>
    ''' A small SMTP listener on 127.0.0.1:25 (the port Mailer's SmtpClient uses) that keeps each
    ''' message it receives. netDumbster 3.1.1 fails under Mono on attachments without a Content-ID.
    ''' </summary>
    Private Class SmtpListener
        ''' <summary>
        ''' Binds the loopback address on port 25 and starts listening in the constructor, so if
        ''' another process already holds that port the test fails when the listener is created,
        ''' before any mail is sent.
        ''' </summary>
        Private ReadOnly _listener As New TcpListener(IPAddress.Loopback, 25)
        ''' <summary>
        ''' Holds one entry per DATA section: its lines joined with CRLF, without the closing dot
        ''' line. The accept callback adds entries on a pool thread under a lock on the list itself,
        ''' and the tests then read the list.
        ''' </summary>
        Public ReadOnly Messages As New List(Of String)

        Public Sub New()
            _listener.Start()
            ' Only one accept is pending at any time, and the next one is queued at the end of
            ' OnClient, so SMTP sessions are served one after another.
            _listener.BeginAcceptTcpClient(AddressOf OnClient, Nothing)
        End Sub

        Private Sub OnClient(ByVal result As IAsyncResult)
            Dim client As TcpClient
            Try
                ' Once Stop has closed the listener, the pending accept completes with
                ' ObjectDisposedException; returning here without queueing another accept ends the
                ' chain.
                client = _listener.EndAcceptTcpClient(result)
            Catch ex As ObjectDisposedException
                Return
            End Try
            Using client
                Dim reader As New StreamReader(client.GetStream())
                Dim writer As New StreamWriter(client.GetStream()) With {.AutoFlush = True, .NewLine = vbCrLf}
                ' The client waits for this greeting before it sends EHLO, so it has to be written
                ' before the first read.
                writer.WriteLine("220 localhost")
                Dim line As String = reader.ReadLine()
                ' Every command other than DATA, EHLO included, gets a plain 250. The session ends
                ' on QUIT or when the client closes the stream, and ReadLine then returns Nothing.
                Do While line IsNot Nothing AndAlso Not line.StartsWith("QUIT")
                    If line.StartsWith("DATA") Then
                        writer.WriteLine("354 end with .")
                        Dim data As New Text.StringBuilder
                        line = reader.ReadLine()
                        ' A line holding only a dot ends the message body. Dot-stuffed lines are
                        ' stored exactly as they arrive.
                        Do While line IsNot Nothing AndAlso line <> "."
                            data.Append(line).Append(vbCrLf)
                            line = reader.ReadLine()
                        Loop
                        SyncLock Messages
                            Messages.Add(data.ToString())
                        End SyncLock
                    End If
                    ' After a DATA section this same reply confirms that the message was accepted.
                    writer.WriteLine("250 OK")
                    line = reader.ReadLine()
                Loop
                writer.WriteLine("221 bye")
            End Using
            _listener.BeginAcceptTcpClient(AddressOf OnClient, Nothing)
        End Sub

        Public Sub [Stop]()
            _listener.Stop()
        End Sub
    End Class

    ''' <summary>
    ''' Builds a one-row table with a Folder and an Account column, so the attachment should contain
    ''' the account "CORP\auditor".
    ''' </summary>
    Private Shared Function ReportTable() As DataTable
        Dim table As New DataTable("ResultTable")
        table.Columns.Add("Folder")
        table.Columns.Add("Account")
        table.Rows.Add("\\FS01\Share", "CORP\auditor")
        Return table
    End Function

    <Fact>
    Public Sub ScheduledReportIsMailedWithTheReportAttached()
        Dim exportPath As String = Path.Combine(Path.GetTempPath(), "p002-mail")
        Dim server As New SmtpListener
        Try
            Dim mailer As New Mailer("NTFS Security Auditor", "NTFSSecurityAuditor", "2.0", "Share Permissions", exportPath, Path.Combine(exportPath, "error.log"), False, -1, "127.0.0.1", "auditor@corp.example")
            ' The recipient list ends with a semicolon, yet exactly one message with a single To
            ' address is expected, so the empty entry after the separator must add no recipient.
            Assert.Equal(EMailStaus.Success, mailer.SendMailInScheduleMode(ReportTable(), "admin@corp.example;", "Share Permissions", "Report attached.", "csv", False))

            Assert.Equal(1, server.Messages.Count)
            Dim message As String = server.Messages(0)
            Assert.Contains("To: admin@corp.example", message)
            Dim attachment As String = message.Substring(message.IndexOf("attachment; filename=""Share Permissions.csv"""))
            ' The text after the first blank line that follows the attachment's filename header is
            ' its base64 body. The body ends at the first '-', which starts the MIME boundary;
            ' base64 never contains '-'.
            Dim content As String = attachment.Split({vbCrLf & vbCrLf}, StringSplitOptions.None)(1).Split("-"c)(0)
            Assert.Contains("CORP\auditor", Text.Encoding.UTF8.GetString(Convert.FromBase64String(content.Replace(vbCrLf, ""))))
            ' Passes only if the export folder exists and holds no subfolders after the mail has
            ' been sent.
            Assert.Empty(Directory.GetDirectories(exportPath))
        Finally
            ' Stopping in Finally frees port 25 even when an assertion fails; without it the next
            ' test could not bind its own listener.
            server.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub NoMailIsSentWithoutAnSmtpServer_OrWhenTheSendFails_AndTheCallSaysFailure()
        Dim exportPath As String = Path.Combine(Path.GetTempPath(), "p002-mail-none")
        Dim server As New SmtpListener
        Try
            Dim mailer As New Mailer("NTFS Security Auditor", "NTFSSecurityAuditor", "2.0", "Share Permissions", exportPath, Path.Combine(exportPath, "error.log"), False, -1, "", "auditor@corp.example")
            ' With an empty server name the call returns Failure, nothing reaches the listener,
            ' and the reason is written to error.log in the export folder.
            Assert.Equal(EMailStaus.Failure, mailer.SendMailInScheduleMode(ReportTable(), "admin@corp.example", "Share Permissions", "Report attached.", "csv", False))
            Assert.Empty(server.Messages)
            Assert.Contains("SMTP server name cannot be empty.", File.ReadAllText(Path.Combine(exportPath, "error.log")))
            ' This name is in a reserved top-level domain that does not resolve, so the second
            ' send fails while connecting rather than on validation.
            mailer.SMTPServerName = "smtp.invalid"
            Assert.Equal(EMailStaus.Failure, mailer.SendMailInScheduleMode(ReportTable(), "admin@corp.example", "Share Permissions", "Report attached.", "csv", False))
        Finally
            server.Stop()
        End Try
    End Sub

    ''' <summary>A built-in report's E-mail (001): the dialog filled in and Send, the mail goes out and the call says it was sent.</summary>
    <Fact>
    Public Sub ReportMailedFromItsDialog_IsReportedAsSent()
        Dim server As New SmtpListener
        Try
            ConfigArchiveTests.WhenShown(Function(f) f.Text = "E-mail Report",
                                         Sub(f)
                                             Dim boxes = f.Controls.OfType(Of Windows.Forms.TextBox)().ToArray() ' SMTP server, from, to
                                             boxes(0).Text = "127.0.0.1" : boxes(1).Text = "auditor@corp.example" : boxes(2).Text = "admin@corp.example"
                                             f.Controls.OfType(Of Windows.Forms.Button)().First(Function(b) b.Text = "Send").PerformClick()
                                         End Sub)
            Dim report As New NTFSAUDITOR.frmBuiltinReport With {.ReportHeaderName = "Share Permissions"}
            ' True is the result for a sent mail. The single message counted next proves that the
            ' Send click really went through the listener.
            Assert.True(ReportScheduling.DatabaseHelper.EmailReportViewerDataEXForPermissionData(report, ReportTable(), "", "Nothing", "Nothing", False, True))
            Assert.Equal(1, server.Messages.Count)
            report.Dispose()
        Finally
            server.Stop()
        End Try
    End Sub

End Class
