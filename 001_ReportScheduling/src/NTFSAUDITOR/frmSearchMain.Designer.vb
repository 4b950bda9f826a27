Namespace NTFSAUDITOR
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSearchMain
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSearchMain))
        Me.RootContainer = New System.Windows.Forms.SplitContainer
        Me.SubContainer = New System.Windows.Forms.SplitContainer
        Me.lstSavedReports = New System.Windows.Forms.ListView
        Me.ReportNameColumn = New System.Windows.Forms.ColumnHeader
        Me.DescriptionColumn = New System.Windows.Forms.ColumnHeader
        Me.TypeColumn = New System.Windows.Forms.ColumnHeader
        Me.ReportImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.PnlBanner = New System.Windows.Forms.Panel
        Me.LogoPictureBox = New System.Windows.Forms.PictureBox
        Me.LblBanner = New System.Windows.Forms.Label
        Me.SeparatorGroupBox = New System.Windows.Forms.GroupBox
        Me.CmdClose = New System.Windows.Forms.Button
        Me.CmdGenerate = New System.Windows.Forms.Button
        Me.CmdDelete = New System.Windows.Forms.Button
        Me.CmdDetails = New System.Windows.Forms.Button
        Me.CmdEdit = New System.Windows.Forms.Button
        Me.RootContainer.Panel1.SuspendLayout()
        Me.RootContainer.SuspendLayout()
        Me.SubContainer.Panel1.SuspendLayout()
        Me.SubContainer.Panel2.SuspendLayout()
        Me.SubContainer.SuspendLayout()
        Me.PnlBanner.SuspendLayout()
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RootContainer
        '
        Me.RootContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RootContainer.Location = New System.Drawing.Point(0, 0)
        Me.RootContainer.Name = "RootContainer"
        Me.RootContainer.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'RootContainer.Panel1
        '
        Me.RootContainer.Panel1.Controls.Add(Me.SubContainer)
        '
        'RootContainer.Panel2Collapsed
        '
        Me.RootContainer.Panel2Collapsed = True
        Me.RootContainer.Size = New System.Drawing.Size(511, 348)
        Me.RootContainer.SplitterDistance = 319
        Me.RootContainer.TabIndex = 0
        '
        'SubContainer
        '
        Me.SubContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SubContainer.IsSplitterFixed = True
        Me.SubContainer.Location = New System.Drawing.Point(0, 0)
        Me.SubContainer.Name = "SubContainer"
        Me.SubContainer.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SubContainer.Panel1
        '
        Me.SubContainer.Panel1.Controls.Add(Me.lstSavedReports)
        Me.SubContainer.Panel1.Controls.Add(Me.PnlBanner)
        '
        'SubContainer.Panel2
        '
        Me.SubContainer.Panel2.Controls.Add(Me.SeparatorGroupBox)
        Me.SubContainer.Panel2.Controls.Add(Me.CmdClose)
        Me.SubContainer.Panel2.Controls.Add(Me.CmdGenerate)
        Me.SubContainer.Panel2.Controls.Add(Me.CmdDelete)
        Me.SubContainer.Panel2.Controls.Add(Me.CmdDetails)
        Me.SubContainer.Panel2.Controls.Add(Me.CmdEdit)
        Me.SubContainer.Size = New System.Drawing.Size(511, 348)
        Me.SubContainer.SplitterDistance = 311
        Me.SubContainer.TabIndex = 0
        '
        'lstSavedReports
        '
        Me.lstSavedReports.BackColor = System.Drawing.SystemColors.Menu
        Me.lstSavedReports.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ReportNameColumn, Me.DescriptionColumn, Me.TypeColumn})
        Me.lstSavedReports.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstSavedReports.FullRowSelect = True
        Me.lstSavedReports.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lstSavedReports.HideSelection = False
        Me.lstSavedReports.LabelWrap = False
        Me.lstSavedReports.Location = New System.Drawing.Point(0, 60)
        Me.lstSavedReports.MultiSelect = False
        Me.lstSavedReports.Name = "lstSavedReports"
        Me.lstSavedReports.Size = New System.Drawing.Size(511, 251)
        Me.lstSavedReports.SmallImageList = Me.ReportImageList
        Me.lstSavedReports.TabIndex = 1
        Me.lstSavedReports.UseCompatibleStateImageBehavior = False
        Me.lstSavedReports.View = System.Windows.Forms.View.Details
        '
        'ReportNameColumn
        '
        Me.ReportNameColumn.Text = "Search Name"
        Me.ReportNameColumn.Width = 100
        '
        'DescriptionColumn
        '
        Me.DescriptionColumn.Text = "Search Description"
        Me.DescriptionColumn.Width = 220
        '
        'TypeColumn
        '
        Me.TypeColumn.Text = "Search Type"
        Me.TypeColumn.Width = 100
        '
        'ReportImageList
        '
        Me.ReportImageList.ImageStream = CType(resources.GetObject("imgreport.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ReportImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.ReportImageList.Images.SetKeyName(0, "report")
        Me.ReportImageList.Images.SetKeyName(1, "report2")
        Me.ReportImageList.Images.SetKeyName(2, "report1")
        '
        'PnlBanner
        '
        Me.PnlBanner.BackColor = System.Drawing.SystemColors.Window
        Me.PnlBanner.Controls.Add(Me.LogoPictureBox)
        Me.PnlBanner.Controls.Add(Me.LblBanner)
        Me.PnlBanner.Dock = System.Windows.Forms.DockStyle.Top
        Me.PnlBanner.Location = New System.Drawing.Point(0, 0)
        Me.PnlBanner.Name = "pnlBanner"
        Me.PnlBanner.Size = New System.Drawing.Size(511, 60)
        Me.PnlBanner.TabIndex = 0
        '
        'LogoPictureBox
        '
        Me.LogoPictureBox.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.LogoPictureBox.Location = New System.Drawing.Point(461, 3)
        Me.LogoPictureBox.Name = "PictureBox1"
        Me.LogoPictureBox.Size = New System.Drawing.Size(44, 45)
        Me.LogoPictureBox.TabIndex = 1
        Me.LogoPictureBox.TabStop = False
        '
        'LblBanner
        '
        Me.LblBanner.Location = New System.Drawing.Point(3, 3)
        Me.LblBanner.Name = "lblBanner"
        Me.LblBanner.Size = New System.Drawing.Size(452, 57)
        Me.LblBanner.TabIndex = 0
        Me.LblBanner.Text = resources.GetString("lblBanner.Text")
        '
        'SeparatorGroupBox
        '
        Me.SeparatorGroupBox.Dock = System.Windows.Forms.DockStyle.Top
        Me.SeparatorGroupBox.Location = New System.Drawing.Point(0, 0)
        Me.SeparatorGroupBox.Name = "GroupBox1"
        Me.SeparatorGroupBox.Size = New System.Drawing.Size(511, 3)
        Me.SeparatorGroupBox.TabIndex = 4
        Me.SeparatorGroupBox.TabStop = False
        Me.SeparatorGroupBox.Text = "GroupBox1"
        '
        'CmdClose
        '
        Me.CmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CmdClose.Location = New System.Drawing.Point(430, 8)
        Me.CmdClose.Name = "cmdClose"
        Me.CmdClose.Size = New System.Drawing.Size(75, 23)
        Me.CmdClose.TabIndex = 0
        Me.CmdClose.Text = "&Close"
        Me.CmdClose.UseVisualStyleBackColor = True
        '
        'CmdGenerate
        '
        Me.CmdGenerate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdGenerate.Location = New System.Drawing.Point(187, 7)
        Me.CmdGenerate.Name = "cmdGenerate"
        Me.CmdGenerate.Size = New System.Drawing.Size(75, 23)
        Me.CmdGenerate.TabIndex = 1
        Me.CmdGenerate.Text = "&Run"
        Me.CmdGenerate.UseVisualStyleBackColor = True
        '
        'CmdDelete
        '
        Me.CmdDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdDelete.Location = New System.Drawing.Point(268, 7)
        Me.CmdDelete.Name = "CmdDelete"
        Me.CmdDelete.Size = New System.Drawing.Size(75, 23)
        Me.CmdDelete.TabIndex = 3
        Me.CmdDelete.Text = "&Delete"
        Me.CmdDelete.UseVisualStyleBackColor = True
        '
        'CmdDetails
        '
        Me.CmdDetails.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdDetails.Location = New System.Drawing.Point(349, 7)
        Me.CmdDetails.Name = "CmdDetails"
        Me.CmdDetails.Size = New System.Drawing.Size(75, 23)
        Me.CmdDetails.TabIndex = 1
        Me.CmdDetails.Text = "&View Details"
        Me.CmdDetails.UseVisualStyleBackColor = True
        '
        'CmdEdit
        '
        Me.CmdEdit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdEdit.Location = New System.Drawing.Point(106, 7)
        Me.CmdEdit.Name = "cmdEdit"
        Me.CmdEdit.Size = New System.Drawing.Size(75, 23)
        Me.CmdEdit.TabIndex = 0
        Me.CmdEdit.Text = "&Edit"
        Me.CmdEdit.UseVisualStyleBackColor = True
        '
        'frmSearchMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CmdClose
        Me.ClientSize = New System.Drawing.Size(511, 348)
        Me.Controls.Add(Me.RootContainer)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSearchMain"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Power Search Reports"
        Me.RootContainer.Panel1.ResumeLayout(False)
        Me.RootContainer.ResumeLayout(False)
        Me.SubContainer.Panel1.ResumeLayout(False)
        Me.SubContainer.Panel2.ResumeLayout(False)
        Me.SubContainer.ResumeLayout(False)
        Me.PnlBanner.ResumeLayout(False)
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents RootContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents SubContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents CmdDelete As System.Windows.Forms.Button
    Friend WithEvents CmdDetails As System.Windows.Forms.Button
    Friend WithEvents CmdEdit As System.Windows.Forms.Button
    Friend WithEvents CmdGenerate As System.Windows.Forms.Button
    Friend WithEvents CmdClose As System.Windows.Forms.Button
    Friend WithEvents PnlBanner As System.Windows.Forms.Panel
    Friend WithEvents ReportNameColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents DescriptionColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents LblBanner As System.Windows.Forms.Label
    Friend WithEvents LogoPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents ReportImageList As System.Windows.Forms.ImageList
    Friend WithEvents SeparatorGroupBox As System.Windows.Forms.GroupBox
    Public WithEvents lstSavedReports As System.Windows.Forms.ListView
    Friend WithEvents TypeColumn As System.Windows.Forms.ColumnHeader
End Class
End Namespace
