Imports Pelvera.Office.Application.UI
Imports Pelvera.Office

Namespace NTFSAUDITOR
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class ArchiveComparedSelect
    Inherits Pelvera.Office.Application.UI.FormView


    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ArchiveComparedSelect))
        Me.MainSplitContainer = New System.Windows.Forms.SplitContainer
        Me.ArchiveNameTree = New System.Windows.Forms.TreeView
        Me.ItemsSplitContainer = New System.Windows.Forms.SplitContainer
        Me.SelectAllCheckBox = New System.Windows.Forms.CheckBox
        Me.ArchiveListView = New System.Windows.Forms.ListView
        Me.ArchiveDateColumn = New System.Windows.Forms.ColumnHeader
        Me.ArchiveListToolStrip = New System.Windows.Forms.ToolStrip
        Me.ReportTree = New System.Windows.Forms.TreeView
        Me.ReportToolStrip = New System.Windows.Forms.ToolStrip
        Me.ListReportsButton = New System.Windows.Forms.ToolStripButton
        Me.RightAlignedButton = New System.Windows.Forms.ToolStripButton
        Me.ToolStripShowCompReports = New System.Windows.Forms.ToolStrip
        Me.FirstSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.ShowReportsButton = New System.Windows.Forms.ToolStripButton
        Me.SecondSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.MainSplitContainer.Panel1.SuspendLayout()
        Me.MainSplitContainer.Panel2.SuspendLayout()
        Me.MainSplitContainer.SuspendLayout()
        Me.ItemsSplitContainer.Panel1.SuspendLayout()
        Me.ItemsSplitContainer.Panel2.SuspendLayout()
        Me.ItemsSplitContainer.SuspendLayout()
        Me.ReportToolStrip.SuspendLayout()
        Me.ToolStripShowCompReports.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainSplitContainer
        '
        Me.MainSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainSplitContainer.Location = New System.Drawing.Point(0, 0)
        Me.MainSplitContainer.Name = "spcontComparebyArchive"
        '
        'MainSplitContainer.Panel1
        '
        Me.MainSplitContainer.Panel1.Controls.Add(Me.ArchiveNameTree)
        '
        'MainSplitContainer.Panel2
        '
        Me.MainSplitContainer.Panel2.Controls.Add(Me.ItemsSplitContainer)
        Me.MainSplitContainer.Panel2.Controls.Add(Me.ToolStripShowCompReports)
        Me.MainSplitContainer.Size = New System.Drawing.Size(560, 255)
        Me.MainSplitContainer.SplitterDistance = 148
        Me.MainSplitContainer.TabIndex = 1
        '
        'ArchiveNameTree
        '
        Me.ArchiveNameTree.BackColor = System.Drawing.SystemColors.Window
        Me.ArchiveNameTree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ArchiveNameTree.FullRowSelect = True
        Me.ArchiveNameTree.HideSelection = False
        Me.ArchiveNameTree.ImageKey = "subnode"
        Me.ArchiveNameTree.Indent = 21
        Me.ArchiveNameTree.ItemHeight = 19
        Me.ArchiveNameTree.Location = New System.Drawing.Point(0, 0)
        Me.ArchiveNameTree.Name = "trvArchiveNameCompSelByArchives"
        Me.ArchiveNameTree.SelectedImageKey = "subnode"
        Me.ArchiveNameTree.Size = New System.Drawing.Size(148, 255)
        Me.ArchiveNameTree.TabIndex = 12
        '
        'ItemsSplitContainer
        '
        Me.ItemsSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ItemsSplitContainer.Location = New System.Drawing.Point(0, 0)
        Me.ItemsSplitContainer.Name = "spcontComparebyArchiveSeleItems"
        '
        'ItemsSplitContainer.Panel1
        '
        Me.ItemsSplitContainer.Panel1.Controls.Add(Me.SelectAllCheckBox)
        Me.ItemsSplitContainer.Panel1.Controls.Add(Me.ArchiveListView)
        Me.ItemsSplitContainer.Panel1.Controls.Add(Me.ArchiveListToolStrip)
        '
        'ItemsSplitContainer.Panel2
        '
        Me.ItemsSplitContainer.Panel2.Controls.Add(Me.ReportTree)
        Me.ItemsSplitContainer.Panel2.Controls.Add(Me.ReportToolStrip)
        Me.ItemsSplitContainer.Size = New System.Drawing.Size(384, 255)
        Me.ItemsSplitContainer.SplitterDistance = 164
        Me.ItemsSplitContainer.TabIndex = 2
        '
        'SelectAllCheckBox
        '
        Me.SelectAllCheckBox.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.SelectAllCheckBox.AutoSize = True
        Me.SelectAllCheckBox.Location = New System.Drawing.Point(3, 235)
        Me.SelectAllCheckBox.Name = "ChkSelallCompSelByArchives"
        Me.SelectAllCheckBox.Size = New System.Drawing.Size(68, 17)
        Me.SelectAllCheckBox.TabIndex = 14
        Me.SelectAllCheckBox.Text = "Select all"
        Me.SelectAllCheckBox.UseVisualStyleBackColor = True
        '
        'ArchiveListView
        '
        Me.ArchiveListView.CheckBoxes = True
        Me.ArchiveListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ArchiveDateColumn})
        Me.ArchiveListView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ArchiveListView.FullRowSelect = True
        Me.ArchiveListView.HideSelection = False
        Me.ArchiveListView.Location = New System.Drawing.Point(0, 0)
        Me.ArchiveListView.Name = "lstvArchiveNameCompSelByArchives"
        Me.ArchiveListView.Size = New System.Drawing.Size(164, 230)
        Me.ArchiveListView.TabIndex = 13
        Me.ArchiveListView.UseCompatibleStateImageBehavior = False
        Me.ArchiveListView.View = System.Windows.Forms.View.Details
        '
        'ArchiveDateColumn
        '
        Me.ArchiveDateColumn.Text = "Archives by date"
        Me.ArchiveDateColumn.Width = 363
        '
        'ArchiveListToolStrip
        '
        Me.ArchiveListToolStrip.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ArchiveListToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ArchiveListToolStrip.Location = New System.Drawing.Point(0, 230)
        Me.ArchiveListToolStrip.Name = "ToolStrip3"
        Me.ArchiveListToolStrip.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ArchiveListToolStrip.Size = New System.Drawing.Size(164, 25)
        Me.ArchiveListToolStrip.TabIndex = 5
        Me.ArchiveListToolStrip.Text = "ToolStrip3"
        '
        'ReportTree
        '
        Me.ReportTree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportTree.FullRowSelect = True
        Me.ReportTree.HideSelection = False
        Me.ReportTree.Location = New System.Drawing.Point(0, 25)
        Me.ReportTree.Name = "trvReportListCompSelByArchives"
        Me.ReportTree.Size = New System.Drawing.Size(216, 230)
        Me.ReportTree.TabIndex = 15
        '
        'ReportToolStrip
        '
        Me.ReportToolStrip.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.ReportToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ReportToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ListReportsButton, Me.RightAlignedButton})
        Me.ReportToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ReportToolStrip.Name = "ToolStrip2"
        Me.ReportToolStrip.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ReportToolStrip.Size = New System.Drawing.Size(216, 25)
        Me.ReportToolStrip.TabIndex = 0
        Me.ReportToolStrip.Text = "ToolStrip2"
        '
        'ListReportsButton
        '
        Me.ListReportsButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ListReportsButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.ListReportsButton.Image = CType(resources.GetObject("ToolStripButton1.Image"), System.Drawing.Image)
        Me.ListReportsButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ListReportsButton.Name = "ToolStripButton1"
        Me.ListReportsButton.Size = New System.Drawing.Size(90, 22)
        Me.ListReportsButton.Text = "List of reports"
        '
        'RightAlignedButton
        '
        Me.RightAlignedButton.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.RightAlignedButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.RightAlignedButton.Image = CType(resources.GetObject("ToolStripButton2.Image"), System.Drawing.Image)
        Me.RightAlignedButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.RightAlignedButton.Name = "ToolStripButton2"
        Me.RightAlignedButton.Size = New System.Drawing.Size(23, 22)
        Me.RightAlignedButton.Text = "ToolStripButton2"
        '
        'ToolStripShowCompReports
        '
        Me.ToolStripShowCompReports.Dock = System.Windows.Forms.DockStyle.Right
        Me.ToolStripShowCompReports.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStripShowCompReports.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FirstSeparator, Me.ShowReportsButton, Me.SecondSeparator})
        Me.ToolStripShowCompReports.Location = New System.Drawing.Point(384, 0)
        Me.ToolStripShowCompReports.Name = "ToolStripShowCompReports"
        Me.ToolStripShowCompReports.Size = New System.Drawing.Size(24, 255)
        Me.ToolStripShowCompReports.TabIndex = 1
        Me.ToolStripShowCompReports.Text = "ToolStrip1"
        '
        'FirstSeparator
        '
        Me.FirstSeparator.Name = "ToolStripSeparator4"
        Me.FirstSeparator.Size = New System.Drawing.Size(21, 6)
        '
        'ShowReportsButton
        '
        Me.ShowReportsButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ShowReportsButton.Image = CType(resources.GetObject("ToolStripButton3.Image"), System.Drawing.Image)
        Me.ShowReportsButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ShowReportsButton.Name = "ToolStripButton3"
        Me.ShowReportsButton.Size = New System.Drawing.Size(21, 78)
        Me.ShowReportsButton.Text = "Show Reports"
        Me.ShowReportsButton.TextDirection = System.Windows.Forms.ToolStripTextDirection.Vertical90
        '
        'SecondSeparator
        '
        Me.SecondSeparator.Name = "ToolStripSeparator3"
        Me.SecondSeparator.Size = New System.Drawing.Size(21, 6)
        '
        'ArchiveComparedSelect
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.MainSplitContainer)
        Me.Name = "ArchiveComparedSelect"
        Me.Size = New System.Drawing.Size(560, 255)
        Me.MainSplitContainer.Panel1.ResumeLayout(False)
        Me.MainSplitContainer.Panel2.ResumeLayout(False)
        Me.MainSplitContainer.Panel2.PerformLayout()
        Me.MainSplitContainer.ResumeLayout(False)
        Me.ItemsSplitContainer.Panel1.ResumeLayout(False)
        Me.ItemsSplitContainer.Panel1.PerformLayout()
        Me.ItemsSplitContainer.Panel2.ResumeLayout(False)
        Me.ItemsSplitContainer.Panel2.PerformLayout()
        Me.ItemsSplitContainer.ResumeLayout(False)
        Me.ReportToolStrip.ResumeLayout(False)
        Me.ReportToolStrip.PerformLayout()
        Me.ToolStripShowCompReports.ResumeLayout(False)
        Me.ToolStripShowCompReports.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MainSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents ArchiveNameTree As System.Windows.Forms.TreeView
    Friend WithEvents ItemsSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents SelectAllCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ArchiveListView As System.Windows.Forms.ListView
    Friend WithEvents ArchiveDateColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents ArchiveListToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents ReportTree As System.Windows.Forms.TreeView
    Friend WithEvents ReportToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents ListReportsButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents RightAlignedButton As System.Windows.Forms.ToolStripButton
    Public WithEvents ToolStripShowCompReports As System.Windows.Forms.ToolStrip
    Friend WithEvents FirstSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ShowReportsButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents SecondSeparator As System.Windows.Forms.ToolStripSeparator

End Class
End Namespace
