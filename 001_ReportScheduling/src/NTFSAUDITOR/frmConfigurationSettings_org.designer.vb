Namespace NTFSAUDITOR
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConfigurationSettings_org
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
        Dim dataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim dataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmConfigurationSettings_org))
        Dim TreeNode11 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("SQL Server Settings")
        Dim TreeNode12 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("E-mail Settings", 0, 0)
        Dim TreeNode13 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Enumeration Settings")
        Dim TreeNode14 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Domain / Server Manager")
        Dim TreeNode15 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Connection Profiles", 3, 3)
        Dim TreeNode16 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Settings", 7, 7, New System.Windows.Forms.TreeNode() {TreeNode11, TreeNode12, TreeNode13, TreeNode14, TreeNode15})
        Me.ButtonPanel = New System.Windows.Forms.TableLayoutPanel
        Me.OkButton = New System.Windows.Forms.Button
        Me.CancelButton = New System.Windows.Forms.Button
        Me.HeaderPanel = New System.Windows.Forms.Panel
        Me.HeaderDescriptionLabel = New System.Windows.Forms.Label
        Me.HeaderLabel = New System.Windows.Forms.Label
        Me.HeaderIcon = New System.Windows.Forms.PictureBox
        Me.TreeImages = New System.Windows.Forms.ImageList(Me.components)
        Me.HeaderSeparatorPanel = New System.Windows.Forms.TableLayoutPanel
        Me.MessageToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.MainSplitContainer = New System.Windows.Forms.SplitContainer
        Me.trvSettings = New System.Windows.Forms.TreeView
        Me.ForestPanel = New System.Windows.Forms.Panel
        Me.ForestGrid = New System.Windows.Forms.DataGridView
        Me.ForestToolStrip = New System.Windows.Forms.ToolStrip
        Me.newforest = New System.Windows.Forms.ToolStripButton
        Me.ForestSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.editForest = New System.Windows.Forms.ToolStripButton
        Me.ForestSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.DeleteForest = New System.Windows.Forms.ToolStripButton
        Me.ForestSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.RefreshForestButton = New System.Windows.Forms.ToolStripButton
        Me.ForestSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.ConnectForestButton = New System.Windows.Forms.ToolStripButton
        Me.EnumerationPanel = New System.Windows.Forms.Panel
        Me.ActiveDirectoryDescriptionLabel = New System.Windows.Forms.Label
        Me.BrowserServiceDescriptionLabel = New System.Windows.Forms.Label
        Me.BrowserServiceRadioButton = New System.Windows.Forms.RadioButton
        Me.ActiveDirectoryRadioButton = New System.Windows.Forms.RadioButton
        Me.ConnectionManagerPanel = New System.Windows.Forms.Panel
        Me.ConnectionsGrid = New System.Windows.Forms.DataGridView
        Me.ConnectionsToolStrip = New System.Windows.Forms.ToolStrip
        Me.newconnection = New System.Windows.Forms.ToolStripButton
        Me.ConnectionsSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.editconnection = New System.Windows.Forms.ToolStripButton
        Me.ConnectionsSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.deleteconnection = New System.Windows.Forms.ToolStripButton
        Me.ConnectionsSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.RefreshConnectionsButton = New System.Windows.Forms.ToolStripButton
        Me.ConnectSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.ConnectButton = New System.Windows.Forms.ToolStripButton
        Me.SqlPanel = New System.Windows.Forms.Panel
        Me.DatabaseGroupBox = New System.Windows.Forms.GroupBox
        Me.SqlPasswordTextBox = New System.Windows.Forms.TextBox
        Me.SqlUserNameComboBox = New System.Windows.Forms.ComboBox
        Me.PasswordLabel = New System.Windows.Forms.Label
        Me.UserNameLabel = New System.Windows.Forms.Label
        Me.SqlAuthRadioButton = New System.Windows.Forms.RadioButton
        Me.WindowsAuthRadioButton = New System.Windows.Forms.RadioButton
        Me.AuthModeLabel = New System.Windows.Forms.Label
        Me.AuthModeIcon = New System.Windows.Forms.PictureBox
        Me.AuthenticationGroupBox = New System.Windows.Forms.GroupBox
        Me.SqlServerNameTextBox = New System.Windows.Forms.TextBox
        Me.SqlServerExampleLabel = New System.Windows.Forms.Label
        Me.SqlServerLabel = New System.Windows.Forms.Label
        Me.DatabaseTypePanel = New System.Windows.Forms.Panel
        Me.AccessDatabaseRadioButton = New System.Windows.Forms.RadioButton
        Me.SqlDatabaseRadioButton = New System.Windows.Forms.RadioButton
        Me.ProfileManagerPanel = New System.Windows.Forms.Panel
        Me.ProfileToolStrip = New System.Windows.Forms.ToolStrip
        Me.AddProfileButton = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.RemoveProfile = New System.Windows.Forms.ToolStripButton
        Me.lstProfiles = New System.Windows.Forms.ListView
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader
        Me.EmptyPanel = New System.Windows.Forms.Panel
        Me.EmptyDetailsLabel = New System.Windows.Forms.Label
        Me.EmailSettingsPanel = New System.Windows.Forms.Panel
        Me.SampleEmailLabel = New System.Windows.Forms.Label
        Me.FromAddressTextBox = New System.Windows.Forms.TextBox
        Me.FromAddressLabel = New System.Windows.Forms.Label
        Me.SmtpServerTextBox = New System.Windows.Forms.TextBox
        Me.EmailDescriptionLabel = New System.Windows.Forms.Label
        Me.SmtpServerLabel = New System.Windows.Forms.Label
        Me.SmtpServerDescriptionLabel = New System.Windows.Forms.Label
        Me.FooterSeparatorPanel = New System.Windows.Forms.TableLayoutPanel
        Me.ForestToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.DomainNameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DcNameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.UserNameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.PasswordColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ConnectionStatusColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ForestDcNameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ForestUserNameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ForestPasswordColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ForestConnectionStatusColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ButtonPanel.SuspendLayout()
        Me.HeaderPanel.SuspendLayout()
        CType(Me.HeaderIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainSplitContainer.Panel1.SuspendLayout()
        Me.MainSplitContainer.Panel2.SuspendLayout()
        Me.MainSplitContainer.SuspendLayout()
        Me.ForestPanel.SuspendLayout()
        CType(Me.ForestGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ForestToolStrip.SuspendLayout()
        Me.EnumerationPanel.SuspendLayout()
        Me.ConnectionManagerPanel.SuspendLayout()
        CType(Me.ConnectionsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ConnectionsToolStrip.SuspendLayout()
        Me.SqlPanel.SuspendLayout()
        Me.DatabaseGroupBox.SuspendLayout()
        CType(Me.AuthModeIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DatabaseTypePanel.SuspendLayout()
        Me.ProfileManagerPanel.SuspendLayout()
        Me.ProfileToolStrip.SuspendLayout()
        Me.EmptyPanel.SuspendLayout()
        Me.EmailSettingsPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'ButtonPanel
        '
        Me.ButtonPanel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonPanel.ColumnCount = 2
        Me.ButtonPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonPanel.Controls.Add(Me.OkButton, 0, 0)
        Me.ButtonPanel.Controls.Add(Me.CancelButton, 1, 0)
        Me.ButtonPanel.Location = New System.Drawing.Point(454, 328)
        Me.ButtonPanel.Name = "TableLayoutPanel1"
        Me.ButtonPanel.RowCount = 1
        Me.ButtonPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonPanel.Size = New System.Drawing.Size(146, 32)
        Me.ButtonPanel.TabIndex = 0
        '
        'OkButton
        '
        Me.OkButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OkButton.Location = New System.Drawing.Point(3, 4)
        Me.OkButton.Name = "OK_Button"
        Me.OkButton.Size = New System.Drawing.Size(67, 23)
        Me.OkButton.TabIndex = 3
        Me.OkButton.Text = "&OK"
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(76, 4)
        Me.CancelButton.Name = "Cancel_Button"
        Me.CancelButton.Size = New System.Drawing.Size(67, 23)
        Me.CancelButton.TabIndex = 4
        Me.CancelButton.Text = "&Cancel"
        '
        'HeaderPanel
        '
        Me.HeaderPanel.BackColor = System.Drawing.Color.White
        Me.HeaderPanel.BackgroundImage = CType(resources.GetObject("Panel1.BackgroundImage"), System.Drawing.Image)
        Me.HeaderPanel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.HeaderPanel.Controls.Add(Me.HeaderDescriptionLabel)
        Me.HeaderPanel.Controls.Add(Me.HeaderLabel)
        Me.HeaderPanel.Controls.Add(Me.HeaderIcon)
        Me.HeaderPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderPanel.Location = New System.Drawing.Point(0, 0)
        Me.HeaderPanel.Name = "Panel1"
        Me.HeaderPanel.Size = New System.Drawing.Size(600, 63)
        Me.HeaderPanel.TabIndex = 2
        '
        'HeaderDescriptionLabel
        '
        Me.HeaderDescriptionLabel.BackColor = System.Drawing.Color.Transparent
        Me.HeaderDescriptionLabel.Location = New System.Drawing.Point(42, 18)
        Me.HeaderDescriptionLabel.Name = "lblheaderdescription"
        Me.HeaderDescriptionLabel.Size = New System.Drawing.Size(550, 42)
        Me.HeaderDescriptionLabel.TabIndex = 2
        Me.HeaderDescriptionLabel.Text = "Label7"
        '
        'HeaderLabel
        '
        Me.HeaderLabel.BackColor = System.Drawing.Color.Transparent
        Me.HeaderLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HeaderLabel.Location = New System.Drawing.Point(39, 0)
        Me.HeaderLabel.Name = "lblHeader"
        Me.HeaderLabel.Size = New System.Drawing.Size(561, 18)
        Me.HeaderLabel.TabIndex = 1
        Me.HeaderLabel.Text = "Label6"
        Me.HeaderLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'HeaderIcon
        '
        Me.HeaderIcon.BackColor = System.Drawing.Color.Transparent
        Me.HeaderIcon.BackgroundImage = CType(resources.GetObject("PictureBox1.BackgroundImage"), System.Drawing.Image)
        Me.HeaderIcon.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.HeaderIcon.Dock = System.Windows.Forms.DockStyle.Left
        Me.HeaderIcon.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.HeaderIcon.Location = New System.Drawing.Point(0, 0)
        Me.HeaderIcon.Name = "PictureBox1"
        Me.HeaderIcon.Size = New System.Drawing.Size(39, 63)
        Me.HeaderIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.HeaderIcon.TabIndex = 0
        Me.HeaderIcon.TabStop = False
        '
        'TreeImages
        '
        Me.TreeImages.ImageStream = CType(resources.GetObject("ImgConfigsettings.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.TreeImages.TransparentColor = System.Drawing.Color.Transparent
        Me.TreeImages.Images.SetKeyName(0, "email")
        Me.TreeImages.Images.SetKeyName(1, "root2")
        Me.TreeImages.Images.SetKeyName(2, "user")
        Me.TreeImages.Images.SetKeyName(3, "msrating_106.png")
        Me.TreeImages.Images.SetKeyName(4, "enumeration")
        Me.TreeImages.Images.SetKeyName(5, "connection")
        Me.TreeImages.Images.SetKeyName(6, "root1")
        Me.TreeImages.Images.SetKeyName(7, "root")
        Me.TreeImages.Images.SetKeyName(8, "sqlnode")
        Me.TreeImages.Images.SetKeyName(9, "domainnode1")
        Me.TreeImages.Images.SetKeyName(10, "domainnode")
        '
        'HeaderSeparatorPanel
        '
        Me.HeaderSeparatorPanel.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.HeaderSeparatorPanel.ColumnCount = 1
        Me.HeaderSeparatorPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.HeaderSeparatorPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.HeaderSeparatorPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderSeparatorPanel.Location = New System.Drawing.Point(0, 63)
        Me.HeaderSeparatorPanel.Name = "TableLayoutPanel2"
        Me.HeaderSeparatorPanel.RowCount = 1
        Me.HeaderSeparatorPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.HeaderSeparatorPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.HeaderSeparatorPanel.Size = New System.Drawing.Size(600, 3)
        Me.HeaderSeparatorPanel.TabIndex = 6
        '
        'MessageToolTip
        '
        Me.MessageToolTip.AutomaticDelay = 100
        Me.MessageToolTip.BackColor = System.Drawing.Color.AliceBlue
        Me.MessageToolTip.IsBalloon = True
        Me.MessageToolTip.StripAmpersands = True
        Me.MessageToolTip.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.MessageToolTip.ToolTipTitle = "NTFS Security Auditor Settings"
        '
        'MainSplitContainer
        '
        Me.MainSplitContainer.Dock = System.Windows.Forms.DockStyle.Top
        Me.MainSplitContainer.Location = New System.Drawing.Point(0, 66)
        Me.MainSplitContainer.Name = "SplitContainer1"
        '
        'MainSplitContainer.Panel1
        '
        Me.MainSplitContainer.Panel1.Controls.Add(Me.trvSettings)
        '
        'MainSplitContainer.Panel2
        '
        Me.MainSplitContainer.Panel2.Controls.Add(Me.ForestPanel)
        Me.MainSplitContainer.Panel2.Controls.Add(Me.EnumerationPanel)
        Me.MainSplitContainer.Panel2.Controls.Add(Me.ConnectionManagerPanel)
        Me.MainSplitContainer.Panel2.Controls.Add(Me.SqlPanel)
        Me.MainSplitContainer.Panel2.Controls.Add(Me.ProfileManagerPanel)
        Me.MainSplitContainer.Panel2.Controls.Add(Me.EmptyPanel)
        Me.MainSplitContainer.Panel2.Controls.Add(Me.EmailSettingsPanel)
        Me.MainSplitContainer.Size = New System.Drawing.Size(600, 261)
        Me.MainSplitContainer.SplitterDistance = 166
        Me.MainSplitContainer.TabIndex = 9
        Me.MainSplitContainer.TabStop = False
        '
        'trvSettings
        '
        Me.trvSettings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.trvSettings.HideSelection = False
        Me.trvSettings.ImageIndex = 4
        Me.trvSettings.ImageList = Me.TreeImages
        Me.trvSettings.Indent = 19
        Me.trvSettings.ItemHeight = 20
        Me.trvSettings.Location = New System.Drawing.Point(0, 0)
        Me.trvSettings.Name = "trvSettings"
        TreeNode11.ImageKey = "sqlnode"
        TreeNode11.Name = "sqlnode"
        TreeNode11.SelectedImageKey = "sqlnode"
        TreeNode11.Tag = "sqlnode"
        TreeNode11.Text = "SQL Server Settings"
        TreeNode12.ImageIndex = 0
        TreeNode12.Name = "emailnode"
        TreeNode12.SelectedImageIndex = 0
        TreeNode12.Tag = "emailnode"
        TreeNode12.Text = "E-mail Settings"
        TreeNode13.Name = "enumeration"
        TreeNode13.Tag = "enumeration"
        TreeNode13.Text = "Enumeration Settings"
        TreeNode14.ImageKey = "connection"
        TreeNode14.Name = "connection"
        TreeNode14.SelectedImageIndex = 5
        TreeNode14.Tag = "connection"
        TreeNode14.Text = "Domain / Server Manager"
        TreeNode15.ImageIndex = 3
        TreeNode15.Name = "profilemanager"
        TreeNode15.SelectedImageIndex = 3
        TreeNode15.Tag = "profilemanager"
        TreeNode15.Text = "Connection Profiles"
        TreeNode16.ImageIndex = 7
        TreeNode16.Name = "ntfsauditnode"
        TreeNode16.SelectedImageIndex = 7
        TreeNode16.Tag = "ntfsauditnode"
        TreeNode16.Text = "Settings"
        Me.trvSettings.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode16})
        Me.trvSettings.SelectedImageIndex = 4
        Me.trvSettings.Size = New System.Drawing.Size(166, 261)
        Me.trvSettings.TabIndex = 0
        '
        'ForestPanel
        '
        Me.ForestPanel.Controls.Add(Me.ForestGrid)
        Me.ForestPanel.Controls.Add(Me.ForestToolStrip)
        Me.ForestPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ForestPanel.Location = New System.Drawing.Point(0, 0)
        Me.ForestPanel.Name = "pnlForestSettings"
        Me.ForestPanel.Size = New System.Drawing.Size(430, 261)
        Me.ForestPanel.TabIndex = 24
        '
        'ForestGrid
        '
        Me.ForestGrid.AllowUserToAddRows = False
        Me.ForestGrid.AllowUserToDeleteRows = False
        Me.ForestGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.ForestGrid.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
        Me.ForestGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ForestGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ForestDcNameColumn, Me.ForestUserNameColumn, Me.ForestPasswordColumn, Me.ForestConnectionStatusColumn})
        dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        dataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        dataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        dataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        dataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        dataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        dataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ForestGrid.DefaultCellStyle = dataGridViewCellStyle1
        Me.ForestGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ForestGrid.Location = New System.Drawing.Point(0, 25)
        Me.ForestGrid.MultiSelect = False
        Me.ForestGrid.Name = "dgForest"
        Me.ForestGrid.ReadOnly = True
        Me.ForestGrid.RowHeadersVisible = False
        Me.ForestGrid.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders
        Me.ForestGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ForestGrid.Size = New System.Drawing.Size(430, 236)
        Me.ForestGrid.TabIndex = 121
        Me.ForestGrid.TabStop = False
        '
        'ForestToolStrip
        '
        Me.ForestToolStrip.CanOverflow = False
        Me.ForestToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ForestToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.newforest, Me.ForestSeparator1, Me.editForest, Me.ForestSeparator2, Me.DeleteForest, Me.ForestSeparator3, Me.RefreshForestButton, Me.ForestSeparator4, Me.ConnectForestButton})
        Me.ForestToolStrip.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.ForestToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ForestToolStrip.Name = "forestMGROptions"
        Me.ForestToolStrip.Size = New System.Drawing.Size(430, 25)
        Me.ForestToolStrip.TabIndex = 0
        Me.ForestToolStrip.TabStop = True
        Me.ForestToolStrip.Text = "ToolStrip1"
        '
        'newforest
        '
        Me.newforest.Image = CType(resources.GetObject("newforest.Image"), System.Drawing.Image)
        Me.newforest.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.newforest.Name = "newforest"
        Me.newforest.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.newforest.Size = New System.Drawing.Size(46, 22)
        Me.newforest.Tag = "newconnection"
        Me.newforest.Text = "&Add"
        '
        'ForestSeparator1
        '
        Me.ForestSeparator1.Name = "ToolStripSeparator6"
        Me.ForestSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'editForest
        '
        Me.editForest.Image = CType(resources.GetObject("editForest.Image"), System.Drawing.Image)
        Me.editForest.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.editForest.Name = "editForest"
        Me.editForest.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.editForest.Size = New System.Drawing.Size(45, 22)
        Me.editForest.Tag = "editconnection"
        Me.editForest.Text = "&Edit"
        '
        'ForestSeparator2
        '
        Me.ForestSeparator2.Name = "ToolStripSeparator7"
        Me.ForestSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'DeleteForest
        '
        Me.DeleteForest.Image = CType(resources.GetObject("DeleteForest.Image"), System.Drawing.Image)
        Me.DeleteForest.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.DeleteForest.Name = "DeleteForest"
        Me.DeleteForest.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.DeleteForest.Size = New System.Drawing.Size(58, 22)
        Me.DeleteForest.Tag = "deleteconnection"
        Me.DeleteForest.Text = "&Delete"
        '
        'ForestSeparator3
        '
        Me.ForestSeparator3.Name = "ToolStripSeparator8"
        Me.ForestSeparator3.Size = New System.Drawing.Size(6, 25)
        Me.ForestSeparator3.Visible = False
        '
        'RefreshForestButton
        '
        Me.RefreshForestButton.Image = CType(resources.GetObject("RefreshForest.Image"), System.Drawing.Image)
        Me.RefreshForestButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.RefreshForestButton.Name = "RefreshForest"
        Me.RefreshForestButton.Size = New System.Drawing.Size(65, 22)
        Me.RefreshForestButton.Tag = "refresh"
        Me.RefreshForestButton.Text = "Refresh"
        Me.RefreshForestButton.Visible = False
        '
        'ForestSeparator4
        '
        Me.ForestSeparator4.Name = "ToolStripSeparator9"
        Me.ForestSeparator4.Size = New System.Drawing.Size(6, 25)
        '
        'ConnectForestButton
        '
        Me.ConnectForestButton.Image = CType(resources.GetObject("ConnectForest.Image"), System.Drawing.Image)
        Me.ConnectForestButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ConnectForestButton.Name = "ConnectForest"
        Me.ConnectForestButton.Size = New System.Drawing.Size(67, 22)
        Me.ConnectForestButton.Tag = "Connect"
        Me.ConnectForestButton.Text = "Connect"
        '
        'EnumerationPanel
        '
        Me.EnumerationPanel.Controls.Add(Me.ActiveDirectoryDescriptionLabel)
        Me.EnumerationPanel.Controls.Add(Me.BrowserServiceDescriptionLabel)
        Me.EnumerationPanel.Controls.Add(Me.BrowserServiceRadioButton)
        Me.EnumerationPanel.Controls.Add(Me.ActiveDirectoryRadioButton)
        Me.EnumerationPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EnumerationPanel.Location = New System.Drawing.Point(0, 0)
        Me.EnumerationPanel.Name = "pnlEnumeration"
        Me.EnumerationPanel.Size = New System.Drawing.Size(430, 261)
        Me.EnumerationPanel.TabIndex = 2
        '
        'ActiveDirectoryDescriptionLabel
        '
        Me.ActiveDirectoryDescriptionLabel.Location = New System.Drawing.Point(37, 132)
        Me.ActiveDirectoryDescriptionLabel.Name = "lblADDesc"
        Me.ActiveDirectoryDescriptionLabel.Size = New System.Drawing.Size(393, 42)
        Me.ActiveDirectoryDescriptionLabel.TabIndex = 3
        Me.ActiveDirectoryDescriptionLabel.Text = "Uses Active Directory Services (ADSI) to connect to the" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Directory Server (" & _
            "Domain Controller) of the Active Directory domain to" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "enumerate its servers." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'BrowserServiceDescriptionLabel
        '
        Me.BrowserServiceDescriptionLabel.Location = New System.Drawing.Point(37, 46)
        Me.BrowserServiceDescriptionLabel.Name = "lblNetBrowserDesc"
        Me.BrowserServiceDescriptionLabel.Size = New System.Drawing.Size(405, 49)
        Me.BrowserServiceDescriptionLabel.TabIndex = 2
        Me.BrowserServiceDescriptionLabel.Text = "Uses Windows Network API to enumerate servers in a domain. Displays the" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "same set of domains an" & _
            "d the list of servers as in ""My Network Places"" in" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Windows Explorer."
        '
        'BrowserServiceRadioButton
        '
        Me.BrowserServiceRadioButton.AutoSize = True
        Me.BrowserServiceRadioButton.Location = New System.Drawing.Point(16, 20)
        Me.BrowserServiceRadioButton.Name = "optNetBrowser"
        Me.BrowserServiceRadioButton.Size = New System.Drawing.Size(124, 17)
        Me.BrowserServiceRadioButton.TabIndex = 1
        Me.BrowserServiceRadioButton.Text = "Use Browser Service"
        Me.BrowserServiceRadioButton.UseVisualStyleBackColor = True
        '
        'ActiveDirectoryRadioButton
        '
        Me.ActiveDirectoryRadioButton.AutoSize = True
        Me.ActiveDirectoryRadioButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ActiveDirectoryRadioButton.Location = New System.Drawing.Point(16, 109)
        Me.ActiveDirectoryRadioButton.Name = "optAD"
        Me.ActiveDirectoryRadioButton.Size = New System.Drawing.Size(211, 17)
        Me.ActiveDirectoryRadioButton.TabIndex = 0
        Me.ActiveDirectoryRadioButton.Text = "Use Active Directory Service Interfaces"
        Me.ActiveDirectoryRadioButton.UseVisualStyleBackColor = True
        '
        'ConnectionManagerPanel
        '
        Me.ConnectionManagerPanel.Controls.Add(Me.ConnectionsGrid)
        Me.ConnectionManagerPanel.Controls.Add(Me.ConnectionsToolStrip)
        Me.ConnectionManagerPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ConnectionManagerPanel.Location = New System.Drawing.Point(0, 0)
        Me.ConnectionManagerPanel.Name = "pnlConMGR"
        Me.ConnectionManagerPanel.Size = New System.Drawing.Size(430, 261)
        Me.ConnectionManagerPanel.TabIndex = 2
        '
        'ConnectionsGrid
        '
        Me.ConnectionsGrid.AllowUserToAddRows = False
        Me.ConnectionsGrid.AllowUserToDeleteRows = False
        Me.ConnectionsGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.ConnectionsGrid.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
        Me.ConnectionsGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ConnectionsGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DomainNameColumn, Me.DcNameColumn, Me.UserNameColumn, Me.PasswordColumn, Me.ConnectionStatusColumn})
        dataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        dataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        dataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        dataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        dataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        dataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        dataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ConnectionsGrid.DefaultCellStyle = dataGridViewCellStyle2
        Me.ConnectionsGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ConnectionsGrid.Location = New System.Drawing.Point(0, 25)
        Me.ConnectionsGrid.MultiSelect = False
        Me.ConnectionsGrid.Name = "dgConnections"
        Me.ConnectionsGrid.ReadOnly = True
        Me.ConnectionsGrid.RowHeadersVisible = False
        Me.ConnectionsGrid.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders
        Me.ConnectionsGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ConnectionsGrid.Size = New System.Drawing.Size(430, 236)
        Me.ConnectionsGrid.TabIndex = 121
        Me.ConnectionsGrid.TabStop = False
        '
        'ConnectionsToolStrip
        '
        Me.ConnectionsToolStrip.CanOverflow = False
        Me.ConnectionsToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ConnectionsToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.newconnection, Me.ConnectionsSeparator1, Me.editconnection, Me.ConnectionsSeparator2, Me.deleteconnection, Me.ConnectionsSeparator3, Me.RefreshConnectionsButton, Me.ConnectSeparator, Me.ConnectButton})
        Me.ConnectionsToolStrip.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.ConnectionsToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ConnectionsToolStrip.Name = "ConMgrOptions"
        Me.ConnectionsToolStrip.Size = New System.Drawing.Size(430, 25)
        Me.ConnectionsToolStrip.TabIndex = 0
        Me.ConnectionsToolStrip.TabStop = True
        Me.ConnectionsToolStrip.Text = "ToolStrip1"
        '
        'newconnection
        '
        Me.newconnection.Image = CType(resources.GetObject("newconnection.Image"), System.Drawing.Image)
        Me.newconnection.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.newconnection.Name = "newconnection"
        Me.newconnection.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.newconnection.Size = New System.Drawing.Size(46, 22)
        Me.newconnection.Tag = "newconnection"
        Me.newconnection.Text = "&Add"
        '
        'ConnectionsSeparator1
        '
        Me.ConnectionsSeparator1.Name = "ToolStripSeparator2"
        Me.ConnectionsSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'editconnection
        '
        Me.editconnection.Image = CType(resources.GetObject("editconnection.Image"), System.Drawing.Image)
        Me.editconnection.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.editconnection.Name = "editconnection"
        Me.editconnection.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.editconnection.Size = New System.Drawing.Size(45, 22)
        Me.editconnection.Tag = "editconnection"
        Me.editconnection.Text = "&Edit"
        '
        'ConnectionsSeparator2
        '
        Me.ConnectionsSeparator2.Name = "ToolStripSeparator3"
        Me.ConnectionsSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'deleteconnection
        '
        Me.deleteconnection.Image = CType(resources.GetObject("deleteconnection.Image"), System.Drawing.Image)
        Me.deleteconnection.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.deleteconnection.Name = "deleteconnection"
        Me.deleteconnection.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.deleteconnection.Size = New System.Drawing.Size(58, 22)
        Me.deleteconnection.Tag = "deleteconnection"
        Me.deleteconnection.Text = "&Delete"
        '
        'ConnectionsSeparator3
        '
        Me.ConnectionsSeparator3.Name = "ToolStripSeparator4"
        Me.ConnectionsSeparator3.Size = New System.Drawing.Size(6, 25)
        Me.ConnectionsSeparator3.Visible = False
        '
        'RefreshConnectionsButton
        '
        Me.RefreshConnectionsButton.Image = CType(resources.GetObject("RefreshConnections.Image"), System.Drawing.Image)
        Me.RefreshConnectionsButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.RefreshConnectionsButton.Name = "RefreshConnections"
        Me.RefreshConnectionsButton.Size = New System.Drawing.Size(65, 22)
        Me.RefreshConnectionsButton.Tag = "refresh"
        Me.RefreshConnectionsButton.Text = "Refresh"
        Me.RefreshConnectionsButton.Visible = False
        '
        'ConnectSeparator
        '
        Me.ConnectSeparator.Name = "ToolStripSeparator5"
        Me.ConnectSeparator.Size = New System.Drawing.Size(6, 25)
        '
        'ConnectButton
        '
        Me.ConnectButton.Image = CType(resources.GetObject("Connect.Image"), System.Drawing.Image)
        Me.ConnectButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ConnectButton.Name = "Connect"
        Me.ConnectButton.Size = New System.Drawing.Size(67, 22)
        Me.ConnectButton.Tag = "Connect"
        Me.ConnectButton.Text = "Connect"
        '
        'SqlPanel
        '
        Me.SqlPanel.Controls.Add(Me.DatabaseGroupBox)
        Me.SqlPanel.Controls.Add(Me.DatabaseTypePanel)
        Me.SqlPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SqlPanel.Location = New System.Drawing.Point(0, 0)
        Me.SqlPanel.Name = "pnlSQL"
        Me.SqlPanel.Size = New System.Drawing.Size(430, 261)
        Me.SqlPanel.TabIndex = 23
        '
        'DatabaseGroupBox
        '
        Me.DatabaseGroupBox.Controls.Add(Me.SqlPasswordTextBox)
        Me.DatabaseGroupBox.Controls.Add(Me.SqlUserNameComboBox)
        Me.DatabaseGroupBox.Controls.Add(Me.PasswordLabel)
        Me.DatabaseGroupBox.Controls.Add(Me.UserNameLabel)
        Me.DatabaseGroupBox.Controls.Add(Me.SqlAuthRadioButton)
        Me.DatabaseGroupBox.Controls.Add(Me.WindowsAuthRadioButton)
        Me.DatabaseGroupBox.Controls.Add(Me.AuthModeLabel)
        Me.DatabaseGroupBox.Controls.Add(Me.AuthModeIcon)
        Me.DatabaseGroupBox.Controls.Add(Me.AuthenticationGroupBox)
        Me.DatabaseGroupBox.Controls.Add(Me.SqlServerNameTextBox)
        Me.DatabaseGroupBox.Controls.Add(Me.SqlServerExampleLabel)
        Me.DatabaseGroupBox.Controls.Add(Me.SqlServerLabel)
        Me.DatabaseGroupBox.Location = New System.Drawing.Point(40, 63)
        Me.DatabaseGroupBox.Name = "GroupBox1"
        Me.DatabaseGroupBox.Size = New System.Drawing.Size(386, 192)
        Me.DatabaseGroupBox.TabIndex = 49
        Me.DatabaseGroupBox.TabStop = False
        '
        'SqlPasswordTextBox
        '
        Me.SqlPasswordTextBox.Location = New System.Drawing.Point(184, 168)
        Me.SqlPasswordTextBox.Name = "txtSQLPassword"
        Me.SqlPasswordTextBox.Size = New System.Drawing.Size(194, 20)
        Me.SqlPasswordTextBox.TabIndex = 59
        Me.SqlPasswordTextBox.UseSystemPasswordChar = True
        '
        'SqlUserNameComboBox
        '
        Me.SqlUserNameComboBox.FormattingEnabled = True
        Me.SqlUserNameComboBox.Location = New System.Drawing.Point(184, 139)
        Me.SqlUserNameComboBox.Name = "cboSQLUserName"
        Me.SqlUserNameComboBox.Size = New System.Drawing.Size(194, 21)
        Me.SqlUserNameComboBox.TabIndex = 58
        '
        'PasswordLabel
        '
        Me.PasswordLabel.AutoSize = True
        Me.PasswordLabel.Location = New System.Drawing.Point(122, 171)
        Me.PasswordLabel.Name = "Label4"
        Me.PasswordLabel.Size = New System.Drawing.Size(56, 13)
        Me.PasswordLabel.TabIndex = 57
        Me.PasswordLabel.Text = "Password:"
        Me.PasswordLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'UserNameLabel
        '
        Me.UserNameLabel.AutoSize = True
        Me.UserNameLabel.Location = New System.Drawing.Point(115, 142)
        Me.UserNameLabel.Name = "Label3"
        Me.UserNameLabel.Size = New System.Drawing.Size(63, 13)
        Me.UserNameLabel.TabIndex = 56
        Me.UserNameLabel.Text = "User Name:"
        Me.UserNameLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'SqlAuthRadioButton
        '
        Me.SqlAuthRadioButton.AutoSize = True
        Me.SqlAuthRadioButton.Location = New System.Drawing.Point(77, 115)
        Me.SqlAuthRadioButton.Name = "optSqlAuth"
        Me.SqlAuthRadioButton.Size = New System.Drawing.Size(151, 17)
        Me.SqlAuthRadioButton.TabIndex = 55
        Me.SqlAuthRadioButton.Text = "SQL Server Authentication"
        Me.SqlAuthRadioButton.UseVisualStyleBackColor = True
        '
        'WindowsAuthRadioButton
        '
        Me.WindowsAuthRadioButton.AutoSize = True
        Me.WindowsAuthRadioButton.Location = New System.Drawing.Point(77, 91)
        Me.WindowsAuthRadioButton.Name = "optWinAuth"
        Me.WindowsAuthRadioButton.Size = New System.Drawing.Size(263, 17)
        Me.WindowsAuthRadioButton.TabIndex = 54
        Me.WindowsAuthRadioButton.Text = "Windows Authentication (Currently logged on user)"
        Me.WindowsAuthRadioButton.UseVisualStyleBackColor = True
        '
        'AuthModeLabel
        '
        Me.AuthModeLabel.AutoSize = True
        Me.AuthModeLabel.Location = New System.Drawing.Point(55, 73)
        Me.AuthModeLabel.Name = "Label2"
        Me.AuthModeLabel.Size = New System.Drawing.Size(108, 13)
        Me.AuthModeLabel.TabIndex = 53
        Me.AuthModeLabel.Text = "Authentication Mode:"
        '
        'AuthModeIcon
        '
        Me.AuthModeIcon.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.AuthModeIcon.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.AuthModeIcon.Location = New System.Drawing.Point(38, 68)
        Me.AuthModeIcon.Name = "PictureBox2"
        Me.AuthModeIcon.Size = New System.Drawing.Size(16, 21)
        Me.AuthModeIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.AuthModeIcon.TabIndex = 52
        Me.AuthModeIcon.TabStop = False
        '
        'AuthenticationGroupBox
        '
        Me.AuthenticationGroupBox.Location = New System.Drawing.Point(32, 60)
        Me.AuthenticationGroupBox.Name = "GroupBox2"
        Me.AuthenticationGroupBox.Size = New System.Drawing.Size(377, 2)
        Me.AuthenticationGroupBox.TabIndex = 51
        Me.AuthenticationGroupBox.TabStop = False
        Me.AuthenticationGroupBox.Text = "GroupBox2"
        '
        'SqlServerNameTextBox
        '
        Me.SqlServerNameTextBox.Location = New System.Drawing.Point(99, 17)
        Me.SqlServerNameTextBox.Name = "txtSQLSerName"
        Me.SqlServerNameTextBox.Size = New System.Drawing.Size(279, 20)
        Me.SqlServerNameTextBox.TabIndex = 50
        '
        'SqlServerExampleLabel
        '
        Me.SqlServerExampleLabel.AutoSize = True
        Me.SqlServerExampleLabel.Location = New System.Drawing.Point(103, 41)
        Me.SqlServerExampleLabel.Name = "lblsqleg"
        Me.SqlServerExampleLabel.Size = New System.Drawing.Size(96, 13)
        Me.SqlServerExampleLabel.TabIndex = 49
        Me.SqlServerExampleLabel.Text = "e.g., MSSQLSRV1"
        '
        'SqlServerLabel
        '
        Me.SqlServerLabel.AutoSize = True
        Me.SqlServerLabel.Location = New System.Drawing.Point(28, 20)
        Me.SqlServerLabel.Name = "lblSqlServer"
        Me.SqlServerLabel.Size = New System.Drawing.Size(65, 13)
        Me.SqlServerLabel.TabIndex = 48
        Me.SqlServerLabel.Text = "SQL Server:"
        Me.SqlServerLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'DatabaseTypePanel
        '
        Me.DatabaseTypePanel.Controls.Add(Me.AccessDatabaseRadioButton)
        Me.DatabaseTypePanel.Controls.Add(Me.SqlDatabaseRadioButton)
        Me.DatabaseTypePanel.Location = New System.Drawing.Point(5, 5)
        Me.DatabaseTypePanel.Name = "Panel2"
        Me.DatabaseTypePanel.Size = New System.Drawing.Size(417, 55)
        Me.DatabaseTypePanel.TabIndex = 48
        '
        'AccessDatabaseRadioButton
        '
        Me.AccessDatabaseRadioButton.AutoSize = True
        Me.AccessDatabaseRadioButton.Location = New System.Drawing.Point(7, 10)
        Me.AccessDatabaseRadioButton.Name = "optMDBDatabase"
        Me.AccessDatabaseRadioButton.Size = New System.Drawing.Size(104, 17)
        Me.AccessDatabaseRadioButton.TabIndex = 13
        Me.AccessDatabaseRadioButton.Text = "Use MS Access "
        Me.AccessDatabaseRadioButton.UseVisualStyleBackColor = True
        '
        'SqlDatabaseRadioButton
        '
        Me.SqlDatabaseRadioButton.AutoSize = True
        Me.SqlDatabaseRadioButton.Location = New System.Drawing.Point(7, 34)
        Me.SqlDatabaseRadioButton.Name = "optSQLDatabase"
        Me.SqlDatabaseRadioButton.Size = New System.Drawing.Size(102, 17)
        Me.SqlDatabaseRadioButton.TabIndex = 14
        Me.SqlDatabaseRadioButton.Text = "Use SQL Server"
        Me.SqlDatabaseRadioButton.UseVisualStyleBackColor = True
        '
        'ProfileManagerPanel
        '
        Me.ProfileManagerPanel.Controls.Add(Me.ProfileToolStrip)
        Me.ProfileManagerPanel.Controls.Add(Me.lstProfiles)
        Me.ProfileManagerPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ProfileManagerPanel.Location = New System.Drawing.Point(0, 0)
        Me.ProfileManagerPanel.Name = "pnlProfileManager"
        Me.ProfileManagerPanel.Size = New System.Drawing.Size(430, 261)
        Me.ProfileManagerPanel.TabIndex = 7
        '
        'ProfileToolStrip
        '
        Me.ProfileToolStrip.AutoSize = False
        Me.ProfileToolStrip.Dock = System.Windows.Forms.DockStyle.None
        Me.ProfileToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ProfileToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddProfileButton, Me.ToolStripSeparator1, Me.RemoveProfile})
        Me.ProfileToolStrip.Location = New System.Drawing.Point(0, 3)
        Me.ProfileToolStrip.Name = "ProfileToolStrip"
        Me.ProfileToolStrip.Size = New System.Drawing.Size(161, 25)
        Me.ProfileToolStrip.TabIndex = 1
        Me.ProfileToolStrip.Text = "ProfileToolStrip"
        '
        'AddProfileButton
        '
        Me.AddProfileButton.Image = CType(resources.GetObject("AddProfile.Image"), System.Drawing.Image)
        Me.AddProfileButton.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AddProfileButton.Name = "AddProfile"
        Me.AddProfileButton.Size = New System.Drawing.Size(58, 22)
        Me.AddProfileButton.Text = "&Add..."
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'RemoveProfile
        '
        Me.RemoveProfile.Image = CType(resources.GetObject("RemoveProfile.Image"), System.Drawing.Image)
        Me.RemoveProfile.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.RemoveProfile.Name = "RemoveProfile"
        Me.RemoveProfile.Size = New System.Drawing.Size(78, 22)
        Me.RemoveProfile.Text = "&Remove..."
        Me.RemoveProfile.ToolTipText = "Remove"
        '
        'lstProfiles
        '
        Me.lstProfiles.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstProfiles.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2})
        Me.lstProfiles.FullRowSelect = True
        Me.lstProfiles.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lstProfiles.HideSelection = False
        Me.lstProfiles.LabelWrap = False
        Me.lstProfiles.Location = New System.Drawing.Point(0, 31)
        Me.lstProfiles.MultiSelect = False
        Me.lstProfiles.Name = "lstProfiles"
        Me.lstProfiles.Size = New System.Drawing.Size(423, 227)
        Me.lstProfiles.SmallImageList = Me.TreeImages
        Me.lstProfiles.TabIndex = 1
        Me.lstProfiles.UseCompatibleStateImageBehavior = False
        Me.lstProfiles.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Profile Name"
        Me.ColumnHeader1.Width = 189
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Description"
        Me.ColumnHeader2.Width = 230
        '
        'EmptyPanel
        '
        Me.EmptyPanel.Controls.Add(Me.EmptyDetailsLabel)
        Me.EmptyPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EmptyPanel.Location = New System.Drawing.Point(0, 0)
        Me.EmptyPanel.Name = "pnlEmpty"
        Me.EmptyPanel.Size = New System.Drawing.Size(430, 261)
        Me.EmptyPanel.TabIndex = 0
        '
        'EmptyDetailsLabel
        '
        Me.EmptyDetailsLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.EmptyDetailsLabel.Location = New System.Drawing.Point(28, 81)
        Me.EmptyDetailsLabel.Name = "lblemptydetails"
        Me.EmptyDetailsLabel.Size = New System.Drawing.Size(402, 40)
        Me.EmptyDetailsLabel.TabIndex = 0
        Me.EmptyDetailsLabel.Text = "This option is applicable for Domain\Server enumeration using Active Directory as" & _
            " the source."
        '
        'EmailSettingsPanel
        '
        Me.EmailSettingsPanel.Controls.Add(Me.SampleEmailLabel)
        Me.EmailSettingsPanel.Controls.Add(Me.FromAddressTextBox)
        Me.EmailSettingsPanel.Controls.Add(Me.FromAddressLabel)
        Me.EmailSettingsPanel.Controls.Add(Me.SmtpServerTextBox)
        Me.EmailSettingsPanel.Controls.Add(Me.EmailDescriptionLabel)
        Me.EmailSettingsPanel.Controls.Add(Me.SmtpServerLabel)
        Me.EmailSettingsPanel.Controls.Add(Me.SmtpServerDescriptionLabel)
        Me.EmailSettingsPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EmailSettingsPanel.Location = New System.Drawing.Point(0, 0)
        Me.EmailSettingsPanel.Name = "pnlEmailSettings"
        Me.EmailSettingsPanel.Size = New System.Drawing.Size(430, 261)
        Me.EmailSettingsPanel.TabIndex = 0
        '
        'SampleEmailLabel
        '
        Me.SampleEmailLabel.Location = New System.Drawing.Point(96, 154)
        Me.SampleEmailLabel.Name = "lblsampleemail"
        Me.SampleEmailLabel.Size = New System.Drawing.Size(164, 23)
        Me.SampleEmailLabel.TabIndex = 6
        Me.SampleEmailLabel.Text = "E.x: someone@example.com"
        '
        'FromAddressTextBox
        '
        Me.FromAddressTextBox.Location = New System.Drawing.Point(99, 122)
        Me.FromAddressTextBox.Name = "TextBox2"
        Me.FromAddressTextBox.Size = New System.Drawing.Size(249, 20)
        Me.FromAddressTextBox.TabIndex = 2
        '
        'FromAddressLabel
        '
        Me.FromAddressLabel.AutoSize = True
        Me.FromAddressLabel.Location = New System.Drawing.Point(19, 125)
        Me.FromAddressLabel.Name = "lblemailaddress"
        Me.FromAddressLabel.Size = New System.Drawing.Size(74, 13)
        Me.FromAddressLabel.TabIndex = 4
        Me.FromAddressLabel.Text = "From Address:"
        Me.FromAddressLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'SmtpServerTextBox
        '
        Me.SmtpServerTextBox.Location = New System.Drawing.Point(99, 43)
        Me.SmtpServerTextBox.Name = "TextBox1"
        Me.SmtpServerTextBox.Size = New System.Drawing.Size(249, 20)
        Me.SmtpServerTextBox.TabIndex = 1
        '
        'EmailDescriptionLabel
        '
        Me.EmailDescriptionLabel.Location = New System.Drawing.Point(16, 81)
        Me.EmailDescriptionLabel.Name = "lblEmailDescription"
        Me.EmailDescriptionLabel.Size = New System.Drawing.Size(332, 35)
        Me.EmailDescriptionLabel.TabIndex = 2
        Me.EmailDescriptionLabel.Text = "When you send e-mail, your name will appear in the from of the outgoing message." & _
            "Type your name as you would like it to appear."
        '
        'SmtpServerLabel
        '
        Me.SmtpServerLabel.Location = New System.Drawing.Point(13, 43)
        Me.SmtpServerLabel.Name = "lblServerName"
        Me.SmtpServerLabel.Size = New System.Drawing.Size(80, 17)
        Me.SmtpServerLabel.TabIndex = 1
        Me.SmtpServerLabel.Text = "SMTP Server:"
        Me.SmtpServerLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'SmtpServerDescriptionLabel
        '
        Me.SmtpServerDescriptionLabel.Location = New System.Drawing.Point(16, 21)
        Me.SmtpServerDescriptionLabel.Name = "lblServerDescription"
        Me.SmtpServerDescriptionLabel.Size = New System.Drawing.Size(332, 22)
        Me.SmtpServerDescriptionLabel.TabIndex = 0
        Me.SmtpServerDescriptionLabel.Text = "An SMTP server is the server that is used for your outgoing e-mail."
        '
        'FooterSeparatorPanel
        '
        Me.FooterSeparatorPanel.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.FooterSeparatorPanel.ColumnCount = 1
        Me.FooterSeparatorPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.FooterSeparatorPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.FooterSeparatorPanel.Location = New System.Drawing.Point(0, 327)
        Me.FooterSeparatorPanel.Name = "TableLayoutPanel3"
        Me.FooterSeparatorPanel.RowCount = 1
        Me.FooterSeparatorPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.FooterSeparatorPanel.Size = New System.Drawing.Size(600, 3)
        Me.FooterSeparatorPanel.TabIndex = 10
        '
        'DomainNameColumn
        '
        Me.DomainNameColumn.HeaderText = "Domain Name"
        Me.DomainNameColumn.Name = "DomainName"
        Me.DomainNameColumn.ReadOnly = True
        '
        'DcNameColumn
        '
        Me.DcNameColumn.HeaderText = "DC Name"
        Me.DcNameColumn.Name = "DCName"
        Me.DcNameColumn.ReadOnly = True
        '
        'UserNameColumn
        '
        Me.UserNameColumn.HeaderText = "User Name"
        Me.UserNameColumn.Name = "UserName"
        Me.UserNameColumn.ReadOnly = True
        '
        'PasswordColumn
        '
        Me.PasswordColumn.HeaderText = "Password"
        Me.PasswordColumn.Name = "Password"
        Me.PasswordColumn.ReadOnly = True
        Me.PasswordColumn.Visible = False
        '
        'ConnectionStatusColumn
        '
        Me.ConnectionStatusColumn.HeaderText = "Status"
        Me.ConnectionStatusColumn.Name = "ConnectionStatus"
        Me.ConnectionStatusColumn.ReadOnly = True
        '
        'ForestDcNameColumn
        '
        Me.ForestDcNameColumn.HeaderText = "DC Name"
        Me.ForestDcNameColumn.Name = "forestDCName"
        Me.ForestDcNameColumn.ReadOnly = True
        '
        'ForestUserNameColumn
        '
        Me.ForestUserNameColumn.HeaderText = "User Name"
        Me.ForestUserNameColumn.Name = "forestUserName"
        Me.ForestUserNameColumn.ReadOnly = True
        '
        'ForestPasswordColumn
        '
        Me.ForestPasswordColumn.HeaderText = "Password"
        Me.ForestPasswordColumn.Name = "forestPassword"
        Me.ForestPasswordColumn.ReadOnly = True
        Me.ForestPasswordColumn.Visible = False
        '
        'ForestConnectionStatusColumn
        '
        Me.ForestConnectionStatusColumn.HeaderText = "Status"
        Me.ForestConnectionStatusColumn.Name = "forestConnectionStatus"
        Me.ForestConnectionStatusColumn.ReadOnly = True
        '
        'frmConfigurationSettings_org
        '
        Me.AcceptButton = Me.OkButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        MyBase.CancelButton = Me.CancelButton
        Me.ClientSize = New System.Drawing.Size(600, 358)
        Me.Controls.Add(Me.FooterSeparatorPanel)
        Me.Controls.Add(Me.MainSplitContainer)
        Me.Controls.Add(Me.HeaderSeparatorPanel)
        Me.Controls.Add(Me.HeaderPanel)
        Me.Controls.Add(Me.ButtonPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmConfigurationSettings"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Configuration Settings"
        Me.ButtonPanel.ResumeLayout(False)
        Me.HeaderPanel.ResumeLayout(False)
        CType(Me.HeaderIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainSplitContainer.Panel1.ResumeLayout(False)
        Me.MainSplitContainer.Panel2.ResumeLayout(False)
        Me.MainSplitContainer.ResumeLayout(False)
        Me.ForestPanel.ResumeLayout(False)
        Me.ForestPanel.PerformLayout()
        CType(Me.ForestGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ForestToolStrip.ResumeLayout(False)
        Me.ForestToolStrip.PerformLayout()
        Me.EnumerationPanel.ResumeLayout(False)
        Me.EnumerationPanel.PerformLayout()
        Me.ConnectionManagerPanel.ResumeLayout(False)
        Me.ConnectionManagerPanel.PerformLayout()
        CType(Me.ConnectionsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ConnectionsToolStrip.ResumeLayout(False)
        Me.ConnectionsToolStrip.PerformLayout()
        Me.SqlPanel.ResumeLayout(False)
        Me.DatabaseGroupBox.ResumeLayout(False)
        Me.DatabaseGroupBox.PerformLayout()
        CType(Me.AuthModeIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DatabaseTypePanel.ResumeLayout(False)
        Me.DatabaseTypePanel.PerformLayout()
        Me.ProfileManagerPanel.ResumeLayout(False)
        Me.ProfileToolStrip.ResumeLayout(False)
        Me.ProfileToolStrip.PerformLayout()
        Me.EmptyPanel.ResumeLayout(False)
        Me.EmailSettingsPanel.ResumeLayout(False)
        Me.EmailSettingsPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ButtonPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents HeaderIcon As System.Windows.Forms.PictureBox
    Friend WithEvents TreeImages As System.Windows.Forms.ImageList
    Friend WithEvents HeaderSeparatorPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents HeaderDescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents HeaderLabel As System.Windows.Forms.Label
    Friend WithEvents MessageToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents HeaderPanel As System.Windows.Forms.Panel
    Friend WithEvents MainSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents ProfileManagerPanel As System.Windows.Forms.Panel
    Public WithEvents ProfileToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents AddProfileButton As System.Windows.Forms.ToolStripButton
    Public WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents RemoveProfile As System.Windows.Forms.ToolStripButton
    Public WithEvents lstProfiles As System.Windows.Forms.ListView
    Public WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Public WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents EmailSettingsPanel As System.Windows.Forms.Panel
    Friend WithEvents SampleEmailLabel As System.Windows.Forms.Label
    Friend WithEvents FromAddressTextBox As System.Windows.Forms.TextBox
    Friend WithEvents FromAddressLabel As System.Windows.Forms.Label
    Friend WithEvents SmtpServerTextBox As System.Windows.Forms.TextBox
    Friend WithEvents EmailDescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents SmtpServerLabel As System.Windows.Forms.Label
    Friend WithEvents SmtpServerDescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents EmptyPanel As System.Windows.Forms.Panel
    Friend WithEvents FooterSeparatorPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents EnumerationPanel As System.Windows.Forms.Panel
    Friend WithEvents ActiveDirectoryDescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents BrowserServiceDescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents BrowserServiceRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents ActiveDirectoryRadioButton As System.Windows.Forms.RadioButton
    Public WithEvents trvSettings As System.Windows.Forms.TreeView
    Friend WithEvents ConnectionManagerPanel As System.Windows.Forms.Panel
    Friend WithEvents ConnectionsToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents ConnectionsSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ConnectionsSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ConnectionsSeparator3 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents newconnection As System.Windows.Forms.ToolStripButton
    Public WithEvents editconnection As System.Windows.Forms.ToolStripButton
    Public WithEvents deleteconnection As System.Windows.Forms.ToolStripButton
    Friend WithEvents ConnectionsGrid As System.Windows.Forms.DataGridView
    Friend WithEvents ConnectButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ConnectSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents RefreshConnectionsButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents EmptyDetailsLabel As System.Windows.Forms.Label
    Friend WithEvents ForestToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents SqlPanel As System.Windows.Forms.Panel
    Friend WithEvents DatabaseGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents DatabaseTypePanel As System.Windows.Forms.Panel
    Friend WithEvents AccessDatabaseRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents SqlDatabaseRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents SqlPasswordTextBox As System.Windows.Forms.TextBox
    Friend WithEvents SqlUserNameComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents PasswordLabel As System.Windows.Forms.Label
    Friend WithEvents UserNameLabel As System.Windows.Forms.Label
    Friend WithEvents SqlAuthRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents WindowsAuthRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents AuthModeLabel As System.Windows.Forms.Label
    Friend WithEvents AuthModeIcon As System.Windows.Forms.PictureBox
    Friend WithEvents AuthenticationGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents SqlServerNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents SqlServerExampleLabel As System.Windows.Forms.Label
    Friend WithEvents SqlServerLabel As System.Windows.Forms.Label
    Friend WithEvents ForestPanel As System.Windows.Forms.Panel
    Friend WithEvents ForestGrid As System.Windows.Forms.DataGridView
    Friend WithEvents ForestToolStrip As System.Windows.Forms.ToolStrip
    Public WithEvents newforest As System.Windows.Forms.ToolStripButton
    Friend WithEvents ForestSeparator1 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents editForest As System.Windows.Forms.ToolStripButton
    Friend WithEvents ForestSeparator2 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents DeleteForest As System.Windows.Forms.ToolStripButton
    Friend WithEvents ForestSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents RefreshForestButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ForestSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ConnectForestButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents DomainNameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DcNameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents UserNameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents PasswordColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ConnectionStatusColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ForestDcNameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ForestUserNameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ForestPasswordColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ForestConnectionStatusColumn As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
End Namespace
