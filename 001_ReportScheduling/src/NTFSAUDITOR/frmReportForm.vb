Namespace NTFSAUDITOR
''' <summary>
''' History > view an archive: the archive's name and export details and the reports it holds (its
''' CSV files, listed by frmHistoryWindow.LoadReports).
''' </summary>
Public Class frmReportForm
    Inherits System.Windows.Forms.Form

    Public HistoryWindow As frmHistoryWindow
    Friend WithEvents lblArchive As New Label With {.AutoSize = True, .Font = New Font(SystemFonts.DefaultFont, FontStyle.Bold)}
    Friend WithEvents lblArchiveDetails As New Label With {.AutoSize = True}
    Friend WithEvents tvReportList As New TreeView
    ''' <summary>
    ''' Setting DialogResult to Cancel makes a click close the form when it is shown with
    ''' ShowDialog, returning Cancel without a Click handler.
    ''' </summary>
    Friend WithEvents cmdClose As New Button With {.Text = "&Close", .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Me.Name = "frmReportForm"
        Me.Text = "Archived Reports"
        Me.MinimizeBox = False : Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        ' Positions below fit this 360x330 client area: the tree spans 12 to 348 across, leaving a
        ' 12-pixel right margin, and ends at 288, above the button at 296.
        Me.ClientSize = New Size(360, 330)
        lblArchive.Location = New Point(12, 10) : lblArchiveDetails.Location = New Point(12, 30)
        ' Anchoring on all four sides makes the tree grow and shrink with the form.
        tvReportList.SetBounds(12, 52, 336, 236) : tvReportList.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        cmdClose.SetBounds(273, 296, 75, 25) : cmdClose.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        Me.Controls.AddRange(New Control() {lblArchive, lblArchiveDetails, tvReportList, cmdClose})
        ' Escape now triggers cmdClose as well.
        Me.CancelButton = cmdClose
    End Sub
End Class
End Namespace
