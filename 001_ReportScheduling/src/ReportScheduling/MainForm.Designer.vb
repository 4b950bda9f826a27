Namespace ReportScheduling
Partial Class MainForm
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "

    Public WithEvents MnuHelpReadMe As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents MnuHelpSep3 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents MnuHelpAbout As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents HelpMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents MainMenu1 As System.Windows.Forms.MenuStrip
#End Region
End Class
End Namespace
