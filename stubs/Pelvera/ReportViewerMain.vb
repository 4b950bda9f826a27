' Stand-in for the maker's report viewer Pelvera.ReportViewer.Manager.Main (not served by any
' registry), written from its callers in 001 and 006: a report (headers and a DataTable or an
' ADODB-style recordset) shown in a window with a grid, exported to the format asked
' (see ReportDocument.vb), or printed. Printing goes to a printer stand-in: each print job is a PDF
' file of the pages, in the folder the environment variable PELVERA_PRINTER_FOLDER names (default
' <temp>/PelveraPrinter), in a subfolder per printer name.
Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms

Namespace Pelvera.ReportViewer.Manager

    Public Class Main

        Private ReadOnly _report As New ReportDocument()
        Private ReadOnly _productLongName As String
        Private ReadOnly _productVersion As String
        Private ReadOnly _dataPath As String
        Private ReadOnly _errorLogFile As String
        Private ReadOnly _isEvaluation As Boolean
        Private ReadOnly _evaluationRecordCount As Integer
        Private ReadOnly _showViewer As Boolean
        Private ReadOnly _showReportHeaders As Boolean
        Private ReadOnly _openAfterExport As Boolean

        ''' <summary>
        ''' showViewer: LoadReportViewer shows the report window. exportMode: the report is loaded for
        ''' ShowExportDialog. An evaluation copy carries only the first evaluationRecordCount rows.
        ''' </summary>
        Public Sub New(ByVal productLongName As String, ByVal productVersion As String, ByVal productShortName As String, ByVal dataPath As String,
                       ByVal errorLogFile As String, ByVal isEvaluation As Boolean, ByVal licenseDisplayName As String, ByVal evaluationRecordCount As Integer,
                       ByVal showViewer As Boolean, ByVal exportMode As Boolean, ByVal showReportHeaders As Boolean, ByVal openAfterExport As Boolean)
            _productLongName = productLongName
            _productVersion = productVersion
            _dataPath = dataPath
            _errorLogFile = errorLogFile
            _isEvaluation = isEvaluation
            _evaluationRecordCount = evaluationRecordCount
            _showViewer = showViewer
            _showReportHeaders = showReportHeaders
            _openAfterExport = openAfterExport
        End Sub

        Public Sub AddReportHeader(ByVal headerName As String, ByVal headerValue As String)
            _report.AddHeader(headerName, headerValue)
        End Sub

        Public Function CreateReportUsingDataTable(ByVal table As DataTable) As Boolean
            Try
                _report.Table = table.Copy()
                _report.LimitForEvaluation(_isEvaluation, _evaluationRecordCount)
                Return True
            Catch ex As Exception
                I2CLB.WriteToLogFile("Main", "CreateReportUsingDataTable", ex.Message, _errorLogFile, 0)
                Return False
            End Try
        End Function

        Public Function CreateReportUsingRecordSet(ByVal recordset As Object) As Boolean
            Try
                _report.LoadRecordset(recordset)
                _report.LimitForEvaluation(_isEvaluation, _evaluationRecordCount)
                Return True
            Catch ex As Exception
                I2CLB.WriteToLogFile("Main", "CreateReportUsingRecordSet", ex.Message, _errorLogFile, 0)
                Return False
            End Try
        End Function

        ''' <summary>Shows the report window when the viewer was asked for; True when the report is ready.</summary>
        Public Function LoadReportViewer() As Boolean
            If Not _showViewer Then Return True
            Try
                Using window As New ViewerWindow(Me)
                    window.ShowDialog()
                End Using
                Return True
            Catch ex As Exception
                I2CLB.WriteToLogFile("Main", "LoadReportViewer", ex.Message, _errorLogFile, 0)
                Return False
            End Try
        End Function

        ''' <summary>Asks for a format and a folder and exports; True when a file was written.</summary>
        Public Function ShowExportDialog() As Boolean
            Using dialog As New Form(), formatBox As New ComboBox(), folderBox As New TextBox(), browse As New Button(), ok As New Button(), cancel As New Button(), formatLabel As New Label(), folderLabel As New Label()
                dialog.Text = "Export " & ReportName()
                dialog.FormBorderStyle = FormBorderStyle.FixedDialog
                dialog.StartPosition = FormStartPosition.CenterParent
                dialog.ClientSize = New Size(420, 130)
                formatLabel.SetBounds(12, 15, 80, 20) : formatLabel.Text = "Format:"
                formatBox.SetBounds(100, 12, 120, 22)
                formatBox.DropDownStyle = ComboBoxStyle.DropDownList
                formatBox.Items.AddRange(New Object() {"HTML", "CSV", "XML", "TXT", "XLS", "PDF", "MDB", "TIFF"})
                formatBox.SelectedIndex = 0
                folderLabel.SetBounds(12, 49, 80, 20) : folderLabel.Text = "Folder:"
                folderBox.SetBounds(100, 46, 230, 22)
                folderBox.Text = If(String.IsNullOrEmpty(_dataPath), Environment.CurrentDirectory, Path.Combine(_dataPath, "Export"))
                browse.SetBounds(336, 45, 72, 24) : browse.Text = "Browse..."
                ok.SetBounds(252, 94, 75, 25) : ok.Text = "Export" : ok.DialogResult = DialogResult.OK
                cancel.SetBounds(333, 94, 75, 25) : cancel.Text = "Cancel" : cancel.DialogResult = DialogResult.Cancel
                dialog.AcceptButton = ok
                dialog.CancelButton = cancel
                dialog.Controls.AddRange(New Control() {formatLabel, formatBox, folderLabel, folderBox, browse, ok, cancel})
                AddHandler browse.Click,
                    Sub()
                        Using browser As New FolderBrowserDialog()
                            browser.SelectedPath = folderBox.Text
                            If browser.ShowDialog(dialog) = DialogResult.OK Then folderBox.Text = browser.SelectedPath
                        End Using
                    End Sub
                If dialog.ShowDialog() <> DialogResult.OK Then Return False
                Return Export(folderBox.Text, ReportName(), CStr(formatBox.SelectedItem), True, String.Empty)
            End Using
        End Function

        ''' <summary>Writes the report as folder\reportName.ext in the format asked.</summary>
        Public Function Export(ByVal folder As String, ByVal reportName As String, ByVal format As String, ByVal overwrite As Boolean, ByVal password As String) As Boolean
            Try
                Dim fileName As String = Document().WriteFile(folder, reportName, format, overwrite)
                If _openAfterExport Then Process.Start(fileName)
                Return True
            Catch ex As Exception
                I2CLB.WriteToLogFile("Main", "Export", ex.Message, _errorLogFile, 0)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Sends the report to the printer stand-in: the pages (size and margins in inches, printHeaders
        ''' with the report headers, landscape swapping width and height) go to a PDF file in the
        ''' printer's folder, with the footer text on each page.
        ''' </summary>
        Public Function PrintReportData(ByVal printerName As String, ByVal footerText As String, ByVal reportName As String, ByVal reportType As String,
                                        ByVal printHeaders As Boolean, ByVal landscape As Boolean, ByVal pageWidth As Decimal, ByVal pageHeight As Decimal,
                                        ByVal headerText As String, ByVal leftMargin As Decimal, ByVal rightMargin As Decimal, ByVal topMargin As Decimal, ByVal bottomMargin As Decimal) As Boolean
            Try
                Dim lines As List(Of String) = If(printHeaders, Document(), TableOnly()).TextLines(True)
                If Not String.IsNullOrEmpty(headerText) Then lines.Insert(0, headerText)
                Dim folder As String = Path.Combine(PrinterFolder(), SafeName(If(String.IsNullOrEmpty(printerName), "Default printer", printerName)))
                Directory.CreateDirectory(folder)
                Dim fileName As String = Path.Combine(folder, SafeName(reportName) & "_" & DateTime.Now.ToString("yyyyMMdd-HHmmss-fff") & ".pdf")
                ReportDocument.WritePdf(fileName, lines, If(landscape, pageHeight, pageWidth), If(landscape, pageWidth, pageHeight),
                                        Math.Max(leftMargin, rightMargin), Math.Max(topMargin, bottomMargin), footerText)
                Return True
            Catch ex As Exception
                I2CLB.WriteToLogFile("Main", "PrintReportData", ex.Message, _errorLogFile, 0)
                Return False
            End Try
        End Function

        Friend Shared Function PrinterFolder() As String
            Dim folder As String = Environment.GetEnvironmentVariable("PELVERA_PRINTER_FOLDER")
            If String.IsNullOrEmpty(folder) Then folder = Path.Combine(Path.GetTempPath(), "PelveraPrinter")
            Return folder
        End Function

        Private Shared Function SafeName(ByVal name As String) As String
            Return String.Concat(name.Select(Function(c) If(Path.GetInvalidFileNameChars().Contains(c) OrElse c = "\"c, "-"c, c)))
        End Function

        Private Function Document() As ReportDocument
            Return If(_showReportHeaders, _report, TableOnly())
        End Function

        Private Function TableOnly() As ReportDocument
            Dim copy As New ReportDocument()
            copy.Table = _report.Table
            Return copy
        End Function

        Private Function ReportName() As String
            Dim header = _report.Headers.FirstOrDefault(Function(h) h.Key.Trim() = "Report Name")
            Return If(String.IsNullOrEmpty(header.Value), "Report", header.Value)
        End Function

        ''' <summary>The report window: headers, the grid, and Export / Print / Close.</summary>
        Private Class ViewerWindow
            Inherits Form

            Public Sub New(ByVal owner As Main)
                Text = owner.ReportName() & " - " & owner._productLongName & " v" & owner._productVersion
                StartPosition = FormStartPosition.CenterScreen
                Size = New Size(800, 560)
                Dim headers As New Label()
                headers.Dock = DockStyle.Top
                headers.AutoSize = False
                headers.Height = Math.Max(20, 16 * owner._report.Headers.Count + 6)
                headers.Text = String.Join(Environment.NewLine, owner._report.Headers.Select(Function(h) h.Key.Trim() & ": " & h.Value))
                Dim grid As New DataGridView()
                grid.Dock = DockStyle.Fill
                grid.ReadOnly = True
                grid.AllowUserToAddRows = False
                grid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCells
                grid.DataSource = owner._report.Table
                Dim buttons As New FlowLayoutPanel()
                buttons.Dock = DockStyle.Bottom
                buttons.FlowDirection = FlowDirection.RightToLeft
                buttons.Height = 36
                Dim closeButton As New Button() With {.Text = "Close", .DialogResult = DialogResult.Cancel}
                Dim printButton As New Button() With {.Text = "Print"}
                Dim exportButton As New Button() With {.Text = "Export..."}
                buttons.Controls.AddRange(New Control() {closeButton, printButton, exportButton})
                AddHandler exportButton.Click, Sub() owner.ShowExportDialog()
                AddHandler printButton.Click,
                    Sub()
                        If owner.PrintReportData("Default printer", String.Empty, owner.ReportName(), "HTML", True, False, 8.5D, 11D, String.Empty, 0.25D, 0.25D, 0.25D, 0.25D) Then
                            MessageBox.Show(Me, "The report was sent to the printer (" & PrinterFolder() & ").", Text)
                        End If
                    End Sub
                CancelButton = closeButton
                Controls.Add(grid)
                Controls.Add(headers)
                Controls.Add(buttons)
            End Sub
        End Class
    End Class

End Namespace
