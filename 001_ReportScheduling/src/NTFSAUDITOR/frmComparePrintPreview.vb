' Builds an HTML report from a DataGridView of comparison results and shows it in this form's
' embedded web browser, where the user can open print preview or page properties. A caller invokes
' ExportInHtml_Preview, which stores the selected tab in InputTab and builds all the markup in one
' StringBuilder. It then assigns the markup to the browser and blocks in ShowDialog until the form
' closes. The button handlers act on whatever document the browser holds at that moment.
Imports System.Text

Namespace NTFSAUDITOR
Public Class frmComparePrintPreview

#Region "DECLARATIONS"

    ''' <summary>
    ''' Backing table for Resulttable; in this class only the property reads or replaces it.
    ''' </summary>
    Dim res As New DataTable

#End Region

#Region "PROPERTIES"
    Public Property Resulttable() As Data.DataTable
        Get
            Return res
        End Get
        Set(ByVal Value As Data.DataTable)
            ' Rows of the current instance are cleared before the reference is swapped, so passing
            ' the same table back in empties it.
            Me.res.Clear()
            Me.res = Value
        End Set
    End Property

    ''' <summary>
    ''' Starts empty and is overwritten with SelectedTabName on each export call.
    ''' </summary>
    Private _currentTab As String = String.Empty


    Public Property InputTab() As String
        Get
            Return _currentTab
        End Get
        Set(ByVal value As String)
            _currentTab = value
        End Set
    End Property

#End Region

#Region "MODULE PRIVATE FUNCTIONS"


    Public Function LoadDataTableForExport(ByVal dgComparedresult As DataGridView, ByVal SelectedTabName As String) As Boolean
        Try


        Catch ex As Exception
        End Try

    End Function


    ''' <summary>
    ''' Returns True only after the preview dialog closes; any exception is shown in a message box
    ''' and yields False.
    ''' </summary>
    Public Function ExportInHtml_Preview(ByVal dgComparedresult As DataGridView, ByVal SelectedTabName As String, Optional ByVal iscompareall As Boolean = False) As Boolean
        Dim strExportFilepath As String = String.Empty
        Dim strExportFileName As String = String.Empty
        Dim strExportexpath As String = String.Empty
        Dim strarc As String = String.Empty
        Dim strarccom As String = String.Empty
        Dim sbHtml As New StringBuilder
        Dim counter As Int32
        Dim stritem As Int32
        Try
            Me.InputTab = SelectedTabName
            sbHtml.Append("<HTML>").Append("<HEAD><TITLE>Testreport</TITLE></HEAD>").Append("<BODY>").Append("<TABLE width=100%>")

            ' The right cell shows the current local time as formatted by the default
            ' DateTime-to-string conversion.
            sbHtml.Append("<tr>").Append("<td align=left><B>Admin Report Kit for Windows Enterprise v7.4</B></td>").Append("<td align=right>" & System.DateTime.Now & "</td><br>").Append("</tr>")
            sbHtml.Append("<Tr ><Td Colspan='3'><Hr/></Td></Tr>").Append("<tr ><td  VAlign='Top'><b>Report Name:&nbsp</b>Testreport</td></tr>")

            strarccom = "Compared folders2"
            sbHtml.Append("<tr ><td  VAlign='Top'><b>Reference archive&nbsp</b>" & strarc & "</td></tr>")
            sbHtml.Append("<tr><td  VAlign='Top'><b>Compared archive(s)&nbsp</b>" & strarccom & "</td></tr>")
            sbHtml.Append("<Tr><Td Colspan='3'><Hr color=red ></hr></Td></Tr>")

            sbHtml.Append("<table border=1px  style=border-color:lightgray; border-style:solid; border-collapse :collapse;  cellpadding=1; cellspacing=0 ; title=Test tables>")

            sbHtml.Append("<br>")


            sbHtml.Append("<tr>")

            ' Header text comes from each column's HeaderCell.Value; Convert.ToString turns
            ' Nothing into an empty string before encoding.
            For stritem = 0 To dgComparedresult.Columns.Count - 1
                sbHtml.Append("<th align=left style=background-color:ActiveBorder borderStyle=solid><b>" & System.Net.WebUtility.HtmlEncode(Convert.ToString(dgComparedresult.Columns(stritem).HeaderCell.Value)) & "</b></th>")
            Next

            sbHtml.Append("</tr>")

            ' With zero rows, the header row is followed by one placeholder row instead of data
            ' cells.
            If dgComparedresult.Rows.Count < 1 Then

                sbHtml.Append("<tr border=1  border-right=1Px Solid border-bottom=1Px Solid>").Append("<td>No changes were found</td>").Append("</tr>")

            ElseIf dgComparedresult.Rows.Count > 0 Then
                For counter = 0 To dgComparedresult.Rows.Count - 1
                    sbHtml.Append("<tr>")
                    For stritem = 0 To dgComparedresult.Columns.Count - 1
                        ' Every cell value is HTML-encoded, so a value such as "<dir>" is
                        ' displayed literally rather than parsed as markup.
                        sbHtml.Append("<TD style=border-right:1Px Solid style=border-bottom:1Px Solid>" & System.Net.WebUtility.HtmlEncode(Convert.ToString(dgComparedresult.Rows(counter).Cells(stritem).Value)) & "</td>")
                    Next

                    sbHtml.Append("</tr>")

                Next

            End If


            ' Closes the inner results table, then the outer layout table, then the document.
            sbHtml.Append("</TABLE>").Append("</Table>").Append("</BODY>").Append("</HTML>")
            PreviewBrowser.DocumentText = sbHtml.ToString

            ' ShowDialog is modal, so the True result is returned only once the user dismisses the
            ' form.
            Me.ShowDialog()
            Return True

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try

    End Function

#End Region
#Region "EVENTS"

    Private Sub PrintPreviewButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrintPreviewButton.Click
        ' Acts on the DocumentText assigned before the dialog was shown.
        PreviewBrowser.ShowPrintPreviewDialog()

    End Sub

    Private Sub frmComparePrintPreview_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


    End Sub

    Private Sub ExportButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportButton.Click


    End Sub

    Private Sub PropertiesButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PropertiesButton.Click
        PreviewBrowser.ShowPropertiesDialog()

    End Sub
#End Region
End Class
End Namespace
