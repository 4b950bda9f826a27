Imports Pelvera.Office.Application.UI
Namespace NTFSAUDITOR
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ArchiveReferenceSelect
    Inherits FormView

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ArchiveReferenceSelect))
        Me.MainSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.RefNameTree = New System.Windows.Forms.TreeView()
        Me.ArchiveSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.ArchiveNameList = New System.Windows.Forms.ListView()
        Me.DetailsColumn = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ReportListTree = New System.Windows.Forms.TreeView()
        Me.ReportsToolStrip = New System.Windows.Forms.ToolStrip()
        Me.ReportsLabel = New System.Windows.Forms.ToolStripLabel()
        Me.HideButton = New System.Windows.Forms.ToolStripButton()
        Me.ShowReportToolStrip = New System.Windows.Forms.ToolStrip()
        Me.FirstSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.ShowReportButton = New System.Windows.Forms.ToolStripButton()
        Me.SecondSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.MainSplitContainer.Panel1.SuspendLayout()
        Me.MainSplitContainer.Panel2.SuspendLayout()
        Me.MainSplitContainer.SuspendLayout()
        Me.ArchiveSplitContainer.Panel1.SuspendLayout()
        Me.ArchiveSplitContainer.Panel2.SuspendLayout()
        Me.ArchiveSplitContainer.SuspendLayout()
        Me.ReportsToolStrip.SuspendLayout()
        Me.ShowReportToolStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainSplitContainer
        '
        Me.MainSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainSplitContainer.Location = New System.Drawing.Point(0, 0)
        Me.MainSplitContainer.Name = "spcont2RefSelection"
        '
        'MainSplitContainer.Panel1
        '
        Me.MainSplitContainer.Panel1.Controls.Add(Me.RefNameTree)
        '
        'MainSplitContainer.Panel2
        '
        Me.MainSplitContainer.Panel2.Controls.Add(Me.ArchiveSplitContainer)
        Me.MainSplitContainer.Panel2.Controls.Add(Me.ShowReportToolStrip)
        Me.MainSplitContainer.Size = New System.Drawing.Size(560, 255)
        Me.MainSplitContainer.SplitterDistance = 160
        Me.MainSplitContainer.TabIndex = 1
        '
        'RefNameTree
        '
        Me.RefNameTree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RefNameTree.FullRowSelect = True
        Me.RefNameTree.HideSelection = False
        Me.RefNameTree.ImageKey = "subnode"
        Me.RefNameTree.Indent = 21
        Me.RefNameTree.ItemHeight = 19
        Me.RefNameTree.Location = New System.Drawing.Point(0, 0)
        Me.RefNameTree.Name = "trvRefNameSelByArchives"
        Me.RefNameTree.SelectedImageKey = "subnode"
        Me.RefNameTree.Size = New System.Drawing.Size(160, 255)
        Me.RefNameTree.TabIndex = 1
        '
        'ArchiveSplitContainer
        '
        Me.ArchiveSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ArchiveSplitContainer.Location = New System.Drawing.Point(0, 0)
        Me.ArchiveSplitContainer.Name = "spCon3ByArchives"
        '
        'ArchiveSplitContainer.Panel1
        '
        Me.ArchiveSplitContainer.Panel1.Controls.Add(Me.ArchiveNameList)
        '
        'ArchiveSplitContainer.Panel2
        '
        Me.ArchiveSplitContainer.Panel2.Controls.Add(Me.ReportListTree)
        Me.ArchiveSplitContainer.Panel2.Controls.Add(Me.ReportsToolStrip)
        Me.ArchiveSplitContainer.Size = New System.Drawing.Size(372, 255)
        Me.ArchiveSplitContainer.SplitterDistance = 153
        Me.ArchiveSplitContainer.TabIndex = 6
        '
        'ArchiveNameList
        '
        Me.ArchiveNameList.CheckBoxes = True
        Me.ArchiveNameList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.DetailsColumn})
        Me.ArchiveNameList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ArchiveNameList.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ArchiveNameList.FullRowSelect = True
        Me.ArchiveNameList.HideSelection = False
        Me.ArchiveNameList.Location = New System.Drawing.Point(0, 0)
        Me.ArchiveNameList.Name = "lstRefArchiveNameSelectionByArchives"
        Me.ArchiveNameList.Size = New System.Drawing.Size(153, 255)
        Me.ArchiveNameList.TabIndex = 2
        Me.ArchiveNameList.UseCompatibleStateImageBehavior = False
        Me.ArchiveNameList.View = System.Windows.Forms.View.Details
        '
        'DetailsColumn
        '
        Me.DetailsColumn.Text = "Exported details"
        Me.DetailsColumn.Width = 465
        '
        'ReportListTree
        '
        Me.ReportListTree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportListTree.Location = New System.Drawing.Point(0, 25)
        Me.ReportListTree.Name = "trvReportlistRefSeleByArchives"
        Me.ReportListTree.Size = New System.Drawing.Size(215, 230)
        Me.ReportListTree.TabIndex = 3
        '
        'ReportsToolStrip
        '
        Me.ReportsToolStrip.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.ReportsToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ReportsToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ReportsLabel, Me.HideButton})
        Me.ReportsToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ReportsToolStrip.Name = "ToolStripReports"
        Me.ReportsToolStrip.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ReportsToolStrip.Size = New System.Drawing.Size(215, 25)
        Me.ReportsToolStrip.TabIndex = 4
        Me.ReportsToolStrip.Text = "ToolStrip1"
        '
        'ReportsLabel
        '
        Me.ReportsLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.ReportsLabel.Name = "ToolStripLabel1"
        Me.ReportsLabel.Size = New System.Drawing.Size(89, 22)
        Me.ReportsLabel.Text = "List of reports "
        '
        'HideButton
        '
        Me.HideButton.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.HideButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.HideButton.Image = CType(resources.GetObject("TlbutHide.Image"), System.Drawing.Image)
        Me.HideButton.ImageTransparentColor = System.Drawing.SystemColors.ControlLightLight
        Me.HideButton.Name = "TlbutHide"
        Me.HideButton.Size = New System.Drawing.Size(23, 22)
        Me.HideButton.Text = "ToolStripButton3"
        Me.HideButton.ToolTipText = "Hide "
        '
        'ShowReportToolStrip
        '
        Me.ShowReportToolStrip.AutoSize = False
        Me.ShowReportToolStrip.CanOverflow = False
        Me.ShowReportToolStrip.Dock = System.Windows.Forms.DockStyle.Right
        Me.ShowReportToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ShowReportToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FirstSeparator, Me.ShowReportButton, Me.SecondSeparator})
        Me.ShowReportToolStrip.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.ShowReportToolStrip.Location = New System.Drawing.Point(372, 0)
        Me.ShowReportToolStrip.Name = "toolstripShowReport"
        Me.ShowReportToolStrip.Size = New System.Drawing.Size(24, 255)
        Me.ShowReportToolStrip.TabIndex = 5
        Me.ShowReportToolStrip.Text = "ToolStrip5"
        Me.ShowReportToolStrip.TextDirection = System.Windows.Forms.ToolStripTextDirection.Vertical90
        '
        'FirstSeparator
        '
        Me.FirstSeparator.Name = "ToolStripSeparator2"
        Me.FirstSeparator.Size = New System.Drawing.Size(22, 6)
        Me.FirstSeparator.TextDirection = System.Windows.Forms.ToolStripTextDirection.Vertical90
        '
        'ShowReportButton
        '
        Me.ShowReportButton.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ShowReportButton.ImageTransparentColor = System.Drawing.Color.LightGray
        Me.ShowReportButton.Name = "toolstripShow"
        Me.ShowReportButton.Size = New System.Drawing.Size(22, 70)
        Me.ShowReportButton.Text = "Show report"
        Me.ShowReportButton.TextDirection = System.Windows.Forms.ToolStripTextDirection.Vertical90
        Me.ShowReportButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'SecondSeparator
        '
        Me.SecondSeparator.Name = "ToolStripSeparator1"
        Me.SecondSeparator.Size = New System.Drawing.Size(22, 6)
        Me.SecondSeparator.TextDirection = System.Windows.Forms.ToolStripTextDirection.Vertical90
        '
        'ArchiveReferenceSelect
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.MainSplitContainer)
        Me.Name = "ArchiveReferenceSelect"
        Me.Size = New System.Drawing.Size(560, 255)
        Me.MainSplitContainer.Panel1.ResumeLayout(False)
        Me.MainSplitContainer.Panel2.ResumeLayout(False)
        Me.MainSplitContainer.ResumeLayout(False)
        Me.ArchiveSplitContainer.Panel1.ResumeLayout(False)
        Me.ArchiveSplitContainer.Panel2.ResumeLayout(False)
        Me.ArchiveSplitContainer.Panel2.PerformLayout()
        Me.ArchiveSplitContainer.ResumeLayout(False)
        Me.ReportsToolStrip.ResumeLayout(False)
        Me.ReportsToolStrip.PerformLayout()
        Me.ShowReportToolStrip.ResumeLayout(False)
        Me.ShowReportToolStrip.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MainSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents RefNameTree As System.Windows.Forms.TreeView
    Friend WithEvents ArchiveSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents ArchiveNameList As System.Windows.Forms.ListView
    Friend WithEvents DetailsColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents ReportListTree As System.Windows.Forms.TreeView
    Friend WithEvents ReportsToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents ReportsLabel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents HideButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ShowReportToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents FirstSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ShowReportButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents SecondSeparator As System.Windows.Forms.ToolStripSeparator

End Class
End Namespace
