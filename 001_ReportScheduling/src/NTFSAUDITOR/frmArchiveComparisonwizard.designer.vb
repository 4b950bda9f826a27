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
        Me.lblStepDescription = New System.Windows.Forms.Label()
        Me.lblStep = New System.Windows.Forms.Label()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.cmdFinish = New System.Windows.Forms.Button()
        Me.cmdNext = New System.Windows.Forms.Button()
        Me.cmdBack = New System.Windows.Forms.Button()
        Me.WizardPagePanel = New System.Windows.Forms.Panel()
        Me.ByReportDescriptionLabel = New System.Windows.Forms.Label()
        Me.ByDateDescriptionLabel = New System.Windows.Forms.Label()
        Me.ByReportCaptionLabel = New System.Windows.Forms.Label()
        Me.ByDateCaptionLabel = New System.Windows.Forms.Label()
        Me.optByreport = New System.Windows.Forms.RadioButton()
        Me.optByDate = New System.Windows.Forms.RadioButton()
        Me.pnlRefSelByArchives = New System.Windows.Forms.Panel()
        Me.MainSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.trvRefNameSelByArchives = New System.Windows.Forms.TreeView()
        Me.TreeImageList = New System.Windows.Forms.ImageList(Me._components)
        Me.RightSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.lstRefArchiveNameSelectionByArchives = New System.Windows.Forms.ListView()
        Me.NameColumnHeader = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.trvReportlistRefSeleByArchives = New System.Windows.Forms.TreeView()
        Me.SecondaryToolStrip = New System.Windows.Forms.ToolStrip()
        Me.ReportsTitleLabel = New System.Windows.Forms.ToolStripLabel()
        Me.TlbutHide = New System.Windows.Forms.ToolStripButton()
        Me.toolstripShowReport = New System.Windows.Forms.ToolStrip()
        Me.FirstToolStripSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.toolstripShow = New System.Windows.Forms.ToolStripButton()
        Me.SecondToolStripSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.pnlExportSettings = New System.Windows.Forms.Panel()
        Me.OptionsGroupBox = New System.Windows.Forms.GroupBox()
        Me.cmdExportBrowse = New System.Windows.Forms.Button()
        Me.txtExportpath = New System.Windows.Forms.TextBox()
        Me.lblformat = New System.Windows.Forms.Label()
        Me.lblExportFormat = New System.Windows.Forms.Label()
        Me.lblExportPath = New System.Windows.Forms.Label()
        Me.optExportresults = New System.Windows.Forms.RadioButton()
        Me.optShowresults = New System.Windows.Forms.RadioButton()
        Me.TargetPanel = New System.Windows.Forms.Panel()
        Me.ComparisonSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.trvArchiveNameCompSelByArchives = New System.Windows.Forms.TreeView()
        Me.OuterSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.ChkSelallCompSelByArchives = New System.Windows.Forms.CheckBox()
        Me.lstvArchiveNameCompSelByArchives = New System.Windows.Forms.ListView()
        Me.ArchivesByDateColumnHeader = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.NavigationToolStrip = New System.Windows.Forms.ToolStrip()
        Me.trvReportListCompSelByArchives = New System.Windows.Forms.TreeView()
        Me.CompReportsToolStrip = New System.Windows.Forms.ToolStrip()
        Me.CompReportsTitleButton = New System.Windows.Forms.ToolStripButton()
        Me.HideCompReportsButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripShowCompReports = New System.Windows.Forms.ToolStrip()
        Me.FirstSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.ShowCompReportsButton = New System.Windows.Forms.ToolStripButton()
        Me.SecondSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.SummaryPanel = New System.Windows.Forms.Panel()
        Me.SummaryRichTextBox = New System.Windows.Forms.RichTextBox()
        Me.PnlRepSelByReports = New System.Windows.Forms.Panel()
        Me.DetailsSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.CategoryLabel = New System.Windows.Forms.Label()
        Me.CboRepSelByreports = New System.Windows.Forms.ComboBox()
        Me.trvRepSelByreports = New System.Windows.Forms.TreeView()
        Me.PnlServerSelByreports = New System.Windows.Forms.Panel()
        Me.ArchiveSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.ServerGridPanel = New System.Windows.Forms.Panel()
        Me.dgServerSelByreports = New System.Windows.Forms.DataGridView()
        Me.ReportNameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.trvSerSettingsByreports = New System.Windows.Forms.TreeView()
        Me.MainToolStrip = New System.Windows.Forms.ToolStrip()
        Me.CloseToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.pnlRefServerTimeSelByreports = New System.Windows.Forms.Panel()
        Me.GridSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.trvRefServerTimeSelByreports = New System.Windows.Forms.TreeView()
        Me.cmdRemoveRefServerTimeByreports = New System.Windows.Forms.Button()
        Me.cmdAddRefServerTimeByreports = New System.Windows.Forms.Button()
        Me.pnlCompTimeSelection = New System.Windows.Forms.Panel()
        Me.ListSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.trvCompTimeSelection = New System.Windows.Forms.TreeView()
        Me.cmdAddComparedTimeByreports = New System.Windows.Forms.Button()
        Me.cmdRemove = New System.Windows.Forms.Button()
        Me.WizardButtonsGroup = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.TopPanel.SuspendLayout()
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.WizardPagePanel.SuspendLayout()
        Me.pnlRefSelByArchives.SuspendLayout()
        Me.MainSplitContainer.Panel1.SuspendLayout()
        Me.MainSplitContainer.Panel2.SuspendLayout()
        Me.MainSplitContainer.SuspendLayout()
        Me.RightSplitContainer.Panel1.SuspendLayout()
        Me.RightSplitContainer.Panel2.SuspendLayout()
        Me.RightSplitContainer.SuspendLayout()
        Me.SecondaryToolStrip.SuspendLayout()
        Me.toolstripShowReport.SuspendLayout()
        Me.pnlExportSettings.SuspendLayout()
        Me.OptionsGroupBox.SuspendLayout()
        Me.TargetPanel.SuspendLayout()
        Me.ComparisonSplitContainer.Panel1.SuspendLayout()
        Me.ComparisonSplitContainer.Panel2.SuspendLayout()
        Me.ComparisonSplitContainer.SuspendLayout()
        Me.OuterSplitContainer.Panel1.SuspendLayout()
        Me.OuterSplitContainer.Panel2.SuspendLayout()
        Me.OuterSplitContainer.SuspendLayout()
        Me.CompReportsToolStrip.SuspendLayout()
        Me.ToolStripShowCompReports.SuspendLayout()
        Me.SummaryPanel.SuspendLayout()
        Me.PnlRepSelByReports.SuspendLayout()
        Me.DetailsSplitContainer.Panel1.SuspendLayout()
        Me.DetailsSplitContainer.Panel2.SuspendLayout()
        Me.DetailsSplitContainer.SuspendLayout()
        Me.PnlServerSelByreports.SuspendLayout()
        Me.ArchiveSplitContainer.Panel1.SuspendLayout()
        Me.ArchiveSplitContainer.Panel2.SuspendLayout()
        Me.ArchiveSplitContainer.SuspendLayout()
        Me.ServerGridPanel.SuspendLayout()
        CType(Me.dgServerSelByreports, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainToolStrip.SuspendLayout()
        Me.pnlRefServerTimeSelByreports.SuspendLayout()
        Me.GridSplitContainer.Panel1.SuspendLayout()
        Me.GridSplitContainer.Panel2.SuspendLayout()
        Me.GridSplitContainer.SuspendLayout()
        Me.pnlCompTimeSelection.SuspendLayout()
        Me.ListSplitContainer.Panel1.SuspendLayout()
        Me.ListSplitContainer.Panel2.SuspendLayout()
        Me.ListSplitContainer.SuspendLayout()
        Me.WizardButtonsGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'TopPanel
        '
        Me.TopPanel.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.TopPanel.Controls.Add(Me.LogoPictureBox)
        Me.TopPanel.Controls.Add(Me.lblStepDescription)
        Me.TopPanel.Controls.Add(Me.lblStep)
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
        'lblStepDescription
        '
        Me.lblStepDescription.Location = New System.Drawing.Point(12, 38)
        Me.lblStepDescription.Name = "lblStepDescription"
        Me.lblStepDescription.Size = New System.Drawing.Size(555, 20)
        Me.lblStepDescription.TabIndex = 2
        Me.lblStepDescription.Text = "This is a sample"
        '
        'lblStep
        '
        Me.lblStep.BackColor = System.Drawing.Color.White
        Me.lblStep.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStep.Location = New System.Drawing.Point(12, 9)
        Me.lblStep.Name = "lblStep"
        Me.lblStep.Size = New System.Drawing.Size(522, 21)
        Me.lblStep.TabIndex = 1
        Me.lblStep.Text = "Step"
        '
        'cmdClose
        '
        Me.cmdClose.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClose.Location = New System.Drawing.Point(631, 9)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(73, 25)
        Me.cmdClose.TabIndex = 8
        Me.cmdClose.Text = "&Cancel"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'cmdFinish
        '
        Me.cmdFinish.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdFinish.Location = New System.Drawing.Point(552, 9)
        Me.cmdFinish.Name = "cmdFinish"
        Me.cmdFinish.Size = New System.Drawing.Size(73, 25)
        Me.cmdFinish.TabIndex = 7
        Me.cmdFinish.Text = "&Finish"
        Me.cmdFinish.UseVisualStyleBackColor = True
        '
        'cmdNext
        '
        Me.cmdNext.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdNext.Location = New System.Drawing.Point(473, 9)
        Me.cmdNext.Name = "cmdNext"
        Me.cmdNext.Size = New System.Drawing.Size(73, 25)
        Me.cmdNext.TabIndex = 6
        Me.cmdNext.Text = "&Next >>"
        Me.cmdNext.UseVisualStyleBackColor = True
        '
        'cmdBack
        '
        Me.cmdBack.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdBack.Location = New System.Drawing.Point(392, 9)
        Me.cmdBack.Name = "cmdBack"
        Me.cmdBack.Size = New System.Drawing.Size(65, 25)
        Me.cmdBack.TabIndex = 5
        Me.cmdBack.Text = "<< &Back"
        Me.cmdBack.UseVisualStyleBackColor = True
        '
        'WizardPagePanel
        '
        Me.WizardPagePanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.WizardPagePanel.Controls.Add(Me.ByReportDescriptionLabel)
        Me.WizardPagePanel.Controls.Add(Me.ByDateDescriptionLabel)
        Me.WizardPagePanel.Controls.Add(Me.ByReportCaptionLabel)
        Me.WizardPagePanel.Controls.Add(Me.ByDateCaptionLabel)
        Me.WizardPagePanel.Controls.Add(Me.optByreport)
        Me.WizardPagePanel.Controls.Add(Me.optByDate)
        Me.WizardPagePanel.Location = New System.Drawing.Point(1, 71)
        Me.WizardPagePanel.Name = "pnlCategorySelection"
        Me.WizardPagePanel.Size = New System.Drawing.Size(711, 326)
        Me.WizardPagePanel.TabIndex = 0
        Me.WizardPagePanel.TabStop = True
        '
        'ByReportDescriptionLabel
        '
        Me.ByReportDescriptionLabel.Location = New System.Drawing.Point(102, 147)
        Me.ByReportDescriptionLabel.Name = "Label4"
        Me.ByReportDescriptionLabel.Size = New System.Drawing.Size(399, 38)
        Me.ByReportDescriptionLabel.TabIndex = 0
        Me.ByReportDescriptionLabel.Text = "Compares the  reports of  one Machine/Domain  against any other Machine/Domain pr" & _
            "esent in different archives."
        '
        'ByDateDescriptionLabel
        '
        Me.ByDateDescriptionLabel.Location = New System.Drawing.Point(92, 65)
        Me.ByDateDescriptionLabel.Name = "Label3"
        Me.ByDateDescriptionLabel.Size = New System.Drawing.Size(433, 34)
        Me.ByDateDescriptionLabel.TabIndex = 0
        Me.ByDateDescriptionLabel.Text = "Compares all the reports present inside reference archive with other compared arc" & _
            "hives."
        '
        'ByReportCaptionLabel
        '
        Me.ByReportCaptionLabel.Location = New System.Drawing.Point(95, 128)
        Me.ByReportCaptionLabel.Name = "Label2"
        Me.ByReportCaptionLabel.Size = New System.Drawing.Size(67, 15)
        Me.ByReportCaptionLabel.TabIndex = 0
        Me.ByReportCaptionLabel.Text = "Description:"
        '
        'ByDateCaptionLabel
        '
        Me.ByDateCaptionLabel.Location = New System.Drawing.Point(92, 45)
        Me.ByDateCaptionLabel.Name = "Label1"
        Me.ByDateCaptionLabel.Size = New System.Drawing.Size(65, 20)
        Me.ByDateCaptionLabel.TabIndex = 0
        Me.ByDateCaptionLabel.Text = "Description:"
        '
        'optByreport
        '
        Me.optByreport.AutoSize = True
        Me.optByreport.Location = New System.Drawing.Point(74, 107)
        Me.optByreport.Name = "optByreport"
        Me.optByreport.Size = New System.Drawing.Size(119, 17)
        Me.optByreport.TabIndex = 4
        Me.optByreport.TabStop = True
        Me.optByreport.Text = "Compare by  reports"
        Me.optByreport.UseVisualStyleBackColor = True
        '
        'optByDate
        '
        Me.optByDate.AutoSize = True
        Me.optByDate.Checked = True
        Me.optByDate.Location = New System.Drawing.Point(74, 25)
        Me.optByDate.Name = "optByDate"
        Me.optByDate.Size = New System.Drawing.Size(110, 17)
        Me.optByDate.TabIndex = 3
        Me.optByDate.TabStop = True
        Me.optByDate.Text = "Compare archives"
        Me.optByDate.UseVisualStyleBackColor = True
        '
        'pnlRefSelByArchives
        '
        Me.pnlRefSelByArchives.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.pnlRefSelByArchives.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.pnlRefSelByArchives.Controls.Add(Me.MainSplitContainer)
        Me.pnlRefSelByArchives.Location = New System.Drawing.Point(0, 71)
        Me.pnlRefSelByArchives.Name = "pnlRefSelByArchives"
        Me.pnlRefSelByArchives.Size = New System.Drawing.Size(709, 326)
        Me.pnlRefSelByArchives.TabIndex = 4
        '
        'MainSplitContainer
        '
        Me.MainSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainSplitContainer.Location = New System.Drawing.Point(0, 0)
        Me.MainSplitContainer.Name = "spcont2RefSelection"
        '
        'MainSplitContainer.Panel1
        '
        Me.MainSplitContainer.Panel1.Controls.Add(Me.trvRefNameSelByArchives)
        '
        'MainSplitContainer.Panel2
        '
        Me.MainSplitContainer.Panel2.Controls.Add(Me.RightSplitContainer)
        Me.MainSplitContainer.Panel2.Controls.Add(Me.toolstripShowReport)
        Me.MainSplitContainer.Size = New System.Drawing.Size(709, 326)
        Me.MainSplitContainer.SplitterDistance = 204
        Me.MainSplitContainer.TabIndex = 0
        '
        'trvRefNameSelByArchives
        '
        Me.trvRefNameSelByArchives.Dock = System.Windows.Forms.DockStyle.Fill
        Me.trvRefNameSelByArchives.FullRowSelect = True
        Me.trvRefNameSelByArchives.HideSelection = False
        Me.trvRefNameSelByArchives.ImageKey = "subnode"
        Me.trvRefNameSelByArchives.ImageList = Me.TreeImageList
        Me.trvRefNameSelByArchives.Indent = 21
        Me.trvRefNameSelByArchives.ItemHeight = 19
        Me.trvRefNameSelByArchives.Location = New System.Drawing.Point(0, 0)
        Me.trvRefNameSelByArchives.Name = "trvRefNameSelByArchives"
        Me.trvRefNameSelByArchives.SelectedImageKey = "subnode"
        Me.trvRefNameSelByArchives.Size = New System.Drawing.Size(204, 326)
        Me.trvRefNameSelByArchives.TabIndex = 9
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
        Me.RightSplitContainer.Panel1.Controls.Add(Me.lstRefArchiveNameSelectionByArchives)
        '
        'RightSplitContainer.Panel2
        '
        Me.RightSplitContainer.Panel2.Controls.Add(Me.trvReportlistRefSeleByArchives)
        Me.RightSplitContainer.Panel2.Controls.Add(Me.SecondaryToolStrip)
        Me.RightSplitContainer.Size = New System.Drawing.Size(477, 326)
        Me.RightSplitContainer.SplitterDistance = 198
        Me.RightSplitContainer.TabIndex = 6
        '
        'lstRefArchiveNameSelectionByArchives
        '
        Me.lstRefArchiveNameSelectionByArchives.CheckBoxes = True
        Me.lstRefArchiveNameSelectionByArchives.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.NameColumnHeader})
        Me.lstRefArchiveNameSelectionByArchives.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstRefArchiveNameSelectionByArchives.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstRefArchiveNameSelectionByArchives.FullRowSelect = True
        Me.lstRefArchiveNameSelectionByArchives.HideSelection = False
        Me.lstRefArchiveNameSelectionByArchives.Location = New System.Drawing.Point(0, 0)
        Me.lstRefArchiveNameSelectionByArchives.Name = "lstRefArchiveNameSelectionByArchives"
        Me.lstRefArchiveNameSelectionByArchives.Size = New System.Drawing.Size(198, 326)
        Me.lstRefArchiveNameSelectionByArchives.TabIndex = 10
        Me.lstRefArchiveNameSelectionByArchives.UseCompatibleStateImageBehavior = False
        Me.lstRefArchiveNameSelectionByArchives.View = System.Windows.Forms.View.Details
        '
        'NameColumnHeader
        '
        Me.NameColumnHeader.Text = "Exported details"
        Me.NameColumnHeader.Width = 465
        '
        'trvReportlistRefSeleByArchives
        '
        Me.trvReportlistRefSeleByArchives.Dock = System.Windows.Forms.DockStyle.Fill
        Me.trvReportlistRefSeleByArchives.Location = New System.Drawing.Point(0, 25)
        Me.trvReportlistRefSeleByArchives.Name = "trvReportlistRefSeleByArchives"
        Me.trvReportlistRefSeleByArchives.Size = New System.Drawing.Size(275, 301)
        Me.trvReportlistRefSeleByArchives.TabIndex = 11
        '
        'SecondaryToolStrip
        '
        Me.SecondaryToolStrip.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.SecondaryToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.SecondaryToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ReportsTitleLabel, Me.TlbutHide})
        Me.SecondaryToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.SecondaryToolStrip.Name = "ToolStripReports"
        Me.SecondaryToolStrip.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.SecondaryToolStrip.Size = New System.Drawing.Size(275, 25)
        Me.SecondaryToolStrip.TabIndex = 1
        Me.SecondaryToolStrip.Text = "ToolStrip1"
        '
        'ReportsTitleLabel
        '
        Me.ReportsTitleLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.ReportsTitleLabel.Name = "ToolStripLabel1"
        Me.ReportsTitleLabel.Size = New System.Drawing.Size(89, 22)
        Me.ReportsTitleLabel.Text = "List of reports "
        '
        'TlbutHide
        '
        Me.TlbutHide.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.TlbutHide.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TlbutHide.Image = CType(resources.GetObject("TlbutHide.Image"), System.Drawing.Image)
        Me.TlbutHide.ImageTransparentColor = System.Drawing.SystemColors.ControlLightLight
        Me.TlbutHide.Name = "TlbutHide"
        Me.TlbutHide.Size = New System.Drawing.Size(23, 22)
        Me.TlbutHide.Text = "ToolStripButton3"
        Me.TlbutHide.ToolTipText = "Hide "
        '
        'toolstripShowReport
        '
        Me.toolstripShowReport.AutoSize = False
        Me.toolstripShowReport.CanOverflow = False
        Me.toolstripShowReport.Dock = System.Windows.Forms.DockStyle.Right
        Me.toolstripShowReport.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.toolstripShowReport.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FirstToolStripSeparator, Me.toolstripShow, Me.SecondToolStripSeparator})
        Me.toolstripShowReport.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.toolstripShowReport.Location = New System.Drawing.Point(477, 0)
        Me.toolstripShowReport.Name = "toolstripShowReport"
        Me.toolstripShowReport.Size = New System.Drawing.Size(24, 326)
        Me.toolstripShowReport.TabIndex = 5
        Me.toolstripShowReport.Text = "ToolStrip5"
        Me.toolstripShowReport.TextDirection = System.Windows.Forms.ToolStripTextDirection.Vertical90
        '
        'FirstToolStripSeparator
        '
        Me.FirstToolStripSeparator.Name = "ToolStripSeparator2"
        Me.FirstToolStripSeparator.Size = New System.Drawing.Size(22, 6)
        Me.FirstToolStripSeparator.TextDirection = System.Windows.Forms.ToolStripTextDirection.Vertical90
        '
        'toolstripShow
        '
        Me.toolstripShow.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.toolstripShow.ImageTransparentColor = System.Drawing.Color.LightGray
        Me.toolstripShow.Name = "toolstripShow"
        Me.toolstripShow.Size = New System.Drawing.Size(22, 70)
        Me.toolstripShow.Text = "Show report"
        Me.toolstripShow.TextDirection = System.Windows.Forms.ToolStripTextDirection.Vertical90
        Me.toolstripShow.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'SecondToolStripSeparator
        '
        Me.SecondToolStripSeparator.Name = "ToolStripSeparator1"
        Me.SecondToolStripSeparator.Size = New System.Drawing.Size(22, 6)
        Me.SecondToolStripSeparator.TextDirection = System.Windows.Forms.ToolStripTextDirection.Vertical90
        '
        'pnlExportSettings
        '
        Me.pnlExportSettings.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.pnlExportSettings.Controls.Add(Me.OptionsGroupBox)
        Me.pnlExportSettings.Controls.Add(Me.optExportresults)
        Me.pnlExportSettings.Controls.Add(Me.optShowresults)
        Me.pnlExportSettings.Location = New System.Drawing.Point(1, 70)
        Me.pnlExportSettings.Name = "pnlExportSettings"
        Me.pnlExportSettings.Size = New System.Drawing.Size(711, 327)
        Me.pnlExportSettings.TabIndex = 5
        '
        'OptionsGroupBox
        '
        Me.OptionsGroupBox.Controls.Add(Me.cmdExportBrowse)
        Me.OptionsGroupBox.Controls.Add(Me.txtExportpath)
        Me.OptionsGroupBox.Controls.Add(Me.lblformat)
        Me.OptionsGroupBox.Controls.Add(Me.lblExportFormat)
        Me.OptionsGroupBox.Controls.Add(Me.lblExportPath)
        Me.OptionsGroupBox.Location = New System.Drawing.Point(74, 89)
        Me.OptionsGroupBox.Name = "gbExport"
        Me.OptionsGroupBox.Size = New System.Drawing.Size(414, 96)
        Me.OptionsGroupBox.TabIndex = 2
        Me.OptionsGroupBox.TabStop = False
        '
        'cmdExportBrowse
        '
        Me.cmdExportBrowse.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdExportBrowse.Location = New System.Drawing.Point(350, 14)
        Me.cmdExportBrowse.Name = "cmdExportBrowse"
        Me.cmdExportBrowse.Size = New System.Drawing.Size(32, 21)
        Me.cmdExportBrowse.TabIndex = 18
        Me.cmdExportBrowse.Text = "..."
        Me.cmdExportBrowse.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdExportBrowse.TextImageRelation = System.Windows.Forms.TextImageRelation.TextAboveImage
        Me.cmdExportBrowse.UseCompatibleTextRendering = True
        Me.cmdExportBrowse.UseVisualStyleBackColor = True
        '
        'txtExportpath
        '
        Me.txtExportpath.Location = New System.Drawing.Point(90, 15)
        Me.txtExportpath.Name = "txtExportpath"
        Me.txtExportpath.Size = New System.Drawing.Size(254, 20)
        Me.txtExportpath.TabIndex = 17
        '
        'lblformat
        '
        Me.lblformat.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblformat.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblformat.Location = New System.Drawing.Point(94, 52)
        Me.lblformat.Name = "lblformat"
        Me.lblformat.Size = New System.Drawing.Size(91, 15)
        Me.lblformat.TabIndex = 2
        Me.lblformat.Text = "HTML"
        '
        'lblExportFormat
        '
        Me.lblExportFormat.AutoSize = True
        Me.lblExportFormat.Location = New System.Drawing.Point(6, 54)
        Me.lblExportFormat.Name = "lblExportFormat"
        Me.lblExportFormat.Size = New System.Drawing.Size(69, 13)
        Me.lblExportFormat.TabIndex = 1
        Me.lblExportFormat.Text = "Export format"
        '
        'lblExportPath
        '
        Me.lblExportPath.AutoSize = True
        Me.lblExportPath.Location = New System.Drawing.Point(6, 18)
        Me.lblExportPath.Name = "lblExportPath"
        Me.lblExportPath.Size = New System.Drawing.Size(61, 13)
        Me.lblExportPath.TabIndex = 0
        Me.lblExportPath.Text = "Export path"
        '
        'optExportresults
        '
        Me.optExportresults.AutoSize = True
        Me.optExportresults.Location = New System.Drawing.Point(63, 66)
        Me.optExportresults.Name = "optExportresults"
        Me.optExportresults.Size = New System.Drawing.Size(138, 17)
        Me.optExportresults.TabIndex = 16
        Me.optExportresults.TabStop = True
        Me.optExportresults.Text = "&Export compared results"
        Me.optExportresults.UseVisualStyleBackColor = True
        '
        'optShowresults
        '
        Me.optShowresults.AutoSize = True
        Me.optShowresults.Checked = True
        Me.optShowresults.Location = New System.Drawing.Point(63, 25)
        Me.optShowresults.Name = "optShowresults"
        Me.optShowresults.Size = New System.Drawing.Size(135, 17)
        Me.optShowresults.TabIndex = 15
        Me.optShowresults.TabStop = True
        Me.optShowresults.Text = "&Show compared results"
        Me.optShowresults.UseVisualStyleBackColor = True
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
        Me.ComparisonSplitContainer.Panel1.Controls.Add(Me.trvArchiveNameCompSelByArchives)
        '
        'ComparisonSplitContainer.Panel2
        '
        Me.ComparisonSplitContainer.Panel2.Controls.Add(Me.OuterSplitContainer)
        Me.ComparisonSplitContainer.Panel2.Controls.Add(Me.ToolStripShowCompReports)
        Me.ComparisonSplitContainer.Size = New System.Drawing.Size(705, 326)
        Me.ComparisonSplitContainer.SplitterDistance = 187
        Me.ComparisonSplitContainer.TabIndex = 0
        '
        'trvArchiveNameCompSelByArchives
        '
        Me.trvArchiveNameCompSelByArchives.BackColor = System.Drawing.SystemColors.Window
        Me.trvArchiveNameCompSelByArchives.Dock = System.Windows.Forms.DockStyle.Fill
        Me.trvArchiveNameCompSelByArchives.FullRowSelect = True
        Me.trvArchiveNameCompSelByArchives.HideSelection = False
        Me.trvArchiveNameCompSelByArchives.ImageKey = "subnode"
        Me.trvArchiveNameCompSelByArchives.ImageList = Me.TreeImageList
        Me.trvArchiveNameCompSelByArchives.Indent = 21
        Me.trvArchiveNameCompSelByArchives.ItemHeight = 19
        Me.trvArchiveNameCompSelByArchives.Location = New System.Drawing.Point(0, 0)
        Me.trvArchiveNameCompSelByArchives.Name = "trvArchiveNameCompSelByArchives"
        Me.trvArchiveNameCompSelByArchives.SelectedImageKey = "subnode"
        Me.trvArchiveNameCompSelByArchives.Size = New System.Drawing.Size(187, 326)
        Me.trvArchiveNameCompSelByArchives.TabIndex = 12
        '
        'OuterSplitContainer
        '
        Me.OuterSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OuterSplitContainer.Location = New System.Drawing.Point(0, 0)
        Me.OuterSplitContainer.Name = "spcontComparebyArchiveSeleItems"
        '
        'OuterSplitContainer.Panel1
        '
        Me.OuterSplitContainer.Panel1.Controls.Add(Me.ChkSelallCompSelByArchives)
        Me.OuterSplitContainer.Panel1.Controls.Add(Me.lstvArchiveNameCompSelByArchives)
        Me.OuterSplitContainer.Panel1.Controls.Add(Me.NavigationToolStrip)
        '
        'OuterSplitContainer.Panel2
        '
        Me.OuterSplitContainer.Panel2.Controls.Add(Me.trvReportListCompSelByArchives)
        Me.OuterSplitContainer.Panel2.Controls.Add(Me.CompReportsToolStrip)
        Me.OuterSplitContainer.Size = New System.Drawing.Size(490, 326)
        Me.OuterSplitContainer.SplitterDistance = 210
        Me.OuterSplitContainer.TabIndex = 2
        '
        'ChkSelallCompSelByArchives
        '
        Me.ChkSelallCompSelByArchives.AutoSize = True
        Me.ChkSelallCompSelByArchives.Location = New System.Drawing.Point(3, 306)
        Me.ChkSelallCompSelByArchives.Name = "ChkSelallCompSelByArchives"
        Me.ChkSelallCompSelByArchives.Size = New System.Drawing.Size(69, 17)
        Me.ChkSelallCompSelByArchives.TabIndex = 14
        Me.ChkSelallCompSelByArchives.Text = "Select all"
        Me.ChkSelallCompSelByArchives.UseVisualStyleBackColor = True
        '
        'lstvArchiveNameCompSelByArchives
        '
        Me.lstvArchiveNameCompSelByArchives.CheckBoxes = True
        Me.lstvArchiveNameCompSelByArchives.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ArchivesByDateColumnHeader})
        Me.lstvArchiveNameCompSelByArchives.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstvArchiveNameCompSelByArchives.FullRowSelect = True
        Me.lstvArchiveNameCompSelByArchives.HideSelection = False
        Me.lstvArchiveNameCompSelByArchives.Location = New System.Drawing.Point(0, 0)
        Me.lstvArchiveNameCompSelByArchives.Name = "lstvArchiveNameCompSelByArchives"
        Me.lstvArchiveNameCompSelByArchives.Size = New System.Drawing.Size(210, 301)
        Me.lstvArchiveNameCompSelByArchives.TabIndex = 13
        Me.lstvArchiveNameCompSelByArchives.UseCompatibleStateImageBehavior = False
        Me.lstvArchiveNameCompSelByArchives.View = System.Windows.Forms.View.Details
        '
        'ArchivesByDateColumnHeader
        '
        Me.ArchivesByDateColumnHeader.Text = "Archives by date"
        Me.ArchivesByDateColumnHeader.Width = 363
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
        'trvReportListCompSelByArchives
        '
        Me.trvReportListCompSelByArchives.Dock = System.Windows.Forms.DockStyle.Fill
        Me.trvReportListCompSelByArchives.FullRowSelect = True
        Me.trvReportListCompSelByArchives.HideSelection = False
        Me.trvReportListCompSelByArchives.Location = New System.Drawing.Point(0, 25)
        Me.trvReportListCompSelByArchives.Name = "trvReportListCompSelByArchives"
        Me.trvReportListCompSelByArchives.Size = New System.Drawing.Size(276, 301)
        Me.trvReportListCompSelByArchives.TabIndex = 15
        '
        'CompReportsToolStrip
        '
        Me.CompReportsToolStrip.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.CompReportsToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.CompReportsToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CompReportsTitleButton, Me.HideCompReportsButton})
        Me.CompReportsToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.CompReportsToolStrip.Name = "ToolStrip2"
        Me.CompReportsToolStrip.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.CompReportsToolStrip.Size = New System.Drawing.Size(276, 25)
        Me.CompReportsToolStrip.TabIndex = 0
        Me.CompReportsToolStrip.Text = "ToolStrip2"
        '
        'CompReportsTitleButton
        '
        Me.CompReportsTitleButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.CompReportsTitleButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.CompReportsTitleButton.Image = CType(resources.GetObject("ToolStripButton1.Image"), System.Drawing.Image)
        Me.CompReportsTitleButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CompReportsTitleButton.Name = "ToolStripButton1"
        Me.CompReportsTitleButton.Size = New System.Drawing.Size(90, 22)
        Me.CompReportsTitleButton.Text = "List of reports"
        '
        'HideCompReportsButton
        '
        Me.HideCompReportsButton.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.HideCompReportsButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.HideCompReportsButton.Image = CType(resources.GetObject("ToolStripButton2.Image"), System.Drawing.Image)
        Me.HideCompReportsButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.HideCompReportsButton.Name = "ToolStripButton2"
        Me.HideCompReportsButton.Size = New System.Drawing.Size(23, 22)
        Me.HideCompReportsButton.Text = "ToolStripButton2"
        '
        'ToolStripShowCompReports
        '
        Me.ToolStripShowCompReports.Dock = System.Windows.Forms.DockStyle.Right
        Me.ToolStripShowCompReports.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStripShowCompReports.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FirstSeparator, Me.ShowCompReportsButton, Me.SecondSeparator})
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
        'ShowCompReportsButton
        '
        Me.ShowCompReportsButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ShowCompReportsButton.Image = CType(resources.GetObject("ToolStripButton3.Image"), System.Drawing.Image)
        Me.ShowCompReportsButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ShowCompReportsButton.Name = "ToolStripButton3"
        Me.ShowCompReportsButton.Size = New System.Drawing.Size(21, 78)
        Me.ShowCompReportsButton.Text = "Show Reports"
        Me.ShowCompReportsButton.TextDirection = System.Windows.Forms.ToolStripTextDirection.Vertical90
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
        Me.SummaryPanel.Controls.Add(Me.SummaryRichTextBox)
        Me.SummaryPanel.Location = New System.Drawing.Point(1, 70)
        Me.SummaryPanel.Name = "SummaryPanel"
        Me.SummaryPanel.Size = New System.Drawing.Size(711, 327)
        Me.SummaryPanel.TabIndex = 8
        '
        'SummaryRichTextBox
        '
        Me.SummaryRichTextBox.AutoWordSelection = True
        Me.SummaryRichTextBox.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.SummaryRichTextBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SummaryRichTextBox.Location = New System.Drawing.Point(0, 0)
        Me.SummaryRichTextBox.Name = "SummaryRichTextBox"
        Me.SummaryRichTextBox.Size = New System.Drawing.Size(707, 323)
        Me.SummaryRichTextBox.TabIndex = 0
        Me.SummaryRichTextBox.Text = resources.GetString("SummaryRichTextBox.Text")
        '
        'PnlRepSelByReports
        '
        Me.PnlRepSelByReports.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.PnlRepSelByReports.Controls.Add(Me.DetailsSplitContainer)
        Me.PnlRepSelByReports.Location = New System.Drawing.Point(1, 70)
        Me.PnlRepSelByReports.Name = "PnlRepSelByReports"
        Me.PnlRepSelByReports.Size = New System.Drawing.Size(711, 327)
        Me.PnlRepSelByReports.TabIndex = 15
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
        Me.DetailsSplitContainer.Panel1.Controls.Add(Me.CategoryLabel)
        Me.DetailsSplitContainer.Panel1.Controls.Add(Me.CboRepSelByreports)
        '
        'DetailsSplitContainer.Panel2
        '
        Me.DetailsSplitContainer.Panel2.Controls.Add(Me.trvRepSelByreports)
        Me.DetailsSplitContainer.Size = New System.Drawing.Size(711, 327)
        Me.DetailsSplitContainer.SplitterDistance = 28
        Me.DetailsSplitContainer.TabIndex = 2
        Me.DetailsSplitContainer.TabStop = False
        '
        'CategoryLabel
        '
        Me.CategoryLabel.AutoSize = True
        Me.CategoryLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CategoryLabel.Location = New System.Drawing.Point(115, 5)
        Me.CategoryLabel.Name = "Label5"
        Me.CategoryLabel.Size = New System.Drawing.Size(111, 13)
        Me.CategoryLabel.TabIndex = 0
        Me.CategoryLabel.Text = "Select a category:"
        '
        'CboRepSelByreports
        '
        Me.CboRepSelByreports.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboRepSelByreports.FormattingEnabled = True
        Me.CboRepSelByreports.Items.AddRange(New Object() {"Domain reports", "Server reports", "Builtin-reports"})
        Me.CboRepSelByreports.Location = New System.Drawing.Point(232, 2)
        Me.CboRepSelByreports.Name = "CboRepSelByreports"
        Me.CboRepSelByreports.Size = New System.Drawing.Size(155, 21)
        Me.CboRepSelByreports.TabIndex = 1
        '
        'trvRepSelByreports
        '
        Me.trvRepSelByreports.CheckBoxes = True
        Me.trvRepSelByreports.Dock = System.Windows.Forms.DockStyle.Fill
        Me.trvRepSelByreports.Location = New System.Drawing.Point(0, 0)
        Me.trvRepSelByreports.Name = "trvRepSelByreports"
        Me.trvRepSelByreports.Size = New System.Drawing.Size(707, 291)
        Me.trvRepSelByreports.TabIndex = 0
        '
        'PnlServerSelByreports
        '
        Me.PnlServerSelByreports.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.PnlServerSelByreports.Controls.Add(Me.ArchiveSplitContainer)
        Me.PnlServerSelByreports.Location = New System.Drawing.Point(1, 70)
        Me.PnlServerSelByreports.Name = "PnlServerSelByreports"
        Me.PnlServerSelByreports.Size = New System.Drawing.Size(711, 327)
        Me.PnlServerSelByreports.TabIndex = 16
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
        Me.ArchiveSplitContainer.Panel1.Controls.Add(Me.ServerGridPanel)
        '
        'ArchiveSplitContainer.Panel2
        '
        Me.ArchiveSplitContainer.Panel2.Controls.Add(Me.trvSerSettingsByreports)
        Me.ArchiveSplitContainer.Panel2.Controls.Add(Me.MainToolStrip)
        Me.ArchiveSplitContainer.Size = New System.Drawing.Size(711, 327)
        Me.ArchiveSplitContainer.SplitterDistance = 191
        Me.ArchiveSplitContainer.TabIndex = 5
        '
        'ServerGridPanel
        '
        Me.ServerGridPanel.Controls.Add(Me.dgServerSelByreports)
        Me.ServerGridPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ServerGridPanel.Location = New System.Drawing.Point(0, 0)
        Me.ServerGridPanel.Name = "Panel2"
        Me.ServerGridPanel.Size = New System.Drawing.Size(707, 187)
        Me.ServerGridPanel.TabIndex = 2
        '
        'dgServerSelByreports
        '
        Me.dgServerSelByreports.AllowUserToAddRows = False
        Me.dgServerSelByreports.AllowUserToDeleteRows = False
        Me.dgServerSelByreports.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgServerSelByreports.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.dgServerSelByreports.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.dgServerSelByreports.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ReportNameColumn})
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgServerSelByreports.DefaultCellStyle = DataGridViewCellStyle1
        Me.dgServerSelByreports.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgServerSelByreports.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.dgServerSelByreports.Location = New System.Drawing.Point(0, 0)
        Me.dgServerSelByreports.MinimumSize = New System.Drawing.Size(100, 0)
        Me.dgServerSelByreports.MultiSelect = False
        Me.dgServerSelByreports.Name = "dgServerSelByreports"
        Me.dgServerSelByreports.ReadOnly = True
        Me.dgServerSelByreports.RowHeadersVisible = False
        Me.dgServerSelByreports.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.dgServerSelByreports.Size = New System.Drawing.Size(707, 187)
        Me.dgServerSelByreports.TabIndex = 0
        '
        'ReportNameColumn
        '
        Me.ReportNameColumn.HeaderText = "Report Name"
        Me.ReportNameColumn.Name = "ReportName"
        Me.ReportNameColumn.ReadOnly = True
        '
        'trvSerSettingsByreports
        '
        Me.trvSerSettingsByreports.Dock = System.Windows.Forms.DockStyle.Fill
        Me.trvSerSettingsByreports.Location = New System.Drawing.Point(0, 25)
        Me.trvSerSettingsByreports.Name = "trvSerSettingsByreports"
        Me.trvSerSettingsByreports.Size = New System.Drawing.Size(707, 103)
        Me.trvSerSettingsByreports.TabIndex = 2
        '
        'MainToolStrip
        '
        Me.MainToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.MainToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CloseToolStripButton})
        Me.MainToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.MainToolStrip.Name = "ToolStrip4"
        Me.MainToolStrip.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.MainToolStrip.Size = New System.Drawing.Size(707, 25)
        Me.MainToolStrip.TabIndex = 1
        Me.MainToolStrip.Text = "ToolStrip4"
        '
        'CloseToolStripButton
        '
        Me.CloseToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CloseToolStripButton.Image = CType(resources.GetObject("CloseToolStripButton.Image"), System.Drawing.Image)
        Me.CloseToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CloseToolStripButton.Name = "CloseToolStripButton"
        Me.CloseToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.CloseToolStripButton.Text = "ToolStripButton1"
        '
        'pnlRefServerTimeSelByreports
        '
        Me.pnlRefServerTimeSelByreports.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.pnlRefServerTimeSelByreports.Controls.Add(Me.GridSplitContainer)
        Me.pnlRefServerTimeSelByreports.Location = New System.Drawing.Point(0, 70)
        Me.pnlRefServerTimeSelByreports.Name = "pnlRefServerTimeSelByreports"
        Me.pnlRefServerTimeSelByreports.Size = New System.Drawing.Size(711, 327)
        Me.pnlRefServerTimeSelByreports.TabIndex = 17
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
        Me.GridSplitContainer.Panel1.Controls.Add(Me.trvRefServerTimeSelByreports)
        '
        'GridSplitContainer.Panel2
        '
        Me.GridSplitContainer.Panel2.Controls.Add(Me.cmdRemoveRefServerTimeByreports)
        Me.GridSplitContainer.Panel2.Controls.Add(Me.cmdAddRefServerTimeByreports)
        Me.GridSplitContainer.Size = New System.Drawing.Size(711, 327)
        Me.GridSplitContainer.SplitterDistance = 284
        Me.GridSplitContainer.TabIndex = 0
        '
        'trvRefServerTimeSelByreports
        '
        Me.trvRefServerTimeSelByreports.Dock = System.Windows.Forms.DockStyle.Fill
        Me.trvRefServerTimeSelByreports.FullRowSelect = True
        Me.trvRefServerTimeSelByreports.HideSelection = False
        Me.trvRefServerTimeSelByreports.Location = New System.Drawing.Point(0, 0)
        Me.trvRefServerTimeSelByreports.Name = "trvRefServerTimeSelByreports"
        Me.trvRefServerTimeSelByreports.Size = New System.Drawing.Size(711, 284)
        Me.trvRefServerTimeSelByreports.TabIndex = 0
        '
        'cmdRemoveRefServerTimeByreports
        '
        Me.cmdRemoveRefServerTimeByreports.Location = New System.Drawing.Point(546, 2)
        Me.cmdRemoveRefServerTimeByreports.Name = "cmdRemoveRefServerTimeByreports"
        Me.cmdRemoveRefServerTimeByreports.Size = New System.Drawing.Size(85, 23)
        Me.cmdRemoveRefServerTimeByreports.TabIndex = 1
        Me.cmdRemoveRefServerTimeByreports.Text = "&Remove"
        Me.cmdRemoveRefServerTimeByreports.UseVisualStyleBackColor = True
        '
        'cmdAddRefServerTimeByreports
        '
        Me.cmdAddRefServerTimeByreports.Location = New System.Drawing.Point(392, 3)
        Me.cmdAddRefServerTimeByreports.Name = "cmdAddRefServerTimeByreports"
        Me.cmdAddRefServerTimeByreports.Size = New System.Drawing.Size(142, 23)
        Me.cmdAddRefServerTimeByreports.TabIndex = 0
        Me.cmdAddRefServerTimeByreports.Text = "&Select archive time period"
        Me.cmdAddRefServerTimeByreports.UseVisualStyleBackColor = True
        '
        'pnlCompTimeSelection
        '
        Me.pnlCompTimeSelection.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.pnlCompTimeSelection.Controls.Add(Me.ListSplitContainer)
        Me.pnlCompTimeSelection.Location = New System.Drawing.Point(0, 71)
        Me.pnlCompTimeSelection.Name = "pnlCompTimeSelection"
        Me.pnlCompTimeSelection.Size = New System.Drawing.Size(711, 326)
        Me.pnlCompTimeSelection.TabIndex = 18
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
        Me.ListSplitContainer.Panel1.Controls.Add(Me.trvCompTimeSelection)
        '
        'ListSplitContainer.Panel2
        '
        Me.ListSplitContainer.Panel2.Controls.Add(Me.cmdAddComparedTimeByreports)
        Me.ListSplitContainer.Panel2.Controls.Add(Me.cmdRemove)
        Me.ListSplitContainer.Size = New System.Drawing.Size(711, 326)
        Me.ListSplitContainer.SplitterDistance = 292
        Me.ListSplitContainer.TabIndex = 2
        '
        'trvCompTimeSelection
        '
        Me.trvCompTimeSelection.Dock = System.Windows.Forms.DockStyle.Fill
        Me.trvCompTimeSelection.Location = New System.Drawing.Point(0, 0)
        Me.trvCompTimeSelection.Name = "trvCompTimeSelection"
        Me.trvCompTimeSelection.Size = New System.Drawing.Size(711, 292)
        Me.trvCompTimeSelection.TabIndex = 0
        '
        'cmdAddComparedTimeByreports
        '
        Me.cmdAddComparedTimeByreports.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdAddComparedTimeByreports.Location = New System.Drawing.Point(489, 7)
        Me.cmdAddComparedTimeByreports.Name = "cmdAddComparedTimeByreports"
        Me.cmdAddComparedTimeByreports.Size = New System.Drawing.Size(130, 23)
        Me.cmdAddComparedTimeByreports.TabIndex = 0
        Me.cmdAddComparedTimeByreports.Text = "&Select time period(s)"
        Me.cmdAddComparedTimeByreports.UseVisualStyleBackColor = True
        '
        'cmdRemove
        '
        Me.cmdRemove.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdRemove.Location = New System.Drawing.Point(629, 7)
        Me.cmdRemove.Name = "cmdRemove"
        Me.cmdRemove.Size = New System.Drawing.Size(75, 23)
        Me.cmdRemove.TabIndex = 1
        Me.cmdRemove.Text = "&Remove"
        Me.cmdRemove.UseVisualStyleBackColor = True
        '
        'WizardButtonsGroup
        '
        Me.WizardButtonsGroup.Controls.Add(Me.cmdBack)
        Me.WizardButtonsGroup.Controls.Add(Me.cmdNext)
        Me.WizardButtonsGroup.Controls.Add(Me.cmdFinish)
        Me.WizardButtonsGroup.Controls.Add(Me.cmdClose)
        Me.WizardButtonsGroup.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.WizardButtonsGroup.Location = New System.Drawing.Point(0, 394)
        Me.WizardButtonsGroup.Name = "GroupBox1"
        Me.WizardButtonsGroup.Size = New System.Drawing.Size(710, 36)
        Me.WizardButtonsGroup.TabIndex = 19
        Me.WizardButtonsGroup.TabStop = False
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
        Me.Controls.Add(Me.PnlServerSelByreports)
        Me.Controls.Add(Me.pnlRefSelByArchives)
        Me.Controls.Add(Me.pnlExportSettings)
        Me.Controls.Add(Me.TargetPanel)
        Me.Controls.Add(Me.WizardPagePanel)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.pnlCompTimeSelection)
        Me.Controls.Add(Me.WizardButtonsGroup)
        Me.Controls.Add(Me.SummaryPanel)
        Me.Controls.Add(Me.PnlRepSelByReports)
        Me.Controls.Add(Me.TopPanel)
        Me.Controls.Add(Me.pnlRefServerTimeSelByreports)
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
        Me.pnlRefSelByArchives.ResumeLayout(False)
        Me.MainSplitContainer.Panel1.ResumeLayout(False)
        Me.MainSplitContainer.Panel2.ResumeLayout(False)
        Me.MainSplitContainer.ResumeLayout(False)
        Me.RightSplitContainer.Panel1.ResumeLayout(False)
        Me.RightSplitContainer.Panel2.ResumeLayout(False)
        Me.RightSplitContainer.Panel2.PerformLayout()
        Me.RightSplitContainer.ResumeLayout(False)
        Me.SecondaryToolStrip.ResumeLayout(False)
        Me.SecondaryToolStrip.PerformLayout()
        Me.toolstripShowReport.ResumeLayout(False)
        Me.toolstripShowReport.PerformLayout()
        Me.pnlExportSettings.ResumeLayout(False)
        Me.pnlExportSettings.PerformLayout()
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
        Me.CompReportsToolStrip.ResumeLayout(False)
        Me.CompReportsToolStrip.PerformLayout()
        Me.ToolStripShowCompReports.ResumeLayout(False)
        Me.ToolStripShowCompReports.PerformLayout()
        Me.SummaryPanel.ResumeLayout(False)
        Me.PnlRepSelByReports.ResumeLayout(False)
        Me.DetailsSplitContainer.Panel1.ResumeLayout(False)
        Me.DetailsSplitContainer.Panel1.PerformLayout()
        Me.DetailsSplitContainer.Panel2.ResumeLayout(False)
        Me.DetailsSplitContainer.ResumeLayout(False)
        Me.PnlServerSelByreports.ResumeLayout(False)
        Me.ArchiveSplitContainer.Panel1.ResumeLayout(False)
        Me.ArchiveSplitContainer.Panel2.ResumeLayout(False)
        Me.ArchiveSplitContainer.Panel2.PerformLayout()
        Me.ArchiveSplitContainer.ResumeLayout(False)
        Me.ServerGridPanel.ResumeLayout(False)
        CType(Me.dgServerSelByreports, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainToolStrip.ResumeLayout(False)
        Me.MainToolStrip.PerformLayout()
        Me.pnlRefServerTimeSelByreports.ResumeLayout(False)
        Me.GridSplitContainer.Panel1.ResumeLayout(False)
        Me.GridSplitContainer.Panel2.ResumeLayout(False)
        Me.GridSplitContainer.ResumeLayout(False)
        Me.pnlCompTimeSelection.ResumeLayout(False)
        Me.ListSplitContainer.Panel1.ResumeLayout(False)
        Me.ListSplitContainer.Panel2.ResumeLayout(False)
        Me.ListSplitContainer.ResumeLayout(False)
        Me.WizardButtonsGroup.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
