Namespace NTFSAUDITOR
Partial Class frmPowerSearchWizard
	Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me._components = New System.ComponentModel.Container()
		Dim Nodes As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPowerSearchWizard))
		Dim TreeNode1 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Full Control")
		Dim TreeNode2 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Modify")
		Dim TreeNode3 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read and Execute (List Folder Contents)")
		Dim TreeNode4 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read,Write and Execute")
		Dim TreeNode5 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read")
		Dim TreeNode6 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Write")
		Dim TreeNode7 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Traverse Folder / Execute File")
		Dim TreeNode8 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("List Folder / Read Data")
		Dim TreeNode9 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Attributes")
		Dim TreeNode10 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Extended Attributes")
		Dim TreeNode11 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Create Files / Write Data")
		Dim TreeNode12 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Create Folders / Append Data")
		Dim TreeNode13 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Write Attributes")
		Dim TreeNode14 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Write Extended Attributes")
		Dim TreeNode15 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Delete Subfolders and Files")
		Dim TreeNode16 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Delete")
		Dim TreeNode17 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Permissions")
		Dim TreeNode18 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Change Permissions")
		Dim TreeNode19 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Take Ownership")
		Dim TreeNode20 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Full Control")
		Dim TreeNode21 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Traverse Folder / Execute File")
		Dim TreeNode22 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("List Folder / Read Data")
		Dim TreeNode23 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Attributes")
		Dim TreeNode24 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Extended Attributes")
		Dim TreeNode25 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Create Files / Write Data")
		Dim TreeNode26 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Create Folders / Append Data")
		Dim TreeNode27 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Write Attributes")
		Dim TreeNode28 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Write Extended Attributes")
		Dim TreeNode29 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Delete Subfolders and Files")
		Dim TreeNode30 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Delete")
		Dim TreeNode31 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Permissions")
		Dim TreeNode32 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Change Permissions")
		Dim TreeNode33 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Take Ownership")
		Me.lblDescription = New System.Windows.Forms.Label
		Me.lblBanner = New System.Windows.Forms.Label
		Me.cmdClose = New System.Windows.Forms.Button
		Me.cmdOK = New System.Windows.Forms.Button
		Me.cmdCancel = New System.Windows.Forms.Button
		Me.Sep2 = New System.Windows.Forms.TableLayoutPanel
		Me.pnlFolders = New System.Windows.Forms.Panel
		Me.cmdShareProfileInfo = New System.Windows.Forms.Button
		Me.Label2 = New System.Windows.Forms.Label
		Me.cboSavedShareProfiles = New System.Windows.Forms.ComboBox
		Me.cmdRemove = New System.Windows.Forms.Button
		Me.chkFiles = New System.Windows.Forms.CheckBox
		Me.AddServer = New System.Windows.Forms.Button
		Me.cmdImportFolderUNCPathFromFile = New System.Windows.Forms.Button
		Me.chkHideIdenticalPermissions = New System.Windows.Forms.CheckBox
		Me.chkSelectAllFolders = New System.Windows.Forms.CheckBox
		Me.cmdEditFolderSettings = New System.Windows.Forms.Button
		Me.txtFolderPath = New System.Windows.Forms.TextBox
		Me.cmdAddFolder = New System.Windows.Forms.Button
		Me.lvwFolders = New System.Windows.Forms.ListView
		Me.Label1 = New System.Windows.Forms.Label
		Me.FolderToolTip = New System.Windows.Forms.ToolTip(Me._components)
		Me.PathToolTip = New System.Windows.Forms.ToolTip(Me._components)
		Me.InnerPanel = New System.Windows.Forms.Panel
		Me.chkExactPerms = New System.Windows.Forms.CheckBox
		Me.ContentPanel = New System.Windows.Forms.Panel
		Me.OptionsGroupBox = New System.Windows.Forms.GroupBox
		Me.optShowExplicit = New System.Windows.Forms.RadioButton
		Me.optShowInherited = New System.Windows.Forms.RadioButton
		Me.optShowBoth = New System.Windows.Forms.RadioButton
		Me.chkAllow = New System.Windows.Forms.CheckBox
		Me.chkDeny = New System.Windows.Forms.CheckBox
		Me.PermissionsGroupBox = New System.Windows.Forms.GroupBox
		Me.trvBasicPermissions = New System.Windows.Forms.TreeView
		Me.trvAdvancedPermissions = New System.Windows.Forms.TreeView
		Me.optAdvPermission = New System.Windows.Forms.RadioButton
		Me.optBasicPermission = New System.Windows.Forms.RadioButton
		Me.SecondaryPanel = New System.Windows.Forms.Panel
		Me.txtReportDecription = New System.Windows.Forms.TextBox
		Me.txtReportName = New System.Windows.Forms.TextBox
		Me.DescriptionLabel = New System.Windows.Forms.Label
		Me.SearchNameLabel = New System.Windows.Forms.Label
		Me.ButtonLayoutPanel = New System.Windows.Forms.TableLayoutPanel
		Me.pnlAccountsSelection = New System.Windows.Forms.Panel
		Me.ProfileTipButton = New System.Windows.Forms.Button
		Me.ServerAccountsLabel = New System.Windows.Forms.Label
		Me.AccountNameLabel = New System.Windows.Forms.Label
		Me.ProfileAccountsLabel = New System.Windows.Forms.Label
		Me.cmdReset = New System.Windows.Forms.Button
		Me.cmdBrowse = New System.Windows.Forms.Button
		Me.AccountComboBox = New System.Windows.Forms.ComboBox
		Me.cmdRemoveAccounts = New System.Windows.Forms.Button
		Me.cmdLoadLocalAccounts = New System.Windows.Forms.Button
		Me.cmdUserAcctInfo = New System.Windows.Forms.Button
		Me.cmdAdUserAccounts = New System.Windows.Forms.Button
		Me.AccountNameTextBox = New System.Windows.Forms.TextBox
		Me.lvwSelectedAccounts = New System.Windows.Forms.ListView
		Me.ListView3 = New System.Windows.Forms.ListView
		Me.Label4 = New System.Windows.Forms.Label
		Me.PreviewPictureRight = New System.Windows.Forms.PictureBox
		Me.PreviewPictureLeft = New System.Windows.Forms.PictureBox
		Me.HintToolTip = New System.Windows.Forms.ToolTip(Me._components)
		Me.pnlSACL = New System.Windows.Forms.Panel
		Me.chkShowExactSACL = New System.Windows.Forms.CheckBox
		Me.AuditOptionsPanel = New System.Windows.Forms.Panel
		Me.grpAuditType = New System.Windows.Forms.GroupBox
		Me.chkAll = New System.Windows.Forms.CheckBox
		Me.optSaclExplicit = New System.Windows.Forms.RadioButton
		Me.optSaclInherit = New System.Windows.Forms.RadioButton
		Me.optSaclShowBoth = New System.Windows.Forms.RadioButton
		Me.chkSuccess = New System.Windows.Forms.CheckBox
		Me.chkFailure = New System.Windows.Forms.CheckBox
		Me.grpPermissions = New System.Windows.Forms.GroupBox
		Me.trvAuditPermissions = New System.Windows.Forms.TreeView
		Me.pnlFolders.SuspendLayout()
		Me.InnerPanel.SuspendLayout()
		Me.ContentPanel.SuspendLayout()
		Me.OptionsGroupBox.SuspendLayout()
		Me.PermissionsGroupBox.SuspendLayout()
		Me.SecondaryPanel.SuspendLayout()
		Me.pnlAccountsSelection.SuspendLayout()
		CType(Me.PreviewPictureRight, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.PreviewPictureLeft, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.pnlSACL.SuspendLayout()
		Me.AuditOptionsPanel.SuspendLayout()
		Me.grpAuditType.SuspendLayout()
		Me.grpPermissions.SuspendLayout()
		Me.SuspendLayout()
		'
		'lblDescription
		'
		Me.lblDescription.BackColor = System.Drawing.Color.White
		Me.lblDescription.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblDescription.Location = New System.Drawing.Point(20, 18)
		Me.lblDescription.Name = "lblDescription"
		Me.lblDescription.Size = New System.Drawing.Size(612, 57)
		Me.lblDescription.TabIndex = 15
		Me.lblDescription.Text = "Label2"
		'
		'lblBanner
		'
		Me.lblBanner.BackColor = System.Drawing.Color.White
		Me.lblBanner.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblBanner.Location = New System.Drawing.Point(5, 1)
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
		Me.cmdClose.Location = New System.Drawing.Point(595, 471)
		Me.cmdClose.Name = "cmdClose"
		Me.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdClose.Size = New System.Drawing.Size(73, 25)
		Me.cmdClose.TabIndex = 20
		Me.cmdClose.Text = "C&ancel"
		Me.cmdClose.UseVisualStyleBackColor = True
		'
		'cmdOK
		'
		Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
		Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdOK.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdOK.Location = New System.Drawing.Point(437, 471)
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
		Me.cmdCancel.Location = New System.Drawing.Point(516, 471)
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.Size = New System.Drawing.Size(73, 25)
		Me.cmdCancel.TabIndex = 18
		Me.cmdCancel.Text = "&Next"
		Me.cmdCancel.UseVisualStyleBackColor = True
		'
		'Sep2
		'
		Me.Sep2.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
		Me.Sep2.ColumnCount = 1
		Me.Sep2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
		Me.Sep2.Location = New System.Drawing.Point(0, 464)
		Me.Sep2.Name = "Sep2"
		Me.Sep2.RowCount = 1
		Me.Sep2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
		Me.Sep2.Size = New System.Drawing.Size(697, 3)
		Me.Sep2.TabIndex = 17
		'
		'pnlFolders
		'
		Me.pnlFolders.BackColor = System.Drawing.SystemColors.Control
		Me.pnlFolders.Controls.Add(Me.cmdShareProfileInfo)
		Me.pnlFolders.Controls.Add(Me.Label2)
		Me.pnlFolders.Controls.Add(Me.cboSavedShareProfiles)
		Me.pnlFolders.Controls.Add(Me.cmdRemove)
		Me.pnlFolders.Controls.Add(Me.chkFiles)
		Me.pnlFolders.Controls.Add(Me.AddServer)
		Me.pnlFolders.Controls.Add(Me.cmdImportFolderUNCPathFromFile)
		Me.pnlFolders.Controls.Add(Me.chkHideIdenticalPermissions)
		Me.pnlFolders.Controls.Add(Me.chkSelectAllFolders)
		Me.pnlFolders.Controls.Add(Me.cmdEditFolderSettings)
		Me.pnlFolders.Controls.Add(Me.txtFolderPath)
		Me.pnlFolders.Controls.Add(Me.cmdAddFolder)
		Me.pnlFolders.Controls.Add(Me.lvwFolders)
		Me.pnlFolders.Controls.Add(Me.Label1)
		Me.pnlFolders.Cursor = System.Windows.Forms.Cursors.Default
		Me.pnlFolders.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.pnlFolders.ForeColor = System.Drawing.SystemColors.ControlText
		Me.pnlFolders.Location = New System.Drawing.Point(0, 86)
		Me.pnlFolders.Name = "pnlFolders"
		Me.pnlFolders.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.pnlFolders.Size = New System.Drawing.Size(674, 371)
		Me.pnlFolders.TabIndex = 87
		Me.pnlFolders.Text = "Domains/Servers: "
		'
		'cmdShareProfileInfo
		'
		Me.cmdShareProfileInfo.AutoSize = True
		Me.cmdShareProfileInfo.BackColor = System.Drawing.SystemColors.Control
		Me.cmdShareProfileInfo.Cursor = System.Windows.Forms.Cursors.Hand
		Me.cmdShareProfileInfo.FlatAppearance.BorderSize = 0
		Me.cmdShareProfileInfo.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
		Me.cmdShareProfileInfo.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.cmdShareProfileInfo.Image = CType(Nodes.GetObject("cmdShareProfileInfo.Image"), System.Drawing.Image)
		Me.cmdShareProfileInfo.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
		Me.cmdShareProfileInfo.Location = New System.Drawing.Point(430, 34)
		Me.cmdShareProfileInfo.Name = "cmdShareProfileInfo"
		Me.cmdShareProfileInfo.Size = New System.Drawing.Size(22, 22)
		Me.cmdShareProfileInfo.TabIndex = 168
		Me.cmdShareProfileInfo.UseVisualStyleBackColor = False
		'
		'Label2
		'
		Me.Label2.AutoSize = True
		Me.Label2.BackColor = System.Drawing.SystemColors.Control
		Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label2.Location = New System.Drawing.Point(23, 37)
		Me.Label2.Name = "Label2"
		Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label2.Size = New System.Drawing.Size(111, 13)
		Me.Label2.TabIndex = 167
		Me.Label2.Text = "Scan Profile (Shares):"
		'
		'cboSavedShareProfiles
		'
		Me.cboSavedShareProfiles.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cboSavedShareProfiles.FormattingEnabled = True
		Me.cboSavedShareProfiles.Location = New System.Drawing.Point(140, 34)
		Me.cboSavedShareProfiles.Name = "cboSavedShareProfiles"
		Me.cboSavedShareProfiles.Size = New System.Drawing.Size(281, 22)
		Me.cboSavedShareProfiles.TabIndex = 166
		'
		'cmdRemove
		'
		Me.cmdRemove.Location = New System.Drawing.Point(604, 138)
		Me.cmdRemove.Name = "cmdRemove"
		Me.cmdRemove.Size = New System.Drawing.Size(64, 23)
		Me.cmdRemove.TabIndex = 77
		Me.cmdRemove.Text = "Re&move"
		Me.cmdRemove.UseVisualStyleBackColor = True
		'
		'chkFiles
		'
		Me.chkFiles.AutoSize = True
		Me.chkFiles.Location = New System.Drawing.Point(13, 345)
		Me.chkFiles.Name = "chkFiles"
		Me.chkFiles.Size = New System.Drawing.Size(191, 18)
		Me.chkFiles.TabIndex = 76
		Me.chkFiles.Text = "Include files &present inside folders"
		Me.chkFiles.UseVisualStyleBackColor = True
		'
		'AddServer
		'
		Me.AddServer.BackColor = System.Drawing.SystemColors.ControlLight
		Me.AddServer.Location = New System.Drawing.Point(605, 67)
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
		Me.cmdImportFolderUNCPathFromFile.Location = New System.Drawing.Point(606, 102)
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
		Me.chkHideIdenticalPermissions.Location = New System.Drawing.Point(13, 324)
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
		Me.chkSelectAllFolders.Location = New System.Drawing.Point(383, 292)
		Me.chkSelectAllFolders.Name = "chkSelectAllFolders"
		Me.chkSelectAllFolders.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.chkSelectAllFolders.Size = New System.Drawing.Size(10, 10)
		Me.chkSelectAllFolders.TabIndex = 39
		Me.chkSelectAllFolders.Text = "&Select All"
		Me.chkSelectAllFolders.UseVisualStyleBackColor = False
		Me.chkSelectAllFolders.Visible = False
		'
		'cmdEditFolderSettings
		'
		Me.cmdEditFolderSettings.BackColor = System.Drawing.SystemColors.Control
		Me.cmdEditFolderSettings.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdEditFolderSettings.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdEditFolderSettings.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdEditFolderSettings.Location = New System.Drawing.Point(494, 315)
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
		Me.txtFolderPath.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
		Me.txtFolderPath.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.FileSystem
		Me.txtFolderPath.BackColor = System.Drawing.SystemColors.Window
		Me.txtFolderPath.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtFolderPath.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtFolderPath.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtFolderPath.Location = New System.Drawing.Point(140, 5)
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
		Me.cmdAddFolder.Location = New System.Drawing.Point(541, 3)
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
		Me.lvwFolders.Location = New System.Drawing.Point(14, 67)
		Me.lvwFolders.Name = "lvwFolders"
		Me.lvwFolders.Size = New System.Drawing.Size(587, 242)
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
		Me.Label1.Location = New System.Drawing.Point(14, 9)
		Me.Label1.Name = "Label1"
		Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label1.Size = New System.Drawing.Size(122, 13)
		Me.Label1.TabIndex = 74
		Me.Label1.Text = "Share/Folder UNC Path:"
		'
		'InnerPanel
		'
		Me.InnerPanel.Controls.Add(Me.chkExactPerms)
		Me.InnerPanel.Controls.Add(Me.ContentPanel)
		Me.InnerPanel.Location = New System.Drawing.Point(0, 87)
		Me.InnerPanel.Name = "pnlPermissions"
		Me.InnerPanel.Size = New System.Drawing.Size(674, 371)
		Me.InnerPanel.TabIndex = 163
		Me.InnerPanel.Tag = "permissions"
		'
		'chkExactPerms
		'
		Me.chkExactPerms.AutoSize = True
		Me.chkExactPerms.Location = New System.Drawing.Point(23, 347)
		Me.chkExactPerms.Name = "chkExactPerms"
		Me.chkExactPerms.Size = New System.Drawing.Size(347, 17)
		Me.chkExactPerms.TabIndex = 3
		Me.chkExactPerms.Text = "Show exact match (folders/files that have exactly these permissions)"
		Me.chkExactPerms.UseVisualStyleBackColor = True
		'
		'ContentPanel
		'
		Me.ContentPanel.Controls.Add(Me.OptionsGroupBox)
		Me.ContentPanel.Controls.Add(Me.PermissionsGroupBox)
		Me.ContentPanel.Location = New System.Drawing.Point(8, 9)
		Me.ContentPanel.Name = "pnlDACLPermissions"
		Me.ContentPanel.Size = New System.Drawing.Size(657, 332)
		Me.ContentPanel.TabIndex = 21
		'
		'OptionsGroupBox
		'
		Me.OptionsGroupBox.Controls.Add(Me.optShowExplicit)
		Me.OptionsGroupBox.Controls.Add(Me.optShowInherited)
		Me.OptionsGroupBox.Controls.Add(Me.optShowBoth)
		Me.OptionsGroupBox.Controls.Add(Me.chkAllow)
		Me.OptionsGroupBox.Controls.Add(Me.chkDeny)
		Me.OptionsGroupBox.ForeColor = System.Drawing.SystemColors.ControlText
		Me.OptionsGroupBox.Location = New System.Drawing.Point(8, 4)
		Me.OptionsGroupBox.Name = "GroupBox3"
		Me.OptionsGroupBox.Size = New System.Drawing.Size(614, 67)
		Me.OptionsGroupBox.TabIndex = 14
		Me.OptionsGroupBox.TabStop = False
		Me.OptionsGroupBox.Text = "ACE Type"
		'
		'optShowExplicit
		'
		Me.optShowExplicit.AutoSize = True
		Me.optShowExplicit.Location = New System.Drawing.Point(377, 42)
		Me.optShowExplicit.Name = "optShowExplicit"
		Me.optShowExplicit.Size = New System.Drawing.Size(109, 17)
		Me.optShowExplicit.TabIndex = 10
		Me.optShowExplicit.TabStop = True
		Me.optShowExplicit.Text = "Show explicit only"
		Me.optShowExplicit.UseVisualStyleBackColor = True
		'
		'optShowInherited
		'
		Me.optShowInherited.AutoSize = True
		Me.optShowInherited.Location = New System.Drawing.Point(252, 42)
		Me.optShowInherited.Name = "optShowInherited"
		Me.optShowInherited.Size = New System.Drawing.Size(117, 17)
		Me.optShowInherited.TabIndex = 9
		Me.optShowInherited.TabStop = True
		Me.optShowInherited.Text = "Show inherited only"
		Me.optShowInherited.UseVisualStyleBackColor = True
		'
		'optShowBoth
		'
		Me.optShowBoth.AutoSize = True
		Me.optShowBoth.Location = New System.Drawing.Point(15, 42)
		Me.optShowBoth.Name = "optShowBoth"
		Me.optShowBoth.Size = New System.Drawing.Size(227, 17)
		Me.optShowBoth.TabIndex = 8
		Me.optShowBoth.TabStop = True
		Me.optShowBoth.Text = "Show both inherited and explicitly assigned"
		Me.optShowBoth.UseVisualStyleBackColor = True
		'
		'chkAllow
		'
		Me.chkAllow.AutoSize = True
		Me.chkAllow.Location = New System.Drawing.Point(15, 17)
		Me.chkAllow.Name = "chkAllow"
		Me.chkAllow.Size = New System.Drawing.Size(51, 17)
		Me.chkAllow.TabIndex = 4
		Me.chkAllow.Text = "Allow"
		Me.chkAllow.UseVisualStyleBackColor = True
		'
		'chkDeny
		'
		Me.chkDeny.AutoSize = True
		Me.chkDeny.Location = New System.Drawing.Point(87, 17)
		Me.chkDeny.Name = "chkDeny"
		Me.chkDeny.Size = New System.Drawing.Size(51, 17)
		Me.chkDeny.TabIndex = 5
		Me.chkDeny.Text = "Deny"
		Me.chkDeny.UseVisualStyleBackColor = True
		'
		'PermissionsGroupBox
		'
		Me.PermissionsGroupBox.Controls.Add(Me.trvBasicPermissions)
		Me.PermissionsGroupBox.Controls.Add(Me.trvAdvancedPermissions)
		Me.PermissionsGroupBox.Controls.Add(Me.optAdvPermission)
		Me.PermissionsGroupBox.Controls.Add(Me.optBasicPermission)
		Me.PermissionsGroupBox.ForeColor = System.Drawing.SystemColors.ControlText
		Me.PermissionsGroupBox.Location = New System.Drawing.Point(9, 79)
		Me.PermissionsGroupBox.Name = "GroupBox1"
		Me.PermissionsGroupBox.Size = New System.Drawing.Size(613, 244)
		Me.PermissionsGroupBox.TabIndex = 20
		Me.PermissionsGroupBox.TabStop = False
		Me.PermissionsGroupBox.Text = "Permissions"
		'
		'trvBasicPermissions
		'
		Me.trvBasicPermissions.CheckBoxes = True
		Me.trvBasicPermissions.Location = New System.Drawing.Point(19, 40)
		Me.trvBasicPermissions.Name = "trvBasicPermissions"
		TreeNode1.Name = "Node0"
		TreeNode1.Tag = "F1"
		TreeNode1.Text = "Full Control"
		TreeNode2.Name = "Node2"
		TreeNode2.Tag = "b2"
		TreeNode2.Text = "Modify"
		TreeNode3.Name = "Node3"
		TreeNode3.Tag = "b3"
		TreeNode3.Text = "Read and Execute (List Folder Contents)"
		TreeNode4.Name = "Node4"
		TreeNode4.Tag = "b4"
		TreeNode4.Text = "Read,Write and Execute"
		TreeNode5.Name = "Node7"
		TreeNode5.Tag = "b6"
		TreeNode5.Text = "Read"
		TreeNode6.Name = "Node8"
		TreeNode6.Tag = "b7"
		TreeNode6.Text = "Write"
		Me.trvBasicPermissions.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode1, TreeNode2, TreeNode3, TreeNode4, TreeNode5, TreeNode6})
		Me.trvBasicPermissions.Size = New System.Drawing.Size(249, 200)
		Me.trvBasicPermissions.TabIndex = 15
		'
		'trvAdvancedPermissions
		'
		Me.trvAdvancedPermissions.CheckBoxes = True
		Me.trvAdvancedPermissions.Location = New System.Drawing.Point(309, 40)
		Me.trvAdvancedPermissions.Name = "trvAdvancedPermissions"
		TreeNode7.Name = "Node11"
		TreeNode7.Tag = "a2"
		TreeNode7.Text = "Traverse Folder / Execute File"
		TreeNode8.Name = "Node12"
		TreeNode8.Tag = "a3"
		TreeNode8.Text = "List Folder / Read Data"
		TreeNode9.Name = "Node13"
		TreeNode9.Tag = "a4"
		TreeNode9.Text = "Read Attributes"
		TreeNode10.Name = "Node14"
		TreeNode10.Tag = "a5"
		TreeNode10.Text = "Read Extended Attributes"
		TreeNode11.Name = "Node15"
		TreeNode11.Tag = "a6"
		TreeNode11.Text = "Create Files / Write Data"
		TreeNode12.Name = "Node16"
		TreeNode12.Tag = "a7"
		TreeNode12.Text = "Create Folders / Append Data"
		TreeNode13.Name = "Node17"
		TreeNode13.Tag = "a8"
		TreeNode13.Text = "Write Attributes"
		TreeNode14.Name = "Node18"
		TreeNode14.Tag = "a9"
		TreeNode14.Text = "Write Extended Attributes"
		TreeNode15.Name = "Node19"
		TreeNode15.Tag = "a10"
		TreeNode15.Text = "Delete Subfolders and Files"
		TreeNode16.Name = "Node20"
		TreeNode16.Tag = "a11"
		TreeNode16.Text = "Delete"
		TreeNode17.Name = "Node21"
		TreeNode17.Tag = "a12"
		TreeNode17.Text = "Read Permissions"
		TreeNode18.Name = "Node22"
		TreeNode18.Tag = "a13"
		TreeNode18.Text = "Change Permissions"
		TreeNode19.Name = "Node23"
		TreeNode19.Tag = "a14"
		TreeNode19.Text = "Take Ownership"
		Me.trvAdvancedPermissions.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode7, TreeNode8, TreeNode9, TreeNode10, TreeNode11, TreeNode12, TreeNode13, TreeNode14, TreeNode15, TreeNode16, TreeNode17, TreeNode18, TreeNode19})
		Me.trvAdvancedPermissions.Size = New System.Drawing.Size(292, 200)
		Me.trvAdvancedPermissions.TabIndex = 15
		'
		'optAdvPermission
		'
		Me.optAdvPermission.AutoSize = True
		Me.optAdvPermission.Location = New System.Drawing.Point(291, 17)
		Me.optAdvPermission.Name = "optAdvPermission"
		Me.optAdvPermission.Size = New System.Drawing.Size(118, 17)
		Me.optAdvPermission.TabIndex = 19
		Me.optAdvPermission.TabStop = True
		Me.optAdvPermission.Text = "Special Permissions"
		Me.optAdvPermission.UseVisualStyleBackColor = True
		'
		'optBasicPermission
		'
		Me.optBasicPermission.AutoSize = True
		Me.optBasicPermission.Location = New System.Drawing.Point(4, 17)
		Me.optBasicPermission.Name = "optBasicPermission"
		Me.optBasicPermission.Size = New System.Drawing.Size(109, 17)
		Me.optBasicPermission.TabIndex = 18
		Me.optBasicPermission.TabStop = True
		Me.optBasicPermission.Text = "Basic Permissions"
		Me.optBasicPermission.UseVisualStyleBackColor = True
		'
		'SecondaryPanel
		'
		Me.SecondaryPanel.Controls.Add(Me.txtReportDecription)
		Me.SecondaryPanel.Controls.Add(Me.txtReportName)
		Me.SecondaryPanel.Controls.Add(Me.DescriptionLabel)
		Me.SecondaryPanel.Controls.Add(Me.SearchNameLabel)
		Me.SecondaryPanel.Location = New System.Drawing.Point(0, 87)
		Me.SecondaryPanel.Name = "pnlReportName"
		Me.SecondaryPanel.Size = New System.Drawing.Size(674, 371)
		Me.SecondaryPanel.TabIndex = 15
		'
		'txtReportDecription
		'
		Me.txtReportDecription.Location = New System.Drawing.Point(152, 64)
		Me.txtReportDecription.Name = "txtReportDecription"
		Me.txtReportDecription.Size = New System.Drawing.Size(371, 20)
		Me.txtReportDecription.TabIndex = 3
		'
		'txtReportName
		'
		Me.txtReportName.Location = New System.Drawing.Point(152, 30)
		Me.txtReportName.Name = "txtReportName"
		Me.txtReportName.Size = New System.Drawing.Size(241, 20)
		Me.txtReportName.TabIndex = 2
		'
		'DescriptionLabel
		'
		Me.DescriptionLabel.AutoSize = True
		Me.DescriptionLabel.Location = New System.Drawing.Point(41, 67)
		Me.DescriptionLabel.Name = "Label10"
		Me.DescriptionLabel.Size = New System.Drawing.Size(100, 13)
		Me.DescriptionLabel.TabIndex = 1
		Me.DescriptionLabel.Text = "Search Description:"
		Me.DescriptionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'SearchNameLabel
		'
		Me.SearchNameLabel.AutoSize = True
		Me.SearchNameLabel.Location = New System.Drawing.Point(41, 33)
		Me.SearchNameLabel.Name = "Label11"
		Me.SearchNameLabel.Size = New System.Drawing.Size(75, 13)
		Me.SearchNameLabel.TabIndex = 0
		Me.SearchNameLabel.Text = "Search Name:"
		Me.SearchNameLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'ButtonLayoutPanel
		'
		Me.ButtonLayoutPanel.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
		Me.ButtonLayoutPanel.ColumnCount = 1
		Me.ButtonLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
		Me.ButtonLayoutPanel.Location = New System.Drawing.Point(0, 78)
		Me.ButtonLayoutPanel.Name = "TableLayoutPanel1"
		Me.ButtonLayoutPanel.RowCount = 1
		Me.ButtonLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
		Me.ButtonLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 1.0!))
		Me.ButtonLayoutPanel.Size = New System.Drawing.Size(693, 3)
		Me.ButtonLayoutPanel.TabIndex = 164
		'
		'pnlAccountsSelection
		'
		Me.pnlAccountsSelection.BackColor = System.Drawing.SystemColors.Control
		Me.pnlAccountsSelection.Controls.Add(Me.ProfileTipButton)
		Me.pnlAccountsSelection.Controls.Add(Me.ServerAccountsLabel)
		Me.pnlAccountsSelection.Controls.Add(Me.AccountNameLabel)
		Me.pnlAccountsSelection.Controls.Add(Me.ProfileAccountsLabel)
		Me.pnlAccountsSelection.Controls.Add(Me.cmdReset)
		Me.pnlAccountsSelection.Controls.Add(Me.cmdBrowse)
		Me.pnlAccountsSelection.Controls.Add(Me.AccountComboBox)
		Me.pnlAccountsSelection.Controls.Add(Me.cmdRemoveAccounts)
		Me.pnlAccountsSelection.Controls.Add(Me.cmdLoadLocalAccounts)
		Me.pnlAccountsSelection.Controls.Add(Me.cmdUserAcctInfo)
		Me.pnlAccountsSelection.Controls.Add(Me.cmdAdUserAccounts)
		Me.pnlAccountsSelection.Controls.Add(Me.AccountNameTextBox)
		Me.pnlAccountsSelection.Controls.Add(Me.lvwSelectedAccounts)
		Me.pnlAccountsSelection.Controls.Add(Me.ListView3)
		Me.pnlAccountsSelection.Controls.Add(Me.Label4)
		Me.pnlAccountsSelection.Cursor = System.Windows.Forms.Cursors.Default
		Me.pnlAccountsSelection.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.pnlAccountsSelection.ForeColor = System.Drawing.SystemColors.ControlText
		Me.pnlAccountsSelection.Location = New System.Drawing.Point(0, 87)
		Me.pnlAccountsSelection.Name = "pnlAccountsSelection"
		Me.pnlAccountsSelection.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.pnlAccountsSelection.Size = New System.Drawing.Size(674, 371)
		Me.pnlAccountsSelection.TabIndex = 165
		Me.pnlAccountsSelection.Tag = "usersel"
		'
		'ProfileTipButton
		'
		Me.ProfileTipButton.AutoSize = True
		Me.ProfileTipButton.BackColor = System.Drawing.SystemColors.Control
		Me.ProfileTipButton.Cursor = System.Windows.Forms.Cursors.Hand
		Me.ProfileTipButton.FlatAppearance.BorderSize = 0
		Me.ProfileTipButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
		Me.ProfileTipButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.ProfileTipButton.Image = CType(Nodes.GetObject("Button1.Image"), System.Drawing.Image)
		Me.ProfileTipButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
		Me.ProfileTipButton.Location = New System.Drawing.Point(480, 66)
		Me.ProfileTipButton.Name = "Button1"
		Me.ProfileTipButton.Size = New System.Drawing.Size(22, 22)
		Me.ProfileTipButton.TabIndex = 171
		Me.ProfileTipButton.UseVisualStyleBackColor = False
		'
		'ServerAccountsLabel
		'
		Me.ServerAccountsLabel.AutoSize = True
		Me.ServerAccountsLabel.Location = New System.Drawing.Point(92, 40)
		Me.ServerAccountsLabel.Name = "Label5"
		Me.ServerAccountsLabel.Size = New System.Drawing.Size(154, 14)
		Me.ServerAccountsLabel.TabIndex = 170
		Me.ServerAccountsLabel.Text = "Accounts from domain\server:"
		'
		'AccountNameLabel
		'
		Me.AccountNameLabel.AutoSize = True
		Me.AccountNameLabel.Location = New System.Drawing.Point(137, 9)
		Me.AccountNameLabel.Name = "Label7"
		Me.AccountNameLabel.Size = New System.Drawing.Size(109, 14)
		Me.AccountNameLabel.TabIndex = 169
		Me.AccountNameLabel.Text = "Enter account name :"
		'
		'ProfileAccountsLabel
		'
		Me.ProfileAccountsLabel.AutoSize = True
		Me.ProfileAccountsLabel.Location = New System.Drawing.Point(21, 70)
		Me.ProfileAccountsLabel.Name = "lblSpecifyAccountName"
		Me.ProfileAccountsLabel.Size = New System.Drawing.Size(228, 14)
		Me.ProfileAccountsLabel.TabIndex = 168
		Me.ProfileAccountsLabel.Text = "Accounts from Scan Profiles (Users/Groups):"
		'
		'cmdReset
		'
		Me.cmdReset.Location = New System.Drawing.Point(573, 144)
		Me.cmdReset.Name = "cmdReset"
		Me.cmdReset.Size = New System.Drawing.Size(92, 23)
		Me.cmdReset.TabIndex = 167
		Me.cmdReset.Text = "Re&set"
		Me.cmdReset.UseVisualStyleBackColor = True
		'
		'cmdBrowse
		'
		Me.cmdBrowse.Location = New System.Drawing.Point(255, 36)
		Me.cmdBrowse.Name = "cmdBrowse"
		Me.cmdBrowse.Size = New System.Drawing.Size(214, 22)
		Me.cmdBrowse.TabIndex = 165
		Me.cmdBrowse.Text = "B&rowse and Select"
		Me.cmdBrowse.UseVisualStyleBackColor = True
		'
		'AccountComboBox
		'
		Me.AccountComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.AccountComboBox.FormattingEnabled = True
		Me.AccountComboBox.Location = New System.Drawing.Point(255, 66)
		Me.AccountComboBox.Name = "cboSavedUserProfiiles"
		Me.AccountComboBox.Size = New System.Drawing.Size(214, 22)
		Me.AccountComboBox.TabIndex = 158
		'
		'cmdRemoveAccounts
		'
		Me.cmdRemoveAccounts.Location = New System.Drawing.Point(573, 115)
		Me.cmdRemoveAccounts.Name = "cmdRemoveAccounts"
		Me.cmdRemoveAccounts.Size = New System.Drawing.Size(92, 23)
		Me.cmdRemoveAccounts.TabIndex = 164
		Me.cmdRemoveAccounts.Text = " Rem&ove"
		Me.cmdRemoveAccounts.UseVisualStyleBackColor = True
		'
		'cmdLoadLocalAccounts
		'
		Me.cmdLoadLocalAccounts.Location = New System.Drawing.Point(661, 309)
		Me.cmdLoadLocalAccounts.Name = "cmdLoadLocalAccounts"
		Me.cmdLoadLocalAccounts.Size = New System.Drawing.Size(10, 23)
		Me.cmdLoadLocalAccounts.TabIndex = 163
		Me.cmdLoadLocalAccounts.Text = " &Local Accounts..."
		Me.cmdLoadLocalAccounts.UseVisualStyleBackColor = True
		Me.cmdLoadLocalAccounts.Visible = False
		'
		'cmdUserAcctInfo
		'
		Me.cmdUserAcctInfo.AutoSize = True
		Me.cmdUserAcctInfo.BackColor = System.Drawing.SystemColors.Control
		Me.cmdUserAcctInfo.Cursor = System.Windows.Forms.Cursors.Hand
		Me.cmdUserAcctInfo.FlatAppearance.BorderSize = 0
		Me.cmdUserAcctInfo.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
		Me.cmdUserAcctInfo.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.cmdUserAcctInfo.Image = CType(Nodes.GetObject("cmdUserAcctInfo.Image"), System.Drawing.Image)
		Me.cmdUserAcctInfo.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
		Me.cmdUserAcctInfo.Location = New System.Drawing.Point(579, 7)
		Me.cmdUserAcctInfo.Name = "cmdUserAcctInfo"
		Me.cmdUserAcctInfo.Size = New System.Drawing.Size(22, 22)
		Me.cmdUserAcctInfo.TabIndex = 152
		Me.cmdUserAcctInfo.UseVisualStyleBackColor = False
		'
		'cmdAdUserAccounts
		'
		Me.cmdAdUserAccounts.Image = CType(Nodes.GetObject("cmdAdUserAccounts.Image"), System.Drawing.Image)
		Me.cmdAdUserAccounts.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
		Me.cmdAdUserAccounts.Location = New System.Drawing.Point(480, 4)
		Me.cmdAdUserAccounts.Name = "cmdAdUserAccounts"
		Me.cmdAdUserAccounts.Size = New System.Drawing.Size(93, 23)
		Me.cmdAdUserAccounts.TabIndex = 151
		Me.cmdAdUserAccounts.Text = "A&dd to list"
		Me.cmdAdUserAccounts.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
		Me.cmdAdUserAccounts.UseVisualStyleBackColor = True
		'
		'AccountNameTextBox
		'
		Me.AccountNameTextBox.Location = New System.Drawing.Point(255, 7)
		Me.AccountNameTextBox.Name = "txtSpecifyAccountName"
		Me.AccountNameTextBox.Size = New System.Drawing.Size(214, 20)
		Me.AccountNameTextBox.TabIndex = 150
		'
		'lvwSelectedAccounts
		'
		Me.lvwSelectedAccounts.BackColor = System.Drawing.SystemColors.Window
		Me.lvwSelectedAccounts.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lvwSelectedAccounts.ForeColor = System.Drawing.SystemColors.WindowText
		Me.lvwSelectedAccounts.HideSelection = False
		Me.lvwSelectedAccounts.LabelEdit = True
		Me.lvwSelectedAccounts.Location = New System.Drawing.Point(23, 115)
		Me.lvwSelectedAccounts.Name = "lvwSelectedAccounts"
		Me.lvwSelectedAccounts.Size = New System.Drawing.Size(539, 249)
		Me.lvwSelectedAccounts.TabIndex = 60
		Me.lvwSelectedAccounts.UseCompatibleStateImageBehavior = False
		Me.lvwSelectedAccounts.View = System.Windows.Forms.View.Details
		'
		'ListView3
		'
		Me.ListView3.BackColor = System.Drawing.SystemColors.Window
		Me.ListView3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.ListView3.ForeColor = System.Drawing.SystemColors.WindowText
		Me.ListView3.LabelEdit = True
		Me.ListView3.Location = New System.Drawing.Point(700, 285)
		Me.ListView3.Name = "ListView3"
		Me.ListView3.Size = New System.Drawing.Size(10, 10)
		Me.ListView3.TabIndex = 58
		Me.ListView3.UseCompatibleStateImageBehavior = False
		Me.ListView3.Visible = False
		'
		'Label4
		'
		Me.Label4.BackColor = System.Drawing.SystemColors.Control
		Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label4.Location = New System.Drawing.Point(20, 97)
		Me.Label4.Name = "Label4"
		Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label4.Size = New System.Drawing.Size(207, 15)
		Me.Label4.TabIndex = 135
		Me.Label4.Text = "Selected Accounts"
		'
		'PreviewPictureRight
		'
		Me.PreviewPictureRight.BackColor = System.Drawing.Color.White
		Me.PreviewPictureRight.Image = CType(Nodes.GetObject("PictureBox2.Image"), System.Drawing.Image)
		Me.PreviewPictureRight.Location = New System.Drawing.Point(625, 18)
		Me.PreviewPictureRight.Name = "PictureBox2"
		Me.PreviewPictureRight.Size = New System.Drawing.Size(49, 54)
		Me.PreviewPictureRight.TabIndex = 16
		Me.PreviewPictureRight.TabStop = False
		'
		'PreviewPictureLeft
		'
		Me.PreviewPictureLeft.BackColor = System.Drawing.Color.White
		Me.PreviewPictureLeft.Dock = System.Windows.Forms.DockStyle.Top
		Me.PreviewPictureLeft.Location = New System.Drawing.Point(0, 0)
		Me.PreviewPictureLeft.Name = "PictureBox1"
		Me.PreviewPictureLeft.Size = New System.Drawing.Size(677, 76)
		Me.PreviewPictureLeft.TabIndex = 12
		Me.PreviewPictureLeft.TabStop = False
		'
		'pnlSACL
		'
		Me.pnlSACL.Controls.Add(Me.chkShowExactSACL)
		Me.pnlSACL.Controls.Add(Me.AuditOptionsPanel)
		Me.pnlSACL.Location = New System.Drawing.Point(0, 87)
		Me.pnlSACL.Name = "pnlSACL"
		Me.pnlSACL.Size = New System.Drawing.Size(674, 371)
		Me.pnlSACL.TabIndex = 166
		Me.pnlSACL.Tag = "permissions"
		'
		'chkShowExactSACL
		'
		Me.chkShowExactSACL.AutoSize = True
		Me.chkShowExactSACL.Location = New System.Drawing.Point(23, 347)
		Me.chkShowExactSACL.Name = "chkShowExactSACL"
		Me.chkShowExactSACL.Size = New System.Drawing.Size(347, 17)
		Me.chkShowExactSACL.TabIndex = 3
		Me.chkShowExactSACL.Text = "Show exact match (folders/files that have exactly these permissions)"
		Me.chkShowExactSACL.UseVisualStyleBackColor = True
		'
		'AuditOptionsPanel
		'
		Me.AuditOptionsPanel.Controls.Add(Me.grpAuditType)
		Me.AuditOptionsPanel.Controls.Add(Me.grpPermissions)
		Me.AuditOptionsPanel.Location = New System.Drawing.Point(8, 13)
		Me.AuditOptionsPanel.Name = "Panel2"
		Me.AuditOptionsPanel.Size = New System.Drawing.Size(657, 328)
		Me.AuditOptionsPanel.TabIndex = 166
		'
		'grpAuditType
		'
		Me.grpAuditType.Controls.Add(Me.chkAll)
		Me.grpAuditType.Controls.Add(Me.optSaclExplicit)
		Me.grpAuditType.Controls.Add(Me.optSaclInherit)
		Me.grpAuditType.Controls.Add(Me.optSaclShowBoth)
		Me.grpAuditType.Controls.Add(Me.chkSuccess)
		Me.grpAuditType.Controls.Add(Me.chkFailure)
		Me.grpAuditType.ForeColor = System.Drawing.SystemColors.ControlText
		Me.grpAuditType.Location = New System.Drawing.Point(8, 4)
		Me.grpAuditType.Name = "grpAuditType"
		Me.grpAuditType.Size = New System.Drawing.Size(614, 67)
		Me.grpAuditType.TabIndex = 22
		Me.grpAuditType.TabStop = False
		Me.grpAuditType.Text = "Audit Type"
		'
		'chkAll
		'
		Me.chkAll.AutoSize = True
		Me.chkAll.Location = New System.Drawing.Point(150, 17)
		Me.chkAll.Name = "chkAll"
		Me.chkAll.Size = New System.Drawing.Size(147, 17)
		Me.chkAll.TabIndex = 11
		Me.chkAll.Text = "Both Success and Failure"
		Me.chkAll.UseVisualStyleBackColor = True
		'
		'optSaclExplicit
		'
		Me.optSaclExplicit.AutoSize = True
		Me.optSaclExplicit.Location = New System.Drawing.Point(377, 42)
		Me.optSaclExplicit.Name = "optSaclExplicit"
		Me.optSaclExplicit.Size = New System.Drawing.Size(109, 17)
		Me.optSaclExplicit.TabIndex = 10
		Me.optSaclExplicit.TabStop = True
		Me.optSaclExplicit.Text = "Show explicit only"
		Me.optSaclExplicit.UseVisualStyleBackColor = True
		'
		'optSaclInherit
		'
		Me.optSaclInherit.AutoSize = True
		Me.optSaclInherit.Location = New System.Drawing.Point(252, 42)
		Me.optSaclInherit.Name = "optSaclInherit"
		Me.optSaclInherit.Size = New System.Drawing.Size(117, 17)
		Me.optSaclInherit.TabIndex = 9
		Me.optSaclInherit.TabStop = True
		Me.optSaclInherit.Text = "Show inherited only"
		Me.optSaclInherit.UseVisualStyleBackColor = True
		'
		'optSaclShowBoth
		'
		Me.optSaclShowBoth.AutoSize = True
		Me.optSaclShowBoth.Location = New System.Drawing.Point(15, 42)
		Me.optSaclShowBoth.Name = "optSaclShowBoth"
		Me.optSaclShowBoth.Size = New System.Drawing.Size(227, 17)
		Me.optSaclShowBoth.TabIndex = 8
		Me.optSaclShowBoth.TabStop = True
		Me.optSaclShowBoth.Text = "Show both inherited and explicitly assigned"
		Me.optSaclShowBoth.UseVisualStyleBackColor = True
		'
		'chkSuccess
		'
		Me.chkSuccess.AutoSize = True
		Me.chkSuccess.Location = New System.Drawing.Point(15, 17)
		Me.chkSuccess.Name = "chkSuccess"
		Me.chkSuccess.Size = New System.Drawing.Size(67, 17)
		Me.chkSuccess.TabIndex = 4
		Me.chkSuccess.Text = "Success"
		Me.chkSuccess.UseVisualStyleBackColor = True
		'
		'chkFailure
		'
		Me.chkFailure.AutoSize = True
		Me.chkFailure.Location = New System.Drawing.Point(87, 17)
		Me.chkFailure.Name = "chkFailure"
		Me.chkFailure.Size = New System.Drawing.Size(57, 17)
		Me.chkFailure.TabIndex = 5
		Me.chkFailure.Text = "Failure"
		Me.chkFailure.UseVisualStyleBackColor = True
		'
		'grpPermissions
		'
		Me.grpPermissions.Controls.Add(Me.trvAuditPermissions)
		Me.grpPermissions.ForeColor = System.Drawing.SystemColors.ControlText
		Me.grpPermissions.Location = New System.Drawing.Point(9, 79)
		Me.grpPermissions.Name = "grpPermissions"
		Me.grpPermissions.Size = New System.Drawing.Size(614, 236)
		Me.grpPermissions.TabIndex = 21
		Me.grpPermissions.TabStop = False
		Me.grpPermissions.Text = "Permissions"
		'
		'trvAuditPermissions
		'
		Me.trvAuditPermissions.CheckBoxes = True
		Me.trvAuditPermissions.Location = New System.Drawing.Point(6, 18)
		Me.trvAuditPermissions.Name = "trvAuditPermissions"
		TreeNode20.Name = "FullControl"
		TreeNode20.Tag = "a1"
		TreeNode20.Text = "Full Control"
		TreeNode21.Name = "Node11"
		TreeNode21.Tag = "a2"
		TreeNode21.Text = "Traverse Folder / Execute File"
		TreeNode22.Name = "Node12"
		TreeNode22.Tag = "a3"
		TreeNode22.Text = "List Folder / Read Data"
		TreeNode23.Name = "Node13"
		TreeNode23.Tag = "a4"
		TreeNode23.Text = "Read Attributes"
		TreeNode24.Name = "Node14"
		TreeNode24.Tag = "a5"
		TreeNode24.Text = "Read Extended Attributes"
		TreeNode25.Name = "Node15"
		TreeNode25.Tag = "a6"
		TreeNode25.Text = "Create Files / Write Data"
		TreeNode26.Name = "Node16"
		TreeNode26.Tag = "a7"
		TreeNode26.Text = "Create Folders / Append Data"
		TreeNode27.Name = "Node17"
		TreeNode27.Tag = "a8"
		TreeNode27.Text = "Write Attributes"
		TreeNode28.Name = "Node18"
		TreeNode28.Tag = "a9"
		TreeNode28.Text = "Write Extended Attributes"
		TreeNode29.Name = "Node19"
		TreeNode29.Tag = "a10"
		TreeNode29.Text = "Delete Subfolders and Files"
		TreeNode30.Name = "Node20"
		TreeNode30.Tag = "a11"
		TreeNode30.Text = "Delete"
		TreeNode31.Name = "Node21"
		TreeNode31.Tag = "a12"
		TreeNode31.Text = "Read Permissions"
		TreeNode32.Name = "Node22"
		TreeNode32.Tag = "a13"
		TreeNode32.Text = "Change Permissions"
		TreeNode33.Name = "Node23"
		TreeNode33.Tag = "a14"
		TreeNode33.Text = "Take Ownership"
		Me.trvAuditPermissions.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode20, TreeNode21, TreeNode22, TreeNode23, TreeNode24, TreeNode25, TreeNode26, TreeNode27, TreeNode28, TreeNode29, TreeNode30, TreeNode31, TreeNode32, TreeNode33})
		Me.trvAuditPermissions.Size = New System.Drawing.Size(377, 207)
		Me.trvAuditPermissions.TabIndex = 15
		'
		'frmPowerSearchWizard
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(677, 500)
		Me.Controls.Add(Me.pnlFolders)
		Me.Controls.Add(Me.pnlSACL)
		Me.Controls.Add(Me.InnerPanel)
		Me.Controls.Add(Me.SecondaryPanel)
		Me.Controls.Add(Me.pnlAccountsSelection)
		Me.Controls.Add(Me.ButtonLayoutPanel)
		Me.Controls.Add(Me.lblBanner)
		Me.Controls.Add(Me.cmdClose)
		Me.Controls.Add(Me.cmdOK)
		Me.Controls.Add(Me.cmdCancel)
		Me.Controls.Add(Me.Sep2)
		Me.Controls.Add(Me.PreviewPictureRight)
		Me.Controls.Add(Me.lblDescription)
		Me.Controls.Add(Me.PreviewPictureLeft)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmPowerSearchWizard"
		Me.ShowIcon = False
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "frmBRWizardForPermission"
		Me.pnlFolders.ResumeLayout(False)
		Me.pnlFolders.PerformLayout()
		Me.InnerPanel.ResumeLayout(False)
		Me.InnerPanel.PerformLayout()
		Me.ContentPanel.ResumeLayout(False)
		Me.OptionsGroupBox.ResumeLayout(False)
		Me.OptionsGroupBox.PerformLayout()
		Me.PermissionsGroupBox.ResumeLayout(False)
		Me.PermissionsGroupBox.PerformLayout()
		Me.SecondaryPanel.ResumeLayout(False)
		Me.SecondaryPanel.PerformLayout()
		Me.pnlAccountsSelection.ResumeLayout(False)
		Me.pnlAccountsSelection.PerformLayout()
		CType(Me.PreviewPictureRight, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.PreviewPictureLeft, System.ComponentModel.ISupportInitialize).EndInit()
		Me.pnlSACL.ResumeLayout(False)
		Me.pnlSACL.PerformLayout()
		Me.AuditOptionsPanel.ResumeLayout(False)
		Me.grpAuditType.ResumeLayout(False)
		Me.grpAuditType.PerformLayout()
		Me.grpPermissions.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub
#End Region 
End Class
End Namespace
