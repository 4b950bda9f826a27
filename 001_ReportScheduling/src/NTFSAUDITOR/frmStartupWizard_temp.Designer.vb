Namespace NTFSAUDITOR
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmStartupWizard_temp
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmStartupWizard_temp))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.RootPanel = New System.Windows.Forms.SplitContainer()
        Me.HeaderDivider = New System.Windows.Forms.GroupBox()
        Me.HeaderPanel = New System.Windows.Forms.Panel()
        Me.HeaderDescriptionLabel = New System.Windows.Forms.Label()
        Me.HeaderIcon = New System.Windows.Forms.PictureBox()
        Me.HeaderLabel = New System.Windows.Forms.Label()
        Me.SubPanel = New System.Windows.Forms.SplitContainer()
        Me.SubPanelIcon = New System.Windows.Forms.PictureBox()
        Me.SubPanelBanner = New System.Windows.Forms.PictureBox()
        Me.ViewsPanel = New System.Windows.Forms.SplitContainer()
        Me.EmptyPanel = New System.Windows.Forms.Panel()
        Me.WelcomeTitleLabel = New System.Windows.Forms.Label()
        Me.EmptyDetailsLabel = New System.Windows.Forms.Label()
        Me.SqlPanel = New System.Windows.Forms.Panel()
        Me.SqlSettingsGroup = New System.Windows.Forms.GroupBox()
        Me.SqlPasswordBox = New System.Windows.Forms.TextBox()
        Me.SqlUserNameBox = New System.Windows.Forms.ComboBox()
        Me.PasswordLabel = New System.Windows.Forms.Label()
        Me.UserNameLabel = New System.Windows.Forms.Label()
        Me.SqlAuthOption = New System.Windows.Forms.RadioButton()
        Me.WindowsAuthOption = New System.Windows.Forms.RadioButton()
        Me.AuthModeLabel = New System.Windows.Forms.Label()
        Me.AuthModeIcon = New System.Windows.Forms.PictureBox()
        Me.ServerNameGroup = New System.Windows.Forms.GroupBox()
        Me.SqlServerNameBox = New System.Windows.Forms.TextBox()
        Me.ServerExampleLabel = New System.Windows.Forms.Label()
        Me.SqlServerLabel = New System.Windows.Forms.Label()
        Me.DatabaseChoicePanel = New System.Windows.Forms.Panel()
        Me.MdbDatabaseOption = New System.Windows.Forms.RadioButton()
        Me.SqlDatabaseOption = New System.Windows.Forms.RadioButton()
        Me.pnlEnumeration = New System.Windows.Forms.Panel()
        Me.AdDescriptionLabel = New System.Windows.Forms.Label()
        Me.BrowserDescriptionLabel = New System.Windows.Forms.Label()
        Me.BrowserOption = New System.Windows.Forms.RadioButton()
        Me.AdOption = New System.Windows.Forms.RadioButton()
        Me.ConnectionManagerPanel = New System.Windows.Forms.Panel()
        Me.ConnectionsGrid = New System.Windows.Forms.DataGridView()
        Me.ConnectionOptions = New System.Windows.Forms.ToolStrip()
        Me.newconnection = New System.Windows.Forms.ToolStripButton()
        Me.NewConnectionSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.editconnection = New System.Windows.Forms.ToolStripButton()
        Me.EditConnectionSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.deleteconnection = New System.Windows.Forms.ToolStripButton()
        Me.DeleteConnectionSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.RefreshConnectionsButton = New System.Windows.Forms.ToolStripButton()
        Me.ConnectSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.ConnectButton = New System.Windows.Forms.ToolStripButton()
        Me.ForestPanel = New System.Windows.Forms.Panel()
        Me.ForestGrid = New System.Windows.Forms.DataGridView()
        Me.ForestOptions = New System.Windows.Forms.ToolStrip()
        Me.newforest = New System.Windows.Forms.ToolStripButton()
        Me.NewForestSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.editForest = New System.Windows.Forms.ToolStripButton()
        Me.EditForestSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.DeleteForest = New System.Windows.Forms.ToolStripButton()
        Me.DeleteForestSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.RefreshForestButton = New System.Windows.Forms.ToolStripButton()
        Me.RefreshForestSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.ConnectForestButton = New System.Windows.Forms.ToolStripButton()
        Me.StartupCheckBox = New System.Windows.Forms.CheckBox()
        Me.StartupDivider = New System.Windows.Forms.GroupBox()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.FinishButton = New System.Windows.Forms.Button()
        Me.NextButton = New System.Windows.Forms.Button()
        Me.BackButton = New System.Windows.Forms.Button()
        Me.ToolTipPrimary = New System.Windows.Forms.ToolTip(Me.components)
        Me.ToolTipSecondary = New System.Windows.Forms.ToolTip(Me.components)
        Me.ForestNameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ForestDcNameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ForestUserNameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ForestPasswordColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ForestStatusColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ConnectionForestNameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ConnectionDomainNameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ConnectionDcNameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ConnectionUserNameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ConnectionPasswordColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ConnectionStatusColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.AddDomainsSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.AddForestDomainsButton = New System.Windows.Forms.ToolStripButton()
        Me.RootPanel.Panel1.SuspendLayout()
        Me.RootPanel.Panel2.SuspendLayout()
        Me.RootPanel.SuspendLayout()
        Me.HeaderPanel.SuspendLayout()
        CType(Me.HeaderIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SubPanel.Panel1.SuspendLayout()
        Me.SubPanel.Panel2.SuspendLayout()
        Me.SubPanel.SuspendLayout()
        CType(Me.SubPanelIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SubPanelBanner, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ViewsPanel.Panel1.SuspendLayout()
        Me.ViewsPanel.Panel2.SuspendLayout()
        Me.ViewsPanel.SuspendLayout()
        Me.EmptyPanel.SuspendLayout()
        Me.SqlPanel.SuspendLayout()
        Me.SqlSettingsGroup.SuspendLayout()
        CType(Me.AuthModeIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DatabaseChoicePanel.SuspendLayout()
        Me.pnlEnumeration.SuspendLayout()
        Me.ConnectionManagerPanel.SuspendLayout()
        CType(Me.ConnectionsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ConnectionOptions.SuspendLayout()
        Me.ForestPanel.SuspendLayout()
        CType(Me.ForestGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ForestOptions.SuspendLayout()
        Me.SuspendLayout()
        '
        'RootPanel
        '
        Me.RootPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RootPanel.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.RootPanel.IsSplitterFixed = True
        Me.RootPanel.Location = New System.Drawing.Point(0, 0)
        Me.RootPanel.Name = "RootPanel"
        Me.RootPanel.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'RootPanel.Panel1
        '
        Me.RootPanel.Panel1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.RootPanel.Panel1.Controls.Add(Me.HeaderDivider)
        Me.RootPanel.Panel1.Controls.Add(Me.HeaderPanel)
        '
        'RootPanel.Panel2
        '
        Me.RootPanel.Panel2.Controls.Add(Me.SubPanel)
        Me.RootPanel.Size = New System.Drawing.Size(646, 417)
        Me.RootPanel.SplitterDistance = 73
        Me.RootPanel.TabIndex = 0
        '
        'HeaderDivider
        '
        Me.HeaderDivider.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.HeaderDivider.Location = New System.Drawing.Point(0, 68)
        Me.HeaderDivider.Name = "GroupBox4"
        Me.HeaderDivider.Size = New System.Drawing.Size(646, 5)
        Me.HeaderDivider.TabIndex = 5
        Me.HeaderDivider.TabStop = False
        '
        'HeaderPanel
        '
        Me.HeaderPanel.BackColor = System.Drawing.Color.Transparent
        Me.HeaderPanel.BackgroundImage = CType(resources.GetObject("Panel1.BackgroundImage"), System.Drawing.Image)
        Me.HeaderPanel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.HeaderPanel.Controls.Add(Me.HeaderDescriptionLabel)
        Me.HeaderPanel.Controls.Add(Me.HeaderIcon)
        Me.HeaderPanel.Controls.Add(Me.HeaderLabel)
        Me.HeaderPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HeaderPanel.Location = New System.Drawing.Point(0, 0)
        Me.HeaderPanel.Name = "Panel1"
        Me.HeaderPanel.Size = New System.Drawing.Size(646, 73)
        Me.HeaderPanel.TabIndex = 3
        '
        'HeaderDescriptionLabel
        '
        Me.HeaderDescriptionLabel.BackColor = System.Drawing.Color.Transparent
        Me.HeaderDescriptionLabel.Location = New System.Drawing.Point(3, 24)
        Me.HeaderDescriptionLabel.Name = "lblHeaderDescription"
        Me.HeaderDescriptionLabel.Size = New System.Drawing.Size(590, 41)
        Me.HeaderDescriptionLabel.TabIndex = 2
        Me.HeaderDescriptionLabel.Text = "Label7"
        '
        'HeaderIcon
        '
        Me.HeaderIcon.BackColor = System.Drawing.Color.Transparent
        Me.HeaderIcon.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.HeaderIcon.Dock = System.Windows.Forms.DockStyle.Right
        Me.HeaderIcon.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.HeaderIcon.Location = New System.Drawing.Point(600, 0)
        Me.HeaderIcon.Name = "PictureBox1"
        Me.HeaderIcon.Size = New System.Drawing.Size(46, 73)
        Me.HeaderIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.HeaderIcon.TabIndex = 0
        Me.HeaderIcon.TabStop = False
        '
        'HeaderLabel
        '
        Me.HeaderLabel.BackColor = System.Drawing.Color.Transparent
        Me.HeaderLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HeaderLabel.Location = New System.Drawing.Point(3, 4)
        Me.HeaderLabel.Name = "lblHeader"
        Me.HeaderLabel.Size = New System.Drawing.Size(544, 20)
        Me.HeaderLabel.TabIndex = 1
        Me.HeaderLabel.Text = "Label6"
        '
        'SubPanel
        '
        Me.SubPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SubPanel.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SubPanel.IsSplitterFixed = True
        Me.SubPanel.Location = New System.Drawing.Point(0, 0)
        Me.SubPanel.Name = "SubPanel"
        '
        'SubPanel.Panel1
        '
        Me.SubPanel.Panel1.BackColor = System.Drawing.Color.Transparent
        Me.SubPanel.Panel1.BackgroundImage = CType(resources.GetObject("SubPanel.Panel1.BackgroundImage"), System.Drawing.Image)
        Me.SubPanel.Panel1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.SubPanel.Panel1.Controls.Add(Me.SubPanelIcon)
        Me.SubPanel.Panel1.Controls.Add(Me.SubPanelBanner)
        Me.SubPanel.Panel1MinSize = 10
        '
        'SubPanel.Panel2
        '
        Me.SubPanel.Panel2.Controls.Add(Me.ViewsPanel)
        Me.SubPanel.Size = New System.Drawing.Size(646, 340)
        Me.SubPanel.SplitterDistance = 176
        Me.SubPanel.TabIndex = 1
        '
        'SubPanelIcon
        '
        Me.SubPanelIcon.BackColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.SubPanelIcon.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.SubPanelIcon.Image = CType(resources.GetObject("PictureBox4.Image"), System.Drawing.Image)
        Me.SubPanelIcon.Location = New System.Drawing.Point(55, 9)
        Me.SubPanelIcon.Name = "PictureBox4"
        Me.SubPanelIcon.Size = New System.Drawing.Size(91, 91)
        Me.SubPanelIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.SubPanelIcon.TabIndex = 2
        Me.SubPanelIcon.TabStop = False
        '
        'SubPanelBanner
        '
        Me.SubPanelBanner.BackColor = System.Drawing.Color.Transparent
        Me.SubPanelBanner.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.SubPanelBanner.Image = CType(resources.GetObject("PictureBox3.Image"), System.Drawing.Image)
        Me.SubPanelBanner.Location = New System.Drawing.Point(70, 15)
        Me.SubPanelBanner.Name = "PictureBox3"
        Me.SubPanelBanner.Size = New System.Drawing.Size(76, 56)
        Me.SubPanelBanner.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.SubPanelBanner.TabIndex = 1
        Me.SubPanelBanner.TabStop = False
        '
        'ViewsPanel
        '
        Me.ViewsPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ViewsPanel.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.ViewsPanel.IsSplitterFixed = True
        Me.ViewsPanel.Location = New System.Drawing.Point(0, 0)
        Me.ViewsPanel.Name = "ViewsPanel"
        Me.ViewsPanel.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'ViewsPanel.Panel1
        '
        Me.ViewsPanel.Panel1.Controls.Add(Me.pnlEnumeration)
        Me.ViewsPanel.Panel1.Controls.Add(Me.EmptyPanel)
        Me.ViewsPanel.Panel1.Controls.Add(Me.SqlPanel)
        Me.ViewsPanel.Panel1.Controls.Add(Me.ForestPanel)
        '
        'ViewsPanel.Panel2
        '
        Me.ViewsPanel.Panel2.Controls.Add(Me.StartupCheckBox)
        Me.ViewsPanel.Panel2.Controls.Add(Me.StartupDivider)
        Me.ViewsPanel.Panel2.Controls.Add(Me.CancelButton)
        Me.ViewsPanel.Panel2.Controls.Add(Me.FinishButton)
        Me.ViewsPanel.Panel2.Controls.Add(Me.NextButton)
        Me.ViewsPanel.Panel2.Controls.Add(Me.BackButton)
        Me.ViewsPanel.Size = New System.Drawing.Size(466, 340)
        Me.ViewsPanel.SplitterDistance = 301
        Me.ViewsPanel.TabIndex = 0
        '
        'EmptyPanel
        '
        Me.EmptyPanel.Controls.Add(Me.WelcomeTitleLabel)
        Me.EmptyPanel.Controls.Add(Me.EmptyDetailsLabel)
        Me.EmptyPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EmptyPanel.Location = New System.Drawing.Point(0, 0)
        Me.EmptyPanel.Name = "pnlEmpty"
        Me.EmptyPanel.Size = New System.Drawing.Size(466, 301)
        Me.EmptyPanel.TabIndex = 29
        '
        'WelcomeTitleLabel
        '
        Me.WelcomeTitleLabel.AutoSize = True
        Me.WelcomeTitleLabel.Font = New System.Drawing.Font("DejaVu Sans Condensed", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WelcomeTitleLabel.Location = New System.Drawing.Point(27, 35)
        Me.WelcomeTitleLabel.Name = "Label5"
        Me.WelcomeTitleLabel.Size = New System.Drawing.Size(365, 19)
        Me.WelcomeTitleLabel.TabIndex = 1
        Me.WelcomeTitleLabel.Text = "NTFS Security Auditor Configuration Wizard"
        '
        'EmptyDetailsLabel
        '
        Me.EmptyDetailsLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.EmptyDetailsLabel.Location = New System.Drawing.Point(28, 66)
        Me.EmptyDetailsLabel.Name = "lblemptydetails"
        Me.EmptyDetailsLabel.Size = New System.Drawing.Size(402, 40)
        Me.EmptyDetailsLabel.TabIndex = 0
        Me.EmptyDetailsLabel.Text = "Welcome to NTFS Security Auditor configuration wizard, which will guide you throu" & _
            "gh the process of configuring NTFS Security Auditor."
        '
        'SqlPanel
        '
        Me.SqlPanel.Controls.Add(Me.SqlSettingsGroup)
        Me.SqlPanel.Controls.Add(Me.DatabaseChoicePanel)
        Me.SqlPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SqlPanel.Location = New System.Drawing.Point(0, 0)
        Me.SqlPanel.Name = "pnlSQL"
        Me.SqlPanel.Size = New System.Drawing.Size(466, 301)
        Me.SqlPanel.TabIndex = 27
        '
        'SqlSettingsGroup
        '
        Me.SqlSettingsGroup.Controls.Add(Me.SqlPasswordBox)
        Me.SqlSettingsGroup.Controls.Add(Me.SqlUserNameBox)
        Me.SqlSettingsGroup.Controls.Add(Me.PasswordLabel)
        Me.SqlSettingsGroup.Controls.Add(Me.UserNameLabel)
        Me.SqlSettingsGroup.Controls.Add(Me.SqlAuthOption)
        Me.SqlSettingsGroup.Controls.Add(Me.WindowsAuthOption)
        Me.SqlSettingsGroup.Controls.Add(Me.AuthModeLabel)
        Me.SqlSettingsGroup.Controls.Add(Me.AuthModeIcon)
        Me.SqlSettingsGroup.Controls.Add(Me.ServerNameGroup)
        Me.SqlSettingsGroup.Controls.Add(Me.SqlServerNameBox)
        Me.SqlSettingsGroup.Controls.Add(Me.ServerExampleLabel)
        Me.SqlSettingsGroup.Controls.Add(Me.SqlServerLabel)
        Me.SqlSettingsGroup.Location = New System.Drawing.Point(40, 63)
        Me.SqlSettingsGroup.Name = "GroupBox1"
        Me.SqlSettingsGroup.Size = New System.Drawing.Size(386, 192)
        Me.SqlSettingsGroup.TabIndex = 49
        Me.SqlSettingsGroup.TabStop = False
        '
        'SqlPasswordBox
        '
        Me.SqlPasswordBox.Location = New System.Drawing.Point(184, 168)
        Me.SqlPasswordBox.Name = "txtSQLPassword"
        Me.SqlPasswordBox.Size = New System.Drawing.Size(194, 20)
        Me.SqlPasswordBox.TabIndex = 59
        Me.SqlPasswordBox.UseSystemPasswordChar = True
        '
        'SqlUserNameBox
        '
        Me.SqlUserNameBox.FormattingEnabled = True
        Me.SqlUserNameBox.Location = New System.Drawing.Point(184, 139)
        Me.SqlUserNameBox.Name = "cboSQLUserName"
        Me.SqlUserNameBox.Size = New System.Drawing.Size(194, 21)
        Me.SqlUserNameBox.TabIndex = 58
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
        'SqlAuthOption
        '
        Me.SqlAuthOption.AutoSize = True
        Me.SqlAuthOption.Location = New System.Drawing.Point(77, 115)
        Me.SqlAuthOption.Name = "optSqlAuth"
        Me.SqlAuthOption.Size = New System.Drawing.Size(151, 17)
        Me.SqlAuthOption.TabIndex = 55
        Me.SqlAuthOption.Text = "SQL Server Authentication"
        Me.SqlAuthOption.UseVisualStyleBackColor = True
        '
        'WindowsAuthOption
        '
        Me.WindowsAuthOption.AutoSize = True
        Me.WindowsAuthOption.Location = New System.Drawing.Point(77, 91)
        Me.WindowsAuthOption.Name = "optWinAuth"
        Me.WindowsAuthOption.Size = New System.Drawing.Size(263, 17)
        Me.WindowsAuthOption.TabIndex = 54
        Me.WindowsAuthOption.Text = "Windows Authentication (Currently logged on user)"
        Me.WindowsAuthOption.UseVisualStyleBackColor = True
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
        'ServerNameGroup
        '
        Me.ServerNameGroup.Location = New System.Drawing.Point(32, 60)
        Me.ServerNameGroup.Name = "GroupBox2"
        Me.ServerNameGroup.Size = New System.Drawing.Size(377, 2)
        Me.ServerNameGroup.TabIndex = 51
        Me.ServerNameGroup.TabStop = False
        Me.ServerNameGroup.Text = "GroupBox2"
        '
        'SqlServerNameBox
        '
        Me.SqlServerNameBox.Location = New System.Drawing.Point(99, 17)
        Me.SqlServerNameBox.Name = "txtSQLSerName"
        Me.SqlServerNameBox.Size = New System.Drawing.Size(279, 20)
        Me.SqlServerNameBox.TabIndex = 50
        '
        'ServerExampleLabel
        '
        Me.ServerExampleLabel.AutoSize = True
        Me.ServerExampleLabel.Location = New System.Drawing.Point(103, 41)
        Me.ServerExampleLabel.Name = "lblsqleg"
        Me.ServerExampleLabel.Size = New System.Drawing.Size(96, 13)
        Me.ServerExampleLabel.TabIndex = 49
        Me.ServerExampleLabel.Text = "e.g., MSSQLSRV1"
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
        'DatabaseChoicePanel
        '
        Me.DatabaseChoicePanel.Controls.Add(Me.MdbDatabaseOption)
        Me.DatabaseChoicePanel.Controls.Add(Me.SqlDatabaseOption)
        Me.DatabaseChoicePanel.Location = New System.Drawing.Point(5, 5)
        Me.DatabaseChoicePanel.Name = "Panel2"
        Me.DatabaseChoicePanel.Size = New System.Drawing.Size(417, 55)
        Me.DatabaseChoicePanel.TabIndex = 48
        '
        'MdbDatabaseOption
        '
        Me.MdbDatabaseOption.AutoSize = True
        Me.MdbDatabaseOption.Location = New System.Drawing.Point(7, 10)
        Me.MdbDatabaseOption.Name = "optMDBDatabase"
        Me.MdbDatabaseOption.Size = New System.Drawing.Size(101, 17)
        Me.MdbDatabaseOption.TabIndex = 13
        Me.MdbDatabaseOption.Text = "Use MS Access"
        Me.MdbDatabaseOption.UseVisualStyleBackColor = True
        '
        'SqlDatabaseOption
        '
        Me.SqlDatabaseOption.AutoSize = True
        Me.SqlDatabaseOption.Location = New System.Drawing.Point(7, 34)
        Me.SqlDatabaseOption.Name = "optSQLDatabase"
        Me.SqlDatabaseOption.Size = New System.Drawing.Size(102, 17)
        Me.SqlDatabaseOption.TabIndex = 14
        Me.SqlDatabaseOption.Text = "Use SQL Server"
        Me.SqlDatabaseOption.UseVisualStyleBackColor = True
        '
        'pnlEnumeration
        '
        Me.pnlEnumeration.Controls.Add(Me.AdDescriptionLabel)
        Me.pnlEnumeration.Controls.Add(Me.BrowserDescriptionLabel)
        Me.pnlEnumeration.Controls.Add(Me.ConnectionManagerPanel)
        Me.pnlEnumeration.Controls.Add(Me.BrowserOption)
        Me.pnlEnumeration.Controls.Add(Me.AdOption)
        Me.pnlEnumeration.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlEnumeration.Location = New System.Drawing.Point(0, 0)
        Me.pnlEnumeration.Name = "pnlEnumeration"
        Me.pnlEnumeration.Size = New System.Drawing.Size(466, 301)
        Me.pnlEnumeration.TabIndex = 26
        '
        'AdDescriptionLabel
        '
        Me.AdDescriptionLabel.Location = New System.Drawing.Point(408, 44)
        Me.AdDescriptionLabel.Name = "lblADDesc"
        Me.AdDescriptionLabel.Size = New System.Drawing.Size(10, 10)
        Me.AdDescriptionLabel.TabIndex = 3
        Me.AdDescriptionLabel.Text = "Uses Active Directory Services (ADSI) to connect to the" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Directory Server (Dom" & _
            "ain Controller) of the Active Directory domain to" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "enumerate its serv" & _
            "ers." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.AdDescriptionLabel.Visible = False
        '
        'BrowserDescriptionLabel
        '
        Me.BrowserDescriptionLabel.Location = New System.Drawing.Point(432, 46)
        Me.BrowserDescriptionLabel.Name = "lblNetBrowserDesc"
        Me.BrowserDescriptionLabel.Size = New System.Drawing.Size(10, 10)
        Me.BrowserDescriptionLabel.TabIndex = 2
        Me.BrowserDescriptionLabel.Text = "Uses Windows Network API to enumerate servers in a domain. Displays the" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "same set of " & _
            "domains and the list of servers as in ""My Network Places"" in" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Windows Explorer."
        Me.BrowserDescriptionLabel.Visible = False
        '
        'BrowserOption
        '
        Me.BrowserOption.AutoSize = True
        Me.BrowserOption.Location = New System.Drawing.Point(16, 15)
        Me.BrowserOption.Name = "optNetBrowser"
        Me.BrowserOption.Size = New System.Drawing.Size(124, 17)
        Me.BrowserOption.TabIndex = 1
        Me.BrowserOption.Text = "Use Browser Service"
        Me.BrowserOption.UseVisualStyleBackColor = True
        '
        'AdOption
        '
        Me.AdOption.AutoSize = True
        Me.AdOption.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AdOption.Location = New System.Drawing.Point(16, 44)
        Me.AdOption.Name = "optAD"
        Me.AdOption.Size = New System.Drawing.Size(166, 17)
        Me.AdOption.TabIndex = 0
        Me.AdOption.Text = "Use Active Directory Services"
        Me.AdOption.UseVisualStyleBackColor = True
        '
        'ConnectionManagerPanel
        '
        Me.ConnectionManagerPanel.Controls.Add(Me.ConnectionsGrid)
        Me.ConnectionManagerPanel.Controls.Add(Me.ConnectionOptions)
        Me.ConnectionManagerPanel.Location = New System.Drawing.Point(31, 67)
        Me.ConnectionManagerPanel.Name = "pnlConMGR"
        Me.ConnectionManagerPanel.Size = New System.Drawing.Size(432, 231)
        Me.ConnectionManagerPanel.TabIndex = 28
        '
        'ConnectionsGrid
        '
        Me.ConnectionsGrid.AllowUserToAddRows = False
        Me.ConnectionsGrid.AllowUserToDeleteRows = False
        Me.ConnectionsGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.ConnectionsGrid.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
        Me.ConnectionsGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ConnectionsGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ConnectionForestNameColumn, Me.ConnectionDomainNameColumn, Me.ConnectionDcNameColumn, Me.ConnectionUserNameColumn, Me.ConnectionPasswordColumn, Me.ConnectionStatusColumn})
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
        Me.ConnectionsGrid.Size = New System.Drawing.Size(432, 206)
        Me.ConnectionsGrid.TabIndex = 121
        Me.ConnectionsGrid.TabStop = False
        '
        'ConnectionOptions
        '
        Me.ConnectionOptions.CanOverflow = False
        Me.ConnectionOptions.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ConnectionOptions.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.newconnection, Me.NewConnectionSeparator, Me.editconnection, Me.EditConnectionSeparator, Me.deleteconnection, Me.DeleteConnectionSeparator, Me.ConnectButton, Me.AddDomainsSeparator, Me.AddForestDomainsButton, Me.RefreshConnectionsButton, Me.ConnectSeparator})
        Me.ConnectionOptions.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.ConnectionOptions.Location = New System.Drawing.Point(0, 0)
        Me.ConnectionOptions.Name = "ConMgrOptions"
        Me.ConnectionOptions.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.ConnectionOptions.Size = New System.Drawing.Size(432, 25)
        Me.ConnectionOptions.TabIndex = 0
        Me.ConnectionOptions.TabStop = True
        Me.ConnectionOptions.Text = "ToolStrip1"
        '
        'newconnection
        '
        Me.newconnection.Image = CType(resources.GetObject("newconnection.Image"), System.Drawing.Image)
        Me.newconnection.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.newconnection.Name = "newconnection"
        Me.newconnection.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.newconnection.Size = New System.Drawing.Size(46, 22)
        Me.newconnection.Tag = "newconnection"
        Me.newconnection.Text = "Add"
        '
        'NewConnectionSeparator
        '
        Me.NewConnectionSeparator.Name = "ToolStripSeparator2"
        Me.NewConnectionSeparator.Size = New System.Drawing.Size(6, 25)
        '
        'editconnection
        '
        Me.editconnection.Image = CType(resources.GetObject("editconnection.Image"), System.Drawing.Image)
        Me.editconnection.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.editconnection.Name = "editconnection"
        Me.editconnection.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.editconnection.Size = New System.Drawing.Size(45, 22)
        Me.editconnection.Tag = "editconnection"
        Me.editconnection.Text = "Edit"
        '
        'EditConnectionSeparator
        '
        Me.EditConnectionSeparator.Name = "ToolStripSeparator3"
        Me.EditConnectionSeparator.Size = New System.Drawing.Size(6, 25)
        '
        'deleteconnection
        '
        Me.deleteconnection.Image = CType(resources.GetObject("deleteconnection.Image"), System.Drawing.Image)
        Me.deleteconnection.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.deleteconnection.Name = "deleteconnection"
        Me.deleteconnection.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.deleteconnection.Size = New System.Drawing.Size(58, 22)
        Me.deleteconnection.Tag = "deleteconnection"
        Me.deleteconnection.Text = "Delete"
        '
        'DeleteConnectionSeparator
        '
        Me.DeleteConnectionSeparator.Name = "ToolStripSeparator4"
        Me.DeleteConnectionSeparator.Size = New System.Drawing.Size(6, 25)
        Me.DeleteConnectionSeparator.Visible = False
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
        'ForestPanel
        '
        Me.ForestPanel.Controls.Add(Me.ForestGrid)
        Me.ForestPanel.Controls.Add(Me.ForestOptions)
        Me.ForestPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ForestPanel.Location = New System.Drawing.Point(0, 0)
        Me.ForestPanel.Name = "pnlForestSettings"
        Me.ForestPanel.Size = New System.Drawing.Size(466, 301)
        Me.ForestPanel.TabIndex = 25
        '
        'ForestGrid
        '
        Me.ForestGrid.AllowUserToAddRows = False
        Me.ForestGrid.AllowUserToDeleteRows = False
        Me.ForestGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.ForestGrid.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
        Me.ForestGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ForestGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ForestNameColumn, Me.ForestDcNameColumn, Me.ForestUserNameColumn, Me.ForestPasswordColumn, Me.ForestStatusColumn})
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
        Me.ForestGrid.Size = New System.Drawing.Size(466, 276)
        Me.ForestGrid.TabIndex = 121
        Me.ForestGrid.TabStop = False
        '
        'ForestOptions
        '
        Me.ForestOptions.CanOverflow = False
        Me.ForestOptions.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ForestOptions.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.newforest, Me.NewForestSeparator, Me.editForest, Me.EditForestSeparator, Me.DeleteForest, Me.DeleteForestSeparator, Me.RefreshForestButton, Me.RefreshForestSeparator, Me.ConnectForestButton})
        Me.ForestOptions.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.ForestOptions.Location = New System.Drawing.Point(0, 0)
        Me.ForestOptions.Name = "forestMGROptions"
        Me.ForestOptions.Size = New System.Drawing.Size(466, 25)
        Me.ForestOptions.TabIndex = 0
        Me.ForestOptions.TabStop = True
        Me.ForestOptions.Text = "ToolStrip1"
        '
        'newforest
        '
        Me.newforest.Image = CType(resources.GetObject("newforest.Image"), System.Drawing.Image)
        Me.newforest.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.newforest.Name = "newforest"
        Me.newforest.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.newforest.Size = New System.Drawing.Size(46, 22)
        Me.newforest.Tag = "newconnection"
        Me.newforest.Text = "Add"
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
        Me.editForest.Text = "Edit"
        '
        'EditForestSeparator
        '
        Me.EditForestSeparator.Name = "ToolStripSeparator7"
        Me.EditForestSeparator.Size = New System.Drawing.Size(6, 25)
        '
        'DeleteForest
        '
        Me.DeleteForest.Image = CType(resources.GetObject("DeleteForest.Image"), System.Drawing.Image)
        Me.DeleteForest.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.DeleteForest.Name = "DeleteForest"
        Me.DeleteForest.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.DeleteForest.Size = New System.Drawing.Size(58, 22)
        Me.DeleteForest.Tag = "deleteconnection"
        Me.DeleteForest.Text = "Delete"
        '
        'DeleteForestSeparator
        '
        Me.DeleteForestSeparator.Name = "ToolStripSeparator8"
        Me.DeleteForestSeparator.Size = New System.Drawing.Size(6, 25)
        Me.DeleteForestSeparator.Visible = False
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
        'RefreshForestSeparator
        '
        Me.RefreshForestSeparator.Name = "ToolStripSeparator9"
        Me.RefreshForestSeparator.Size = New System.Drawing.Size(6, 25)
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
        'StartupCheckBox
        '
        Me.StartupCheckBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.StartupCheckBox.Location = New System.Drawing.Point(7, 11)
        Me.StartupCheckBox.Name = "chkStartup"
        Me.StartupCheckBox.Size = New System.Drawing.Size(104, 24)
        Me.StartupCheckBox.TabIndex = 5
        Me.StartupCheckBox.Text = "Show at startup"
        Me.StartupCheckBox.UseVisualStyleBackColor = True
        '
        'StartupDivider
        '
        Me.StartupDivider.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.StartupDivider.Location = New System.Drawing.Point(2, 5)
        Me.StartupDivider.Name = "GroupBox3"
        Me.StartupDivider.Size = New System.Drawing.Size(461, 3)
        Me.StartupDivider.TabIndex = 4
        Me.StartupDivider.TabStop = False
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelButton.Location = New System.Drawing.Point(386, 10)
        Me.CancelButton.Name = "cmdCancel"
        Me.CancelButton.Size = New System.Drawing.Size(75, 24)
        Me.CancelButton.TabIndex = 3
        Me.CancelButton.Text = "Cance&l"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'FinishButton
        '
        Me.FinishButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FinishButton.Location = New System.Drawing.Point(305, 10)
        Me.FinishButton.Name = "cmdFinish"
        Me.FinishButton.Size = New System.Drawing.Size(75, 24)
        Me.FinishButton.TabIndex = 2
        Me.FinishButton.Text = "Fini&sh"
        Me.FinishButton.UseVisualStyleBackColor = True
        '
        'NextButton
        '
        Me.NextButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NextButton.Location = New System.Drawing.Point(223, 10)
        Me.NextButton.Name = "cmdNext"
        Me.NextButton.Size = New System.Drawing.Size(75, 24)
        Me.NextButton.TabIndex = 1
        Me.NextButton.Text = "&Next >"
        Me.NextButton.UseVisualStyleBackColor = True
        '
        'BackButton
        '
        Me.BackButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BackButton.Location = New System.Drawing.Point(142, 10)
        Me.BackButton.Name = "cmdBack"
        Me.BackButton.Size = New System.Drawing.Size(75, 24)
        Me.BackButton.TabIndex = 0
        Me.BackButton.Text = "< Bac&k"
        Me.BackButton.UseVisualStyleBackColor = True
        '
        'ToolTipPrimary
        '
        Me.ToolTipPrimary.AutomaticDelay = 100
        Me.ToolTipPrimary.BackColor = System.Drawing.Color.AliceBlue
        Me.ToolTipPrimary.IsBalloon = True
        Me.ToolTipPrimary.StripAmpersands = True
        Me.ToolTipPrimary.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.ToolTipPrimary.ToolTipTitle = "NTFS Security Auditor Settings"
        '
        'ForestNameColumn
        '
        Me.ForestNameColumn.HeaderText = "Forest Name"
        Me.ForestNameColumn.Name = "ForestName1"
        Me.ForestNameColumn.ReadOnly = True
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
        'ForestStatusColumn
        '
        Me.ForestStatusColumn.HeaderText = "Status"
        Me.ForestStatusColumn.Name = "forestConnectionStatus"
        Me.ForestStatusColumn.ReadOnly = True
        '
        'ConnectionForestNameColumn
        '
        Me.ConnectionForestNameColumn.HeaderText = "Forest Name"
        Me.ConnectionForestNameColumn.Name = "ForestName"
        Me.ConnectionForestNameColumn.ReadOnly = True
        '
        'ConnectionDomainNameColumn
        '
        Me.ConnectionDomainNameColumn.HeaderText = "Domain Name"
        Me.ConnectionDomainNameColumn.Name = "DomainName"
        Me.ConnectionDomainNameColumn.ReadOnly = True
        '
        'ConnectionDcNameColumn
        '
        Me.ConnectionDcNameColumn.HeaderText = "DC Name"
        Me.ConnectionDcNameColumn.Name = "DCName"
        Me.ConnectionDcNameColumn.ReadOnly = True
        '
        'ConnectionUserNameColumn
        '
        Me.ConnectionUserNameColumn.HeaderText = "User Name"
        Me.ConnectionUserNameColumn.Name = "UserName"
        Me.ConnectionUserNameColumn.ReadOnly = True
        '
        'ConnectionPasswordColumn
        '
        Me.ConnectionPasswordColumn.HeaderText = "Password"
        Me.ConnectionPasswordColumn.Name = "Password"
        Me.ConnectionPasswordColumn.ReadOnly = True
        Me.ConnectionPasswordColumn.Visible = False
        '
        'ConnectionStatusColumn
        '
        Me.ConnectionStatusColumn.HeaderText = "Status"
        Me.ConnectionStatusColumn.Name = "ConnectionStatus"
        Me.ConnectionStatusColumn.ReadOnly = True
        '
        'AddDomainsSeparator
        '
        Me.AddDomainsSeparator.Name = "ToolStripSeparator1"
        Me.AddDomainsSeparator.Size = New System.Drawing.Size(6, 25)
        '
        'AddForestDomainsButton
        '
        Me.AddForestDomainsButton.Image = CType(resources.GetObject("tsbAddForest.Image"), System.Drawing.Image)
        Me.AddForestDomainsButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.AddForestDomainsButton.Name = "tsbAddForest"
        Me.AddForestDomainsButton.Size = New System.Drawing.Size(157, 22)
        Me.AddForestDomainsButton.Text = "Add domains from forest..."
        '
        'frmStartupWizard_temp
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(646, 417)
        Me.Controls.Add(Me.RootPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmStartupWizard"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "NTFS Security Auditor Configuration Wizard"
        Me.RootPanel.Panel1.ResumeLayout(False)
        Me.RootPanel.Panel2.ResumeLayout(False)
        Me.RootPanel.ResumeLayout(False)
        Me.HeaderPanel.ResumeLayout(False)
        CType(Me.HeaderIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SubPanel.Panel1.ResumeLayout(False)
        Me.SubPanel.Panel2.ResumeLayout(False)
        Me.SubPanel.ResumeLayout(False)
        CType(Me.SubPanelIcon, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SubPanelBanner, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ViewsPanel.Panel1.ResumeLayout(False)
        Me.ViewsPanel.Panel2.ResumeLayout(False)
        Me.ViewsPanel.ResumeLayout(False)
        Me.EmptyPanel.ResumeLayout(False)
        Me.EmptyPanel.PerformLayout()
        Me.SqlPanel.ResumeLayout(False)
        Me.SqlSettingsGroup.ResumeLayout(False)
        Me.SqlSettingsGroup.PerformLayout()
        CType(Me.AuthModeIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DatabaseChoicePanel.ResumeLayout(False)
        Me.DatabaseChoicePanel.PerformLayout()
        Me.pnlEnumeration.ResumeLayout(False)
        Me.pnlEnumeration.PerformLayout()
        Me.ConnectionManagerPanel.ResumeLayout(False)
        Me.ConnectionManagerPanel.PerformLayout()
        CType(Me.ConnectionsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ConnectionOptions.ResumeLayout(False)
        Me.ConnectionOptions.PerformLayout()
        Me.ForestPanel.ResumeLayout(False)
        Me.ForestPanel.PerformLayout()
        CType(Me.ForestGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ForestOptions.ResumeLayout(False)
        Me.ForestOptions.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents RootPanel As System.Windows.Forms.SplitContainer
    Friend WithEvents SubPanel As System.Windows.Forms.SplitContainer
    Friend WithEvents ViewsPanel As System.Windows.Forms.SplitContainer
    Friend WithEvents ConnectionManagerPanel As System.Windows.Forms.Panel
    Friend WithEvents ConnectionsGrid As System.Windows.Forms.DataGridView
    Friend WithEvents ConnectionOptions As System.Windows.Forms.ToolStrip
    Public WithEvents newconnection As System.Windows.Forms.ToolStripButton
    Friend WithEvents NewConnectionSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents editconnection As System.Windows.Forms.ToolStripButton
    Friend WithEvents EditConnectionSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents deleteconnection As System.Windows.Forms.ToolStripButton
    Friend WithEvents DeleteConnectionSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents RefreshConnectionsButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ConnectSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ConnectButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ForestPanel As System.Windows.Forms.Panel
    Friend WithEvents ForestGrid As System.Windows.Forms.DataGridView
    Friend WithEvents ForestOptions As System.Windows.Forms.ToolStrip
    Public WithEvents newforest As System.Windows.Forms.ToolStripButton
    Friend WithEvents NewForestSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents editForest As System.Windows.Forms.ToolStripButton
    Friend WithEvents EditForestSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents DeleteForest As System.Windows.Forms.ToolStripButton
    Friend WithEvents DeleteForestSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents RefreshForestButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents RefreshForestSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ConnectForestButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents pnlEnumeration As System.Windows.Forms.Panel
    Friend WithEvents AdDescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents BrowserDescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents BrowserOption As System.Windows.Forms.RadioButton
    Friend WithEvents AdOption As System.Windows.Forms.RadioButton
    Friend WithEvents SqlPanel As System.Windows.Forms.Panel
    Friend WithEvents SqlSettingsGroup As System.Windows.Forms.GroupBox
    Friend WithEvents SqlPasswordBox As System.Windows.Forms.TextBox
    Friend WithEvents SqlUserNameBox As System.Windows.Forms.ComboBox
    Friend WithEvents PasswordLabel As System.Windows.Forms.Label
    Friend WithEvents UserNameLabel As System.Windows.Forms.Label
    Friend WithEvents SqlAuthOption As System.Windows.Forms.RadioButton
    Friend WithEvents WindowsAuthOption As System.Windows.Forms.RadioButton
    Friend WithEvents AuthModeLabel As System.Windows.Forms.Label
    Friend WithEvents AuthModeIcon As System.Windows.Forms.PictureBox
    Friend WithEvents ServerNameGroup As System.Windows.Forms.GroupBox
    Friend WithEvents SqlServerNameBox As System.Windows.Forms.TextBox
    Friend WithEvents ServerExampleLabel As System.Windows.Forms.Label
    Friend WithEvents SqlServerLabel As System.Windows.Forms.Label
    Friend WithEvents DatabaseChoicePanel As System.Windows.Forms.Panel
    Friend WithEvents MdbDatabaseOption As System.Windows.Forms.RadioButton
    Friend WithEvents SqlDatabaseOption As System.Windows.Forms.RadioButton
    Friend WithEvents StartupDivider As System.Windows.Forms.GroupBox
    Friend WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents FinishButton As System.Windows.Forms.Button
    Friend WithEvents NextButton As System.Windows.Forms.Button
    Friend WithEvents BackButton As System.Windows.Forms.Button
    Friend WithEvents EmptyPanel As System.Windows.Forms.Panel
    Friend WithEvents WelcomeTitleLabel As System.Windows.Forms.Label
    Friend WithEvents EmptyDetailsLabel As System.Windows.Forms.Label
    Friend WithEvents HeaderIcon As System.Windows.Forms.PictureBox
    Friend WithEvents HeaderDescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents HeaderLabel As System.Windows.Forms.Label
    Friend WithEvents ToolTipPrimary As System.Windows.Forms.ToolTip
    Friend WithEvents ToolTipSecondary As System.Windows.Forms.ToolTip
    Friend WithEvents HeaderDivider As System.Windows.Forms.GroupBox
    Friend WithEvents HeaderPanel As System.Windows.Forms.Panel
    Friend WithEvents SubPanelBanner As System.Windows.Forms.PictureBox
    Friend WithEvents StartupCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents SubPanelIcon As System.Windows.Forms.PictureBox
    Friend WithEvents ForestNameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ForestDcNameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ForestUserNameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ForestPasswordColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ForestStatusColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ConnectionForestNameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ConnectionDomainNameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ConnectionDcNameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ConnectionUserNameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ConnectionPasswordColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ConnectionStatusColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents AddDomainsSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents AddForestDomainsButton As System.Windows.Forms.ToolStripButton

End Class
End Namespace
