Namespace ReportScheduling
Partial Class MainForm
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me._components = New System.ComponentModel.Container
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
		Dim dataGridViewCellStyle1 As New System.Windows.Forms.DataGridViewCellStyle
		Dim TreeNode1 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Built-in Reports     ")
		Dim TreeNode2 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Shares")
		Dim TreeNode3 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Domains", New System.Windows.Forms.TreeNode() {TreeNode2})
		Dim TreeNode4 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Shares")
		Dim TreeNode5 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Folders")
		Dim TreeNode6 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Files")
		Dim TreeNode7 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Shares and Resources", New System.Windows.Forms.TreeNode() {TreeNode4, TreeNode5, TreeNode6})
		Dim TreeNode8 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Standard Reports     ", New System.Windows.Forms.TreeNode() {TreeNode3, TreeNode7})
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me._components)
		Me.Picture2 = New System.Windows.Forms.Panel
		Me.ImgToolBar = New System.Windows.Forms.ImageList(Me._components)
		Me.SbrMain = New System.Windows.Forms.StatusStrip
		Me.WarningLabel = New System.Windows.Forms.ToolStripStatusLabel
		Me.filterStatus = New System.Windows.Forms.ToolStripStatusLabel
		Me.custom = New System.Windows.Forms.ToolStripStatusLabel
		Me.MessageLabel = New System.Windows.Forms.ToolStripStatusLabel
		Me.ProgressLabel = New System.Windows.Forms.ToolStripStatusLabel
		Me.TbrMain = New System.Windows.Forms.ToolStrip
		Me.newreports = New System.Windows.Forms.ToolStripDropDownButton
		Me.domains = New System.Windows.Forms.ToolStripMenuItem
		Me.resourcesEx = New System.Windows.Forms.ToolStripMenuItem
		Me._TbrMain_Button8 = New System.Windows.Forms.ToolStripSeparator
		Me.builtin = New System.Windows.Forms.ToolStripDropDownButton
		Me.tblBuiltinPermission = New System.Windows.Forms.ToolStripMenuItem
		Me.tblBuiltinResource = New System.Windows.Forms.ToolStripMenuItem
		Me._TbrMain_Button10 = New System.Windows.Forms.ToolStripSeparator
		Me.PowerSearch = New System.Windows.Forms.ToolStripDropDownButton
		Me.NewSearchToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.AuditingSACLToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.SavedSearchesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator
		Me.powerexport = New System.Windows.Forms.ToolStripDropDownButton
		Me.builtinreports = New System.Windows.Forms.ToolStripMenuItem
		Me.BuiltinPermissionReports = New System.Windows.Forms.ToolStripMenuItem
		Me.BuiltinResourceReports = New System.Windows.Forms.ToolStripMenuItem
		Me.BuiltinUserReports = New System.Windows.Forms.ToolStripMenuItem
		Me.BuiltinDomainReports = New System.Windows.Forms.ToolStripMenuItem
		Me.standardreports = New System.Windows.Forms.ToolStripMenuItem
		Me._TbrMain_Button13_ButtonMenu3 = New System.Windows.Forms.ToolStripSeparator
		Me.scheduledtasks = New System.Windows.Forms.ToolStripMenuItem
		Me._TbrMain_Button12 = New System.Windows.Forms.ToolStripSeparator
		Me._TbrMain_Button14 = New System.Windows.Forms.ToolStripSeparator
		Me.ScanProfileManagerSeparator = New System.Windows.Forms.ToolStripSeparator
		Me.ScanProfileManager = New System.Windows.Forms.ToolStripDropDownButton
		Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
		Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem
		Me.SharesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
		Me.CollectUsers = New System.Windows.Forms.ToolStripButton
		Me.ARKHIVE = New System.Windows.Forms.ToolStripDropDownButton
		Me.ArchiveBuiltinReportsMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.ArchivePermissionsMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.ArchiveResourcesMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.ArchiveUserGroupsMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.ArchiveDomainsMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.ArchiveStandardReportsMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.ArchiveMenuSeparator = New System.Windows.Forms.ToolStripSeparator
		Me.ArchiveSchedulesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.CompareToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.HistoryToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.ScanProfileManager111 = New System.Windows.Forms.ToolStripButton
		Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
		Me.tools = New System.Windows.Forms.ToolStripDropDownButton
		Me.customize = New System.Windows.Forms.ToolStripMenuItem
		Me._TbrMain_Button15_ButtonMenu2 = New System.Windows.Forms.ToolStripSeparator
		Me.filter = New System.Windows.Forms.ToolStripMenuItem
		Me._TbrMain_Button15_ButtonMenu4 = New System.Windows.Forms.ToolStripSeparator
		Me.preview = New System.Windows.Forms.ToolStripMenuItem
		Me._TbrMain_Button15_ButtonMenu6 = New System.Windows.Forms.ToolStripSeparator
		Me.export = New System.Windows.Forms.ToolStripMenuItem
		Me.exportplus = New System.Windows.Forms.ToolStripMenuItem
		Me.printplus = New System.Windows.Forms.ToolStripMenuItem
		Me._TbrMain_Button15_ButtonMenu10 = New System.Windows.Forms.ToolStripSeparator
		Me.schedule = New System.Windows.Forms.ToolStripMenuItem
		Me.compare = New System.Windows.Forms.ToolStripMenuItem
		Me.customreport = New System.Windows.Forms.ToolStripMenuItem
		Me._TbrMain_Button15_ButtonMenu14 = New System.Windows.Forms.ToolStripSeparator
		Me.favorites = New System.Windows.Forms.ToolStripMenuItem
		Me._TbrMain_Button16 = New System.Windows.Forms.ToolStripSeparator
		Me.print = New System.Windows.Forms.ToolStripButton
		Me._TbrMain_Button18 = New System.Windows.Forms.ToolStripSeparator
		Me.HelpButton = New System.Windows.Forms.ToolStripButton
		Me.BitmapImageList16x16 = New System.Windows.Forms.ImageList(Me._components)
		Me.ImageList64x64 = New System.Windows.Forms.ImageList(Me._components)
		Me.img13by13 = New System.Windows.Forms.ImageList(Me._components)
		Me.img16by16 = New System.Windows.Forms.ImageList(Me._components)
		Me.ImgEvent = New System.Windows.Forms.ImageList(Me._components)
		Me.CdlgPrint = New System.Windows.Forms.PrintDialog
		Me.ImgPolicy = New System.Windows.Forms.ImageList(Me._components)
		Me.MainMenu1 = New System.Windows.Forms.MenuStrip
		Me.MnuFile = New System.Windows.Forms.ToolStripMenuItem
		Me.MnuReportRefresh = New System.Windows.Forms.ToolStripMenuItem
		Me.MnuReportPrint = New System.Windows.Forms.ToolStripMenuItem
		Me.MnuReportSep1 = New System.Windows.Forms.ToolStripSeparator
		Me.MnuReportExit = New System.Windows.Forms.ToolStripMenuItem
		Me.MnuReport = New System.Windows.Forms.ToolStripMenuItem
		Me.MnuNewReports = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuBuiltinPermission = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuBuiltinResource = New System.Windows.Forms.ToolStripMenuItem
		Me.MnuNewDomains = New System.Windows.Forms.ToolStripMenuItem
		Me.MnuNewResources = New System.Windows.Forms.ToolStripMenuItem
		Me.MnuToolS = New System.Windows.Forms.ToolStripMenuItem
		Me.MnuToolCustomize = New System.Windows.Forms.ToolStripMenuItem
		Me.MnuToolSep1 = New System.Windows.Forms.ToolStripSeparator
		Me.MnuToolFilter = New System.Windows.Forms.ToolStripMenuItem
		Me.MnuToolSep2 = New System.Windows.Forms.ToolStripSeparator
		Me.MnuToolExport = New System.Windows.Forms.ToolStripMenuItem
		Me.MnuToolSep3 = New System.Windows.Forms.ToolStripSeparator
		Me.EmailToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.MnuToolSep4 = New System.Windows.Forms.ToolStripSeparator
		Me.MnuToolScanProfiles = New System.Windows.Forms.ToolStripMenuItem
		Me.ComputersToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.UsersAndGroupsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.SharesToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
		Me.MnuToolSep5 = New System.Windows.Forms.ToolStripSeparator
		Me.ConfigurationSettingsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.ConfigurationWizardToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.MnuView = New System.Windows.Forms.ToolStripMenuItem
		Me.MnuViewTree = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuActionPane = New System.Windows.Forms.ToolStripMenuItem
		Me.MnuViewToolbar = New System.Windows.Forms.ToolStripMenuItem
		Me.StartupWizardMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.MnuWindow = New System.Windows.Forms.ToolStripMenuItem
		Me.MnuWindowTileHoriz = New System.Windows.Forms.ToolStripMenuItem
		Me.MnuWindowTileVert = New System.Windows.Forms.ToolStripMenuItem
		Me.MnuWindowCascade = New System.Windows.Forms.ToolStripMenuItem
		Me.MnuWindowArrange = New System.Windows.Forms.ToolStripMenuItem
		Me.HelpMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.MnuHelpContents = New System.Windows.Forms.ToolStripMenuItem
		Me.MnuHelpSep1 = New System.Windows.Forms.ToolStripSeparator
		Me.MnuHelpTips = New System.Windows.Forms.ToolStripMenuItem
		Me.MnuHelpSep2 = New System.Windows.Forms.ToolStripSeparator
		Me.MnuHelpReadMe = New System.Windows.Forms.ToolStripMenuItem
		Me.MnuHelpSep3 = New System.Windows.Forms.ToolStripSeparator
		Me.MnuHelpAbout = New System.Windows.Forms.ToolStripMenuItem
		Me.HelpProvider1 = New System.Windows.Forms.HelpProvider
		Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
		Me.mnuContextMenu = New System.Windows.Forms.ContextMenuStrip(Me._components)
		Me.MnuPopupRefresh = New System.Windows.Forms.ToolStripMenuItem
		Me.MnuPopupSep1 = New System.Windows.Forms.ToolStripSeparator
		Me.MnuPopupPreview = New System.Windows.Forms.ToolStripMenuItem
		Me.MnuPopupSep2 = New System.Windows.Forms.ToolStripSeparator
		Me.MnuPopupCustomize = New System.Windows.Forms.ToolStripMenuItem
		Me.MnuPopupFilter = New System.Windows.Forms.ToolStripMenuItem
		Me.MnuPopupSep3 = New System.Windows.Forms.ToolStripSeparator
		Me.MnuPopupExport = New System.Windows.Forms.ToolStripMenuItem
		Me.MnuPopupExportP = New System.Windows.Forms.ToolStripMenuItem
		Me.MnuPopupPrintP = New System.Windows.Forms.ToolStripMenuItem
		Me.MnuPopupSep4 = New System.Windows.Forms.ToolStripSeparator
		Me.MnuPopupPowerExport = New System.Windows.Forms.ToolStripMenuItem
		Me.MnuPopupCompare = New System.Windows.Forms.ToolStripMenuItem
		Me.MnuPopupSep5 = New System.Windows.Forms.ToolStripSeparator
		Me.MnuPopupFav = New System.Windows.Forms.ToolStripMenuItem
		Me.imgPrint = New System.Windows.Forms.ImageList(Me._components)
		Me.sbrPanel = New System.Windows.Forms.Panel
		Me.vssProgBar = New System.Windows.Forms.DataGridView
		Me.fraActionPane = New System.Windows.Forms.Panel
		Me.pbDown = New System.Windows.Forms.PictureBox
		Me.pbUP = New System.Windows.Forms.PictureBox
		Me.fraStandardAction = New System.Windows.Forms.Panel
		Me.TvwActionStandard = New System.Windows.Forms.TreeView
		Me.CMenuForActionPane = New System.Windows.Forms.ContextMenuStrip(Me._components)
		Me.cmnuActionOpen = New System.Windows.Forms.ToolStripMenuItem
		Me.cmnuActionAutoHide = New System.Windows.Forms.ToolStripMenuItem
		Me.cmnuActionClose = New System.Windows.Forms.ToolStripMenuItem
		Me.fraActionOpenButton = New System.Windows.Forms.Panel
		Me.cmdFind = New System.Windows.Forms.Button
		Me.txtFind = New System.Windows.Forms.TextBox
		Me.cmdOpen = New System.Windows.Forms.Button
		Me.pbHideOFF = New System.Windows.Forms.PictureBox
		Me.fraActionTitle = New System.Windows.Forms.Panel
		Me.pbClose = New System.Windows.Forms.PictureBox
		Me.pbAutoHide = New System.Windows.Forms.PictureBox
		Me.lblActionTitle = New System.Windows.Forms.Label
		Me.pbHideON = New System.Windows.Forms.PictureBox
		Me.ImgListTvw = New System.Windows.Forms.ImageList(Me._components)
		Me.tbAction = New System.Windows.Forms.ToolStrip
		Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
		Me.tlpShowActionFrame = New System.Windows.Forms.ToolStripButton
		Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
		Me.tmrAction = New System.Windows.Forms.Timer(Me._components)
		Me.FileSystemWatcher1 = New System.IO.FileSystemWatcher
		Me.Splitter1 = New System.Windows.Forms.Splitter
		Me.iml16by16BMPbackup = New System.Windows.Forms.ImageList(Me._components)
		Me.Picture1 = New System.Windows.Forms.PictureBox
		Me.SbrMain.SuspendLayout()
		Me.TbrMain.SuspendLayout()
		Me.MainMenu1.SuspendLayout()
		Me.mnuContextMenu.SuspendLayout()
		Me.sbrPanel.SuspendLayout()
		CType(Me.vssProgBar, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.fraActionPane.SuspendLayout()
		CType(Me.pbDown, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.pbUP, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.fraStandardAction.SuspendLayout()
		Me.CMenuForActionPane.SuspendLayout()
		Me.fraActionOpenButton.SuspendLayout()
		CType(Me.pbHideOFF, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.fraActionTitle.SuspendLayout()
		CType(Me.pbClose, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.pbAutoHide, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.pbHideON, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.tbAction.SuspendLayout()
		CType(Me.FileSystemWatcher1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Picture1, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'Picture2
		'
		Me.Picture2.BackColor = System.Drawing.SystemColors.Control
		Me.Picture2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.Picture2.Cursor = System.Windows.Forms.Cursors.Default
		Me.Picture2.Dock = System.Windows.Forms.DockStyle.Top
		Me.Picture2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Picture2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Picture2.Location = New System.Drawing.Point(0, 87)
		Me.Picture2.Name = "Picture2"
		Me.Picture2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Picture2.Size = New System.Drawing.Size(747, 35)
		Me.Picture2.TabIndex = 3
		Me.Picture2.TabStop = True
		Me.Picture2.Visible = False
		'
		'ImgToolBar
		'
		Me.ImgToolBar.ImageStream = CType(resources.GetObject("ImgToolBar.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.ImgToolBar.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
		Me.ImgToolBar.Images.SetKeyName(0, "domains")
		Me.ImgToolBar.Images.SetKeyName(1, "compare")
		Me.ImgToolBar.Images.SetKeyName(2, "registry")
		Me.ImgToolBar.Images.SetKeyName(3, "users11")
		Me.ImgToolBar.Images.SetKeyName(4, "powerexport1")
		Me.ImgToolBar.Images.SetKeyName(5, "policies")
		Me.ImgToolBar.Images.SetKeyName(6, "events")
		Me.ImgToolBar.Images.SetKeyName(7, "services")
		Me.ImgToolBar.Images.SetKeyName(8, "resources")
		Me.ImgToolBar.Images.SetKeyName(9, "tools")
		Me.ImgToolBar.Images.SetKeyName(10, "print")
		Me.ImgToolBar.Images.SetKeyName(11, "preview")
		Me.ImgToolBar.Images.SetKeyName(12, "help")
		Me.ImgToolBar.Images.SetKeyName(13, "applications")
		Me.ImgToolBar.Images.SetKeyName(14, "unchecked")
		Me.ImgToolBar.Images.SetKeyName(15, "checked")
		Me.ImgToolBar.Images.SetKeyName(16, "builtin_old")
		Me.ImgToolBar.Images.SetKeyName(17, "newreports")
		Me.ImgToolBar.Images.SetKeyName(18, "powerexport")
		Me.ImgToolBar.Images.SetKeyName(19, "ScanProfileManager")
		Me.ImgToolBar.Images.SetKeyName(20, "ScanProfileManager 1")
		Me.ImgToolBar.Images.SetKeyName(21, "builtin")
		Me.ImgToolBar.Images.SetKeyName(22, "ARKHIVE1")
		Me.ImgToolBar.Images.SetKeyName(23, "ARKHIVE11")
		Me.ImgToolBar.Images.SetKeyName(24, "ARKHIVE2")
		Me.ImgToolBar.Images.SetKeyName(25, "ARKHIVEold1")
		Me.ImgToolBar.Images.SetKeyName(26, "ARKHIVEt")
		Me.ImgToolBar.Images.SetKeyName(27, "UserProfileManager")
		Me.ImgToolBar.Images.SetKeyName(28, "ARKHIVE")
		Me.ImgToolBar.Images.SetKeyName(29, "Power Search1")
		Me.ImgToolBar.Images.SetKeyName(30, "Power Search2")
		Me.ImgToolBar.Images.SetKeyName(31, "Power Search3")
		Me.ImgToolBar.Images.SetKeyName(32, "Power Search")
		Me.ImgToolBar.Images.SetKeyName(33, "users")
		'
		'SbrMain
		'
		Me.SbrMain.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.SbrMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.WarningLabel, Me.filterStatus, Me.custom, Me.MessageLabel, Me.ProgressLabel})
		Me.SbrMain.Location = New System.Drawing.Point(0, 0)
		Me.SbrMain.Name = "SbrMain"
		Me.SbrMain.Size = New System.Drawing.Size(747, 22)
		Me.SbrMain.TabIndex = 1
		'
		'WarningLabel
		'
		Me.WarningLabel.AutoSize = False
		Me.WarningLabel.BackColor = System.Drawing.SystemColors.ButtonFace
		Me.WarningLabel.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
		Me.WarningLabel.BorderStyle = System.Windows.Forms.Border3DStyle.RaisedInner
		Me.WarningLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.WarningLabel.Image = CType(resources.GetObject("warn.Image"), System.Drawing.Image)
		Me.WarningLabel.Margin = New System.Windows.Forms.Padding(0)
		Me.WarningLabel.Name = "warn"
		Me.WarningLabel.Size = New System.Drawing.Size(100, 22)
		Me.WarningLabel.Tag = "warn"
		Me.WarningLabel.Text = " Canceled  "
		Me.WarningLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		Me.WarningLabel.ToolTipText = "The previous process has been canceled"
		Me.WarningLabel.Visible = False
		'
		'filterStatus
		'
		Me.filterStatus.AutoSize = False
		Me.filterStatus.BackColor = System.Drawing.SystemColors.ButtonFace
		Me.filterStatus.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
		Me.filterStatus.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.filterStatus.Image = CType(resources.GetObject("filterStatus.Image"), System.Drawing.Image)
		Me.filterStatus.Margin = New System.Windows.Forms.Padding(0)
		Me.filterStatus.Name = "filterStatus"
		Me.filterStatus.Size = New System.Drawing.Size(100, 22)
		Me.filterStatus.Tag = "filter"
		Me.filterStatus.Text = "  Filtered  "
		Me.filterStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		Me.filterStatus.Visible = False
		'
		'custom
		'
		Me.custom.AutoSize = False
		Me.custom.BackColor = System.Drawing.SystemColors.ButtonFace
		Me.custom.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
		Me.custom.BorderStyle = System.Windows.Forms.Border3DStyle.RaisedInner
		Me.custom.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.custom.Image = CType(resources.GetObject("custom.Image"), System.Drawing.Image)
		Me.custom.Margin = New System.Windows.Forms.Padding(0)
		Me.custom.Name = "custom"
		Me.custom.Size = New System.Drawing.Size(100, 22)
		Me.custom.Tag = "custom"
		Me.custom.Text = "  Customized  "
		Me.custom.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		Me.custom.Visible = False
		'
		'MessageLabel
		'
		Me.MessageLabel.AutoSize = False
		Me.MessageLabel.BackColor = System.Drawing.SystemColors.ButtonFace
		Me.MessageLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.MessageLabel.Margin = New System.Windows.Forms.Padding(0)
		Me.MessageLabel.Name = "msg"
		Me.MessageLabel.Size = New System.Drawing.Size(300, 22)
		Me.MessageLabel.Tag = "msg"
		Me.MessageLabel.Text = " Diaplaying Reports"
		Me.MessageLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'ProgressLabel
		'
		Me.ProgressLabel.AutoSize = False
		Me.ProgressLabel.BackColor = System.Drawing.SystemColors.ButtonFace
		Me.ProgressLabel.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
		Me.ProgressLabel.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
		Me.ProgressLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.ProgressLabel.Margin = New System.Windows.Forms.Padding(0)
		Me.ProgressLabel.Name = "pb"
		Me.ProgressLabel.Size = New System.Drawing.Size(100, 22)
		Me.ProgressLabel.Tag = "pb"
		Me.ProgressLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		Me.ProgressLabel.Visible = False
		'
		'TbrMain
		'
		Me.TbrMain.CanOverflow = False
		Me.TbrMain.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
		Me.TbrMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.newreports, Me._TbrMain_Button8, Me.builtin, Me._TbrMain_Button10, Me.PowerSearch, Me.ToolStripSeparator5, Me.powerexport, Me._TbrMain_Button12, Me._TbrMain_Button14, Me.ScanProfileManagerSeparator, Me.ScanProfileManager, Me.ToolStripSeparator3, Me.CollectUsers, Me.ARKHIVE, Me.ScanProfileManager111, Me.ToolStripSeparator4, Me.tools, Me._TbrMain_Button16, Me.print, Me._TbrMain_Button18, Me.HelpButton})
		Me.TbrMain.Location = New System.Drawing.Point(0, 24)
		Me.TbrMain.Name = "TbrMain"
		Me.TbrMain.Size = New System.Drawing.Size(747, 63)
		Me.TbrMain.TabIndex = 0
		'
		'newreports
		'
		Me.newreports.AutoSize = False
		Me.newreports.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.domains, Me.resourcesEx})
		Me.newreports.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me.newreports.Name = "newreports"
		Me.newreports.Size = New System.Drawing.Size(110, 60)
		Me.newreports.Tag = "newreports"
		Me.newreports.Text = "Standard Reports"
		Me.newreports.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		'
		'domains
		'
		Me.domains.Image = CType(resources.GetObject("domains.Image"), System.Drawing.Image)
		Me.domains.Name = "domains"
		Me.domains.Size = New System.Drawing.Size(192, 22)
		Me.domains.Tag = "domains"
		Me.domains.Text = "&Domains"
		'
		'resourcesEx
		'
		Me.resourcesEx.Image = CType(resources.GetObject("resourcesEx.Image"), System.Drawing.Image)
		Me.resourcesEx.Name = "resourcesEx"
		Me.resourcesEx.Size = New System.Drawing.Size(192, 22)
		Me.resourcesEx.Tag = "resources"
		Me.resourcesEx.Text = "Shares and &Resources"
		'
		'_TbrMain_Button8
		'
		Me._TbrMain_Button8.AutoSize = False
		Me._TbrMain_Button8.Name = "_TbrMain_Button8"
		Me._TbrMain_Button8.Size = New System.Drawing.Size(10, 50)
		'
		'builtin
		'
		Me.builtin.AutoSize = False
		Me.builtin.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tblBuiltinPermission, Me.tblBuiltinResource})
		Me.builtin.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me.builtin.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.builtin.Name = "builtin"
		Me.builtin.Size = New System.Drawing.Size(110, 60)
		Me.builtin.Tag = "builtin"
		Me.builtin.Text = "Built-in Reports"
		Me.builtin.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		'
		'tblBuiltinPermission
		'
		Me.tblBuiltinPermission.Image = CType(resources.GetObject("tblBuiltinPermission.Image"), System.Drawing.Image)
		Me.tblBuiltinPermission.Name = "tblBuiltinPermission"
		Me.tblBuiltinPermission.Size = New System.Drawing.Size(192, 22)
		Me.tblBuiltinPermission.Tag = "permission"
		Me.tblBuiltinPermission.Text = "Permissions"
		'
		'tblBuiltinResource
		'
		Me.tblBuiltinResource.Image = CType(resources.GetObject("tblBuiltinResource.Image"), System.Drawing.Image)
		Me.tblBuiltinResource.Name = "tblBuiltinResource"
		Me.tblBuiltinResource.Size = New System.Drawing.Size(192, 22)
		Me.tblBuiltinResource.Tag = "resource"
		Me.tblBuiltinResource.Text = "Shares and Resources"
		'
		'_TbrMain_Button10
		'
		Me._TbrMain_Button10.AutoSize = False
		Me._TbrMain_Button10.Name = "_TbrMain_Button10"
		Me._TbrMain_Button10.Size = New System.Drawing.Size(10, 50)
		'
		'PowerSearch
		'
		Me.PowerSearch.BackColor = System.Drawing.Color.Transparent
		Me.PowerSearch.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewSearchToolStripMenuItem, Me.AuditingSACLToolStripMenuItem, Me.SavedSearchesToolStripMenuItem})
		Me.PowerSearch.Image = CType(resources.GetObject("PowerSearch.Image"), System.Drawing.Image)
		Me.PowerSearch.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me.PowerSearch.ImageTransparentColor = System.Drawing.Color.Transparent
		Me.PowerSearch.Name = "PowerSearch"
		Me.PowerSearch.Size = New System.Drawing.Size(86, 60)
		Me.PowerSearch.Tag = ""
		Me.PowerSearch.Text = "Power Search"
		Me.PowerSearch.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		'
		'NewSearchToolStripMenuItem
		'
		Me.NewSearchToolStripMenuItem.Name = "NewSearchToolStripMenuItem"
		Me.NewSearchToolStripMenuItem.Size = New System.Drawing.Size(189, 22)
		Me.NewSearchToolStripMenuItem.Tag = "Power Search"
		Me.NewSearchToolStripMenuItem.Text = "Permissions (DACL)..."
		Me.NewSearchToolStripMenuItem.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'AuditingSACLToolStripMenuItem
		'
		Me.AuditingSACLToolStripMenuItem.Name = "AuditingSACLToolStripMenuItem"
		Me.AuditingSACLToolStripMenuItem.Size = New System.Drawing.Size(189, 22)
		Me.AuditingSACLToolStripMenuItem.Tag = "Power Search"
		Me.AuditingSACLToolStripMenuItem.Text = "Auditing (SACL)..."
		Me.AuditingSACLToolStripMenuItem.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'SavedSearchesToolStripMenuItem
		'
		Me.SavedSearchesToolStripMenuItem.Name = "SavedSearchesToolStripMenuItem"
		Me.SavedSearchesToolStripMenuItem.Size = New System.Drawing.Size(189, 22)
		Me.SavedSearchesToolStripMenuItem.Text = "Saved Search..."
		Me.SavedSearchesToolStripMenuItem.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'ToolStripSeparator5
		'
		Me.ToolStripSeparator5.AutoSize = False
		Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
		Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 63)
		'
		'powerexport
		'
		Me.powerexport.AutoSize = False
		Me.powerexport.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.builtinreports, Me.standardreports, Me._TbrMain_Button13_ButtonMenu3, Me.scheduledtasks})
		Me.powerexport.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me.powerexport.Name = "powerexport"
		Me.powerexport.Size = New System.Drawing.Size(110, 60)
		Me.powerexport.Tag = "powerexport"
		Me.powerexport.Text = "Power Export"
		Me.powerexport.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		'
		'builtinreports
		'
		Me.builtinreports.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BuiltinPermissionReports, Me.BuiltinResourceReports, Me.BuiltinUserReports, Me.BuiltinDomainReports})
		Me.builtinreports.Image = CType(resources.GetObject("builtinreports.Image"), System.Drawing.Image)
		Me.builtinreports.Name = "builtinreports"
		Me.builtinreports.Size = New System.Drawing.Size(182, 22)
		Me.builtinreports.Tag = "builtinreports"
		Me.builtinreports.Text = "Built-in Reports"
		'
		'BuiltinPermissionReports
		'
		Me.BuiltinPermissionReports.Image = CType(resources.GetObject("BuiltinPermissionReports.Image"), System.Drawing.Image)
		Me.BuiltinPermissionReports.Name = "BuiltinPermissionReports"
		Me.BuiltinPermissionReports.Size = New System.Drawing.Size(192, 22)
		Me.BuiltinPermissionReports.Tag = "builtinpermissionreports"
		Me.BuiltinPermissionReports.Text = "Permissions"
		'
		'BuiltinResourceReports
		'
		Me.BuiltinResourceReports.Image = CType(resources.GetObject("BuiltinResourceReports.Image"), System.Drawing.Image)
		Me.BuiltinResourceReports.Name = "BuiltinResourceReports"
		Me.BuiltinResourceReports.Size = New System.Drawing.Size(192, 22)
		Me.BuiltinResourceReports.Tag = "builtinresourcereports"
		Me.BuiltinResourceReports.Text = "Shares and Resources"
		'
		'BuiltinUserReports
		'
		Me.BuiltinUserReports.Image = CType(resources.GetObject("BuiltinUserReports.Image"), System.Drawing.Image)
		Me.BuiltinUserReports.Name = "BuiltinUserReports"
		Me.BuiltinUserReports.Size = New System.Drawing.Size(192, 22)
		Me.BuiltinUserReports.Tag = "builtinuserreports"
		Me.BuiltinUserReports.Text = "Users and Groups"
		Me.BuiltinUserReports.Visible = False
		'
		'BuiltinDomainReports
		'
		Me.BuiltinDomainReports.Image = CType(resources.GetObject("BuiltinDomainReports.Image"), System.Drawing.Image)
		Me.BuiltinDomainReports.Name = "BuiltinDomainReports"
		Me.BuiltinDomainReports.Size = New System.Drawing.Size(192, 22)
		Me.BuiltinDomainReports.Tag = "builtindomainreports"
		Me.BuiltinDomainReports.Text = "Domains"
		Me.BuiltinDomainReports.Visible = False
		'
		'standardreports
		'
		Me.standardreports.Image = CType(resources.GetObject("standardreports.Image"), System.Drawing.Image)
		Me.standardreports.Name = "standardreports"
		Me.standardreports.Size = New System.Drawing.Size(182, 22)
		Me.standardreports.Tag = "standardreports"
		Me.standardreports.Text = "Standard Reports..."
		'
		'_TbrMain_Button13_ButtonMenu3
		'
		Me._TbrMain_Button13_ButtonMenu3.Name = "_TbrMain_Button13_ButtonMenu3"
		Me._TbrMain_Button13_ButtonMenu3.Size = New System.Drawing.Size(179, 6)
		'
		'scheduledtasks
		'
		Me.scheduledtasks.Image = CType(resources.GetObject("scheduledtasks.Image"), System.Drawing.Image)
		Me.scheduledtasks.ImageTransparentColor = System.Drawing.Color.Transparent
		Me.scheduledtasks.Name = "scheduledtasks"
		Me.scheduledtasks.Size = New System.Drawing.Size(182, 22)
		Me.scheduledtasks.Tag = "scheduledtasks"
		Me.scheduledtasks.Text = "Scheduled Tasks..."
		'
		'_TbrMain_Button12
		'
		Me._TbrMain_Button12.AutoSize = False
		Me._TbrMain_Button12.Name = "_TbrMain_Button12"
		Me._TbrMain_Button12.Size = New System.Drawing.Size(10, 50)
		Me._TbrMain_Button12.Visible = False
		'
		'_TbrMain_Button14
		'
		Me._TbrMain_Button14.AutoSize = False
		Me._TbrMain_Button14.Name = "_TbrMain_Button14"
		Me._TbrMain_Button14.Size = New System.Drawing.Size(10, 50)
		Me._TbrMain_Button14.Visible = False
		'
		'ScanProfileManagerSeparator
		'
		Me.ScanProfileManagerSeparator.AutoSize = False
		Me.ScanProfileManagerSeparator.Name = "ToolStripSeparator6"
		Me.ScanProfileManagerSeparator.Size = New System.Drawing.Size(6, 63)
		'
		'ScanProfileManager
		'
		Me.ScanProfileManager.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem1, Me.ToolStripMenuItem3, Me.SharesToolStripMenuItem})
		Me.ScanProfileManager.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me.ScanProfileManager.ImageTransparentColor = System.Drawing.Color.Transparent
		Me.ScanProfileManager.Name = "ScanProfileManager"
		Me.ScanProfileManager.Size = New System.Drawing.Size(126, 60)
		Me.ScanProfileManager.Tag = "ScanProfileManager"
		Me.ScanProfileManager.Text = "Scan Profiles Manager"
		Me.ScanProfileManager.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		'
		'ToolStripMenuItem1
		'
		Me.ToolStripMenuItem1.Image = CType(resources.GetObject("ToolStripMenuItem1.Image"), System.Drawing.Image)
		Me.ToolStripMenuItem1.ImageTransparentColor = System.Drawing.Color.Transparent
		Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
		Me.ToolStripMenuItem1.ShortcutKeys = System.Windows.Forms.Keys.F9
		Me.ToolStripMenuItem1.Size = New System.Drawing.Size(195, 22)
		Me.ToolStripMenuItem1.Text = "Computers"
		'
		'ToolStripMenuItem3
		'
		Me.ToolStripMenuItem3.Image = CType(resources.GetObject("ToolStripMenuItem3.Image"), System.Drawing.Image)
		Me.ToolStripMenuItem3.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
		Me.ToolStripMenuItem3.ShortcutKeys = System.Windows.Forms.Keys.F10
		Me.ToolStripMenuItem3.Size = New System.Drawing.Size(195, 22)
		Me.ToolStripMenuItem3.Text = "Users and Groups"
		'
		'SharesToolStripMenuItem
		'
		Me.SharesToolStripMenuItem.Image = CType(resources.GetObject("SharesToolStripMenuItem.Image"), System.Drawing.Image)
		Me.SharesToolStripMenuItem.Name = "SharesToolStripMenuItem"
		Me.SharesToolStripMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F11
		Me.SharesToolStripMenuItem.Size = New System.Drawing.Size(195, 22)
		Me.SharesToolStripMenuItem.Text = "Shares"
		'
		'ToolStripSeparator3
		'
		Me.ToolStripSeparator3.AutoSize = False
		Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
		Me.ToolStripSeparator3.Size = New System.Drawing.Size(3, 53)
		'
		'CollectUsers
		'
		Me.CollectUsers.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
		Me.CollectUsers.Image = CType(resources.GetObject("CollectUsers.Image"), System.Drawing.Image)
		Me.CollectUsers.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.CollectUsers.Name = "CollectUsers"
		Me.CollectUsers.Size = New System.Drawing.Size(73, 60)
		Me.CollectUsers.Text = "Collect Users"
		Me.CollectUsers.Visible = False
		'
		'ARKHIVE
		'
		Me.ARKHIVE.AutoSize = False
		Me.ARKHIVE.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ArchiveBuiltinReportsMenuItem, Me.ArchiveStandardReportsMenuItem, Me.ArchiveMenuSeparator, Me.ArchiveSchedulesToolStripMenuItem, Me.CompareToolStripMenuItem, Me.HistoryToolStripMenuItem})
		Me.ARKHIVE.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me.ARKHIVE.ImageTransparentColor = System.Drawing.Color.Transparent
		Me.ARKHIVE.Name = "ARKHIVE"
		Me.ARKHIVE.Size = New System.Drawing.Size(109, 60)
		Me.ARKHIVE.Tag = "ARKHIVE"
		Me.ARKHIVE.Text = "Archive  Manager"
		Me.ARKHIVE.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.ARKHIVE.Visible = True
		'
		'ArchiveBuiltinReportsMenuItem
		'
		Me.ArchiveBuiltinReportsMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ArchivePermissionsMenuItem, Me.ArchiveResourcesMenuItem, Me.ArchiveUserGroupsMenuItem, Me.ArchiveDomainsMenuItem})
		Me.ArchiveBuiltinReportsMenuItem.Image = CType(resources.GetObject("ARKHiveBuiltinreportsMenuItem1.Image"), System.Drawing.Image)
		Me.ArchiveBuiltinReportsMenuItem.ImageTransparentColor = System.Drawing.Color.Transparent
		Me.ArchiveBuiltinReportsMenuItem.Name = "ARKHiveBuiltinreportsMenuItem1"
		Me.ArchiveBuiltinReportsMenuItem.Size = New System.Drawing.Size(203, 22)
		Me.ArchiveBuiltinReportsMenuItem.Tag = "builtinreports"
		Me.ArchiveBuiltinReportsMenuItem.Text = "Builtin Reports"
		'
		'ArchivePermissionsMenuItem
		'
		Me.ArchivePermissionsMenuItem.Image = CType(resources.GetObject("ARKHIVEPermissionMenuItem1.Image"), System.Drawing.Image)
		Me.ArchivePermissionsMenuItem.ImageTransparentColor = System.Drawing.Color.Transparent
		Me.ArchivePermissionsMenuItem.Name = "ARKHIVEPermissionMenuItem1"
		Me.ArchivePermissionsMenuItem.Size = New System.Drawing.Size(192, 22)
		Me.ArchivePermissionsMenuItem.Tag = "arkhivebuiltinpermissionreports"
		Me.ArchivePermissionsMenuItem.Text = "Permissions"
		'
		'ArchiveResourcesMenuItem
		'
		Me.ArchiveResourcesMenuItem.Image = CType(resources.GetObject("ARKHIVEResourcesMenuItem2.Image"), System.Drawing.Image)
		Me.ArchiveResourcesMenuItem.Name = "ARKHIVEResourcesMenuItem2"
		Me.ArchiveResourcesMenuItem.Size = New System.Drawing.Size(192, 22)
		Me.ArchiveResourcesMenuItem.Tag = "arkhivebuiltinresourcereports"
		Me.ArchiveResourcesMenuItem.Text = "Shares and Resources"
		'
		'ArchiveUserGroupsMenuItem
		'
		Me.ArchiveUserGroupsMenuItem.Image = CType(resources.GetObject("ARKHIVEUsergroupsMenuItem3.Image"), System.Drawing.Image)
		Me.ArchiveUserGroupsMenuItem.Name = "ARKHIVEUsergroupsMenuItem3"
		Me.ArchiveUserGroupsMenuItem.Size = New System.Drawing.Size(192, 22)
		Me.ArchiveUserGroupsMenuItem.Tag = "arkhivebuiltinusergroupreports"
		Me.ArchiveUserGroupsMenuItem.Text = "User and Groups"
		Me.ArchiveUserGroupsMenuItem.Visible = False
		'
		'ArchiveDomainsMenuItem
		'
		Me.ArchiveDomainsMenuItem.Image = CType(resources.GetObject("ARKHIVEDomainsMenuItem4.Image"), System.Drawing.Image)
		Me.ArchiveDomainsMenuItem.ImageTransparentColor = System.Drawing.Color.Transparent
		Me.ArchiveDomainsMenuItem.Name = "ARKHIVEDomainsMenuItem4"
		Me.ArchiveDomainsMenuItem.Size = New System.Drawing.Size(192, 22)
		Me.ArchiveDomainsMenuItem.Tag = "arkhivebuiltindomainreports"
		Me.ArchiveDomainsMenuItem.Text = "Domains"
		Me.ArchiveDomainsMenuItem.Visible = False
		'
		'ArchiveStandardReportsMenuItem
		'
		Me.ArchiveStandardReportsMenuItem.Image = CType(resources.GetObject("ARKHiveStandardReportsMenuItem1.Image"), System.Drawing.Image)
		Me.ArchiveStandardReportsMenuItem.ImageTransparentColor = System.Drawing.Color.Transparent
		Me.ArchiveStandardReportsMenuItem.Name = "ARKHiveStandardReportsMenuItem1"
		Me.ArchiveStandardReportsMenuItem.Size = New System.Drawing.Size(203, 22)
		Me.ArchiveStandardReportsMenuItem.Tag = "arkhivestandardreports"
		Me.ArchiveStandardReportsMenuItem.Text = "Standard Reports"
		'
		'ArchiveMenuSeparator
		'
		Me.ArchiveMenuSeparator.Name = "ToolStripSeparator7"
		Me.ArchiveMenuSeparator.Size = New System.Drawing.Size(200, 6)
		'
		'ArchiveSchedulesToolStripMenuItem
		'
		Me.ArchiveSchedulesToolStripMenuItem.Image = CType(resources.GetObject("ArchiveSchedulesToolStripMenuItem.Image"), System.Drawing.Image)
		Me.ArchiveSchedulesToolStripMenuItem.Name = "ArchiveSchedulesToolStripMenuItem"
		Me.ArchiveSchedulesToolStripMenuItem.Size = New System.Drawing.Size(203, 22)
		Me.ArchiveSchedulesToolStripMenuItem.Tag = "scheduledtasks"
		Me.ArchiveSchedulesToolStripMenuItem.Text = "Archive Scheduled Tasks"
		'
		'CompareToolStripMenuItem
		'
		Me.CompareToolStripMenuItem.Image = CType(resources.GetObject("CompareToolStripMenuItem.Image"), System.Drawing.Image)
		Me.CompareToolStripMenuItem.Name = "CompareToolStripMenuItem"
		Me.CompareToolStripMenuItem.Size = New System.Drawing.Size(203, 22)
		Me.CompareToolStripMenuItem.Text = "Compare"
		'
		'HistoryToolStripMenuItem
		'
		Me.HistoryToolStripMenuItem.Image = CType(resources.GetObject("HistoryToolStripMenuItem.Image"), System.Drawing.Image)
		Me.HistoryToolStripMenuItem.Name = "HistoryToolStripMenuItem"
		Me.HistoryToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.H), System.Windows.Forms.Keys)
		Me.HistoryToolStripMenuItem.Size = New System.Drawing.Size(203, 22)
		Me.HistoryToolStripMenuItem.Text = "History"
		'
		'ScanProfileManager111
		'
		Me.ScanProfileManager111.AutoSize = False
		Me.ScanProfileManager111.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me.ScanProfileManager111.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.ScanProfileManager111.Name = "ScanProfileManager111"
		Me.ScanProfileManager111.Size = New System.Drawing.Size(130, 60)
		Me.ScanProfileManager111.Tag = "ScanProfileManager111"
		Me.ScanProfileManager111.Text = "Scan Profiles Manager111"
		Me.ScanProfileManager111.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.ScanProfileManager111.Visible = False
		'
		'ToolStripSeparator4
		'
		Me.ToolStripSeparator4.AutoSize = False
		Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
		Me.ToolStripSeparator4.Size = New System.Drawing.Size(3, 53)
		Me.ToolStripSeparator4.Visible = False
		'
		'tools
		'
		Me.tools.AutoSize = False
		Me.tools.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.customize, Me._TbrMain_Button15_ButtonMenu2, Me.filter, Me._TbrMain_Button15_ButtonMenu4, Me.preview, Me._TbrMain_Button15_ButtonMenu6, Me.export, Me.exportplus, Me.printplus, Me._TbrMain_Button15_ButtonMenu10, Me.schedule, Me.compare, Me.customreport, Me._TbrMain_Button15_ButtonMenu14, Me.favorites})
		Me.tools.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me.tools.Name = "tools"
		Me.tools.Size = New System.Drawing.Size(79, 50)
		Me.tools.Tag = "tools"
		Me.tools.Text = "Tools"
		Me.tools.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.tools.Visible = False
		'
		'customize
		'
		Me.customize.Name = "customize"
		Me.customize.Size = New System.Drawing.Size(157, 22)
		Me.customize.Tag = "customize"
		Me.customize.Text = "Customize"
		'
		'_TbrMain_Button15_ButtonMenu2
		'
		Me._TbrMain_Button15_ButtonMenu2.Name = "_TbrMain_Button15_ButtonMenu2"
		Me._TbrMain_Button15_ButtonMenu2.Size = New System.Drawing.Size(154, 6)
		'
		'filter
		'
		Me.filter.Name = "filter"
		Me.filter.Size = New System.Drawing.Size(157, 22)
		Me.filter.Tag = "filter"
		Me.filter.Text = "Filter"
		'
		'_TbrMain_Button15_ButtonMenu4
		'
		Me._TbrMain_Button15_ButtonMenu4.Name = "_TbrMain_Button15_ButtonMenu4"
		Me._TbrMain_Button15_ButtonMenu4.Size = New System.Drawing.Size(154, 6)
		'
		'preview
		'
		Me.preview.Name = "preview"
		Me.preview.Size = New System.Drawing.Size(157, 22)
		Me.preview.Tag = "preview"
		Me.preview.Text = "Preview"
		'
		'_TbrMain_Button15_ButtonMenu6
		'
		Me._TbrMain_Button15_ButtonMenu6.Name = "_TbrMain_Button15_ButtonMenu6"
		Me._TbrMain_Button15_ButtonMenu6.Size = New System.Drawing.Size(154, 6)
		'
		'export
		'
		Me.export.Name = "export"
		Me.export.Size = New System.Drawing.Size(157, 22)
		Me.export.Tag = "export"
		Me.export.Text = "Export"
		'
		'exportplus
		'
		Me.exportplus.Name = "exportplus"
		Me.exportplus.Size = New System.Drawing.Size(157, 22)
		Me.exportplus.Tag = "exportplus"
		Me.exportplus.Text = "Export+"
		'
		'printplus
		'
		Me.printplus.Name = "printplus"
		Me.printplus.Size = New System.Drawing.Size(157, 22)
		Me.printplus.Tag = "printplus"
		Me.printplus.Text = "Print+"
		'
		'_TbrMain_Button15_ButtonMenu10
		'
		Me._TbrMain_Button15_ButtonMenu10.Name = "_TbrMain_Button15_ButtonMenu10"
		Me._TbrMain_Button15_ButtonMenu10.Size = New System.Drawing.Size(154, 6)
		'
		'schedule
		'
		Me.schedule.Name = "schedule"
		Me.schedule.Size = New System.Drawing.Size(157, 22)
		Me.schedule.Tag = "schedule"
		Me.schedule.Text = "Schedule"
		Me.schedule.Visible = False
		'
		'compare
		'
		Me.compare.Name = "compare"
		Me.compare.Size = New System.Drawing.Size(157, 22)
		Me.compare.Tag = "compare"
		Me.compare.Text = "Compare"
		Me.compare.Visible = False
		'
		'customreport
		'
		Me.customreport.Enabled = False
		Me.customreport.Name = "customreport"
		Me.customreport.Size = New System.Drawing.Size(157, 22)
		Me.customreport.Tag = "customreport"
		Me.customreport.Text = "Custom Report"
		Me.customreport.Visible = False
		'
		'_TbrMain_Button15_ButtonMenu14
		'
		Me._TbrMain_Button15_ButtonMenu14.Name = "_TbrMain_Button15_ButtonMenu14"
		Me._TbrMain_Button15_ButtonMenu14.Size = New System.Drawing.Size(154, 6)
		Me._TbrMain_Button15_ButtonMenu14.Visible = False
		'
		'favorites
		'
		Me.favorites.Name = "favorites"
		Me.favorites.Size = New System.Drawing.Size(157, 22)
		Me.favorites.Tag = "favorites"
		Me.favorites.Text = "Favorites"
		'
		'_TbrMain_Button16
		'
		Me._TbrMain_Button16.AutoSize = False
		Me._TbrMain_Button16.Name = "_TbrMain_Button16"
		Me._TbrMain_Button16.Size = New System.Drawing.Size(10, 50)
		Me._TbrMain_Button16.Visible = False
		'
		'print
		'
		Me.print.AutoSize = False
		Me.print.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me.print.Name = "print"
		Me.print.Size = New System.Drawing.Size(66, 50)
		Me.print.Tag = "print"
		Me.print.Text = "Print"
		Me.print.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.print.Visible = False
		'
		'_TbrMain_Button18
		'
		Me._TbrMain_Button18.AutoSize = False
		Me._TbrMain_Button18.Name = "_TbrMain_Button18"
		Me._TbrMain_Button18.Size = New System.Drawing.Size(10, 50)
		Me._TbrMain_Button18.Visible = False
		'
		'HelpButton
		'
		Me.HelpButton.AutoSize = False
		Me.HelpButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me.HelpButton.Name = "help"
		Me.HelpButton.Size = New System.Drawing.Size(66, 50)
		Me.HelpButton.Tag = "help"
		Me.HelpButton.Text = "Help"
		Me.HelpButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.HelpButton.Visible = False
		'
		'BitmapImageList16x16
		'
		Me.BitmapImageList16x16.ImageStream = CType(resources.GetObject("iml16by16BMP.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.BitmapImageList16x16.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
		Me.BitmapImageList16x16.Images.SetKeyName(0, "video adapter info1")
		Me.BitmapImageList16x16.Images.SetKeyName(1, "monitor info")
		Me.BitmapImageList16x16.Images.SetKeyName(2, "disk drives1")
		Me.BitmapImageList16x16.Images.SetKeyName(3, "bios info")
		Me.BitmapImageList16x16.Images.SetKeyName(4, "physical memory1")
		Me.BitmapImageList16x16.Images.SetKeyName(5, "processors1")
		Me.BitmapImageList16x16.Images.SetKeyName(6, "summary1")
		Me.BitmapImageList16x16.Images.SetKeyName(7, "network protocols")
		Me.BitmapImageList16x16.Images.SetKeyName(8, "operating system configuration")
		Me.BitmapImageList16x16.Images.SetKeyName(9, "hot fixes")
		Me.BitmapImageList16x16.Images.SetKeyName(10, "login profiles1")
		Me.BitmapImageList16x16.Images.SetKeyName(11, "network adapters1")
		Me.BitmapImageList16x16.Images.SetKeyName(12, "ip configuration1")
		Me.BitmapImageList16x16.Images.SetKeyName(13, "files1")
		Me.BitmapImageList16x16.Images.SetKeyName(14, "folders1")
		Me.BitmapImageList16x16.Images.SetKeyName(15, "appinstalled")
		Me.BitmapImageList16x16.Images.SetKeyName(16, "datasrc1")
		Me.BitmapImageList16x16.Images.SetKeyName(17, "domains2")
		Me.BitmapImageList16x16.Images.SetKeyName(18, "policies1")
		Me.BitmapImageList16x16.Images.SetKeyName(19, "events")
		Me.BitmapImageList16x16.Images.SetKeyName(20, "scales")
		Me.BitmapImageList16x16.Images.SetKeyName(21, "stand")
		Me.BitmapImageList16x16.Images.SetKeyName(22, "control")
		Me.BitmapImageList16x16.Images.SetKeyName(23, "props1")
		Me.BitmapImageList16x16.Images.SetKeyName(24, "priv1")
		Me.BitmapImageList16x16.Images.SetKeyName(25, "key3")
		Me.BitmapImageList16x16.Images.SetKeyName(26, "diskshare1")
		Me.BitmapImageList16x16.Images.SetKeyName(27, "use1")
		Me.BitmapImageList16x16.Images.SetKeyName(28, "printshare")
		Me.BitmapImageList16x16.Images.SetKeyName(29, "othershare")
		Me.BitmapImageList16x16.Images.SetKeyName(30, "printers1")
		Me.BitmapImageList16x16.Images.SetKeyName(31, "repl")
		Me.BitmapImageList16x16.Images.SetKeyName(32, "custom")
		Me.BitmapImageList16x16.Images.SetKeyName(33, "eventlog_old")
		Me.BitmapImageList16x16.Images.SetKeyName(34, "disks1")
		Me.BitmapImageList16x16.Images.SetKeyName(35, "schedule1")
		Me.BitmapImageList16x16.Images.SetKeyName(36, "openfiles1")
		Me.BitmapImageList16x16.Images.SetKeyName(37, "openfiles")
		Me.BitmapImageList16x16.Images.SetKeyName(38, "instapplications")
		Me.BitmapImageList16x16.Images.SetKeyName(39, "builtin")
		Me.BitmapImageList16x16.Images.SetKeyName(40, "newreports")
		Me.BitmapImageList16x16.Images.SetKeyName(41, "systeminfo")
		Me.BitmapImageList16x16.Images.SetKeyName(42, "report")
		Me.BitmapImageList16x16.Images.SetKeyName(43, "audit1")
		Me.BitmapImageList16x16.Images.SetKeyName(44, "password-old")
		Me.BitmapImageList16x16.Images.SetKeyName(45, "ipsecurity1")
		Me.BitmapImageList16x16.Images.SetKeyName(46, "userright1")
		Me.BitmapImageList16x16.Images.SetKeyName(47, "lockout1")
		Me.BitmapImageList16x16.Images.SetKeyName(48, "systemex1")
		Me.BitmapImageList16x16.Images.SetKeyName(49, "backup1")
		Me.BitmapImageList16x16.Images.SetKeyName(50, "Users and Groups1")
		Me.BitmapImageList16x16.Images.SetKeyName(51, "Shares and Resources")
		Me.BitmapImageList16x16.Images.SetKeyName(52, "Domains1")
		Me.BitmapImageList16x16.Images.SetKeyName(53, "Permissions1")
		Me.BitmapImageList16x16.Images.SetKeyName(54, "singleuser1")
		Me.BitmapImageList16x16.Images.SetKeyName(55, "users1")
		Me.BitmapImageList16x16.Images.SetKeyName(56, "security")
		Me.BitmapImageList16x16.Images.SetKeyName(57, "eventlog1")
		Me.BitmapImageList16x16.Images.SetKeyName(58, "secoptions1")
		Me.BitmapImageList16x16.Images.SetKeyName(59, "disks")
		Me.BitmapImageList16x16.Images.SetKeyName(60, "password")
		Me.BitmapImageList16x16.Images.SetKeyName(61, "environmentrpt")
		Me.BitmapImageList16x16.Images.SetKeyName(62, "rasinforpt")
		Me.BitmapImageList16x16.Images.SetKeyName(63, "singleuser2")
		Me.BitmapImageList16x16.Images.SetKeyName(64, "users2")
		Me.BitmapImageList16x16.Images.SetKeyName(65, "users3")
		Me.BitmapImageList16x16.Images.SetKeyName(66, "priv2")
		Me.BitmapImageList16x16.Images.SetKeyName(67, "key1")
		Me.BitmapImageList16x16.Images.SetKeyName(68, "summary")
		Me.BitmapImageList16x16.Images.SetKeyName(69, "props")
		Me.BitmapImageList16x16.Images.SetKeyName(70, "priv")
		Me.BitmapImageList16x16.Images.SetKeyName(71, "users")
		Me.BitmapImageList16x16.Images.SetKeyName(72, "singleuser")
		Me.BitmapImageList16x16.Images.SetKeyName(73, "login profiles34")
		Me.BitmapImageList16x16.Images.SetKeyName(74, "printers3")
		Me.BitmapImageList16x16.Images.SetKeyName(75, "ip configuration45")
		Me.BitmapImageList16x16.Images.SetKeyName(76, "diskshare2")
		Me.BitmapImageList16x16.Images.SetKeyName(77, "diskshare")
		Me.BitmapImageList16x16.Images.SetKeyName(78, "printers")
		Me.BitmapImageList16x16.Images.SetKeyName(79, "key")
		Me.BitmapImageList16x16.Images.SetKeyName(80, "datasrc_ol")
		Me.BitmapImageList16x16.Images.SetKeyName(81, "schedule")
		Me.BitmapImageList16x16.Images.SetKeyName(82, "audit")
		Me.BitmapImageList16x16.Images.SetKeyName(83, "userright")
		Me.BitmapImageList16x16.Images.SetKeyName(84, "folders")
		Me.BitmapImageList16x16.Images.SetKeyName(85, "secoptions")
		Me.BitmapImageList16x16.Images.SetKeyName(86, "systemex")
		Me.BitmapImageList16x16.Images.SetKeyName(87, "datasrc")
		Me.BitmapImageList16x16.Images.SetKeyName(88, "use")
		Me.BitmapImageList16x16.Images.SetKeyName(89, "policies")
		Me.BitmapImageList16x16.Images.SetKeyName(90, "regedit")
		Me.BitmapImageList16x16.Images.SetKeyName(91, "Users and Groups")
		Me.BitmapImageList16x16.Images.SetKeyName(92, "files")
		Me.BitmapImageList16x16.Images.SetKeyName(93, "printshare1")
		Me.BitmapImageList16x16.Images.SetKeyName(94, "eventlog")
		Me.BitmapImageList16x16.Images.SetKeyName(95, "backup")
		Me.BitmapImageList16x16.Images.SetKeyName(96, "Permissions25")
		Me.BitmapImageList16x16.Images.SetKeyName(97, "services")
		Me.BitmapImageList16x16.Images.SetKeyName(98, "ipsecurity")
		Me.BitmapImageList16x16.Images.SetKeyName(99, "disk drives")
		Me.BitmapImageList16x16.Images.SetKeyName(100, "printshare1")
		Me.BitmapImageList16x16.Images.SetKeyName(101, "wmi")
		Me.BitmapImageList16x16.Images.SetKeyName(102, "domains455")
		Me.BitmapImageList16x16.Images.SetKeyName(103, "video adapter info")
		Me.BitmapImageList16x16.Images.SetKeyName(104, "lockout45")
		Me.BitmapImageList16x16.Images.SetKeyName(105, "lockout")
		Me.BitmapImageList16x16.Images.SetKeyName(106, "network adapters33")
		Me.BitmapImageList16x16.Images.SetKeyName(107, "network adapters")
		Me.BitmapImageList16x16.Images.SetKeyName(108, "domains")
		Me.BitmapImageList16x16.Images.SetKeyName(109, "physical memory")
		Me.BitmapImageList16x16.Images.SetKeyName(110, "processors")
		Me.BitmapImageList16x16.Images.SetKeyName(111, "login profiles")
		Me.BitmapImageList16x16.Images.SetKeyName(112, "ip configuration")
		Me.BitmapImageList16x16.Images.SetKeyName(113, "computerinfo")
		Me.BitmapImageList16x16.Images.SetKeyName(114, "Envinfo")
		Me.BitmapImageList16x16.Images.SetKeyName(115, "newprinter")
		Me.BitmapImageList16x16.Images.SetKeyName(116, "statuscuurent")
		Me.BitmapImageList16x16.Images.SetKeyName(117, "Ieexplorer")
		Me.BitmapImageList16x16.Images.SetKeyName(118, "displayconfigu")
		Me.BitmapImageList16x16.Images.SetKeyName(119, "hardwareinfonew")
		Me.BitmapImageList16x16.Images.SetKeyName(120, "netconfigu")
		Me.BitmapImageList16x16.Images.SetKeyName(121, "osconfigu")
		Me.BitmapImageList16x16.Images.SetKeyName(122, "ShareandResource")
		Me.BitmapImageList16x16.Images.SetKeyName(123, "Permissions")
		'
		'ImageList64x64
		'
		Me.ImageList64x64.ImageStream = CType(resources.GetObject("iml64by64.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.ImageList64x64.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
		Me.ImageList64x64.Images.SetKeyName(0, "user")
		Me.ImageList64x64.Images.SetKeyName(1, "help")
		Me.ImageList64x64.Images.SetKeyName(2, "options")
		Me.ImageList64x64.Images.SetKeyName(3, "print")
		Me.ImageList64x64.Images.SetKeyName(4, "resource1")
		Me.ImageList64x64.Images.SetKeyName(5, "resource")
		Me.ImageList64x64.Images.SetKeyName(6, "service")
		Me.ImageList64x64.Images.SetKeyName(7, "event")
		Me.ImageList64x64.Images.SetKeyName(8, "preview2")
		Me.ImageList64x64.Images.SetKeyName(9, "preview")
		Me.ImageList64x64.Images.SetKeyName(10, "domain")
		Me.ImageList64x64.Images.SetKeyName(11, "print_disabled")
		Me.ImageList64x64.Images.SetKeyName(12, "preview_disabled")
		Me.ImageList64x64.Images.SetKeyName(13, "options_disabled")
		Me.ImageList64x64.Images.SetKeyName(14, "filter")
		Me.ImageList64x64.Images.SetKeyName(15, "fav")
		'
		'img13by13
		'
		Me.img13by13.ImageStream = CType(resources.GetObject("img13by13.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.img13by13.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
		Me.img13by13.Images.SetKeyName(0, "")
		'
		'img16by16
		'
		Me.img16by16.ImageStream = CType(resources.GetObject("img16by16.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.img16by16.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
		Me.img16by16.Images.SetKeyName(0, "computers")
		Me.img16by16.Images.SetKeyName(1, "report")
		Me.img16by16.Images.SetKeyName(2, "new")
		Me.img16by16.Images.SetKeyName(3, "refresh1")
		Me.img16by16.Images.SetKeyName(4, "export_old")
		Me.img16by16.Images.SetKeyName(5, "ipsecurity")
		Me.img16by16.Images.SetKeyName(6, "password")
		Me.img16by16.Images.SetKeyName(7, "lockout")
		Me.img16by16.Images.SetKeyName(8, "saasanam")
		Me.img16by16.Images.SetKeyName(9, "key")
		Me.img16by16.Images.SetKeyName(10, "printer")
		Me.img16by16.Images.SetKeyName(11, "print")
		Me.img16by16.Images.SetKeyName(12, "props")
		Me.img16by16.Images.SetKeyName(13, "net1")
		Me.img16by16.Images.SetKeyName(14, "preview_old")
		Me.img16by16.Images.SetKeyName(15, "event")
		Me.img16by16.Images.SetKeyName(16, "net")
		Me.img16by16.Images.SetKeyName(17, "computer")
		Me.img16by16.Images.SetKeyName(18, "user")
		Me.img16by16.Images.SetKeyName(19, "share")
		Me.img16by16.Images.SetKeyName(20, "share1")
		Me.img16by16.Images.SetKeyName(21, "users12")
		Me.img16by16.Images.SetKeyName(22, "close_all")
		Me.img16by16.Images.SetKeyName(23, "minimize_all")
		Me.img16by16.Images.SetKeyName(24, "service")
		Me.img16by16.Images.SetKeyName(25, "restore_all")
		Me.img16by16.Images.SetKeyName(26, "print_setup")
		Me.img16by16.Images.SetKeyName(27, "props1")
		Me.img16by16.Images.SetKeyName(28, "torch")
		Me.img16by16.Images.SetKeyName(29, "computererror")
		Me.img16by16.Images.SetKeyName(30, "stand")
		Me.img16by16.Images.SetKeyName(31, "domainerror")
		Me.img16by16.Images.SetKeyName(32, "custom")
		Me.img16by16.Images.SetKeyName(33, "filter_old")
		Me.img16by16.Images.SetKeyName(34, "filterold1")
		Me.img16by16.Images.SetKeyName(35, "customize")
		Me.img16by16.Images.SetKeyName(36, "exportplus")
		Me.img16by16.Images.SetKeyName(37, "printplus")
		Me.img16by16.Images.SetKeyName(38, "favorites")
		Me.img16by16.Images.SetKeyName(39, "warn")
		Me.img16by16.Images.SetKeyName(40, "clock")
		Me.img16by16.Images.SetKeyName(41, "unchecked1")
		Me.img16by16.Images.SetKeyName(42, "checked1")
		Me.img16by16.Images.SetKeyName(43, "greencomputersel")
		Me.img16by16.Images.SetKeyName(44, "greencomputer")
		Me.img16by16.Images.SetKeyName(45, "dots")
		Me.img16by16.Images.SetKeyName(46, "dotsexp")
		Me.img16by16.Images.SetKeyName(47, "branch_old")
		Me.img16by16.Images.SetKeyName(48, "value")
		Me.img16by16.Images.SetKeyName(49, "error")
		Me.img16by16.Images.SetKeyName(50, "cancelled")
		Me.img16by16.Images.SetKeyName(51, "export1")
		Me.img16by16.Images.SetKeyName(52, "preview1")
		Me.img16by16.Images.SetKeyName(53, "branch")
		Me.img16by16.Images.SetKeyName(54, "systeminfo")
		Me.img16by16.Images.SetKeyName(55, "preview3")
		Me.img16by16.Images.SetKeyName(56, "filter2")
		Me.img16by16.Images.SetKeyName(57, "email")
		Me.img16by16.Images.SetKeyName(58, "find")
		Me.img16by16.Images.SetKeyName(59, "filter1")
		Me.img16by16.Images.SetKeyName(60, "refresh")
		Me.img16by16.Images.SetKeyName(61, "filter")
		Me.img16by16.Images.SetKeyName(62, "export")
		Me.img16by16.Images.SetKeyName(63, "preview")
		Me.img16by16.Images.SetKeyName(64, "Forest")
		Me.img16by16.Images.SetKeyName(65, "checkednew")
		Me.img16by16.Images.SetKeyName(66, "uncheckednew")
		Me.img16by16.Images.SetKeyName(67, "line")
		Me.img16by16.Images.SetKeyName(68, "users")
		'
		'ImgEvent
		'
		Me.ImgEvent.ImageStream = CType(resources.GetObject("ImgEvent.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.ImgEvent.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
		Me.ImgEvent.Images.SetKeyName(0, "application1")
		Me.ImgEvent.Images.SetKeyName(1, "security1")
		Me.ImgEvent.Images.SetKeyName(2, "system1")
		Me.ImgEvent.Images.SetKeyName(3, "backup1")
		Me.ImgEvent.Images.SetKeyName(4, "system")
		Me.ImgEvent.Images.SetKeyName(5, "application")
		Me.ImgEvent.Images.SetKeyName(6, "backup")
		Me.ImgEvent.Images.SetKeyName(7, "security")
		'
		'ImgPolicy
		'
		Me.ImgPolicy.ImageStream = CType(resources.GetObject("ImgPolicy.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.ImgPolicy.TransparentColor = System.Drawing.Color.Transparent
		Me.ImgPolicy.Images.SetKeyName(0, "ipsecurity1")
		Me.ImgPolicy.Images.SetKeyName(1, "secoptions_old")
		Me.ImgPolicy.Images.SetKeyName(2, "password_old")
		Me.ImgPolicy.Images.SetKeyName(3, "lockout1")
		Me.ImgPolicy.Images.SetKeyName(4, "audit_old")
		Me.ImgPolicy.Images.SetKeyName(5, "userright1")
		Me.ImgPolicy.Images.SetKeyName(6, "password")
		Me.ImgPolicy.Images.SetKeyName(7, "secoptions1")
		Me.ImgPolicy.Images.SetKeyName(8, "audit1")
		Me.ImgPolicy.Images.SetKeyName(9, "secoptions")
		Me.ImgPolicy.Images.SetKeyName(10, "audit")
		Me.ImgPolicy.Images.SetKeyName(11, "userright")
		Me.ImgPolicy.Images.SetKeyName(12, "ipsecurity")
		Me.ImgPolicy.Images.SetKeyName(13, "lockout45")
		Me.ImgPolicy.Images.SetKeyName(14, "lockout55")
		Me.ImgPolicy.Images.SetKeyName(15, "lockout")
		'
		'MainMenu1
		'
		Me.MainMenu1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MnuFile, Me.MnuReport, Me.MnuToolS, Me.MnuView, Me.MnuWindow, Me.HelpMenuItem})
		Me.MainMenu1.Location = New System.Drawing.Point(0, 0)
		Me.MainMenu1.MdiWindowListItem = Me.MnuWindow
		Me.MainMenu1.Name = "MainMenu1"
		Me.MainMenu1.Size = New System.Drawing.Size(747, 24)
		Me.MainMenu1.TabIndex = 5
		'
		'MnuFile
		'
		Me.MnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MnuReportRefresh, Me.MnuReportPrint, Me.MnuReportSep1, Me.MnuReportExit})
		Me.MnuFile.MergeAction = System.Windows.Forms.MergeAction.Remove
		Me.MnuFile.Name = "MnuFile"
		Me.MnuFile.Size = New System.Drawing.Size(35, 20)
		Me.MnuFile.Text = "&File"
		'
		'MnuReportRefresh
		'
		Me.MnuReportRefresh.Image = CType(resources.GetObject("MnuReportRefresh.Image"), System.Drawing.Image)
		Me.MnuReportRefresh.ImageTransparentColor = System.Drawing.Color.Transparent
		Me.MnuReportRefresh.Name = "MnuReportRefresh"
		Me.MnuReportRefresh.Size = New System.Drawing.Size(193, 22)
		Me.MnuReportRefresh.Text = "&Refresh"
		'
		'MnuReportPrint
		'
		Me.MnuReportPrint.Image = CType(resources.GetObject("MnuReportPrint.Image"), System.Drawing.Image)
		Me.MnuReportPrint.ImageTransparentColor = System.Drawing.Color.Transparent
		Me.MnuReportPrint.Name = "MnuReportPrint"
		Me.MnuReportPrint.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.P), System.Windows.Forms.Keys)
		Me.MnuReportPrint.Size = New System.Drawing.Size(193, 22)
		Me.MnuReportPrint.Text = "&Print / Preview"
		'
		'MnuReportSep1
		'
		Me.MnuReportSep1.Name = "MnuReportSep1"
		Me.MnuReportSep1.Size = New System.Drawing.Size(190, 6)
		'
		'MnuReportExit
		'
		Me.MnuReportExit.Name = "MnuReportExit"
		Me.MnuReportExit.Size = New System.Drawing.Size(193, 22)
		Me.MnuReportExit.Text = "E&xit"
		'
		'MnuReport
		'
		Me.MnuReport.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MnuNewReports, Me.MnuNewDomains, Me.MnuNewResources})
		Me.MnuReport.MergeAction = System.Windows.Forms.MergeAction.Remove
		Me.MnuReport.Name = "MnuReport"
		Me.MnuReport.Size = New System.Drawing.Size(57, 20)
		Me.MnuReport.Text = "&Reports"
		'
		'MnuNewReports
		'
		Me.MnuNewReports.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuBuiltinPermission, Me.mnuBuiltinResource})
		Me.MnuNewReports.Image = CType(resources.GetObject("MnuNewReports.Image"), System.Drawing.Image)
		Me.MnuNewReports.Name = "MnuNewReports"
		Me.MnuNewReports.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.B), System.Windows.Forms.Keys)
		Me.MnuNewReports.Size = New System.Drawing.Size(231, 22)
		Me.MnuNewReports.Text = "&Built-in Reports"
		'
		'mnuBuiltinPermission
		'
		Me.mnuBuiltinPermission.Image = CType(resources.GetObject("mnuBuiltinPermission.Image"), System.Drawing.Image)
		Me.mnuBuiltinPermission.Name = "mnuBuiltinPermission"
		Me.mnuBuiltinPermission.Size = New System.Drawing.Size(192, 22)
		Me.mnuBuiltinPermission.Tag = "permission"
		Me.mnuBuiltinPermission.Text = "&Permissions"
		'
		'mnuBuiltinResource
		'
		Me.mnuBuiltinResource.Image = CType(resources.GetObject("mnuBuiltinResource.Image"), System.Drawing.Image)
		Me.mnuBuiltinResource.Name = "mnuBuiltinResource"
		Me.mnuBuiltinResource.Size = New System.Drawing.Size(192, 22)
		Me.mnuBuiltinResource.Tag = "resource"
		Me.mnuBuiltinResource.Text = "Shares and &Resources"
		'
		'MnuNewDomains
		'
		Me.MnuNewDomains.Image = CType(resources.GetObject("MnuNewDomains.Image"), System.Drawing.Image)
		Me.MnuNewDomains.Name = "MnuNewDomains"
		Me.MnuNewDomains.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.D), System.Windows.Forms.Keys)
		Me.MnuNewDomains.Size = New System.Drawing.Size(231, 22)
		Me.MnuNewDomains.Text = "&Domains"
		'
		'MnuNewResources
		'
		Me.MnuNewResources.Image = CType(resources.GetObject("MnuNewResources.Image"), System.Drawing.Image)
		Me.MnuNewResources.Name = "MnuNewResources"
		Me.MnuNewResources.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.R), System.Windows.Forms.Keys)
		Me.MnuNewResources.Size = New System.Drawing.Size(231, 22)
		Me.MnuNewResources.Text = "Shares and &Resources"
		'
		'MnuToolS
		'
		Me.MnuToolS.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MnuToolCustomize, Me.MnuToolSep1, Me.MnuToolFilter, Me.MnuToolSep2, Me.MnuToolExport, Me.MnuToolSep3, Me.EmailToolStripMenuItem, Me.MnuToolSep4, Me.MnuToolScanProfiles, Me.MnuToolSep5, Me.ConfigurationSettingsToolStripMenuItem, Me.ConfigurationWizardToolStripMenuItem})
		Me.MnuToolS.MergeAction = System.Windows.Forms.MergeAction.Remove
		Me.MnuToolS.Name = "MnuToolS"
		Me.MnuToolS.ShortcutKeys = System.Windows.Forms.Keys.F2
		Me.MnuToolS.Size = New System.Drawing.Size(44, 20)
		Me.MnuToolS.Text = "&Tools"
		'
		'MnuToolCustomize
		'
		Me.MnuToolCustomize.Name = "MnuToolCustomize"
		Me.MnuToolCustomize.ShortcutKeys = System.Windows.Forms.Keys.F2
		Me.MnuToolCustomize.Size = New System.Drawing.Size(192, 22)
		Me.MnuToolCustomize.Text = "&Customize"
		'
		'MnuToolSep1
		'
		Me.MnuToolSep1.Name = "MnuToolSep1"
		Me.MnuToolSep1.Size = New System.Drawing.Size(189, 6)
		'
		'MnuToolFilter
		'
		Me.MnuToolFilter.Image = CType(resources.GetObject("MnuToolFilter.Image"), System.Drawing.Image)
		Me.MnuToolFilter.Name = "MnuToolFilter"
		Me.MnuToolFilter.ShortcutKeys = System.Windows.Forms.Keys.F3
		Me.MnuToolFilter.Size = New System.Drawing.Size(192, 22)
		Me.MnuToolFilter.Text = "&Filter"
		'
		'MnuToolSep2
		'
		Me.MnuToolSep2.Name = "MnuToolSep2"
		Me.MnuToolSep2.Size = New System.Drawing.Size(189, 6)
		'
		'MnuToolExport
		'
		Me.MnuToolExport.Image = CType(resources.GetObject("MnuToolExport.Image"), System.Drawing.Image)
		Me.MnuToolExport.Name = "MnuToolExport"
		Me.MnuToolExport.ShortcutKeys = System.Windows.Forms.Keys.F7
		Me.MnuToolExport.Size = New System.Drawing.Size(192, 22)
		Me.MnuToolExport.Text = "&Export"
		'
		'MnuToolSep3
		'
		Me.MnuToolSep3.Name = "MnuToolSep3"
		Me.MnuToolSep3.Size = New System.Drawing.Size(189, 6)
		Me.MnuToolSep3.Visible = False
		'
		'EmailToolStripMenuItem
		'
		Me.EmailToolStripMenuItem.Image = CType(resources.GetObject("EmailToolStripMenuItem.Image"), System.Drawing.Image)
		Me.EmailToolStripMenuItem.Name = "EmailToolStripMenuItem"
		Me.EmailToolStripMenuItem.Size = New System.Drawing.Size(192, 22)
		Me.EmailToolStripMenuItem.Tag = "email"
		Me.EmailToolStripMenuItem.Text = "&E-mail"
		Me.EmailToolStripMenuItem.Visible = False
		'
		'MnuToolSep4
		'
		Me.MnuToolSep4.Name = "ToolStripSeparator8"
		Me.MnuToolSep4.Size = New System.Drawing.Size(189, 6)
		'
		'MnuToolScanProfiles
		'
		Me.MnuToolScanProfiles.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ComputersToolStripMenuItem, Me.UsersAndGroupsToolStripMenuItem, Me.SharesToolStripMenuItem1})
		Me.MnuToolScanProfiles.Image = CType(resources.GetObject("MnuToolScanProfiles.Image"), System.Drawing.Image)
		Me.MnuToolScanProfiles.Name = "MnuToolScanProfiles"
		Me.MnuToolScanProfiles.Size = New System.Drawing.Size(192, 22)
		Me.MnuToolScanProfiles.Text = "Scan &Profiles Manager"
		'
		'ComputersToolStripMenuItem
		'
		Me.ComputersToolStripMenuItem.Image = CType(resources.GetObject("ToolStripMenuItem2.Image"), System.Drawing.Image)
		Me.ComputersToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Transparent
		Me.ComputersToolStripMenuItem.Name = "ToolStripMenuItem2"
		Me.ComputersToolStripMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F9
		Me.ComputersToolStripMenuItem.Size = New System.Drawing.Size(195, 22)
		Me.ComputersToolStripMenuItem.Text = "Computers"
		'
		'UsersAndGroupsToolStripMenuItem
		'
		Me.UsersAndGroupsToolStripMenuItem.Image = CType(resources.GetObject("ToolStripMenuItem4.Image"), System.Drawing.Image)
		Me.UsersAndGroupsToolStripMenuItem.Name = "ToolStripMenuItem4"
		Me.UsersAndGroupsToolStripMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F10
		Me.UsersAndGroupsToolStripMenuItem.Size = New System.Drawing.Size(195, 22)
		Me.UsersAndGroupsToolStripMenuItem.Text = "Users and Groups"
		'
		'SharesToolStripMenuItem1
		'
		Me.SharesToolStripMenuItem1.Image = CType(resources.GetObject("SharesToolStripMenuItem1.Image"), System.Drawing.Image)
		Me.SharesToolStripMenuItem1.Name = "SharesToolStripMenuItem1"
		Me.SharesToolStripMenuItem1.ShortcutKeys = System.Windows.Forms.Keys.F11
		Me.SharesToolStripMenuItem1.Size = New System.Drawing.Size(195, 22)
		Me.SharesToolStripMenuItem1.Text = "Shares"
		'
		'MnuToolSep5
		'
		Me.MnuToolSep5.Name = "ToolStripSeparator9"
		Me.MnuToolSep5.Size = New System.Drawing.Size(189, 6)
		'
		'ConfigurationSettingsToolStripMenuItem
		'
		Me.ConfigurationSettingsToolStripMenuItem.Image = CType(resources.GetObject("ConfigurationSettingsToolStripMenuItem.Image"), System.Drawing.Image)
		Me.ConfigurationSettingsToolStripMenuItem.Name = "ConfigurationSettingsToolStripMenuItem"
		Me.ConfigurationSettingsToolStripMenuItem.Size = New System.Drawing.Size(192, 22)
		Me.ConfigurationSettingsToolStripMenuItem.Text = "Configuration Settings"
		'
		'ConfigurationWizardToolStripMenuItem
		'
		Me.ConfigurationWizardToolStripMenuItem.Name = "ConfigurationWizardToolStripMenuItem"
		Me.ConfigurationWizardToolStripMenuItem.Size = New System.Drawing.Size(192, 22)
		Me.ConfigurationWizardToolStripMenuItem.Text = "Configuration Wizard"
		'
		'MnuView
		'
		Me.MnuView.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MnuViewTree, Me.mnuActionPane, Me.MnuViewToolbar, Me.StartupWizardMenuItem})
		Me.MnuView.MergeAction = System.Windows.Forms.MergeAction.Remove
		Me.MnuView.Name = "MnuView"
		Me.MnuView.Size = New System.Drawing.Size(41, 20)
		Me.MnuView.Text = "&View"
		'
		'MnuViewTree
		'
		Me.MnuViewTree.Name = "MnuViewTree"
		Me.MnuViewTree.Size = New System.Drawing.Size(186, 22)
		Me.MnuViewTree.Text = "&Show Tree"
		Me.MnuViewTree.Visible = False
		'
		'mnuActionPane
		'
		Me.mnuActionPane.Checked = True
		Me.mnuActionPane.CheckOnClick = True
		Me.mnuActionPane.CheckState = System.Windows.Forms.CheckState.Checked
		Me.mnuActionPane.Name = "mnuActionPane"
		Me.mnuActionPane.Size = New System.Drawing.Size(186, 22)
		Me.mnuActionPane.Text = "&Reports Pane"
		'
		'MnuViewToolbar
		'
		Me.MnuViewToolbar.Checked = True
		Me.MnuViewToolbar.CheckState = System.Windows.Forms.CheckState.Checked
		Me.MnuViewToolbar.Name = "MnuViewToolbar"
		Me.MnuViewToolbar.Size = New System.Drawing.Size(186, 22)
		Me.MnuViewToolbar.Text = "Show &Toolbar"
		Me.MnuViewToolbar.Visible = False
		'
		'StartupWizardMenuItem
		'
		Me.StartupWizardMenuItem.CheckOnClick = True
		Me.StartupWizardMenuItem.Name = "tsmnuShowWizard"
		Me.StartupWizardMenuItem.Size = New System.Drawing.Size(186, 22)
		Me.StartupWizardMenuItem.Text = "Show Startup Wizard"
		Me.StartupWizardMenuItem.Visible = False
		'
		'MnuWindow
		'
		Me.MnuWindow.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MnuWindowTileHoriz, Me.MnuWindowTileVert, Me.MnuWindowCascade, Me.MnuWindowArrange})
		Me.MnuWindow.MergeAction = System.Windows.Forms.MergeAction.Remove
		Me.MnuWindow.Name = "MnuWindow"
		Me.MnuWindow.Size = New System.Drawing.Size(57, 20)
		Me.MnuWindow.Text = "&Window"
		'
		'MnuWindowTileHoriz
		'
		Me.MnuWindowTileHoriz.Name = "MnuWindowTileHoriz"
		Me.MnuWindowTileHoriz.Size = New System.Drawing.Size(160, 22)
		Me.MnuWindowTileHoriz.Text = "Tile &Horizontally"
		'
		'MnuWindowTileVert
		'
		Me.MnuWindowTileVert.Name = "MnuWindowTileVert"
		Me.MnuWindowTileVert.Size = New System.Drawing.Size(160, 22)
		Me.MnuWindowTileVert.Text = "Tile &Vertically"
		'
		'MnuWindowCascade
		'
		Me.MnuWindowCascade.Name = "MnuWindowCascade"
		Me.MnuWindowCascade.Size = New System.Drawing.Size(160, 22)
		Me.MnuWindowCascade.Text = "&Cascade"
		'
		'MnuWindowArrange
		'
		Me.MnuWindowArrange.Name = "MnuWindowArrange"
		Me.MnuWindowArrange.Size = New System.Drawing.Size(160, 22)
		Me.MnuWindowArrange.Text = "Arrange &Icons"
		'
		'HelpMenuItem
		'
		Me.HelpMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MnuHelpContents, Me.MnuHelpSep1, Me.MnuHelpTips, Me.MnuHelpSep2, Me.MnuHelpReadMe, Me.MnuHelpSep3, Me.MnuHelpAbout})
		Me.HelpMenuItem.MergeAction = System.Windows.Forms.MergeAction.Remove
		Me.HelpMenuItem.Name = "MnuHelp"
		Me.HelpMenuItem.Size = New System.Drawing.Size(40, 20)
		Me.HelpMenuItem.Text = "&Help"
		'
		'MnuHelpContents
		'
		Me.MnuHelpContents.Image = CType(resources.GetObject("MnuHelpContents.Image"), System.Drawing.Image)
		Me.MnuHelpContents.Name = "MnuHelpContents"
		Me.MnuHelpContents.ShowShortcutKeys = False
		Me.MnuHelpContents.Size = New System.Drawing.Size(222, 22)
		Me.MnuHelpContents.Text = "&Contents"
		'
		'MnuHelpSep1
		'
		Me.MnuHelpSep1.Name = "MnuHelpSep1"
		Me.MnuHelpSep1.Size = New System.Drawing.Size(219, 6)
		Me.MnuHelpSep1.Visible = False
		'
		'MnuHelpTips
		'
		Me.MnuHelpTips.Name = "MnuHelpTips"
		Me.MnuHelpTips.Size = New System.Drawing.Size(222, 22)
		Me.MnuHelpTips.Text = "&Tips"
		Me.MnuHelpTips.Visible = False
		'
		'MnuHelpSep2
		'
		Me.MnuHelpSep2.Name = "MnuHelpSep2"
		Me.MnuHelpSep2.Size = New System.Drawing.Size(219, 6)
		'
		'MnuHelpReadMe
		'
		Me.MnuHelpReadMe.Name = "MnuHelpReadMe"
		Me.MnuHelpReadMe.Size = New System.Drawing.Size(222, 22)
		Me.MnuHelpReadMe.Text = "&Readme"
		'
		'MnuHelpSep3
		'
		Me.MnuHelpSep3.Name = "MnuHelpSep3"
		Me.MnuHelpSep3.Size = New System.Drawing.Size(219, 6)
		'
		'MnuHelpAbout
		'
		Me.MnuHelpAbout.Name = "MnuHelpAbout"
		Me.MnuHelpAbout.Size = New System.Drawing.Size(222, 22)
		Me.MnuHelpAbout.Text = "&About NTFS Security Auditor"
		'
		'OpenFileDialog1
		'
		Me.OpenFileDialog1.FileName = "OpenFileDialog1"
		'
		'mnuContextMenu
		'
		Me.mnuContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MnuPopupRefresh, Me.MnuPopupSep1, Me.MnuPopupPreview, Me.MnuPopupSep2, Me.MnuPopupCustomize, Me.MnuPopupFilter, Me.MnuPopupSep3, Me.MnuPopupExport, Me.MnuPopupExportP, Me.MnuPopupPrintP, Me.MnuPopupSep4, Me.MnuPopupPowerExport, Me.MnuPopupCompare, Me.MnuPopupSep5, Me.MnuPopupFav})
		Me.mnuContextMenu.Name = "mnuContectMenu"
		Me.mnuContextMenu.Size = New System.Drawing.Size(165, 254)
		'
		'MnuPopupRefresh
		'
		Me.MnuPopupRefresh.Image = CType(resources.GetObject("MnuPopupRefresh.Image"), System.Drawing.Image)
		Me.MnuPopupRefresh.Name = "MnuPopupRefresh"
		Me.MnuPopupRefresh.Size = New System.Drawing.Size(164, 22)
		Me.MnuPopupRefresh.Text = "&Refresh"
		'
		'MnuPopupSep1
		'
		Me.MnuPopupSep1.Name = "MnuPopupSep1"
		Me.MnuPopupSep1.Size = New System.Drawing.Size(161, 6)
		'
		'MnuPopupPreview
		'
		Me.MnuPopupPreview.Name = "MnuPopupPreview"
		Me.MnuPopupPreview.Size = New System.Drawing.Size(164, 22)
		Me.MnuPopupPreview.Text = "&Print /Preview"
		'
		'MnuPopupSep2
		'
		Me.MnuPopupSep2.Name = "MnuPopupSep2"
		Me.MnuPopupSep2.Size = New System.Drawing.Size(161, 6)
		'
		'MnuPopupCustomize
		'
		Me.MnuPopupCustomize.Name = "MnuPopupCustomize"
		Me.MnuPopupCustomize.Size = New System.Drawing.Size(164, 22)
		Me.MnuPopupCustomize.Text = "&Customize"
		'
		'MnuPopupFilter
		'
		Me.MnuPopupFilter.Name = "MnuPopupFilter"
		Me.MnuPopupFilter.Size = New System.Drawing.Size(164, 22)
		Me.MnuPopupFilter.Text = "&Filter"
		'
		'MnuPopupSep3
		'
		Me.MnuPopupSep3.Name = "MnuPopupSep3"
		Me.MnuPopupSep3.Size = New System.Drawing.Size(161, 6)
		'
		'MnuPopupExport
		'
		Me.MnuPopupExport.Name = "MnuPopupExport"
		Me.MnuPopupExport.Size = New System.Drawing.Size(164, 22)
		Me.MnuPopupExport.Text = "&Export"
		'
		'MnuPopupExportP
		'
		Me.MnuPopupExportP.Name = "MnuPopupExportP"
		Me.MnuPopupExportP.Size = New System.Drawing.Size(164, 22)
		Me.MnuPopupExportP.Text = "Export+"
		Me.MnuPopupExportP.Visible = False
		'
		'MnuPopupPrintP
		'
		Me.MnuPopupPrintP.Name = "MnuPopupPrintP"
		Me.MnuPopupPrintP.Size = New System.Drawing.Size(164, 22)
		Me.MnuPopupPrintP.Text = "Print+"
		Me.MnuPopupPrintP.Visible = False
		'
		'MnuPopupSep4
		'
		Me.MnuPopupSep4.Name = "MnuPopupSep4"
		Me.MnuPopupSep4.Size = New System.Drawing.Size(161, 6)
		'
		'MnuPopupPowerExport
		'
		Me.MnuPopupPowerExport.Image = CType(resources.GetObject("MnuPopupPowerExport.Image"), System.Drawing.Image)
		Me.MnuPopupPowerExport.Name = "MnuPopupPowerExport"
		Me.MnuPopupPowerExport.Size = New System.Drawing.Size(164, 22)
		Me.MnuPopupPowerExport.Text = "&Scheduled Tasks"
		'
		'MnuPopupCompare
		'
		Me.MnuPopupCompare.Name = "MnuPopupCompare"
		Me.MnuPopupCompare.Size = New System.Drawing.Size(164, 22)
		Me.MnuPopupCompare.Text = "Co&mpare"
		Me.MnuPopupCompare.Visible = False
		'
		'MnuPopupSep5
		'
		Me.MnuPopupSep5.Name = "MnuPopupSep5"
		Me.MnuPopupSep5.Size = New System.Drawing.Size(161, 6)
		Me.MnuPopupSep5.Visible = False
		'
		'MnuPopupFav
		'
		Me.MnuPopupFav.Name = "MnuPopupFav"
		Me.MnuPopupFav.Size = New System.Drawing.Size(164, 22)
		Me.MnuPopupFav.Text = "&Favorites"
		Me.MnuPopupFav.Visible = False
		'
		'imgPrint
		'
		Me.imgPrint.ImageStream = CType(resources.GetObject("img.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.imgPrint.TransparentColor = System.Drawing.Color.Transparent
		Me.imgPrint.Images.SetKeyName(0, "print")
		Me.imgPrint.Images.SetKeyName(1, "Print Preeview")
		'
		'sbrPanel
		'
		Me.sbrPanel.Controls.Add(Me.SbrMain)
		Me.sbrPanel.Controls.Add(Me.vssProgBar)
		Me.sbrPanel.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.sbrPanel.Location = New System.Drawing.Point(0, 612)
		Me.sbrPanel.Name = "sbrPanel"
		Me.sbrPanel.Size = New System.Drawing.Size(747, 22)
		Me.sbrPanel.TabIndex = 9
		'
		'vssProgBar
		'
		Me.vssProgBar.AllowUserToAddRows = False
		Me.vssProgBar.AllowUserToResizeColumns = False
		Me.vssProgBar.AllowUserToResizeRows = False
		Me.vssProgBar.BackgroundColor = System.Drawing.SystemColors.Control
		Me.vssProgBar.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.vssProgBar.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
		Me.vssProgBar.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
		Me.vssProgBar.ColumnHeadersVisible = False
		dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
		dataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
		dataGridViewCellStyle1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		dataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
		dataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.HotTrack
		dataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
		dataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
		Me.vssProgBar.DefaultCellStyle = dataGridViewCellStyle1
		Me.vssProgBar.GridColor = System.Drawing.SystemColors.Control
		Me.vssProgBar.Location = New System.Drawing.Point(511, 3)
		Me.vssProgBar.Name = "vssProgBar"
		Me.vssProgBar.RowHeadersVisible = False
		Me.vssProgBar.ScrollBars = System.Windows.Forms.ScrollBars.None
		Me.vssProgBar.Size = New System.Drawing.Size(214, 24)
		Me.vssProgBar.TabIndex = 11
		'
		'fraActionPane
		'
		Me.fraActionPane.BackColor = System.Drawing.SystemColors.Window
		Me.fraActionPane.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.fraActionPane.Controls.Add(Me.pbDown)
		Me.fraActionPane.Controls.Add(Me.pbUP)
		Me.fraActionPane.Controls.Add(Me.fraStandardAction)
		Me.fraActionPane.Controls.Add(Me.pbHideOFF)
		Me.fraActionPane.Controls.Add(Me.fraActionTitle)
		Me.fraActionPane.Controls.Add(Me.pbHideON)
		Me.fraActionPane.Dock = System.Windows.Forms.DockStyle.Right
		Me.fraActionPane.Location = New System.Drawing.Point(504, 122)
		Me.fraActionPane.Name = "fraActionPane"
		Me.fraActionPane.Size = New System.Drawing.Size(243, 490)
		Me.fraActionPane.TabIndex = 18
		Me.fraActionPane.Visible = False
		'
		'pbDown
		'
		Me.pbDown.Image = CType(resources.GetObject("pbDown.Image"), System.Drawing.Image)
		Me.pbDown.Location = New System.Drawing.Point(126, 502)
		Me.pbDown.Name = "pbDown"
		Me.pbDown.Size = New System.Drawing.Size(16, 16)
		Me.pbDown.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
		Me.pbDown.TabIndex = 9
		Me.pbDown.TabStop = False
		Me.pbDown.Visible = False
		'
		'pbUP
		'
		Me.pbUP.Image = CType(resources.GetObject("pbUP.Image"), System.Drawing.Image)
		Me.pbUP.Location = New System.Drawing.Point(104, 502)
		Me.pbUP.Name = "pbUP"
		Me.pbUP.Size = New System.Drawing.Size(16, 16)
		Me.pbUP.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
		Me.pbUP.TabIndex = 8
		Me.pbUP.TabStop = False
		Me.pbUP.Visible = False
		'
		'fraStandardAction
		'
		Me.fraStandardAction.BackColor = System.Drawing.SystemColors.Control
		Me.fraStandardAction.Controls.Add(Me.TvwActionStandard)
		Me.fraStandardAction.Controls.Add(Me.fraActionOpenButton)
		Me.fraStandardAction.Dock = System.Windows.Forms.DockStyle.Fill
		Me.fraStandardAction.Location = New System.Drawing.Point(0, 23)
		Me.fraStandardAction.Name = "fraStandardAction"
		Me.fraStandardAction.Size = New System.Drawing.Size(239, 463)
		Me.fraStandardAction.TabIndex = 13
		'
		'TvwActionStandard
		'
		Me.TvwActionStandard.ContextMenuStrip = Me.CMenuForActionPane
		Me.TvwActionStandard.Cursor = System.Windows.Forms.Cursors.Default
		Me.TvwActionStandard.Dock = System.Windows.Forms.DockStyle.Fill
		Me.TvwActionStandard.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.TvwActionStandard.HideSelection = False
		Me.TvwActionStandard.ImageIndex = 0
		Me.TvwActionStandard.ImageList = Me.BitmapImageList16x16
		Me.TvwActionStandard.Indent = 19
		Me.TvwActionStandard.ItemHeight = 20
		Me.TvwActionStandard.Location = New System.Drawing.Point(0, 0)
		Me.TvwActionStandard.Name = "TvwActionStandard"
		TreeNode1.ImageKey = "builtin"
		TreeNode1.Name = "builtinrpt"
		TreeNode1.NodeFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		TreeNode1.SelectedImageKey = "builtin"
		TreeNode1.Tag = "BR"
		TreeNode1.Text = "Built-in Reports     "
		TreeNode2.ImageKey = "diskshare"
		TreeNode2.Name = "diskshare"
		TreeNode2.SelectedImageKey = "diskshare"
		TreeNode2.Tag = "domainrpt"
		TreeNode2.Text = "Shares"
		TreeNode3.ImageKey = "domains"
		TreeNode3.Name = "domainrpt"
		TreeNode3.SelectedImageKey = "domains"
		TreeNode3.Tag = "domainrpt"
		TreeNode3.Text = "Domains"
		TreeNode4.ImageKey = "diskshare"
		TreeNode4.Name = "resourcerpt"
		TreeNode4.SelectedImageKey = "diskshare"
		TreeNode4.Tag = "resourcerpt"
		TreeNode4.Text = "Shares"
		TreeNode5.ImageKey = "folders"
		TreeNode5.Name = "folders"
		TreeNode5.SelectedImageKey = "folders"
		TreeNode5.Tag = "resourcerpt"
		TreeNode5.Text = "Folders"
		TreeNode6.ImageKey = "files"
		TreeNode6.Name = "files"
		TreeNode6.SelectedImageKey = "files"
		TreeNode6.Tag = "resourcerpt"
		TreeNode6.Text = "Files"
		TreeNode7.ImageKey = "ShareandResource"
		TreeNode7.Name = "resourcerpt"
		TreeNode7.SelectedImageKey = "ShareandResource"
		TreeNode7.Tag = "resourcerpt"
		TreeNode7.Text = "Shares and Resources"
		TreeNode8.ImageKey = "newreports"
		TreeNode8.Name = "standardrpt"
		TreeNode8.NodeFont = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		TreeNode8.SelectedImageKey = "newreports"
		TreeNode8.Tag = "SR"
		TreeNode8.Text = "Standard Reports     "
		Me.TvwActionStandard.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode1, TreeNode8})
		Me.TvwActionStandard.SelectedImageIndex = 0
		Me.TvwActionStandard.Size = New System.Drawing.Size(239, 428)
		Me.TvwActionStandard.TabIndex = 7
		'
		'CMenuForActionPane
		'
		Me.CMenuForActionPane.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmnuActionOpen, Me.cmnuActionAutoHide, Me.cmnuActionClose})
		Me.CMenuForActionPane.Name = "CMenuForActonPane"
		Me.CMenuForActionPane.Size = New System.Drawing.Size(133, 70)
		'
		'cmnuActionOpen
		'
		Me.cmnuActionOpen.Name = "cmnuActionOpen"
		Me.cmnuActionOpen.Size = New System.Drawing.Size(132, 22)
		Me.cmnuActionOpen.Text = "&Open"
		'
		'cmnuActionAutoHide
		'
		Me.cmnuActionAutoHide.Name = "cmnuActionAutoHide"
		Me.cmnuActionAutoHide.Size = New System.Drawing.Size(132, 22)
		Me.cmnuActionAutoHide.Text = "Auto &Hide"
		'
		'cmnuActionClose
		'
		Me.cmnuActionClose.Name = "cmnuActionClose"
		Me.cmnuActionClose.Size = New System.Drawing.Size(132, 22)
		Me.cmnuActionClose.Text = "&Close"
		'
		'fraActionOpenButton
		'
		Me.fraActionOpenButton.BackColor = System.Drawing.SystemColors.Control
		Me.fraActionOpenButton.Controls.Add(Me.cmdFind)
		Me.fraActionOpenButton.Controls.Add(Me.txtFind)
		Me.fraActionOpenButton.Controls.Add(Me.cmdOpen)
		Me.fraActionOpenButton.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.fraActionOpenButton.Location = New System.Drawing.Point(0, 428)
		Me.fraActionOpenButton.Name = "fraActionOpenButton"
		Me.fraActionOpenButton.Size = New System.Drawing.Size(239, 35)
		Me.fraActionOpenButton.TabIndex = 10
		'
		'cmdFind
		'
		Me.cmdFind.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdFind.Image = CType(resources.GetObject("cmdFind.Image"), System.Drawing.Image)
		Me.cmdFind.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
		Me.cmdFind.Location = New System.Drawing.Point(82, 6)
		Me.cmdFind.Name = "cmdFind"
		Me.cmdFind.Size = New System.Drawing.Size(25, 23)
		Me.cmdFind.TabIndex = 11
		Me.cmdFind.Tag = "Find"
		Me.cmdFind.UseVisualStyleBackColor = True
		Me.cmdFind.Visible = False
		'
		'txtFind
		'
		Me.txtFind.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.txtFind.Location = New System.Drawing.Point(4, 7)
		Me.txtFind.Name = "txtFind"
		Me.txtFind.Size = New System.Drawing.Size(81, 20)
		Me.txtFind.TabIndex = 10
		Me.txtFind.Visible = False
		'
		'cmdOpen
		'
		Me.cmdOpen.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdOpen.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdOpen.Location = New System.Drawing.Point(159, 6)
		Me.cmdOpen.Name = "cmdOpen"
		Me.cmdOpen.Size = New System.Drawing.Size(72, 23)
		Me.cmdOpen.TabIndex = 9
		Me.cmdOpen.Text = "&Open"
		Me.cmdOpen.UseVisualStyleBackColor = True
		'
		'pbHideOFF
		'
		Me.pbHideOFF.Image = CType(resources.GetObject("pbHideOFF.Image"), System.Drawing.Image)
		Me.pbHideOFF.Location = New System.Drawing.Point(15, 503)
		Me.pbHideOFF.Name = "pbHideOFF"
		Me.pbHideOFF.Size = New System.Drawing.Size(16, 16)
		Me.pbHideOFF.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
		Me.pbHideOFF.TabIndex = 0
		Me.pbHideOFF.TabStop = False
		Me.pbHideOFF.Visible = False
		'
		'fraActionTitle
		'
		Me.fraActionTitle.Controls.Add(Me.pbClose)
		Me.fraActionTitle.Controls.Add(Me.pbAutoHide)
		Me.fraActionTitle.Controls.Add(Me.lblActionTitle)
		Me.fraActionTitle.Dock = System.Windows.Forms.DockStyle.Top
		Me.fraActionTitle.Location = New System.Drawing.Point(0, 0)
		Me.fraActionTitle.Name = "fraActionTitle"
		Me.fraActionTitle.Size = New System.Drawing.Size(239, 23)
		Me.fraActionTitle.TabIndex = 1
		'
		'pbClose
		'
		Me.pbClose.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.pbClose.BackColor = System.Drawing.SystemColors.Control
		Me.pbClose.Image = CType(resources.GetObject("pbClose.Image"), System.Drawing.Image)
		Me.pbClose.Location = New System.Drawing.Point(220, 1)
		Me.pbClose.Name = "pbClose"
		Me.pbClose.Size = New System.Drawing.Size(16, 16)
		Me.pbClose.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
		Me.pbClose.TabIndex = 11
		Me.pbClose.TabStop = False
		'
		'pbAutoHide
		'
		Me.pbAutoHide.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.pbAutoHide.BackColor = System.Drawing.SystemColors.Control
		Me.pbAutoHide.Image = CType(resources.GetObject("pbAutoHide.Image"), System.Drawing.Image)
		Me.pbAutoHide.Location = New System.Drawing.Point(201, 1)
		Me.pbAutoHide.Name = "pbAutoHide"
		Me.pbAutoHide.Size = New System.Drawing.Size(16, 16)
		Me.pbAutoHide.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
		Me.pbAutoHide.TabIndex = 1
		Me.pbAutoHide.TabStop = False
		'
		'lblActionTitle
		'
		Me.lblActionTitle.BackColor = System.Drawing.SystemColors.Control
		Me.lblActionTitle.Dock = System.Windows.Forms.DockStyle.Top
		Me.lblActionTitle.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblActionTitle.Location = New System.Drawing.Point(0, 0)
		Me.lblActionTitle.Name = "lblActionTitle"
		Me.lblActionTitle.Size = New System.Drawing.Size(239, 22)
		Me.lblActionTitle.TabIndex = 0
		Me.lblActionTitle.Text = "Reports"
		'
		'pbHideON
		'
		Me.pbHideON.Image = CType(resources.GetObject("pbHideON.Image"), System.Drawing.Image)
		Me.pbHideON.Location = New System.Drawing.Point(37, 503)
		Me.pbHideON.Name = "pbHideON"
		Me.pbHideON.Size = New System.Drawing.Size(16, 16)
		Me.pbHideON.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
		Me.pbHideON.TabIndex = 1
		Me.pbHideON.TabStop = False
		Me.pbHideON.Visible = False
		'
		'ImgListTvw
		'
		Me.ImgListTvw.ImageStream = CType(resources.GetObject("ImgListTvw.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.ImgListTvw.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
		Me.ImgListTvw.Images.SetKeyName(0, "Report")
		Me.ImgListTvw.Images.SetKeyName(1, "SiteConnector")
		Me.ImgListTvw.Images.SetKeyName(2, "Permissions Reports_old")
		Me.ImgListTvw.Images.SetKeyName(3, "Domain Reports_old")
		Me.ImgListTvw.Images.SetKeyName(4, "Contact")
		Me.ImgListTvw.Images.SetKeyName(5, "Mailbox")
		Me.ImgListTvw.Images.SetKeyName(6, "MEGroup")
		Me.ImgListTvw.Images.SetKeyName(7, "Uncheck")
		Me.ImgListTvw.Images.SetKeyName(8, "Check")
		Me.ImgListTvw.Images.SetKeyName(9, "Favorites")
		Me.ImgListTvw.Images.SetKeyName(10, "PrivateIS")
		Me.ImgListTvw.Images.SetKeyName(11, "PublicIS")
		Me.ImgListTvw.Images.SetKeyName(12, "SA")
		Me.ImgListTvw.Images.SetKeyName(13, "MTA")
		Me.ImgListTvw.Images.SetKeyName(14, "Organization")
		Me.ImgListTvw.Images.SetKeyName(15, "Connections")
		Me.ImgListTvw.Images.SetKeyName(16, "Connector")
		Me.ImgListTvw.Images.SetKeyName(17, "CR")
		Me.ImgListTvw.Images.SetKeyName(18, "DL")
		Me.ImgListTvw.Images.SetKeyName(19, "MB")
		Me.ImgListTvw.Images.SetKeyName(20, "Newsfeed")
		Me.ImgListTvw.Images.SetKeyName(21, "PF")
		Me.ImgListTvw.Images.SetKeyName(22, "Protocols")
		Me.ImgListTvw.Images.SetKeyName(23, "User Reports_old")
		Me.ImgListTvw.Images.SetKeyName(24, "Server")
		Me.ImgListTvw.Images.SetKeyName(25, "Shares and Resources")
		Me.ImgListTvw.Images.SetKeyName(26, "Servers")
		Me.ImgListTvw.Images.SetKeyName(27, "Site")
		Me.ImgListTvw.Images.SetKeyName(28, "Configuration")
		Me.ImgListTvw.Images.SetKeyName(29, "systeminfo")
		Me.ImgListTvw.Images.SetKeyName(30, "newreports")
		Me.ImgListTvw.Images.SetKeyName(31, "builtin")
		Me.ImgListTvw.Images.SetKeyName(32, "Users and Groups1")
		Me.ImgListTvw.Images.SetKeyName(33, "Domains1")
		Me.ImgListTvw.Images.SetKeyName(34, "Permissions1")
		Me.ImgListTvw.Images.SetKeyName(35, "Domains")
		Me.ImgListTvw.Images.SetKeyName(36, "Users and Groups")
		Me.ImgListTvw.Images.SetKeyName(37, "Permissions")
		'
		'tbAction
		'
		Me.tbAction.BackColor = System.Drawing.SystemColors.Control
		Me.tbAction.Dock = System.Windows.Forms.DockStyle.Right
		Me.tbAction.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.tbAction.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
		Me.tbAction.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripSeparator1, Me.tlpShowActionFrame, Me.ToolStripSeparator2})
		Me.tbAction.Location = New System.Drawing.Point(715, 122)
		Me.tbAction.Name = "tbAction"
		Me.tbAction.Size = New System.Drawing.Size(32, 490)
		Me.tbAction.TabIndex = 17
		Me.tbAction.Text = "ToolStrip1"
		Me.tbAction.TextDirection = System.Windows.Forms.ToolStripTextDirection.Vertical270
		Me.tbAction.Visible = False
		'
		'ToolStripSeparator1
		'
		Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
		Me.ToolStripSeparator1.Size = New System.Drawing.Size(21, 6)
		Me.ToolStripSeparator1.TextDirection = System.Windows.Forms.ToolStripTextDirection.Vertical270
		'
		'tlpShowActionFrame
		'
		Me.tlpShowActionFrame.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.tlpShowActionFrame.Image = CType(resources.GetObject("tlpShowActionFrame.Image"), System.Drawing.Image)
		Me.tlpShowActionFrame.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.tlpShowActionFrame.Name = "tlpShowActionFrame"
		Me.tlpShowActionFrame.Size = New System.Drawing.Size(21, 65)
		Me.tlpShowActionFrame.Text = "Reports"
		Me.tlpShowActionFrame.TextDirection = System.Windows.Forms.ToolStripTextDirection.Vertical90
		Me.tlpShowActionFrame.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		'
		'ToolStripSeparator2
		'
		Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
		Me.ToolStripSeparator2.Size = New System.Drawing.Size(21, 6)
		Me.ToolStripSeparator2.TextDirection = System.Windows.Forms.ToolStripTextDirection.Vertical270
		'
		'tmrAction
		'
		Me.tmrAction.Interval = 20
		'
		'FileSystemWatcher1
		'
		Me.FileSystemWatcher1.EnableRaisingEvents = True
		Me.FileSystemWatcher1.SynchronizingObject = Me
		'
		'Splitter1
		'
		Me.Splitter1.BackColor = System.Drawing.SystemColors.ButtonFace
		Me.Splitter1.Dock = System.Windows.Forms.DockStyle.Right
		Me.Splitter1.Location = New System.Drawing.Point(501, 122)
		Me.Splitter1.Name = "Splitter1"
		Me.Splitter1.Size = New System.Drawing.Size(3, 490)
		Me.Splitter1.TabIndex = 14
		Me.Splitter1.TabStop = False
		'
		'iml16by16BMPbackup
		'
		Me.iml16by16BMPbackup.ImageStream = CType(resources.GetObject("iml16by16BMPbackup.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.iml16by16BMPbackup.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
		Me.iml16by16BMPbackup.Images.SetKeyName(0, "video adapter info")
		Me.iml16by16BMPbackup.Images.SetKeyName(1, "monitor info")
		Me.iml16by16BMPbackup.Images.SetKeyName(2, "disk drives")
		Me.iml16by16BMPbackup.Images.SetKeyName(3, "bios info")
		Me.iml16by16BMPbackup.Images.SetKeyName(4, "physical memory")
		Me.iml16by16BMPbackup.Images.SetKeyName(5, "processors")
		Me.iml16by16BMPbackup.Images.SetKeyName(6, "summary1")
		Me.iml16by16BMPbackup.Images.SetKeyName(7, "network protocols")
		Me.iml16by16BMPbackup.Images.SetKeyName(8, "operating system configuration")
		Me.iml16by16BMPbackup.Images.SetKeyName(9, "hot fixes")
		Me.iml16by16BMPbackup.Images.SetKeyName(10, "login profiles1")
		Me.iml16by16BMPbackup.Images.SetKeyName(11, "network adapters")
		Me.iml16by16BMPbackup.Images.SetKeyName(12, "ip configuration")
		Me.iml16by16BMPbackup.Images.SetKeyName(13, "files")
		Me.iml16by16BMPbackup.Images.SetKeyName(14, "folders")
		Me.iml16by16BMPbackup.Images.SetKeyName(15, "appinstalled")
		Me.iml16by16BMPbackup.Images.SetKeyName(16, "datasrc")
		Me.iml16by16BMPbackup.Images.SetKeyName(17, "domains")
		Me.iml16by16BMPbackup.Images.SetKeyName(18, "policies")
		Me.iml16by16BMPbackup.Images.SetKeyName(19, "events")
		Me.iml16by16BMPbackup.Images.SetKeyName(20, "scales")
		Me.iml16by16BMPbackup.Images.SetKeyName(21, "stand")
		Me.iml16by16BMPbackup.Images.SetKeyName(22, "control")
		Me.iml16by16BMPbackup.Images.SetKeyName(23, "props1")
		Me.iml16by16BMPbackup.Images.SetKeyName(24, "priv1")
		Me.iml16by16BMPbackup.Images.SetKeyName(25, "key")
		Me.iml16by16BMPbackup.Images.SetKeyName(26, "diskshare")
		Me.iml16by16BMPbackup.Images.SetKeyName(27, "use")
		Me.iml16by16BMPbackup.Images.SetKeyName(28, "printshare")
		Me.iml16by16BMPbackup.Images.SetKeyName(29, "othershare")
		Me.iml16by16BMPbackup.Images.SetKeyName(30, "printers")
		Me.iml16by16BMPbackup.Images.SetKeyName(31, "repl")
		Me.iml16by16BMPbackup.Images.SetKeyName(32, "custom")
		Me.iml16by16BMPbackup.Images.SetKeyName(33, "eventlog_old")
		Me.iml16by16BMPbackup.Images.SetKeyName(34, "disks1")
		Me.iml16by16BMPbackup.Images.SetKeyName(35, "schedule")
		Me.iml16by16BMPbackup.Images.SetKeyName(36, "openfiles1")
		Me.iml16by16BMPbackup.Images.SetKeyName(37, "openfiles")
		Me.iml16by16BMPbackup.Images.SetKeyName(38, "instapplications")
		Me.iml16by16BMPbackup.Images.SetKeyName(39, "builtin")
		Me.iml16by16BMPbackup.Images.SetKeyName(40, "newreports")
		Me.iml16by16BMPbackup.Images.SetKeyName(41, "systeminfo")
		Me.iml16by16BMPbackup.Images.SetKeyName(42, "report")
		Me.iml16by16BMPbackup.Images.SetKeyName(43, "audit")
		Me.iml16by16BMPbackup.Images.SetKeyName(44, "password-old")
		Me.iml16by16BMPbackup.Images.SetKeyName(45, "ipsecurity")
		Me.iml16by16BMPbackup.Images.SetKeyName(46, "userright")
		Me.iml16by16BMPbackup.Images.SetKeyName(47, "lockout")
		Me.iml16by16BMPbackup.Images.SetKeyName(48, "systemex")
		Me.iml16by16BMPbackup.Images.SetKeyName(49, "backup")
		Me.iml16by16BMPbackup.Images.SetKeyName(50, "Users and Groups")
		Me.iml16by16BMPbackup.Images.SetKeyName(51, "Shares and Resources")
		Me.iml16by16BMPbackup.Images.SetKeyName(52, "Domains")
		Me.iml16by16BMPbackup.Images.SetKeyName(53, "Permissions")
		Me.iml16by16BMPbackup.Images.SetKeyName(54, "singleuser1")
		Me.iml16by16BMPbackup.Images.SetKeyName(55, "users1")
		Me.iml16by16BMPbackup.Images.SetKeyName(56, "security")
		Me.iml16by16BMPbackup.Images.SetKeyName(57, "eventlog")
		Me.iml16by16BMPbackup.Images.SetKeyName(58, "secoptions")
		Me.iml16by16BMPbackup.Images.SetKeyName(59, "disks")
		Me.iml16by16BMPbackup.Images.SetKeyName(60, "password")
		Me.iml16by16BMPbackup.Images.SetKeyName(61, "environmentrpt")
		Me.iml16by16BMPbackup.Images.SetKeyName(62, "rasinforpt")
		Me.iml16by16BMPbackup.Images.SetKeyName(63, "singleuser2")
		Me.iml16by16BMPbackup.Images.SetKeyName(64, "users2")
		Me.iml16by16BMPbackup.Images.SetKeyName(65, "users3")
		Me.iml16by16BMPbackup.Images.SetKeyName(66, "priv2")
		Me.iml16by16BMPbackup.Images.SetKeyName(67, "key1")
		Me.iml16by16BMPbackup.Images.SetKeyName(68, "summary")
		Me.iml16by16BMPbackup.Images.SetKeyName(69, "props")
		Me.iml16by16BMPbackup.Images.SetKeyName(70, "priv")
		Me.iml16by16BMPbackup.Images.SetKeyName(71, "users")
		Me.iml16by16BMPbackup.Images.SetKeyName(72, "singleuser")
		Me.iml16by16BMPbackup.Images.SetKeyName(73, "login profiles")
		'
		'Picture1
		'
		Me.Picture1.BackColor = System.Drawing.SystemColors.Control
		Me.Picture1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.Picture1.Cursor = System.Windows.Forms.Cursors.Default
		Me.Picture1.Dock = System.Windows.Forms.DockStyle.Top
		Me.Picture1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Picture1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Picture1.Location = New System.Drawing.Point(0, 24)
		Me.Picture1.Name = "Picture1"
		Me.Picture1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Picture1.Size = New System.Drawing.Size(747, 0)
		Me.Picture1.TabIndex = 2
		Me.Picture1.TabStop = False
		'
		'MainForm
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.AppWorkspace
		Me.ClientSize = New System.Drawing.Size(747, 634)
		Me.Controls.Add(Me.Splitter1)
		Me.Controls.Add(Me.fraActionPane)
		Me.Controls.Add(Me.tbAction)
		Me.Controls.Add(Me.sbrPanel)
		Me.Controls.Add(Me.Picture2)
		Me.Controls.Add(Me.TbrMain)
		Me.Controls.Add(Me.Picture1)
		Me.Controls.Add(Me.MainMenu1)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.IsMdiContainer = True
		Me.Location = New System.Drawing.Point(11, 30)
		Me.MainMenuStrip = Me.MainMenu1
		Me.Name = "mdiARK"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Text = "NTFS Security Auditor v1.0"
		Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
		Me.SbrMain.ResumeLayout(False)
		Me.SbrMain.PerformLayout()
		Me.TbrMain.ResumeLayout(False)
		Me.TbrMain.PerformLayout()
		Me.MainMenu1.ResumeLayout(False)
		Me.MainMenu1.PerformLayout()
		Me.mnuContextMenu.ResumeLayout(False)
		Me.sbrPanel.ResumeLayout(False)
		Me.sbrPanel.PerformLayout()
		CType(Me.vssProgBar, System.ComponentModel.ISupportInitialize).EndInit()
		Me.fraActionPane.ResumeLayout(False)
		Me.fraActionPane.PerformLayout()
		CType(Me.pbDown, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.pbUP, System.ComponentModel.ISupportInitialize).EndInit()
		Me.fraStandardAction.ResumeLayout(False)
		Me.CMenuForActionPane.ResumeLayout(False)
		Me.fraActionOpenButton.ResumeLayout(False)
		Me.fraActionOpenButton.PerformLayout()
		CType(Me.pbHideOFF, System.ComponentModel.ISupportInitialize).EndInit()
		Me.fraActionTitle.ResumeLayout(False)
		Me.fraActionTitle.PerformLayout()
		CType(Me.pbClose, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.pbAutoHide, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.pbHideON, System.ComponentModel.ISupportInitialize).EndInit()
		Me.tbAction.ResumeLayout(False)
		Me.tbAction.PerformLayout()
		CType(Me.FileSystemWatcher1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Picture1, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
#End Region 
End Class
End Namespace
