Namespace NTFSAUDITOR
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConfigurationSettings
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmConfigurationSettings))
        Dim TreeNode1 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Database Settings")
        Dim TreeNode2 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Computer Enumeration")
        Dim TreeNode3 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Domain Credentials")
        Dim TreeNode4 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("E-mail Settings", 0, 0)
        Dim TreeNode5 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("User Connection Profiles", 3, 3)
        Dim TreeNode6 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Settings", 7, 7, New System.Windows.Forms.TreeNode() {TreeNode1, TreeNode2, TreeNode3, TreeNode4, TreeNode5})
        Me.ButtonLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.CancelCommandButton = New System.Windows.Forms.Button()
        Me.HeaderPanel = New System.Windows.Forms.Panel()
        Me.HeaderDescriptionLabel = New System.Windows.Forms.Label()
        Me.HeaderLabel = New System.Windows.Forms.Label()
        Me.HeaderIcon = New System.Windows.Forms.PictureBox()
        Me.ConfigImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.HeaderLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.BalloonToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.MainSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.trvSettings = New System.Windows.Forms.TreeView()
        Me.EnumerationPanel = New System.Windows.Forms.Panel()
        Me.AdDescriptionLabel = New System.Windows.Forms.Label()
        Me.NetBrowserDescriptionLabel = New System.Windows.Forms.Label()
        Me.NetBrowserRadio = New System.Windows.Forms.RadioButton()
        Me.AdRadio = New System.Windows.Forms.RadioButton()
        Me.ConnectionsPanel = New System.Windows.Forms.Panel()
        Me.ConnectionsGrid = New System.Windows.Forms.DataGridView()
        Me.DomainNameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ForestNameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.UserNameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PasswordColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ConnectionStatusColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ConnectionsToolStrip = New System.Windows.Forms.ToolStrip()
        Me.newconnection = New System.Windows.Forms.ToolStripButton()
        Me.AddEditSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.editconnection = New System.Windows.Forms.ToolStripButton()
        Me.EditDeleteSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.deleteconnection = New System.Windows.Forms.ToolStripButton()
        Me.DeleteConnectSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.ConnectButton = New System.Windows.Forms.ToolStripButton()
        Me.ConnectRefreshSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.AddDomainsButton = New System.Windows.Forms.ToolStripButton()
        Me.AddDomainsSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.RefreshConnectionsButton = New System.Windows.Forms.ToolStripButton()
        Me.SqlPanel = New System.Windows.Forms.Panel()
        Me.DatabaseGroup = New System.Windows.Forms.GroupBox()
        Me.SqlPasswordTextBox = New System.Windows.Forms.TextBox()
        Me.SqlUserComboBox = New System.Windows.Forms.ComboBox()
        Me.PasswordLabel = New System.Windows.Forms.Label()
        Me.UserNameLabel = New System.Windows.Forms.Label()
        Me.SqlAuthRadio = New System.Windows.Forms.RadioButton()
        Me.WindowsAuthRadio = New System.Windows.Forms.RadioButton()
        Me.AuthModeLabel = New System.Windows.Forms.Label()
        Me.AuthPictureBox = New System.Windows.Forms.PictureBox()
        Me.ServerGroup = New System.Windows.Forms.GroupBox()
        Me.SqlServerNameTextBox = New System.Windows.Forms.TextBox()
        Me.SqlServerExampleLabel = New System.Windows.Forms.Label()
        Me.SqlServerLabel = New System.Windows.Forms.Label()
        Me.DatabaseTypePanel = New System.Windows.Forms.Panel()
        Me.MdbRadio = New System.Windows.Forms.RadioButton()
        Me.SqlRadio = New System.Windows.Forms.RadioButton()
        Me.ForestPanel = New System.Windows.Forms.Panel()
        Me.ForestGrid = New System.Windows.Forms.DataGridView()
        Me.DcNameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ForestUserNameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ForestPasswordColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ForestStatusColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ForestToolStrip = New System.Windows.Forms.ToolStrip()
        Me.newforest = New System.Windows.Forms.ToolStripButton()
        Me.NewForestSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.editForest = New System.Windows.Forms.ToolStripButton()
        Me.EditDeleteForestSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.DeleteForest = New System.Windows.Forms.ToolStripButton()
        Me.DeleteRefreshForestSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.RefreshForestButton = New System.Windows.Forms.ToolStripButton()
        Me.RefreshConnectForestSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.ConnectForestButton = New System.Windows.Forms.ToolStripButton()
        Me.ProfileManagerPanel = New System.Windows.Forms.Panel()
        Me.ProfileToolStrip = New System.Windows.Forms.ToolStrip()
        Me.AddProfileButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.RemoveProfile = New System.Windows.Forms.ToolStripButton()
        Me.lstProfiles = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader()
        Me.EmptyPanel = New System.Windows.Forms.Panel()
        Me.EmptyDetailsLabel = New System.Windows.Forms.Label()
        Me.EmailSettingsPanel = New System.Windows.Forms.Panel()
        Me.SampleEmailLabel = New System.Windows.Forms.Label()
        Me.FromAddressTextBox = New System.Windows.Forms.TextBox()
        Me.FromAddressLabel = New System.Windows.Forms.Label()
        Me.SmtpServerTextBox = New System.Windows.Forms.TextBox()
        Me.EmailDescriptionLabel = New System.Windows.Forms.Label()
        Me.SmtpServerLabel = New System.Windows.Forms.Label()
        Me.ServerDescriptionLabel = New System.Windows.Forms.Label()
        Me.FooterLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.FieldToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.ContextHelpProvider = New System.Windows.Forms.HelpProvider()
        Me.ButtonLayoutPanel.SuspendLayout()
        Me.HeaderPanel.SuspendLayout()
        CType(Me.HeaderIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainSplitContainer.Panel1.SuspendLayout()
        Me.MainSplitContainer.Panel2.SuspendLayout()
        Me.MainSplitContainer.SuspendLayout()
        Me.EnumerationPanel.SuspendLayout()
        Me.ConnectionsPanel.SuspendLayout()
        CType(Me.ConnectionsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ConnectionsToolStrip.SuspendLayout()
        Me.SqlPanel.SuspendLayout()
        Me.DatabaseGroup.SuspendLayout()
        CType(Me.AuthPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DatabaseTypePanel.SuspendLayout()
        Me.ForestPanel.SuspendLayout()
        CType(Me.ForestGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ForestToolStrip.SuspendLayout()
        Me.ProfileManagerPanel.SuspendLayout()
        Me.ProfileToolStrip.SuspendLayout()
        Me.EmptyPanel.SuspendLayout()
        Me.EmailSettingsPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'ButtonLayoutPanel
        '
        Me.ButtonLayoutPanel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonLayoutPanel.ColumnCount = 2
        Me.ButtonLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonLayoutPanel.Controls.Add(Me.OkButton, 0, 0)
        Me.ButtonLayoutPanel.Controls.Add(Me.CancelCommandButton, 1, 0)
        Me.ButtonLayoutPanel.Location = New System.Drawing.Point(477, 404)
        Me.ButtonLayoutPanel.Name = "TableLayoutPanel1"
        Me.ButtonLayoutPanel.RowCount = 1
        Me.ButtonLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonLayoutPanel.Size = New System.Drawing.Size(146, 32)
        Me.ButtonLayoutPanel.TabIndex = 0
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
        'CancelCommandButton
        '
        Me.CancelCommandButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.CancelCommandButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelCommandButton.Location = New System.Drawing.Point(76, 4)
        Me.CancelCommandButton.Name = "Cancel_Button"
        Me.CancelCommandButton.Size = New System.Drawing.Size(67, 23)
        Me.CancelCommandButton.TabIndex = 4
        Me.CancelCommandButton.Text = "&Cancel"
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
        Me.HeaderPanel.Size = New System.Drawing.Size(623, 87)
        Me.HeaderPanel.TabIndex = 2
        '
        'HeaderDescriptionLabel
        '
        Me.HeaderDescriptionLabel.BackColor = System.Drawing.Color.Transparent
        Me.HeaderDescriptionLabel.Location = New System.Drawing.Point(42, 18)
        Me.HeaderDescriptionLabel.Name = "lblheaderdescription"
        Me.HeaderDescriptionLabel.Size = New System.Drawing.Size(581, 66)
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
        Me.HeaderLabel.Size = New System.Drawing.Size(584, 18)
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
        Me.HeaderIcon.Size = New System.Drawing.Size(39, 87)
        Me.HeaderIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.HeaderIcon.TabIndex = 0
        Me.HeaderIcon.TabStop = False
        '
        'ConfigImageList
        '
        Me.ConfigImageList.ImageStream = CType(resources.GetObject("ImgConfigsettings.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ConfigImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.ConfigImageList.Images.SetKeyName(0, "email")
        Me.ConfigImageList.Images.SetKeyName(1, "root2")
        Me.ConfigImageList.Images.SetKeyName(2, "user")
        Me.ConfigImageList.Images.SetKeyName(3, "msrating_106.png")
        Me.ConfigImageList.Images.SetKeyName(4, "enumeration")
        Me.ConfigImageList.Images.SetKeyName(5, "connection")
        Me.ConfigImageList.Images.SetKeyName(6, "root1")
        Me.ConfigImageList.Images.SetKeyName(7, "root")
        Me.ConfigImageList.Images.SetKeyName(8, "sqlnode")
        Me.ConfigImageList.Images.SetKeyName(9, "domainnode1")
        Me.ConfigImageList.Images.SetKeyName(10, "domainnode")
        '
        'HeaderLayoutPanel
        '
        Me.HeaderLayoutPanel.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.HeaderLayoutPanel.ColumnCount = 1
        Me.HeaderLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.HeaderLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.HeaderLayoutPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderLayoutPanel.Location = New System.Drawing.Point(0, 87)
        Me.HeaderLayoutPanel.Name = "TableLayoutPanel2"
        Me.HeaderLayoutPanel.RowCount = 1
        Me.HeaderLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.HeaderLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.HeaderLayoutPanel.Size = New System.Drawing.Size(623, 3)
        Me.HeaderLayoutPanel.TabIndex = 6
        '
        'BalloonToolTip
        '
        Me.BalloonToolTip.AutomaticDelay = 100
        Me.BalloonToolTip.BackColor = System.Drawing.Color.AliceBlue
        Me.BalloonToolTip.IsBalloon = True
        Me.BalloonToolTip.StripAmpersands = True
        Me.BalloonToolTip.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.BalloonToolTip.ToolTipTitle = "NTFS Security Auditor Settings"
        '
        'MainSplitContainer
        '
        Me.MainSplitContainer.Dock = System.Windows.Forms.DockStyle.Top
        Me.MainSplitContainer.Location = New System.Drawing.Point(0, 90)
        Me.MainSplitContainer.Name = "SplitContainer1"
        '
        'MainSplitContainer.Panel1
        '
        Me.MainSplitContainer.Panel1.Controls.Add(Me.trvSettings)
        '
        'MainSplitContainer.Panel2
        '
        Me.MainSplitContainer.Panel2.Controls.Add(Me.ConnectionsPanel)
        Me.MainSplitContainer.Panel2.Controls.Add(Me.EnumerationPanel)
        Me.MainSplitContainer.Panel2.Controls.Add(Me.SqlPanel)
        Me.MainSplitContainer.Panel2.Controls.Add(Me.ForestPanel)
        Me.MainSplitContainer.Panel2.Controls.Add(Me.ProfileManagerPanel)
        Me.MainSplitContainer.Panel2.Controls.Add(Me.EmptyPanel)
        Me.MainSplitContainer.Panel2.Controls.Add(Me.EmailSettingsPanel)
        Me.MainSplitContainer.Size = New System.Drawing.Size(623, 310)
        Me.MainSplitContainer.SplitterDistance = 172
        Me.MainSplitContainer.TabIndex = 9
        Me.MainSplitContainer.TabStop = False
        '
        'trvSettings
        '
        Me.trvSettings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.trvSettings.HideSelection = False
        Me.trvSettings.ImageIndex = 4
        Me.trvSettings.ImageList = Me.ConfigImageList
        Me.trvSettings.Indent = 19
        Me.trvSettings.ItemHeight = 20
        Me.trvSettings.Location = New System.Drawing.Point(0, 0)
        Me.trvSettings.Name = "trvSettings"
        TreeNode1.ImageKey = "sqlnode"
        TreeNode1.Name = "sqlnode"
        TreeNode1.SelectedImageKey = "sqlnode"
        TreeNode1.Tag = "sqlnode"
        TreeNode1.Text = "Database Settings"
        TreeNode2.ImageKey = "enumeration"
        TreeNode2.Name = "enumeration"
        TreeNode2.SelectedImageKey = "enumeration"
        TreeNode2.Tag = "enumeration"
        TreeNode2.Text = "Computer Enumeration"
        TreeNode3.Name = "connection"
        TreeNode3.Tag = "connection"
        TreeNode3.Text = "Domain Credentials"
        TreeNode4.ImageIndex = 0
        TreeNode4.Name = "emailnode"
        TreeNode4.SelectedImageIndex = 0
        TreeNode4.Tag = "emailnode"
        TreeNode4.Text = "E-mail Settings"
        TreeNode5.ImageIndex = 3
        TreeNode5.Name = "profilemanager"
        TreeNode5.SelectedImageIndex = 3
        TreeNode5.Tag = "profilemanager"
        TreeNode5.Text = "User Connection Profiles"
        TreeNode6.ImageIndex = 7
        TreeNode6.Name = "ntfsauditnode"
        TreeNode6.SelectedImageIndex = 7
        TreeNode6.Tag = "ntfsauditnode"
        TreeNode6.Text = "Settings"
        Me.trvSettings.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode6})
        Me.trvSettings.SelectedImageIndex = 4
        Me.trvSettings.Size = New System.Drawing.Size(172, 310)
        Me.trvSettings.TabIndex = 0
        '
        'EnumerationPanel
        '
        Me.EnumerationPanel.Controls.Add(Me.AdDescriptionLabel)
        Me.EnumerationPanel.Controls.Add(Me.NetBrowserDescriptionLabel)
        Me.EnumerationPanel.Controls.Add(Me.NetBrowserRadio)
        Me.EnumerationPanel.Controls.Add(Me.AdRadio)
        Me.EnumerationPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EnumerationPanel.Location = New System.Drawing.Point(0, 0)
        Me.EnumerationPanel.Name = "pnlEnumeration"
        Me.EnumerationPanel.Size = New System.Drawing.Size(447, 310)
        Me.EnumerationPanel.TabIndex = 2
        '
        'AdDescriptionLabel
        '
        Me.AdDescriptionLabel.Location = New System.Drawing.Point(39, 137)
        Me.AdDescriptionLabel.Name = "lblADDesc"
        Me.AdDescriptionLabel.Size = New System.Drawing.Size(405, 51)
        Me.AdDescriptionLabel.TabIndex = 3
        Me.AdDescriptionLabel.Text = "Queries your Directory Server to enumerate its computers. This option requires Do" & _
            "main Administrator privilege to connect to your domain controller. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'NetBrowserDescriptionLabel
        '
        Me.NetBrowserDescriptionLabel.Location = New System.Drawing.Point(39, 36)
        Me.NetBrowserDescriptionLabel.Name = "lblNetBrowserDesc"
        Me.NetBrowserDescriptionLabel.Size = New System.Drawing.Size(396, 47)
        Me.NetBrowserDescriptionLabel.TabIndex = 2
        Me.NetBrowserDescriptionLabel.Text = resources.GetString("lblNetBrowserDesc.Text")
        '
        'NetBrowserRadio
        '
        Me.NetBrowserRadio.AutoSize = True
        Me.NetBrowserRadio.Location = New System.Drawing.Point(19, 11)
        Me.NetBrowserRadio.Name = "optNetBrowser"
        Me.NetBrowserRadio.Size = New System.Drawing.Size(172, 17)
        Me.NetBrowserRadio.TabIndex = 1
        Me.NetBrowserRadio.Text = "Use Computer Browser Service"
        Me.NetBrowserRadio.UseVisualStyleBackColor = True
        '
        'AdRadio
        '
        Me.AdRadio.AutoSize = True
        Me.AdRadio.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AdRadio.Location = New System.Drawing.Point(19, 111)
        Me.AdRadio.Name = "optAD"
        Me.AdRadio.Size = New System.Drawing.Size(166, 17)
        Me.AdRadio.TabIndex = 0
        Me.AdRadio.Text = "Use Active Directory Services"
        Me.AdRadio.UseVisualStyleBackColor = True
        '
        'ConnectionsPanel
        '
        Me.ConnectionsPanel.Controls.Add(Me.ConnectionsGrid)
        Me.ConnectionsPanel.Controls.Add(Me.ConnectionsToolStrip)
        Me.ConnectionsPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ConnectionsPanel.Location = New System.Drawing.Point(0, 0)
        Me.ConnectionsPanel.Name = "pnlConMGR"
        Me.ConnectionsPanel.Size = New System.Drawing.Size(447, 310)
        Me.ConnectionsPanel.TabIndex = 2
        '
        'ConnectionsGrid
        '
        Me.ConnectionsGrid.AllowUserToAddRows = False
        Me.ConnectionsGrid.AllowUserToDeleteRows = False
        Me.ConnectionsGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.ConnectionsGrid.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
        Me.ConnectionsGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ConnectionsGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DomainNameColumn, Me.ForestNameColumn, Me.UserNameColumn, Me.PasswordColumn, Me.ConnectionStatusColumn})
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ConnectionsGrid.DefaultCellStyle = DataGridViewCellStyle1
        Me.ConnectionsGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ConnectionsGrid.Location = New System.Drawing.Point(0, 25)
        Me.ConnectionsGrid.MultiSelect = False
        Me.ConnectionsGrid.Name = "dgConnections"
        Me.ConnectionsGrid.ReadOnly = True
        Me.ConnectionsGrid.RowHeadersVisible = False
        Me.ConnectionsGrid.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders
        Me.ConnectionsGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ConnectionsGrid.Size = New System.Drawing.Size(447, 285)
        Me.ConnectionsGrid.TabIndex = 121
        Me.ConnectionsGrid.TabStop = False
        '
        'DomainNameColumn
        '
        Me.DomainNameColumn.HeaderText = "Domain Name"
        Me.DomainNameColumn.Name = "DomainName"
        Me.DomainNameColumn.ReadOnly = True
        '
        'ForestNameColumn
        '
        Me.ForestNameColumn.HeaderText = "Forest Name"
        Me.ForestNameColumn.Name = "ForestName"
        Me.ForestNameColumn.ReadOnly = True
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
        'ConnectionsToolStrip
        '
        Me.ConnectionsToolStrip.AutoSize = False
        Me.ConnectionsToolStrip.CanOverflow = False
        Me.ConnectionsToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ConnectionsToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.newconnection, Me.AddEditSeparator, Me.editconnection, Me.EditDeleteSeparator, Me.deleteconnection, Me.DeleteConnectSeparator, Me.ConnectButton, Me.ConnectRefreshSeparator, Me.AddDomainsButton, Me.AddDomainsSeparator, Me.RefreshConnectionsButton})
        Me.ConnectionsToolStrip.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.ConnectionsToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ConnectionsToolStrip.Name = "ConMgrOptions"
        Me.ConnectionsToolStrip.Size = New System.Drawing.Size(447, 25)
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
        'AddEditSeparator
        '
        Me.AddEditSeparator.Name = "ToolStripSeparator2"
        Me.AddEditSeparator.Size = New System.Drawing.Size(6, 25)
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
        'EditDeleteSeparator
        '
        Me.EditDeleteSeparator.Name = "ToolStripSeparator3"
        Me.EditDeleteSeparator.Size = New System.Drawing.Size(6, 25)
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
        'DeleteConnectSeparator
        '
        Me.DeleteConnectSeparator.Name = "ToolStripSeparator4"
        Me.DeleteConnectSeparator.Size = New System.Drawing.Size(6, 25)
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
        'ConnectRefreshSeparator
        '
        Me.ConnectRefreshSeparator.Name = "ToolStripSeparator5"
        Me.ConnectRefreshSeparator.Size = New System.Drawing.Size(6, 25)
        '
        'AddDomainsButton
        '
        Me.AddDomainsButton.Image = CType(resources.GetObject("tsbAddForest.Image"), System.Drawing.Image)
        Me.AddDomainsButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.AddDomainsButton.Name = "tsbAddForest"
        Me.AddDomainsButton.Size = New System.Drawing.Size(157, 22)
        Me.AddDomainsButton.Text = "Add domains from forest..."
        '
        'AddDomainsSeparator
        '
        Me.AddDomainsSeparator.Name = "ToolStripSeparator10"
        Me.AddDomainsSeparator.Size = New System.Drawing.Size(6, 25)
        Me.AddDomainsSeparator.Visible = False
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
        'SqlPanel
        '
        Me.SqlPanel.Controls.Add(Me.DatabaseGroup)
        Me.SqlPanel.Controls.Add(Me.DatabaseTypePanel)
        Me.SqlPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SqlPanel.Location = New System.Drawing.Point(0, 0)
        Me.SqlPanel.Name = "pnlSQL"
        Me.SqlPanel.Size = New System.Drawing.Size(447, 310)
        Me.SqlPanel.TabIndex = 23
        '
        'DatabaseGroup
        '
        Me.DatabaseGroup.Controls.Add(Me.SqlPasswordTextBox)
        Me.DatabaseGroup.Controls.Add(Me.SqlUserComboBox)
        Me.DatabaseGroup.Controls.Add(Me.PasswordLabel)
        Me.DatabaseGroup.Controls.Add(Me.UserNameLabel)
        Me.DatabaseGroup.Controls.Add(Me.SqlAuthRadio)
        Me.DatabaseGroup.Controls.Add(Me.WindowsAuthRadio)
        Me.DatabaseGroup.Controls.Add(Me.AuthModeLabel)
        Me.DatabaseGroup.Controls.Add(Me.AuthPictureBox)
        Me.DatabaseGroup.Controls.Add(Me.ServerGroup)
        Me.DatabaseGroup.Controls.Add(Me.SqlServerNameTextBox)
        Me.DatabaseGroup.Controls.Add(Me.SqlServerExampleLabel)
        Me.DatabaseGroup.Controls.Add(Me.SqlServerLabel)
        Me.DatabaseGroup.Location = New System.Drawing.Point(40, 63)
        Me.DatabaseGroup.Name = "GroupBox1"
        Me.DatabaseGroup.Size = New System.Drawing.Size(386, 207)
        Me.DatabaseGroup.TabIndex = 49
        Me.DatabaseGroup.TabStop = False
        '
        'SqlPasswordTextBox
        '
        Me.SqlPasswordTextBox.Location = New System.Drawing.Point(184, 168)
        Me.SqlPasswordTextBox.Name = "txtSQLPassword"
        Me.SqlPasswordTextBox.Size = New System.Drawing.Size(194, 20)
        Me.SqlPasswordTextBox.TabIndex = 59
        Me.SqlPasswordTextBox.UseSystemPasswordChar = True
        '
        'SqlUserComboBox
        '
        Me.SqlUserComboBox.FormattingEnabled = True
        Me.SqlUserComboBox.Location = New System.Drawing.Point(184, 139)
        Me.SqlUserComboBox.Name = "cboSQLUserName"
        Me.SqlUserComboBox.Size = New System.Drawing.Size(194, 21)
        Me.SqlUserComboBox.TabIndex = 58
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
        'SqlAuthRadio
        '
        Me.SqlAuthRadio.AutoSize = True
        Me.SqlAuthRadio.Location = New System.Drawing.Point(77, 115)
        Me.SqlAuthRadio.Name = "optSqlAuth"
        Me.SqlAuthRadio.Size = New System.Drawing.Size(151, 17)
        Me.SqlAuthRadio.TabIndex = 55
        Me.SqlAuthRadio.Text = "SQL Server Authentication"
        Me.SqlAuthRadio.UseVisualStyleBackColor = True
        '
        'WindowsAuthRadio
        '
        Me.WindowsAuthRadio.AutoSize = True
        Me.WindowsAuthRadio.Location = New System.Drawing.Point(77, 91)
        Me.WindowsAuthRadio.Name = "optWinAuth"
        Me.WindowsAuthRadio.Size = New System.Drawing.Size(263, 17)
        Me.WindowsAuthRadio.TabIndex = 54
        Me.WindowsAuthRadio.Text = "Windows Authentication (Currently logged on user)"
        Me.WindowsAuthRadio.UseVisualStyleBackColor = True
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
        'AuthPictureBox
        '
        Me.AuthPictureBox.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.AuthPictureBox.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.AuthPictureBox.Location = New System.Drawing.Point(38, 68)
        Me.AuthPictureBox.Name = "PictureBox2"
        Me.AuthPictureBox.Size = New System.Drawing.Size(16, 21)
        Me.AuthPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.AuthPictureBox.TabIndex = 52
        Me.AuthPictureBox.TabStop = False
        '
        'ServerGroup
        '
        Me.ServerGroup.Location = New System.Drawing.Point(32, 60)
        Me.ServerGroup.Name = "GroupBox2"
        Me.ServerGroup.Size = New System.Drawing.Size(377, 2)
        Me.ServerGroup.TabIndex = 51
        Me.ServerGroup.TabStop = False
        Me.ServerGroup.Text = "GroupBox2"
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
        Me.DatabaseTypePanel.Controls.Add(Me.MdbRadio)
        Me.DatabaseTypePanel.Controls.Add(Me.SqlRadio)
        Me.DatabaseTypePanel.Location = New System.Drawing.Point(5, 5)
        Me.DatabaseTypePanel.Name = "Panel2"
        Me.DatabaseTypePanel.Size = New System.Drawing.Size(417, 55)
        Me.DatabaseTypePanel.TabIndex = 48
        '
        'MdbRadio
        '
        Me.MdbRadio.AutoSize = True
        Me.MdbRadio.Location = New System.Drawing.Point(7, 10)
        Me.MdbRadio.Name = "optMDBDatabase"
        Me.MdbRadio.Size = New System.Drawing.Size(104, 17)
        Me.MdbRadio.TabIndex = 13
        Me.MdbRadio.Text = "Use MS Access "
        Me.MdbRadio.UseVisualStyleBackColor = True
        '
        'SqlRadio
        '
        Me.SqlRadio.AutoSize = True
        Me.SqlRadio.Location = New System.Drawing.Point(7, 34)
        Me.SqlRadio.Name = "optSQLDatabase"
        Me.SqlRadio.Size = New System.Drawing.Size(102, 17)
        Me.SqlRadio.TabIndex = 14
        Me.SqlRadio.Text = "Use SQL Server"
        Me.SqlRadio.UseVisualStyleBackColor = True
        '
        'ForestPanel
        '
        Me.ForestPanel.Controls.Add(Me.ForestGrid)
        Me.ForestPanel.Controls.Add(Me.ForestToolStrip)
        Me.ForestPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ForestPanel.Location = New System.Drawing.Point(0, 0)
        Me.ForestPanel.Name = "pnlForestSettings"
        Me.ForestPanel.Size = New System.Drawing.Size(447, 310)
        Me.ForestPanel.TabIndex = 24
        '
        'ForestGrid
        '
        Me.ForestGrid.AllowUserToAddRows = False
        Me.ForestGrid.AllowUserToDeleteRows = False
        Me.ForestGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.ForestGrid.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
        Me.ForestGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ForestGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DcNameColumn, Me.ForestUserNameColumn, Me.ForestPasswordColumn, Me.ForestStatusColumn})
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ForestGrid.DefaultCellStyle = DataGridViewCellStyle2
        Me.ForestGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ForestGrid.Location = New System.Drawing.Point(0, 25)
        Me.ForestGrid.MultiSelect = False
        Me.ForestGrid.Name = "dgForest"
        Me.ForestGrid.ReadOnly = True
        Me.ForestGrid.RowHeadersVisible = False
        Me.ForestGrid.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders
        Me.ForestGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ForestGrid.Size = New System.Drawing.Size(447, 285)
        Me.ForestGrid.TabIndex = 121
        Me.ForestGrid.TabStop = False
        '
        'DcNameColumn
        '
        Me.DcNameColumn.HeaderText = "DC Name"
        Me.DcNameColumn.Name = "forestDCName"
        Me.DcNameColumn.ReadOnly = True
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
        'ForestStatusColumn
        '
        Me.ForestStatusColumn.HeaderText = "Status"
        Me.ForestStatusColumn.Name = "forestConnectionStatus"
        Me.ForestStatusColumn.ReadOnly = True
        '
        'ForestToolStrip
        '
        Me.ForestToolStrip.CanOverflow = False
        Me.ForestToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ForestToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.newforest, Me.NewForestSeparator, Me.editForest, Me.EditDeleteForestSeparator, Me.DeleteForest, Me.DeleteRefreshForestSeparator, Me.RefreshForestButton, Me.RefreshConnectForestSeparator, Me.ConnectForestButton})
        Me.ForestToolStrip.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.ForestToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ForestToolStrip.Name = "forestMGROptions"
        Me.ForestToolStrip.Size = New System.Drawing.Size(447, 25)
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
        'NewForestSeparator
        '
        Me.NewForestSeparator.Name = "ToolStripSeparator6"
        Me.NewForestSeparator.Size = New System.Drawing.Size(6, 25)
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
        'EditDeleteForestSeparator
        '
        Me.EditDeleteForestSeparator.Name = "ToolStripSeparator7"
        Me.EditDeleteForestSeparator.Size = New System.Drawing.Size(6, 25)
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
        'DeleteRefreshForestSeparator
        '
        Me.DeleteRefreshForestSeparator.Name = "ToolStripSeparator8"
        Me.DeleteRefreshForestSeparator.Size = New System.Drawing.Size(6, 25)
        Me.DeleteRefreshForestSeparator.Visible = False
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
        'RefreshConnectForestSeparator
        '
        Me.RefreshConnectForestSeparator.Name = "ToolStripSeparator9"
        Me.RefreshConnectForestSeparator.Size = New System.Drawing.Size(6, 25)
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
        'ProfileManagerPanel
        '
        Me.ProfileManagerPanel.Controls.Add(Me.ProfileToolStrip)
        Me.ProfileManagerPanel.Controls.Add(Me.lstProfiles)
        Me.ProfileManagerPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ProfileManagerPanel.Location = New System.Drawing.Point(0, 0)
        Me.ProfileManagerPanel.Name = "pnlProfileManager"
        Me.ProfileManagerPanel.Size = New System.Drawing.Size(447, 310)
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
        Me.lstProfiles.Size = New System.Drawing.Size(440, 276)
        Me.lstProfiles.SmallImageList = Me.ConfigImageList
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
        Me.EmptyPanel.Size = New System.Drawing.Size(447, 310)
        Me.EmptyPanel.TabIndex = 0
        '
        'EmptyDetailsLabel
        '
        Me.EmptyDetailsLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.EmptyDetailsLabel.Location = New System.Drawing.Point(28, 81)
        Me.EmptyDetailsLabel.Name = "lblemptydetails"
        Me.EmptyDetailsLabel.Size = New System.Drawing.Size(402, 40)
        Me.EmptyDetailsLabel.TabIndex = 0
        Me.EmptyDetailsLabel.Text = "This option is applicable for Domain\Server enumeration using Active Directory as " & _
            "the source."
        '
        'EmailSettingsPanel
        '
        Me.EmailSettingsPanel.Controls.Add(Me.SampleEmailLabel)
        Me.EmailSettingsPanel.Controls.Add(Me.FromAddressTextBox)
        Me.EmailSettingsPanel.Controls.Add(Me.FromAddressLabel)
        Me.EmailSettingsPanel.Controls.Add(Me.SmtpServerTextBox)
        Me.EmailSettingsPanel.Controls.Add(Me.EmailDescriptionLabel)
        Me.EmailSettingsPanel.Controls.Add(Me.SmtpServerLabel)
        Me.EmailSettingsPanel.Controls.Add(Me.ServerDescriptionLabel)
        Me.EmailSettingsPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EmailSettingsPanel.Location = New System.Drawing.Point(0, 0)
        Me.EmailSettingsPanel.Name = "pnlEmailSettings"
        Me.EmailSettingsPanel.Size = New System.Drawing.Size(447, 310)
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
        Me.EmailDescriptionLabel.Text = "When you send e-mail, your name will appear in the from of the outgoing message.T" & _
            "ype your name as you would like it to appear."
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
        'ServerDescriptionLabel
        '
        Me.ServerDescriptionLabel.Location = New System.Drawing.Point(16, 21)
        Me.ServerDescriptionLabel.Name = "lblServerDescription"
        Me.ServerDescriptionLabel.Size = New System.Drawing.Size(332, 22)
        Me.ServerDescriptionLabel.TabIndex = 0
        Me.ServerDescriptionLabel.Text = "An SMTP server is the server that is used for your outgoing e-mail."
        '
        'FooterLayoutPanel
        '
        Me.FooterLayoutPanel.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.FooterLayoutPanel.ColumnCount = 1
        Me.FooterLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.FooterLayoutPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.FooterLayoutPanel.Location = New System.Drawing.Point(0, 400)
        Me.FooterLayoutPanel.Name = "TableLayoutPanel3"
        Me.FooterLayoutPanel.RowCount = 1
        Me.FooterLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.FooterLayoutPanel.Size = New System.Drawing.Size(623, 3)
        Me.FooterLayoutPanel.TabIndex = 10
        '
        'frmConfigurationSettings
        '
        Me.AcceptButton = Me.OkButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CancelCommandButton
        Me.ClientSize = New System.Drawing.Size(623, 434)
        Me.Controls.Add(Me.FooterLayoutPanel)
        Me.Controls.Add(Me.MainSplitContainer)
        Me.Controls.Add(Me.HeaderLayoutPanel)
        Me.Controls.Add(Me.HeaderPanel)
        Me.Controls.Add(Me.ButtonLayoutPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmConfigurationSettings"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Configuration Settings"
        Me.ButtonLayoutPanel.ResumeLayout(False)
        Me.HeaderPanel.ResumeLayout(False)
        CType(Me.HeaderIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainSplitContainer.Panel1.ResumeLayout(False)
        Me.MainSplitContainer.Panel2.ResumeLayout(False)
        Me.MainSplitContainer.ResumeLayout(False)
        Me.EnumerationPanel.ResumeLayout(False)
        Me.EnumerationPanel.PerformLayout()
        Me.ConnectionsPanel.ResumeLayout(False)
        CType(Me.ConnectionsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ConnectionsToolStrip.ResumeLayout(False)
        Me.ConnectionsToolStrip.PerformLayout()
        Me.SqlPanel.ResumeLayout(False)
        Me.DatabaseGroup.ResumeLayout(False)
        Me.DatabaseGroup.PerformLayout()
        CType(Me.AuthPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DatabaseTypePanel.ResumeLayout(False)
        Me.DatabaseTypePanel.PerformLayout()
        Me.ForestPanel.ResumeLayout(False)
        Me.ForestPanel.PerformLayout()
        CType(Me.ForestGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ForestToolStrip.ResumeLayout(False)
        Me.ForestToolStrip.PerformLayout()
        Me.ProfileManagerPanel.ResumeLayout(False)
        Me.ProfileToolStrip.ResumeLayout(False)
        Me.ProfileToolStrip.PerformLayout()
        Me.EmptyPanel.ResumeLayout(False)
        Me.EmailSettingsPanel.ResumeLayout(False)
        Me.EmailSettingsPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ButtonLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents CancelCommandButton As System.Windows.Forms.Button
    Friend WithEvents HeaderIcon As System.Windows.Forms.PictureBox
    Friend WithEvents ConfigImageList As System.Windows.Forms.ImageList
    Friend WithEvents HeaderLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents HeaderDescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents HeaderLabel As System.Windows.Forms.Label
    Friend WithEvents BalloonToolTip As System.Windows.Forms.ToolTip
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
    Friend WithEvents ServerDescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents EmptyPanel As System.Windows.Forms.Panel
    Friend WithEvents FooterLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents EnumerationPanel As System.Windows.Forms.Panel
    Friend WithEvents AdDescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents NetBrowserDescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents NetBrowserRadio As System.Windows.Forms.RadioButton
    Friend WithEvents AdRadio As System.Windows.Forms.RadioButton
    Public WithEvents trvSettings As System.Windows.Forms.TreeView
    Friend WithEvents ConnectionsPanel As System.Windows.Forms.Panel
    Friend WithEvents ConnectionsToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents AddEditSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents EditDeleteSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents DeleteConnectSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents newconnection As System.Windows.Forms.ToolStripButton
    Public WithEvents editconnection As System.Windows.Forms.ToolStripButton
    Public WithEvents deleteconnection As System.Windows.Forms.ToolStripButton
    Friend WithEvents ConnectionsGrid As System.Windows.Forms.DataGridView
    Friend WithEvents ConnectButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ConnectRefreshSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents RefreshConnectionsButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents EmptyDetailsLabel As System.Windows.Forms.Label
    Friend WithEvents FieldToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents SqlPanel As System.Windows.Forms.Panel
    Friend WithEvents DatabaseGroup As System.Windows.Forms.GroupBox
    Friend WithEvents DatabaseTypePanel As System.Windows.Forms.Panel
    Friend WithEvents MdbRadio As System.Windows.Forms.RadioButton
    Friend WithEvents SqlRadio As System.Windows.Forms.RadioButton
    Friend WithEvents SqlPasswordTextBox As System.Windows.Forms.TextBox
    Friend WithEvents SqlUserComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents PasswordLabel As System.Windows.Forms.Label
    Friend WithEvents UserNameLabel As System.Windows.Forms.Label
    Friend WithEvents SqlAuthRadio As System.Windows.Forms.RadioButton
    Friend WithEvents WindowsAuthRadio As System.Windows.Forms.RadioButton
    Friend WithEvents AuthModeLabel As System.Windows.Forms.Label
    Friend WithEvents AuthPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents ServerGroup As System.Windows.Forms.GroupBox
    Friend WithEvents SqlServerNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents SqlServerExampleLabel As System.Windows.Forms.Label
    Friend WithEvents SqlServerLabel As System.Windows.Forms.Label
    Friend WithEvents ForestPanel As System.Windows.Forms.Panel
    Friend WithEvents ForestGrid As System.Windows.Forms.DataGridView
    Friend WithEvents ForestToolStrip As System.Windows.Forms.ToolStrip
    Public WithEvents newforest As System.Windows.Forms.ToolStripButton
    Friend WithEvents NewForestSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents editForest As System.Windows.Forms.ToolStripButton
    Friend WithEvents EditDeleteForestSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents DeleteForest As System.Windows.Forms.ToolStripButton
    Friend WithEvents DeleteRefreshForestSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents RefreshForestButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents RefreshConnectForestSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ConnectForestButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents DcNameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ForestUserNameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ForestPasswordColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ForestStatusColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents AddDomainsButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents AddDomainsSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents DomainNameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ForestNameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents UserNameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents PasswordColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ConnectionStatusColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ContextHelpProvider As System.Windows.Forms.HelpProvider
End Class
End Namespace
