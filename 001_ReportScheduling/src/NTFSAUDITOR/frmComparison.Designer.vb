Namespace NTFSAUDITOR
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmComparison
    Inherits System.Windows.Forms.Form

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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmComparison))
        Me.MainToolStrip = New System.Windows.Forms.ToolStrip
        Me.ExportButton = New System.Windows.Forms.ToolStripButton
        Me.ExportSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.PrintButton = New System.Windows.Forms.ToolStripButton
        Me.PrintSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.SpacerLabel = New System.Windows.Forms.ToolStripLabel
        Me.DifferenceHintLabel = New System.Windows.Forms.ToolStripLabel
        Me.ReportSplitContainer = New System.Windows.Forms.SplitContainer
        Me.ReportsTreeView = New System.Windows.Forms.TreeView
        Me.TreeImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.ResultSplitContainer = New System.Windows.Forms.SplitContainer
        Me.ParametersGroupBox = New System.Windows.Forms.GroupBox
        Me.ComparedArchivesComboBox = New System.Windows.Forms.ComboBox
        Me.ReferenceArchiveTextBox = New System.Windows.Forms.TextBox
        Me.ComparedArchiveLabel = New System.Windows.Forms.Label
        Me.ReferenceArchiveLabel = New System.Windows.Forms.Label
        Me.ResultsGrid = New System.Windows.Forms.DataGridView
        Me.CategoryTabControl = New System.Windows.Forms.TabControl
        Me.AddedTab = New System.Windows.Forms.TabPage
        Me.DeletedTab = New System.Windows.Forms.TabPage
        Me.ModifiedTab = New System.Windows.Forms.TabPage
        Me.NoItemPanel = New System.Windows.Forms.Panel
        Me.CoverPanel = New System.Windows.Forms.Panel
        Me.ItemsFoundLabel = New System.Windows.Forms.Label
        Me.NoDataLabel = New System.Windows.Forms.Label
        Me.MainToolStrip.SuspendLayout()
        Me.ReportSplitContainer.Panel1.SuspendLayout()
        Me.ReportSplitContainer.Panel2.SuspendLayout()
        Me.ReportSplitContainer.SuspendLayout()
        Me.ResultSplitContainer.Panel1.SuspendLayout()
        Me.ResultSplitContainer.Panel2.SuspendLayout()
        Me.ResultSplitContainer.SuspendLayout()
        Me.ParametersGroupBox.SuspendLayout()
        CType(Me.ResultsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CategoryTabControl.SuspendLayout()
        Me.NoItemPanel.SuspendLayout()
        Me.CoverPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.MainToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.MainToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExportButton, Me.ExportSeparator, Me.PrintButton, Me.PrintSeparator, Me.SpacerLabel, Me.DifferenceHintLabel})
        Me.MainToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.MainToolStrip.Name = "ToolStrip1"
        Me.MainToolStrip.Size = New System.Drawing.Size(742, 25)
        Me.MainToolStrip.TabIndex = 1
        Me.MainToolStrip.Text = "ToolStrip1"
        '
        'ExportToolStripButton
        '
        Me.ExportButton.Image = CType(resources.GetObject("ExportToolStripButton.Image"), System.Drawing.Image)
        Me.ExportButton.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.ExportButton.Name = "ExportToolStripButton"
        Me.ExportButton.Size = New System.Drawing.Size(59, 22)
        Me.ExportButton.Text = "Export"
        '
        'ToolStripSeparator1
        '
        Me.ExportSeparator.Name = "ToolStripSeparator1"
        Me.ExportSeparator.Size = New System.Drawing.Size(6, 25)
        '
        'PrintToolStripButton
        '
        Me.PrintButton.Image = CType(resources.GetObject("PrintToolStripButton.Image"), System.Drawing.Image)
        Me.PrintButton.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.PrintButton.Name = "PrintToolStripButton"
        Me.PrintButton.Size = New System.Drawing.Size(91, 22)
        Me.PrintButton.Text = "Print\Preview"
        '
        'ToolStripSeparator2
        '
        Me.PrintSeparator.Name = "ToolStripSeparator2"
        Me.PrintSeparator.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStripLabel2
        '
        Me.SpacerLabel.Name = "ToolStripLabel2"
        Me.SpacerLabel.Size = New System.Drawing.Size(139, 22)
        Me.SpacerLabel.Text = "                                            "
        '
        'ToolStripLabel1
        '
        Me.DifferenceHintLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DifferenceHintLabel.ForeColor = System.Drawing.Color.Red
        Me.DifferenceHintLabel.Name = "ToolStripLabel1"
        Me.DifferenceHintLabel.Size = New System.Drawing.Size(170, 22)
        Me.DifferenceHintLabel.Text = """Differences are displayed in Red"""
        '
        'SplitContainer1
        '
        Me.ReportSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportSplitContainer.Location = New System.Drawing.Point(0, 25)
        Me.ReportSplitContainer.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.ReportSplitContainer.Panel1.Controls.Add(Me.ReportsTreeView)
        '
        'SplitContainer1.Panel2
        '
        Me.ReportSplitContainer.Panel2.Controls.Add(Me.ResultSplitContainer)
        Me.ReportSplitContainer.Panel2.Controls.Add(Me.CoverPanel)
        Me.ReportSplitContainer.Size = New System.Drawing.Size(742, 387)
        Me.ReportSplitContainer.SplitterDistance = 159
        Me.ReportSplitContainer.TabIndex = 2
        '
        'ReportsTreeView
        '
        Me.ReportsTreeView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportsTreeView.FullRowSelect = True
        Me.ReportsTreeView.HideSelection = False
        Me.ReportsTreeView.ImageKey = "root2"
        Me.ReportsTreeView.ImageList = Me.TreeImageList
        Me.ReportsTreeView.Location = New System.Drawing.Point(0, 0)
        Me.ReportsTreeView.Name = "ReportsTreeView"
        Me.ReportsTreeView.SelectedImageIndex = 2
        Me.ReportsTreeView.Size = New System.Drawing.Size(159, 387)
        Me.ReportsTreeView.TabIndex = 0
        '
        'TreeImageList
        '
        Me.TreeImageList.ImageStream = CType(resources.GetObject("TreeImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.TreeImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.TreeImageList.Images.SetKeyName(0, "root")
        Me.TreeImageList.Images.SetKeyName(1, "root21")
        Me.TreeImageList.Images.SetKeyName(2, "root2")
        Me.TreeImageList.Images.SetKeyName(3, "root1")
        '
        'SplitContainer2
        '
        Me.ResultSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ResultSplitContainer.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.ResultSplitContainer.Location = New System.Drawing.Point(0, 0)
        Me.ResultSplitContainer.Name = "SplitContainer2"
        Me.ResultSplitContainer.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer2.Panel1
        '
        Me.ResultSplitContainer.Panel1.Controls.Add(Me.ParametersGroupBox)
        '
        'SplitContainer2.Panel2
        '
        Me.ResultSplitContainer.Panel2.Controls.Add(Me.ResultsGrid)
        Me.ResultSplitContainer.Panel2.Controls.Add(Me.CategoryTabControl)
        Me.ResultSplitContainer.Panel2.Controls.Add(Me.NoItemPanel)
        Me.ResultSplitContainer.Size = New System.Drawing.Size(579, 387)
        Me.ResultSplitContainer.SplitterDistance = 89
        Me.ResultSplitContainer.TabIndex = 0
        '
        'GroupBox1
        '
        Me.ParametersGroupBox.Controls.Add(Me.ComparedArchivesComboBox)
        Me.ParametersGroupBox.Controls.Add(Me.ReferenceArchiveTextBox)
        Me.ParametersGroupBox.Controls.Add(Me.ComparedArchiveLabel)
        Me.ParametersGroupBox.Controls.Add(Me.ReferenceArchiveLabel)
        Me.ParametersGroupBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ParametersGroupBox.Location = New System.Drawing.Point(0, 0)
        Me.ParametersGroupBox.Name = "GroupBox1"
        Me.ParametersGroupBox.Size = New System.Drawing.Size(579, 89)
        Me.ParametersGroupBox.TabIndex = 0
        Me.ParametersGroupBox.TabStop = False
        '
        'Comparedarchives
        '
        Me.ComparedArchivesComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComparedArchivesComboBox.FormattingEnabled = True
        Me.ComparedArchivesComboBox.Location = New System.Drawing.Point(118, 49)
        Me.ComparedArchivesComboBox.Name = "Comparedarchives"
        Me.ComparedArchivesComboBox.Size = New System.Drawing.Size(206, 21)
        Me.ComparedArchivesComboBox.TabIndex = 8
        '
        'txtReferencearchive
        '
        Me.ReferenceArchiveTextBox.Location = New System.Drawing.Point(117, 13)
        Me.ReferenceArchiveTextBox.Name = "txtReferencearchive"
        Me.ReferenceArchiveTextBox.ReadOnly = True
        Me.ReferenceArchiveTextBox.Size = New System.Drawing.Size(207, 20)
        Me.ReferenceArchiveTextBox.TabIndex = 2
        '
        'Label2
        '
        Me.ComparedArchiveLabel.AutoSize = True
        Me.ComparedArchiveLabel.Location = New System.Drawing.Point(15, 49)
        Me.ComparedArchiveLabel.Name = "Label2"
        Me.ComparedArchiveLabel.Size = New System.Drawing.Size(97, 13)
        Me.ComparedArchiveLabel.TabIndex = 1
        Me.ComparedArchiveLabel.Text = "Compared  Archive"
        '
        'Label1
        '
        Me.ReferenceArchiveLabel.AutoSize = True
        Me.ReferenceArchiveLabel.Location = New System.Drawing.Point(15, 16)
        Me.ReferenceArchiveLabel.Name = "Label1"
        Me.ReferenceArchiveLabel.Size = New System.Drawing.Size(99, 13)
        Me.ReferenceArchiveLabel.TabIndex = 0
        Me.ReferenceArchiveLabel.Text = "Reference  Archive"
        '
        'dgComparedresult
        '
        Me.ResultsGrid.AllowUserToAddRows = False
        Me.ResultsGrid.AllowUserToDeleteRows = False
        Me.ResultsGrid.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.Disable
        Me.ResultsGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ResultsGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ResultsGrid.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.ResultsGrid.Location = New System.Drawing.Point(0, 23)
        Me.ResultsGrid.Name = "dgComparedresult"
        Me.ResultsGrid.ReadOnly = True
        Me.ResultsGrid.RowHeadersVisible = False
        Me.ResultsGrid.Size = New System.Drawing.Size(579, 271)
        Me.ResultsGrid.TabIndex = 2
        '
        'CategoryTabControl
        '
        Me.CategoryTabControl.Controls.Add(Me.AddedTab)
        Me.CategoryTabControl.Controls.Add(Me.DeletedTab)
        Me.CategoryTabControl.Controls.Add(Me.ModifiedTab)
        Me.CategoryTabControl.Dock = System.Windows.Forms.DockStyle.Top
        Me.CategoryTabControl.Location = New System.Drawing.Point(0, 0)
        Me.CategoryTabControl.Name = "CategoryTabControl"
        Me.CategoryTabControl.SelectedIndex = 0
        Me.CategoryTabControl.Size = New System.Drawing.Size(579, 23)
        Me.CategoryTabControl.TabIndex = 1
        '
        'TabPage1
        '
        Me.AddedTab.Location = New System.Drawing.Point(4, 22)
        Me.AddedTab.Name = "TabPage1"
        Me.AddedTab.Padding = New System.Windows.Forms.Padding(3)
        Me.AddedTab.Size = New System.Drawing.Size(571, 0)
        Me.AddedTab.TabIndex = 0
        Me.AddedTab.Text = "Added records"
        Me.AddedTab.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.DeletedTab.Location = New System.Drawing.Point(4, 22)
        Me.DeletedTab.Name = "TabPage2"
        Me.DeletedTab.Padding = New System.Windows.Forms.Padding(3)
        Me.DeletedTab.Size = New System.Drawing.Size(571, 0)
        Me.DeletedTab.TabIndex = 1
        Me.DeletedTab.Text = "Deleted records"
        Me.DeletedTab.UseVisualStyleBackColor = True
        '
        'TabPage3
        '
        Me.ModifiedTab.Location = New System.Drawing.Point(4, 22)
        Me.ModifiedTab.Name = "TabPage3"
        Me.ModifiedTab.Size = New System.Drawing.Size(571, 0)
        Me.ModifiedTab.TabIndex = 2
        Me.ModifiedTab.Text = "Modified records"
        Me.ModifiedTab.UseVisualStyleBackColor = True
        '
        'NoitemPanel
        '
        Me.NoItemPanel.Controls.Add(Me.NoDataLabel)
        Me.NoItemPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NoItemPanel.Location = New System.Drawing.Point(0, 0)
        Me.NoItemPanel.Name = "NoitemPanel"
        Me.NoItemPanel.Size = New System.Drawing.Size(579, 294)
        Me.NoItemPanel.TabIndex = 3
        '
        'EntireCoverPanel
        '
        Me.CoverPanel.Controls.Add(Me.ItemsFoundLabel)
        Me.CoverPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CoverPanel.Location = New System.Drawing.Point(0, 0)
        Me.CoverPanel.Name = "EntireCoverPanel"
        Me.CoverPanel.Size = New System.Drawing.Size(579, 387)
        Me.CoverPanel.TabIndex = 9
        '
        'Label3
        '
        Me.ItemsFoundLabel.AutoSize = True
        Me.ItemsFoundLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ItemsFoundLabel.Location = New System.Drawing.Point(65, 62)
        Me.ItemsFoundLabel.Name = "Label3"
        Me.ItemsFoundLabel.Size = New System.Drawing.Size(540, 13)
        Me.ItemsFoundLabel.TabIndex = 0
        Me.ItemsFoundLabel.Text = "There are items to display.Please select a report in the treeview to view the com" & _
            "pared results."
        '
        'lblNodata
        '
        Me.NoDataLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NoDataLabel.AutoSize = True
        Me.NoDataLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NoDataLabel.Location = New System.Drawing.Point(89, 43)
        Me.NoDataLabel.Name = "lblNodata"
        Me.NoDataLabel.Size = New System.Drawing.Size(142, 13)
        Me.NoDataLabel.TabIndex = 0
        Me.NoDataLabel.Text = "No changes were found"
        '
        'frmComparison
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(742, 412)
        Me.Controls.Add(Me.ReportSplitContainer)
        Me.Controls.Add(Me.MainToolStrip)
        Me.Name = "frmComparison"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Archive Comparison"
        Me.MainToolStrip.ResumeLayout(False)
        Me.MainToolStrip.PerformLayout()
        Me.ReportSplitContainer.Panel1.ResumeLayout(False)
        Me.ReportSplitContainer.Panel2.ResumeLayout(False)
        Me.ReportSplitContainer.ResumeLayout(False)
        Me.ResultSplitContainer.Panel1.ResumeLayout(False)
        Me.ResultSplitContainer.Panel2.ResumeLayout(False)
        Me.ResultSplitContainer.ResumeLayout(False)
        Me.ParametersGroupBox.ResumeLayout(False)
        Me.ParametersGroupBox.PerformLayout()
        CType(Me.ResultsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CategoryTabControl.ResumeLayout(False)
        Me.NoItemPanel.ResumeLayout(False)
        Me.NoItemPanel.PerformLayout()
        Me.CoverPanel.ResumeLayout(False)
        Me.CoverPanel.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MainToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents ReportSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents ReportsTreeView As System.Windows.Forms.TreeView
    Friend WithEvents ResultSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents ParametersGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents ExportButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ExportSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PrintButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents PrintSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ReferenceArchiveTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ComparedArchiveLabel As System.Windows.Forms.Label
    Friend WithEvents ReferenceArchiveLabel As System.Windows.Forms.Label
    Friend WithEvents ComparedArchivesComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents CategoryTabControl As System.Windows.Forms.TabControl
    Friend WithEvents AddedTab As System.Windows.Forms.TabPage
    Friend WithEvents DeletedTab As System.Windows.Forms.TabPage
    Friend WithEvents ResultsGrid As System.Windows.Forms.DataGridView
    Friend WithEvents ModifiedTab As System.Windows.Forms.TabPage
    Friend WithEvents NoItemPanel As System.Windows.Forms.Panel
    Friend WithEvents CoverPanel As System.Windows.Forms.Panel
    Friend WithEvents ItemsFoundLabel As System.Windows.Forms.Label
    Friend WithEvents DifferenceHintLabel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents SpacerLabel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents TreeImageList As System.Windows.Forms.ImageList
    Friend WithEvents NoDataLabel As System.Windows.Forms.Label
End Class
End Namespace
