' Declares the scheduling form's controls and selection properties, builds the six-column summary
' grid, and refreshes the schedule summary when the day or week drop-down selection changes. Both
' change handlers call the same summary refresh, so either selection change keeps the summary in
' step with the chosen schedule.
Imports Pelvera.Office.Application.UI

Namespace ReportScheduling
Partial Friend Class PowerExportForm
    Inherits System.Windows.Forms.Form

    Public WithEvents UDWeek As System.Windows.Forms.NumericUpDown
    Public WithEvents UDMin As System.Windows.Forms.NumericUpDown
    Public WithEvents UDDay As System.Windows.Forms.NumericUpDown
    Public WithEvents UDMonthDay As System.Windows.Forms.NumericUpDown
    Public WithEvents OptExportType5 As System.Windows.Forms.RadioButton
    Public WithEvents OptExportType4 As System.Windows.Forms.RadioButton
    Public WithEvents DtpOnce As System.Windows.Forms.DateTimePicker
    Public WithEvents dtpStartTime As System.Windows.Forms.DateTimePicker
    Public WithEvents grdDomains As System.Windows.Forms.DataGridView
    Public WithEvents grdServers As System.Windows.Forms.DataGridView
    Public WithEvents grdSummary As System.Windows.Forms.DataGridView
    Public WithEvents tvwReports As System.Windows.Forms.TreeView
    Friend WithEvents HelpToolTip As System.Windows.Forms.ToolTip
    Public WithEvents chkIncludeMembership As System.Windows.Forms.CheckBox
    Public WithEvents chkIncludeSid As System.Windows.Forms.CheckBox
    Friend WithEvents InfoToolTip As System.Windows.Forms.ToolTip
    Public WithEvents Label29 As System.Windows.Forms.Label

    Public Property DCOption() As Integer
    Public Property SelectedDC() As Dictionary(Of String, String)
    Public Property SelectedWk() As Dictionary(Of String, String)
    ''' <summary>
    ''' Declared WithEvents so that Handles clauses in this class can respond to the dialog's
    ''' events.
    ''' </summary>
    Private WithEvents mobjProcessingDialog As NTFSAuditorDomainScanner.ProcessingDialog
    Public Property SelectedBuiltinReportName() As String

    Private Sub InitializeSummaryColumns()

        With grdSummary
            ' Setting the count to zero first drops any existing columns, so calling this again
            ' rebuilds the grid instead of keeping stale columns.
            .ColumnCount = 0
            ' Lets long cell values wrap onto several lines instead of being clipped.
            .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            .ColumnCount = 6
            .Columns(0).HeaderText = "Report Name"
            .Columns(1).HeaderText = "Servers/Domains"
            .Columns(2).HeaderText = "Export As"
            ' The embedded line break puts the path hint on a second header line.
            .Columns(3).HeaderText = "Export Folder" & vbNewLine & "(Export Path\Task Name)"
            .Columns(4).HeaderText = "Printer"
            .Columns(5).HeaderText = "E-mail"
        End With

    End Sub

    ''' <summary>
    ''' Runs when the day selection changes. It refreshes the schedule summary so it matches the
    ''' new day.
    ''' </summary>
    Private Sub OnDayChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboday.SelectedIndexChanged
        UpdateScheduleSummary()
    End Sub

    ''' <summary>
    ''' The week selection affects the schedule the same way the day selection does, so it triggers
    ''' the same refresh.
    ''' </summary>
    Private Sub OnRefreshRequested(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboWeek.SelectedIndexChanged
        UpdateScheduleSummary()
    End Sub

End Class
End Namespace
