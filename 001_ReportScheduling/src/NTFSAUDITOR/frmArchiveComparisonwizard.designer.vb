Namespace NTFSAUDITOR
Partial Class frmArchiveComparisonwizard
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmArchiveComparisonwizard))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.TopPanel = New System.Windows.Forms.Panel()
        Me.LogoPictureBox = New System.Windows.Forms.PictureBox()
        Me.TitleLabel = New System.Windows.Forms.Label()
        Me.StatusLabel = New System.Windows.Forms.Label()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.FinishButton = New System.Windows.Forms.Button()
        Me.NextButton = New System.Windows.Forms.Button()
        Me.BackButton = New System.Windows.Forms.Button()
        Me.WizardPagePanel = New System.Windows.Forms.Panel()
        Me.SummaryLabel = New System.Windows.Forms.Label()
        Me.DetailsLabel = New System.Windows.Forms.Label()
        Me.TargetLabel = New System.Windows.Forms.Label()
        Me.SourceLabel = New System.Windows.Forms.Label()
        Me.FirstOptionRadio = New System.Windows.Forms.RadioButton()
        Me.SecondOptionRadio = New System.Windows.Forms.RadioButton()
        Me.OptionsPanel = New System.Windows.Forms.Panel()
        Me.MainSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.SourceTreeView = New System.Windows.Forms.TreeView()
        Me.TreeImageList = New System.Windows.Forms.ImageList(Me._components)
        Me.RightSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.FilesListView = New System.Windows.Forms.ListView()
        Me.NameColumnHeader = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.HistoryTreeView = New System.Windows.Forms.TreeView()
        Me.SecondaryToolStrip = New System.Windows.Forms.ToolStrip()
        Me.ToolStripStatusLabel = New System.Windows.Forms.ToolStripLabel()
        Me.HideReportsToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.StatusToolStrip = New System.Windows.Forms.ToolStrip()
        Me.FirstToolStripSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.ShowReportsToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.SecondToolStripSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.SourceTreePanel = New System.Windows.Forms.Panel()
        Me.OptionsGroupBox = New System.Windows.Forms.GroupBox()
        Me.ExportBrowseButton = New System.Windows.Forms.Button()
        Me.ExportPathTextBox = New System.Windows.Forms.TextBox()
        Me.ExportFormatValueLabel = New System.Windows.Forms.Label()
        Me.ExportFormatLabel = New System.Windows.Forms.Label()
        Me.ExportPathLabel = New System.Windows.Forms.Label()
        Me.ExportResultsRadio = New System.Windows.Forms.RadioButton()
        Me.ShowResultsRadio = New System.Windows.Forms.RadioButton()
        Me.TargetPanel = New System.Windows.Forms.Panel()
        Me.ComparisonSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.TargetTreeView = New System.Windows.Forms.TreeView()
        Me.OuterSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.SelectAllComparedCheckBox = New System.Windows.Forms.CheckBox()
        Me.ExcludedListView = New System.Windows.Forms.ListView()
        Me.SizeColumnHeader = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.NavigationToolStrip = New System.Windows.Forms.ToolStrip()
        Me.ResultTreeView = New System.Windows.Forms.TreeView()
        Me.FooterToolStrip = New System.Windows.Forms.ToolStrip()
        Me.HelpToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ExitToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripShowCompReports = New System.Windows.Forms.ToolStrip()
        Me.FirstSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.StepButton = New System.Windows.Forms.ToolStripButton()
        Me.SecondSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.SummaryPanel = New System.Windows.Forms.Panel()
        Me.DetailsTextBox = New System.Windows.Forms.RichTextBox()
        Me.ButtonPanel = New System.Windows.Forms.Panel()
        Me.DetailsSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.ArchiveLabel = New System.Windows.Forms.Label()
        Me.ArchiveComboBox = New System.Windows.Forms.ComboBox()
        Me.ArchiveTreeView = New System.Windows.Forms.TreeView()
        Me.ArchiveTreePanel = New System.Windows.Forms.Panel()
        Me.ArchiveSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.FooterPanel = New System.Windows.Forms.Panel()
        Me.DifferencesGrid = New System.Windows.Forms.DataGridView()
        Me.DifferenceTextColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ArchiveDetailsTreeView = New System.Windows.Forms.TreeView()
        Me.MainToolStrip = New System.Windows.Forms.ToolStrip()
        Me.CollapseToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.GridPanel = New System.Windows.Forms.Panel()
        Me.GridSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.LeftTreeView = New System.Windows.Forms.TreeView()
        Me.RemoveReferenceTimeButton = New System.Windows.Forms.Button()
        Me.AddReferenceTimeButton = New System.Windows.Forms.Button()
        Me.ToolbarPanel = New System.Windows.Forms.Panel()
        Me.ListSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.RightTreeView = New System.Windows.Forms.TreeView()
        Me.AddComparedTimeButton = New System.Windows.Forms.Button()
        Me.RemoveComparedTimeButton = New System.Windows.Forms.Button()
        Me.ComparedArchiveGroup = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.TopPanel.SuspendLayout()
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.WizardPagePanel.SuspendLayout()
        Me.OptionsPanel.SuspendLayout()
        Me.MainSplitContainer.Panel1.SuspendLayout()
        Me.MainSplitContainer.Panel2.SuspendLayout()
        Me.MainSplitContainer.SuspendLayout()
        Me.RightSplitContainer.Panel1.SuspendLayout()
        Me.RightSplitContainer.Panel2.SuspendLayout()
        Me.RightSplitContainer.SuspendLayout()
        Me.SecondaryToolStrip.SuspendLayout()
        Me.StatusToolStrip.SuspendLayout()
        Me.SourceTreePanel.SuspendLayout()
        Me.OptionsGroupBox.SuspendLayout()
        Me.TargetPanel.SuspendLayout()
        Me.ComparisonSplitContainer.Panel1.SuspendLayout()
        Me.ComparisonSplitContainer.Panel2.SuspendLayout()
        Me.ComparisonSplitContainer.SuspendLayout()
        Me.OuterSplitContainer.Panel1.SuspendLayout()
        Me.OuterSplitContainer.Panel2.SuspendLayout()
        Me.OuterSplitContainer.SuspendLayout()
        Me.FooterToolStrip.SuspendLayout()
        Me.ToolStripShowCompReports.SuspendLayout()
        Me.SummaryPanel.SuspendLayout()
        Me.ButtonPanel.SuspendLayout()
        Me.DetailsSplitContainer.Panel1.SuspendLayout()
        Me.DetailsSplitContainer.Panel2.SuspendLayout()
        Me.DetailsSplitContainer.SuspendLayout()
        Me.ArchiveTreePanel.SuspendLayout()
        Me.ArchiveSplitContainer.Panel1.SuspendLayout()
        Me.ArchiveSplitContainer.Panel2.SuspendLayout()
        Me.ArchiveSplitContainer.SuspendLayout()
        Me.FooterPanel.SuspendLayout()
        CType(Me.DifferencesGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainToolStrip.SuspendLayout()
        Me.GridPanel.SuspendLayout()
        Me.GridSplitContainer.Panel1.SuspendLayout()
        Me.GridSplitContainer.Panel2.SuspendLayout()
        Me.GridSplitContainer.SuspendLayout()
        Me.ToolbarPanel.SuspendLayout()
        Me.ListSplitContainer.Panel1.SuspendLayout()
        Me.ListSplitContainer.Panel2.SuspendLayout()
        Me.ListSplitContainer.SuspendLayout()
        Me.ComparedArchiveGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'TopPanel
        '
        Me.TopPanel.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.TopPanel.Controls.Add(Me.LogoPictureBox)
        Me.TopPanel.Controls.Add(Me.TitleLabel)
        Me.TopPanel.Controls.Add(Me.StatusLabel)
        Me.TopPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.TopPanel.Location = New System.Drawing.Point(0, 0)
        Me.TopPanel.Name = "pnlBanner"
        Me.TopPanel.Size = New System.Drawing.Size(710, 59)
        Me.TopPanel.TabIndex = 0
        '
        'LogoPictureBox
        '
        Me.LogoPictureBox.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.LogoPictureBox.Dock = System.Windows.Forms.DockStyle.Right
        Me.LogoPictureBox.ErrorImage = Nothing
        Me.LogoPictureBox.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.LogoPictureBox.InitialImage = Nothing
        Me.LogoPictureBox.Location = New System.Drawing.Point(667, 0)
        Me.LogoPictureBox.Name = "PictureBox1"
        Me.LogoPictureBox.Size = New System.Drawing.Size(43, 59)
        Me.LogoPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.LogoPictureBox.TabIndex = 3
        Me.LogoPictureBox.TabStop = False
        '
        'TitleLabel
        '
        Me.TitleLabel.Location = New System.Drawing.Point(12, 38)
        Me.TitleLabel.Name = "lblStepDescription"
        Me.TitleLabel.Size = New System.Drawing.Size(555, 20)
        Me.TitleLabel.TabIndex = 2
        Me.TitleLabel.Text = "This is a sample"
        '
        'StatusLabel
        '
        Me.StatusLabel.BackColor = System.Drawing.Color.White
        Me.StatusLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StatusLabel.Location = New System.Drawing.Point(12, 9)
        Me.StatusLabel.Name = "lblStep"
        Me.StatusLabel.Size = New System.Drawing.Size(522, 21)
        Me.StatusLabel.TabIndex = 1
        Me.StatusLabel.Text = "Step"
        '
        'CancelButton
        '
        Me.CancelButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CancelButton.Location = New System.Drawing.Point(631, 9)
        Me.CancelButton.Name = "cmdClose"
        Me.CancelButton.Size = New System.Drawing.Size(73, 25)
        Me.CancelButton.TabIndex = 8
        Me.CancelButton.Text = "&Cancel"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'FinishButton
        '
        Me.FinishButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FinishButton.Location = New System.Drawing.Point(552, 9)
        Me.FinishButton.Name = "cmdFinish"
        Me.FinishButton.Size = New System.Drawing.Size(73, 25)
        Me.FinishButton.TabIndex = 7
        Me.FinishButton.Text = "&Finish"
        Me.FinishButton.UseVisualStyleBackColor = True
        '
        'NextButton
        '
        Me.NextButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NextButton.Location = New System.Drawing.Point(473, 9)
        Me.NextButton.Name = "cmdNext"
        Me.NextButton.Size = New System.Drawing.Size(73, 25)
        Me.NextButton.TabIndex = 6
        Me.NextButton.Text = "&Next >>"
        Me.NextButton.UseVisualStyleBackColor = True
        '
        'BackButton
        '
        Me.BackButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BackButton.Location = New System.Drawing.Point(392, 9)
        Me.BackButton.Name = "cmdBack"
        Me.BackButton.Size = New System.Drawing.Size(65, 25)
        Me.BackButton.TabIndex = 5
        Me.BackButton.Text = "<< &Back"
        Me.BackButton.UseVisualStyleBackColor = True
        '
        'WizardPagePanel
        '
        Me.WizardPagePanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.WizardPagePanel.Controls.Add(Me.SummaryLabel)
        Me.WizardPagePanel.Controls.Add(Me.DetailsLabel)
        Me.WizardPagePanel.Controls.Add(Me.TargetLabel)
        Me.WizardPagePanel.Controls.Add(Me.SourceLabel)
        Me.WizardPagePanel.Controls.Add(Me.FirstOptionRadio)
        Me.WizardPagePanel.Controls.Add(Me.SecondOptionRadio)
        Me.WizardPagePanel.Location = New System.Drawing.Point(1, 71)
        Me.WizardPagePanel.Name = "pnlCategorySelection"
        Me.WizardPagePanel.Size = New System.Drawing.Size(711, 326)
        Me.WizardPagePanel.TabIndex = 0
        Me.WizardPagePanel.TabStop = True
        '
        'SummaryLabel
        '
        Me.SummaryLabel.Location = New System.Drawing.Point(102, 147)
        Me.SummaryLabel.Name = "Label4"
        Me.SummaryLabel.Size = New System.Drawing.Size(399, 38)
        Me.SummaryLabel.TabIndex = 0
        Me.SummaryLabel.Text = "Compares the  reports of  one Machine/Domain  against any other Machine/Domain pr" & _
            "esent in different archives."
        '
        'DetailsLabel
        '
        Me.DetailsLabel.Location = New System.Drawing.Point(92, 65)
        Me.DetailsLabel.Name = "Label3"
        Me.DetailsLabel.Size = New System.Drawing.Size(433, 34)
        Me.DetailsLabel.TabIndex = 0
        Me.DetailsLabel.Text = "Compares all the reports present inside reference archive with other compared arc" & _
            "hives."
        '
        'TargetLabel
        '
        Me.TargetLabel.Location = New System.Drawing.Point(95, 128)
        Me.TargetLabel.Name = "Label2"
        Me.TargetLabel.Size = New System.Drawing.Size(67, 15)
        Me.TargetLabel.TabIndex = 0
        Me.TargetLabel.Text = "Description:"
        '
        'SourceLabel
        '
        Me.SourceLabel.Location = New System.Drawing.Point(92, 45)
        Me.SourceLabel.Name = "Label1"
        Me.SourceLabel.Size = New System.Drawing.Size(65, 20)
        Me.SourceLabel.TabIndex = 0
        Me.SourceLabel.Text = "Description:"
        '
        'FirstOptionRadio
        '
        Me.FirstOptionRadio.AutoSize = True
        Me.FirstOptionRadio.Location = New System.Drawing.Point(74, 107)
        Me.FirstOptionRadio.Name = "optByreport"
        Me.FirstOptionRadio.Size = New System.Drawing.Size(119, 17)
        Me.FirstOptionRadio.TabIndex = 4
        Me.FirstOptionRadio.TabStop = True
        Me.FirstOptionRadio.Text = "Compare by  reports"
        Me.FirstOptionRadio.UseVisualStyleBackColor = True
        '
        'SecondOptionRadio
        '
        Me.SecondOptionRadio.AutoSize = True
        Me.SecondOptionRadio.Checked = True
        Me.SecondOptionRadio.Location = New System.Drawing.Point(74, 25)
        Me.SecondOptionRadio.Name = "optByDate"
        Me.SecondOptionRadio.Size = New System.Drawing.Size(110, 17)
        Me.SecondOptionRadio.TabIndex = 3
        Me.SecondOptionRadio.TabStop = True
        Me.SecondOptionRadio.Text = "Compare archives"
        Me.SecondOptionRadio.UseVisualStyleBackColor = True
        '
        'OptionsPanel
        '
        Me.OptionsPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.OptionsPanel.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.OptionsPanel.Controls.Add(Me.MainSplitContainer)
        Me.OptionsPanel.Location = New System.Drawing.Point(0, 71)
        Me.OptionsPanel.Name = "pnlRefSelByArchives"
        Me.OptionsPanel.Size = New System.Drawing.Size(709, 326)
        Me.OptionsPanel.TabIndex = 4
        '
        'MainSplitContainer
        '
        Me.MainSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainSplitContainer.Location = New System.Drawing.Point(0, 0)
        Me.MainSplitContainer.Name = "spcont2RefSelection"
        '
        'MainSplitContainer.Panel1
        '
        Me.MainSplitContainer.Panel1.Controls.Add(Me.SourceTreeView)
        '
        'MainSplitContainer.Panel2
        '
        Me.MainSplitContainer.Panel2.Controls.Add(Me.RightSplitContainer)
        Me.MainSplitContainer.Panel2.Controls.Add(Me.StatusToolStrip)
        Me.MainSplitContainer.Size = New System.Drawing.Size(709, 326)
        Me.MainSplitContainer.SplitterDistance = 204
        Me.MainSplitContainer.TabIndex = 0
        '
        'SourceTreeView
        '
        Me.SourceTreeView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SourceTreeView.FullRowSelect = True
        Me.SourceTreeView.HideSelection = False
        Me.SourceTreeView.ImageKey = "subnode"
        Me.SourceTreeView.ImageList = Me.TreeImageList
        Me.SourceTreeView.Indent = 21
        Me.SourceTreeView.ItemHeight = 19
        Me.SourceTreeView.Location = New System.Drawing.Point(0, 0)
        Me.SourceTreeView.Name = "trvRefNameSelByArchives"
        Me.SourceTreeView.SelectedImageKey = "subnode"
        Me.SourceTreeView.Size = New System.Drawing.Size(204, 326)
        Me.SourceTreeView.TabIndex = 9
        '
        'TreeImageList
        '
        Me.TreeImageList.ImageStream = CType(resources.GetObject("imgTreeImages.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.TreeImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.TreeImageList.Images.SetKeyName(0, "")
        Me.TreeImageList.Images.SetKeyName(1, "")
        Me.TreeImageList.Images.SetKeyName(2, "subnode")
        Me.TreeImageList.Images.SetKeyName(3, "root1")
        Me.TreeImageList.Images.SetKeyName(4, "root")
        '
        'RightSplitContainer
        '
        Me.RightSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RightSplitContainer.Location = New System.Drawing.Point(0, 0)
        Me.RightSplitContainer.Name = "spCon3ByArchives"
        '
        'RightSplitContainer.Panel1
        '
        Me.RightSplitContainer.Panel1.Controls.Add(Me.FilesListView)
        '
        'RightSplitContainer.Panel2
        '
        Me.RightSplitContainer.Panel2.Controls.Add(Me.HistoryTreeView)
        Me.RightSplitContainer.Panel2.Controls.Add(Me.SecondaryToolStrip)
        Me.RightSplitContainer.Size = New System.Drawing.Size(477, 326)
        Me.RightSplitContainer.SplitterDistance = 198
        Me.RightSplitContainer.TabIndex = 6
        '
        'FilesListView
        '
        Me.FilesListView.CheckBoxes = True
        Me.FilesListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.NameColumnHeader})
        Me.FilesListView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FilesListView.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FilesListView.FullRowSelect = True
        Me.FilesListView.HideSelection = False
        Me.FilesListView.Location = New System.Drawing.Point(0, 0)
        Me.FilesListView.Name = "lstRefArchiveNameSelectionByArchives"
        Me.FilesListView.Size = New System.Drawing.Size(198, 326)
        Me.FilesListView.TabIndex = 10
        Me.FilesListView.UseCompatibleStateImageBehavior = False
        Me.FilesListView.View = System.Windows.Forms.View.Details
        '
        'NameColumnHeader
        '
        Me.NameColumnHeader.Text = "Exported details"
        Me.NameColumnHeader.Width = 465
        '
        'HistoryTreeView
        '
        Me.HistoryTreeView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HistoryTreeView.Location = New System.Drawing.Point(0, 25)
        Me.HistoryTreeView.Name = "trvReportlistRefSeleByArchives"
        Me.HistoryTreeView.Size = New System.Drawing.Size(275, 301)
        Me.HistoryTreeView.TabIndex = 11
        '
        'SecondaryToolStrip
        '
        Me.SecondaryToolStrip.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.SecondaryToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.SecondaryToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel, Me.HideReportsToolStripButton})
        Me.SecondaryToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.SecondaryToolStrip.Name = "ToolStripReports"
        Me.SecondaryToolStrip.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.SecondaryToolStrip.Size = New System.Drawing.Size(275, 25)
        Me.SecondaryToolStrip.TabIndex = 1
        Me.SecondaryToolStrip.Text = "ToolStrip1"
        '
        'ToolStripStatusLabel
        '
        Me.ToolStripStatusLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.ToolStripStatusLabel.Name = "ToolStripLabel1"
        Me.ToolStripStatusLabel.Size = New System.Drawing.Size(89, 22)
        Me.ToolStripStatusLabel.Text = "List of reports "
        '
        'HideReportsToolStripButton
        '
        Me.HideReportsToolStripButton.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.HideReportsToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.HideReportsToolStripButton.Image = CType(resources.GetObject("TlbutHide.Image"), System.Drawing.Image)
        Me.HideReportsToolStripButton.ImageTransparentColor = System.Drawing.SystemColors.ControlLightLight
        Me.HideReportsToolStripButton.Name = "TlbutHide"
        Me.HideReportsToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.HideReportsToolStripButton.Text = "ToolStripButton3"
        Me.HideReportsToolStripButton.ToolTipText = "Hide "
        '
        'StatusToolStrip
        '
        Me.StatusToolStrip.AutoSize = False
        Me.StatusToolStrip.CanOverflow = False
        Me.StatusToolStrip.Dock = System.Windows.Forms.DockStyle.Right
        Me.StatusToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.StatusToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FirstToolStripSeparator, Me.ShowReportsToolStripButton, Me.SecondToolStripSeparator})
        Me.StatusToolStrip.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.StatusToolStrip.Location = New System.Drawing.Point(477, 0)
        Me.StatusToolStrip.Name = "toolstripShowReport"
        Me.StatusToolStrip.Size = New System.Drawing.Size(24, 326)
        Me.StatusToolStrip.TabIndex = 5
        Me.StatusToolStrip.Text = "ToolStrip5"
        Me.StatusToolStrip.TextDirection = System.Windows.Forms.ToolStripTextDirection.Vertical90
        '
        'FirstToolStripSeparator
        '
        Me.FirstToolStripSeparator.Name = "ToolStripSeparator2"
        Me.FirstToolStripSeparator.Size = New System.Drawing.Size(22, 6)
        Me.FirstToolStripSeparator.TextDirection = System.Windows.Forms.ToolStripTextDirection.Vertical90
        '
        'ShowReportsToolStripButton
        '
        Me.ShowReportsToolStripButton.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ShowReportsToolStripButton.ImageTransparentColor = System.Drawing.Color.LightGray
        Me.ShowReportsToolStripButton.Name = "toolstripShow"
        Me.ShowReportsToolStripButton.Size = New System.Drawing.Size(22, 70)
        Me.ShowReportsToolStripButton.Text = "Show report"
        Me.ShowReportsToolStripButton.TextDirection = System.Windows.Forms.ToolStripTextDirection.Vertical90
        Me.ShowReportsToolStripButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'SecondToolStripSeparator
        '
        Me.SecondToolStripSeparator.Name = "ToolStripSeparator1"
        Me.SecondToolStripSeparator.Size = New System.Drawing.Size(22, 6)
        Me.SecondToolStripSeparator.TextDirection = System.Windows.Forms.ToolStripTextDirection.Vertical90
        '
        'SourceTreePanel
        '
        Me.SourceTreePanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.SourceTreePanel.Controls.Add(Me.OptionsGroupBox)
        Me.SourceTreePanel.Controls.Add(Me.ExportResultsRadio)
        Me.SourceTreePanel.Controls.Add(Me.ShowResultsRadio)
        Me.SourceTreePanel.Location = New System.Drawing.Point(1, 70)
        Me.SourceTreePanel.Name = "pnlExportSettings"
        Me.SourceTreePanel.Size = New System.Drawing.Size(711, 327)
        Me.SourceTreePanel.TabIndex = 5
        '
        'OptionsGroupBox
        '
        Me.OptionsGroupBox.Controls.Add(Me.ExportBrowseButton)
        Me.OptionsGroupBox.Controls.Add(Me.ExportPathTextBox)
        Me.OptionsGroupBox.Controls.Add(Me.ExportFormatValueLabel)
        Me.OptionsGroupBox.Controls.Add(Me.ExportFormatLabel)
        Me.OptionsGroupBox.Controls.Add(Me.ExportPathLabel)
        Me.OptionsGroupBox.Location = New System.Drawing.Point(74, 89)
        Me.OptionsGroupBox.Name = "gbExport"
        Me.OptionsGroupBox.Size = New System.Drawing.Size(414, 96)
        Me.OptionsGroupBox.TabIndex = 2
        Me.OptionsGroupBox.TabStop = False
        '
        'ExportBrowseButton
        '
        Me.ExportBrowseButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ExportBrowseButton.Location = New System.Drawing.Point(350, 14)
        Me.ExportBrowseButton.Name = "cmdExportBrowse"
        Me.ExportBrowseButton.Size = New System.Drawing.Size(32, 21)
        Me.ExportBrowseButton.TabIndex = 18
        Me.ExportBrowseButton.Text = "..."
        Me.ExportBrowseButton.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.ExportBrowseButton.TextImageRelation = System.Windows.Forms.TextImageRelation.TextAboveImage
        Me.ExportBrowseButton.UseCompatibleTextRendering = True
        Me.ExportBrowseButton.UseVisualStyleBackColor = True
        '
        'ExportPathTextBox
        '
        Me.ExportPathTextBox.Location = New System.Drawing.Point(90, 15)
        Me.ExportPathTextBox.Name = "txtExportpath"
        Me.ExportPathTextBox.Size = New System.Drawing.Size(254, 20)
        Me.ExportPathTextBox.TabIndex = 17
        '
        'ExportFormatValueLabel
        '
        Me.ExportFormatValueLabel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ExportFormatValueLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ExportFormatValueLabel.Location = New System.Drawing.Point(94, 52)
        Me.ExportFormatValueLabel.Name = "lblformat"
        Me.ExportFormatValueLabel.Size = New System.Drawing.Size(91, 15)
        Me.ExportFormatValueLabel.TabIndex = 2
        Me.ExportFormatValueLabel.Text = "HTML"
        '
        'ExportFormatLabel
        '
        Me.ExportFormatLabel.AutoSize = True
        Me.ExportFormatLabel.Location = New System.Drawing.Point(6, 54)
        Me.ExportFormatLabel.Name = "lblExportFormat"
        Me.ExportFormatLabel.Size = New System.Drawing.Size(69, 13)
        Me.ExportFormatLabel.TabIndex = 1
        Me.ExportFormatLabel.Text = "Export format"
        '
        'ExportPathLabel
        '
        Me.ExportPathLabel.AutoSize = True
        Me.ExportPathLabel.Location = New System.Drawing.Point(6, 18)
        Me.ExportPathLabel.Name = "lblExportPath"
        Me.ExportPathLabel.Size = New System.Drawing.Size(61, 13)
        Me.ExportPathLabel.TabIndex = 0
        Me.ExportPathLabel.Text = "Export path"
        '
        'ExportResultsRadio
        '
        Me.ExportResultsRadio.AutoSize = True
        Me.ExportResultsRadio.Location = New System.Drawing.Point(63, 66)
        Me.ExportResultsRadio.Name = "optExportresults"
        Me.ExportResultsRadio.Size = New System.Drawing.Size(138, 17)
        Me.ExportResultsRadio.TabIndex = 16
        Me.ExportResultsRadio.TabStop = True
        Me.ExportResultsRadio.Text = "&Export compared results"
        Me.ExportResultsRadio.UseVisualStyleBackColor = True
        '
        'ShowResultsRadio
        '
        Me.ShowResultsRadio.AutoSize = True
        Me.ShowResultsRadio.Checked = True
        Me.ShowResultsRadio.Location = New System.Drawing.Point(63, 25)
        Me.ShowResultsRadio.Name = "optShowresults"
        Me.ShowResultsRadio.Size = New System.Drawing.Size(135, 17)
        Me.ShowResultsRadio.TabIndex = 15
        Me.ShowResultsRadio.TabStop = True
        Me.ShowResultsRadio.Text = "&Show compared results"
        Me.ShowResultsRadio.UseVisualStyleBackColor = True
        '
        'TargetPanel
        '
        Me.TargetPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.TargetPanel.Controls.Add(Me.ComparisonSplitContainer)
        Me.TargetPanel.Location = New System.Drawing.Point(3, 71)
        Me.TargetPanel.Name = "pnlCompSelByArchives"
        Me.TargetPanel.Size = New System.Drawing.Size(705, 326)
        Me.TargetPanel.TabIndex = 7
        '
        'ComparisonSplitContainer
        '
        Me.ComparisonSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ComparisonSplitContainer.Location = New System.Drawing.Point(0, 0)
        Me.ComparisonSplitContainer.Name = "spcontComparebyArchive"
        '
        'ComparisonSplitContainer.Panel1
        '
        Me.ComparisonSplitContainer.Panel1.Controls.Add(Me.TargetTreeView)
        '
        'ComparisonSplitContainer.Panel2
        '
        Me.ComparisonSplitContainer.Panel2.Controls.Add(Me.OuterSplitContainer)
        Me.ComparisonSplitContainer.Panel2.Controls.Add(Me.ToolStripShowCompReports)
        Me.ComparisonSplitContainer.Size = New System.Drawing.Size(705, 326)
        Me.ComparisonSplitContainer.SplitterDistance = 187
        Me.ComparisonSplitContainer.TabIndex = 0
        '
        'TargetTreeView
        '
        Me.TargetTreeView.BackColor = System.Drawing.SystemColors.Window
        Me.TargetTreeView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TargetTreeView.FullRowSelect = True
        Me.TargetTreeView.HideSelection = False
        Me.TargetTreeView.ImageKey = "subnode"
        Me.TargetTreeView.ImageList = Me.TreeImageList
        Me.TargetTreeView.Indent = 21
        Me.TargetTreeView.ItemHeight = 19
        Me.TargetTreeView.Location = New System.Drawing.Point(0, 0)
        Me.TargetTreeView.Name = "trvArchiveNameCompSelByArchives"
        Me.TargetTreeView.SelectedImageKey = "subnode"
        Me.TargetTreeView.Size = New System.Drawing.Size(187, 326)
        Me.TargetTreeView.TabIndex = 12
        '
        'OuterSplitContainer
        '
        Me.OuterSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OuterSplitContainer.Location = New System.Drawing.Point(0, 0)
        Me.OuterSplitContainer.Name = "spcontComparebyArchiveSeleItems"
        '
        'OuterSplitContainer.Panel1
        '
        Me.OuterSplitContainer.Panel1.Controls.Add(Me.SelectAllComparedCheckBox)
        Me.OuterSplitContainer.Panel1.Controls.Add(Me.ExcludedListView)
        Me.OuterSplitContainer.Panel1.Controls.Add(Me.NavigationToolStrip)
        '
        'OuterSplitContainer.Panel2
        '
        Me.OuterSplitContainer.Panel2.Controls.Add(Me.ResultTreeView)
        Me.OuterSplitContainer.Panel2.Controls.Add(Me.FooterToolStrip)
        Me.OuterSplitContainer.Size = New System.Drawing.Size(490, 326)
        Me.OuterSplitContainer.SplitterDistance = 210
        Me.OuterSplitContainer.TabIndex = 2
        '
        'SelectAllComparedCheckBox
        '
        Me.SelectAllComparedCheckBox.AutoSize = True
        Me.SelectAllComparedCheckBox.Location = New System.Drawing.Point(3, 306)
        Me.SelectAllComparedCheckBox.Name = "ChkSelallCompSelByArchives"
        Me.SelectAllComparedCheckBox.Size = New System.Drawing.Size(69, 17)
        Me.SelectAllComparedCheckBox.TabIndex = 14
        Me.SelectAllComparedCheckBox.Text = "Select all"
        Me.SelectAllComparedCheckBox.UseVisualStyleBackColor = True
        '
        'ExcludedListView
        '
        Me.ExcludedListView.CheckBoxes = True
        Me.ExcludedListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.SizeColumnHeader})
        Me.ExcludedListView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ExcludedListView.FullRowSelect = True
        Me.ExcludedListView.HideSelection = False
        Me.ExcludedListView.Location = New System.Drawing.Point(0, 0)
        Me.ExcludedListView.Name = "lstvArchiveNameCompSelByArchives"
        Me.ExcludedListView.Size = New System.Drawing.Size(210, 301)
        Me.ExcludedListView.TabIndex = 13
        Me.ExcludedListView.UseCompatibleStateImageBehavior = False
        Me.ExcludedListView.View = System.Windows.Forms.View.Details
        '
        'SizeColumnHeader
        '
        Me.SizeColumnHeader.Text = "Archives by date"
        Me.SizeColumnHeader.Width = 363
        '
        'NavigationToolStrip
        '
        Me.NavigationToolStrip.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.NavigationToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.NavigationToolStrip.Location = New System.Drawing.Point(0, 301)
        Me.NavigationToolStrip.Name = "ToolStrip3"
        Me.NavigationToolStrip.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.NavigationToolStrip.Size = New System.Drawing.Size(210, 25)
        Me.NavigationToolStrip.TabIndex = 5
        Me.NavigationToolStrip.Text = "ToolStrip3"
        '
        'ResultTreeView
        '
        Me.ResultTreeView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ResultTreeView.FullRowSelect = True
        Me.ResultTreeView.HideSelection = False
        Me.ResultTreeView.Location = New System.Drawing.Point(0, 25)
        Me.ResultTreeView.Name = "trvReportListCompSelByArchives"
        Me.ResultTreeView.Size = New System.Drawing.Size(276, 301)
        Me.ResultTreeView.TabIndex = 15
        '
        'FooterToolStrip
        '
        Me.FooterToolStrip.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.FooterToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.FooterToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.HelpToolStripButton, Me.ExitToolStripButton})
        Me.FooterToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.FooterToolStrip.Name = "ToolStrip2"
        Me.FooterToolStrip.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.FooterToolStrip.Size = New System.Drawing.Size(276, 25)
        Me.FooterToolStrip.TabIndex = 0
        Me.FooterToolStrip.Text = "ToolStrip2"
        '
        'HelpToolStripButton
        '
        Me.HelpToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.HelpToolStripButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.HelpToolStripButton.Image = CType(resources.GetObject("ToolStripButton1.Image"), System.Drawing.Image)
        Me.HelpToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.HelpToolStripButton.Name = "ToolStripButton1"
        Me.HelpToolStripButton.Size = New System.Drawing.Size(90, 22)
        Me.HelpToolStripButton.Text = "List of reports"
        '
        'ExitToolStripButton
        '
        Me.ExitToolStripButton.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ExitToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ExitToolStripButton.Image = CType(resources.GetObject("ToolStripButton2.Image"), System.Drawing.Image)
        Me.ExitToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ExitToolStripButton.Name = "ToolStripButton2"
        Me.ExitToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.ExitToolStripButton.Text = "ToolStripButton2"
        '
        'ToolStripShowCompReports
        '
        Me.ToolStripShowCompReports.Dock = System.Windows.Forms.DockStyle.Right
        Me.ToolStripShowCompReports.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStripShowCompReports.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FirstSeparator, Me.StepButton, Me.SecondSeparator})
        Me.ToolStripShowCompReports.Location = New System.Drawing.Point(490, 0)
        Me.ToolStripShowCompReports.Name = "ToolStripShowCompReports"
        Me.ToolStripShowCompReports.Size = New System.Drawing.Size(24, 326)
        Me.ToolStripShowCompReports.TabIndex = 1
        Me.ToolStripShowCompReports.Text = "ToolStrip1"
        '
        'FirstSeparator
        '
        Me.FirstSeparator.Name = "ToolStripSeparator4"
        Me.FirstSeparator.Size = New System.Drawing.Size(21, 6)
        '
        'StepButton
        '
        Me.StepButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.StepButton.Image = CType(resources.GetObject("ToolStripButton3.Image"), System.Drawing.Image)
        Me.StepButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.StepButton.Name = "ToolStripButton3"
        Me.StepButton.Size = New System.Drawing.Size(21, 78)
        Me.StepButton.Text = "Show Reports"
        Me.StepButton.TextDirection = System.Windows.Forms.ToolStripTextDirection.Vertical90
        '
        'SecondSeparator
        '
        Me.SecondSeparator.Name = "ToolStripSeparator3"
        Me.SecondSeparator.Size = New System.Drawing.Size(21, 6)
        '
        'SummaryPanel
        '
        Me.SummaryPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.SummaryPanel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.SummaryPanel.Controls.Add(Me.DetailsTextBox)
        Me.SummaryPanel.Location = New System.Drawing.Point(1, 70)
        Me.SummaryPanel.Name = "SummaryPanel"
        Me.SummaryPanel.Size = New System.Drawing.Size(711, 327)
        Me.SummaryPanel.TabIndex = 8
        '
        'DetailsTextBox
        '
        Me.DetailsTextBox.AutoWordSelection = True
        Me.DetailsTextBox.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.DetailsTextBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DetailsTextBox.Location = New System.Drawing.Point(0, 0)
        Me.DetailsTextBox.Name = "SummaryRichTextBox"
        Me.DetailsTextBox.Size = New System.Drawing.Size(707, 323)
        Me.DetailsTextBox.TabIndex = 0
        Me.DetailsTextBox.Text = resources.GetString("SummaryRichTextBox.Text")
        '
        'ButtonPanel
        '
        Me.ButtonPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.ButtonPanel.Controls.Add(Me.DetailsSplitContainer)
        Me.ButtonPanel.Location = New System.Drawing.Point(1, 70)
        Me.ButtonPanel.Name = "PnlRepSelByReports"
        Me.ButtonPanel.Size = New System.Drawing.Size(711, 327)
        Me.ButtonPanel.TabIndex = 15
        '
        'DetailsSplitContainer
        '
        Me.DetailsSplitContainer.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.DetailsSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DetailsSplitContainer.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.DetailsSplitContainer.Location = New System.Drawing.Point(0, 0)
        Me.DetailsSplitContainer.Name = "SpCon4RepSeleByReports"
        Me.DetailsSplitContainer.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'DetailsSplitContainer.Panel1
        '
        Me.DetailsSplitContainer.Panel1.Controls.Add(Me.ArchiveLabel)
        Me.DetailsSplitContainer.Panel1.Controls.Add(Me.ArchiveComboBox)
        '
        'DetailsSplitContainer.Panel2
        '
        Me.DetailsSplitContainer.Panel2.Controls.Add(Me.ArchiveTreeView)
        Me.DetailsSplitContainer.Size = New System.Drawing.Size(711, 327)
        Me.DetailsSplitContainer.SplitterDistance = 28
        Me.DetailsSplitContainer.TabIndex = 2
        Me.DetailsSplitContainer.TabStop = False
        '
        'ArchiveLabel
        '
        Me.ArchiveLabel.AutoSize = True
        Me.ArchiveLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ArchiveLabel.Location = New System.Drawing.Point(115, 5)
        Me.ArchiveLabel.Name = "Label5"
        Me.ArchiveLabel.Size = New System.Drawing.Size(111, 13)
        Me.ArchiveLabel.TabIndex = 0
        Me.ArchiveLabel.Text = "Select a category:"
        '
        'ArchiveComboBox
        '
        Me.ArchiveComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ArchiveComboBox.FormattingEnabled = True
        Me.ArchiveComboBox.Items.AddRange(New Object() {"Domain reports", "Server reports", "Builtin-reports"})
        Me.ArchiveComboBox.Location = New System.Drawing.Point(232, 2)
        Me.ArchiveComboBox.Name = "CboRepSelByreports"
        Me.ArchiveComboBox.Size = New System.Drawing.Size(155, 21)
        Me.ArchiveComboBox.TabIndex = 1
        '
        'ArchiveTreeView
        '
        Me.ArchiveTreeView.CheckBoxes = True
        Me.ArchiveTreeView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ArchiveTreeView.Location = New System.Drawing.Point(0, 0)
        Me.ArchiveTreeView.Name = "trvRepSelByreports"
        Me.ArchiveTreeView.Size = New System.Drawing.Size(707, 291)
        Me.ArchiveTreeView.TabIndex = 0
        '
        'ArchiveTreePanel
        '
        Me.ArchiveTreePanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.ArchiveTreePanel.Controls.Add(Me.ArchiveSplitContainer)
        Me.ArchiveTreePanel.Location = New System.Drawing.Point(1, 70)
        Me.ArchiveTreePanel.Name = "PnlServerSelByreports"
        Me.ArchiveTreePanel.Size = New System.Drawing.Size(711, 327)
        Me.ArchiveTreePanel.TabIndex = 16
        '
        'ArchiveSplitContainer
        '
        Me.ArchiveSplitContainer.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ArchiveSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ArchiveSplitContainer.Location = New System.Drawing.Point(0, 0)
        Me.ArchiveSplitContainer.Name = "SpCon5ServerSelByreports"
        Me.ArchiveSplitContainer.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'ArchiveSplitContainer.Panel1
        '
        Me.ArchiveSplitContainer.Panel1.Controls.Add(Me.FooterPanel)
        '
        'ArchiveSplitContainer.Panel2
        '
        Me.ArchiveSplitContainer.Panel2.Controls.Add(Me.ArchiveDetailsTreeView)
        Me.ArchiveSplitContainer.Panel2.Controls.Add(Me.MainToolStrip)
        Me.ArchiveSplitContainer.Size = New System.Drawing.Size(711, 327)
        Me.ArchiveSplitContainer.SplitterDistance = 191
        Me.ArchiveSplitContainer.TabIndex = 5
        '
        'FooterPanel
        '
        Me.FooterPanel.Controls.Add(Me.DifferencesGrid)
        Me.FooterPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FooterPanel.Location = New System.Drawing.Point(0, 0)
        Me.FooterPanel.Name = "Panel2"
        Me.FooterPanel.Size = New System.Drawing.Size(707, 187)
        Me.FooterPanel.TabIndex = 2
        '
        'DifferencesGrid
        '
        Me.DifferencesGrid.AllowUserToAddRows = False
        Me.DifferencesGrid.AllowUserToDeleteRows = False
        Me.DifferencesGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DifferencesGrid.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.DifferencesGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DifferencesGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DifferenceTextColumn})
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DifferencesGrid.DefaultCellStyle = DataGridViewCellStyle1
        Me.DifferencesGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DifferencesGrid.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DifferencesGrid.Location = New System.Drawing.Point(0, 0)
        Me.DifferencesGrid.MinimumSize = New System.Drawing.Size(100, 0)
        Me.DifferencesGrid.MultiSelect = False
        Me.DifferencesGrid.Name = "dgServerSelByreports"
        Me.DifferencesGrid.ReadOnly = True
        Me.DifferencesGrid.RowHeadersVisible = False
        Me.DifferencesGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.DifferencesGrid.Size = New System.Drawing.Size(707, 187)
        Me.DifferencesGrid.TabIndex = 0
        '
        'DifferenceTextColumn
        '
        Me.DifferenceTextColumn.HeaderText = "Report Name"
        Me.DifferenceTextColumn.Name = "ReportName"
        Me.DifferenceTextColumn.ReadOnly = True
        '
        'ArchiveDetailsTreeView
        '
        Me.ArchiveDetailsTreeView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ArchiveDetailsTreeView.Location = New System.Drawing.Point(0, 25)
        Me.ArchiveDetailsTreeView.Name = "trvSerSettingsByreports"
        Me.ArchiveDetailsTreeView.Size = New System.Drawing.Size(707, 103)
        Me.ArchiveDetailsTreeView.TabIndex = 2
        '
        'MainToolStrip
        '
        Me.MainToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.MainToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CollapseToolStripButton})
        Me.MainToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.MainToolStrip.Name = "ToolStrip4"
        Me.MainToolStrip.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.MainToolStrip.Size = New System.Drawing.Size(707, 25)
        Me.MainToolStrip.TabIndex = 1
        Me.MainToolStrip.Text = "ToolStrip4"
        '
        'CollapseToolStripButton
        '
        Me.CollapseToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CollapseToolStripButton.Image = CType(resources.GetObject("CloseToolStripButton.Image"), System.Drawing.Image)
        Me.CollapseToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CollapseToolStripButton.Name = "CloseToolStripButton"
        Me.CollapseToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.CollapseToolStripButton.Text = "ToolStripButton1"
        '
        'GridPanel
        '
        Me.GridPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.GridPanel.Controls.Add(Me.GridSplitContainer)
        Me.GridPanel.Location = New System.Drawing.Point(0, 70)
        Me.GridPanel.Name = "pnlRefServerTimeSelByreports"
        Me.GridPanel.Size = New System.Drawing.Size(711, 327)
        Me.GridPanel.TabIndex = 17
        '
        'GridSplitContainer
        '
        Me.GridSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridSplitContainer.Location = New System.Drawing.Point(0, 0)
        Me.GridSplitContainer.Name = "spconRefServerTimeSelByreports"
        Me.GridSplitContainer.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'GridSplitContainer.Panel1
        '
        Me.GridSplitContainer.Panel1.Controls.Add(Me.LeftTreeView)
        '
        'GridSplitContainer.Panel2
        '
        Me.GridSplitContainer.Panel2.Controls.Add(Me.RemoveReferenceTimeButton)
        Me.GridSplitContainer.Panel2.Controls.Add(Me.AddReferenceTimeButton)
        Me.GridSplitContainer.Size = New System.Drawing.Size(711, 327)
        Me.GridSplitContainer.SplitterDistance = 284
        Me.GridSplitContainer.TabIndex = 0
        '
        'LeftTreeView
        '
        Me.LeftTreeView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LeftTreeView.FullRowSelect = True
        Me.LeftTreeView.HideSelection = False
        Me.LeftTreeView.Location = New System.Drawing.Point(0, 0)
        Me.LeftTreeView.Name = "trvRefServerTimeSelByreports"
        Me.LeftTreeView.Size = New System.Drawing.Size(711, 284)
        Me.LeftTreeView.TabIndex = 0
        '
        'RemoveReferenceTimeButton
        '
        Me.RemoveReferenceTimeButton.Location = New System.Drawing.Point(546, 2)
        Me.RemoveReferenceTimeButton.Name = "cmdRemoveRefServerTimeByreports"
        Me.RemoveReferenceTimeButton.Size = New System.Drawing.Size(85, 23)
        Me.RemoveReferenceTimeButton.TabIndex = 1
        Me.RemoveReferenceTimeButton.Text = "&Remove"
        Me.RemoveReferenceTimeButton.UseVisualStyleBackColor = True
        '
        'AddReferenceTimeButton
        '
        Me.AddReferenceTimeButton.Location = New System.Drawing.Point(392, 3)
        Me.AddReferenceTimeButton.Name = "cmdAddRefServerTimeByreports"
        Me.AddReferenceTimeButton.Size = New System.Drawing.Size(142, 23)
        Me.AddReferenceTimeButton.TabIndex = 0
        Me.AddReferenceTimeButton.Text = "&Select archive time period"
        Me.AddReferenceTimeButton.UseVisualStyleBackColor = True
        '
        'ToolbarPanel
        '
        Me.ToolbarPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.ToolbarPanel.Controls.Add(Me.ListSplitContainer)
        Me.ToolbarPanel.Location = New System.Drawing.Point(0, 71)
        Me.ToolbarPanel.Name = "pnlCompTimeSelection"
        Me.ToolbarPanel.Size = New System.Drawing.Size(711, 326)
        Me.ToolbarPanel.TabIndex = 18
        '
        'ListSplitContainer
        '
        Me.ListSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListSplitContainer.Location = New System.Drawing.Point(0, 0)
        Me.ListSplitContainer.Name = "spconCompTimeSelectByreports"
        Me.ListSplitContainer.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'ListSplitContainer.Panel1
        '
        Me.ListSplitContainer.Panel1.Controls.Add(Me.RightTreeView)
        '
        'ListSplitContainer.Panel2
        '
        Me.ListSplitContainer.Panel2.Controls.Add(Me.AddComparedTimeButton)
        Me.ListSplitContainer.Panel2.Controls.Add(Me.RemoveComparedTimeButton)
        Me.ListSplitContainer.Size = New System.Drawing.Size(711, 326)
        Me.ListSplitContainer.SplitterDistance = 292
        Me.ListSplitContainer.TabIndex = 2
        '
        'RightTreeView
        '
        Me.RightTreeView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RightTreeView.Location = New System.Drawing.Point(0, 0)
        Me.RightTreeView.Name = "trvCompTimeSelection"
        Me.RightTreeView.Size = New System.Drawing.Size(711, 292)
        Me.RightTreeView.TabIndex = 0
        '
        'AddComparedTimeButton
        '
        Me.AddComparedTimeButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AddComparedTimeButton.Location = New System.Drawing.Point(489, 7)
        Me.AddComparedTimeButton.Name = "cmdAddComparedTimeByreports"
        Me.AddComparedTimeButton.Size = New System.Drawing.Size(130, 23)
        Me.AddComparedTimeButton.TabIndex = 0
        Me.AddComparedTimeButton.Text = "&Select time period(s)"
        Me.AddComparedTimeButton.UseVisualStyleBackColor = True
        '
        'RemoveComparedTimeButton
        '
        Me.RemoveComparedTimeButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RemoveComparedTimeButton.Location = New System.Drawing.Point(629, 7)
        Me.RemoveComparedTimeButton.Name = "cmdRemove"
        Me.RemoveComparedTimeButton.Size = New System.Drawing.Size(75, 23)
        Me.RemoveComparedTimeButton.TabIndex = 1
        Me.RemoveComparedTimeButton.Text = "&Remove"
        Me.RemoveComparedTimeButton.UseVisualStyleBackColor = True
        '
        'ComparedArchiveGroup
        '
        Me.ComparedArchiveGroup.Controls.Add(Me.BackButton)
        Me.ComparedArchiveGroup.Controls.Add(Me.NextButton)
        Me.ComparedArchiveGroup.Controls.Add(Me.FinishButton)
        Me.ComparedArchiveGroup.Controls.Add(Me.CancelButton)
        Me.ComparedArchiveGroup.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ComparedArchiveGroup.Location = New System.Drawing.Point(0, 394)
        Me.ComparedArchiveGroup.Name = "GroupBox1"
        Me.ComparedArchiveGroup.Size = New System.Drawing.Size(710, 36)
        Me.ComparedArchiveGroup.TabIndex = 19
        Me.ComparedArchiveGroup.TabStop = False
        '
        'GroupBox2
        '
        Me.GroupBox2.Location = New System.Drawing.Point(2, 61)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(706, 5)
        Me.GroupBox2.TabIndex = 20
        Me.GroupBox2.TabStop = False
        '
        'frmArchiveComparisonwizard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(710, 430)
        Me.Controls.Add(Me.ArchiveTreePanel)
        Me.Controls.Add(Me.OptionsPanel)
        Me.Controls.Add(Me.SourceTreePanel)
        Me.Controls.Add(Me.TargetPanel)
        Me.Controls.Add(Me.WizardPagePanel)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.ToolbarPanel)
        Me.Controls.Add(Me.ComparedArchiveGroup)
        Me.Controls.Add(Me.SummaryPanel)
        Me.Controls.Add(Me.ButtonPanel)
        Me.Controls.Add(Me.TopPanel)
        Me.Controls.Add(Me.GridPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmArchiveComparisonwizard"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Archive Comparison Wizard"
        Me.TopPanel.ResumeLayout(False)
        Me.TopPanel.PerformLayout()
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.WizardPagePanel.ResumeLayout(False)
        Me.WizardPagePanel.PerformLayout()
        Me.OptionsPanel.ResumeLayout(False)
        Me.MainSplitContainer.Panel1.ResumeLayout(False)
        Me.MainSplitContainer.Panel2.ResumeLayout(False)
        Me.MainSplitContainer.ResumeLayout(False)
        Me.RightSplitContainer.Panel1.ResumeLayout(False)
        Me.RightSplitContainer.Panel2.ResumeLayout(False)
        Me.RightSplitContainer.Panel2.PerformLayout()
        Me.RightSplitContainer.ResumeLayout(False)
        Me.SecondaryToolStrip.ResumeLayout(False)
        Me.SecondaryToolStrip.PerformLayout()
        Me.StatusToolStrip.ResumeLayout(False)
        Me.StatusToolStrip.PerformLayout()
        Me.SourceTreePanel.ResumeLayout(False)
        Me.SourceTreePanel.PerformLayout()
        Me.OptionsGroupBox.ResumeLayout(False)
        Me.OptionsGroupBox.PerformLayout()
        Me.TargetPanel.ResumeLayout(False)
        Me.ComparisonSplitContainer.Panel1.ResumeLayout(False)
        Me.ComparisonSplitContainer.Panel2.ResumeLayout(False)
        Me.ComparisonSplitContainer.Panel2.PerformLayout()
        Me.ComparisonSplitContainer.ResumeLayout(False)
        Me.OuterSplitContainer.Panel1.ResumeLayout(False)
        Me.OuterSplitContainer.Panel1.PerformLayout()
        Me.OuterSplitContainer.Panel2.ResumeLayout(False)
        Me.OuterSplitContainer.Panel2.PerformLayout()
        Me.OuterSplitContainer.ResumeLayout(False)
        Me.FooterToolStrip.ResumeLayout(False)
        Me.FooterToolStrip.PerformLayout()
        Me.ToolStripShowCompReports.ResumeLayout(False)
        Me.ToolStripShowCompReports.PerformLayout()
        Me.SummaryPanel.ResumeLayout(False)
        Me.ButtonPanel.ResumeLayout(False)
        Me.DetailsSplitContainer.Panel1.ResumeLayout(False)
        Me.DetailsSplitContainer.Panel1.PerformLayout()
        Me.DetailsSplitContainer.Panel2.ResumeLayout(False)
        Me.DetailsSplitContainer.ResumeLayout(False)
        Me.ArchiveTreePanel.ResumeLayout(False)
        Me.ArchiveSplitContainer.Panel1.ResumeLayout(False)
        Me.ArchiveSplitContainer.Panel2.ResumeLayout(False)
        Me.ArchiveSplitContainer.Panel2.PerformLayout()
        Me.ArchiveSplitContainer.ResumeLayout(False)
        Me.FooterPanel.ResumeLayout(False)
        CType(Me.DifferencesGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainToolStrip.ResumeLayout(False)
        Me.MainToolStrip.PerformLayout()
        Me.GridPanel.ResumeLayout(False)
        Me.GridSplitContainer.Panel1.ResumeLayout(False)
        Me.GridSplitContainer.Panel2.ResumeLayout(False)
        Me.GridSplitContainer.ResumeLayout(False)
        Me.ToolbarPanel.ResumeLayout(False)
        Me.ListSplitContainer.Panel1.ResumeLayout(False)
        Me.ListSplitContainer.Panel2.ResumeLayout(False)
        Me.ListSplitContainer.ResumeLayout(False)
        Me.ComparedArchiveGroup.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
