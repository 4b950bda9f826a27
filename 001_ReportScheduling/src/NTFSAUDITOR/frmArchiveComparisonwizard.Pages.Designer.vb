Namespace NTFSAUDITOR
Partial Class frmArchiveComparisonwizard
    Inherits System.Windows.Forms.Form

    Friend WithEvents TopPanel As System.Windows.Forms.Panel
    Friend WithEvents LogoPictureBox As PictureBox
    Friend WithEvents WizardPagePanel As Panel
    Friend WithEvents MainSplitContainer As SplitContainer
    Friend WithEvents ByDateCaptionLabel As Label
    Friend WithEvents ByReportCaptionLabel As Label
    Friend WithEvents ComparisonSplitContainer As SplitContainer
    Friend WithEvents TargetPanel As Panel
    Friend WithEvents OptionsGroupBox As GroupBox
    Friend WithEvents SummaryPanel As Panel
    Friend WithEvents ByDateDescriptionLabel As Label
    Friend WithEvents ByReportDescriptionLabel As Label
    Friend WithEvents TreeImageList As ImageList
    Friend WithEvents DetailsSplitContainer As SplitContainer
    Friend WithEvents CategoryLabel As Label
    Friend WithEvents ArchiveSplitContainer As SplitContainer
    Friend WithEvents MainToolStrip As ToolStrip
    Friend WithEvents ReportNameColumn As DataGridViewTextBoxColumn
    Friend WithEvents GridSplitContainer As SplitContainer
    Friend WithEvents ListSplitContainer As SplitContainer
    Friend WithEvents RightSplitContainer As SplitContainer
    Friend WithEvents NameColumnHeader As ColumnHeader
    Friend WithEvents SecondaryToolStrip As ToolStrip
    Friend WithEvents ReportsTitleLabel As ToolStripLabel
    Friend WithEvents FirstToolStripSeparator As ToolStripSeparator
    Friend WithEvents SecondToolStripSeparator As ToolStripSeparator
    Friend WithEvents OuterSplitContainer As SplitContainer
    Friend WithEvents ArchivesByDateColumnHeader As ColumnHeader
    Friend WithEvents NavigationToolStrip As ToolStrip
    Friend WithEvents CompReportsToolStrip As ToolStrip
    Friend WithEvents CompReportsTitleButton As ToolStripButton
    Friend WithEvents HideCompReportsButton As ToolStripButton
    Friend WithEvents ServerGridPanel As Panel
End Class
End Namespace
