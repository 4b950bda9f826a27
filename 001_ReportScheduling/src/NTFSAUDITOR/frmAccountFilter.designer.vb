Namespace NTFSAUDITOR
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAccountFilter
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAccountFilter))
        Me.ButtonsLayoutPanel = New System.Windows.Forms.TableLayoutPanel
        Me.OkButton = New System.Windows.Forms.Button
        Me.Cancel_Button = New System.Windows.Forms.Button
        Me.OuterSplitContainer = New System.Windows.Forms.SplitContainer
        Me.InnerSplitContainer = New System.Windows.Forms.SplitContainer
        Me.PromptLabel = New System.Windows.Forms.Label
        Me.IconPictureBox = New System.Windows.Forms.PictureBox
        Me.MainToolStrip = New System.Windows.Forms.ToolStrip
        Me.FindLabel = New System.Windows.Forms.ToolStripLabel
        Me.SearchKeyTextBox = New System.Windows.Forms.ToolStripTextBox
        Me.FindButton = New System.Windows.Forms.ToolStripButton
        Me.ToolbarSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.ClearButton = New System.Windows.Forms.ToolStripButton
        Me.NoItemLabel = New System.Windows.Forms.Label
        Me.AccountsGrid = New System.Windows.Forms.DataGridView
        Me.FilterGroupBox = New System.Windows.Forms.GroupBox
        Me.ButtonsLayoutPanel.SuspendLayout()
        Me.OuterSplitContainer.Panel1.SuspendLayout()
        Me.OuterSplitContainer.Panel2.SuspendLayout()
        Me.OuterSplitContainer.SuspendLayout()
        Me.InnerSplitContainer.Panel1.SuspendLayout()
        Me.InnerSplitContainer.Panel2.SuspendLayout()
        Me.InnerSplitContainer.SuspendLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainToolStrip.SuspendLayout()
        CType(Me.AccountsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ButtonsLayoutPanel
        '
        Me.ButtonsLayoutPanel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonsLayoutPanel.ColumnCount = 2
        Me.ButtonsLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonsLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonsLayoutPanel.Controls.Add(Me.OkButton, 0, 0)
        Me.ButtonsLayoutPanel.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.ButtonsLayoutPanel.Location = New System.Drawing.Point(277, 287)
        Me.ButtonsLayoutPanel.Name = "TableLayoutPanel1"
        Me.ButtonsLayoutPanel.RowCount = 1
        Me.ButtonsLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonsLayoutPanel.Size = New System.Drawing.Size(146, 29)
        Me.ButtonsLayoutPanel.TabIndex = 0
        '
        'OkButton
        '
        Me.OkButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OkButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OkButton.Location = New System.Drawing.Point(3, 3)
        Me.OkButton.Name = "OK_Button"
        Me.OkButton.Size = New System.Drawing.Size(67, 23)
        Me.OkButton.TabIndex = 0
        Me.OkButton.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'OuterSplitContainer
        '
        Me.OuterSplitContainer.IsSplitterFixed = True
        Me.OuterSplitContainer.Location = New System.Drawing.Point(3, 2)
        Me.OuterSplitContainer.Name = "SplitContainer1"
        Me.OuterSplitContainer.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'OuterSplitContainer.Panel1
        '
        Me.OuterSplitContainer.Panel1.Controls.Add(Me.InnerSplitContainer)
        '
        'OuterSplitContainer.Panel2
        '
        Me.OuterSplitContainer.Panel2.Controls.Add(Me.NoItemLabel)
        Me.OuterSplitContainer.Panel2.Controls.Add(Me.AccountsGrid)
        Me.OuterSplitContainer.Size = New System.Drawing.Size(420, 269)
        Me.OuterSplitContainer.SplitterDistance = 63
        Me.OuterSplitContainer.TabIndex = 1
        '
        'InnerSplitContainer
        '
        Me.InnerSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.InnerSplitContainer.IsSplitterFixed = True
        Me.InnerSplitContainer.Location = New System.Drawing.Point(0, 0)
        Me.InnerSplitContainer.Name = "SplitContainer2"
        Me.InnerSplitContainer.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'InnerSplitContainer.Panel1
        '
        Me.InnerSplitContainer.Panel1.BackColor = System.Drawing.SystemColors.Window
        Me.InnerSplitContainer.Panel1.Controls.Add(Me.PromptLabel)
        Me.InnerSplitContainer.Panel1.Controls.Add(Me.IconPictureBox)
        '
        'InnerSplitContainer.Panel2
        '
        Me.InnerSplitContainer.Panel2.Controls.Add(Me.MainToolStrip)
        Me.InnerSplitContainer.Size = New System.Drawing.Size(420, 63)
        Me.InnerSplitContainer.SplitterDistance = 34
        Me.InnerSplitContainer.TabIndex = 0
        '
        'PromptLabel
        '
        Me.PromptLabel.BackColor = System.Drawing.SystemColors.Window
        Me.PromptLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PromptLabel.Location = New System.Drawing.Point(35, 0)
        Me.PromptLabel.Name = "Label1"
        Me.PromptLabel.Size = New System.Drawing.Size(385, 34)
        Me.PromptLabel.TabIndex = 2
        Me.PromptLabel.Text = "Select the desired user/group accounts for which the report has to be generated."
        '
        'IconPictureBox
        '
        Me.IconPictureBox.Dock = System.Windows.Forms.DockStyle.Left
        Me.IconPictureBox.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.IconPictureBox.Location = New System.Drawing.Point(0, 0)
        Me.IconPictureBox.Name = "PictureBox1"
        Me.IconPictureBox.Size = New System.Drawing.Size(35, 34)
        Me.IconPictureBox.TabIndex = 1
        Me.IconPictureBox.TabStop = False
        '
        'MainToolStrip
        '
        Me.MainToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.MainToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FindLabel, Me.SearchKeyTextBox, Me.FindButton, Me.ToolbarSeparator, Me.ClearButton})
        Me.MainToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.MainToolStrip.Name = "tbrMainTollsstrip"
        Me.MainToolStrip.Size = New System.Drawing.Size(420, 25)
        Me.MainToolStrip.TabIndex = 0
        Me.MainToolStrip.Text = "ToolStrip1"
        '
        'FindLabel
        '
        Me.FindLabel.Name = "ToolStripLabel1"
        Me.FindLabel.Size = New System.Drawing.Size(31, 22)
        Me.FindLabel.Text = "Find:"
        '
        'SearchKeyTextBox
        '
        Me.SearchKeyTextBox.Name = "tstxtSearchkey"
        Me.SearchKeyTextBox.Size = New System.Drawing.Size(100, 25)
        '
        'FindButton
        '
        Me.FindButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.FindButton.Image = CType(resources.GetObject("tsbFind.Image"), System.Drawing.Image)
        Me.FindButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.FindButton.Name = "tsbFind"
        Me.FindButton.Size = New System.Drawing.Size(23, 22)
        Me.FindButton.Text = "Find"
        '
        'ToolbarSeparator
        '
        Me.ToolbarSeparator.Name = "ToolStripSeparator1"
        Me.ToolbarSeparator.Size = New System.Drawing.Size(6, 25)
        '
        'ClearButton
        '
        Me.ClearButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ClearButton.Image = CType(resources.GetObject("tsbClear.Image"), System.Drawing.Image)
        Me.ClearButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ClearButton.Name = "tsbClear"
        Me.ClearButton.Size = New System.Drawing.Size(36, 22)
        Me.ClearButton.Text = "Clear"
        '
        'NoItemLabel
        '
        Me.NoItemLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NoItemLabel.AutoSize = True
        Me.NoItemLabel.BackColor = System.Drawing.SystemColors.Menu
        Me.NoItemLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NoItemLabel.Location = New System.Drawing.Point(114, 27)
        Me.NoItemLabel.Name = "lblnoitem"
        Me.NoItemLabel.Size = New System.Drawing.Size(193, 13)
        Me.NoItemLabel.TabIndex = 1
        Me.NoItemLabel.Text = "There are no accounts to select."
        '
        'AccountsGrid
        '
        Me.AccountsGrid.AllowUserToAddRows = False
        Me.AccountsGrid.AllowUserToDeleteRows = False
        Me.AccountsGrid.AllowUserToResizeRows = False
        Me.AccountsGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.AccountsGrid.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
        Me.AccountsGrid.BackgroundColor = System.Drawing.SystemColors.Menu
        Me.AccountsGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AccountsGrid.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.AccountsGrid.Location = New System.Drawing.Point(0, 0)
        Me.AccountsGrid.Name = "dgAccounts"
        Me.AccountsGrid.ReadOnly = True
        Me.AccountsGrid.RowHeadersVisible = False
        Me.AccountsGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.AccountsGrid.Size = New System.Drawing.Size(420, 202)
        Me.AccountsGrid.TabIndex = 0
        '
        'FilterGroupBox
        '
        Me.FilterGroupBox.Location = New System.Drawing.Point(0, 277)
        Me.FilterGroupBox.Name = "GroupBox1"
        Me.FilterGroupBox.Size = New System.Drawing.Size(424, 4)
        Me.FilterGroupBox.TabIndex = 2
        Me.FilterGroupBox.TabStop = False
        '
        'frmAccountFilter
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(424, 315)
        Me.Controls.Add(Me.FilterGroupBox)
        Me.Controls.Add(Me.OuterSplitContainer)
        Me.Controls.Add(Me.ButtonsLayoutPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAccountFilter"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Accounts Selection"
        Me.ButtonsLayoutPanel.ResumeLayout(False)
        Me.OuterSplitContainer.Panel1.ResumeLayout(False)
        Me.OuterSplitContainer.Panel2.ResumeLayout(False)
        Me.OuterSplitContainer.Panel2.PerformLayout()
        Me.OuterSplitContainer.ResumeLayout(False)
        Me.InnerSplitContainer.Panel1.ResumeLayout(False)
        Me.InnerSplitContainer.Panel2.ResumeLayout(False)
        Me.InnerSplitContainer.Panel2.PerformLayout()
        Me.InnerSplitContainer.ResumeLayout(False)
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainToolStrip.ResumeLayout(False)
        Me.MainToolStrip.PerformLayout()
        CType(Me.AccountsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ButtonsLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents OuterSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents InnerSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents MainToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents FindLabel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents SearchKeyTextBox As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents FindButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ClearButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolbarSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents AccountsGrid As System.Windows.Forms.DataGridView
    Friend WithEvents PromptLabel As System.Windows.Forms.Label
    Friend WithEvents IconPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents NoItemLabel As System.Windows.Forms.Label
    Friend WithEvents FilterGroupBox As System.Windows.Forms.GroupBox

End Class
End Namespace
