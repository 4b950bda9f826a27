Namespace NTFSAUDITOR
Partial Class frmBRWizardForPermission
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
Me._components = New System.ComponentModel.Container
Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBRWizardForPermission))
Me.MainLayoutPanel = New System.Windows.Forms.TableLayoutPanel
Me.HeaderLabel = New System.Windows.Forms.Label
Me.lblBanner = New System.Windows.Forms.Label
Me.cmdClose = New System.Windows.Forms.Button
Me.cmdOK = New System.Windows.Forms.Button
Me.cmdCancel = New System.Windows.Forms.Button
Me.ButtonLayoutPanel = New System.Windows.Forms.TableLayoutPanel
Me.frUserListServerSelection = New System.Windows.Forms.Panel
Me.DetailLabel = New System.Windows.Forms.Label
Me.DomainComboBox = New System.Windows.Forms.ComboBox
Me.ActionToolStrip = New System.Windows.Forms.ToolStrip
Me.tsbAddDomain = New System.Windows.Forms.ToolStripButton
Me.cmdAddDomain = New System.Windows.Forms.Button
Me.ProfileNameLabel = New System.Windows.Forms.Label
Me.cmdNewAccountProf = New System.Windows.Forms.Button
Me.optProfUserGroup = New System.Windows.Forms.RadioButton
Me.cmdEditProfile = New System.Windows.Forms.Button
Me.cmdNewProfile = New System.Windows.Forms.Button
Me.optProfComputer = New System.Windows.Forms.RadioButton
Me.optSelectServer = New System.Windows.Forms.RadioButton
Me.tvwUserListServers = New System.Windows.Forms.TreeView
Me.img16by16 = New System.Windows.Forms.ImageList(Me._components)
Me.tvwSelected = New System.Windows.Forms.TreeView
Me.lblUserSelection = New System.Windows.Forms.Label
Me.cboSavedAccProfile = New System.Windows.Forms.ComboBox
Me.cboSavedProfiles = New System.Windows.Forms.ComboBox
Me.frShareListServerSelection = New System.Windows.Forms.Panel
Me.tvwSharedFolderListServers = New System.Windows.Forms.TreeView
Me.lblShareSelection = New System.Windows.Forms.Label
Me.frSelectAccounts = New System.Windows.Forms.Panel
Me.AccountTipButton = New System.Windows.Forms.Button
Me.cmdReset = New System.Windows.Forms.Button
Me.ServerAccountsLabel = New System.Windows.Forms.Label
Me.AccountNameLabel = New System.Windows.Forms.Label
Me.AccountProfileComboBox = New System.Windows.Forms.ComboBox
Me.cmdBrowse = New System.Windows.Forms.Button
Me.cmdInfoHelp = New System.Windows.Forms.Button
Me.cmdSpecifyAccountName = New System.Windows.Forms.Button
Me.txtSpecifyAccountName = New System.Windows.Forms.TextBox
Me.ProfileAccountsLabel = New System.Windows.Forms.Label
Me.cmdRemoveAccntFromList = New System.Windows.Forms.Button
Me.lvwSelectedAccounts = New System.Windows.Forms.ListView
Me.Label6 = New System.Windows.Forms.Label
Me.chkUsethisEnum = New System.Windows.Forms.CheckBox
Me.lvwAccountsList = New System.Windows.Forms.ListView
Me.cmdAddAccntToList = New System.Windows.Forms.Button
Me.Frame12 = New System.Windows.Forms.GroupBox
Me.cmdShowAccounts = New System.Windows.Forms.Button
Me.chkUser = New System.Windows.Forms.CheckBox
Me.chkLocalGroup = New System.Windows.Forms.CheckBox
Me.chkGlobalGroup = New System.Windows.Forms.CheckBox
Me.Label9 = New System.Windows.Forms.Label
Me.Label3 = New System.Windows.Forms.Label
Me.frFolders = New System.Windows.Forms.Panel
Me.cmdShareProfileInfo = New System.Windows.Forms.Button
Me.Label10 = New System.Windows.Forms.Label
Me.ProfileComboBox = New System.Windows.Forms.ComboBox
Me.RemoveFolderButton = New System.Windows.Forms.Button
Me.chkIncludeSID = New System.Windows.Forms.CheckBox
Me.chkIncludeMembership = New System.Windows.Forms.CheckBox
Me.AddServer = New System.Windows.Forms.Button
Me.cmdImportFolderUNCPathFromFile = New System.Windows.Forms.Button
Me.chkHideIdenticalPermissions = New System.Windows.Forms.CheckBox
Me.chkSelectAllFolders = New System.Windows.Forms.CheckBox
Me.cmdEditFolderSettings = New System.Windows.Forms.Button
Me.txtFolderPath = New System.Windows.Forms.TextBox
Me.cmdAddFolder = New System.Windows.Forms.Button
Me.lvwFolders = New System.Windows.Forms.ListView
Me.Label1 = New System.Windows.Forms.Label
Me.lblInfo = New System.Windows.Forms.Label
Me.fraReportSelection = New System.Windows.Forms.Panel
Me.ReportGroupBox = New System.Windows.Forms.GroupBox
Me.txtDescription = New System.Windows.Forms.TextBox
Me.tvwBuiltinReport = New System.Windows.Forms.TreeView
Me.HelpToolTip = New System.Windows.Forms.ToolTip(Me._components)
Me.HintToolTip = New System.Windows.Forms.ToolTip(Me._components)
Me.cmdEditAccountProf = New System.Windows.Forms.Button
Me.FooterPictureBox = New System.Windows.Forms.PictureBox
Me.HeaderPictureBox = New System.Windows.Forms.PictureBox
Me.WizardToolTip = New System.Windows.Forms.ToolTip(Me._components)
Me.HiddenProfileNameLabel = New System.Windows.Forms.Label
Me.frUserListServerSelection.SuspendLayout()
Me.ActionToolStrip.SuspendLayout()
Me.frShareListServerSelection.SuspendLayout()
Me.frSelectAccounts.SuspendLayout()
Me.Frame12.SuspendLayout()
Me.frFolders.SuspendLayout()
Me.fraReportSelection.SuspendLayout()
Me.ReportGroupBox.SuspendLayout()
CType(Me.FooterPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
CType(Me.HeaderPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
Me.SuspendLayout()
'
'MainLayoutPanel
'
Me.MainLayoutPanel.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
Me.MainLayoutPanel.ColumnCount = 1
Me.MainLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50!))
Me.MainLayoutPanel.Location = New System.Drawing.Point(0, 79)
Me.MainLayoutPanel.Name = "Sep1"
Me.MainLayoutPanel.RowCount = 1
Me.MainLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50!))
Me.MainLayoutPanel.Size = New System.Drawing.Size(682, 3)
Me.MainLayoutPanel.TabIndex = 13
'
'HeaderLabel
'
Me.HeaderLabel.BackColor = System.Drawing.Color.White
Me.HeaderLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.HeaderLabel.Location = New System.Drawing.Point(20, 18)
Me.HeaderLabel.Name = "lblDescription"
Me.HeaderLabel.Size = New System.Drawing.Size(586, 58)
Me.HeaderLabel.TabIndex = 15
Me.HeaderLabel.Text = "Label2"
'
'lblBanner
'
Me.lblBanner.BackColor = System.Drawing.Color.White
Me.lblBanner.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.lblBanner.Location = New System.Drawing.Point(76, 0)
Me.lblBanner.Name = "lblBanner"
Me.lblBanner.Size = New System.Drawing.Size(530, 18)
Me.lblBanner.TabIndex = 14
Me.lblBanner.Text = "Label1"
Me.lblBanner.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
'
'cmdClose
'
Me.cmdClose.BackColor = System.Drawing.SystemColors.Control
Me.cmdClose.Cursor = System.Windows.Forms.Cursors.Default
Me.cmdClose.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.cmdClose.ForeColor = System.Drawing.SystemColors.ControlText
Me.cmdClose.Location = New System.Drawing.Point(612, 423)
Me.cmdClose.Name = "cmdClose"
Me.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.cmdClose.Size = New System.Drawing.Size(73, 25)
Me.cmdClose.TabIndex = 20
Me.cmdClose.Text = "C&lose"
Me.cmdClose.UseVisualStyleBackColor = True
'
'cmdOK
'
Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
Me.cmdOK.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
Me.cmdOK.Location = New System.Drawing.Point(454, 423)
Me.cmdOK.Name = "cmdOK"
Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.cmdOK.Size = New System.Drawing.Size(73, 25)
Me.cmdOK.TabIndex = 19
Me.cmdOK.Text = "&OK"
Me.cmdOK.UseVisualStyleBackColor = True
'
'cmdCancel
'
Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
Me.cmdCancel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
Me.cmdCancel.Location = New System.Drawing.Point(533, 423)
Me.cmdCancel.Name = "cmdCancel"
Me.cmdCancel.Size = New System.Drawing.Size(73, 25)
Me.cmdCancel.TabIndex = 18
Me.cmdCancel.Text = "&Cancel"
Me.cmdCancel.UseVisualStyleBackColor = True
'
'ButtonLayoutPanel
'
Me.ButtonLayoutPanel.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
Me.ButtonLayoutPanel.ColumnCount = 1
Me.ButtonLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50!))
Me.ButtonLayoutPanel.Location = New System.Drawing.Point(0, 416)
Me.ButtonLayoutPanel.Name = "Sep2"
Me.ButtonLayoutPanel.RowCount = 1
Me.ButtonLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50!))
Me.ButtonLayoutPanel.Size = New System.Drawing.Size(689, 3)
Me.ButtonLayoutPanel.TabIndex = 17
'
'frUserListServerSelection
'
Me.frUserListServerSelection.BackColor = System.Drawing.SystemColors.Control
Me.frUserListServerSelection.Controls.Add(Me.DetailLabel)
Me.frUserListServerSelection.Controls.Add(Me.DomainComboBox)
Me.frUserListServerSelection.Controls.Add(Me.ActionToolStrip)
Me.frUserListServerSelection.Controls.Add(Me.cmdAddDomain)
Me.frUserListServerSelection.Controls.Add(Me.ProfileNameLabel)
Me.frUserListServerSelection.Controls.Add(Me.cmdNewAccountProf)
Me.frUserListServerSelection.Controls.Add(Me.optProfUserGroup)
Me.frUserListServerSelection.Controls.Add(Me.cmdEditProfile)
Me.frUserListServerSelection.Controls.Add(Me.cmdNewProfile)
Me.frUserListServerSelection.Controls.Add(Me.optProfComputer)
Me.frUserListServerSelection.Controls.Add(Me.optSelectServer)
Me.frUserListServerSelection.Controls.Add(Me.tvwUserListServers)
Me.frUserListServerSelection.Controls.Add(Me.tvwSelected)
Me.frUserListServerSelection.Controls.Add(Me.lblUserSelection)
Me.frUserListServerSelection.Cursor = System.Windows.Forms.Cursors.Default
Me.frUserListServerSelection.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.frUserListServerSelection.ForeColor = System.Drawing.SystemColors.ControlText
Me.frUserListServerSelection.Location = New System.Drawing.Point(0, 85)
Me.frUserListServerSelection.Name = "frUserListServerSelection"
Me.frUserListServerSelection.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.frUserListServerSelection.Size = New System.Drawing.Size(691, 329)
Me.frUserListServerSelection.TabIndex = 84
Me.frUserListServerSelection.Text = "Domains/Servers: "
'
'DetailLabel
'
Me.DetailLabel.AutoSize = True
Me.DetailLabel.Location = New System.Drawing.Point(20, 11)
Me.DetailLabel.Name = "Label5"
Me.DetailLabel.Size = New System.Drawing.Size(81, 14)
Me.DetailLabel.TabIndex = 106
Me.DetailLabel.Text = "Select a option:"
'
'DomainComboBox
'
Me.DomainComboBox.FormattingEnabled = True
Me.DomainComboBox.Location = New System.Drawing.Point(113, 8)
Me.DomainComboBox.Name = "ComboBox1"
Me.DomainComboBox.Size = New System.Drawing.Size(226, 22)
Me.DomainComboBox.TabIndex = 105
'
'ActionToolStrip
'
Me.ActionToolStrip.AutoSize = False
Me.ActionToolStrip.CanOverflow = False
Me.ActionToolStrip.Dock = System.Windows.Forms.DockStyle.None
Me.ActionToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
Me.ActionToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbAddDomain})
Me.ActionToolStrip.Location = New System.Drawing.Point(457, 27)
Me.ActionToolStrip.Name = "tsAdd"
Me.ActionToolStrip.Size = New System.Drawing.Size(91, 20)
Me.ActionToolStrip.TabIndex = 104
Me.ActionToolStrip.Text = "ToolStrip1"
'
'tsbAddDomain
'
Me.tsbAddDomain.Image = CType(resources.GetObject("tsbAddDomain.Image"), System.Drawing.Image)
Me.tsbAddDomain.ImageTransparentColor = System.Drawing.Color.Magenta
Me.tsbAddDomain.Name = "tsbAddDomain"
Me.tsbAddDomain.Size = New System.Drawing.Size(89, 17)
Me.tsbAddDomain.Text = "Add Domains"
'
'cmdAddDomain
'
Me.cmdAddDomain.Image = CType(resources.GetObject("cmdAddDomain.Image"), System.Drawing.Image)
Me.cmdAddDomain.ImageAlign = System.Drawing.ContentAlignment.TopLeft
Me.cmdAddDomain.Location = New System.Drawing.Point(661, 192)
Me.cmdAddDomain.Name = "cmdAddDomain"
Me.cmdAddDomain.Size = New System.Drawing.Size(10, 19)
Me.cmdAddDomain.TabIndex = 103
Me.cmdAddDomain.Text = "Add Domains"
Me.cmdAddDomain.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
Me.cmdAddDomain.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
Me.cmdAddDomain.UseVisualStyleBackColor = True
Me.cmdAddDomain.Visible = False
'
'ProfileNameLabel
'
Me.ProfileNameLabel.Location = New System.Drawing.Point(664, 229)
Me.ProfileNameLabel.Name = "Label4"
Me.ProfileNameLabel.Size = New System.Drawing.Size(10, 10)
Me.ProfileNameLabel.TabIndex = 102
Me.ProfileNameLabel.Text = "Profile Name:"
Me.ProfileNameLabel.Visible = False
'
'cmdNewAccountProf
'
Me.cmdNewAccountProf.Image = CType(resources.GetObject("cmdNewAccountProf.Image"), System.Drawing.Image)
Me.cmdNewAccountProf.Location = New System.Drawing.Point(668, 295)
Me.cmdNewAccountProf.Name = "cmdNewAccountProf"
Me.cmdNewAccountProf.Size = New System.Drawing.Size(10, 10)
Me.cmdNewAccountProf.TabIndex = 99
Me.HintToolTip.SetToolTip(Me.cmdNewAccountProf, "New Profile")
Me.cmdNewAccountProf.UseVisualStyleBackColor = True
Me.cmdNewAccountProf.Visible = False
'
'optProfUserGroup
'
Me.optProfUserGroup.Location = New System.Drawing.Point(660, 254)
Me.optProfUserGroup.Name = "optProfUserGroup"
Me.optProfUserGroup.Size = New System.Drawing.Size(11, 18)
Me.optProfUserGroup.TabIndex = 97
Me.optProfUserGroup.TabStop = True
Me.optProfUserGroup.Text = "Select a Scan Profile (Users / Groups)"
Me.optProfUserGroup.UseVisualStyleBackColor = True
Me.optProfUserGroup.Visible = False
'
'cmdEditProfile
'
Me.cmdEditProfile.Image = CType(resources.GetObject("cmdEditProfile.Image"), System.Drawing.Image)
Me.cmdEditProfile.Location = New System.Drawing.Point(667, 244)
Me.cmdEditProfile.Name = "cmdEditProfile"
Me.cmdEditProfile.Size = New System.Drawing.Size(10, 10)
Me.cmdEditProfile.TabIndex = 90
Me.HintToolTip.SetToolTip(Me.cmdEditProfile, "Edit Profile")
Me.cmdEditProfile.UseVisualStyleBackColor = True
Me.cmdEditProfile.Visible = False
'
'cmdNewProfile
'
Me.cmdNewProfile.Image = CType(resources.GetObject("cmdNewProfile.Image"), System.Drawing.Image)
Me.cmdNewProfile.Location = New System.Drawing.Point(664, 176)
Me.cmdNewProfile.Name = "cmdNewProfile"
Me.cmdNewProfile.Size = New System.Drawing.Size(10, 10)
Me.cmdNewProfile.TabIndex = 89
Me.HintToolTip.SetToolTip(Me.cmdNewProfile, "New Profile")
Me.cmdNewProfile.UseVisualStyleBackColor = True
Me.cmdNewProfile.Visible = False
'
'optProfComputer
'
Me.optProfComputer.Location = New System.Drawing.Point(664, 217)
Me.optProfComputer.Name = "optProfComputer"
Me.optProfComputer.Size = New System.Drawing.Size(10, 18)
Me.optProfComputer.TabIndex = 87
Me.optProfComputer.Text = "Select a Scan Profile (Computers)"
Me.optProfComputer.UseVisualStyleBackColor = True
Me.optProfComputer.Visible = False
'
'optSelectServer
'
Me.optSelectServer.Checked = True
Me.optSelectServer.Location = New System.Drawing.Point(659, 36)
Me.optSelectServer.Name = "optSelectServer"
Me.optSelectServer.Size = New System.Drawing.Size(10, 10)
Me.optSelectServer.TabIndex = 86
Me.optSelectServer.TabStop = True
Me.optSelectServer.Text = "Select a server to view all the available accounts"
Me.optSelectServer.UseVisualStyleBackColor = True
Me.optSelectServer.Visible = False
'
'tvwUserListServers
'
Me.tvwUserListServers.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.tvwUserListServers.HideSelection = False
Me.tvwUserListServers.ImageIndex = 0
Me.tvwUserListServers.ImageList = Me.img16by16
Me.tvwUserListServers.Indent = 24
Me.tvwUserListServers.ItemHeight = 20
Me.tvwUserListServers.Location = New System.Drawing.Point(19, 50)
Me.tvwUserListServers.Name = "tvwUserListServers"
Me.tvwUserListServers.SelectedImageIndex = 0
Me.tvwUserListServers.Size = New System.Drawing.Size(529, 239)
Me.tvwUserListServers.TabIndex = 24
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
Me.img16by16.Images.SetKeyName(21, "users")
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
'
'tvwSelected
'
Me.tvwSelected.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
Me.tvwSelected.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.tvwSelected.Indent = 24
Me.tvwSelected.ItemHeight = 20
Me.tvwSelected.Location = New System.Drawing.Point(629, 201)
Me.tvwSelected.Name = "tvwSelected"
Me.tvwSelected.Size = New System.Drawing.Size(10, 10)
Me.tvwSelected.TabIndex = 84
Me.tvwSelected.Visible = False
'
'lblUserSelection
'
Me.lblUserSelection.BackColor = System.Drawing.SystemColors.Control
Me.lblUserSelection.Cursor = System.Windows.Forms.Cursors.Default
Me.lblUserSelection.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.lblUserSelection.ForeColor = System.Drawing.SystemColors.ControlText
Me.lblUserSelection.Location = New System.Drawing.Point(662, 11)
Me.lblUserSelection.Name = "lblUserSelection"
Me.lblUserSelection.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.lblUserSelection.Size = New System.Drawing.Size(10, 22)
Me.lblUserSelection.TabIndex = 85
Me.lblUserSelection.Text = "Select a server to view all the available accounts"
Me.lblUserSelection.Visible = False
'
'cboSavedAccProfile
'
Me.cboSavedAccProfile.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
Me.cboSavedAccProfile.FormattingEnabled = True
Me.cboSavedAccProfile.Location = New System.Drawing.Point(193, 428)
Me.cboSavedAccProfile.Name = "cboSavedAccProfile"
Me.cboSavedAccProfile.Size = New System.Drawing.Size(10, 21)
Me.cboSavedAccProfile.TabIndex = 98
Me.cboSavedAccProfile.Visible = False
'
'cboSavedProfiles
'
Me.cboSavedProfiles.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
Me.cboSavedProfiles.FormattingEnabled = True
Me.cboSavedProfiles.Location = New System.Drawing.Point(161, 421)
Me.cboSavedProfiles.Name = "cboSavedProfiles"
Me.cboSavedProfiles.Size = New System.Drawing.Size(10, 21)
Me.cboSavedProfiles.TabIndex = 88
Me.cboSavedProfiles.Visible = False
'
'frShareListServerSelection
'
Me.frShareListServerSelection.BackColor = System.Drawing.SystemColors.Control
Me.frShareListServerSelection.Controls.Add(Me.tvwSharedFolderListServers)
Me.frShareListServerSelection.Controls.Add(Me.lblShareSelection)
Me.frShareListServerSelection.Cursor = System.Windows.Forms.Cursors.Default
Me.frShareListServerSelection.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.frShareListServerSelection.ForeColor = System.Drawing.SystemColors.ControlText
Me.frShareListServerSelection.Location = New System.Drawing.Point(0, 85)
Me.frShareListServerSelection.Name = "frShareListServerSelection"
Me.frShareListServerSelection.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.frShareListServerSelection.Size = New System.Drawing.Size(691, 329)
Me.frShareListServerSelection.TabIndex = 85
Me.frShareListServerSelection.Text = "Domains/Servers: "
'
'tvwSharedFolderListServers
'
Me.tvwSharedFolderListServers.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.tvwSharedFolderListServers.Indent = 24
Me.tvwSharedFolderListServers.Location = New System.Drawing.Point(13, 36)
Me.tvwSharedFolderListServers.Name = "tvwSharedFolderListServers"
Me.tvwSharedFolderListServers.Size = New System.Drawing.Size(268, 266)
Me.tvwSharedFolderListServers.TabIndex = 25
'
'lblShareSelection
'
Me.lblShareSelection.AutoSize = True
Me.lblShareSelection.BackColor = System.Drawing.SystemColors.Control
Me.lblShareSelection.Cursor = System.Windows.Forms.Cursors.Default
Me.lblShareSelection.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.lblShareSelection.ForeColor = System.Drawing.SystemColors.ControlText
Me.lblShareSelection.Location = New System.Drawing.Point(13, 14)
Me.lblShareSelection.Name = "lblShareSelection"
Me.lblShareSelection.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.lblShareSelection.Size = New System.Drawing.Size(284, 13)
Me.lblShareSelection.TabIndex = 81
Me.lblShareSelection.Text = "Select one or more server(s) to enumerate shared folders"
'
'frSelectAccounts
'
Me.frSelectAccounts.BackColor = System.Drawing.SystemColors.Control
Me.frSelectAccounts.Controls.Add(Me.AccountTipButton)
Me.frSelectAccounts.Controls.Add(Me.cmdReset)
Me.frSelectAccounts.Controls.Add(Me.ServerAccountsLabel)
Me.frSelectAccounts.Controls.Add(Me.AccountNameLabel)
Me.frSelectAccounts.Controls.Add(Me.AccountProfileComboBox)
Me.frSelectAccounts.Controls.Add(Me.cmdBrowse)
Me.frSelectAccounts.Controls.Add(Me.cmdInfoHelp)
Me.frSelectAccounts.Controls.Add(Me.cmdSpecifyAccountName)
Me.frSelectAccounts.Controls.Add(Me.txtSpecifyAccountName)
Me.frSelectAccounts.Controls.Add(Me.ProfileAccountsLabel)
Me.frSelectAccounts.Controls.Add(Me.cmdRemoveAccntFromList)
Me.frSelectAccounts.Controls.Add(Me.lvwSelectedAccounts)
Me.frSelectAccounts.Controls.Add(Me.Label6)
Me.frSelectAccounts.Cursor = System.Windows.Forms.Cursors.Default
Me.frSelectAccounts.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.frSelectAccounts.ForeColor = System.Drawing.SystemColors.ControlText
Me.frSelectAccounts.Location = New System.Drawing.Point(0, 85)
Me.frSelectAccounts.Name = "frSelectAccounts"
Me.frSelectAccounts.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.frSelectAccounts.Size = New System.Drawing.Size(691, 329)
Me.frSelectAccounts.TabIndex = 86
Me.frSelectAccounts.Text = "Domains/Servers: "
'
'AccountTipButton
'
Me.AccountTipButton.AutoSize = True
Me.AccountTipButton.BackColor = System.Drawing.SystemColors.Control
Me.AccountTipButton.Cursor = System.Windows.Forms.Cursors.Hand
Me.AccountTipButton.FlatAppearance.BorderSize = 0
Me.AccountTipButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
Me.AccountTipButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
Me.AccountTipButton.Image = CType(resources.GetObject("Button1.Image"), System.Drawing.Image)
Me.AccountTipButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
Me.AccountTipButton.Location = New System.Drawing.Point(465, 80)
Me.AccountTipButton.Name = "Button1"
Me.AccountTipButton.Size = New System.Drawing.Size(22, 22)
Me.AccountTipButton.TabIndex = 164
Me.AccountTipButton.UseVisualStyleBackColor = False
'
'cmdReset
'
Me.cmdReset.Location = New System.Drawing.Point(615, 150)
Me.cmdReset.Name = "cmdReset"
Me.cmdReset.Size = New System.Drawing.Size(70, 25)
Me.cmdReset.TabIndex = 163
Me.cmdReset.Text = "Re&set"
Me.cmdReset.UseVisualStyleBackColor = True
'
'ServerAccountsLabel
'
Me.ServerAccountsLabel.AutoSize = True
Me.ServerAccountsLabel.Location = New System.Drawing.Point(90, 47)
Me.ServerAccountsLabel.Name = "Label8"
Me.ServerAccountsLabel.Size = New System.Drawing.Size(154, 14)
Me.ServerAccountsLabel.TabIndex = 162
Me.ServerAccountsLabel.Text = "Accounts from domain\server:"
'
'AccountNameLabel
'
Me.AccountNameLabel.AutoSize = True
Me.AccountNameLabel.Location = New System.Drawing.Point(135, 12)
Me.AccountNameLabel.Name = "Label7"
Me.AccountNameLabel.Size = New System.Drawing.Size(109, 14)
Me.AccountNameLabel.TabIndex = 161
Me.AccountNameLabel.Text = "Enter account name :"
'
'AccountProfileComboBox
'
Me.AccountProfileComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
Me.AccountProfileComboBox.FormattingEnabled = True
Me.AccountProfileComboBox.Location = New System.Drawing.Point(250, 77)
Me.AccountProfileComboBox.Name = "cboSavedUserProfiiles"
Me.AccountProfileComboBox.Size = New System.Drawing.Size(199, 22)
Me.AccountProfileComboBox.TabIndex = 158
'
'cmdBrowse
'
Me.cmdBrowse.Location = New System.Drawing.Point(250, 43)
Me.cmdBrowse.Name = "cmdBrowse"
Me.cmdBrowse.Size = New System.Drawing.Size(199, 23)
Me.cmdBrowse.TabIndex = 92
Me.cmdBrowse.Text = "B&rowse and Select"
Me.cmdBrowse.UseVisualStyleBackColor = True
'
'cmdInfoHelp
'
Me.cmdInfoHelp.AutoSize = True
Me.cmdInfoHelp.BackColor = System.Drawing.SystemColors.Control
Me.cmdInfoHelp.Cursor = System.Windows.Forms.Cursors.Hand
Me.cmdInfoHelp.FlatAppearance.BorderSize = 0
Me.cmdInfoHelp.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
Me.cmdInfoHelp.FlatStyle = System.Windows.Forms.FlatStyle.Flat
Me.cmdInfoHelp.Image = CType(resources.GetObject("cmdInfoHelp.Image"), System.Drawing.Image)
Me.cmdInfoHelp.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
Me.cmdInfoHelp.Location = New System.Drawing.Point(557, 10)
Me.cmdInfoHelp.Name = "cmdInfoHelp"
Me.cmdInfoHelp.Size = New System.Drawing.Size(22, 22)
Me.cmdInfoHelp.TabIndex = 91
Me.cmdInfoHelp.UseVisualStyleBackColor = False
'
'cmdSpecifyAccountName
'
Me.cmdSpecifyAccountName.Image = CType(resources.GetObject("cmdSpecifyAccountName.Image"), System.Drawing.Image)
Me.cmdSpecifyAccountName.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
Me.cmdSpecifyAccountName.Location = New System.Drawing.Point(465, 9)
Me.cmdSpecifyAccountName.Name = "cmdSpecifyAccountName"
Me.cmdSpecifyAccountName.Size = New System.Drawing.Size(86, 23)
Me.cmdSpecifyAccountName.TabIndex = 90
Me.cmdSpecifyAccountName.Text = "A&dd to list"
Me.cmdSpecifyAccountName.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
Me.cmdSpecifyAccountName.UseVisualStyleBackColor = True
'
'txtSpecifyAccountName
'
Me.txtSpecifyAccountName.Location = New System.Drawing.Point(250, 8)
Me.txtSpecifyAccountName.Name = "txtSpecifyAccountName"
Me.txtSpecifyAccountName.Size = New System.Drawing.Size(199, 20)
Me.txtSpecifyAccountName.TabIndex = 89
'
'ProfileAccountsLabel
'
Me.ProfileAccountsLabel.AutoSize = True
Me.ProfileAccountsLabel.Location = New System.Drawing.Point(16, 80)
Me.ProfileAccountsLabel.Name = "lblSpecifyAccountName"
Me.ProfileAccountsLabel.Size = New System.Drawing.Size(228, 14)
Me.ProfileAccountsLabel.TabIndex = 88
Me.ProfileAccountsLabel.Text = "Accounts from Scan Profiles (Users/Groups):"
'
'cmdRemoveAccntFromList
'
Me.cmdRemoveAccntFromList.BackColor = System.Drawing.SystemColors.Control
Me.cmdRemoveAccntFromList.Cursor = System.Windows.Forms.Cursors.Default
Me.cmdRemoveAccntFromList.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.cmdRemoveAccntFromList.ForeColor = System.Drawing.SystemColors.ControlText
Me.cmdRemoveAccntFromList.Location = New System.Drawing.Point(615, 119)
Me.cmdRemoveAccntFromList.Name = "cmdRemoveAccntFromList"
Me.cmdRemoveAccntFromList.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.cmdRemoveAccntFromList.Size = New System.Drawing.Size(70, 25)
Me.cmdRemoveAccntFromList.TabIndex = 34
Me.cmdRemoveAccntFromList.Text = "Re&move"
Me.cmdRemoveAccntFromList.UseVisualStyleBackColor = True
'
'lvwSelectedAccounts
'
Me.lvwSelectedAccounts.BackColor = System.Drawing.SystemColors.Window
Me.lvwSelectedAccounts.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.lvwSelectedAccounts.ForeColor = System.Drawing.SystemColors.WindowText
Me.lvwSelectedAccounts.LabelEdit = True
Me.lvwSelectedAccounts.Location = New System.Drawing.Point(16, 119)
Me.lvwSelectedAccounts.Name = "lvwSelectedAccounts"
Me.lvwSelectedAccounts.Size = New System.Drawing.Size(593, 206)
Me.lvwSelectedAccounts.TabIndex = 33
Me.lvwSelectedAccounts.UseCompatibleStateImageBehavior = False
'
'Label6
'
Me.Label6.BackColor = System.Drawing.SystemColors.Control
Me.Label6.Cursor = System.Windows.Forms.Cursors.Default
Me.Label6.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.Label6.ForeColor = System.Drawing.SystemColors.ControlText
Me.Label6.Location = New System.Drawing.Point(15, 104)
Me.Label6.Name = "Label6"
Me.Label6.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.Label6.Size = New System.Drawing.Size(145, 18)
Me.Label6.TabIndex = 78
Me.Label6.Text = "Selected Accounts:"
'
'chkUsethisEnum
'
Me.chkUsethisEnum.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.chkUsethisEnum.Location = New System.Drawing.Point(48, 421)
Me.chkUsethisEnum.Name = "chkUsethisEnum"
Me.chkUsethisEnum.Size = New System.Drawing.Size(10, 10)
Me.chkUsethisEnum.TabIndex = 87
Me.chkUsethisEnum.Text = "&Use this enumeration for future use"
Me.chkUsethisEnum.UseVisualStyleBackColor = False
Me.chkUsethisEnum.Visible = False
'
'lvwAccountsList
'
Me.lvwAccountsList.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.lvwAccountsList.LabelEdit = True
Me.lvwAccountsList.Location = New System.Drawing.Point(70, 422)
Me.lvwAccountsList.Name = "lvwAccountsList"
Me.lvwAccountsList.Size = New System.Drawing.Size(10, 10)
Me.lvwAccountsList.TabIndex = 31
Me.lvwAccountsList.UseCompatibleStateImageBehavior = False
Me.lvwAccountsList.Visible = False
'
'cmdAddAccntToList
'
Me.cmdAddAccntToList.BackColor = System.Drawing.SystemColors.Control
Me.cmdAddAccntToList.Cursor = System.Windows.Forms.Cursors.Default
Me.cmdAddAccntToList.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.cmdAddAccntToList.ForeColor = System.Drawing.SystemColors.ControlText
Me.cmdAddAccntToList.Location = New System.Drawing.Point(93, 422)
Me.cmdAddAccntToList.Name = "cmdAddAccntToList"
Me.cmdAddAccntToList.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.cmdAddAccntToList.Size = New System.Drawing.Size(10, 10)
Me.cmdAddAccntToList.TabIndex = 32
Me.cmdAddAccntToList.Text = "Ad&d ->"
Me.cmdAddAccntToList.UseVisualStyleBackColor = True
Me.cmdAddAccntToList.Visible = False
'
'Frame12
'
Me.Frame12.BackColor = System.Drawing.SystemColors.Control
Me.Frame12.Controls.Add(Me.cmdShowAccounts)
Me.Frame12.Controls.Add(Me.chkUser)
Me.Frame12.Controls.Add(Me.chkLocalGroup)
Me.Frame12.Controls.Add(Me.chkGlobalGroup)
Me.Frame12.Controls.Add(Me.Label9)
Me.Frame12.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.Frame12.ForeColor = System.Drawing.SystemColors.ControlText
Me.Frame12.Location = New System.Drawing.Point(35, 401)
Me.Frame12.Name = "Frame12"
Me.Frame12.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.Frame12.Size = New System.Drawing.Size(10, 10)
Me.Frame12.TabIndex = 76
Me.Frame12.TabStop = False
Me.Frame12.Visible = False
'
'cmdShowAccounts
'
Me.cmdShowAccounts.BackColor = System.Drawing.SystemColors.Control
Me.cmdShowAccounts.Cursor = System.Windows.Forms.Cursors.Default
Me.cmdShowAccounts.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.cmdShowAccounts.ForeColor = System.Drawing.SystemColors.ControlText
Me.cmdShowAccounts.Location = New System.Drawing.Point(442, 7)
Me.cmdShowAccounts.Name = "cmdShowAccounts"
Me.cmdShowAccounts.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.cmdShowAccounts.Size = New System.Drawing.Size(10, 24)
Me.cmdShowAccounts.TabIndex = 29
Me.cmdShowAccounts.Text = "Re&fresh Accounts"
Me.cmdShowAccounts.UseVisualStyleBackColor = True
'
'chkUser
'
Me.chkUser.AutoSize = True
Me.chkUser.BackColor = System.Drawing.SystemColors.Control
Me.chkUser.Cursor = System.Windows.Forms.Cursors.Default
Me.chkUser.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.chkUser.ForeColor = System.Drawing.SystemColors.ControlText
Me.chkUser.Location = New System.Drawing.Point(90, 11)
Me.chkUser.Name = "chkUser"
Me.chkUser.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.chkUser.Size = New System.Drawing.Size(90, 17)
Me.chkUser.TabIndex = 26
Me.chkUser.Text = "User Account"
Me.chkUser.UseVisualStyleBackColor = False
'
'chkLocalGroup
'
Me.chkLocalGroup.AutoSize = True
Me.chkLocalGroup.BackColor = System.Drawing.SystemColors.Control
Me.chkLocalGroup.Cursor = System.Windows.Forms.Cursors.Default
Me.chkLocalGroup.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.chkLocalGroup.ForeColor = System.Drawing.SystemColors.ControlText
Me.chkLocalGroup.Location = New System.Drawing.Point(186, 12)
Me.chkLocalGroup.Name = "chkLocalGroup"
Me.chkLocalGroup.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.chkLocalGroup.Size = New System.Drawing.Size(82, 17)
Me.chkLocalGroup.TabIndex = 27
Me.chkLocalGroup.Text = "Local Group"
Me.chkLocalGroup.UseVisualStyleBackColor = False
'
'chkGlobalGroup
'
Me.chkGlobalGroup.AutoSize = True
Me.chkGlobalGroup.BackColor = System.Drawing.SystemColors.Control
Me.chkGlobalGroup.Cursor = System.Windows.Forms.Cursors.Default
Me.chkGlobalGroup.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.chkGlobalGroup.ForeColor = System.Drawing.SystemColors.ControlText
Me.chkGlobalGroup.Location = New System.Drawing.Point(274, 12)
Me.chkGlobalGroup.Name = "chkGlobalGroup"
Me.chkGlobalGroup.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.chkGlobalGroup.Size = New System.Drawing.Size(87, 17)
Me.chkGlobalGroup.TabIndex = 28
Me.chkGlobalGroup.Text = "Global Group"
Me.chkGlobalGroup.UseVisualStyleBackColor = False
'
'Label9
'
Me.Label9.BackColor = System.Drawing.SystemColors.Control
Me.Label9.Cursor = System.Windows.Forms.Cursors.Default
Me.Label9.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.Label9.ForeColor = System.Drawing.SystemColors.ControlText
Me.Label9.Location = New System.Drawing.Point(10, 12)
Me.Label9.Name = "Label9"
Me.Label9.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.Label9.Size = New System.Drawing.Size(82, 16)
Me.Label9.TabIndex = 87
Me.Label9.Text = "Account Type:"
'
'Label3
'
Me.Label3.BackColor = System.Drawing.SystemColors.Control
Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
Me.Label3.Location = New System.Drawing.Point(20, 424)
Me.Label3.Name = "Label3"
Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.Label3.Size = New System.Drawing.Size(10, 10)
Me.Label3.TabIndex = 77
Me.Label3.Text = "To view only a desired set of accounts, select the account type using the checkb" & _
    "oxes given below and then click Refresh Accounts."
Me.Label3.Visible = False
'
'frFolders
'
Me.frFolders.BackColor = System.Drawing.SystemColors.Control
Me.frFolders.Controls.Add(Me.cmdShareProfileInfo)
Me.frFolders.Controls.Add(Me.Label10)
Me.frFolders.Controls.Add(Me.ProfileComboBox)
Me.frFolders.Controls.Add(Me.RemoveFolderButton)
Me.frFolders.Controls.Add(Me.chkIncludeSID)
Me.frFolders.Controls.Add(Me.chkIncludeMembership)
Me.frFolders.Controls.Add(Me.AddServer)
Me.frFolders.Controls.Add(Me.cmdImportFolderUNCPathFromFile)
Me.frFolders.Controls.Add(Me.chkHideIdenticalPermissions)
Me.frFolders.Controls.Add(Me.chkSelectAllFolders)
Me.frFolders.Controls.Add(Me.cmdEditFolderSettings)
Me.frFolders.Controls.Add(Me.txtFolderPath)
Me.frFolders.Controls.Add(Me.cmdAddFolder)
Me.frFolders.Controls.Add(Me.lvwFolders)
Me.frFolders.Controls.Add(Me.Label1)
Me.frFolders.Cursor = System.Windows.Forms.Cursors.Default
Me.frFolders.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.frFolders.ForeColor = System.Drawing.SystemColors.ControlText
Me.frFolders.Location = New System.Drawing.Point(0, 85)
Me.frFolders.Name = "frFolders"
Me.frFolders.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.frFolders.Size = New System.Drawing.Size(691, 329)
Me.frFolders.TabIndex = 87
Me.frFolders.Text = "Domains/Servers: "
'
'cmdShareProfileInfo
'
Me.cmdShareProfileInfo.AutoSize = True
Me.cmdShareProfileInfo.BackColor = System.Drawing.SystemColors.Control
Me.cmdShareProfileInfo.Cursor = System.Windows.Forms.Cursors.Hand
Me.cmdShareProfileInfo.FlatAppearance.BorderSize = 0
Me.cmdShareProfileInfo.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
Me.cmdShareProfileInfo.FlatStyle = System.Windows.Forms.FlatStyle.Flat
Me.cmdShareProfileInfo.Image = CType(resources.GetObject("cmdShareProfileInfo.Image"), System.Drawing.Image)
Me.cmdShareProfileInfo.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
Me.cmdShareProfileInfo.Location = New System.Drawing.Point(432, 44)
Me.cmdShareProfileInfo.Name = "cmdShareProfileInfo"
Me.cmdShareProfileInfo.Size = New System.Drawing.Size(22, 22)
Me.cmdShareProfileInfo.TabIndex = 165
Me.cmdShareProfileInfo.UseVisualStyleBackColor = False
'
'Label10
'
Me.Label10.AutoSize = True
Me.Label10.BackColor = System.Drawing.SystemColors.Control
Me.Label10.Cursor = System.Windows.Forms.Cursors.Default
Me.Label10.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.Label10.ForeColor = System.Drawing.SystemColors.ControlText
Me.Label10.Location = New System.Drawing.Point(25, 47)
Me.Label10.Name = "Label10"
Me.Label10.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.Label10.Size = New System.Drawing.Size(111, 13)
Me.Label10.TabIndex = 80
Me.Label10.Text = "Scan Profile (Shares):"
'
'ProfileComboBox
'
Me.ProfileComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
Me.ProfileComboBox.FormattingEnabled = True
Me.ProfileComboBox.Location = New System.Drawing.Point(142, 44)
Me.ProfileComboBox.Name = "cboSavedShareProfiles"
Me.ProfileComboBox.Size = New System.Drawing.Size(281, 22)
Me.ProfileComboBox.TabIndex = 79
'
'RemoveFolderButton
'
Me.RemoveFolderButton.Location = New System.Drawing.Point(622, 135)
Me.RemoveFolderButton.Name = "cmdRemove"
Me.RemoveFolderButton.Size = New System.Drawing.Size(62, 23)
Me.RemoveFolderButton.TabIndex = 78
Me.RemoveFolderButton.Text = "Re&move"
Me.RemoveFolderButton.UseVisualStyleBackColor = True
'
'chkIncludeSID
'
Me.chkIncludeSID.AutoSize = True
Me.chkIncludeSID.BackColor = System.Drawing.SystemColors.Control
Me.chkIncludeSID.Cursor = System.Windows.Forms.Cursors.Default
Me.chkIncludeSID.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.chkIncludeSID.ForeColor = System.Drawing.SystemColors.ControlText
Me.chkIncludeSID.Location = New System.Drawing.Point(16, 309)
Me.chkIncludeSID.Name = "chkIncludeSID"
Me.chkIncludeSID.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.chkIncludeSID.Size = New System.Drawing.Size(81, 17)
Me.chkIncludeSID.TabIndex = 77
Me.chkIncludeSID.Text = "Include &SID"
Me.chkIncludeSID.UseVisualStyleBackColor = False
'
'chkIncludeMembership
'
Me.chkIncludeMembership.AutoSize = True
Me.chkIncludeMembership.BackColor = System.Drawing.SystemColors.Control
Me.chkIncludeMembership.Cursor = System.Windows.Forms.Cursors.Default
Me.chkIncludeMembership.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.chkIncludeMembership.ForeColor = System.Drawing.SystemColors.ControlText
Me.chkIncludeMembership.Location = New System.Drawing.Point(16, 286)
Me.chkIncludeMembership.Name = "chkIncludeMembership"
Me.chkIncludeMembership.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.chkIncludeMembership.Size = New System.Drawing.Size(209, 17)
Me.chkIncludeMembership.TabIndex = 76
Me.chkIncludeMembership.Text = "Include &group membership information"
Me.chkIncludeMembership.UseVisualStyleBackColor = False
'
'AddServer
'
Me.AddServer.BackColor = System.Drawing.SystemColors.ControlLight
Me.AddServer.Location = New System.Drawing.Point(622, 72)
Me.AddServer.Name = "AddServer"
Me.AddServer.Size = New System.Drawing.Size(63, 25)
Me.AddServer.TabIndex = 75
Me.AddServer.Text = "&Add From"
Me.AddServer.UseVisualStyleBackColor = True
'
'cmdImportFolderUNCPathFromFile
'
Me.cmdImportFolderUNCPathFromFile.BackColor = System.Drawing.SystemColors.Control
Me.cmdImportFolderUNCPathFromFile.Cursor = System.Windows.Forms.Cursors.Default
Me.cmdImportFolderUNCPathFromFile.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.cmdImportFolderUNCPathFromFile.ForeColor = System.Drawing.SystemColors.ControlText
Me.cmdImportFolderUNCPathFromFile.Location = New System.Drawing.Point(622, 104)
Me.cmdImportFolderUNCPathFromFile.Name = "cmdImportFolderUNCPathFromFile"
Me.cmdImportFolderUNCPathFromFile.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.cmdImportFolderUNCPathFromFile.Size = New System.Drawing.Size(63, 25)
Me.cmdImportFolderUNCPathFromFile.TabIndex = 38
Me.cmdImportFolderUNCPathFromFile.Text = "&Import"
Me.cmdImportFolderUNCPathFromFile.UseVisualStyleBackColor = True
'
'chkHideIdenticalPermissions
'
Me.chkHideIdenticalPermissions.AutoSize = True
Me.chkHideIdenticalPermissions.BackColor = System.Drawing.SystemColors.Control
Me.chkHideIdenticalPermissions.Cursor = System.Windows.Forms.Cursors.Default
Me.chkHideIdenticalPermissions.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.chkHideIdenticalPermissions.ForeColor = System.Drawing.SystemColors.ControlText
Me.chkHideIdenticalPermissions.Location = New System.Drawing.Point(16, 265)
Me.chkHideIdenticalPermissions.Name = "chkHideIdenticalPermissions"
Me.chkHideIdenticalPermissions.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.chkHideIdenticalPermissions.Size = New System.Drawing.Size(370, 17)
Me.chkHideIdenticalPermissions.TabIndex = 40
Me.chkHideIdenticalPermissions.Text = "&Do not display files that have the same permissions as the parent folder"
Me.chkHideIdenticalPermissions.UseVisualStyleBackColor = False
'
'chkSelectAllFolders
'
Me.chkSelectAllFolders.BackColor = System.Drawing.SystemColors.Control
Me.chkSelectAllFolders.Cursor = System.Windows.Forms.Cursors.Default
Me.chkSelectAllFolders.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.chkSelectAllFolders.ForeColor = System.Drawing.SystemColors.ControlText
Me.chkSelectAllFolders.Location = New System.Drawing.Point(312, 282)
Me.chkSelectAllFolders.Name = "chkSelectAllFolders"
Me.chkSelectAllFolders.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.chkSelectAllFolders.Size = New System.Drawing.Size(10, 10)
Me.chkSelectAllFolders.TabIndex = 39
Me.chkSelectAllFolders.Text = "&Select all"
Me.chkSelectAllFolders.UseVisualStyleBackColor = False
Me.chkSelectAllFolders.Visible = False
'
'cmdEditFolderSettings
'
Me.cmdEditFolderSettings.BackColor = System.Drawing.SystemColors.Control
Me.cmdEditFolderSettings.Cursor = System.Windows.Forms.Cursors.Default
Me.cmdEditFolderSettings.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.cmdEditFolderSettings.ForeColor = System.Drawing.SystemColors.ControlText
Me.cmdEditFolderSettings.Location = New System.Drawing.Point(509, 262)
Me.cmdEditFolderSettings.Name = "cmdEditFolderSettings"
Me.cmdEditFolderSettings.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.cmdEditFolderSettings.Size = New System.Drawing.Size(107, 26)
Me.cmdEditFolderSettings.TabIndex = 41
Me.cmdEditFolderSettings.Text = "&Edit Folder Options"
Me.cmdEditFolderSettings.UseVisualStyleBackColor = True
'
'txtFolderPath
'
Me.txtFolderPath.AcceptsReturn = True
Me.txtFolderPath.BackColor = System.Drawing.SystemColors.Window
Me.txtFolderPath.Cursor = System.Windows.Forms.Cursors.IBeam
Me.txtFolderPath.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.txtFolderPath.ForeColor = System.Drawing.SystemColors.WindowText
Me.txtFolderPath.Location = New System.Drawing.Point(142, 11)
Me.txtFolderPath.MaxLength = 0
Me.txtFolderPath.Name = "txtFolderPath"
Me.txtFolderPath.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.txtFolderPath.Size = New System.Drawing.Size(395, 21)
Me.txtFolderPath.TabIndex = 35
'
'cmdAddFolder
'
Me.cmdAddFolder.BackColor = System.Drawing.SystemColors.Control
Me.cmdAddFolder.Cursor = System.Windows.Forms.Cursors.Default
Me.cmdAddFolder.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.cmdAddFolder.ForeColor = System.Drawing.SystemColors.ControlText
Me.cmdAddFolder.Location = New System.Drawing.Point(543, 9)
Me.cmdAddFolder.Name = "cmdAddFolder"
Me.cmdAddFolder.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.cmdAddFolder.Size = New System.Drawing.Size(60, 23)
Me.cmdAddFolder.TabIndex = 36
Me.cmdAddFolder.Text = "Ad&d"
Me.cmdAddFolder.UseVisualStyleBackColor = True
'
'lvwFolders
'
Me.lvwFolders.BackColor = System.Drawing.SystemColors.Window
Me.lvwFolders.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.lvwFolders.ForeColor = System.Drawing.SystemColors.WindowText
Me.lvwFolders.HideSelection = False
Me.lvwFolders.LabelEdit = True
Me.lvwFolders.Location = New System.Drawing.Point(16, 72)
Me.lvwFolders.Name = "lvwFolders"
Me.lvwFolders.Size = New System.Drawing.Size(600, 183)
Me.lvwFolders.TabIndex = 37
Me.lvwFolders.UseCompatibleStateImageBehavior = False
'
'Label1
'
Me.Label1.AutoSize = True
Me.Label1.BackColor = System.Drawing.SystemColors.Control
Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
Me.Label1.Location = New System.Drawing.Point(16, 15)
Me.Label1.Name = "Label1"
Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.Label1.Size = New System.Drawing.Size(122, 13)
Me.Label1.TabIndex = 74
Me.Label1.Text = "Share/Folder UNC Path:"
'
'lblInfo
'
Me.lblInfo.BackColor = System.Drawing.Color.White
Me.lblInfo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.lblInfo.Location = New System.Drawing.Point(7, 0)
Me.lblInfo.Name = "lblInfo"
Me.lblInfo.Size = New System.Drawing.Size(73, 21)
Me.lblInfo.TabIndex = 88
Me.lblInfo.Text = "Step 2 of 3"
Me.lblInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
'
'fraReportSelection
'
Me.fraReportSelection.BackColor = System.Drawing.SystemColors.Control
Me.fraReportSelection.Controls.Add(Me.ReportGroupBox)
Me.fraReportSelection.Controls.Add(Me.tvwBuiltinReport)
Me.fraReportSelection.Cursor = System.Windows.Forms.Cursors.Default
Me.fraReportSelection.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.fraReportSelection.ForeColor = System.Drawing.SystemColors.ControlText
Me.fraReportSelection.Location = New System.Drawing.Point(0, 85)
Me.fraReportSelection.Name = "fraReportSelection"
Me.fraReportSelection.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.fraReportSelection.Size = New System.Drawing.Size(691, 329)
Me.fraReportSelection.TabIndex = 86
Me.fraReportSelection.Text = "Domains/Servers: "
'
'ReportGroupBox
'
Me.ReportGroupBox.Controls.Add(Me.txtDescription)
Me.ReportGroupBox.ForeColor = System.Drawing.SystemColors.ControlText
Me.ReportGroupBox.Location = New System.Drawing.Point(522, 9)
Me.ReportGroupBox.Name = "grpDescription"
Me.ReportGroupBox.Size = New System.Drawing.Size(156, 316)
Me.ReportGroupBox.TabIndex = 27
Me.ReportGroupBox.TabStop = False
Me.ReportGroupBox.Text = "Description"
'
'txtDescription
'
Me.txtDescription.BackColor = System.Drawing.SystemColors.Window
Me.txtDescription.Dock = System.Windows.Forms.DockStyle.Fill
Me.txtDescription.Location = New System.Drawing.Point(3, 16)
Me.txtDescription.Multiline = True
Me.txtDescription.Name = "txtDescription"
Me.txtDescription.ReadOnly = True
Me.txtDescription.Size = New System.Drawing.Size(150, 297)
Me.txtDescription.TabIndex = 26
'
'tvwBuiltinReport
'
Me.tvwBuiltinReport.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.tvwBuiltinReport.HideSelection = False
Me.tvwBuiltinReport.Indent = 24
Me.tvwBuiltinReport.ItemHeight = 20
Me.tvwBuiltinReport.Location = New System.Drawing.Point(10, 12)
Me.tvwBuiltinReport.Name = "tvwBuiltinReport"
Me.tvwBuiltinReport.Size = New System.Drawing.Size(506, 313)
Me.tvwBuiltinReport.TabIndex = 25
'
'cmdEditAccountProf
'
Me.cmdEditAccountProf.Image = CType(resources.GetObject("cmdEditAccountProf.Image"), System.Drawing.Image)
Me.cmdEditAccountProf.Location = New System.Drawing.Point(125, 432)
Me.cmdEditAccountProf.Name = "cmdEditAccountProf"
Me.cmdEditAccountProf.Size = New System.Drawing.Size(10, 10)
Me.cmdEditAccountProf.TabIndex = 100
Me.HintToolTip.SetToolTip(Me.cmdEditAccountProf, "Edit Profile")
Me.cmdEditAccountProf.UseVisualStyleBackColor = True
Me.cmdEditAccountProf.Visible = False
'
'FooterPictureBox
'
Me.FooterPictureBox.BackColor = System.Drawing.Color.White
Me.FooterPictureBox.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
Me.FooterPictureBox.Location = New System.Drawing.Point(612, 18)
Me.FooterPictureBox.Name = "PictureBox2"
Me.FooterPictureBox.Size = New System.Drawing.Size(41, 37)
Me.FooterPictureBox.TabIndex = 16
Me.FooterPictureBox.TabStop = False
'
'HeaderPictureBox
'
Me.HeaderPictureBox.BackColor = System.Drawing.Color.White
Me.HeaderPictureBox.Dock = System.Windows.Forms.DockStyle.Top
Me.HeaderPictureBox.Location = New System.Drawing.Point(0, 0)
Me.HeaderPictureBox.Name = "PictureBox1"
Me.HeaderPictureBox.Size = New System.Drawing.Size(691, 76)
Me.HeaderPictureBox.TabIndex = 12
Me.HeaderPictureBox.TabStop = False
'
'HiddenProfileNameLabel
'
Me.HiddenProfileNameLabel.Location = New System.Drawing.Point(145, 419)
Me.HiddenProfileNameLabel.Name = "Label2"
Me.HiddenProfileNameLabel.Size = New System.Drawing.Size(10, 10)
Me.HiddenProfileNameLabel.TabIndex = 101
Me.HiddenProfileNameLabel.Text = "Profile Name:"
Me.HiddenProfileNameLabel.Visible = False
'
'frmBRWizardForPermission
'
Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
Me.ClientSize = New System.Drawing.Size(691, 451)
Me.Controls.Add(Me.frFolders)
Me.Controls.Add(Me.frSelectAccounts)
Me.Controls.Add(Me.fraReportSelection)
Me.Controls.Add(Me.MainLayoutPanel)
Me.Controls.Add(Me.frUserListServerSelection)
Me.Controls.Add(Me.HiddenProfileNameLabel)
Me.Controls.Add(Me.cboSavedAccProfile)
Me.Controls.Add(Me.frShareListServerSelection)
Me.Controls.Add(Me.cmdEditAccountProf)
Me.Controls.Add(Me.lvwAccountsList)
Me.Controls.Add(Me.cmdAddAccntToList)
Me.Controls.Add(Me.chkUsethisEnum)
Me.Controls.Add(Me.lblBanner)
Me.Controls.Add(Me.lblInfo)
Me.Controls.Add(Me.cboSavedProfiles)
Me.Controls.Add(Me.cmdClose)
Me.Controls.Add(Me.cmdOK)
Me.Controls.Add(Me.cmdCancel)
Me.Controls.Add(Me.Frame12)
Me.Controls.Add(Me.Label3)
Me.Controls.Add(Me.ButtonLayoutPanel)
Me.Controls.Add(Me.FooterPictureBox)
Me.Controls.Add(Me.HeaderLabel)
Me.Controls.Add(Me.HeaderPictureBox)
Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
Me.MaximizeBox = False
Me.MinimizeBox = False
Me.Name = "frmBRWizardForPermission"
Me.ShowIcon = False
Me.ShowInTaskbar = False
Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
Me.Text = "frmBRWizardForPermission"
Me.frUserListServerSelection.ResumeLayout(False)
Me.frUserListServerSelection.PerformLayout()
Me.ActionToolStrip.ResumeLayout(False)
Me.ActionToolStrip.PerformLayout()
Me.frShareListServerSelection.ResumeLayout(False)
Me.frShareListServerSelection.PerformLayout()
Me.frSelectAccounts.ResumeLayout(False)
Me.frSelectAccounts.PerformLayout()
Me.Frame12.ResumeLayout(False)
Me.Frame12.PerformLayout()
Me.frFolders.ResumeLayout(False)
Me.frFolders.PerformLayout()
Me.fraReportSelection.ResumeLayout(False)
Me.ReportGroupBox.ResumeLayout(False)
Me.ReportGroupBox.PerformLayout()
CType(Me.FooterPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
CType(Me.HeaderPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
Me.ResumeLayout(False)

End Sub
End Class
End Namespace
