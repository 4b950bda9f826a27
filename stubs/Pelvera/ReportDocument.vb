' Part of the stand-in for the maker's report viewer Pelvera.ReportViewer.Manager (not served by any
' registry): the report itself (headers and a DataTable) and the file writers behind Main.Export,
' I2CLB and the printer stand-in. Formats the callers name: CSV, HTML, XML, TXT, XLS, PDF, MDB,
' TIFF. CSV, HTML, XML and TXT are written in full; the others in the plainest working form of
' their kind: XLS as an Excel 2003 XML workbook, PDF as plain text pages (Courier), MDB as a SQLite
' database file (the form the local back end's .mdb files take here, see stubs/Data), TIFF as an
' image of the text lines.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Xml.Linq
Imports Mono.Data.Sqlite

Namespace Pelvera.ReportViewer.Manager

    Friend Class ReportDocument

        Public ReadOnly Headers As New List(Of KeyValuePair(Of String, String))
        Public Table As New DataTable("Report")

        Public Sub AddHeader(ByVal name As String, ByVal value As String)
            Headers.Add(New KeyValuePair(Of String, String)(name, value))
        End Sub

        ''' <summary>Reads every row of an ADODB-style recordset (Fields, EOF, MoveNext), late bound.</summary>
        Public Sub LoadRecordset(ByVal recordset As Object)
            Table = New DataTable("Report")
            Dim count As Integer = CInt(recordset.Fields.Count)
            For i As Integer = 0 To count - 1
                Table.Columns.Add(CStr(recordset.Fields(i).Name), GetType(Object))
            Next
            Do While Not CBool(recordset.EOF)
                Dim values(count - 1) As Object
                For i As Integer = 0 To count - 1
                    values(i) = recordset.Fields(i).Value
                Next
                Table.Rows.Add(values)
                recordset.MoveNext()
            Loop
        End Sub

        ''' <summary>An evaluation copy carries only the first rows of a report.</summary>
        Public Sub LimitForEvaluation(ByVal isEvaluation As Boolean, ByVal recordCount As Integer)
            If Not isEvaluation OrElse Table.Rows.Count <= recordCount Then Return
            For i As Integer = Table.Rows.Count - 1 To recordCount Step -1
                Table.Rows.RemoveAt(i)
            Next
            AddHeader("Evaluation", "only the first " & recordCount & " records are shown in the evaluation version")
        End Sub

        Private Function Text(ByVal value As Object) As String
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return String.Empty
            Return value.ToString()
        End Function

        ''' <summary>File extension for a format name ("Archive" is CSV).</summary>
        Public Shared Function Extension(ByVal format As String) As String
            Dim upper As String = If(format, String.Empty).Trim().ToUpperInvariant()
            Select Case upper
                Case "ARCHIVE", "" : Return "csv"
                Case "TEXT" : Return "txt"
                Case "EXCEL" : Return "xls"
                Case Else : Return upper.ToLowerInvariant()
            End Select
        End Function

        ''' <summary>Writes the report to a file in the given format; returns the file written.</summary>
        Public Function WriteFile(ByVal folder As String, ByVal reportName As String, ByVal format As String, ByVal overwrite As Boolean) As String
            Directory.CreateDirectory(folder)
            Dim ext As String = Extension(format)
            Dim fileName As String = Path.Combine(folder, reportName & "." & ext)
            If File.Exists(fileName) Then
                If Not overwrite Then Throw New IOException("The file '" & fileName & "' already exists.")
                File.Delete(fileName)
            End If
            Select Case ext
                Case "csv" : WriteCsv(fileName)
                Case "html", "htm" : WriteHtml(fileName, reportName)
                Case "xml" : WriteXml(fileName, reportName)
                Case "txt" : File.WriteAllLines(fileName, TextLines(False))
                Case "xls" : WriteXls(fileName, reportName)
                Case "pdf" : WritePdf(fileName, TextLines(True), 8.5D, 11D, 0.5D, 0.5D)
                Case "mdb" : WriteMdb(fileName)
                Case "tiff", "tif" : WriteTiff(fileName)
                Case Else : Throw New NotSupportedException("Export format '" & format & "' is not supported.")
            End Select
            Return fileName
        End Function

        Private Sub WriteCsv(ByVal fileName As String)
            Dim quote As Func(Of Object, String) = Function(v) """" & Text(v).Replace("""", """""") & """"
            Dim lines As New List(Of String)
            For Each header As KeyValuePair(Of String, String) In Headers
                lines.Add(quote(header.Key) & "," & quote(header.Value))
            Next
            lines.Add(String.Join(",", Table.Columns.Cast(Of DataColumn)().Select(Function(c) quote(c.ColumnName))))
            For Each row As DataRow In Table.Rows
                lines.Add(String.Join(",", row.ItemArray.Select(quote)))
            Next
            File.WriteAllLines(fileName, lines, New System.Text.UTF8Encoding(False))
        End Sub

        Private Sub WriteHtml(ByVal fileName As String, ByVal reportName As String)
            Dim encode As Func(Of Object, String) = Function(v) Net.WebUtility.HtmlEncode(Text(v))
            Dim html As New System.Text.StringBuilder()
            html.AppendLine("<html><head><meta charset=""utf-8""><title>" & encode(reportName) & "</title></head><body>")
            For Each header As KeyValuePair(Of String, String) In Headers
                html.AppendLine("<div><b>" & encode(header.Key) & ":</b> " & encode(header.Value) & "</div>")
            Next
            html.AppendLine("<table border=""1"" cellspacing=""0"" cellpadding=""3""><tr>")
            For Each column As DataColumn In Table.Columns
                html.Append("<th>" & encode(column.ColumnName) & "</th>")
            Next
            html.AppendLine("</tr>")
            For Each row As DataRow In Table.Rows
                html.AppendLine("<tr>" & String.Concat(row.ItemArray.Select(Function(v) "<td>" & encode(v) & "</td>")) & "</tr>")
            Next
            html.AppendLine("</table></body></html>")
            File.WriteAllText(fileName, html.ToString(), System.Text.Encoding.UTF8)
        End Sub

        Private Sub WriteXml(ByVal fileName As String, ByVal reportName As String)
            Dim report As New XElement("Report", New XAttribute("Name", reportName),
                Headers.Select(Function(h) New XElement("Header", New XAttribute("Name", h.Key), h.Value)),
                Table.Rows.Cast(Of DataRow)().Select(Function(r) New XElement("Row",
                    Table.Columns.Cast(Of DataColumn)().Select(Function(c) New XElement("Field", New XAttribute("Name", c.ColumnName), Text(r(c)))))))
            report.Save(fileName)
        End Sub

        Private Sub WriteXls(ByVal fileName As String, ByVal reportName As String)
            Dim ss As XNamespace = "urn:schemas-microsoft-com:office:spreadsheet"
            Dim cell As Func(Of Object, XElement) = Function(v) New XElement(ss + "Cell", New XElement(ss + "Data", New XAttribute(ss + "Type", "String"), Text(v)))
            Dim rows As New List(Of XElement)
            For Each header As KeyValuePair(Of String, String) In Headers
                rows.Add(New XElement(ss + "Row", cell(header.Key), cell(header.Value)))
            Next
            rows.Add(New XElement(ss + "Row", Table.Columns.Cast(Of DataColumn)().Select(Function(c) cell(c.ColumnName))))
            For Each row As DataRow In Table.Rows
                rows.Add(New XElement(ss + "Row", row.ItemArray.Select(cell)))
            Next
            Dim sheetName As String = New String(reportName.Where(Function(ch) Not "[]:*?/\".Contains(ch)).Take(31).ToArray())
            Dim workbook As New XElement(ss + "Workbook", New XAttribute(XNamespace.Xmlns + "ss", ss.NamespaceName),
                New XElement(ss + "Worksheet", New XAttribute(ss + "Name", If(sheetName = "", "Report", sheetName)), New XElement(ss + "Table", rows)))
            Dim document As New XDocument(New XProcessingInstruction("mso-application", "progid=""Excel.Sheet"""), workbook)
            document.Save(fileName)
        End Sub

        Private Sub WriteMdb(ByVal fileName As String)
            Using connection As New SqliteConnection("Data Source=" & fileName)
                connection.Open()
                Dim columns As String() = Table.Columns.Cast(Of DataColumn)().Select(Function(c) "[" & c.ColumnName.Replace("]", "]]") & "]").ToArray()
                Using command As New SqliteCommand("CREATE TABLE [Report] (" & String.Join(", ", columns.Select(Function(c) c & " TEXT")) & ")", connection)
                    command.ExecuteNonQuery()
                End Using
                Using transaction As SqliteTransaction = connection.BeginTransaction(),
                      command As New SqliteCommand("INSERT INTO [Report] (" & String.Join(", ", columns) & ") VALUES (" & String.Join(", ", columns.Select(Function(c, i) "@p" & i)) & ")", connection, transaction)
                    For Each row As DataRow In Table.Rows
                        command.Parameters.Clear()
                        For i As Integer = 0 To columns.Length - 1
                            command.Parameters.AddWithValue("@p" & i, Text(row(i)))
                        Next
                        command.ExecuteNonQuery()
                    Next
                    transaction.Commit()
                End Using
            End Using
        End Sub

        ''' <summary>The report as text lines; with fixedWidth the columns are padded into a table.</summary>
        Public Function TextLines(ByVal fixedWidth As Boolean) As List(Of String)
            Dim lines As New List(Of String)
            For Each header As KeyValuePair(Of String, String) In Headers
                lines.Add(header.Key.Trim() & ": " & header.Value)
            Next
            If lines.Count > 0 Then lines.Add(String.Empty)
            If Not fixedWidth Then
                lines.Add(String.Join(vbTab, Table.Columns.Cast(Of DataColumn)().Select(Function(c) c.ColumnName)))
                For Each row As DataRow In Table.Rows
                    lines.Add(String.Join(vbTab, row.ItemArray.Select(AddressOf Text)))
                Next
                Return lines
            End If
            Dim widths As Integer() = Table.Columns.Cast(Of DataColumn)().Select(
                Function(c) Math.Max(c.ColumnName.Length, Table.Rows.Cast(Of DataRow)().Select(Function(r) Text(r(c)).Length).DefaultIfEmpty(0).Max())).ToArray()
            Dim format As Func(Of IEnumerable(Of String), String) =
                Function(values) String.Join(" | ", values.Select(Function(v, i) v.PadRight(widths(i))))
            lines.Add(format(Table.Columns.Cast(Of DataColumn)().Select(Function(c) c.ColumnName)))
            lines.Add(New String("-"c, Math.Max(1, widths.Sum() + 3 * (widths.Length - 1))))
            For Each row As DataRow In Table.Rows
                lines.Add(format(row.ItemArray.Select(AddressOf Text)))
            Next
            Return lines
        End Function

        ''' <summary>
        ''' Writes the lines as PDF pages of the given size and margins (inches), Courier, as many
        ''' lines a page as fit; a line longer than the page goes on over the next lines.
        ''' </summary>
        Public Shared Sub WritePdf(ByVal fileName As String, ByVal lines As List(Of String), ByVal pageWidth As Decimal, ByVal pageHeight As Decimal,
                                   ByVal horizontalMargin As Decimal, ByVal verticalMargin As Decimal, Optional ByVal footer As String = "")
            Const FontSize As Integer = 8
            Const Leading As Integer = 10
            Dim width As Integer = CInt(pageWidth * 72), height As Integer = CInt(pageHeight * 72)
            Dim left As Integer = CInt(horizontalMargin * 72), top As Integer = CInt(verticalMargin * 72)
            Dim perPage As Integer = Math.Max(1, (height - 2 * top - 2 * Leading) \ Leading)
            Dim perLine As Integer = Math.Max(10, CInt((width - 2 * left) / (FontSize * 0.6)))
            Dim escape As Func(Of String, String) = Function(s) s.Replace("\", "\\").Replace("(", "\(").Replace(")", "\)")
            lines = lines.SelectMany(Function(l) Enumerable.Range(0, Math.Max(1, CInt(Math.Ceiling(l.Length / perLine)))).Select(Function(i) l.Substring(i * perLine, Math.Min(perLine, l.Length - i * perLine)))).ToList()
            Dim pages As New List(Of String)
            Dim pageCount As Integer = Math.Max(1, CInt(Math.Ceiling(lines.Count / perPage)))
            For p As Integer = 0 To pageCount - 1
                Dim content As New System.Text.StringBuilder()
                content.AppendFormat("BT /F1 {0} Tf {1} TL {2} {3} Td", FontSize, Leading, left, height - top).AppendLine()
                For Each line As String In lines.Skip(p * perPage).Take(perPage)
                    content.Append("(").Append(escape(line)).AppendLine(") Tj T*")
                Next
                content.AppendFormat("ET BT /F1 {0} Tf {1} {2} Td ({3}Page {4} of {5}) Tj ET", FontSize, left, top \ 2, escape(If(footer = "", "", footer & "   ")), p + 1, pageCount).AppendLine()
                pages.Add(content.ToString())
            Next
            ' Objects: 1 catalog, 2 pages, 3 font, then a page and its content stream per page.
            Dim objects As New List(Of String) From {"<< /Type /Catalog /Pages 2 0 R >>", Nothing, "<< /Type /Font /Subtype /Type1 /BaseFont /Courier /Encoding /WinAnsiEncoding >>"}
            Dim kids As New List(Of String)
            For Each content As String In pages
                Dim pageNumber As Integer = objects.Count + 1
                kids.Add(pageNumber & " 0 R")
                objects.Add(String.Format("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 {0} {1}] /Resources << /Font << /F1 3 0 R >> >> /Contents {2} 0 R >>", width, height, pageNumber + 1))
                objects.Add("<< /Length " & System.Text.Encoding.GetEncoding(1252).GetByteCount(content) & " >>" & vbLf & "stream" & vbLf & content & "endstream")
            Next
            objects(1) = "<< /Type /Pages /Kids [" & String.Join(" ", kids) & "] /Count " & pages.Count & " >>"
            Dim encoding As System.Text.Encoding = System.Text.Encoding.GetEncoding(1252)
            Using stream As New FileStream(fileName, FileMode.Create)
                Dim offsets As New List(Of Long)
                Dim write As Action(Of String) = Sub(s)
                                                     Dim bytes As Byte() = encoding.GetBytes(s)
                                                     stream.Write(bytes, 0, bytes.Length)
                                                 End Sub
                write("%PDF-1.4" & vbLf)
                For i As Integer = 0 To objects.Count - 1
                    offsets.Add(stream.Position)
                    write((i + 1) & " 0 obj" & vbLf & objects(i) & vbLf & "endobj" & vbLf)
                Next
                Dim xref As Long = stream.Position
                write("xref" & vbLf & "0 " & (objects.Count + 1) & vbLf & "0000000000 65535 f " & vbLf)
                For Each offset As Long In offsets
                    write(offset.ToString("0000000000") & " 00000 n " & vbLf)
                Next
                write("trailer" & vbLf & "<< /Size " & (objects.Count + 1) & " /Root 1 0 R >>" & vbLf & "startxref" & vbLf & xref & vbLf & "%%EOF" & vbLf)
            End Using
        End Sub

        Private Sub WriteTiff(ByVal fileName As String)
            Dim lines As List(Of String) = TextLines(True)
            Using font As New Font(FontFamily.GenericMonospace, 9)
                Dim lineHeight As Integer = font.Height
                Dim widest As Integer = lines.Select(Function(l) l.Length).DefaultIfEmpty(1).Max()
                Using image As New Bitmap(Math.Min(8000, Math.Max(200, widest * 8 + 20)), Math.Min(30000, Math.Max(100, lines.Count * lineHeight + 20)))
                    Using g As Graphics = Graphics.FromImage(image)
                        g.Clear(Color.White)
                        For i As Integer = 0 To lines.Count - 1
                            g.DrawString(lines(i), font, Brushes.Black, 10, 10 + i * lineHeight)
                        Next
                    End Using
                    image.Save(fileName, ImageFormat.Tiff)
                End Using
            End Using
        End Sub
    End Class

End Namespace
