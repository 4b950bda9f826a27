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
		Me.PreviewLabel = New System.Windows.Forms.Label
		Me.lblBanner = New System.Windows.Forms.Label
		Me.cmdClose = New System.Windows.Forms.Button
		Me.cmdOK = New System.Windows.Forms.Button
		Me.cmdCancel = New System.Windows.Forms.Button
		Me.Sep2 = New System.Windows.Forms.TableLayoutPanel
		Me.pnlFolders = New System.Windows.Forms.Panel
		Me.ResetButton = New System.Windows.Forms.Button
		Me.Label2 = New System.Windows.Forms.Label
		Me.SortComboBox = New System.Windows.Forms.ComboBox
		Me.ReportButton = New System.Windows.Forms.Button
		Me.ShowAllCheckBox = New System.Windows.Forms.CheckBox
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
		Me.ExactPermissionsCheckBox = New System.Windows.Forms.CheckBox
		Me.ContentPanel = New System.Windows.Forms.Panel
		Me.OptionsGroupBox = New System.Windows.Forms.GroupBox
		Me.WriteAccessRadio = New System.Windows.Forms.RadioButton
		Me.ExecuteAccessRadio = New System.Windows.Forms.RadioButton
		Me.NoAccessRadio = New System.Windows.Forms.RadioButton
		Me.AllowCheckBox = New System.Windows.Forms.CheckBox
		Me.DenyCheckBox = New System.Windows.Forms.CheckBox
		Me.PermissionsGroupBox = New System.Windows.Forms.GroupBox
		Me.BasicPermissionsTreeView = New System.Windows.Forms.TreeView
		Me.AdvancedPermissionsTreeView = New System.Windows.Forms.TreeView
		Me.SpecialPermissionsRadio = New System.Windows.Forms.RadioButton
		Me.BasicPermissionsRadio = New System.Windows.Forms.RadioButton
		Me.SecondaryPanel = New System.Windows.Forms.Panel
		Me.ReportDescriptionTextBox = New System.Windows.Forms.TextBox
		Me.ReportNameTextBox = New System.Windows.Forms.TextBox
		Me.DescriptionLabel = New System.Windows.Forms.Label
		Me.StatusLabel = New System.Windows.Forms.Label
		Me.ButtonLayoutPanel = New System.Windows.Forms.TableLayoutPanel
		Me.pnlAccountsSelection = New System.Windows.Forms.Panel
		Me.ImportButton = New System.Windows.Forms.Button
		Me.TitleLabel = New System.Windows.Forms.Label
		Me.SubtitleLabel = New System.Windows.Forms.Label
		Me.NoteLabel = New System.Windows.Forms.Label
		Me.ExportButton = New System.Windows.Forms.Button
		Me.SearchButton = New System.Windows.Forms.Button
		Me.AccountComboBox = New System.Windows.Forms.ComboBox
		Me.MoveDownButton = New System.Windows.Forms.Button
		Me.MoveUpButton = New System.Windows.Forms.Button
		Me.AddAccountButton = New System.Windows.Forms.Button
		Me.ClearAccountsButton = New System.Windows.Forms.Button
		Me.AccountNameTextBox = New System.Windows.Forms.TextBox
		Me.lvwSelectedAccounts = New System.Windows.Forms.ListView
		Me.ListView3 = New System.Windows.Forms.ListView
		Me.Label4 = New System.Windows.Forms.Label
		Me.PreviewPictureRight = New System.Windows.Forms.PictureBox
		Me.PreviewPictureLeft = New System.Windows.Forms.PictureBox
		Me.HintToolTip = New System.Windows.Forms.ToolTip(Me._components)
		Me.FooterPanel = New System.Windows.Forms.Panel
		Me.IncludeSubfoldersCheckBox = New System.Windows.Forms.CheckBox
		Me.HeaderPanel = New System.Windows.Forms.Panel
		Me.ScopeGroupBox = New System.Windows.Forms.GroupBox
		Me.SuccessAndFailureCheckBox = New System.Windows.Forms.CheckBox
		Me.ScopeFolderRadio = New System.Windows.Forms.RadioButton
		Me.ScopeAccountRadio = New System.Windows.Forms.RadioButton
		Me.ScopeDomainRadio = New System.Windows.Forms.RadioButton
		Me.SuccessCheckBox = New System.Windows.Forms.CheckBox
		Me.FailureCheckBox = New System.Windows.Forms.CheckBox
		Me.InheritanceGroupBox = New System.Windows.Forms.GroupBox
		Me.AuditPermissionsTreeView = New System.Windows.Forms.TreeView
		Me.pnlFolders.SuspendLayout()
		Me.InnerPanel.SuspendLayout()
		Me.ContentPanel.SuspendLayout()
		Me.OptionsGroupBox.SuspendLayout()
		Me.PermissionsGroupBox.SuspendLayout()
		Me.SecondaryPanel.SuspendLayout()
		Me.pnlAccountsSelection.SuspendLayout()
		CType(Me.PreviewPictureRight, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.PreviewPictureLeft, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.FooterPanel.SuspendLayout()
		Me.HeaderPanel.SuspendLayout()
		Me.ScopeGroupBox.SuspendLayout()
		Me.InheritanceGroupBox.SuspendLayout()
		Me.SuspendLayout()
		'
		'PreviewLabel
		'
		Me.PreviewLabel.BackColor = System.Drawing.Color.White
		Me.PreviewLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.PreviewLabel.Location = New System.Drawing.Point(20, 18)
		Me.PreviewLabel.Name = "lblDescription"
		Me.PreviewLabel.Size = New System.Drawing.Size(612, 57)
		Me.PreviewLabel.TabIndex = 15
		Me.PreviewLabel.Text = "Label2"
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
		Me.pnlFolders.Controls.Add(Me.ResetButton)
		Me.pnlFolders.Controls.Add(Me.Label2)
		Me.pnlFolders.Controls.Add(Me.SortComboBox)
		Me.pnlFolders.Controls.Add(Me.ReportButton)
		Me.pnlFolders.Controls.Add(Me.ShowAllCheckBox)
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
		'ResetButton
		'
		Me.ResetButton.AutoSize = True
		Me.ResetButton.BackColor = System.Drawing.SystemColors.Control
		Me.ResetButton.Cursor = System.Windows.Forms.Cursors.Hand
		Me.ResetButton.FlatAppearance.BorderSize = 0
		Me.ResetButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
		Me.ResetButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.ResetButton.Image = CType(Nodes.GetObject("cmdShareProfileInfo.Image"), System.Drawing.Image)
		Me.ResetButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
		Me.ResetButton.Location = New System.Drawing.Point(430, 34)
		Me.ResetButton.Name = "cmdShareProfileInfo"
		Me.ResetButton.Size = New System.Drawing.Size(22, 22)
		Me.ResetButton.TabIndex = 168
		Me.ResetButton.UseVisualStyleBackColor = False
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
		'SortComboBox
		'
		Me.SortComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.SortComboBox.FormattingEnabled = True
		Me.SortComboBox.Location = New System.Drawing.Point(140, 34)
		Me.SortComboBox.Name = "cboSavedShareProfiles"
		Me.SortComboBox.Size = New System.Drawing.Size(281, 22)
		Me.SortComboBox.TabIndex = 166
		'
		'ReportButton
		'
		Me.ReportButton.Location = New System.Drawing.Point(604, 138)
		Me.ReportButton.Name = "cmdRemove"
		Me.ReportButton.Size = New System.Drawing.Size(64, 23)
		Me.ReportButton.TabIndex = 77
		Me.ReportButton.Text = "Re&move"
		Me.ReportButton.UseVisualStyleBackColor = True
		'
		'ShowAllCheckBox
		'
		Me.ShowAllCheckBox.AutoSize = True
		Me.ShowAllCheckBox.Location = New System.Drawing.Point(13, 345)
		Me.ShowAllCheckBox.Name = "chkFiles"
		Me.ShowAllCheckBox.Size = New System.Drawing.Size(191, 18)
		Me.ShowAllCheckBox.TabIndex = 76
		Me.ShowAllCheckBox.Text = "Include files &present inside folders"
		Me.ShowAllCheckBox.UseVisualStyleBackColor = True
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
		Me.InnerPanel.Controls.Add(Me.ExactPermissionsCheckBox)
		Me.InnerPanel.Controls.Add(Me.ContentPanel)
		Me.InnerPanel.Location = New System.Drawing.Point(0, 87)
		Me.InnerPanel.Name = "pnlPermissions"
		Me.InnerPanel.Size = New System.Drawing.Size(674, 371)
		Me.InnerPanel.TabIndex = 163
		Me.InnerPanel.Tag = "permissions"
		'
		'ExactPermissionsCheckBox
		'
		Me.ExactPermissionsCheckBox.AutoSize = True
		Me.ExactPermissionsCheckBox.Location = New System.Drawing.Point(23, 347)
		Me.ExactPermissionsCheckBox.Name = "chkExactPerms"
		Me.ExactPermissionsCheckBox.Size = New System.Drawing.Size(347, 17)
		Me.ExactPermissionsCheckBox.TabIndex = 3
		Me.ExactPermissionsCheckBox.Text = "Show exact match (folders/files that have exactly these permissions)"
		Me.ExactPermissionsCheckBox.UseVisualStyleBackColor = True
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
		Me.OptionsGroupBox.Controls.Add(Me.WriteAccessRadio)
		Me.OptionsGroupBox.Controls.Add(Me.ExecuteAccessRadio)
		Me.OptionsGroupBox.Controls.Add(Me.NoAccessRadio)
		Me.OptionsGroupBox.Controls.Add(Me.AllowCheckBox)
		Me.OptionsGroupBox.Controls.Add(Me.DenyCheckBox)
		Me.OptionsGroupBox.ForeColor = System.Drawing.SystemColors.ControlText
		Me.OptionsGroupBox.Location = New System.Drawing.Point(8, 4)
		Me.OptionsGroupBox.Name = "GroupBox3"
		Me.OptionsGroupBox.Size = New System.Drawing.Size(614, 67)
		Me.OptionsGroupBox.TabIndex = 14
		Me.OptionsGroupBox.TabStop = False
		Me.OptionsGroupBox.Text = "ACE Type"
		'
		'WriteAccessRadio
		'
		Me.WriteAccessRadio.AutoSize = True
		Me.WriteAccessRadio.Location = New System.Drawing.Point(377, 42)
		Me.WriteAccessRadio.Name = "optShowExplicit"
		Me.WriteAccessRadio.Size = New System.Drawing.Size(109, 17)
		Me.WriteAccessRadio.TabIndex = 10
		Me.WriteAccessRadio.TabStop = True
		Me.WriteAccessRadio.Text = "Show explicit only"
		Me.WriteAccessRadio.UseVisualStyleBackColor = True
		'
		'ExecuteAccessRadio
		'
		Me.ExecuteAccessRadio.AutoSize = True
		Me.ExecuteAccessRadio.Location = New System.Drawing.Point(252, 42)
		Me.ExecuteAccessRadio.Name = "optShowInherited"
		Me.ExecuteAccessRadio.Size = New System.Drawing.Size(117, 17)
		Me.ExecuteAccessRadio.TabIndex = 9
		Me.ExecuteAccessRadio.TabStop = True
		Me.ExecuteAccessRadio.Text = "Show inherited only"
		Me.ExecuteAccessRadio.UseVisualStyleBackColor = True
		'
		'NoAccessRadio
		'
		Me.NoAccessRadio.AutoSize = True
		Me.NoAccessRadio.Location = New System.Drawing.Point(15, 42)
		Me.NoAccessRadio.Name = "optShowBoth"
		Me.NoAccessRadio.Size = New System.Drawing.Size(227, 17)
		Me.NoAccessRadio.TabIndex = 8
		Me.NoAccessRadio.TabStop = True
		Me.NoAccessRadio.Text = "Show both inherited and explicitly assigned"
		Me.NoAccessRadio.UseVisualStyleBackColor = True
		'
		'AllowCheckBox
		'
		Me.AllowCheckBox.AutoSize = True
		Me.AllowCheckBox.Location = New System.Drawing.Point(15, 17)
		Me.AllowCheckBox.Name = "chkAllow"
		Me.AllowCheckBox.Size = New System.Drawing.Size(51, 17)
		Me.AllowCheckBox.TabIndex = 4
		Me.AllowCheckBox.Text = "Allow"
		Me.AllowCheckBox.UseVisualStyleBackColor = True
		'
		'DenyCheckBox
		'
		Me.DenyCheckBox.AutoSize = True
		Me.DenyCheckBox.Location = New System.Drawing.Point(87, 17)
		Me.DenyCheckBox.Name = "chkDeny"
		Me.DenyCheckBox.Size = New System.Drawing.Size(51, 17)
		Me.DenyCheckBox.TabIndex = 5
		Me.DenyCheckBox.Text = "Deny"
		Me.DenyCheckBox.UseVisualStyleBackColor = True
		'
		'PermissionsGroupBox
		'
		Me.PermissionsGroupBox.Controls.Add(Me.BasicPermissionsTreeView)
		Me.PermissionsGroupBox.Controls.Add(Me.AdvancedPermissionsTreeView)
		Me.PermissionsGroupBox.Controls.Add(Me.SpecialPermissionsRadio)
		Me.PermissionsGroupBox.Controls.Add(Me.BasicPermissionsRadio)
		Me.PermissionsGroupBox.ForeColor = System.Drawing.SystemColors.ControlText
		Me.PermissionsGroupBox.Location = New System.Drawing.Point(9, 79)
		Me.PermissionsGroupBox.Name = "GroupBox1"
		Me.PermissionsGroupBox.Size = New System.Drawing.Size(613, 244)
		Me.PermissionsGroupBox.TabIndex = 20
		Me.PermissionsGroupBox.TabStop = False
		Me.PermissionsGroupBox.Text = "Permissions"
		'
		'BasicPermissionsTreeView
		'
		Me.BasicPermissionsTreeView.CheckBoxes = True
		Me.BasicPermissionsTreeView.Location = New System.Drawing.Point(19, 40)
		Me.BasicPermissionsTreeView.Name = "trvBasicPermissions"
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
		Me.BasicPermissionsTreeView.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode1, TreeNode2, TreeNode3, TreeNode4, TreeNode5, TreeNode6})
		Me.BasicPermissionsTreeView.Size = New System.Drawing.Size(249, 200)
		Me.BasicPermissionsTreeView.TabIndex = 15
		'
		'AdvancedPermissionsTreeView
		'
		Me.AdvancedPermissionsTreeView.CheckBoxes = True
		Me.AdvancedPermissionsTreeView.Location = New System.Drawing.Point(309, 40)
		Me.AdvancedPermissionsTreeView.Name = "trvAdvancedPermissions"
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
		Me.AdvancedPermissionsTreeView.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode7, TreeNode8, TreeNode9, TreeNode10, TreeNode11, TreeNode12, TreeNode13, TreeNode14, TreeNode15, TreeNode16, TreeNode17, TreeNode18, TreeNode19})
		Me.AdvancedPermissionsTreeView.Size = New System.Drawing.Size(292, 200)
		Me.AdvancedPermissionsTreeView.TabIndex = 15
		'
		'SpecialPermissionsRadio
		'
		Me.SpecialPermissionsRadio.AutoSize = True
		Me.SpecialPermissionsRadio.Location = New System.Drawing.Point(291, 17)
		Me.SpecialPermissionsRadio.Name = "optAdvPermission"
		Me.SpecialPermissionsRadio.Size = New System.Drawing.Size(118, 17)
		Me.SpecialPermissionsRadio.TabIndex = 19
		Me.SpecialPermissionsRadio.TabStop = True
		Me.SpecialPermissionsRadio.Text = "Special Permissions"
		Me.SpecialPermissionsRadio.UseVisualStyleBackColor = True
		'
		'BasicPermissionsRadio
		'
		Me.BasicPermissionsRadio.AutoSize = True
		Me.BasicPermissionsRadio.Location = New System.Drawing.Point(4, 17)
		Me.BasicPermissionsRadio.Name = "optBasicPermission"
		Me.BasicPermissionsRadio.Size = New System.Drawing.Size(109, 17)
		Me.BasicPermissionsRadio.TabIndex = 18
		Me.BasicPermissionsRadio.TabStop = True
		Me.BasicPermissionsRadio.Text = "Basic Permissions"
		Me.BasicPermissionsRadio.UseVisualStyleBackColor = True
		'
		'SecondaryPanel
		'
		Me.SecondaryPanel.Controls.Add(Me.ReportDescriptionTextBox)
		Me.SecondaryPanel.Controls.Add(Me.ReportNameTextBox)
		Me.SecondaryPanel.Controls.Add(Me.DescriptionLabel)
		Me.SecondaryPanel.Controls.Add(Me.StatusLabel)
		Me.SecondaryPanel.Location = New System.Drawing.Point(0, 87)
		Me.SecondaryPanel.Name = "pnlReportName"
		Me.SecondaryPanel.Size = New System.Drawing.Size(674, 371)
		Me.SecondaryPanel.TabIndex = 15
		'
		'ReportDescriptionTextBox
		'
		Me.ReportDescriptionTextBox.Location = New System.Drawing.Point(152, 64)
		Me.ReportDescriptionTextBox.Name = "txtReportDecription"
		Me.ReportDescriptionTextBox.Size = New System.Drawing.Size(371, 20)
		Me.ReportDescriptionTextBox.TabIndex = 3
		'
		'ReportNameTextBox
		'
		Me.ReportNameTextBox.Location = New System.Drawing.Point(152, 30)
		Me.ReportNameTextBox.Name = "txtReportName"
		Me.ReportNameTextBox.Size = New System.Drawing.Size(241, 20)
		Me.ReportNameTextBox.TabIndex = 2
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
		'StatusLabel
		'
		Me.StatusLabel.AutoSize = True
		Me.StatusLabel.Location = New System.Drawing.Point(41, 33)
		Me.StatusLabel.Name = "Label11"
		Me.StatusLabel.Size = New System.Drawing.Size(75, 13)
		Me.StatusLabel.TabIndex = 0
		Me.StatusLabel.Text = "Search Name:"
		Me.StatusLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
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
		Me.pnlAccountsSelection.Controls.Add(Me.ImportButton)
		Me.pnlAccountsSelection.Controls.Add(Me.TitleLabel)
		Me.pnlAccountsSelection.Controls.Add(Me.SubtitleLabel)
		Me.pnlAccountsSelection.Controls.Add(Me.NoteLabel)
		Me.pnlAccountsSelection.Controls.Add(Me.ExportButton)
		Me.pnlAccountsSelection.Controls.Add(Me.SearchButton)
		Me.pnlAccountsSelection.Controls.Add(Me.AccountComboBox)
		Me.pnlAccountsSelection.Controls.Add(Me.MoveDownButton)
		Me.pnlAccountsSelection.Controls.Add(Me.MoveUpButton)
		Me.pnlAccountsSelection.Controls.Add(Me.AddAccountButton)
		Me.pnlAccountsSelection.Controls.Add(Me.ClearAccountsButton)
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
		'ImportButton
		'
		Me.ImportButton.AutoSize = True
		Me.ImportButton.BackColor = System.Drawing.SystemColors.Control
		Me.ImportButton.Cursor = System.Windows.Forms.Cursors.Hand
		Me.ImportButton.FlatAppearance.BorderSize = 0
		Me.ImportButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
		Me.ImportButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.ImportButton.Image = CType(Nodes.GetObject("Button1.Image"), System.Drawing.Image)
		Me.ImportButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
		Me.ImportButton.Location = New System.Drawing.Point(480, 66)
		Me.ImportButton.Name = "Button1"
		Me.ImportButton.Size = New System.Drawing.Size(22, 22)
		Me.ImportButton.TabIndex = 171
		Me.ImportButton.UseVisualStyleBackColor = False
		'
		'TitleLabel
		'
		Me.TitleLabel.AutoSize = True
		Me.TitleLabel.Location = New System.Drawing.Point(92, 40)
		Me.TitleLabel.Name = "Label5"
		Me.TitleLabel.Size = New System.Drawing.Size(154, 14)
		Me.TitleLabel.TabIndex = 170
		Me.TitleLabel.Text = "Accounts from domain\server:"
		'
		'SubtitleLabel
		'
		Me.SubtitleLabel.AutoSize = True
		Me.SubtitleLabel.Location = New System.Drawing.Point(137, 9)
		Me.SubtitleLabel.Name = "Label7"
		Me.SubtitleLabel.Size = New System.Drawing.Size(109, 14)
		Me.SubtitleLabel.TabIndex = 169
		Me.SubtitleLabel.Text = "Enter account name :"
		'
		'NoteLabel
		'
		Me.NoteLabel.AutoSize = True
		Me.NoteLabel.Location = New System.Drawing.Point(21, 70)
		Me.NoteLabel.Name = "lblSpecifyAccountName"
		Me.NoteLabel.Size = New System.Drawing.Size(228, 14)
		Me.NoteLabel.TabIndex = 168
		Me.NoteLabel.Text = "Accounts from Scan Profiles (Users/Groups):"
		'
		'ExportButton
		'
		Me.ExportButton.Location = New System.Drawing.Point(573, 144)
		Me.ExportButton.Name = "cmdReset"
		Me.ExportButton.Size = New System.Drawing.Size(92, 23)
		Me.ExportButton.TabIndex = 167
		Me.ExportButton.Text = "Re&set"
		Me.ExportButton.UseVisualStyleBackColor = True
		'
		'SearchButton
		'
		Me.SearchButton.Location = New System.Drawing.Point(255, 36)
		Me.SearchButton.Name = "cmdBrowse"
		Me.SearchButton.Size = New System.Drawing.Size(214, 22)
		Me.SearchButton.TabIndex = 165
		Me.SearchButton.Text = "B&rowse and Select"
		Me.SearchButton.UseVisualStyleBackColor = True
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
		'MoveDownButton
		'
		Me.MoveDownButton.Location = New System.Drawing.Point(573, 115)
		Me.MoveDownButton.Name = "cmdRemoveAccounts"
		Me.MoveDownButton.Size = New System.Drawing.Size(92, 23)
		Me.MoveDownButton.TabIndex = 164
		Me.MoveDownButton.Text = " Rem&ove"
		Me.MoveDownButton.UseVisualStyleBackColor = True
		'
		'MoveUpButton
		'
		Me.MoveUpButton.Location = New System.Drawing.Point(661, 309)
		Me.MoveUpButton.Name = "cmdLoadLocalAccounts"
		Me.MoveUpButton.Size = New System.Drawing.Size(10, 23)
		Me.MoveUpButton.TabIndex = 163
		Me.MoveUpButton.Text = " &Local Accounts..."
		Me.MoveUpButton.UseVisualStyleBackColor = True
		Me.MoveUpButton.Visible = False
		'
		'AddAccountButton
		'
		Me.AddAccountButton.AutoSize = True
		Me.AddAccountButton.BackColor = System.Drawing.SystemColors.Control
		Me.AddAccountButton.Cursor = System.Windows.Forms.Cursors.Hand
		Me.AddAccountButton.FlatAppearance.BorderSize = 0
		Me.AddAccountButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
		Me.AddAccountButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.AddAccountButton.Image = CType(Nodes.GetObject("cmdUserAcctInfo.Image"), System.Drawing.Image)
		Me.AddAccountButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
		Me.AddAccountButton.Location = New System.Drawing.Point(579, 7)
		Me.AddAccountButton.Name = "cmdUserAcctInfo"
		Me.AddAccountButton.Size = New System.Drawing.Size(22, 22)
		Me.AddAccountButton.TabIndex = 152
		Me.AddAccountButton.UseVisualStyleBackColor = False
		'
		'ClearAccountsButton
		'
		Me.ClearAccountsButton.Image = CType(Nodes.GetObject("cmdAdUserAccounts.Image"), System.Drawing.Image)
		Me.ClearAccountsButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
		Me.ClearAccountsButton.Location = New System.Drawing.Point(480, 4)
		Me.ClearAccountsButton.Name = "cmdAdUserAccounts"
		Me.ClearAccountsButton.Size = New System.Drawing.Size(93, 23)
		Me.ClearAccountsButton.TabIndex = 151
		Me.ClearAccountsButton.Text = "A&dd to list"
		Me.ClearAccountsButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
		Me.ClearAccountsButton.UseVisualStyleBackColor = True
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
		'FooterPanel
		'
		Me.FooterPanel.Controls.Add(Me.IncludeSubfoldersCheckBox)
		Me.FooterPanel.Controls.Add(Me.HeaderPanel)
		Me.FooterPanel.Location = New System.Drawing.Point(0, 87)
		Me.FooterPanel.Name = "pnlSACL"
		Me.FooterPanel.Size = New System.Drawing.Size(674, 371)
		Me.FooterPanel.TabIndex = 166
		Me.FooterPanel.Tag = "permissions"
		'
		'IncludeSubfoldersCheckBox
		'
		Me.IncludeSubfoldersCheckBox.AutoSize = True
		Me.IncludeSubfoldersCheckBox.Location = New System.Drawing.Point(23, 347)
		Me.IncludeSubfoldersCheckBox.Name = "chkShowExactSACL"
		Me.IncludeSubfoldersCheckBox.Size = New System.Drawing.Size(347, 17)
		Me.IncludeSubfoldersCheckBox.TabIndex = 3
		Me.IncludeSubfoldersCheckBox.Text = "Show exact match (folders/files that have exactly these permissions)"
		Me.IncludeSubfoldersCheckBox.UseVisualStyleBackColor = True
		'
		'HeaderPanel
		'
		Me.HeaderPanel.Controls.Add(Me.ScopeGroupBox)
		Me.HeaderPanel.Controls.Add(Me.InheritanceGroupBox)
		Me.HeaderPanel.Location = New System.Drawing.Point(8, 13)
		Me.HeaderPanel.Name = "Panel2"
		Me.HeaderPanel.Size = New System.Drawing.Size(657, 328)
		Me.HeaderPanel.TabIndex = 166
		'
		'ScopeGroupBox
		'
		Me.ScopeGroupBox.Controls.Add(Me.SuccessAndFailureCheckBox)
		Me.ScopeGroupBox.Controls.Add(Me.ScopeFolderRadio)
		Me.ScopeGroupBox.Controls.Add(Me.ScopeAccountRadio)
		Me.ScopeGroupBox.Controls.Add(Me.ScopeDomainRadio)
		Me.ScopeGroupBox.Controls.Add(Me.SuccessCheckBox)
		Me.ScopeGroupBox.Controls.Add(Me.FailureCheckBox)
		Me.ScopeGroupBox.ForeColor = System.Drawing.SystemColors.ControlText
		Me.ScopeGroupBox.Location = New System.Drawing.Point(8, 4)
		Me.ScopeGroupBox.Name = "grpAuditType"
		Me.ScopeGroupBox.Size = New System.Drawing.Size(614, 67)
		Me.ScopeGroupBox.TabIndex = 22
		Me.ScopeGroupBox.TabStop = False
		Me.ScopeGroupBox.Text = "Audit Type"
		'
		'SuccessAndFailureCheckBox
		'
		Me.SuccessAndFailureCheckBox.AutoSize = True
		Me.SuccessAndFailureCheckBox.Location = New System.Drawing.Point(150, 17)
		Me.SuccessAndFailureCheckBox.Name = "chkAll"
		Me.SuccessAndFailureCheckBox.Size = New System.Drawing.Size(147, 17)
		Me.SuccessAndFailureCheckBox.TabIndex = 11
		Me.SuccessAndFailureCheckBox.Text = "Both Success and Failure"
		Me.SuccessAndFailureCheckBox.UseVisualStyleBackColor = True
		'
		'ScopeFolderRadio
		'
		Me.ScopeFolderRadio.AutoSize = True
		Me.ScopeFolderRadio.Location = New System.Drawing.Point(377, 42)
		Me.ScopeFolderRadio.Name = "optSaclExplicit"
		Me.ScopeFolderRadio.Size = New System.Drawing.Size(109, 17)
		Me.ScopeFolderRadio.TabIndex = 10
		Me.ScopeFolderRadio.TabStop = True
		Me.ScopeFolderRadio.Text = "Show explicit only"
		Me.ScopeFolderRadio.UseVisualStyleBackColor = True
		'
		'ScopeAccountRadio
		'
		Me.ScopeAccountRadio.AutoSize = True
		Me.ScopeAccountRadio.Location = New System.Drawing.Point(252, 42)
		Me.ScopeAccountRadio.Name = "optSaclInherit"
		Me.ScopeAccountRadio.Size = New System.Drawing.Size(117, 17)
		Me.ScopeAccountRadio.TabIndex = 9
		Me.ScopeAccountRadio.TabStop = True
		Me.ScopeAccountRadio.Text = "Show inherited only"
		Me.ScopeAccountRadio.UseVisualStyleBackColor = True
		'
		'ScopeDomainRadio
		'
		Me.ScopeDomainRadio.AutoSize = True
		Me.ScopeDomainRadio.Location = New System.Drawing.Point(15, 42)
		Me.ScopeDomainRadio.Name = "optSaclShowBoth"
		Me.ScopeDomainRadio.Size = New System.Drawing.Size(227, 17)
		Me.ScopeDomainRadio.TabIndex = 8
		Me.ScopeDomainRadio.TabStop = True
		Me.ScopeDomainRadio.Text = "Show both inherited and explicitly assigned"
		Me.ScopeDomainRadio.UseVisualStyleBackColor = True
		'
		'SuccessCheckBox
		'
		Me.SuccessCheckBox.AutoSize = True
		Me.SuccessCheckBox.Location = New System.Drawing.Point(15, 17)
		Me.SuccessCheckBox.Name = "chkSuccess"
		Me.SuccessCheckBox.Size = New System.Drawing.Size(67, 17)
		Me.SuccessCheckBox.TabIndex = 4
		Me.SuccessCheckBox.Text = "Success"
		Me.SuccessCheckBox.UseVisualStyleBackColor = True
		'
		'FailureCheckBox
		'
		Me.FailureCheckBox.AutoSize = True
		Me.FailureCheckBox.Location = New System.Drawing.Point(87, 17)
		Me.FailureCheckBox.Name = "chkFailure"
		Me.FailureCheckBox.Size = New System.Drawing.Size(57, 17)
		Me.FailureCheckBox.TabIndex = 5
		Me.FailureCheckBox.Text = "Failure"
		Me.FailureCheckBox.UseVisualStyleBackColor = True
		'
		'InheritanceGroupBox
		'
		Me.InheritanceGroupBox.Controls.Add(Me.AuditPermissionsTreeView)
		Me.InheritanceGroupBox.ForeColor = System.Drawing.SystemColors.ControlText
		Me.InheritanceGroupBox.Location = New System.Drawing.Point(9, 79)
		Me.InheritanceGroupBox.Name = "grpPermissions"
		Me.InheritanceGroupBox.Size = New System.Drawing.Size(614, 236)
		Me.InheritanceGroupBox.TabIndex = 21
		Me.InheritanceGroupBox.TabStop = False
		Me.InheritanceGroupBox.Text = "Permissions"
		'
		'AuditPermissionsTreeView
		'
		Me.AuditPermissionsTreeView.CheckBoxes = True
		Me.AuditPermissionsTreeView.Location = New System.Drawing.Point(6, 18)
		Me.AuditPermissionsTreeView.Name = "trvAuditPermissions"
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
		Me.AuditPermissionsTreeView.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode20, TreeNode21, TreeNode22, TreeNode23, TreeNode24, TreeNode25, TreeNode26, TreeNode27, TreeNode28, TreeNode29, TreeNode30, TreeNode31, TreeNode32, TreeNode33})
		Me.AuditPermissionsTreeView.Size = New System.Drawing.Size(377, 207)
		Me.AuditPermissionsTreeView.TabIndex = 15
		'
		'frmPowerSearchWizard
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(677, 500)
		Me.Controls.Add(Me.pnlFolders)
		Me.Controls.Add(Me.FooterPanel)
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
		Me.Controls.Add(Me.PreviewLabel)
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
		Me.FooterPanel.ResumeLayout(False)
		Me.FooterPanel.PerformLayout()
		Me.HeaderPanel.ResumeLayout(False)
		Me.ScopeGroupBox.ResumeLayout(False)
		Me.ScopeGroupBox.PerformLayout()
		Me.InheritanceGroupBox.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub
#End Region 
End Class
End Namespace
