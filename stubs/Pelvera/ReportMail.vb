' Stand-ins for two classes of the maker's report viewer Pelvera.ReportViewer.Manager whose names
' are scrambled (IKYvb, I2CLB); their members are taken from the call sites only (009's Mailer):
' - IKYvb: the report e-mail dialog (SMTP server, from, to, subject, body, format, zip). Send
'   exports the report through I2CLB into a folder under ExportPath, zips it when asked, and sends
'   it with System.Net.Mail to the SMTP server entered (port 25).
' - I2CLB: exports a report without a window, zips a file (System.IO.Compression) and appends
'   lines to an error log file.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.IO.Compression
Imports System.Windows.Forms

Namespace Pelvera.ReportViewer.Manager

    Public NotInheritable Class I2CLB

        Private Sub New()
        End Sub

        ''' <summary>Appends "time  class  procedure  number  message" to the log file.</summary>
        Public Shared Sub WriteToLogFile(ByVal className As String, ByVal procedureName As String, ByVal message As String, ByVal logFileName As String, ByVal errorNumber As Integer)
            If String.IsNullOrEmpty(logFileName) Then Return
            Try
                Dim folder As String = Path.GetDirectoryName(logFileName)
                If Not String.IsNullOrEmpty(folder) Then Directory.CreateDirectory(folder)
                File.AppendAllText(logFileName, String.Join(vbTab, DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"), className, procedureName, errorNumber, message) & Environment.NewLine)
            Catch ex As IOException
            Catch ex As UnauthorizedAccessException
            End Try
        End Sub

        ''' <summary>Exports the table as folder\reportName.format, with the headers, without showing anything.</summary>
        Public Shared Function ShowReportViewerInNonInteractiveMode(ByVal table As DataTable, ByVal folder As String, ByVal format As String,
                                                                    ByVal productLongName As String, ByVal productVersion As String, ByVal productShortName As String,
                                                                    ByVal errorLogFile As String, ByVal exportPath As String, ByVal reportName As String,
                                                                    ByVal isEvaluation As Boolean, ByVal evaluationRecordCount As Integer,
                                                                    ByVal headers As Dictionary(Of String, String)) As Boolean
            Try
                Dim report As New ReportDocument()
                If headers IsNot Nothing Then
                    For Each header As KeyValuePair(Of String, String) In headers
                        report.AddHeader(header.Key, header.Value)
                    Next
                End If
                report.Table = table.Copy()
                report.LimitForEvaluation(isEvaluation, evaluationRecordCount)
                report.WriteFile(folder, reportName, format, True)
                Return True
            Catch ex As Exception
                WriteToLogFile("I2CLB", "ShowReportViewerInNonInteractiveMode", ex.Message, errorLogFile, 0)
                Return False
            End Try
        End Function

        ''' <summary>Puts the file (or a folder's files) into a new zip file; False when that fails.</summary>
        Public Shared Function ZipFilesAndFolders(ByVal source As String, ByVal zipFileName As String, ByVal errorLogFile As String) As Boolean
            Try
                If File.Exists(zipFileName) Then File.Delete(zipFileName)
                If Directory.Exists(source) Then
                    ZipFile.CreateFromDirectory(source, zipFileName)
                Else
                    Using archive As ZipArchive = ZipFile.Open(zipFileName, ZipArchiveMode.Create)
                        archive.CreateEntryFromFile(source, Path.GetFileName(source))
                    End Using
                End If
                Return True
            Catch ex As Exception
                WriteToLogFile("I2CLB", "ZipFilesAndFolders", ex.Message, errorLogFile, 0)
                Return False
            End Try
        End Function
    End Class

    Public Class IKYvb
        Inherits Form

        Private ReadOnly _server As New TextBox()
        Private ReadOnly _from As New TextBox()
        Private ReadOnly _to As New TextBox()
        Private ReadOnly _subject As New TextBox()
        Private ReadOnly _body As New TextBox()
        Private ReadOnly _format As New ComboBox()
        Private ReadOnly _zip As New CheckBox()

        ''' <summary>The product logo, also attached to mails by the Mailer.</summary>
        Public ReadOnly PicPelveraLogo As New PictureBox()

        Public Property IsevalPeriod As Boolean
        Public Property EValRecordCount As Integer
        Public Property ErrorLogFileName As String = String.Empty
        Public Property ExportPath As String = String.Empty
        Public Property ReportName As String = "Report"
        Public Property ProductLongName As String = String.Empty
        Public Property ProductShortName As String = String.Empty
        Public Property ProductShortVersion As String = String.Empty
        Public Property ReportHeaders As Dictionary(Of String, String)
        Public Property ReportDataTable As DataTable

        Public Property SMTPServerName() As String
            Get
                Return _server.Text.Trim()
            End Get
            Set(ByVal value As String)
                _server.Text = value
            End Set
        End Property

        Public Property FromAddress() As String
            Get
                Return _from.Text.Trim()
            End Get
            Set(ByVal value As String)
                _from.Text = value
            End Set
        End Property

        Public Sub New()
            Text = "E-mail Report"
            FormBorderStyle = FormBorderStyle.FixedDialog
            MaximizeBox = False
            MinimizeBox = False
            StartPosition = FormStartPosition.CenterParent
            ClientSize = New Size(460, 340)
            PicPelveraLogo.SetBounds(12, 12, 48, 48)
            PicPelveraLogo.SizeMode = PictureBoxSizeMode.Zoom
            PicPelveraLogo.Image = CreateLogo()
            Controls.Add(PicPelveraLogo)
            Dim y As Integer = 12
            For Each item In {Tuple.Create("SMTP server:", CType(_server, Control)), Tuple.Create("From:", CType(_from, Control)),
                              Tuple.Create("To (; between):", CType(_to, Control)), Tuple.Create("Subject:", CType(_subject, Control)),
                              Tuple.Create("Format:", CType(_format, Control))}
                Dim caption As New Label() With {.Text = item.Item1}
                caption.SetBounds(72, y + 3, 100, 20)
                item.Item2.SetBounds(176, y, 272, 22)
                Controls.Add(caption)
                Controls.Add(item.Item2)
                y += 30
            Next
            _format.DropDownStyle = ComboBoxStyle.DropDownList
            _format.Items.AddRange(New Object() {"HTML", "CSV", "XML", "TXT", "XLS", "PDF", "MDB", "TIFF"})
            _format.SelectedIndex = 0
            _zip.Text = "Send as a zip file"
            _zip.SetBounds(176, y, 272, 22)
            _body.Multiline = True
            _body.ScrollBars = ScrollBars.Vertical
            _body.SetBounds(12, y + 28, 436, 80)
            Dim sendButton As New Button() With {.Text = "Send"}
            Dim cancel As New Button() With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
            sendButton.SetBounds(292, 304, 75, 25)
            cancel.SetBounds(373, 304, 75, 25)
            AddHandler sendButton.Click, AddressOf OnSend
            CancelButton = cancel
            Controls.AddRange(New Control() {_zip, _body, sendButton, cancel})
        End Sub

        Protected Overrides Sub OnShown(ByVal e As EventArgs)
            If _subject.Text = "" Then _subject.Text = ReportName
            MyBase.OnShown(e)
        End Sub

        Private Sub OnSend(ByVal sender As Object, ByVal e As EventArgs)
            If SMTPServerName = "" OrElse FromAddress = "" OrElse _to.Text.Trim() = "" Then
                MessageBox.Show(Me, "Enter the SMTP server, the sender and at least one recipient.", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If
            Dim format As String = CStr(_format.SelectedItem)
            Dim folder As String = Path.Combine(If(ExportPath = "", Path.GetTempPath(), ExportPath), "Mail-" & DateTime.Now.ToString("yyyyMMdd-HHmmss"))
            Try
                Cursor = Cursors.WaitCursor
                If Not I2CLB.ShowReportViewerInNonInteractiveMode(ReportDataTable, folder, format, ProductLongName, ProductShortVersion, ProductShortName,
                                                                  ErrorLogFileName, ExportPath, ReportName, IsevalPeriod, EValRecordCount, ReportHeaders) Then
                    Throw New IOException("The report could not be exported.")
                End If
                Dim attachment As String = Path.Combine(folder, ReportName & "." & ReportDocument.Extension(format))
                If _zip.Checked Then
                    Dim zipped As String = Path.ChangeExtension(attachment, "zip")
                    If I2CLB.ZipFilesAndFolders(attachment, zipped, ErrorLogFileName) Then attachment = zipped
                End If
                Using message As New Net.Mail.MailMessage(), file As New Net.Mail.Attachment(attachment)
                    message.From = New Net.Mail.MailAddress(FromAddress)
                    For Each address As String In _to.Text.Split(";"c)
                        If address.Trim() <> "" Then message.To.Add(address.Trim())
                    Next
                    message.Subject = _subject.Text
                    message.Body = _body.Text
                    message.Attachments.Add(file)
                    Using client As New Net.Mail.SmtpClient(SMTPServerName)
                        client.Send(message)
                    End Using
                End Using
                DialogResult = DialogResult.OK
            Catch ex As Exception
                I2CLB.WriteToLogFile("IKYvb", "Send", ex.Message, ErrorLogFileName, 0)
                MessageBox.Show(Me, "The report could not be sent: " & ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                Cursor = Cursors.Default
                Try
                    If Directory.Exists(folder) Then Directory.Delete(folder, True)
                Catch ex As IOException
                End Try
            End Try
        End Sub

        ''' <summary>A plain drawn logo, held as PNG so that Image.RawFormat can save it again.</summary>
        Private Shared Function CreateLogo() As Image
            Using drawn As New Bitmap(48, 48), stream As New MemoryStream()
                Using g As Graphics = Graphics.FromImage(drawn)
                    g.Clear(Color.SteelBlue)
                    Using font As New Font(FontFamily.GenericSansSerif, 22, FontStyle.Bold)
                        g.DrawString("P", font, Brushes.White, 10, 6)
                    End Using
                End Using
                drawn.Save(stream, ImageFormat.Png)
                Return Image.FromStream(New MemoryStream(stream.ToArray()))
            End Using
        End Function
    End Class

End Namespace
