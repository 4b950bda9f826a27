Imports Pelvera.Office.Application.UI

Namespace ReportScheduling
Partial Friend Class PowerExportForm
    Inherits System.Windows.Forms.Form

    Public WithEvents WeekSelector As System.Windows.Forms.NumericUpDown
    Public WithEvents UDMin As System.Windows.Forms.NumericUpDown
    Public WithEvents UDDay As System.Windows.Forms.NumericUpDown
    Public WithEvents UDMonthDay As System.Windows.Forms.NumericUpDown
    Public WithEvents OptExportType5 As System.Windows.Forms.RadioButton
    Public WithEvents OptExportType4 As System.Windows.Forms.RadioButton
    Public WithEvents DtpOnce As System.Windows.Forms.DateTimePicker
    Public WithEvents dtpStartTime As System.Windows.Forms.DateTimePicker
    Public WithEvents grdDomains As System.Windows.Forms.DataGridView
    Friend WithEvents DomainNameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DomainStatusColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Public WithEvents grdServers As System.Windows.Forms.DataGridView
    Friend WithEvents ServerStatusColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ServerPathColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Public WithEvents grdSummary As System.Windows.Forms.DataGridView
    Friend WithEvents SummaryReportNameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SummaryExportColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents IncludeEmailCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ReportComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ReportLabel As System.Windows.Forms.Label
    Friend WithEvents ExportLabel As System.Windows.Forms.Label
    Friend WithEvents SelectAllCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents AddButton As System.Windows.Forms.Button
    Friend WithEvents RemoveButton As System.Windows.Forms.Button
    Friend WithEvents NotesTextBox As System.Windows.Forms.RichTextBox
    Public WithEvents tvwReports As System.Windows.Forms.TreeView
    Friend WithEvents RunDailyOption As System.Windows.Forms.RadioButton
    Friend WithEvents RunWeeklyOption As System.Windows.Forms.RadioButton
    Friend WithEvents HourComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents PathLabel As System.Windows.Forms.Label
    Friend WithEvents ExportPathTextBox As System.Windows.Forms.TextBox
    Friend WithEvents EnabledCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents StatusLabel As System.Windows.Forms.Label
    Friend WithEvents DayComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents RunMonthlyOption As System.Windows.Forms.RadioButton
    Friend WithEvents HelpToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents TitleLabel As System.Windows.Forms.Label
    Public WithEvents chkIncludeMembership As System.Windows.Forms.CheckBox
    Public WithEvents chkIncludeSid As System.Windows.Forms.CheckBox
    Friend WithEvents DomainsTree As System.Windows.Forms.TreeView
    Friend WithEvents AddDomainButton As System.Windows.Forms.Button
    Friend WithEvents RemoveDomainButton As System.Windows.Forms.Button
    Friend WithEvents ReportTypeComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents MoveDownButton As System.Windows.Forms.Button
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents NoteLabel As System.Windows.Forms.Label
    Friend WithEvents WarningLabel As System.Windows.Forms.Label
    Friend WithEvents InfoToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents ClearButton As System.Windows.Forms.Button
    Public WithEvents Label29 As System.Windows.Forms.Label

    Public Property DCOption() As Integer
    Public Property SelectedDC() As Dictionary(Of String, String)
    Public Property SelectedWk() As Dictionary(Of String, String)
    Private WithEvents mobjProcessingDialog As NTFSAuditorDomainScanner.ProcessingDialog
    Public Property SelectedBuiltinReportName() As String

    ''' <summary>
    ''' Rebuilds the summary grid as six plain text columns. Other code that adds rows here has to
    ''' supply values in this column order, because the headers are set by index.
    ''' </summary>
    Private Sub InitializeSummaryColumns()

        With grdSummary
            ' Clearing to zero first removes any columns already on the grid, including
            ' designer-added ones, so repeated calls give exactly six fresh columns instead of
            ' keeping the old ones.
            .ColumnCount = 0
            ' Long cell values wrap onto more lines within the cell instead of being cut off at
            ' the column edge.
            .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            ' Creates six fresh columns, indexed 0 to 5 below.
            .ColumnCount = 6
            .Columns(0).HeaderText = "Report Name"
            .Columns(1).HeaderText = "Servers/Domains"
            .Columns(2).HeaderText = "Export As"
            ' The embedded line break splits this header into two lines, and the second line gives
            ' the folder pattern.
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
    ''' Runs when the week selection changes. It matches the day handler so the summary stays
    ''' current whichever of the two changes.
    ''' </summary>
    Private Sub OnRefreshRequested(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WeekComboBox.SelectedIndexChanged
        UpdateScheduleSummary()
    End Sub

End Class
End Namespace
